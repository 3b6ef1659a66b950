' Declares the main MDI window contract (showing and closing, child forms, menus, timers, the
' symbol text box, sounds, scale conversion), its popup menus, and user display preferences. Menu,
' timer and text-box settings appear as properties named after the control and the attribute they
' read or write, so callers change them through the interface alone. Option Strict Off lets this
' file use implicit narrowing conversions and late binding.
Option Strict Off
Option Explicit On
<System.Runtime.InteropServices.Guid("1EFA449B-5C8B-46B0-B526-9346AFE14D73")> _
Public Interface IVTMDIMainUI
	Sub Show()
	Sub CloseMe()
	Sub CloseAllFloatingCharts()
	''' <summary>
	''' Returns the new form as an IWindowInfo, the same type CloseForm takes back to close it;
	''' nWindowID is a Short, matching the type of IWindowInfo.WindowID.
	''' </summary>
	Function CreateDirectXForm(ByVal nWindowID As Short, ByVal sTitle As String) As IWindowInfo
	Sub CloseForm(ByVal oFrm As IWindowInfo)
	Sub KillTheApp()
	Function GetIWindowInfo() As IWindowInfo
	Sub Refresh()
	Sub UpdateRecentFileList(ByVal sProfilePath As String)
	''' <summary>
	''' Each feature is a separate Boolean, so adding one changes this signature, and every class
	''' that implements the interface must change with it.
	''' </summary>
	Sub UpdateMenuStatus(ByVal bGeometryServer As Boolean, ByVal bFulcrum As Boolean, ByVal bNClub As Boolean, ByVal bMoneyZone As Boolean, ByVal bTradeThrottle As Boolean)
	Sub InitializeManuals()
	Sub InitializeSymbolLists(ByVal bOmniScansInitialized As Boolean)
	Sub InitializeProfileList()
	''' <summary>
	''' asProgIDs is ByRef, so an implementation can resize or replace the caller's array, not just
	''' read it.
	''' </summary>
	Sub InitializeTestMenus(ByRef asProgIDs() As String)
	Sub EnableTimers(ByVal bEnable As Boolean)
	Sub EnableMenus(ByVal bEnable As Boolean, ByVal bPro As Boolean, ByVal bEliteTrader As Boolean)
	Sub EnableMenusForLabmode(ByVal bEnable As Boolean)
	Sub SetProfileCaption(ByVal sProfile As String, ByVal sProfilePath As String, ByVal bOpen As Boolean)
	Sub PlayWAVFile(ByVal sPath As String)
	Sub StopWAVFile()
	Property WindowState() As Integer
	Property Caption() As String
	''' <summary>
	''' Move and Size take Single values, while IWindowInfo.MoveIt takes Integer ones; passing
	''' between them relies on the implicit conversion that Option Strict Off allows.
	''' </summary>
	Sub Move(ByVal fX As Single, ByVal fY As Single)
	Sub Size(ByVal fWidth As Single, ByVal fHeight As Single)
	ReadOnly Property ScaleLeft() As Single
	ReadOnly Property ScaleTop() As Single
	ReadOnly Property ScaleWidth() As Single
	ReadOnly Property ScaleHeight() As Single
	''' <summary>
	''' The from and to scale modes are plain Short codes, not an enum, so the compiler does not
	''' check that a passed code is valid.
	''' </summary>
	Function ScaleX(ByVal fX As Single, ByVal nFromScale As Short, ByVal nToScale As Short) As Single
	Function ScaleY(ByVal fY As Single, ByVal nFromScale As Short, ByVal nToScale As Short) As Single
	''' <summary>
	''' Forward a key code, a move and a resize to the symbol text box; its text, enabled state,
	''' visibility and back colour are the txtSymbol properties below.
	''' </summary>
	Sub txtSymbolKeyPress(ByVal nKey As Short)
	Sub txtSymbolMove(ByVal fX As Single, ByVal fY As Single)
	Sub txtSymbolSize(ByVal fWidth As Single, ByVal fHeight As Single)
	Sub SetEnabledTimeframes(ByRef asTimeframesCaption() As String)
	''' <summary>
	''' Each mnu property is named for one menu item and its Visible, Checked or Caption attribute,
	''' which the getter reads and the setter writes.
	''' </summary>
	Property mnuTestVisible() As Boolean
	Property mnuFileImportDataVisible() As Boolean
	Property mnuViewBrokerageChecked() As Boolean
	Property mnuViewPositionsChecked() As Boolean
	Property mnuViewTradeThrottleVisible() As Boolean
	Property mnuToolsInitializeDatafeedCaption() As String
	Property mnuViewChartsChecked() As Boolean
	Property mnuViewListChecked() As Boolean
	Property mnuViewList2Checked() As Boolean
	Property mnuViewPlaybackFeatureChecked() As Boolean
	Property mnuViewPatternsFeatureChecked() As Boolean
	Property mnuTestLocaleResetToEnglishChecked() As Boolean
	Property mnuTestLocaleSetToInternationalChecked() As Boolean
	Property txtSymbolText() As String
	Property txtSymbolEnabled() As Boolean
	Property txtSymbolVisible() As Boolean
	Property txtSymbolBackColor() As Integer
	''' <summary>
	''' Each tmr property reads or writes a single attribute of one named timer: Enabled, Interval,
	''' or, for tmrTesting, a String Tag.
	''' </summary>
	Property tmrProcessCmdsEnabled() As Boolean
	Property tmrRenderEnabled() As Boolean
	Property tmrEODUpdateEnabled() As Boolean
	Property tmrTestingEnabled() As Boolean
	Property tmrTestingTag() As String
	Property tmrTestingInterval() As Integer
	Property tmrAnimationEnabled() As Boolean
	Property tmrRenderInterval() As Integer
	Property tmrProcessSymbolEnabled() As Boolean
	Property tmrExitEnabled() As Boolean
