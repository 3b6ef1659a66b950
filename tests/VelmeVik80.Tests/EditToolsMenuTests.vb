Imports System.IO
Imports System.Windows.Forms

''' <summary>
''' File > Import Symbols (an OT Scans list, and the submenu parents that no handler has) and the
''' Test menu (error handling per library, the smoke test, the program's own runs), through the
''' running program.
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

        ' The program's own runs: a test profile through the File menu's members, and the trade bar
        ' offsets of the main time frame turned into dates and back.
        Assert.Equal("Profiles: passed.", WithMessage(Sub() P.Core.mnuTestProfilesClick()))
        Assert.False(File.Exists(P.ProfilePath("Test Profile")))
        Assert.Equal("TBOs: passed.", WithMessage(Sub() P.Core.mnuTestTBOsClick()))
    End Sub

End Class
