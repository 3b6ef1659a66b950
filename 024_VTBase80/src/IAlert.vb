Imports System.Runtime.InteropServices

''' <summary>
''' The Guid fixes this interface's COM identity. Clone and CopyProperties mirror the pair on
''' IAccount.
''' </summary>
<Guid("0584F5AA-C2BC-46DF-9A84-B6CC90D027FA")> _
Public Interface IAlert
    Function Clone() As IAlert
    Sub CopyProperties(ByVal oAlertSource As IAlert)

    Property AlertID() As Integer
    Property Symbol() As String
    Property Country() As String
    Property Exchange() As String
    Property SymbolType() As enuSymbolType
    Property Periodicity() As enuPeriodicity
    Property Compression() As Short
    Property Limit() As Single

    ''' <summary>
    ''' TRUE = below limit (cond decreasing)
    '''as current price gets closer to or below limit, gets closer to 1st time thru
    ''' </summary>
    Property DirectionBelow() As Boolean
    ''' <summary>
    ''' RTField uses IAlertManager.enuAlertType. There, negative values are generic signal or
    ''' pattern alerts and positive values name a realtime field.
    ''' </summary>
    Property RTField() As IAlertManager.enuAlertType

    ''' <summary>
    ''' status Active=0, Triggered=1, Expired=2
    ''' </summary>
    Property Status() As IAlertManager.enuAlertStatus
    Property GTC() As Boolean

    ''' <summary>
    ''' For Trendline-based alerts The time the alert was created.
    ''' </summary>
    ''' <remarks>Needed because this is what the first trendline point X value references</remarks>
    Property DateCreated() As Date
    ''' <summary>
    ''' AlertType is a plain Integer, not an enum, so the type itself enforces no range.
    ''' </summary>
    Property AlertType() As Integer
    Property WAVPath() As String
    Property DateHit() As Date
    Property RTValueHit() As Single
    Property Trendline() As Boolean
    ''' <summary>
    ''' A trendline alert holds two points. TrendlineDate1 pairs with TrendlinePrice1, and
    ''' TrendlineDate2 with TrendlinePrice2.
    ''' </summary>
    Property TrendlineDate1() As Date
    Property TrendlineDate2() As Date
    Property TrendlinePrice1() As Single
    Property TrendlinePrice2() As Single
    Property AlertSignalType() As Integer
    Property AlertSignalDirection() As enuSignalAlertDirections
    Property AlertAlwaysActive() As Boolean
End Interface
