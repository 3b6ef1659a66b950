Imports System.IO
Imports System.Windows.Forms
Imports VTBase80

''' <summary>
''' Edit > Setups through the running program: the easy setups made at the start, their editor, their
''' file and the setup column the analysis fills with them.
''' </summary>
Partial Public Class ProgramTests

    ''' <summary>
    ''' The open profile analyses the daily bars (its one time frame, voted on).
    ''' </summary>
    Private Sub AnalyseDailyBars()
        For Each sItem As String In {"NumTimeframes=1", "Periodicity_0=" & CInt(enuPeriodicity.Daily), "Compression_0=1", "Voting_0=True"}
            VTUtility80.goProfileIni.SaveData("Timeframes", sItem.Split("="c)(0), sItem.Split("="c)(1))
        Next
        VTVelmeVikDLL80.CVTMDIMain.LoadProfileTimeframes()
        VTUtility80.goOTProcessCallback.UpdateAllStrategyTables()
    End Sub

    ''' <summary>
    ''' Edit > Setups makes a setup: a column on the first time frame whose rule gives green (9);
    ''' it is the default setup, used where the analysis has no signal.
    ''' </summary>
    Private Sub EditSetup(ByVal sName As String, ByVal sFormula As String)
        WithDialog(Sub() P.Field(Of ToolStripMenuItem)("mnuEditSetups").PerformClick(), "frmEasySetups",
                   Function(f)
                       Member(Of TextBox)(f, "txtSetupName").Text = sName
                       Member(Of Button)(f, "cmdNewSetup").PerformClick()
                       Member(Of Button)(f, "cmdAddColumn").PerformClick()
                       Member(Of TextBox)(f, "txtFormula").Text = sFormula
                       Member(Of ComboBox)(f, "cmbColor").SelectedIndex = 9
                       Member(Of Button)(f, "cmdAddRule").PerformClick()
                       Member(Of ComboBox)(f, "cmbDefault").SelectedItem = sName
                       Member(Of CheckBox)(f, "chkUseDefault").Checked = True
                       Member(Of Button)(f, "cmdOK").PerformClick()
                       Return True
                   End Function)
    End Sub

    ''' <summary>
    ''' The work with setups; then the setups, their scripts and builds, and the script IDE the
    ''' setups made go again.
    ''' </summary>
    Private Sub WithSetups(ByVal oWork As Action)
        Dim bNoIDE As Boolean = VTVBA80.goIDE Is Nothing
        Dim sVBA As String = Path.Combine(P.AppDir, "VBA")
        Dim asVBA() As String = If(Directory.Exists(sVBA), Directory.GetFiles(sVBA, "*", SearchOption.AllDirectories), New String() {})
        Try
            oWork()
        Finally
            File.Delete(Path.Combine(P.AppDir, "EasySetups.xml"))
            P.UI(Sub()
                     VTUtility80.modUtilityMain.goEasySetupManager.Load(P.AppDir)
                     If bNoIDE AndAlso VTVBA80.goIDE IsNot Nothing Then VTVBA80.goIDE.Dispose()
                 End Sub)
            If Directory.Exists(sVBA) Then
                For Each sFile As String In Directory.GetFiles(sVBA, "*", SearchOption.AllDirectories).Except(asVBA)
                    File.Delete(sFile)
                Next
            End If
        End Try
    End Sub

    ''' <summary>
    ''' A setup defined in the editor (a column on the daily bars whose rule "the close rose" gives
    ''' green) is saved and read back; the analysis of a symbol whose close rose colours its square.
    ''' </summary>
    <Fact>
    Public Sub EditSetupsDefinesASetupThatIsReadBackAndColoursTheAnalysis()
        Dim oManager As IEasySetupManager = VTUtility80.modUtilityMain.goEasySetupManager
#Disable Warning BC40000
        Assert.Same(oManager, P.UI(Function() CType(P.Core.GetgoGlobals, VTUtility80.CGlobals).EasySetupsManagerVB6))
#Enable Warning BC40000
        P.UI(Sub()
                 P.Core.mnuFileNewClick(P.ProfilePath("Setups"))
                 AnalyseDailyBars()
                 Dim oTP As INSTradePeriodPC = VTUtility80.goTradePeriodMgr.GetReference("STP", "US", "NYSE", enuPeriodicity.Daily, 1)
                 Dim adDate(29) As Date, afOpen(29), afHigh(29), afLow(29), afClose(29), afVolume(29), afOI(29) As Single
                 For i As Integer = 0 To 29
                     adDate(i) = oTP.DateBarsAfter(Now, i - 29)
                     afClose(i) = 50 + i : afOpen(i) = afClose(i) : afHigh(i) = afClose(i) + 1 : afLow(i) = afClose(i) - 1 : afVolume(i) = 1000
                 Next
                 VTUtility80.goGlobals.goLoadSave.SaveData("STP", "US", "NYSE", enuSymbolType.enuSymbolTypeStock, "STP", "", enuProfileMode.enuRT, enuPeriodicity.Daily, 1, False, 30, adDate, afOpen, afHigh, afLow, afClose, afVolume, afOI, 0)
                 Watch.AddSymbol("STP", "US", "NYSE", enuSymbolType.enuSymbolTypeStock)
             End Sub)
        WithSetups(Sub()
                       EditSetup("Rising", "Close > Close[1]")
                       Assert.Contains("Timeframe=""0""", File.ReadAllText(Path.Combine(P.AppDir, "EasySetups.xml")))

                       ' Read back from its file, the rule built again by the script IDE.
                       Dim sFormula As String = Nothing
                       P.UI(Sub() oManager.Load(P.AppDir))
                       Assert.Equal("Rising", oManager.Setups.Single().Name)
                       Assert.True(oManager.UseDefaultSetupWhenNoSignal)
                       Assert.True(oManager.GetRuleFormula("Rising", 0, 1, sFormula))
                       Assert.Equal("Close > Close[1]", sFormula)

                       ' The analysis of STP (no signal: the default setup) gives its square rule 1's green (9).
                       Dim sData As String = P.UI(Function()
                                                      VTUtility80.goGlobals.SetupColumnPresent = True
                                                      Dim oAnalyze As VTProcess80.CAnalyze = VTProcess80.modMain.goAnalyzeServer.GetReference("STP", "US", "NYSE", enuSymbolType.enuSymbolTypeStock, Nothing)
                                                      Try
                                                          oAnalyze.RunAnalysis(True)
                                                          Return oAnalyze.SetupData("", enuPeriodicity.Daily, 1)
                                                      Finally
                                                          VTProcess80.modMain.goAnalyzeServer.FreeReference(oAnalyze, Nothing)
                                                          VTUtility80.goGlobals.SetupColumnPresent = False
                                                      End Try
                                                  End Function)
                       Assert.True(sData = "11:Rising:0/D1/1/1/9", sData & vbCrLf & LogText())
                   End Sub)
    End Sub

    ''' <summary>
    ''' The Setup column of View > List: while it is shown the analysis finds the setups, and the
    ''' list shows the setup whose rule holds on the symbol's last bar (V7A rose, V7B fell), also
    ''' after a second setup became the default.
    ''' </summary>
    <Fact>
    Public Sub FocusListSetupColumnShowsTheSetupTheAnalysisFound()
        Dim oGrid As DataGridView = ShowFocusList("FocusSetups", 30, "V7A")
        WriteDailyBars("V7B", 30, Function(i) 200 - i)
        P.UI(Sub()
                 Watch.AddSymbol("V7B", "US", "NYSE", enuSymbolType.enuSymbolTypeStock)
                 AnalyseDailyBars()
             End Sub)
        WithSetups(Sub()
                       Try
                           EditSetup("Rising", "Close > Close[1]")
                           P.UI(Sub() P.Core.mnuPopupColumnsSetupClick())
                           Assert.True(P.UI(Function() VTUtility80.goGlobals.SetupColumnPresent))
                           ' The symbols in use analysed again, as Edit > Strategies does.
                           P.UI(Sub() VTProcess80.modMain.goAnalyzeServer.RunAllAnalysisQueued(enuSymbolCommand.enuSymbolAnalyze))
                           Assert.Equal(New String() {"V7A|Rising", "V7B|"}, ListRows(oGrid))

                           EditSetup("Falling", "Close < Close[1]")
                           P.UI(Sub() VTProcess80.modMain.goAnalyzeServer.RunAllAnalysisQueued(enuSymbolCommand.enuSymbolAnalyze))
                           Assert.Equal(New String() {"V7A|", "V7B|Falling"}, ListRows(oGrid))
                           RightClickList(oGrid, 1, -1)
                           P.UI(Sub() P.Core.mnuPopupColumnsRemoveClick())
                           Assert.False(P.UI(Function() VTUtility80.goGlobals.SetupColumnPresent))
                       Finally
                           P.UI(Sub() P.Core.mnuViewListClick())
                       End Try
                   End Sub)
    End Sub

End Class
