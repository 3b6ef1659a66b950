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
            If oForm IsNot Nothing Then
                Dim oResult As TResult = P.UI(Function() fnAnswer(oForm))
                ' A dialog answered has closed before the next one is looked for.
                Dim dClosed As Date = Now.AddSeconds(3)
                Do While P.UI(Function() oForm.Visible) AndAlso Now < dClosed
                    Threading.Thread.Sleep(50)
                Loop
                Return oResult
            End If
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

    ''' <summary>
    ''' The text of a message box the program shows (Mono's message box window).
    ''' </summary>
    Private Function WithMessage(ByVal oOpen As Action) As String
        Return WithDialog(oOpen, "MessageBoxForm", Function(oBox)
                                                       Dim sText As String = Member(Of String)(oBox, "msgbox_text")
                                                       oBox.DialogResult = DialogResult.OK
                                                       Return sText
                                                   End Function)
    End Function

    <Fact>
    Public Sub EditBrokerSettingsListsTheUnlicensedBrokersAndEliteTraderStaysLicensed()
        ' The engine's settings dialog offers the brokers it holds to set up a connection to:
        ' without a licence there is none (MB Trading, Interactive Brokers, GXTrader).
        Dim asBrokers As List(Of String) = WithDialog(Sub() P.Core.mnuEditBrokerSettingsClick(), "frmBrokerageSettings",
                                                      Function(oDialog)
                                                          Dim asItems As List(Of String) = Member(Of ComboBox)(oDialog, "cboBroker").Items.Cast(Of Object).Select(Function(o) o.ToString()).ToList()
                                                          oDialog.DialogResult = DialogResult.Cancel
                                                          Return asItems
                                                      End Function)
        Assert.Empty(asBrokers)

        ' Elite Trader is hidden, and asked for all the same it is refused.
        Assert.False(P.UI(Function() P.Field(Of ToolStripMenuItem)("mnuEditEliteTrader").Available))
        Assert.Equal("Elite Trader is not licensed on this computer.", WithMessage(Sub() P.Core.mnuEditEliteTraderClick()))
        Assert.False(P.UI(Function() Application.OpenForms.Cast(Of Form).Any(Function(f) f.GetType().Name = "frmEliteSettings")))
    End Sub

    <Fact>
    Public Sub ToolsSwitchTheGeometryServerMeasureTheChartsAndKeepMoneyZoneLicensed()
        P.UI(Sub() P.Core.mnuToolsEnableGeometryServerClick())
        Assert.True(CType(P.Core.GetgoGlobals, Object).GeometryServer)
        Assert.True(Ini.LoadData("Options", "GeometryServer", False))
        Assert.True(P.UI(Function() P.Field(Of ToolStripMenuItem)("mnuToolsDisableGeometryServer").Available))
        P.UI(Sub() P.Core.mnuToolsDisableGeometryServerClick())
        Assert.False(Ini.LoadData("Options", "GeometryServer", True))
        Assert.False(P.UI(Function() P.Field(Of ToolStripMenuItem)("mnuToolsDisableGeometryServer").Available))

        ' Check Video Card Speed renders the chart window and tells how fast.
        Assert.StartsWith("The chart window draws ", WithMessage(Sub() P.Core.mnuViewCheckSpeedClick()))
        Assert.Contains("Video speed: 50 frames in", LogText())
        P.UI(Sub() P.Core.mnuViewChartsClick())

        Assert.Equal("MoneyZone is not licensed on this computer.", WithMessage(Sub() P.Core.mnuToolsMoneyZoneClick()))
    End Sub

    <Fact>
    Public Sub HelpHandsItsPagesAndManualsToTheSystemsOpener()
        Dim sBin As String = Path.Combine(P.AppDir, "bin")
        Dim sOpened As String = Path.Combine(P.AppDir, "opened.txt")
        Dim sOldPath As String = Environment.GetEnvironmentVariable("PATH")
        Directory.CreateDirectory(sBin)
        File.WriteAllText(Path.Combine(sBin, "xdg-open"), "#!/bin/sh" & vbLf & "echo ""$1"" >> '" & sOpened & "'" & vbLf)
        Process.Start("chmod", "+x '" & Path.Combine(sBin, "xdg-open") & "'").WaitForExit()
        File.AppendAllText(Path.Combine(P.AppDir, "web.ini"), String.Join(vbCrLf, "[WebPages]", "Home=http://127.0.0.1/home", "Support=http://127.0.0.1/support?ask=1&topic=2",
                                                                       "Forum=http://127.0.0.1/forum", "Club=http://127.0.0.1/club", "Contents=Help/Contents.html",
                                                                       "Indicators=http://127.0.0.1/indicators", "Tutorials=http://127.0.0.1/tutorials", "GXTraderQuickStart=http://127.0.0.1/gx",
                                                                       "[WebService]", "URL=http://127.0.0.1:9/Service.asmx") & vbCrLf)
        Environment.SetEnvironmentVariable("PATH", sBin & ":" & sOldPath)
        Try
            P.UI(Sub()
                     P.Core.mnuHelpVelmeVikHomeClick()
                     P.Core.mnuHelpTechnicalSupportClick()
                     P.Core.mnuHelpForumClick()
                     P.Core.mnuHelpDalrizaClubClick()
                     P.Core.mnuHelpContentsClick()
                     P.Core.mnuHelpIndicatorsSystemsClick()
                     P.Core.mnuHelpTutorialsClick()
                     P.Core.mnuHelpGXTraderQuickStartClick()
                 End Sub)
            ' Help > Manuals lists AppPath\Manuals; its item opens the manual.
            P.UI(Sub() P.Field(Of ToolStripMenuItem)("mnuHelpManuals").DropDownItems.Cast(Of ToolStripItem).Single(Function(o) o.Text = "&Guide").PerformClick())
            Dim dEnd As Date = Now.AddSeconds(20)
            Do Until (File.Exists(sOpened) AndAlso File.ReadAllLines(sOpened).Length >= 9) OrElse Now > dEnd
                Threading.Thread.Sleep(100)
            Loop
        Finally
            Environment.SetEnvironmentVariable("PATH", sOldPath)
        End Try
        Assert.Equal(New String() {"http://127.0.0.1/club", "http://127.0.0.1/forum", "http://127.0.0.1/gx", "http://127.0.0.1/home", "http://127.0.0.1/indicators",
                                   "http://127.0.0.1/support?ask=1&topic=2", "http://127.0.0.1/tutorials",
                                   Path.Combine(P.AppDir, "Help/Contents.html"), Path.Combine(P.AppDir, "Manuals", "Guide.pdf")}.OrderBy(Function(x) x, StringComparer.Ordinal).ToArray(),
                     File.ReadAllLines(sOpened).Select(Function(x) If(x.Contains("://"), x, Path.GetFullPath(x))).OrderBy(Function(x) x, StringComparer.Ordinal).ToArray())
    End Sub

    <Fact>
    Public Sub TestMenuRunsTheLibrariesErrorHandlingAndSwitchesTheLocale()
        P.UI(Sub() P.Core.mnuTestErrorHandlingReportingEngineSolvedClick())
        P.UI(Sub() P.Core.mnuTestErrorHandlingReportingEngineUnsolvedClick())
        Assert.Contains("ERROR -1: Testing error handling", LogText())
        Assert.Contains("ERROR -2: Testing error handling", LogText())

        ' (A delegate the test hands the window thread runs under the test's own culture: the
        ' locale is looked at in the same call.)
        Assert.Equal("1,5", P.UI(Function()
                                     P.Core.mnuTestLocaleSetToInternationalClick()
                                     Return (1.5).ToString()
                                 End Function))
        Assert.True(P.UI(Function() P.Field(Of ToolStripMenuItem)("mnuTestLocaleSetToInternational").Checked))
        Assert.Equal("1.5", P.UI(Function()
                                     P.Core.mnuTestLocaleResetToEnglishClick()
                                     Return (1.5).ToString()
                                 End Function))
        Assert.False(P.UI(Function() P.Field(Of ToolStripMenuItem)("mnuTestLocaleSetToInternational").Checked))
    End Sub

End Class
