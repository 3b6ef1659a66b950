' Moves the options dialog's settings between its controls and the INI store in goGlobals.goIni,
' plus some live globals and the group signal settings that go through goWorld. LoadOptions fills
' each control from a stored value, or from a default when the key is missing, and also reshapes
' the dialog by removing two tab pages and hiding a frame. ValidateData checks the numeric text
' boxes and stops at the first bad one with a message. SaveOptions converts the control values
' back and writes them, applying some of them to globals at once. SaveOptions converts text with
' CInt and CSng and does no checks of its own, so the values it converts are expected to have
' passed ValidateData. The structure mtGroupSignalSettings and the field mnVotingMethod carry the
' group voting settings from load to save.
#Region " imports "

Imports System.Runtime.InteropServices

Imports VTBase80
Imports VTUtility80

#End Region

Partial Public Class frmOptions
    Inherits VTBase80.frmBase

#Region " --- Property StartWithPlayback As Boolean (Write) "

    '*****************************************************************************
    'Routine:   StartWithPlayback [Write]
    'Purpose:   Auto start with playback (for Utility)
    '*****************************************************************************
    Public WriteOnly Property StartWithPlayback() As Boolean
        Set(ByVal Value As Boolean)
            ' Passed to the exception filter below, then appended under a native-info heading to
            ' the stack trace that is logged.
            Dim sError As String = String.Empty

            ' The setter only stores the value in mbStartWithPlayback; there is no getter, so that
            ' field is where the value is kept.
            Try
                'Use local variables created for that purpose
                mbStartWithPlayback = Value

            Catch ex As Exception When FilterNativeException(IntPtr.Zero, sError)
                ' The When clause runs FilterNativeException before the stack unwinds. Only when
                ' it returns True is the exception caught and logged here; otherwise it keeps
                ' propagating to the caller.
                LogError(ex, Err.Number, Err.Description, _
                    ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sError, False)
            End Try
        End Set
    End Property

#End Region

