' Sets the display text of the options form's captions and tooltips. frmOptions inherits
' VTBase80.frmBase and overrides TranslateForm. That override passes each caption string to TL and
' assigns the result to the matching control's Text property. It then attaches tooltip texts to
' controls through the form's ToolTip1 component. No statement reads the result of another, so
' assignments can be reordered or added one control at a time. The method only writes properties,
' so calling it again overwrites earlier captions and tooltips rather than adding to them.
Option Strict Off
Option Explicit On
Imports VTBase80

Partial Class frmOptions
#Region "Windows Form Designer generated code "
	Inherits VTBase80.frmBase

    ''' <summary>
    ''' Overrides makes a call through a frmBase reference run this version. The method takes no
    ''' arguments and returns nothing, so its whole effect is on the controls' Text properties and
    ''' on ToolTip1. With Option Strict Off, whatever TL returns is converted to String at runtime
    ''' when assigned to Text.
    ''' </summary>
    Protected Overloads Overrides Sub TranslateForm()
        ' The form title and the captions of tabGeneral, tabRemote and tabScreenCapture take
        ' INI_SECT_ constants as their argument instead of literal text. Changing what those
        ' constants hold therefore also changes the argument passed for these captions.
        Me.Text = TL(INI_SECT_OPTIONS)
        Me.tabGeneral.Text = TL(INI_SECT_GENERAL)
        Me.fraStartup.Text = TL("Startup Options")
        ' In Windows Forms, an & in a caption marks the next letter as the control's keyboard
        ' access key, so &Quickstart gives Alt+Q. Keep access letters distinct among controls that
        ' are visible at the same time, or the shortcut becomes ambiguous.
        Me.chkQuickStart.Text = TL("Display &Quickstart tutorial on startup.")
        Me.chkFoliofnStartup.Text = TL("Launch FOLIOfn on startup.")
        Me.chkUserInteractionOptimizations.Text = TL("Enable user interaction optimizations during real-time sessions.")
        Me.optStartupOpenLastProfile.Text = TL("Open the last profile.")
        Me.optStartupChooseProfile.Text = TL("Let me choose what profile to open.")
        Me.fraProductOptions.Text = TL("Product Options")
        Me.chkParticipateInFeedback.Text = TL("&Submit errors to Example Software Inc.")
        Me.lblInformNew.Text = TL("Inform me about new:")
        Me.fraMisc.Text = TL("Misc")
        Me.lblInternetConnection.Text = TL("Timout for internet connection attempts:")
        Me.lblSeconds.Text = TL("seconds.")
        Me.chkFLSeparate.Text = TL("&Focus List is separate from OT.")
        Me.lblRealtimeStartUp.Text = TL("Realtime starts:")
        Me.chkBoostPriority.Text = TL("Boost CPU priority while backtesting/voting.")
        Me.chkAskRTConnect.Text = TL("Ask whether to connect to the realtime datafeed on startup.")
        Me.chkConfirmClose.Text = TL("Confirm on closing of VT?")
        Me.fraTemplateOptions.Text = TL("Template Options")
        Me.optEditChartUpdateTemplate.Text = TL("When editing a chart, update the template.")
        Me.optEditChartCreateCustom.Text = TL("When editing a chart, create a custom template.")
        Me.optEditChartAsk.Text = TL("When editing a chart, ask what to do.")
        Me.chkAutomaticChartTemplate.Text = TL("Enable Automatic OmniScan List Chart Template feature.")
        Me.fraMTCZoom.Text = TL("")
        Me.chkMTZAutomatic.Text = TL("Zoom activated by MouseWheel.")
        Me.lblMTCNumRecIncrement.Text = TL("Mouse wheel changes number of displayed bars by:")
        ' Unit suffixes such as "%", "pixels." and "bars." sit on their own labels. Each is passed
        ' separately from the sentence it completes, so the two pieces are handled independently.
        Me.lblMTCNumRecIncrementPERC.Text = TL("%")
        Me.lblMTCPixelsToSwitch.Text = TL("Switch timeframes when bar reaches a width of:")
        Me.lblMTCPixelsToSwitchPX.Text = TL("pixels.")
        Me.chkMTCEnabled.Text = TL("Display Multi Timeframe Candles")
        Me.lblMinMTCPixelsPerBar.Text = TL("Minimum width of Multi Timeframe Candles:")
        Me.lblMinMTCPixelsPerBarPX.Text = TL("pixels.")
        Me.lblMTCActivates.Text = TL("MouseWheel activates:")
        Me.optMultiTimeframeZoom.Text = TL("Multi Timeframe Zooming")
        Me.optMultiTimeframeCandles.Text = TL("Multi Timeframe Candles")
        Me.fraImportOption.Text = TL("Import Option")
        Me.chkImportOnePlate.Text = TL("Import symbols into one plate")
        Me.fraSignalOptions.Text = TL("Signal Options")
        Me.lblSigTolerance.Text = TL("Lookback for Signal:")
        Me.lblSigToleranceBars.Text = TL("bars.")
        Me.tabRemote.Text = TL(INI_SECT_REMOTE)
        Me.fraDeviceSettings.Text = TL("Remote Device Settings")
        Me.lblWidth.Text = TL("Device Screen Width:")
        Me.lblHeight.Text = TL("Device Screen Height:")
        Me.lblZoom.Text = TL("Device Zoom %:")
        Me.fraOTRemoteSizing.Text = TL("OT Sizing")
        Me.lblFLFontSize.Text = TL("FL Font Size:")
        Me.lblToolbarButtonSize.Text = TL("Toolbar Button Size:")
        Me.optToolbarButtonSmall.Text = TL("Small")
        Me.optToolbarButtonMedium.Text = TL("Medium")
        Me.optToolbarButtonLarge.Text = TL("Large")
        ' Each tab page caption is set at the head of the assignments for the frames and options
        ' it holds. Keeping new controls next to their tab's caption keeps the groups readable.
        Me.tabChartOptions.Text = TL("Chart Options")
        Me.fraCharts.Text = TL("Charts")
        Me.chkAutoAdjustMargin.Text = TL("Adjust price scale margin automatically.")
        Me.tabToolbars.Text = TL("Drawing Toolbar")
        Me.chkDrawingTBQuickClick.Text = TL("Remember last used drawing command during this session.")
        Me.fraChartSpeed.Text = TL("Chart Speed for End-of-Day")
        Me.optChartSpeedAnalyzeEntireChart.Text = TL("Analyze entire chart each time.")
        Me.optChartSpeedVoteLineOnly.Text = TL("Show vote line only.")
        Me.optChartSpeedCacheAllSignals.Text = TL("Cache data and signals in memory.")
        Me.optChartSpeedFocusListSignalOnly.Text = TL("Focus List signal only.")
        Me.tabPlayback.Text = TL("Playback")
        ' The OK and Cancel captions fall between tab groups. Their place in the sequence has no
        ' effect, because no assignment depends on another.
        Me.cmdOK.Text = TL("&OK")
        Me.cmdCancel.Text = TL("&Cancel")
        Me.fraPlayback.Text = TL("Playback Mode")
        Me.fraOptions.Text = TL("Playback Options")
        Me.chkPlaySort.Text = TL("Sort in between bars")
        Me.optPlaybackHistoryBar.Text = TL("Display a &History bar on the charts.")
        Me.optPlaybackRightDate.Text = TL("Adjust the &Right date of charts.")
        Me.fraSim.Text = TL("Playback/Simulation Mode")
        ' chkFutureBars and chkFutureBarsLabMode receive the identical string, so they show the
        ' same caption. To tell them apart on screen, one of the two literals must change.
        Me.chkFutureBars.Text = TL("Allow completed bars (future data) to be visible in other time frames")
        Me.chkFutureBarsLabMode.Text = TL("Allow completed bars (future data) to be visible in other time frames")
        Me.tabScreenCapture.Text = TL(INI_SECT_SCREENCAPTURE)
        Me.chkToSWLive.Text = TL("Send captured image to SignalWatch Live")
        Me.tabGroupSignal.Text = TL("Group View")
        Me.fraGroupSignal.Text = TL("Group Signals")
        Me.fraMeas.Text = TL("Group Measurements")
        Me.optChart.Text = TL("Display based on group chart")
        Me.optConsensus.Text = TL("Display based on group consensus")
        Me.optMeasChart.Text = TL("Calculated from group chart")
        Me.optMeasConsensus.Text = TL("Calculated from average of the group members")
        Me.lblLookbackPeriod.Text = TL("Member symbols lookback period:")
        Me.lblBars.Text = TL("Bars")
        Me.fraVotingMethod.Text = TL("Voting Method")
        Me.optVoteAll.Text = TL("All member symbols must fire long or short")
        ' The "at least" wording is split across two controls. optVoteAtLeast gets the leading
        ' words, and lblAtLeast gets the rest of the sentence after the percentage entry. Both
        ' halves must change together if the wording changes.
        Me.optVoteAtLeast.Text = TL("At least")
        Me.optVoteMajority.Text = TL("Majority of longs(or shorts)")
        Me.lblAtLeast.Text = TL("% of member symbols fire long or short")
        Me.tabFocusList.Text = TL("Opportunity List")
        Me.optNormal.Text = TL("Normal")
        Me.optExtended.Text = TL("Extended")
        Me.fraLeadingIndicator.Text = TL("Leading Indicator")
        ' The trailing space belongs to the literal, so trimming it changes the string passed in.
        Me.lblViewMode.Text = TL("Display leading indicator as ")
        Me.chkDisableZoomWithSymDblClick.Text = TL("Disable zoom to plate with symbol double-click.")
        Me.fraOptionsModelingData.Text = TL("Options Modeling Batch Data Updating")
        Me.optModelingDataWhenOpenProfile.Text = TL("When Opening the Map")
        Me.optModelingDataFirstUse.Text = TL("Only If Option Trade Plan is Present In Strategy")
        Me.optModelingDataManual.Text = TL("Manual via To-Do List")

        ' From here on, each SetToolTip call attaches its text to one control on ToolTip1. A later
        ' call for the same control replaces the earlier text, and controls not listed keep
        ' whatever tooltip they already had.
        Me.ToolTip1.SetToolTip(Me.chkQuickStart, TL("On startup ask whether you want to view the quickstart tutorial."))
        Me.ToolTip1.SetToolTip(Me.chkFoliofnStartup, TL("On startup, launch the FOLIOfn interface."))
        Me.ToolTip1.SetToolTip(Me.chkParticipateInFeedback, TL("Submit errors to Example Software Inc., to help improve the product"))
        ' Combo boxes and text boxes such as cmbInformMeAbout and txtConnectTime get only a
        ' tooltip here, with no Text assignment. For these controls Text is the value the user
        ' entered or selected, so assigning it here would replace that value.
        Me.ToolTip1.SetToolTip(Me.cmbInformMeAbout, TL("Select whether you want to be informed about new releases/pre-release."))
        Me.ToolTip1.SetToolTip(Me.txtConnectTime, TL("How many seconds will OT wait to determine whether an internet connection is available."))
        Me.ToolTip1.SetToolTip(Me.chkFLSeparate, TL("Does the Focus List minimize and maximize separately from OT?"))
        Me.ToolTip1.SetToolTip(Me.cmbRealtimeStartup, TL("Select when OT connects to the Realtime datafeed."))
        Me.ToolTip1.SetToolTip(Me.chkBoostPriority, TL("Boost CPU priority when voting?"))
        Me.ToolTip1.SetToolTip(Me.chkAskRTConnect, TL("On startup, should VT ask whether to connect to the RT datafeed, or just do it?"))
        Me.ToolTip1.SetToolTip(Me.chkUserInteractionOptimizations, TL("Priotize user interaction versus data retrieval."))
        Me.ToolTip1.SetToolTip(Me.chkConfirmClose, TL("On closing VT with the X button, VT will ask if you are sure."))
        Me.ToolTip1.SetToolTip(Me.optEditChartUpdateTemplate, TL("When editing a chart, update the attached template automatically."))
        Me.ToolTip1.SetToolTip(Me.optEditChartCreateCustom, TL("When editing a chart, create a new custom template."))
        Me.ToolTip1.SetToolTip(Me.optEditChartAsk, TL("When editing a chart, ask what to do."))
        Me.ToolTip1.SetToolTip(Me.optMultiTimeframeZoom, TL("MouseWheel activates Multi Timeframe Zooming."))
        Me.ToolTip1.SetToolTip(Me.optMultiTimeframeCandles, TL("MouseWheel activates Multi Timeframe Candles."))
        Me.ToolTip1.SetToolTip(Me.chkMTZAutomatic, TL("Zooming is activated automatically by scrolling the mousewheel."))
        Me.ToolTip1.SetToolTip(Me.txtMTCNumRecIncrement, TL("Enter by how much the number of displayed bars in the chart change, when scrolling the mousewheel one click."))
        Me.ToolTip1.SetToolTip(Me.txtMTCPixelsToSwitch, TL("Enter how wide the bar is when switching to the next higher or lower timeframe."))
        Me.ToolTip1.SetToolTip(Me.chkMTCEnabled, TL("Display lower timeframe candles in the main candle (candle charts only)."))
        ' txtMinMTCPixelsPerBar reuses the caption string of lblMinMTCPixelsPerBar as its tooltip,
        ' so the entry box and its label read the same.
        Me.ToolTip1.SetToolTip(Me.txtMinMTCPixelsPerBar, TL("Minimum width of Multi Timeframe Candles:"))
        Me.ToolTip1.SetToolTip(Me.txtSigTolerance, TL("Set the lockback periods for signals."))
        Me.ToolTip1.SetToolTip(Me.cmbWidth, TL("Select the screen width of your mobile device."))
        Me.ToolTip1.SetToolTip(Me.cmbHeight, TL("Select the screen height of your mobile device."))
        Me.ToolTip1.SetToolTip(Me.txtZoom, TL("Set the zoom percentage you're using."))
        Me.ToolTip1.SetToolTip(Me.cmbFLFontSize, TL("Set the font size you want to use for the FL"))
        ' The three toolbar size options share one tooltip string, so hovering any of them shows
        ' the same sentence.
        Me.ToolTip1.SetToolTip(Me.optToolbarButtonSmall, TL("Select the size of the toolbar buttons."))
        Me.ToolTip1.SetToolTip(Me.optToolbarButtonMedium, TL("Select the size of the toolbar buttons."))
        Me.ToolTip1.SetToolTip(Me.optToolbarButtonLarge, TL("Select the size of the toolbar buttons."))
        Me.ToolTip1.SetToolTip(Me.chkAutoAdjustMargin, TL("When pulling up the voteline, adjust the margin automatically to view the strategy names."))
        Me.ToolTip1.SetToolTip(Me.chkDrawingTBQuickClick, TL("Click on drawing toolbar remembers last used menu. Right click to select another drawing tool."))
        Me.ToolTip1.SetToolTip(Me.optChartSpeedAnalyzeEntireChart, TL("Analyze symbol completely. Caching is disabled."))
        Me.ToolTip1.SetToolTip(Me.optChartSpeedVoteLineOnly, TL("Cache voteline only. When cached information is used, do not display the systems area."))
        Me.ToolTip1.SetToolTip(Me.optChartSpeedCacheAllSignals, TL("Cache data, voteline and systems area in memory."))
        Me.ToolTip1.SetToolTip(Me.optChartSpeedFocusListSignalOnly, TL("Generate FocusList signal only. Voteline is not displayed."))
        Me.ToolTip1.SetToolTip(Me.cmdOK, "Accept the changes.")
        Me.ToolTip1.SetToolTip(Me.cmdCancel, "Cancel the changes.")
        Me.ToolTip1.SetToolTip(Me.chkPlaySort, TL("Sort in between bars when using playback mode"))
        Me.ToolTip1.SetToolTip(Me.optPlaybackHistoryBar, TL("A history bar in the chart is used to mark the playback date and time."))
        Me.ToolTip1.SetToolTip(Me.optPlaybackRightDate, TL("The right date of the chart is used to mark the playback date and time."))
        Me.ToolTip1.SetToolTip(Me.optExtended, TL("The extended view of leading indicator."))
        Me.ToolTip1.SetToolTip(Me.optNormal, TL("The normal view of leading indicator."))
        Me.ToolTip1.SetToolTip(Me.chkToSWLive, TL("Send the captured image to SignalWatch Live without viewing the image"))
        ' The group view options come in two pairs, optChart with optConsensus and optMeasChart
        ' with optMeasConsensus. Each tooltip spells out whether the value comes from the group
        ' chart or from the member symbols.
        Me.ToolTip1.SetToolTip(Me.optChart, TL("Display the signals generated based on group chart"))
        Me.ToolTip1.SetToolTip(Me.optConsensus, TL("Display the consensus of signals generated from all symbols in this group"))
        Me.ToolTip1.SetToolTip(Me.optMeasChart, TL("Calculate the measurement  from the group chart"))
        Me.ToolTip1.SetToolTip(Me.optMeasConsensus, TL("Calculate the average of measurements  from all symbols in this group"))
        Me.ToolTip1.SetToolTip(Me.optVoteMajority, TL("Vote the group signal on majority of longs/shorts from member symbols"))
        Me.ToolTip1.SetToolTip(Me.optVoteAtLeast, TL("Vote the group signal if at least certain percentage of member symbols fire long or short "))
        Me.ToolTip1.SetToolTip(Me.optVoteAll, TL("Vote the group signal if all member symbols fire long or short"))
        ' lblAtLeast gets the same tooltip text as optVoteAtLeast, so hovering the label or the
        ' option shows identical help. Change both strings together to keep them matching.
        Me.ToolTip1.SetToolTip(Me.lblAtLeast, TL("Vote the group signal if at least certain percentage of member symbols fire long or short "))
    End Sub
#End Region 
End Class
