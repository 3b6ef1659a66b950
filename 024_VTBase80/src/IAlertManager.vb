Imports System.Runtime.InteropServices

''' <summary>
''' The Guid fixes this interface's COM identity. IDisposable is inherited, so owners are
''' expected to dispose the manager.
''' </summary>
<Guid("7F3B0764-62AF-4CE6-B290-3B4CBE169C9E")> _
Public Interface IAlertManager
    Inherits IDisposable
#Region " Enums "
    ''' ALERT_rtyyy enums *must* correspond to enums from cTechInd76.bas and to Commdef.h

    ''' <summary>
    ''' -1 #define GENERIC_TRADE_SIGNAL_ALERT    1       'must be same value as Alert.c (OTrack)
    ''' -2 #define GENERIC_TRADE_SIGNAL_ALERT_ANY_SYMBOL 2 'must be same value as Alert.c (OTrack)
    ''' -3 #define GENERIC_PATTERN_ALERT        301       'must be same value as Alert.c (OTrack)
    ''' -4 #define GENERIC_PATTERN_ALERT_ANY_SYMBOL 302	 'must be same value as Alert.c (OTrack)
    ''' </summary>
    ''' <remarks>last two can be considered to be "magic numbers" because they have a specific
    ''' ... purpose (aside from their value</remarks>
    <Guid("45CDA639-6875-45FC-9E04-29EC22DE0185")> _
    Enum enuAlertType
#Region " Generic Alert + Realtime Alerts "
        ''' <summary>
        ''' All generic alerts are negative and all realtime fields positive, so a sign test
        ''' separates the two groups. New members belong on the matching side. The numbers must
        ''' stay as listed above to keep the cross-definition match.
        ''' </summary>
        ALERT_NewPatternAnySymbol = -4
        ALERT_NewPattern = -3
        ALERT_NewSignalAnySymbol = -2
        ALERT_NewSignal = -1
        ''' <summary>
        ''' The realtime members are written out of numeric order. Only the assigned numbers
        ''' matter, so sorting the list is harmless but renumbering is not.
        ''' </summary>
        ALERT_rt52WeekHigh = 16
        ALERT_rt52WeekLow = 17
        ALERT_rtAsk = 7
        ALERT_rtAskSize = 12
        ALERT_rtBid = 6
        ALERT_rtBidSize = 11
        ALERT_rtHigh = 2
        ALERT_rtLast = 4
        ALERT_rtLow = 3
        ALERT_rtNet = 18
        ALERT_rtNetPct = 19
        ALERT_rtOpen = 1
        ALERT_rtOpenInt = 9
        ALERT_rtPrevClose = 5
        ALERT_rtTradeSize = 10
        ALERT_rtVolume = 8

#End Region

        ' The same members under the names the brokerage engine uses.
        Ranking = ALERT_NewSignal
        Signal = ALERT_NewSignalAnySymbol
        Signal_AllSymbols = ALERT_NewSignalAnySymbol
        SignalPercent = ALERT_NewSignalAnySymbol
        Pattern = ALERT_NewPattern
        Pattern_Symbol = ALERT_NewPattern
        Pattern_AllSymbols = ALERT_NewPatternAnySymbol
        PatternProbability = ALERT_NewPatternAnySymbol
    End Enum

    ''' <summary>
    ''' Status Active=0, Triggered=1, Expired=2
    ''' </summary>
    <Guid("46B49D6B-16DA-49D7-A2CE-9BA1F57E4277")> _
   Enum enuAlertStatus
        ''' <summary>
        ''' These have no explicit values and take 0, 1 and 2 from declaration order. Reordering
        ''' the members would change the numbers stated above.
        ''' </summary>
        Alert_Active
        Alert_Triggered
        Alert_Expired
        ' The same members under the names the brokerage engine uses.
        NotSet = Alert_Active
        Enabled = Alert_Active
        Fired = Alert_Triggered
        Expired = Alert_Expired
    End Enum


#End Region

#Region " Methods "
    ''' <summary>
    ''' Success comes back as the Boolean and the new ID through nAlertID. That ID is what
    ''' EditAlert, UpdateAlert, EditTrendlineAlert and RemoveAlert take.
    ''' </summary>
    Function AddRegularAlert(ByVal oSymbol As INSSymbol, ByVal fPrice As Single, ByRef nAlertID As Int32) As Boolean
    ''' <summary>
    ''' nAlertID and nRTField are ByRef outputs. The line runs through the points (dX1, fY1) and
    ''' (dX2, fY2), and dCreateDate is passed separately from them.
    ''' </summary>
    Sub AddTrendlineAlert(ByVal oSymbol As INSSymbol, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, _
                ByVal dCreateDate As Date, ByVal dX1 As Date, ByVal fY1 As Single, ByVal dX2 As Date, ByVal fY2 As Single, _
                ByRef nAlertID As Int32, ByRef nRTField As enuAlertType)
    ''' <summary>
    ''' This variant takes the symbol as its four parts instead of an INSSymbol and returns an
    ''' Integer rather than filling a ByRef ID. nAlertBand and bPriceAbove come back ByRef.
    ''' </summary>
    Function AddTrendlineAlertEx(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, _
                                 ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, _
                                ByVal dCreationDate As Date, ByVal dX1 As Date, ByVal fY1 As Single, ByVal dX2 As Date, ByVal fY2 As Single, _
                                ByVal nNumBands As Short, ByRef nAlertBand As Short, ByRef bPriceAbove As Boolean) As Integer
    Sub EditAlert(ByVal nAlertID As Integer, ByRef nRTField As enuAlertType, ByVal oSymbol As INSSymbol)
    ''' <summary>
    ''' Int16 is the same type as the Short that AddTrendlineAlertEx uses for band counts, so
    ''' values pass between them unchanged.
    ''' </summary>
    Sub EditTrendlineAlert(ByVal nAlertID As Integer, ByVal dX1 As Date, ByVal fY1 As Single, ByVal dX2 As Date, ByVal fY2 As Single, _
    ByVal nNumBands As Int16, ByRef nAlertBand As Int16, ByVal bAutoPriceCalc As Boolean, ByRef bPriceAbove As Boolean)
    Sub UpdateAlert(ByVal nAlertID As Integer, ByVal dX1 As Date, ByVal fY1 As Single, ByVal dX2 As Date, ByVal fY2 As Single)
    Sub RemoveAlert(ByVal nAlertID As Integer, ByVal bRemoveChart As Boolean)
    Sub ViewAlerts()
    Sub HideAlerts()
    Sub ImportAlerts(ByVal sPortfolioDBPath As String, ByVal sOTDBPath As String)

#End Region

End Interface