#Region " --- Private function ValidateData() As Boolean "

    ''' <summary>
    ''' Checks the numeric text boxes in a fixed order and returns False at the first failure, after
    ''' showing a localized message for that field; True means every check that applied passed. The
    ''' consensus inputs txtBars and txtPercent are checked only when optConsensus is selected.
    ''' Example: txtZoom = "0" passes IsNumeric but fails the &gt; 0 test, so the zoom message
    ''' appears and no later field is checked.
    ''' </summary>
    Private Function ValidateData() As Boolean

        If Not IsNumeric(txtConnectTime.Text) Then
            MsgBox(TL("Please enter a valid timeout value"), MsgBoxStyle.Exclamation, TL("Invalid value"))
            Return False
        End If

        If Not IsNumeric(txtSigTolerance.Text) Then
            MsgBox(TL("Please enter a valid lookback period"), MsgBoxStyle.Exclamation, TL("Invalid value"))
            Return False
        End If

        If Not IsNumeric(txtZoom.Text) Then
            MsgBox(TL("Please enter a valid Device Zoom value"), MsgBoxStyle.Exclamation, TL("Invalid value"))
            Return False
        End If

        ' This runs only after IsNumeric passed, so CInt receives numeric text. CInt rounds, so
        ' "0.4" becomes 0 and is rejected, while "0.6" becomes 1 and passes.
        If CInt(txtZoom.Text) <= 0 Then
            MsgBox(TL("Please enter a valid Device Zoom value (>0)"), MsgBoxStyle.Exclamation, TL("Invalid value"))
            Return False
        End If

        ' These rules apply only in consensus mode: bars may be 0 or more, and the percent must be
        ' above 0.
        If optConsensus.Checked Then
            If Not IsNumeric(txtBars.Text) Then
                MsgBox(TL("Please enter a valid lookback bars value"), MsgBoxStyle.Exclamation, TL("Invalid value"))
                Return False
            ElseIf CInt(txtBars.Text) < 0 Then
                MsgBox(TL("Please enter a valid lookback bars value (>=0)"), MsgBoxStyle.Exclamation, TL("Invalid value"))
                Return False
            End If

            If Not IsNumeric(txtPercent.Text) Then
                MsgBox(TL("Please enter a valid percent value"), MsgBoxStyle.Exclamation, TL("Invalid value"))
                Return False
            ElseIf CInt(txtPercent.Text) <= 0 Then
                MsgBox(TL("Please enter a valid percent value (>0)"), MsgBoxStyle.Exclamation, TL("Invalid value"))
                Return False
            End If
        End If

        If Not IsNumeric(txtMTCNumRecIncrement.Text) Then
            MsgBox(TL(""), MsgBoxStyle.Exclamation, TL("Invalid value"))
            Return False
        ElseIf CSng(txtMTCNumRecIncrement.Text) < 0 Or CSng(txtMTCNumRecIncrement.Text) > 100 Then
            MsgBox(TL("Change number of bars value needs to be between 0% and 100%."), MsgBoxStyle.Exclamation, TL("Invalid value"))
            Return False
        End If

        If Not IsNumeric(txtMTCPixelsToSwitch.Text) Then
            MsgBox(TL("Please enter a valid bar width to switch timeframes."), MsgBoxStyle.Exclamation, TL("Invalid value"))
            Return False
        ElseIf CInt(txtMTCPixelsToSwitch.Text) < 0 Then
            MsgBox(TL("Please enter a positive value for bar width to switch timeframes."), MsgBoxStyle.Exclamation, TL("Invalid value"))
            Return False
        End If

        If Not IsNumeric(txtMinMTCPixelsPerBar.Text) Then
            MsgBox(TL("Please enter a valid minimum width of Multi Timeframe Candles."), MsgBoxStyle.Exclamation, TL("Invalid value"))
            Return False
        ElseIf CInt(txtMinMTCPixelsPerBar.Text) < 0 Then
            MsgBox(TL("Negative values are not allowed for minimum width of Multi Timeframe Candles."), MsgBoxStyle.Exclamation, TL("Invalid value"))
            Return False
        End If

        ' Reached only when every applicable check above has passed.
        Return True
    End Function

#End Region

#Region " --- Private function SaveOptions() --- "

    '********************************************************************************************
    'Routine:   SaveOptions
    'Parameters:    None
    'Returns:   None
    'Purpose:   Saves all applicable options data to the INI file
    'Notes: 
    '   "FLClockViewNormal" is or may be referred to only by UI driver units
    '
    '********************************************************************************************
    Private Sub SaveOptions()

        ' Each SaveData call writes one value under a section and key. Check boxes and option
        ' buttons are stored as their Checked state and combos as SelectedIndex, which lines up
        ' with the defaults LoadOptions passes for missing keys.
        goGlobals.goIni.SaveData(INI_SECT_GENERAL, QUICKSTARTINIITEM, chkQuickStart.Checked)
        goGlobals.goIni.SaveData(INI_SECT_OPTIONS, INI_ITEM_FOLIOFN_ON_STARTUP, chkFoliofnStartup.Checked)
        goGlobals.goIni.SaveData(INI_SECT_OPTIONS, INI_ITEM_STARTUP_CHOOSE_PROFILE, optStartupChooseProfile.Checked)
        ' Text is converted here without any check, so it must already be numeric; ValidateData
        ' tests both of these boxes. CInt rounds half to even, so a tolerance of "2.5" is saved as
        ' 2 and "3.5" as 4.
        goGlobals.goIni.SaveData("WEB", "InternetTimeout", CSng(txtConnectTime.Text))
        goGlobals.goIni.SaveData(INI_SECT_SIG_SETTINGS, INI_ITEM_SIG_TOLERANCE, CInt(txtSigTolerance.Text))

        goGlobals.goIni.SaveData(INI_SECT_OPTIONS, "ConfirmConnection", chkAskRTConnect.Checked)
        goGlobals.goIni.SaveData(INI_SECT_OPTIONS, "InterPlaySort", chkPlaySort.Checked)
        ' The same choice is written under two sections, "ChartBook" and INI_SECT_OPTIONS;
        ' LoadOptions reads it back only from INI_SECT_OPTIONS.
        goGlobals.goIni.SaveData("ChartBook", "UseHistoryBar", optPlaybackHistoryBar.Checked)

        'HID8182
        goGlobals.goIni.SaveData(INI_SECT_OPTIONS, "UseHistoryBar", optPlaybackHistoryBar.Checked)

        goGlobals.goIni.SaveData(INI_SECT_OPTIONS, "ConfirmClose", chkConfirmClose.Checked)
        goGlobals.goIni.SaveData(INI_SECT_OPTIONS, "ImportIntoOnePlate", chkImportOnePlate.Checked)
        goGlobals.goIni.SaveData(INI_SECT_OPTIONS, "FLClockViewNormal", optNormal.Checked)
        goGlobals.goIni.SaveData(INI_SECT_GROUPVIEW, "MeasChart", optMeasChart.Checked)

        ' The group settings go through the mtGroupSignalSettings structure that LoadOptions
        ' filled, so any field not assigned here keeps its loaded value. mnVotingMethod is copied
        ' in as it stands.
        mtGroupSignalSettings.nVotingMethod = mnVotingMethod
        mtGroupSignalSettings.bRunStrategiesOnGroupSymbols = optChart.Checked
        ' The percent text is stored as a fraction: "60" becomes 0.6, and LoadOptions multiplies
        ' by 100 to show 60 again.
        mtGroupSignalSettings.fPercentage = CSng(txtPercent.Text) / 100
        mtGroupSignalSettings.nLoopBack = CInt(txtBars.Text)
        goWorld.SaveGroupTraderSettings(False, mtGroupSignalSettings)

        goGlobals.goIni.SaveData(INI_SECT_OPTIONS, "FutureBars", chkFutureBars.Checked)
        ' These three adjustment flags take effect at once through goGlobals, in addition to being
        ' written to the data section below.
        goGlobals.OmniDataSplitAdjustment = chkAutoStockSplits.Checked
        goGlobals.OmniDataDividendsAdjustment = chkAutoStockDividends.Checked
        goGlobals.OmniDataDistributionsAdjustment = chkAutoFundDistributions.Checked
        goGlobals.goIni.SaveData(INI_SECT_DATA, "AutoStockSplits", chkAutoStockSplits.Checked)
        goGlobals.goIni.SaveData(INI_SECT_DATA, "AutoStockDividends", chkAutoStockDividends.Checked)
        goGlobals.goIni.SaveData(INI_SECT_DATA, "AutoFundDistributions", chkAutoFundDistributions.Checked)
        goGlobals.goIni.SaveData(INI_SECT_OPTIONS, "DisableZoomWithSymDblClick", chkDisableZoomWithSymDblClick.Checked)
        goGlobals.goIni.SaveData(INI_SECT_OPTIONS, "BoostPriority", chkBoostPriority.Checked)
        ' The data server gets the new setting immediately, before it is stored.
        goIDataServer.UIDetectorFeatureEnabled = chkUserInteractionOptimizations.Checked
        goGlobals.goIni.SaveData(INI_SECT_OPTIONS, "UserInteractionOptimizations", chkUserInteractionOptimizations.Checked)
        goGlobals.goIni.SaveData(INI_SECT_FOCUS_LIST, INI_ITEM_SEPERATE, chkFLSeparate.Checked)
        goGlobals.goIni.SaveData("Global", "ParticipateInFeedback", chkParticipateInFeedback.Checked)
        goGlobals.goIni.SaveData(INI_SECT_OPTIONS, "InformMeAboutNewReleases", cmbInformMeAbout.SelectedIndex)

        ''''Edit chart behaviour
        ''''''''''''''''''''''''
        Dim newEditChartBehaviour As CChartTemplateMgr.enuEditChart   'Stores the value to save in Options.ini
        ' Select Case True picks the first option button whose Checked is True. If none is
        ' checked, the variable keeps its default (the enum value 0), and that value is what gets
        ' saved.
        Select Case True
            Case optEditChartUpdateTemplate.Checked
                newEditChartBehaviour = CChartTemplateMgr.enuEditChart.EditChartUpdateTemplate
            Case optEditChartCreateCustom.Checked
                newEditChartBehaviour = CChartTemplateMgr.enuEditChart.EditChartCreateCustomTemplate
            Case optEditChartAsk.Checked
                newEditChartBehaviour = CChartTemplateMgr.enuEditChart.EditChartAsk
        End Select
        ' Stored as the enum's integer. LoadOptions reads it back and compares it with each member
        ' to decide which button to check.
        goGlobals.goIni.SaveData(INI_SECT_OPTIONS, "EditChartBehaviour", CInt(newEditChartBehaviour))
        goGlobals.goIni.SaveData(INI_SECT_OPTIONS, INI_ITEM_AUTOCHARTTEMPLATE, chkAutomaticChartTemplate.Checked)
        goGlobals.goIni.SaveData(INI_SECT_OPTIONS, "AutoAdjustMargin", chkAutoAdjustMargin.Checked)


        ''''Chart Speed options
        '''''''''''''''''''''''
        Dim newChartSpeed As enuChartSpeed  'Stores the value to save in Options.ini
        ' Same first-checked-wins pattern. The "vote line only" button maps to ChartSpeedPoll,
        ' which is also LoadOptions' default.
        Select Case True
            Case optChartSpeedAnalyzeEntireChart.Checked
                newChartSpeed = enuChartSpeed.ChartSpeedAnalyzeEntireChart
            Case optChartSpeedVoteLineOnly.Checked
                newChartSpeed = enuChartSpeed.ChartSpeedPoll
            Case optChartSpeedCacheAllSignals.Checked
                newChartSpeed = enuChartSpeed.ChartSpeedCacheAllSignals
            Case optChartSpeedFocusListSignalOnly.Checked
                newChartSpeed = enuChartSpeed.ChartSpeedFocusListSignalsOnly
        End Select
        goGlobals.goIni.SaveData(INI_SECT_OPTIONS, "ChartSpeed", CInt(newChartSpeed))
        ' Chart speed is applied to goGlobals right away as well as being written to the INI.
        goGlobals.ChartSpeed = newChartSpeed


        'Save Multi-Timeframe Mouse Wheel Options
        goGlobals.goIni.SaveData("MTCMouseWheel", "MTZoom", optMultiTimeframeZoom.Checked)
        goGlobals.goIni.SaveData("MTCMouseWheel", "MTZAutomatic", chkMTZAutomatic.Checked)
        ' Stored as a fraction of 100: "10" becomes 0.1, which is also the default LoadOptions
        ' shows as 10.
        goGlobals.goIni.SaveData("MTCMouseWheel", "NumRecIncrement", CSng(txtMTCNumRecIncrement.Text) / 100)
        goGlobals.goIni.SaveData("MTCMouseWheel", "PixelsToSwitch", CInt(txtMTCPixelsToSwitch.Text))
        goGlobals.goIni.SaveData("MTCMouseWheel", "MinMTCPixelsPerBar", CInt(txtMinMTCPixelsPerBar.Text))
        goGlobals.goIni.SaveData("MTCMouseWheel", "MTCEnabled", chkMTCEnabled.Checked)

        '--- save multi-window settings
        goGlobals.goIni.SaveData(INI_SECT_MULTIWINDOW, "Map", cmbMultiWindowMap.SelectedIndex)
        ' Combo choices are saved by position, so reordering a combo's items changes what the
        ' stored numbers mean.
        goGlobals.goIni.SaveData(INI_SECT_MULTIWINDOW, "Charts", cmbMultiWindowCharts.SelectedIndex)
        goGlobals.goIni.SaveData(INI_SECT_MULTIWINDOW, "Positions", cmbMultiWindowPositions.SelectedIndex)

        ' Bad-tick filtering is written only when mbFilteringEnabled is set; otherwise both the
        ' stored value and goGlobals.BadTicksFilter stay as they were.
        If mbFilteringEnabled Then
            If optFilterBadTicks.Checked Then
                goGlobals.BadTicksFilter = enuBadTicksFilter.ControlsNBBOAggressive
            ElseIf optFilterBadTicksOT2008.Checked Then
                goGlobals.BadTicksFilter = enuBadTicksFilter.OT2008
            ElseIf optFilterBadTicksVT7.Checked Then
                goGlobals.BadTicksFilter = enuBadTicksFilter.VT7
            Else
                ' Every button other than the three named filters, optDontFilterBadTicks included,
                ' maps to BadTicksFilterThresholdTime. LoadOptions maps any value other than those
                ' three back to optDontFilterBadTicks, so a save followed by a load shows the same
                ' button.
                goGlobals.BadTicksFilter = enuBadTicksFilter.BadTicksFilterThresholdTime
            End If
            goGlobals.goIni.SaveData(INI_SECT_DATA_OPTIONS, "BadTicksFilter", CInt(goGlobals.BadTicksFilter))
            ' The log line records the chosen filter using the text CUtility returns for it.
            Log("Bad tick filtering set to: " & New CUtility().BadTicksFilterString(goGlobals.BadTicksFilter))
        End If

        ' If no button matches, this falls back to ModelingDataUpdateFirstUse, the same fallback
        ' LoadOptions uses. The global is set first, and that value is then written.
        Select Case True
            Case optModelingDataFirstUse.Checked
                goGlobals.ModelingDataUpdate = enuModelingDataUpdate.ModelingDataUpdateFirstUse
            Case optModelingDataWhenOpenProfile.Checked
                goGlobals.ModelingDataUpdate = enuModelingDataUpdate.ModelingDataUpdateWhenOpenProfile
            Case optModelingDataManual.Checked
                goGlobals.ModelingDataUpdate = enuModelingDataUpdate.ModelingDataUpdateManual
            Case Else
                goGlobals.ModelingDataUpdate = enuModelingDataUpdate.ModelingDataUpdateFirstUse
        End Select
        goGlobals.goIni.SaveData(INI_SECT_DATA_OPTIONS, "OptionsModelingDataUpdate", CInt(goGlobals.ModelingDataUpdate))

        'Save Option Chain Updade Frequency 
        goGlobals.OptionChainUpdateInterval = Convert.ToInt32(updownUpdateChainFrequency.Value)
        ' The line above applies the interval to goGlobals before it is stored. Convert.ToInt32
        ' rounds the up-down's Decimal half to even, so a whole number is kept.
        goGlobals.goIni.SaveData(INI_SECT_DATA_OPTIONS, "OptionChainUpdateFrequency", goGlobals.OptionChainUpdateInterval)
    End Sub

