' Declares the handlers behind the main window: lifecycle and rendering calls, per-window mouse
' and keyboard events keyed by a Short window ID, timer ticks, and one method per menu command.
' The menu commands include large groups of test runs and list-column toggles. VTStatus and
' CloseVT expose start-up and shutdown state, and RunSmokeTest and RunFullTest return diagnostics
' through ByRef arguments. Adding any member forces a change to every implementer.
Imports System.Runtime.InteropServices

<Guid("4768C414-06D1-4AE3-B027-E1A82D1DB3B7")> _
Public Interface IVTMDIMain

    <Guid("EB2F2E97-887C-451c-A225-F8D9F3E94235")> _
    Enum enuPasteSymbolsAction
        DefaultPasteAction
        PasteSymbolsNewGroup
        PasteSymbolsAutoGroup
    End Enum

    ''' <summary>
    ''' Typed As Object, so any member use on the result is late-bound.
    ''' </summary>
    ReadOnly Property GetgoGlobals() As Object
    ''' <summary>
    ''' Results come back only through the two ByRef Booleans, so a caller must pass variables to
    ''' read them.
    ''' </summary>
    Sub VTStatus(ByRef bInitialized As Boolean, ByRef bExiting As Boolean)
    Sub CloseVT(ByVal nMethod As enumShutdownMethod)
    ''' <summary>
    ''' Both return a message and a run time ByRef; RunFullTest adds a third ByRef string.
    ''' </summary>
    Function RunSmokeTest(ByRef sDiagnosticMsg As String, ByRef fTotalRunTime As Single) As Boolean
    Function RunFullTest(ByRef sDiagnosticMsg As String, ByRef fTotalRunTime As Single, ByRef sCulpritsEmails As String) As Boolean
    Sub FormLoad()
    Sub SubmitLogs()
    ''' <summary>
    ''' The window ID matches the one the Form event handlers receive.
    ''' </summary>
    Sub HandleCreated(ByVal nWindowID As Short, ByVal hWnd As Integer)
    Sub PreventShadows(ByVal bRender As Boolean)
    Sub PresentDirectX()
    Sub DisplayChanged()
    Sub FormMove(ByVal nWindowID As Short)
    Sub FormResize(ByVal nWindowID As Short)
    Sub FormDblClick(ByVal nWindowID As Short)
    ''' <summary>
    ''' Down, move and up take button, shift and coordinates ByRef, so the handler can change the
    ''' caller's values. FormMouseWheel takes them ByVal and cannot.
    ''' </summary>
    Sub FormMouseDown(ByVal nWindowID As Short, ByRef nButton As Short, ByRef nShift As Short, ByRef fX As Single, ByRef fY As Single)
    Sub FormMouseMove(ByVal nWindowID As Short, ByRef nButton As Short, ByRef nShift As Short, ByRef fX As Single, ByRef fY As Single)
    Sub FormMouseUp(ByVal nWindowID As Short, ByRef nButton As Short, ByRef nShift As Short, ByRef fX As Single, ByRef fY As Single)
    Sub FormMouseWheel(ByVal nWindowID As Short, ByVal nButton As Short, ByVal nShift As Short, ByVal nDelta As Integer, ByVal fX As Single, ByVal fY As Single)
    Sub FormMouseLeave(ByVal nWindowID As Short)
    ''' <summary>
    ''' nKeyAscii is ByRef in both key handlers, so a handler can change the key value the caller
    ''' sees afterwards.
    ''' </summary>
    Sub FormKeyDown(ByVal nWindowID As Short, ByRef nKeyAscii As Short, ByRef nShift As Short)
    Sub FormKeyPress(ByVal nWindowID As Short, ByRef nKeyAscii As Short)
    Function FormatSubscriptionsInfo() As String

    ' Main navigation menu
    Sub mnuEditBrokerSettingsClick()
    Sub mnuEditTradePlansClick()
    Sub mnuEditPatternsClick()
    Sub mnuEditToDoListClick()
    Sub mnuEditEliteTraderClick()
    Sub mnuEditVotePCsClick()
    Sub mnuEditVBAClick()
    Sub mnuExchangeEditClick()
    Sub mnuFileImportDataClick()
    Sub mnuPopupAddSymbolClick()
    ''' <summary>
    ''' Takes the paste mode as an enuPasteSymbolsAction value.
    ''' </summary>
    Sub mnuPopupFLPasteSymbolsClick(ByVal pasteAction As enuPasteSymbolsAction)
    Sub mnuPopupEditTransformMultiplierClick()
    Sub mnuPopupPlaybackBookmarksClick()
    Sub mnuPopupPlaybackLabmodeClick()
    Sub mnuPopupPositionsClosePositionClick()
    Sub mnuPopupPositionsPropertiesClick()
    Sub mnuPrintReportsClick()
    Sub mnuToolsClick()
    Sub mnuHelpDalrizaClubClick()
    Sub mnuHolidayEditClick()
    Sub mnuViewBrokerageClick()
    Sub mnuViewQuickTradeClick()
    Sub mnuViewPositionsClick()
    Sub mnuViewFulcrumManagerClick()
    Sub mnuViewTradeThrottleClick()

    ''' <summary>
    ''' Unlike the parameterless handlers around them, these receive a profile name, caption or file
    ''' path from the caller.
    ''' </summary>
    Sub mnuFileDeleteClick(ByVal sProfile As String)
    Sub mnuFileNewClick(ByVal sProfile As String)
    Sub mnuFileOpenClick(ByVal sProfile As String)
    Sub mnuFileOpenProfileClick(ByVal sProfileName As String)
    Sub mnuFileImportListClick(ByVal sCaption As String)
    ''' <summary>
    ''' Takes a bScans flag along with the file name.
    ''' </summary>
    Sub mnuFileImportFromOtherProductsClick(ByVal bScans As Boolean, ByVal sFile As String)
    Sub mnuFileImportBrowseClick(ByVal sFile As String)
    Sub mnuFileSaveAsClick(ByVal sProfile As String)
    Sub mnuEditSymbolListClick()
    Sub mnuEditTransformClick()
    Sub mnuToolsOptionsClick()
    Sub mnuToolsImportPriorSettingsClick()
    Sub mnuToolsMoneyZoneClick()
    Sub mnuToolsInitializeDatafeedClick()
    Sub mnuToolsDisconnectClick()
    Sub mnuToolsEnableGeometryServerClick()
    Sub mnuToolsDisableGeometryServerClick()
    ''' <summary>
    ''' Takes the manual's path as an argument instead of resolving it itself.
    ''' </summary>
    Sub mnuHelpManualClick(ByVal sPath As String)
    Sub mnuHelpContentsClick()
    Sub mnuHelpIndicatorsSystemsClick()
    Sub mnuWhatsNewClick()
    Sub mnuHelpTutorialsClick()
    Sub mnuHelpVelmeVikHomeClick()
    Sub mnuHelpTechnicalSupportClick()

    Sub mnuHelpForumClick()
    Sub mnuHelpRegistrationClick()
    Sub mnuHelpAboutClick()

    ''' <summary>
    ''' Test commands are parameterless except mnuTestMeasurementSpecificClick, which takes a
    ''' measurement name. Each error-handling area comes as a Solved and Unsolved pair.
    ''' </summary>
    Sub mnuTestAllFullRunClick()
    Sub mnuTestAllShortRunClick()
    Sub mnuTestAlertsClick()
    Sub mnuTestChartBookClick()
    Sub mnuTestChartingClick()
    Sub mnuTestDataFeedsClick()
    Sub mnuTestSizingClick()
    Sub mnuTestSmokeClick()
    Sub mnuTestFullTestClick()
    Sub mnuTestTBOsClick()
    Sub mnuTestProfilesClick()
    Sub mnuTestLocaleSetToInternationalClick()
    Sub mnuTestLocaleResetToEnglishClick()
    Sub mnuTestEditListClick()
    Sub mnuTestErrorHandlingSolvedClick()
    Sub mnuTestErrorHandlingUnsolvedClick()
    Sub mnuTestErrorHandlingExchangeMgrSolvedClick()
    Sub mnuTestErrorHandlingExchangeMgrUnSolvedClick()
    Sub mnuTestErrorHandlingGraphsSolvedClick()
    Sub mnuTestErrorHandlingGraphsUnsolvedClick()
    Sub mnuTestErrorHandlingIndicatorSolvedClick()
    Sub mnuTestErrorHandlingIndicatorUnsolvedClick()
    Sub mnuTestErrorHandlingMeasureSolvedClick()
    Sub mnuTestErrorHandlingMeasureUnsolvedClick()
    Sub mnuTestErrorHandlingLoadSaveSolvedClick()
    Sub mnuTestErrorHandlingLoadSaveUnsolvedClick()
    Sub mnuTestErrorHandlingControlsSolvedClick()
    Sub mnuTestErrorHandlingControlsUnsolvedClick()
    Sub mnuTestErrorHandlingReportingEngineSolvedClick()
    Sub mnuTestErrorHandlingReportingEngineUnsolvedClick()
    Sub mnuTestExchangeInfoClick()
    Sub mnuTestFileMenusClick()
    Sub mnuTestGraphicalObjectsClick()
    Sub mnuTestIndicatorsClick()
    Sub mnuTestLinksClick()
    Sub mnuTestTransformsClick()
    Sub mnuTestMeasurementsAllShortRunClick()
    Sub mnuTestMeasurementsAllFullRunClick()
    Sub mnuTestMeasurementSpecificClick(ByVal sMeasurement As String)
    Sub mnuTestUserInterfaceRandomClick()
    Sub mnuTestUserInterfaceSpecificRandomClick()
    Sub mnuTestPageUpDownClick()
    ''' <summary>
    ''' Timer entry points take no arguments, so any state they need between ticks must live in the
    ''' implementer.
    ''' </summary>
    Sub tmrEODUpdateTimer()
    Sub tmrTestingTimer()

    Sub mnuPopupAlertsDeleteClick()
    Sub mnuPopupAlertsDeleteAllClick()
    Sub mnuPopupLoadAllDataClick()
    Sub mnuPopupAlertsDeleteAllWatchlistItemsClick()
    Sub mnuPopupAlertsDeleteAllAcknowledgedClick()
    Sub mnuPopupAlertsDeleteAllUnacknowledgedClick()
    Sub mnuPopupFLPlotClick()
    Sub mnuPopupFLPlotFloatingClick()
    Sub mnuPopupReloadClick()
    Sub mnuPopupReloadAllDataClick()
    Sub mnuPopupLeadingIndicatorPropertiesClick()
    Sub mnuPopupLeadingIndicatorEnableClick()
    Sub mnuPopupLeadingIndicatorSilenceClick()
    Sub mnuPopupLeadingIndicatorEnableAllClick()
    Sub mnuPopupLeadingIndicatorSilenceAllClick()
    ''' <summary>
    ''' The only clock handler taking an argument, a map name in sMap.
    ''' </summary>
    Sub mnuPopupLeadingIndicatorAddClockClick(ByVal sMap As String)
    Sub mnuPopupLeadingIndicatorNewClockClick()
    Sub mnuPopupLeadingIndicatorRemoveClockClick()
    Sub mnuPopupLeadingIndicatorEnableGeometryServerClick()
    Sub mnuPopupLeadingIndicatorDisableGeometryServerClick()
    Sub mnuPopupPlaybackPropertiesClick()
    Sub mnuPopupPlaybackPauseClick()
    Sub mnuPopupPlaybackPlayClick()
    Sub mnuPopupPlaybackStopClick()

    Sub mnuPopupAddGroupClick()
    Sub mnuPopupAddToWatchListClick()
    Sub mnuPopupRenameGroupClick()
    Sub mnuPopupShowDataSourceClick()
    Sub mnuPopupViewOptionChainClick()
    Sub mnuPopupTradeBasketClick()
    Sub mnuPopupCloseBasketPositionsClick()
    Sub mnuRemoveGroupOrSymbolClick()

    Sub mnuPopupChartBookAddClick()
    Sub mnuPopupChartBookDeleteClick()
    Sub mnuPopupChartBookNewPageClick()
    Sub mnuPopupChartBookCopyLayoutClick()
    Sub mnuPopupChartBookRenameClick()
    Sub mnuPopupChartBookPrintClick()
    Sub mnuFileExitClick()
    Sub mnuViewCheckSpeedClick()
    Sub mnuEditDataSettingsClick()
    Sub mnuEditBackupGroupsLocationClick()
    Sub mnuEditRestoreGroupsLocationClick()
    Sub mnuEditResetGroupsLocationClick()
    Sub mnuEditServerSettingsClick()
    Sub mnuViewChartsClick()
    Sub mnuViewListClick()
    Sub mnuViewList2Click()
    Sub mnuEditMapOptionsClick()
    Sub mnuEditChartOptionsClick()
    Sub mnuEditNewLeadingIndicatorClick()
    Sub mnuEditLeadingIndicatorClick()
    Sub mnuViewPlaybackFeatureClick()
    Sub mnuViewPatternsFeatureClick()
    Sub mnuViewResetClick()
    ''' <summary>
    ''' Takes the whole symbol text, not a key code as the Form key handlers do.
    ''' </summary>
    Sub txtSymbolKeyPress(ByVal sSymbol As String)
    ''' <summary>
    ''' The two flags are passed straight through to the implementer; the symbol alone picks the
    ''' chart.
    ''' </summary>
    Sub ReplaceChart(ByVal sSymbol As String, ByVal bRequireInProfile As Boolean, ByVal bAddIfNotInProfile As Boolean)

    ''' <summary>
    ''' Like the earlier timers, these ticks carry no arguments or state.
    ''' </summary>
    Sub tmrRenderTimer()
    Sub tmrAnimationTimer()
    Sub tmrProcessSymbolTimer()
    Sub tmrProcessCmdsTimer()

    Sub mnuWindowHideShowChartsClick()
    Sub mnuWindowCloseAllChartsClick()
    Sub mnuWIndowTileHorizontalClick()
    Sub mnuWindowTileVerticalClick()

    ''' <summary>
    ''' Each column toggle is its own parameterless method, so adding a column means adding a member
    ''' here and in every implementer.
    ''' </summary>
    Sub mnuPopupColumnsAboveClick()
    Sub mnuPopupColumnsBelowClick()
    Sub mnuPopupColumnsBodyClick()
    Sub mnuPopupColumnsRoofClick()
    Sub mnuPopupColumnsSignalClick()
    Sub mnuPopupColumnsPatternClick()
    Sub mnuPopupColumnsPatternNameClick()
    Sub mnuPopupColumnsCompClick()
    Sub mnuPopupColumnsSetupClick()
    Sub mnuPopupColumnsStrategyNameClick()
    Sub mnuPopupColumnsAdvClick()
    Sub mnuPopupColumnsBarsClick()
    Sub mnuPopupColumnsBTNTClick()
    Sub mnuPopupColumnsBTNLClick()
    Sub mnuPopupColumnsBTNSClick()
    Sub mnuPopupColumnsBTHRClick()
    Sub mnuPopupColumnsBTAPRClick()
    Sub mnuPopupColumnsBTProfClick()
    Sub mnuPopupColumnsFTNTClick()
    Sub mnuPopupColumnsFTNLClick()
    Sub mnuPopupColumnsFTNSClick()
    Sub mnuPopupColumnsFTHRClick()
    Sub mnuPopupColumnsFTAPRClick()
    Sub mnuPopupColumnsFTProfClick()
    Sub mnuPopupColumnsCloseClick()
    Sub mnuPopupColumnsHighClick()
    Sub mnuPopupColumnsLowClick()
    Sub mnuPopupColumnsOpenClick()
    Sub mnuPopupColumnsVolumeClick()
    Sub mnuPopupColumnsATRClick()
    Sub mnuPopupColumnsExchangeClick()
    Sub mnuPopupColumnsNameClick()
    Sub mnuPopupColumnsAskClick()
    Sub mnuPopupColumnsBidClick()
    Sub mnuPopupColumnsLastPriceClick()
    Sub mnuPopupColumnsNetClick()
    Sub mnuPopupColumnsNetPctClick()
    Sub mnuPopupColumns52HighClick()
    Sub mnuPopupColumns52LowClick()
    Sub mnuPopupColumnsAskSizeClick()
    Sub mnuPopupColumnsBidSizeClick()
    Sub mnuPopupColumnsPrevCloseClick()
    Sub mnuPopupColumnsSTSClick()
    Sub mnuPopupColumnsRemoveClick()
    ''' <summary>
    ''' Only the seven LTime and seven STime handlers in this group take sCaption.
    ''' </summary>
    Sub mnuPopupColumnsLTime1Click(ByVal sCaption As String)
    Sub mnuPopupColumnsLTime2Click(ByVal sCaption As String)
    Sub mnuPopupColumnsLTime3Click(ByVal sCaption As String)
    Sub mnuPopupColumnsLTime4Click(ByVal sCaption As String)
    Sub mnuPopupColumnsLTime5Click(ByVal sCaption As String)
    Sub mnuPopupColumnsLTime6Click(ByVal sCaption As String)
    Sub mnuPopupColumnsLTime7Click(ByVal sCaption As String)
    Sub mnuPopupColumnsSTime1Click(ByVal sCaption As String)
    Sub mnuPopupColumnsSTime2Click(ByVal sCaption As String)
    Sub mnuPopupColumnsSTime3Click(ByVal sCaption As String)
    Sub mnuPopupColumnsSTime4Click(ByVal sCaption As String)
    Sub mnuPopupColumnsSTime5Click(ByVal sCaption As String)
    Sub mnuPopupColumnsSTime6Click(ByVal sCaption As String)
    Sub mnuPopupColumnsSTime7Click(ByVal sCaption As String)
    Sub mnuPopupColumnsEditWidthClick()
    Sub mnuHelpGXTraderQuickStartClick()

End Interface
