Imports System.IO
Imports System.Windows.Forms
Imports VTBase80
Imports VTVotingEngine80

''' <summary>
''' The voting engine's strategies through the running program: Edit > Strategies on the profile's
''' strategy manager, the strategy voting settings, and a genetic-algorithm strategy held back by
''' its licence. Part of the program's tests, so that they run before the Exit test.
''' </summary>
Partial Public Class ProgramTests

    ''' Edit > Strategies lists the strategies of AppPath\Strategies; the one enabled joins the
    ''' profile's strategy manager on OK and stays enabled in the profile. Strategy Voting opens the
    ''' manager's own settings (frmStrategyManager), which OK saves in the profile. Editing the
    ''' genetic-algorithm strategy stops at the ARM3 licence, which is refused here; editing the
    ''' enabled one opens its blocks' dialogs (frmBlockSystems, frmBlockStops); Delete removes a
    ''' strategy.
    <Fact>
    Public Sub EditStrategiesEnablesAStrategyEditsTheVotingAndKeepsTheGABlockLicensed()
        Dim sProfile As String = P.ProfilePath("Voting")
        ' The program's icon, which the block dialogs show, as installed beside the program.
        Directory.CreateDirectory(Path.Combine(P.AppDir, "Bitmaps"))
        File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Bitmaps", "VelmeVik.ico"), Path.Combine(P.AppDir, "Bitmaps", "VelmeVik.ico"), True)
        P.UI(Sub()
                 P.Core.mnuFileNewClick(sProfile)
                 NewStrategy("Swing")
                 ' A strategy of one genetic-algorithm block.
                 Dim sLearner As String = P.AppDir & "\Strategies\Learner.ots"
                 VCheck.modGlobals.goDBEngine.CreateDatabase(sLearner, ";LANGID=0x0409;CP=1252;COUNTRY=0").Close()
                 Dim oTree As New CVotingTree
                 oTree.AddBlock(New CBlockGASignals With {.UniqueID = "GA"}, Nothing)
                 oTree.Save(sLearner, "_VotingTree", "")
             End Sub)
        Dim oVote As CStrategyManager = CType(VTUtility80.modUtilityMain.goVote, CStrategyManager)

        Dim oList As Form = WithDialog(Sub() P.Field(Of ToolStripMenuItem)("mnuEditToDoList").PerformClick(), "frmToDoList", Function(f) f)
        Dim oSelector As Object = Member(Of Object)(oList, "ctlStrategySelector")
        Dim oGrid As C1.Win.C1TrueDBGrid.C1TrueDBGrid = Member(Of C1.Win.C1TrueDBGrid.C1TrueDBGrid)(oSelector, "tdbStrategies")
        Assert.Equal(New String() {"Learner", "Swing"}, P.UI(Function() Enumerable.Range(0, 2).Select(Function(n) CStr(oGrid(n, 1))).ToArray()))
        P.UI(Sub() oSelector.GetType().GetMethod("EnableStrategy").Invoke(oSelector, New Object() {"Swing", True}))

        WithDialog(Sub() Member(Of Button)(oSelector, "cmdStrategyVoting").PerformClick(), "frmStrategyManager",
                                           Function(oDialog)
                                               Member(Of CheckBox)(oDialog, "chkExitOnReversingSignals").Checked = False
                                               Member(Of Button)(oDialog, "cmdOK").PerformClick()
                                               Return True
                                           End Function)

        P.UI(Sub()
                 oGrid.SelectedRows.Clear()
                 oGrid.SelectedRows.Add(0)
             End Sub)
        Assert.Equal("You're not authorized to use ARM3.", WithMessage(Sub() Member(Of Button)(oSelector, "cmdEdit").PerformClick()))
        ' Editing the enabled strategy (listed first now) opens its voting block's systems dialog,
        ' then its stops block's, on the stops the plug-in loader found.
        P.UI(Sub()
                 oGrid.SelectedRows.Clear()
                 oGrid.SelectedRows.Add(0)
             End Sub)
        WithDialog(Sub() Member(Of Button)(oSelector, "cmdEdit").PerformClick(), "frmBlockSystems",
                   Function(oDialog)
                       Member(Of Button)(oDialog, "cmdCancel").PerformClick()
                       Return True
                   End Function)
        Dim asStops As List(Of String) = WithDialog(Sub()
                                                    End Sub, "frmBlockStops",
                                                    Function(oDialog)
                                                        Dim asNames = Member(Of DataGridView)(oDialog, "grdStops").Rows.Cast(Of DataGridViewRow).Where(Function(o) Not o.IsNewRow).Select(Function(o) CStr(o.Cells(0).Value)).ToList()
                                                        Member(Of Button)(oDialog, "cmdCancel").PerformClick()
                                                        Return asNames
                                                    End Function)
        Assert.Equal(New String() {"Fixed Loss", "Fixed Profit", "N-Bar", "Next Pivot Point"}, asStops.ToArray())

        ' Delete, answered Yes, removes the other strategy's file.
        P.UI(Sub()
                 oGrid.SelectedRows.Clear()
                 oGrid.SelectedRows.Add(1)
             End Sub)
        Assert.Equal("Do you really want to delete the 'Learner' strategy?",
                     WithDialog(Sub() Member(Of Button)(oSelector, "cmdDelete").PerformClick(), "MessageBoxForm",
                                Function(oBox)
                                    oBox.DialogResult = DialogResult.Yes
                                    Return Member(Of String)(oBox, "msgbox_text")
                                End Function))
        P.UI(Sub() Member(Of Button)(oList, "cmdOK").PerformClick())
        Dim dEnd As Date = Now.AddSeconds(10)
        Do Until LogText().Contains("Strategies edited") OrElse Now > dEnd
            Threading.Thread.Sleep(100)
        Loop

        Assert.Equal(1, oVote.NumStrategies)
        Assert.Equal("Swing", oVote.Strategy(0))
        Assert.True(oVote.IsStrategyEnabled("Swing"))
        Assert.False(oVote.IsStrategyEnabled("Learner"))
        Assert.False(File.Exists(Path.Combine(P.AppDir, "Strategies", "Learner.ots")))
        Assert.True(File.Exists(Path.Combine(P.AppDir, "Results", "Voting.otr")))
        Dim oIni As New VCheck.CIni(sProfile, oVote.UniqueID)
        Assert.False(oIni.LoadData("General", "UseReversing", True))
        oIni.Dispose()
        Assert.Contains("Strategies edited: 1 enabled, signals to run True", LogText())
    End Sub

    ''' <summary>
    ''' The open profile's one time frame, daily, voted on by its strategies (as Edit > Timeframes
    ''' keeps it); on the program's window thread.
    ''' </summary>
    Private Shared Sub SaveDailyTimeframe()
        With VTUtility80.modUtilityMain.goProfileIni
            .SaveData("Timeframes", "NumTimeframes", 1)
            .SaveData("Timeframes", "Periodicity_0", CInt(enuPeriodicity.Daily))
            .SaveData("Timeframes", "Compression_0", 1)
            .SaveData("Timeframes", "Voting_0", True)
        End With
    End Sub

    ''' Edit > Timeframes adds a daily time frame of 300 bars (sBars) that the strategies analyse;
    ''' the strategy manager, once it has taken it.
    Private Function AddDailyTimeframeForStrategies(Optional ByVal sBars As String = "300") As CStrategyManager
        Dim oTimeframes As Form = WithDialog(Sub() P.Field(Of ToolStripMenuItem)("mnuEditVotePCs").PerformClick(), "frmTimeframes", Function(f) f)
        WithDialog(Sub() Member(Of Button)(oTimeframes, "cmdAdd").PerformClick(), "frmDataPeriodsAdd",
                   Function(oDialog)
                       Member(Of TextBox)(oDialog, "txtBars").Text = sBars
                       Member(Of Button)(oDialog, "cmdOK").PerformClick()
                       Return True
                   End Function)
        P.UI(Sub()
                 Member(Of DataTable)(oTimeframes, "mdtData").Rows(0)("Strategies") = True
                 Member(Of Button)(oTimeframes, "cmdOK").PerformClick()
             End Sub)
        Dim oVote As CStrategyManager = CType(VTUtility80.modUtilityMain.goVote, CStrategyManager)
        Dim dEnd As Date = Now.AddSeconds(10)
        Do Until P.UI(Function() oVote.NumPeriods > 0) OrElse Now > dEnd
            Threading.Thread.Sleep(100)
        Loop
        Return oVote
    End Function

    ''' Edit > Strategies: the strategy enabled, OK; the symbol in use that the analysis then stores
    ''' in the strategy's focus-list table (Nothing after 30 s).
    Private Function EnableStrategyForTheSymbolsInUse(ByVal sStrategy As String) As String
        WithDialog(Sub() P.Field(Of ToolStripMenuItem)("mnuEditToDoList").PerformClick(), "frmToDoList",
                   Function(oList)
                       Dim oSelector As Object = Member(Of Object)(oList, "ctlStrategySelector")
                       oSelector.GetType().GetMethod("EnableStrategy").Invoke(oSelector, New Object() {sStrategy, True})
                       Member(Of Button)(oList, "cmdOK").PerformClick()
                       Return True
                   End Function)
        ' The analysis stores the symbol in the strategy's focus-list table once it has analysed it.
        Dim sStored As String = Nothing
        Dim dEnd As Date = Now.AddSeconds(30)
        Do Until sStored IsNot Nothing OrElse Now > dEnd
            Threading.Thread.Sleep(100)
            sStored = P.UI(Function()
                               Dim oDB As DAO.Database = VTUtility80.modUtilityMain.goGlobals.gdbProfile
                               If Not VTUtility80.modDBUtils.DAOTableExists(oDB, "FocusList_" & sStrategy & "_2_1") Then Return Nothing
                               Dim rs As DAO.Recordset = oDB.OpenRecordset("SELECT [Symbol] FROM [FocusList_" & sStrategy & "_2_1]")
                               Dim sSymbol As String = If(rs.EOF, Nothing, CStr(rs.Fields(0).Value))
                               rs.Close()
                               Return sSymbol
                           End Function)
        Loop
        Return sStored
    End Function

    ''' Edit > Timeframes: a daily time frame added (300 bars) and ticked for the strategies reaches
    ''' the profile's strategy manager on OK. A strategy then enabled in Edit > Strategies analyses
    ''' the symbol in use (as a chart holds it) again: its vote stands in the strategy's focus list.
    <Fact>
    Public Sub EditTimeframesAndStrategiesAnalyseTheSymbolInUseAgain()
        P.UI(Sub()
                 NewStrategy("Rotation")
                 P.Core.mnuFileNewClick(P.ProfilePath("Timeframes"))
             End Sub)
        Dim oVote As CStrategyManager = AddDailyTimeframeForStrategies()
        Assert.Equal(1, oVote.NumPeriods)
        Assert.Equal(enuPeriodicity.enuPeriodDaily, oVote.Period(0).Periodicity)
        Assert.True(oVote.Period(0).AnalyzeStrategies)
        Assert.Equal(300, oVote.Period(0).MinRecs)

        ' Daily bars of ROT up to today (a wave), in use by the analysis server.
        Dim oAnalyze As VTProcess80.CAnalyze = P.UI(Function()
                                                        Dim oTP As INSTradePeriodPC = VTUtility80.modUtilityMain.goTradePeriodMgr.GetReference("ROT", "US", "NYSE", enuPeriodicity.Daily, 1)
                                                        Dim adDate(299) As Date, afClose(299), afHigh(299), afLow(299), afNone(299) As Single
                                                        For i As Integer = 0 To 299
                                                            adDate(i) = oTP.DateBarsAfter(Now, i - 299)
                                                            afClose(i) = CSng(100 + 10 * Math.Sin(i / 8.0))
                                                            afHigh(i) = afClose(i) + 1
                                                            afLow(i) = afClose(i) - 1
                                                        Next
                                                        VTUtility80.modUtilityMain.goGlobals.goLoadSave.SaveData("ROT", "US", "NYSE", enuSymbolType.Stock, "ROT", "", enuProfileMode.enuRT, enuPeriodicity.Daily, 1, False, 300, adDate, afClose, afHigh, afLow, afClose, afNone, afNone, 0)
                                                        CType(P.Core, IOTSignalWatch).AddSymbol("ROT", "US", "NYSE", enuSymbolType.Stock)
                                                        Return VTProcess80.modMain.goAnalyzeServer.GetReference("ROT", "US", "NYSE", enuSymbolType.Stock, Nothing)
                                                    End Function)
        Dim sStored As String = EnableStrategyForTheSymbolsInUse("Rotation")
        P.UI(Sub() VTProcess80.modMain.goAnalyzeServer.FreeReference(oAnalyze, Nothing))
        Assert.True(sStored = "ROT", LogText())
    End Sub

End Class