#End Region

#Region " --- Private function LoadOptions() --- "

    ''' <summary>
    ''' Reads each option into its control from the INI, or from the default passed when the key is
    ''' missing. Some values come from goGlobals or goWorld instead of the INI. Paired option
    ''' buttons are set as a value and its negation, so one of each pair is checked. The method also
    ''' removes two tab pages and hides a frame, so it changes the dialog's layout as well as its
    ''' values.
    ''' </summary>
    Private Sub LoadOptions()
        'to load the options from the INI file
        Dim LoadedEditChartBehaviour As CChartTemplateMgr.enuEditChart 'stores value from Options.ini
        Dim LoadedChartSpeed As enuChartSpeed

        ' Default start up rt method
        Dim eRTStartup As enuRTStartup = enuRTStartup.RTStartup_GoLive

        chkQuickStart.Checked = goGlobals.goIni.LoadData(INI_SECT_GENERAL, QUICKSTARTINIITEM, True)
        chkAskRTConnect.Checked = goGlobals.goIni.LoadData(INI_SECT_OPTIONS, "ConfirmConnection", True)
        chkConfirmClose.Checked = goGlobals.goIni.LoadData(INI_SECT_OPTIONS, "ConfirmClose", True)
        chkFutureBars.Checked = goGlobals.goIni.LoadData(INI_SECT_OPTIONS, "FutureBars", False)
        ' HID5154
        optNormal.Checked = goGlobals.goIni.LoadData(INI_SECT_OPTIONS, "FLClockViewNormal", True)
        ' optExtended is set to the opposite value, so whatever is stored, one button of the pair
        ' ends up checked.
        optExtended.Checked = Not optNormal.Checked

        'HID5398
        chkImportOnePlate.Checked = goGlobals.goIni.LoadData(INI_SECT_OPTIONS, "ImportIntoOnePlate", False)
        chkAutoStockSplits.Checked = goGlobals.goIni.LoadData(INI_SECT_DATA, "AutoStockSplits", True)
        chkAutoStockDividends.Checked = goGlobals.goIni.LoadData(INI_SECT_DATA, "AutoStockDividends", False)
        chkAutoFundDistributions.Checked = goGlobals.goIni.LoadData(INI_SECT_DATA, "AutoFundDistributions", True)
        chkDisableZoomWithSymDblClick.Checked = goGlobals.goIni.LoadData(INI_SECT_OPTIONS, "DisableZoomWithSymDblClick", False)
        chkBoostPriority.Checked = goGlobals.goIni.LoadData(INI_SECT_OPTIONS, "BoostPriority", True)
        chkUserInteractionOptimizations.Checked = goGlobals.goIni.LoadData(INI_SECT_OPTIONS, "UserInteractionOptimizations", True)
        chkFoliofnStartup.Checked = goGlobals.goIni.LoadData(INI_SECT_OPTIONS, INI_ITEM_FOLIOFN_ON_STARTUP, False)
        optStartupChooseProfile.Checked = goGlobals.goIni.LoadData(INI_SECT_OPTIONS, INI_ITEM_STARTUP_CHOOSE_PROFILE, False)
        optStartupOpenLastProfile.Checked = Not optStartupChooseProfile.Checked
        ' Assigning the loaded number to Text turns it into a string; with no stored value, the
        ' Single default 5.0! shows as "5".
        txtConnectTime.Text = goGlobals.goIni.LoadData("WEB", "InternetTimeout", 5.0!)
        txtSigTolerance.Text = goGlobals.goIni.LoadData(INI_SECT_SIG_SETTINGS, INI_ITEM_SIG_TOLERANCE, 0)
        chkFLSeparate.Checked = goGlobals.goIni.LoadData(INI_SECT_FOCUS_LIST, INI_ITEM_SEPERATE, False)
        chkParticipateInFeedback.Checked = goGlobals.goIni.LoadData("Global", "ParticipateInFeedback", True)
        ' The stored index goes straight into SelectedIndex. A number outside the combo's item
        ' range makes the ComboBox throw ArgumentOutOfRangeException.
        cmbInformMeAbout.SelectedIndex = goGlobals.goIni.LoadData(INI_SECT_OPTIONS, "InformMeAboutNewReleases", 1)


        ' Charts Page, Foliofn and Edit Chart Behaviour options
        chkFoliofnStartup.Enabled = goSecurity.AuthorizedFOLIOfn()
        ' With no stored value, the default is the template manager's current behaviour, so a
        ' fresh INI shows the behaviour in effect. Each of the next three buttons is set by
        ' comparing with one member, so a stored number that matches none leaves all three
        ' unchecked.
        LoadedEditChartBehaviour = goGlobals.goIni.LoadData(INI_SECT_OPTIONS, "EditChartBehaviour", CInt(goChartTemplateMgr.EditChartBehaviour))
        optEditChartUpdateTemplate.Checked = LoadedEditChartBehaviour = CChartTemplateMgr.enuEditChart.EditChartUpdateTemplate
        optEditChartCreateCustom.Checked = LoadedEditChartBehaviour = CChartTemplateMgr.enuEditChart.EditChartCreateCustomTemplate
        optEditChartAsk.Checked = LoadedEditChartBehaviour = CChartTemplateMgr.enuEditChart.EditChartAsk
        chkAutomaticChartTemplate.Checked = goGlobals.goIni.LoadData(INI_SECT_OPTIONS, INI_ITEM_AUTOCHARTTEMPLATE, True)
        chkAutoAdjustMargin.Checked = goGlobals.goIni.LoadData(INI_SECT_OPTIONS, "AutoAdjustMargin", True)

        ' Load Chart Speed option
        LoadedChartSpeed = goGlobals.goIni.LoadData(INI_SECT_OPTIONS, "ChartSpeed", CInt(enuChartSpeed.ChartSpeedPoll))
        ' Same comparison pattern; the default ChartSpeedPoll checks the "vote line only" button.
        optChartSpeedAnalyzeEntireChart.Checked = LoadedChartSpeed = enuChartSpeed.ChartSpeedAnalyzeEntireChart
        optChartSpeedVoteLineOnly.Checked = LoadedChartSpeed = enuChartSpeed.ChartSpeedPoll
        optChartSpeedCacheAllSignals.Checked = LoadedChartSpeed = enuChartSpeed.ChartSpeedCacheAllSignals
        optChartSpeedFocusListSignalOnly.Checked = LoadedChartSpeed = enuChartSpeed.ChartSpeedFocusListSignalsOnly


        'Load Multi-Timeframe Candle Mouse Wheel Options
        optMultiTimeframeZoom.Checked = goGlobals.goIni.LoadData("MTCMouseWheel", "MTZoom", False)
        optMultiTimeframeCandles.Checked = Not optMultiTimeframeZoom.Checked
        chkMTZAutomatic.Checked = goGlobals.goIni.LoadData("MTCMouseWheel", "MTZAutomatic", True)
        ' The stored fraction is shown as a percentage: the default 0.1 becomes 10, which reverses
        ' SaveOptions' division by 100.
        txtMTCNumRecIncrement.Text = 100 * goGlobals.goIni.LoadData("MTCMouseWheel", "NumRecIncrement", 0.1!)
        txtMTCPixelsToSwitch.Text = goGlobals.goIni.LoadData("MTCMouseWheel", "PixelsToSwitch", 6)
        txtMinMTCPixelsPerBar.Text = goGlobals.goIni.LoadData("MTCMouseWheel", "MinMTCPixelsPerBar", 2)
        chkMTCEnabled.Checked = goGlobals.goIni.LoadData("MTCMouseWheel", "MTCEnabled", True)
        'end Multi-Timeframe Candle Mouse Wheel Options

        'InterPlay settings
        chkPlaySort.Checked = goGlobals.goIni.LoadData(INI_SECT_OPTIONS, "InterPlaySort", True)

        'Determines wather the user wants data points to be examined at the 0 time, or set to the
        ' passed in date.

        'HID8182
        If goGlobals.goIni.LoadData(INI_SECT_OPTIONS, "UseHistoryBar", False) Then
            ' The value tested above comes only from INI_SECT_OPTIONS, not from the "ChartBook"
            ' copy that SaveOptions also writes.
            optPlaybackHistoryBar.Checked = True
        Else
            optPlaybackRightDate.Checked = True
        End If

        'Get the signal consensus settings

        goWorld.LoadGroupTraderSettings(False, mtGroupSignalSettings)
        ' After goWorld.LoadGroupTraderSettings has run on mtGroupSignalSettings, its fields drive
        ' the group controls. SaveOptions later updates this same structure and passes it back.
        optChart.Checked = mtGroupSignalSettings.bRunStrategiesOnGroupSymbols
        optConsensus.Checked = Not optChart.Checked
        txtBars.Text = mtGroupSignalSettings.nLoopBack
        mnVotingMethod = mtGroupSignalSettings.nVotingMethod

        ' The voting method is kept in mnVotingMethod for SaveOptions. Any value other than
        ' RequireConsensus or RequireAtLeast shows as majority.
        Select Case mnVotingMethod
            Case enuGroupVotingMethod.RequireConsensus
                optVoteAll.Checked = True
            Case enuGroupVotingMethod.RequireAtLeast
                optVoteAtLeast.Checked = True
            Case Else
                optVoteMajority.Checked = True
        End Select

        ' The stored fraction is shown as a percent: 0.6 becomes 60.
        txtPercent.Text = mtGroupSignalSettings.fPercentage * 100
        ' The consensus inputs are enabled only when consensus mode is selected, matching
        ' ValidateData, which checks txtBars and txtPercent only in that mode.
        EnableSingalConsensusControls(optConsensus.Checked)

        optMeasChart.Checked = goGlobals.goIni.LoadData(INI_SECT_GROUPVIEW, "MeasChart", True)
        optMeasConsensus.Checked = Not optMeasChart.Checked

        'HID6717 no longer need to proprogate confirm playback panel
        'HID9677, and set, 6717 just hid it, done for interface compatibility
        fraStartupProfile.Visible = False

        ''REMOVED THESE TWO TABS
        TabControlMain.TabPages.Remove(tabRemote)
        ' Both pages are removed every time options load, so the dialog does not show them once
        ' loading is done.
        TabControlMain.TabPages.Remove(tabLabMode)

        '--- load multi-window settings
        cmbMultiWindowMap.SelectedIndex = goGlobals.goIni.LoadData(INI_SECT_MULTIWINDOW, "Map", 0)
        ' Each multi-window combo defaults to its first item when no index is stored.
        cmbMultiWindowCharts.SelectedIndex = goGlobals.goIni.LoadData(INI_SECT_MULTIWINDOW, "Charts", 0)
        cmbMultiWindowPositions.SelectedIndex = goGlobals.goIni.LoadData(INI_SECT_MULTIWINDOW, "Positions", 0)

        ' The bad-tick buttons are set only when a tab keyed "tabData" is present. Their state
        ' comes from goGlobals.BadTicksFilter, not from the INI, and any value other than the
        ' three named filters checks optDontFilterBadTicks.
        If TabControlMain.TabPages.ContainsKey("tabData") Then
            Select Case goGlobals.BadTicksFilter          'VT-7686 Adding new option to the options panel in OT (ported quote filtering from VT7 to OT)
                Case enuBadTicksFilter.ControlsNBBOAggressive
                    optFilterBadTicks.Checked = True
                Case enuBadTicksFilter.OT2008
                    optFilterBadTicksOT2008.Checked = True
                Case enuBadTicksFilter.VT7
                    optFilterBadTicksVT7.Checked = True
                Case Else
                    optDontFilterBadTicks.Checked = True
            End Select
        End If

        'Load the option chain update frequency
        updownUpdateChainFrequency.Value = goGlobals.goIni.LoadData(INI_SECT_DATA_OPTIONS, "OptionChainUpdateFrequency", 10)

        ' The modeling data mode also comes from goGlobals, and any value outside the three known
        ' ones shows as first use.
        Select Case goGlobals.ModelingDataUpdate      'VT-14569 - Add Modeling data update options
            Case enuModelingDataUpdate.ModelingDataUpdateFirstUse
                optModelingDataFirstUse.Checked = True
            Case enuModelingDataUpdate.ModelingDataUpdateWhenOpenProfile
                optModelingDataWhenOpenProfile.Checked = True
            Case enuModelingDataUpdate.ModelingDataUpdateManual
                optModelingDataManual.Checked = True
            Case Else
                optModelingDataFirstUse.Checked = True
        End Select
        ' Writes the current global back even though the dialog has only loaded it, so the INI key
        ' exists and matches goGlobals.ModelingDataUpdate before anything is saved.
        goGlobals.goIni.SaveData(INI_SECT_DATA_OPTIONS, "OptionsModelingDataUpdate", CInt(goGlobals.ModelingDataUpdate))
    End Sub
#End Region

#Region " --- Private sub EnableSingalConsensusControls() --- "

    'Enable or disable the conntrols that get/set settings for the Signal Consensus Trader

    Private Sub EnableSingalConsensusControls(ByVal bEnable As Boolean)
        ' Enables or disables the consensus inputs and voting buttons together with the frame that
        ' holds them, all driven by one flag.
        lblAtLeast.Enabled = bEnable
        lblBars.Enabled = bEnable
        lblAtLeast.Enabled = bEnable
        txtBars.Enabled = bEnable
        txtPercent.Enabled = bEnable
        optVoteAll.Enabled = bEnable
        optVoteAtLeast.Enabled = bEnable
        optVoteMajority.Enabled = bEnable
        fraVotingMethod.Enabled = bEnable
    End Sub

#End Region

End Class