End Interface

<System.Runtime.InteropServices.Guid("C2A50762-61AE-4CDA-8FA2-FB5AC6B49B6C")> _
Public Interface IVTMDIMainUIPopup
	''' <summary>
	''' Nine flags: Delete gets only an Enabled flag, while Delete All, Delete All Acknowledged,
	''' Delete All Unacknowledged and Delete All Watchlist Items each get a Visible and an Enabled
	''' pair.
	''' </summary>
	Sub PopupAlertsMenu(ByVal bDeleteEnabled As Boolean, ByVal bDeleteAllVisible As Boolean, ByVal bDeleteAllEnabled As Boolean, ByVal bDeleteAllAcknowledgedVisible As Boolean, ByVal bDeleteAllAcknowledgedEnabled As Boolean, ByVal bDeleteAllUnAcknowledgedVisible As Boolean, ByVal bDeleteAllUnAcknowledgedEnabled As Boolean, ByVal bDeleteAllWatchlistItemsVisible As Boolean, ByVal bDeleteAllWatchlistItemsEnabled As Boolean)
	Sub PopupTransformMultiplierMenu()
	Sub PopupPositionsMenu()
	Sub PopupPlaybackMenu()
	Sub PopupFLMenu()
	Sub PopupColumnsMenu()
	Sub PopupChartBookMenu()
	Sub PopupLeadingIndicatorMenu()
	''' <summary>
	''' Unlike the Popup methods above, these properties set one popup item's visibility, enabled or
	''' checked state at a time.
	''' </summary>
	Property mnuPopupVisible() As Boolean
	Property mnuPopupColumnsVisible() As Boolean
	Property mnuPopupPositionsClosePositionVisible() As Boolean
	Property mnuPopupAlertsVisible() As Boolean
	Property mnuPopupChartBookVisible() As Boolean
	Property mnuPopupLeadingIndicatorVisible() As Boolean
	Property mnuPopupPlaybackVisible() As Boolean
	Property mnuPopupTransformMultiplierVisible() As Boolean
	Property mnuPopupPositionsVisible() As Boolean
	Property mnuPopupPlaybackLabmodeChecked() As Boolean
	Property mnuPopupPlaybackSeparator2Visible() As Boolean
	Property mnuPopupPlaybackLabmodeVisible() As Boolean
	Property mnuPopupAddToWatchListEnabled() As Boolean
	Property mnuPopupRenameGroupEnabled() As Boolean
	Property mnuPopupViewOptionChainEnabled() As Boolean
	Property mnuPopupTradeBasketVisible() As Boolean
	Property mnuPopupTradeBasketEnabled() As Boolean
	Property mnuPopupLeadingIndicatorEnableEnabled() As Boolean
	Property mnuPopupLeadingIndicatorSilenceEnabled() As Boolean
	Property mnuPopupLeadingIndicatorEnableAllEnabled() As Boolean
	Property mnuPopupLeadingIndicatorSilenceAllEnabled() As Boolean
	Property mnuPopupLeadingIndicatorPropertiesEnabled() As Boolean
	Property mnuPopupLeadingIndicatorRemoveClockEnabled() As Boolean
	Property mnuPopupLeadingIndicatorEnableChecked() As Boolean
	Property mnuPopupLeadingIndicatorEnableAllChecked() As Boolean
	Property mnuPopupLeadingIndicatorEnableGeometryServerVisible() As Boolean
	Property mnuPopupLeadingIndicatorDisableGeometryServerVisible() As Boolean
	Property mnuPopupChartBookRenameEnabled() As Boolean
	Property mnuPopupChartBookDeleteEnabled() As Boolean
	Property mnuPopupChartBookCopyLayoutEnabled() As Boolean
End Interface

<System.Runtime.InteropServices.Guid("FFBD0CFA-058F-4ECA-B0C6-D12F8F18BF9C")> _
Public Interface IVTUserInterface
	''' <summary>
	''' PatternPower and GroupsOnly are read-only; the other preferences are read/write properties,
	''' declared alongside LoadUserPreferences and SaveUserPreferences.
	''' </summary>
	ReadOnly Property PatternPower() As enuPatternPower
	ReadOnly Property GroupsOnly() As Boolean
	Sub LoadUserPreferences()
	Sub SaveUserPreferences()
	Sub InitializeTransformUI(ByVal bCreateControls As Boolean)
	Function Render() As Integer
	Sub LoadClockSettings(ByVal sKey As String)
	Property DisplayDebugColors() As Boolean
	Property AutoSortPlateCylinders() As Boolean
	Property DisplayTooltips() As Boolean
	Property DisplayExitSignals() As Boolean
	Property DisplayInTradeSignals() As Boolean
	Property DisplayNewSignals() As Boolean
	Property DisplayReinforcedSignals() As Boolean
	Property D3DAmbientLight() As Integer
	Property TextColor() As Integer
	Property Opaqueness() As Single
	Property PlaneOpaqueness() As Single
	Property GroupOpaqueness() As Single
	Property ChartBookOpaqueness() As Single
	Property DisplayWorldGrid() As Boolean
	Property TextVisible() As Boolean
	Property MouseInfoEnabled() As Boolean
	Property NumBlinkSeconds() As Integer
	''' <summary>
	''' Returns the plane colour as three ByRef Byte channels, each 0 to 255, in the same red,
	''' green, blue order PlaneSetColor takes by value.
	''' </summary>
	Sub PlaneGetColor(ByRef nR As Byte, ByRef nG As Byte, ByRef nB As Byte)
	Sub PlaneSetColor(ByVal nR As Byte, ByVal nG As Byte, ByVal nB As Byte)
	''' <summary>
	''' ByRef lets the implementation replace the caller's array variable, not only its elements.
	''' </summary>
	Sub SetTranslateColors(ByRef alColors() As Integer)
End Interface
