' Drives the running program through the shared fixture P: every read or action on the program's
' windows goes through P.UI so that it runs on the window thread, menu items are reached by name
' through P.Field, and options are written and read through the program's own ini. All tests share
' one started program, so profiles, recent-list entries and ini values left by one test are seen
' by the next. The test orderer runs the tests in name order with the Exit test last, because that
' test ends the program. RecentItems, ChartsArea and WaitForForm read the program's state back for
' the assertions.
Imports System.Windows.Forms
Imports VTBase80

''' <summary>
''' The program's start, File menu and Window menu, through the running program (mdiMain and the
''' core it joined).
''' </summary>
<Collection("Program")>
<TestCaseOrderer("VelmeVik80.Tests.ExitLastOrderer", "VelmeVik80.Tests")>
Public Class ProgramTests
    ''' <summary>
    ''' xUnit gives every test instance the same collection fixture, so this is the one program
    ''' started for the whole run, not a fresh one per test.
    ''' </summary>
    Private ReadOnly P As ProgramFixture

    Public Sub New(ByVal oFixture As ProgramFixture)
        P = oFixture
    End Sub

    ''' <summary>
    ''' Reaches the program's ini object late-bound through the core's globals; tests set options
    ''' here that the program reads on its next action.
    ''' </summary>
    Private ReadOnly Property Ini() As VCheck.CIni
        Get
            Return CType(P.Core.GetgoGlobals, Object).goIni
        End Get
    End Property

    ''' <summary>
    ''' Returns the recent profiles as the File menu items strictly between the two separator
    ''' fields; for example, separators at indexes 5 and 8 yield items 6 and 7, and adjacent
    ''' separators yield an empty list.
    ''' </summary>
    Private Function RecentItems() As List(Of String)
        ' The whole read is one call on the window thread, so the menu cannot change between the
        ' index lookups and the reads.
        Return P.UI(Function()
                        Dim oFile As ToolStripMenuItem = P.Field(Of ToolStripMenuItem)("mnuFile")
                        Dim oPre As ToolStripItem = P.Field(Of ToolStripItem)("mnuFileOpenSeparatorPre")
                        Dim oPost As ToolStripItem = P.Field(Of ToolStripItem)("mnuFileOpenSeparatorPost")
                        Dim asItems As New List(Of String)
                        For n As Integer = oFile.DropDownItems.IndexOf(oPre) + 1 To oFile.DropDownItems.IndexOf(oPost) - 1
                            asItems.Add(oFile.DropDownItems(n).Text)
                        Next
                        Return asItems
                    End Function)
    End Function

    <Fact>
    Public Sub ProgramStartsWithLogMenusCoreAndChannel()
        Assert.Contains("VelmeVik started", LogText())
        Assert.True(P.UI(Function() P.Main.Visible))
        Dim asMenus As List(Of String) = P.UI(Function() P.Field(Of MenuStrip)("MainMenu1").Items.Cast(Of ToolStripItem).Select(Function(o) o.Text).ToList())
        Assert.Equal(New String() {"&File", "&Edit", "&View", "&Tools", "&Window", "&Help"}, asMenus.Take(6).ToArray())

        Dim bInitialized, bExiting As Boolean
        P.Core.VTStatus(bInitialized, bExiting)
        Assert.True(bInitialized)
        Assert.IsType(Of VTVelmeVikDLL80.CVTMDIMain)(P.Core)

        ' The program must have registered its remoting channel and its well-known services by the
        ' time it reports itself initialized.
        Assert.NotNull(Runtime.Remoting.Channels.ChannelServices.GetChannel("VT80-Channel"))
        Dim asServices = Runtime.Remoting.RemotingConfiguration.GetRegisteredWellKnownServiceTypes().Select(Function(o) o.ObjectUri).ToList()
        Assert.Contains("CCtrlSignalWatch", asServices)
        ' CCtrlWalkForward is there only for a start with /AutoBuild.
        Assert.DoesNotContain("CCtrlWalkForward", asServices)
    End Sub

    <Fact>
    Public Sub FileNewSaveAsOpenDeleteKeepTheRecentProfileList()
        Dim sA As String = P.ProfilePath("Alpha"), sB As String = P.ProfilePath("Beta")
        P.UI(Sub() P.Core.mnuFileNewClick(sA))
        Assert.True(IO.File.Exists(sA))
        Assert.StartsWith("VelmeVik 8.0 - Alpha", P.UI(Function() P.Main.Text))
        Assert.True(P.UI(Function() P.Field(Of ToolStripMenuItem)("mnuEdit").Enabled))

        P.UI(Sub() P.Core.mnuFileSaveAsClick(sB))
        Assert.True(IO.File.Exists(sB))
        Assert.StartsWith("VelmeVik 8.0 - Beta", P.UI(Function() P.Main.Text))
        ' Save As puts Beta first and pushes Alpha to second, and each item carries its "&n "
        ' accelerator prefix.
        Assert.Equal(New String() {"&1 " & sB, "&2 " & sA}, RecentItems().Take(2).ToArray())
        Assert.Equal(sB, Ini.LoadData("RecentProfileList", "1", ""))
        ' The ini's NumFileList must match the number of menu items, so the menu and the stored
        ' list cannot drift apart.
        Assert.Equal(RecentItems().Count, Ini.LoadData("RecentProfileList", "NumFileList", 0))

        ' The second recent item opens Alpha through the list kept in the ini.
        P.UI(Sub()
                 Dim oFile As ToolStripMenuItem = P.Field(Of ToolStripMenuItem)("mnuFile")
                 Dim oItem As ToolStripItem = oFile.DropDownItems.Cast(Of ToolStripItem).First(Function(o) o.Text = "&2 " & sA)
                 ' Calls the menu's Click handler directly with the item as sender, as a click on
                 ' that item would.
                 P.Main.GetType().GetMethod("mnuFileOpenProfile_Click").Invoke(P.Main, New Object() {oItem, EventArgs.Empty})
             End Sub)
        Assert.StartsWith("VelmeVik 8.0 - Alpha", P.UI(Function() P.Main.Text))
        ' Reopening a profile moves it back to the top.
        Assert.Equal(New String() {"&1 " & sA, "&2 " & sB}, RecentItems().Take(2).ToArray())

        ' Deleting the open profile closes it; the recent list drops it.
        P.UI(Sub() P.Core.mnuFileDeleteClick(sA))
        Assert.False(IO.File.Exists(sA))
        Assert.Equal("VelmeVik 8.0", P.UI(Function() P.Main.Text))
        Assert.False(P.UI(Function() P.Field(Of ToolStripMenuItem)("mnuEdit").Enabled))
        Assert.Equal("&1 " & sB, RecentItems().First())
        Assert.DoesNotContain(RecentItems(), Function(s) s.EndsWith(sA))
    End Sub

    ''' <summary>
    ''' At the start (run here as the start runs it, with the recent list's first profile) the last
    ''' profile opens, or File > Open shows when Tools > Options says "Let me choose"; a last profile
    ''' that is gone is dropped with the list's message. A profile opened through the dialog (its
    ''' "...\PROFILES/" spelling) and through the list is listed once.
    ''' </summary>
    <Fact>
    Public Sub StartOpensTheLastProfileOrLetsTheUserChoose()
        ' OpenStartupProfile and CloseProfile are non-public, so they are reached with NonPublic
        ' instance binding.
        Const FLAGS As Reflection.BindingFlags = Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic
        Dim sFirst As String = P.ProfilePath("StartFirst"), sLast As String = P.ProfilePath("StartLast")
        ' The ini entry is read on each call, so every later start uses whatever is first in the
        ' list at that moment.
        Dim oStart As Action = Sub() P.Core.GetType().GetMethod("OpenStartupProfile", FLAGS).Invoke(P.Core, New Object() {Ini.LoadData("RecentProfileList", "1", "")})
        Dim oClose As Action = Sub() P.Core.GetType().GetMethod("CloseProfile", FLAGS).Invoke(P.Core, Nothing)
        P.UI(Sub() P.Core.mnuFileNewClick(sLast))
        P.UI(Sub() P.Core.mnuFileNewClick(sFirst))
        ' Opens StartLast with the mixed separator spelling, which must not become a second list
        ' entry.
        P.UI(Sub() P.Core.mnuFileOpenClick(P.AppDir & "\PROFILES/StartLast.vtp"))
        Assert.Equal(New String() {"&1 " & sLast, "&2 " & sFirst}, RecentItems().Take(2).ToArray())
        Assert.Single(RecentItems(), Function(s) s.EndsWith("StartLast.vtp"))

        P.UI(oClose)
        ' With no profile open, the start opens StartLast because the open above put it first.
        P.UI(oStart)
        Assert.StartsWith("VelmeVik 8.0 - StartLast", P.UI(Function() P.Main.Text))
        Assert.True(P.UI(Function() P.Field(Of ToolStripMenuItem)("mnuFile").DropDownItems.Cast(Of ToolStripItem).First(Function(o) o.Text = "&2 " & sFirst).Enabled))

        ' The option is restored in Finally because the program is shared, and a left-over "Let me
        ' choose" would make later starts show the dialog.
        Ini.SaveData("Options", "Choose Profile on Startup", True)
        Try
            Assert.True(WithDialog(oStart, "DialogForm", Function(f)
                                                            f.DialogResult = DialogResult.Cancel
                                                            Return True
                                                        End Function))
        Finally
            Ini.SaveData("Options", "Choose Profile on Startup", False)
        End Try

        P.UI(oClose)
        ' Deleting the file behind the first entry makes the next start report it missing and drop
        ' it, so StartFirst becomes "&1" and no profile is open.
        IO.File.Delete(sLast)
        Assert.Equal("The profile " & sLast & " no longer exists.", WithMessage(oStart))
        Assert.Equal("&1 " & sFirst, RecentItems().First())
        Assert.Equal("VelmeVik 8.0", P.UI(Function() P.Main.Text))
    End Sub

    ''' <summary>
    ''' The expected result is AAPL, DD, IBM, MSFT, OTHER, SOURCE: one row from each source's own
    ''' name, MSFT once, the text list uppercased with its blank line skipped, and DD from the
    ''' shipped Dow list.
    ''' </summary>
    <Fact>
    Public Sub ImportAddsOnlyTheSymbolsTheProfileLacks()
        ' A map and an OmniTrader profile, both with a FocusList, and a text list.
        Dim sMap As String = P.ProfilePath("Source")
        Dim sOtp As String = IO.Path.Combine(P.AppDir, "PROFILES", "Other.otp")
        For Each sFile As String In New String() {sMap, sOtp}
            Dim oDB As DAO.Database = VCheck.modGlobals.goDBEngine.CreateDatabase(sFile, ";LANGID=0x0409;CP=1252;COUNTRY=0")
            oDB.Execute("CREATE TABLE [FocusList] ([Symbol] TEXT(20), [Country] TEXT(5), [ExchangeName] TEXT(20), [Type] SHORT)")
            oDB.Execute("INSERT INTO [FocusList] VALUES ('MSFT', 'US', 'NASDAQ', 1)")
            ' The second row is each file's own name uppercased ("SOURCE", "OTHER"), so every
            ' source adds one symbol that no other source has.
            oDB.Execute("INSERT INTO [FocusList] VALUES ('" & IO.Path.GetFileNameWithoutExtension(sFile).ToUpper() & "', 'US', 'NYSE', 1)")
            oDB.Close()
        Next
        Dim sText As String = IO.Path.Combine(P.AppDir, "list.txt")
        ' The empty line checks that a blank entry adds no symbol.
        IO.File.WriteAllLines(sText, New String() {"aapl", "", "IBM"})

        Dim sTarget As String = P.ProfilePath("Target")
        P.UI(Sub() P.Core.mnuFileNewClick(sTarget))
        ' MSFT on NASDAQ comes twice and the text list twice: each symbol is added once.
        For Each sSource As String In New String() {sMap, sOtp, sText, sText}
            P.UI(Sub() P.Core.mnuFileImportBrowseClick(sSource))
        Next
        ' File > Import Symbols lists the symbol lists shipped in Lists\US.
        P.UI(Sub() P.Field(Of ToolStripMenuItem)("mnuFileMainImport").DropDownItems.Cast(Of ToolStripItem).Single(Function(o) o.Text = "Dow").PerformClick())

        ' The target profile is read directly with DAO, so the check does not depend on the
        ' program's own view of its FocusList.
        Dim oDBTarget As DAO.Database = VCheck.modGlobals.goDBEngine.OpenDatabase(sTarget)
        Dim rs As DAO.Recordset = oDBTarget.OpenRecordset("SELECT [Symbol] FROM [FocusList] ORDER BY [Symbol]")
        Dim asSymbols As New List(Of String)
        Do While Not rs.EOF
            asSymbols.Add(CStr(rs.Fields("Symbol").Value))
            rs.MoveNext()
        Loop
        rs.Close()
        oDBTarget.Close()
        Assert.Equal(New String() {"AAPL", "DD", "IBM", "MSFT", "OTHER", "SOURCE"}, asSymbols.ToArray())
    End Sub

    <Fact>
    Public Sub ChartWindowOpensWhereTheIniKeptItAndTheWindowMenuArrangesIt()
        P.UI(Sub() P.Core.mnuFileNewClick(P.ProfilePath("Charts")))
        ' The bounds are written under the chart form's name before the chart opens, so opening it
        ' must take them from the ini.
        Ini.SaveData("frmDirectX_1", "Left", 40)
        Ini.SaveData("frmDirectX_1", "Top", 50)
        Ini.SaveData("frmDirectX_1", "Width", 300)
        Ini.SaveData("frmDirectX_1", "Height", 200)

        P.UI(Sub() P.Core.mnuViewChartsClick())
        Dim oChart As Form = P.UI(Function() Application.OpenForms.Cast(Of Form).Single(Function(o) o.Name = "frmDirectX_1"))
        Assert.Equal(New Drawing.Rectangle(40, 50, 300, 200), P.UI(Function() oChart.Bounds))
        Assert.True(P.UI(Function() P.Field(Of ToolStripMenuItem)("mnuViewCharts").Checked))

        P.UI(Sub() P.Field(Of ToolStripMenuItem)("mnuWindowTileVerticle").PerformClick())
        ' With a single chart open, tiling gives it the whole area below the menu.
        Assert.Equal(ChartsArea(), P.UI(Function() oChart.Bounds))

        P.UI(Sub() P.Field(Of ToolStripMenuItem)("mnuWindowHideShowCharts").PerformClick())
        Assert.False(P.UI(Function() oChart.Visible))
        P.UI(Sub() P.Field(Of ToolStripMenuItem)("mnuWindowHideShowCharts").PerformClick())
        Assert.True(P.UI(Function() oChart.Visible))

        ' New bounds set just before Close All must be the ones saved, so Left becomes 60 and
        ' Height 240.
        P.UI(Sub() oChart.SetBounds(60, 70, 320, 240))
        P.UI(Sub() P.Field(Of ToolStripMenuItem)("mnuWindowCloseAllCharts").PerformClick())
        Assert.True(P.UI(Function() oChart.IsDisposed))
        Assert.False(P.UI(Function() P.Field(Of ToolStripMenuItem)("mnuViewCharts").Checked))
        Assert.Equal(60, Ini.LoadData("frmDirectX_1", "Left", 0))
        Assert.Equal(240, Ini.LoadData("frmDirectX_1", "Height", 0))
    End Sub

    ''' Edit > VBA opens the script IDE, which built the shipped scripts (AppPath\VBA) at the start,
    ''' on a script; without the Pro licence it is read-only.
    <Fact>
    Public Sub EditVBAOpensTheScriptIDEOnAScript()
        P.UI(Sub() P.Core.mnuEditVBAClick())
        Dim asIDE() As String = P.UI(Function()
                                           Dim frmIDE As Form = Application.OpenForms.Cast(Of Form).First(Function(f) f.Name = "frmIDE")
                                           Dim oEditor As RichTextBox = CType(frmIDE.GetType.GetMethod("GetEditor").Invoke(frmIDE, Nothing), RichTextBox)
                                           Dim asResult() As String = {frmIDE.Visible.ToString, frmIDE.Text, oEditor.Text, oEditor.ReadOnly.ToString}
                                           frmIDE.Close()
                                           Return asResult
                                       End Function)
        ' The expected values are, in order, the IDE visible, its title naming the script, the
        ' shipped script's text, and the editor read-only.
        Assert.Equal({"True", "OmniLanguage - Range", "#Indicator" & vbCrLf & "Return High - Low", "True"}, asIDE)
        ' Building the shipped scripts at the start leaves exactly one compiled temp assembly.
        Assert.Single(IO.Directory.GetFiles(IO.Path.Combine(P.AppDir, "VBA", "Temp"), "tmpVBA*.dll"))
    End Sub

    <Fact>
    Public Sub ExitAsksWhenConfirmCloseIsOnAndClosesWhenTheUserSaysYes()
        ' Asked: No keeps the program running.
        Ini.SaveData("Options", "ConfirmClose", True)
        ' Close is posted with BeginInvoke rather than P.UI, because the confirmation is modal and
        ' would hold the window thread past P.UI's 30-second wait.
        P.Main.BeginInvoke(New MethodInvoker(Sub() P.Main.Close()))
        Dim oAsk As Form = WaitForForm("frmConfirmClose")
        ' Setting DialogResult on the modal form ends its ShowDialog, and No must cancel the
        ' close.
        P.UI(Sub() oAsk.DialogResult = DialogResult.No)
        ' The pause gives the cancelled close time to finish before the main window is checked.
        Threading.Thread.Sleep(500)
        Assert.False(P.UI(Function() P.Main.IsDisposed))

        ' Asked again: "Do not ask again" and Yes close the program and turn the question off.
        P.Main.BeginInvoke(New MethodInvoker(Sub() P.Main.Close()))
        oAsk = WaitForForm("frmConfirmClose")
        ' The answer is posted without waiting for it to run, and the test then watches the log
        ' for the exit.
        P.Main.BeginInvoke(New MethodInvoker(Sub()
                                                 CType(oAsk.Controls.Find("chkDoNotAskAgain", False)(0), CheckBox).Checked = True
                                                 oAsk.DialogResult = DialogResult.Yes
                                             End Sub))
        ' Waits up to 30 s for the exit marker in the log.
        Dim dEnd As Date = Now.AddSeconds(30)
        Do Until LogText().Contains("--- Exit ---") OrElse Now > dEnd
            Threading.Thread.Sleep(100)
        Loop
        Assert.Contains("--- Exit ---", LogText())
        ' The default of True means a False here can only come from the saved "Do not ask again".
        Assert.False(Ini.LoadData("Options", "ConfirmClose", True))
        ' The message loop has ended; the analysis thread ended before the brokers were shut down,
        ' and nothing failed after Exit.
        Assert.True(P.Ended(30000))
        ' Only the log after the exit marker is checked.
        Dim sExit As String = LogText().Substring(LogText().IndexOf("--- Exit ---"))
        ' The index must lie between 0 and the broker message's index; a missing "Analysis thread
        ' terminated." gives -1 and fails, and a missing broker message makes the upper bound -1
        ' and fails too.
        Assert.InRange(sExit.IndexOf("Analysis thread terminated."), 0, sExit.IndexOf("Broker Paper disconnected"))
        Assert.DoesNotContain("ERROR", sExit)
    End Sub

    ''' <summary>
    ''' Where the Window menu tiles the charts: the main window's client area below its menu, on the screen.
    ''' </summary>
    Private Function ChartsArea() As Drawing.Rectangle
        Return P.UI(Function()
                        Dim nMenu As Integer = P.Field(Of MenuStrip)("MainMenu1").Height
                        ' Converts the client area below the menu to screen coordinates; for
                        ' example, a 800×600 client area with a 24-pixel menu gives (0, 24, 800,
                        ' 576) before the screen offset is added.
                        Return P.Main.RectangleToScreen(New Drawing.Rectangle(0, nMenu, P.Main.ClientSize.Width, P.Main.ClientSize.Height - nMenu))
                    End Function)
    End Function

    ''' <summary>
    ''' Polls every 100 ms for up to 30 s for an open form with the given name, and throws
    ''' TimeoutException if none shows.
    ''' </summary>
    Private Function WaitForForm(ByVal sName As String) As Form
        Dim dEnd As Date = Now.AddSeconds(30)
        Do
            ' Uses Invoke directly, which the modal dialog's own message loop still serves while
            ' the window thread is inside ShowDialog.
            Dim oForm As Form = CType(P.Main.Invoke(New Func(Of Form)(Function() Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(o) o.Name = sName))), Form)
            If oForm IsNot Nothing Then Return oForm
            If Now > dEnd Then Throw New TimeoutException(sName & " did not show.")
            Threading.Thread.Sleep(100)
        Loop
    End Function
End Class
