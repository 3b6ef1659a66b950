Imports System.IO
Imports System.Windows.Forms

''' <summary>
''' Edit > Strategies, File > Import Symbols (an OT Scans list, the submenu parents that no handler
''' has) and the Test menu's error handling and smoke test, through the running program.
''' </summary>
Partial Public Class ProgramTests

    Private Shared Function Find(Of T As Control)(ByVal oForm As Form, ByVal sName As String) As T
        Return CType(oForm.Controls.Find(sName, True).First(), T)
    End Function

    Private Sub WaitForLog(ByVal sText As String)
        Dim dEnd As Date = Now.AddSeconds(20)
        Do Until LogText().Contains(sText) OrElse Now > dEnd
            Threading.Thread.Sleep(100)
        Loop
        Assert.Contains(sText, LogText())
    End Sub

    <Fact>
    Public Sub EditStrategiesSavesTheProfilesTestSettingsAndAnalysesAgain()
        P.UI(Sub() P.Core.mnuFileNewClick(P.ProfilePath("Strategies")))
        VTUtility80.modUtilityMain.goProfileIni.SaveData("Time Periods", "LenBT", 200)
        Dim sShown As String = WithDialog(Sub() P.Core.mnuEditToDoListClick(), "frmToDoList",
                                          Function(oDialog)
                                              Dim sText As String = Find(Of TextBox)(oDialog, "txtBackTest").Text
                                              Find(Of TextBox)(oDialog, "txtBackTest").Text = "150"
                                              Find(Of Button)(oDialog, "cmdOK").PerformClick()
                                              Return sText
                                          End Function)
        Assert.Equal("200", sShown)
        WaitForLog("Strategies: run signals True, train False, test settings changed True")
        Assert.Equal(150, CInt(VTUtility80.modUtilityMain.goProfileIni.LoadData("Time Periods", "LenBT", 0)))
    End Sub

    <Fact>
    Public Sub FileImportSymbolsTakesAnOTScansListAndItsMenusFollowTheProfile()
        InstallOmniData()
        Dim sProfile As String = P.ProfilePath("Scans")
        P.UI(Sub() P.Core.mnuFileNewClick(sProfile))
        ' The File menu enables Import Symbols for the open profile; Help shows the web pages' menu
        ' while no GXTrader is connected.
        P.UI(Sub() P.Field(Of ToolStripMenuItem)("mnuFile").PerformClick())
        Assert.True(P.UI(Function() P.Field(Of ToolStripMenuItem)("mnuFileMainImport").Enabled))
        P.UI(Sub() P.Field(Of ToolStripMenuItem)("mnuHelp").PerformClick())
        Assert.True(P.UI(Function() P.Field(Of ToolStripMenuItem)("mnuHelpDalrizaOnTheWeb").Available))

        ' The list picked in the dialog gives the profile its symbols, once each.
        For nTimes As Integer = 1 To 2
            WithDialog(Sub() P.Core.mnuFileImportFromOtherProductsClick(True, ""), "Form",
                       Function(oDialog)
                           Dim oLists As GalteRix.ctlOmniScans = oDialog.Controls.OfType(Of GalteRix.ctlOmniScans).Single()
                           If Not oLists.SelectItem("Picks") AndAlso oLists.SelectItem(GalteRix.CSymbolListManager.MYSYMBOLS_FOLDER_NAME) Then
                               oLists.NewList("Picks")
                               oLists.AddSymbols(New String() {"AAA", "BBB"})
                           End If
                           oDialog.AcceptButton.PerformClick()
                           Return True
                       End Function)
            WaitForLog("Imported " & If(nTimes = 1, 2, 0) & " symbols of the OT Scans list")
        Next
        Dim asSymbols As New List(Of String)
        P.UI(Sub()
                 Dim rs As DAO.Recordset = CType(P.Core.GetgoGlobals, Object).gdbProfile.OpenRecordset("SELECT [Symbol] FROM [FocusList] ORDER BY [Symbol]")
                 Do While Not rs.EOF
                     asSymbols.Add(CStr(rs.Fields("Symbol").Value))
                     rs.MoveNext()
                 Loop
                 rs.Close()
             End Sub)
        Assert.Equal(New String() {"AAA", "BBB"}, asSymbols.ToArray())
    End Sub

    <Fact>
    Public Sub TestMenuErrorHandlingOfEachLibraryAndTheSmokeTestOverAll()
        Dim nBefore As Integer = LogText().Split(New String() {"Testing error handling"}, StringSplitOptions.None).Length
        P.UI(Sub()
                 P.Core.mnuTestErrorHandlingSolvedClick()
                 P.Core.mnuTestErrorHandlingLoadSaveUnsolvedClick()
                 P.Core.mnuTestErrorHandlingIndicatorSolvedClick()
                 P.Core.mnuTestErrorHandlingMeasureUnsolvedClick()
             End Sub)
        Dim sLog As String = LogText()
        Assert.Equal(nBefore + 4, sLog.Split(New String() {"Testing error handling"}, StringSplitOptions.None).Length)
        Assert.Contains("CVTMDIMain.TestErrorHandling", sLog)
        Assert.Contains("CProcessLib.TestErrorHandling", sLog)
        Assert.Contains("CLibraryBase.TestErrorHandling", sLog)

        ' The smoke test: every library's solved bug logged (the exchange manager's is also shown).
        Assert.Equal("Testing error handling", WithMessage(Sub() P.Core.mnuTestSmokeClick()))
        Assert.Equal("8 libraries passed.", WithMessage(Sub()
                                                         End Sub))
        WaitForLog("Smoke test: 8 libraries passed.")
    End Sub

End Class
