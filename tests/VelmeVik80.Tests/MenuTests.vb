Imports System.IO
Imports System.Reflection
Imports System.Windows.Forms
Imports VTBase80

''' <summary>
''' The core's menus through the running program: the brokerage the core started as its signal
''' watch (View), the brokers' settings and the licence-gated items (Edit), the geometry server and
''' the chart surface's speed (Tools and View), the help pages handed to the system's opener (Help)
''' and the Test menu. Part of the program's tests, so that they run before the Exit test.
''' </summary>
Partial Public Class ProgramTests

    ''' <summary>
    ''' A member of an object of the program that its part keeps to itself (a control of a form).
    ''' </summary>
    Private Shared Function Member(Of T)(ByVal oObject As Object, ByVal sName As String) As T
        Const FLAGS As BindingFlags = BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic
        Dim oProperty As PropertyInfo = oObject.GetType().GetProperty(sName, FLAGS)
        If oProperty IsNot Nothing Then Return CType(oProperty.GetValue(oObject), T)
        Return CType(oObject.GetType().GetField(sName, FLAGS).GetValue(oObject), T)
    End Function

    ''' <summary>
    ''' Runs a menu member that opens a modal window; the window (by its type name) is handed to
    ''' fnAnswer on the window thread, which returns what the test looks at and closes it.
    ''' </summary>
    Private Function WithDialog(Of TResult)(ByVal oOpen As Action, ByVal sFormType As String, ByVal fnAnswer As Func(Of Form, TResult)) As TResult
        P.Main.BeginInvoke(oOpen)
        Dim dEnd As Date = Now.AddSeconds(30)
        Do
            Dim oForm As Form = P.UI(Function() Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(f) f.GetType().Name = sFormType AndAlso f.Visible))
            If oForm IsNot Nothing Then Return P.UI(Function() fnAnswer(oForm))
            If Now > dEnd Then Throw New TimeoutException(sFormType & " did not show: " & LogText())
            Threading.Thread.Sleep(100)
        Loop
    End Function

    <Fact>
    Public Sub ViewBrokerageShowsThePaperBrokerWhoseAccountOpensAPositionFromIt()
        ' At the start the brokerage engine got the core as its signal watch and made Paper the
        ' connected default broker; the broker's connection reached the core's sinks.
        Assert.Contains("Broker: Paper", LogText())
        Assert.Contains("Broker Paper connected", LogText())
        Dim oPaper As IBrokerClient = VTUtility80.modUtilityMain.goBrokerManager.DefaultBroker
        Assert.True(oPaper.Connected)

        ' The engine finds the symbols of the open profile through the signal watch.
        P.UI(Sub() P.Core.mnuFileNewClick(P.ProfilePath("Trades")))
        Dim oWatch As IOTSignalWatch = CType(P.Core, IOTSignalWatch)
        Assert.True(P.UI(Function() oWatch.AddSymbol("ABC", "US", "NYSE", enuSymbolType.enuSymbolTypeStock)))
        Dim tInfo As TypeSymbolInfo
        Assert.True(P.UI(Function() oWatch.GetSymbolInfo("ABC", "US", "", enuSymbolType.enuSymbolTypeStock, tInfo)))
        Assert.Equal("NYSE", tInfo.sExchange)

        P.UI(Function() oPaper.AddAccount("Acct", "Acct", 10000, Nothing, 1, True, ""))
        P.UI(Sub() P.Core.mnuViewBrokerageClick())
        Dim oWindow As Form = P.UI(Function() Application.OpenForms.Cast(Of Form).Single(Function(f) f.GetType().Name = "frmBrokerManager" AndAlso f.Visible))
        Assert.Contains("Acct", P.UI(Function() Member(Of ComboBox)(oWindow, "cboAccount").Items.Cast(Of String).ToList()))
        Assert.True(P.UI(Function() P.Field(Of ToolStripMenuItem)("mnuViewBrokerage").Checked))

        ' View > Positions, then Open... in the window: 100 ABC at 50 in the paper account.
        P.UI(Sub() P.Core.mnuViewPositionsClick())
        P.UI(Sub() Member(Of ComboBox)(oWindow, "cboAccount").SelectedItem = "Acct")
        WithDialog(Sub() Member(Of Button)(oWindow, "cmdOpenPosition").PerformClick(), "frmNewPosition",
                   Function(oDialog)
                       Member(Of TextBox)(oDialog, "txtSymbol").Text = "abc"
                       Member(Of TextBox)(oDialog, "txtCountry").Text = "US"
                       Member(Of TextBox)(oDialog, "txtQuantity").Text = "100"
                       Member(Of TextBox)(oDialog, "txtEntryPrice").Text = "50"
                       oDialog.DialogResult = DialogResult.OK
                       Return True
                   End Function)
        Dim dEnd As Date = Now.AddSeconds(10)
        Do Until P.UI(Function() Member(Of ListView)(oWindow, "lvwOpenPositions").Items.Count > 0) OrElse Now > dEnd
            Threading.Thread.Sleep(100)
        Loop
        Assert.Equal(New String() {"Acct", "ABC", "100"}, P.UI(Function() Member(Of ListView)(oWindow, "lvwOpenPositions").Items(0).SubItems.Cast(Of ListViewItem.ListViewSubItem).Take(3).Select(Function(o) o.Text).ToArray()))
        Assert.Equal(100, oPaper.OpenPositionCollection.SubPositions.Single().AggregateQuantity)
    End Sub

End Class
