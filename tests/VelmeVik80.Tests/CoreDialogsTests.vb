Imports System.IO
Imports System.Windows.Forms
Imports VTBase80

''' <summary>
''' The core's (039) dialogs from the program's menus: Tools > Options, Help > About and a new
''' strategy from the To-Do list's strategies (frmStrategyNew on a strategy template).
''' </summary>
Partial Public Class ProgramTests

    ''' <summary>
    ''' The analysis' chart speed is Tools > Options': the one kept at the start (vote line only by
    ''' default), "Analyze entire chart each time." (the analysis' Live) after OK.
    ''' </summary>
    <Fact>
    Public Sub ToolsOptionsChartSpeedIsTheAnalysisSpeed()
        Dim oGlobals As Object = P.Core.GetgoGlobals
        Assert.Equal(enuChartSpeed.ChartSpeedPoll, CType(oGlobals.ChartSpeed, enuChartSpeed))
        P.UI(Sub() P.Core.mnuFileNewClick(P.ProfilePath("ChartSpeed")))
        Try
            WithDialog(Sub() P.Core.mnuToolsOptionsClick(), "frmOptions",
                       Function(f)
                           Member(Of RadioButton)(f, "optChartSpeedAnalyzeEntireChart").Checked = True
                           Member(Of Button)(f, "cmdOK").PerformClick()
                           Return True
                       End Function)
            Assert.Equal(enuChartSpeed.Live, CType(oGlobals.ChartSpeed, enuChartSpeed))
        Finally
            Ini.SaveData("Options", "ChartSpeed", CInt(enuChartSpeed.ChartSpeedPoll))
            oGlobals.ChartSpeed = enuChartSpeed.ChartSpeedPoll
        End Try
    End Sub

    ''' <summary>
    ''' Tools > Options shows the internet timeout kept, refuses a bad one with its message and saves
    ''' a good one on OK; Help > About shows the product and the edition of the licence.
    ''' </summary>
    <Fact>
    Public Sub ToolsOptionsChecksAndSavesAndHelpAboutShowsTheProduct()
        Dim fOldTimeout As Single = Ini.LoadData("WEB", "InternetTimeout", 5.0!)
        ' The Tools menu works once a profile is open (the group signal settings are the profile's).
        P.UI(Sub() P.Core.mnuFileNewClick(P.ProfilePath("Options")))
        Try
            Ini.SaveData("WEB", "InternetTimeout", 9.0!)
            Dim sShown As String = ""
            Dim oOptions As Form = WithDialog(Sub() P.Core.mnuToolsOptionsClick(), "frmOptions",
                                              Function(f)
                                                  sShown = Member(Of TextBox)(f, "txtConnectTime").Text
                                                  Member(Of TextBox)(f, "txtConnectTime").Text = ""
                                                  Return f
                                              End Function)
            Assert.Equal("9", sShown)
            Assert.Contains("Please enter a valid timeout value", WithMessage(Sub() Member(Of Button)(oOptions, "cmdOK").PerformClick()))
            P.UI(Sub()
                     Member(Of TextBox)(oOptions, "txtConnectTime").Text = "12"
                     Member(Of Button)(oOptions, "cmdOK").PerformClick()
                 End Sub)
            Assert.Equal(12.0!, CSng(Ini.LoadData("WEB", "InternetTimeout", 0.0!)))
        Finally
            Ini.SaveData("WEB", "InternetTimeout", fOldTimeout)
        End Try

        Assert.Equal("VelmeVik 8.0", WithDialog(Sub() P.Core.mnuHelpAboutClick(), "frmAbout",
                                                Function(f)
                                                    Dim sProduct As String = Member(Of Label)(f, "lblProductName").Text
                                                    Member(Of Button)(f, "cmdOK").PerformClick()
                                                    Return sProduct
                                                End Function))
    End Sub

    ''' <summary>
    ''' New in the To-Do list's strategies offers the template the program ships (Classic: the MA
    ''' Crossover system voted, then a stops block), refuses an empty name with its message and makes
    ''' the strategy of the name typed, enabled, opening its blocks' dialogs: the voting block's
    ''' offers the systems the loader found, and Dual MA is added there; edited again, MA Crossover
    ''' is removed. The profile reopened runs the strategy on Dual MA alone: the analysis of two
    ''' symbols gives its votes, and View > List shows a symbol's signal and strategy.
    ''' </summary>
    <Fact>
    Public Sub ToDoListNewStrategyFromTheShippedTemplateTakesTheSystemsChosen()
        Dim sProfile As String = P.ProfilePath("NewStrategy")
        P.UI(Sub() P.Core.mnuFileNewClick(sProfile))
        Dim oList As Form = WithDialog(Sub() P.Field(Of ToolStripMenuItem)("mnuEditToDoList").PerformClick(), "frmToDoList", Function(f) f)
        Try
            Dim oSelector As Object = Member(Of Object)(oList, "ctlStrategySelector")
            Dim oNew As Form = WithDialog(Sub() Member(Of Button)(oSelector, "cmdNew").PerformClick(), "frmStrategyNew", Function(f) f)
            Assert.Equal("Classic", P.UI(Function() Member(Of ComboBox)(oNew, "cmbStrategyBase").Text))
            Assert.Equal("Enter a name for the new strategy.", WithMessage(Sub() Member(Of Button)(oNew, "cmdOK").PerformClick()))
            P.UI(Sub() Member(Of TextBox)(oNew, "txtStrategyName").Text = "Made New")
            Dim asAdded()() As String = EditSystems(Sub() Member(Of Button)(oNew, "cmdOK").PerformClick(),
                                                    Sub(f)
                                                        Member(Of ComboBox)(f, "cboSystem").SelectedItem = "Dual MA"
                                                        Member(Of Button)(f, "cmdAdd").PerformClick()
                                                    End Sub)
            Assert.Contains("MA Crossover", asAdded(0))
            Assert.Equal({"MA Crossover", "Dual MA"}, asAdded(1))
            Assert.True(P.UI(Function() CType(VTUtility80.modUtilityMain.goVote, VTVotingEngine80.CStrategyManager).IsStrategyEnabled("Made New")))

            Dim oGrid As C1.Win.C1TrueDBGrid.C1TrueDBGrid = Member(Of C1.Win.C1TrueDBGrid.C1TrueDBGrid)(oSelector, "tdbStrategies")
            P.UI(Sub()
                     oGrid.SelectedRows.Clear()
                     oGrid.SelectedRows.Add(Enumerable.Range(0, oGrid.Splits(0).Rows.Count).Single(Function(n) CStr(oGrid(n, 1)) = "Made New"))
                 End Sub)
            Assert.Equal({"Dual MA"}, EditSystems(Sub() Member(Of Button)(oSelector, "cmdEdit").PerformClick(),
                                                  Sub(f)
                                                      Dim grdSystems As DataGridView = Member(Of DataGridView)(f, "grdSystems")
                                                      grdSystems.ClearSelection()
                                                      grdSystems.Rows(0).Selected = True
                                                      Member(Of Button)(f, "cmdRemove").PerformClick()
                                                  End Sub)(1))
            P.UI(Sub() Member(Of Button)(oList, "cmdOK").PerformClick())
            ' The profile's daily time frame for the strategies, and two symbols' daily bars that
            ' rise to bar 150, fall to 102 and jump on the last bar: NSA to 200, where its 5-bar
            ' average (122.8) crosses over its 20-bar one (115.45), NSB to 130, over the 20-bar
            ' average (111.95) but not the 5-bar one over it (108.8).
            For Each oJump As KeyValuePair(Of String, Single) In {New KeyValuePair(Of String, Single)("NSA", 200), New KeyValuePair(Of String, Single)("NSB", 130)}
                WriteDailyBars(oJump.Key, 300, Function(i) If(i = 299, oJump.Value, If(i < 150, 100 + i, 400 - i)))
            Next
            P.UI(Sub()
                     SaveDailyTimeframe()
                     For Each sSymbol As String In {"NSA", "NSB"}
                         CType(P.Core, IOTSignalWatch).AddSymbol(sSymbol, "US", "NYSE", enuSymbolType.enuSymbolTypeStock)
                     Next
                 End Sub)

            P.UI(Sub() P.Core.mnuFileOpenClick(sProfile))
            Dim oBlock As VTVotingEngine80.CBlockClassicOTVoting = P.UI(Function() CType(VTUtility80.modUtilityMain.goVote, VTVotingEngine80.CStrategyManager).Strategy("Made New").GetClassicOTVotingBlock)
            Assert.Equal({"Dual MA"}, Member(Of DataTable)(oBlock, "mdtSystems").Rows.Cast(Of DataRow).Select(Function(r) CStr(r("System"))))

            ' The two symbols analysed: the strategy's orders are Dual MA's votes, long on bar 5,
            ' short on bar 158 (its 5-bar average, 244, under the 20-bar one, 244.9; the close
            ' went under the 20-bar average on bar 156, MA Crossover's vote), long on NSA's last
            ' bar, none on NSB's.
            Dim asOrders() As String = {"NSA", "NSB"}.Select(Function(sSymbol) sSymbol & ":" & String.Join(",", StrategyOrders(sSymbol).Select(Function(o) If(o.bLong, "L", "S") & o.nSigEntryRec))).ToArray
            Assert.Equal({"NSA:L5,S158,L299", "NSB:L5,S158"}, asOrders)
            ' View > List at the main (daily) time frame: NSB's short, entered on bar 159, is still
            ' open on its last bar, a trading short (32768) of Made New.
            P.UI(Sub()
                     P.Core.mnuViewListClick()
                     P.Core.mnuPopupColumnsSignalClick()
                     P.Core.mnuPopupColumnsStrategyNameClick()
                 End Sub)
            Dim oListGrid As DataGridView = ListGrid()
            Dim dListEnd As Date = Now.AddSeconds(30)
            Do Until ListRows(oListGrid).Contains("NSB|32768|Made New") OrElse Now > dListEnd
                Threading.Thread.Sleep(100)
            Loop
            Assert.Contains("NSB|32768|Made New", ListRows(oListGrid))
            P.UI(Sub() P.Core.mnuViewListClick())
        Finally
            P.UI(Sub()
                     If oList.Visible Then oList.Close()
                     CType(VTUtility80.modUtilityMain.goVote, VTVotingEngine80.CStrategyManager).DeleteStrategy("Made New")
                 End Sub)
        End Try
    End Sub

    ''' <summary>
    ''' A strategy's blocks edited as their dialogs open (oOpen): the voting block's systems, which
    ''' oEdit changes before OK, then the stops block's, cancelled, or changed by oStops before OK.
    ''' The systems the first dialog offered, and those it listed on OK.
    ''' </summary>
    Private Function EditSystems(ByVal oOpen As Action, ByVal oEdit As Action(Of Form), Optional ByVal oStops As Action(Of Form) = Nothing) As String()()
        Dim asSystems()() As String = WithDialog(oOpen, "frmBlockSystems",
                                                 Function(f)
                                                     Dim asOffered() As String = Member(Of ComboBox)(f, "cboSystem").Items.Cast(Of String).ToArray
                                                     oEdit(f)
                                                     Dim dtSystems As DataTable = CType(Member(Of DataGridView)(f, "grdSystems").DataSource, DataTable)
                                                     Member(Of Button)(f, "cmdOK").PerformClick()
                                                     Return {asOffered, dtSystems.Select("", "", DataViewRowState.CurrentRows).Select(Function(r) CStr(r("System"))).ToArray}
                                                 End Function)
        WithDialog(Sub()
                   End Sub, "frmBlockStops",
                   Function(f)
                       If oStops IsNot Nothing Then oStops(f)
                       Member(Of Button)(f, If(oStops Is Nothing, "cmdCancel", "cmdOK")).PerformClick()
                       Return True
                   End Function)
        Return asSystems
    End Function

    ''' <summary>The orders of the profile's strategy on sSymbol, once analysed (at the daily time frame).</summary>
    Private Function StrategyOrders(ByVal sSymbol As String) As COrderStrategy()
        Dim oAnalyze As VTProcess80.CAnalyze = P.UI(Function()
                                                        Dim oReference As VTProcess80.CAnalyze = VTProcess80.modMain.goAnalyzeServer.GetReference(sSymbol, "US", "NYSE", enuSymbolType.Stock, Nothing)
                                                        VTUtility80.modUtilityMain.goOTProcessCallback.CmdRequestAddSymbolToAnalyze("", "", sSymbol, "US", "NYSE", enuSymbolType.Stock, enuSymbolCommand.enuSymbolAnalyze, enuSymbolTestPriority.enuPriorityBulk, enuProcessRequire.enuTestCommandAnalyze, enuNeuralNetworkPass.enuAnalyze)
                                                        Return oReference
                                                    End Function)
        Dim dEnd As Date = Now.AddSeconds(30)
        Do Until P.UI(Function() oAnalyze.SignalsPC("", enuPeriodicity.Daily, 1) IsNot Nothing) OrElse Now > dEnd
            Threading.Thread.Sleep(100)
        Loop
        Return P.UI(Function()
                        Dim aoOrders() As COrderStrategy = Nothing
                        oAnalyze.SignalsPC("", enuPeriodicity.Daily, 1).GetOrders(enuPeriodicity.Daily, 1, aoOrders)
                        VTProcess80.modMain.goAnalyzeServer.FreeReference(oAnalyze, Nothing)
                        Return If(aoOrders, {})
                    End Function)
    End Function

    ''' <summary>
    ''' The seasonality module the program made at its start shows a symbol's window; its Settings
    ''' show the module's values, refuse an empty threshold with their message and save a good one.
    ''' </summary>
    <Fact>
    Public Sub SeasonalityModuleSettingsCheckAndSave()
        Dim oModule As ISeasonalityModuleBase = CType(P.Core.GetgoGlobals, Object).goSeasonalityModule
        P.UI(Sub() oModule.ShowUI("SEA", "US", "NYSE", enuSymbolType.enuSymbolTypeStock))
        Dim oWindow As Form = P.UI(Function() Application.OpenForms.Cast(Of Form).Single(Function(f) f.GetType().Name = "frmSeasonality"))
        Try
            Dim sShown As String = ""
            Dim oSettings As Form = WithDialog(Sub() Member(Of Button)(oWindow, "cmdSettings").PerformClick(), "frmSeasonalitySettings",
                                               Function(f)
                                                   sShown = Member(Of TextBox)(f, "txtThresholdAvg").Text
                                                   Member(Of TextBox)(f, "txtThresholdAvg").Text = ""
                                                   Return f
                                               End Function)
            Assert.Equal("3.0", sShown)
            Assert.Contains("needs to be numeric", WithMessage(Sub() Member(Of Button)(oSettings, "cmdOK").PerformClick()))
            ' OK asks first whether the daily bars loaded should cover the years analysed (No here).
            Assert.Contains("not enough", WithDialog(Sub()
                                                         Member(Of TextBox)(oSettings, "txtThresholdAvg").Text = "4"
                                                         Member(Of Button)(oSettings, "cmdOK").PerformClick()
                                                     End Sub, "MessageBoxForm",
                                                     Function(oBox)
                                                         oBox.DialogResult = DialogResult.No
                                                         Return Member(Of String)(oBox, "msgbox_text")
                                                     End Function))
            Assert.Equal(0.04!, CSng(Ini.LoadData("SeasonalityModule", "ThresholdAvg", 0.0!)))
        Finally
            P.UI(Sub() oModule.Dispose())
            Ini.DeleteSection("SeasonalityModule")
        End Try
    End Sub

End Class
