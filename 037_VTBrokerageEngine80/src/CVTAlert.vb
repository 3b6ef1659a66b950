' Represents one alert and tests it through CheckAlert. CheckAlert runs either from NotifyTick on
' each trade of the alert's symbol or directly with a bar's price and date. A hit sets the fired
' state, the hit price and time, and the triggered status, then calls the manager's AlertFired.
' For trendline alerts, EditTrendlineAlert stores two anchor points and the watched side.
' LineValue then recomputes the limit at every check by linear interpolation, in bar units of the
' alert's period when the live data supplies a trade-period converter, or else in days.
' CopyProperties carries only the IAlert values, while Clone also carries the run-time state
' declared after them.
Imports VTBase80

''' <summary>
''' One alert of the alert manager: a price limit, a trendline, or a new signal or pattern on a
''' symbol. A trendline alert watches its line: its limit at any moment is the line's value then,
''' and it fires when the price reaches the line from the side it was on (PriceAbove: from below,
''' a resistance; otherwise from above, a support). It hears the symbol's ticks as a data sink and
''' can be checked against a bar's price (the lab does so bar by bar). When it fires, it records
''' when and at what price and tells its manager, which stores it and notifies the program.
''' </summary>
Public Class CVTAlert
    Implements IAlert, IOTDataNotify

    Private mnAlertID As Integer
    Private msSymbol As String = ""
    Private msCountry As String = ""
    Private msExchange As String = ""
    Private mnSymbolType As enuSymbolType
    Private mnPeriodicity As enuPeriodicity
    Private mnCompression As Short
    ''' <summary>
    ''' For a trendline alert this is overwritten with the line's value at each check, so a stored
    ''' value only reflects the last check or edit.
    ''' </summary>
    Private mfLimit As Single
    ''' <summary>
    ''' Used by price alerts: True fires at or below the limit, False at or above.
    ''' EditTrendlineAlert keeps it as the opposite of mbPriceAbove.
    ''' </summary>
    Private mbDirectionBelow As Boolean
    Private mnRTField As IAlertManager.enuAlertType
    Private mnStatus As IAlertManager.enuAlertStatus
    Private mbGTC As Boolean
    Private mdDateCreated As Date
    Private mnAlertType As Integer
    Private msWAVPath As String = ""
    Private mdDateHit As Date
    Private mfRTValueHit As Single
    Private mbTrendline As Boolean
    ''' <summary>
    ''' The trendline anchors are read afresh by LineValue at every check, so changing them takes
    ''' effect at the next check.
    ''' </summary>
    Private mdTrendlineDate1 As Date
    Private mdTrendlineDate2 As Date
    Private mfTrendlinePrice1 As Single
    Private mfTrendlinePrice2 As Single
    Private mnAlertSignalType As Integer
    Private mnAlertSignalDirection As enuSignalAlertDirections
    Private mbAlertAlwaysActive As Boolean

    ''' <summary>
    ''' May be Nothing (parameterless constructor); the alert then still fires but tells no one.
    ''' </summary>
    Private moManager As CVTAlertManager
    Private moRTData As IOTRTData
    ''' <summary>
    ''' Decides whether a fire is stamped with the checked date (simulation or lab) or with the
    ''' current time.
    ''' </summary>
    Private mnMode As enuMode
    Private mnNumBands As Short
    Private mnBand As Short
    ''' <summary>
    ''' Only trendline alerts read this: True waits for the price to rise to the line, False for it
    ''' to fall to it.
    ''' </summary>
    Private mbPriceAbove As Boolean
    ''' <summary>
    ''' Once True, CheckAlert ignores every further price until it is set False again.
    ''' </summary>
    Private mbFired As Boolean
    Private mfFiredAt As Single
    Private mdDateFired As Date
    Private mbAcknowledged As Boolean
    Private mdDateAcknowledged As Date

    ''' <summary>
    ''' Creates an alert without a manager, so firing records its state but calls no AlertFired.
    ''' </summary>
    Public Sub New()
    End Sub

    ''' <summary>
    ''' An alert of oManager, which is told when it fires.
    ''' </summary>
    Public Sub New(ByVal oManager As CVTAlertManager)
        moManager = oManager
    End Sub

    Public Function Clone() As IAlert Implements IAlert.Clone
        ' The clone reports to the same manager, so its fires are stored alongside this alert's.
        Dim oClone As New CVTAlert(moManager)
        oClone.CopyProperties(Me)
        ' Set after CopyProperties because the RTData setter also rewrites the symbol fields from
        ' the data when the data is not Nothing.
        oClone.RTData = moRTData
        oClone.Mode = mnMode
        oClone.NumBands = mnNumBands
        oClone.Band = mnBand
        oClone.PriceAbove = mbPriceAbove
        oClone.Fired = mbFired
        oClone.FiredAt = mfFiredAt
        oClone.DateFired = mdDateFired
        oClone.Acknowledged = mbAcknowledged
        oClone.DateAcknowledged = mdDateAcknowledged
        Return oClone
    End Function

    Public Sub CopyProperties(ByVal oSource As IAlert) Implements IAlert.CopyProperties
        ' Copies the IAlert values only; live data, mode, band and fired or acknowledged state are
        ' left as they were.
        mnAlertID = oSource.AlertID
        msSymbol = oSource.Symbol
        msCountry = oSource.Country
        msExchange = oSource.Exchange
        mnSymbolType = oSource.SymbolType
        mnPeriodicity = oSource.Periodicity
        mnCompression = oSource.Compression
        mfLimit = oSource.Limit
        mbDirectionBelow = oSource.DirectionBelow
        mnRTField = oSource.RTField
        mnStatus = oSource.Status
        mbGTC = oSource.GTC
        mdDateCreated = oSource.DateCreated
        mnAlertType = oSource.AlertType
        msWAVPath = oSource.WAVPath
        mdDateHit = oSource.DateHit
        mfRTValueHit = oSource.RTValueHit
        mbTrendline = oSource.Trendline
        mdTrendlineDate1 = oSource.TrendlineDate1
        mdTrendlineDate2 = oSource.TrendlineDate2
        mfTrendlinePrice1 = oSource.TrendlinePrice1
        mfTrendlinePrice2 = oSource.TrendlinePrice2
        mnAlertSignalType = oSource.AlertSignalType
        mnAlertSignalDirection = oSource.AlertSignalDirection
        mbAlertAlwaysActive = oSource.AlertAlwaysActive
    End Sub

    ''' <summary>
    ''' The symbol's live data; setting it also gives the alert the data's symbol.
    ''' </summary>
    Public Property RTData() As IOTRTData
        Get
            Return moRTData
        End Get
        Set(ByVal oValue As IOTRTData)
            moRTData = oValue
            ' Assigning Nothing drops the data but keeps the alert's current symbol.
            If oValue IsNot Nothing Then SetAlertSymbolInfo(oValue.Symbol, oValue.Country, oValue.Exchange, oValue.SymbolType)
        End Set
    End Property

    Public Sub SetAlertSymbolInfo(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType)
        msSymbol = sSymbol
        msCountry = sCountry
        msExchange = sExchange
        mnSymbolType = nSymbolType
    End Sub

    ''' <summary>
    ''' Places the trendline through (dX1, fY1) and (dX2, fY2). With bAutoPriceCalc the side it
    ''' watches follows the price now (last price of the live data, else before the feed's first
    ''' trade the close of its last bar of the alert's period, else the second anchor's price):
    ''' below the line it watches for a rise to it, and bPriceAbove returns that side.
    ''' Otherwise bPriceAbove sets the side.
    ''' </summary>
    Public Sub EditTrendlineAlert(ByVal dX1 As Date, ByVal fY1 As Single, ByVal dX2 As Date, ByVal fY2 As Single, ByVal bAutoPriceCalc As Boolean, ByRef bPriceAbove As Boolean, ByVal oDataManager As IDataManager)
        Dim dPrice As Double

        mbTrendline = True
        mdTrendlineDate1 = dX1
        mfTrendlinePrice1 = fY1
        mdTrendlineDate2 = dX2
        mfTrendlinePrice2 = fY2
        ' The limit is the line's value at the current time. RTData and the period should be set
        ' first so that LineValue can count in bars rather than days.
        mfLimit = LineValue(Now)

        If bAutoPriceCalc Then
            ' The second anchor's price is the fallback, used as is when there is no live data.
            dPrice = fY2
            If moRTData IsNot Nothing Then
                dPrice = moRTData.GetRTFieldDouble(enuField.enuFieldLast)
                ' A last price of 0 is taken as no trade yet. With CDataManager's GetLastBarInfo,
                ' a missing or empty series leaves dPrice at 0, so the next line falls back to
                ' fY2.
                If dPrice = 0 Then oDataManager.GetLastBarInfo(TryCast(moRTData.DP(mnPeriodicity, mnCompression), CNSDPBase), False, 0, Nothing, dPrice)
                If dPrice = 0 Then dPrice = fY2
            End If
            ' For example, with the line at 50 now, a price of 48 gives True (watch for a rise to
            ' 50) and a price of 52 gives False. A price exactly on the line gives False.
            bPriceAbove = (dPrice < mfLimit)
        End If
        mbPriceAbove = bPriceAbove
        ' Keeps DirectionBelow consistent with the side, for code that reads the alert as a plain
        ' price alert.
        mbDirectionBelow = Not bPriceAbove
    End Sub

    ''' <summary>
    ''' Checks the alert against fPrice at dDate. A trendline alert that is active and has not
    ''' fired fires when the price reaches the line's value at dDate from its side; a price alert
    ''' when the price reaches its limit (at or below it for DirectionBelow, else at or above).
    ''' In simulation (lab) mode the bar's date is the time it fired, else now.
    ''' </summary>
    Public Sub CheckAlert(ByVal fPrice As Single, ByVal dDate As Date, ByVal nMode As enuMode)
        Dim bHit As Boolean

        ' Only an active alert that has not fired is tested, so each alert fires at most once
        ' until Fired is reset.
        If mbFired OrElse mnStatus <> IAlertManager.enuAlertStatus.Alert_Active Then Exit Sub

        If mbTrendline Then
            ' The limit moves with the line. For example, with PriceAbove and the line at 50 at
            ' dDate, 49.9 misses and 50 hits.
            mfLimit = LineValue(dDate)
            bHit = If(mbPriceAbove, fPrice >= mfLimit, fPrice <= mfLimit)
        Else
            bHit = If(mbDirectionBelow, fPrice <= mfLimit, fPrice >= mfLimit)
        End If
        If Not bHit Then Exit Sub

        mbFired = True
        mfFiredAt = fPrice
        mfRTValueHit = fPrice
        ' In lab or simulation runs the bar's date is kept as the fire time, so the result does
        ' not depend on when the run happens.
        mdDateFired = If(nMode = enuMode.SIMULATION_MODE OrElse nMode = enuMode.LAB_MODE, dDate, Now)
        mdDateHit = mdDateFired
        ' Band becomes 1 to mark that the price has reached the line.
        mnBand = 1
        mnStatus = IAlertManager.enuAlertStatus.Alert_Triggered
        ' The manager is called last, after the status, price and times are set, so it sees a
        ' complete triggered alert.
        If moManager IsNot Nothing Then moManager.AlertFired(Me)
    End Sub

    ''' <summary>
    ''' The line's value at dDate, counted in bars of the alert's period when the live data knows
    ''' them, else in days.
    ''' </summary>
    Private Function LineValue(ByVal dDate As Date) As Single
        Dim oTPC As INSTradePeriodPC = Nothing
        ' Without a converter, x is measured in OLE Automation days, so a time of day is a
        ' fraction of one day.
        Dim dX1 As Double = mdTrendlineDate1.ToOADate()
        Dim dX2 As Double = mdTrendlineDate2.ToOADate()
        Dim dX As Double = dDate.ToOADate()

        If moRTData IsNot Nothing Then oTPC = moRTData.TradePeriodPC(mnPeriodicity, mnCompression)
        If oTPC IsNot Nothing Then
            ' With a converter, all three dates are placed on the converter's ConvertDateToTBO
            ' scale for the alert's periodicity and compression.
            dX1 = oTPC.ConvertDateToTBO(mdTrendlineDate1)
            dX2 = oTPC.ConvertDateToTBO(mdTrendlineDate2)
            dX = oTPC.ConvertDateToTBO(dDate)
        End If
        ' Anchors at the same x would divide by zero; the line is then flat at the second anchor's
        ' price.
        If dX2 = dX1 Then Return mfTrendlinePrice2
        ' Straight-line interpolation that also extrapolates past the anchors. With anchors at x
        ' 10 (price 100) and x 20 (price 110), x 25 gives 100 + 10 × 15 / 10 = 115.
        Return CSng(mfTrendlinePrice1 + (mfTrendlinePrice2 - mfTrendlinePrice1) * (dX - dX1) / (dX2 - dX1))
    End Function

#Region " Live data "

    Private ReadOnly Property NotifyName() As String Implements IOTDataNotify.Name
        Get
            ' The alert ID in the name tells the alerts apart as data sinks.
            Return "Alert " & mnAlertID
        End Get
    End Property

    Private ReadOnly Property IsChart() As Boolean Implements IOTDataNotify.IsChart
        Get
            Return False
        End Get
    End Property

    ''' <summary>
    ''' A trade on the alert's symbol is checked at its last price.
    ''' </summary>
    Private Sub NotifyTick(ByVal oRTData As IOTRTData, ByVal bTrade As Boolean, ByVal bLastTick As Boolean) Implements IOTDataNotify.NotifyTick
        ' Only trades are checked; quote changes without a trade are ignored.
        If Not bTrade OrElse oRTData Is Nothing Then Exit Sub
        ' The symbol is compared ignoring case; country and exchange are not compared.
        If StrComp(oRTData.Symbol, msSymbol, CompareMethod.Text) <> 0 Then Exit Sub
        ' A tick is checked at the current time, so a trendline's limit is its value now, and the
        ' alert's own mode chooses the fire time.
        CheckAlert(CSng(oRTData.GetRTFieldDouble(enuField.enuFieldLast)), Now, mnMode)
    End Sub

    ''' <summary>
    ''' Bar updates do not trigger a check; only NotifyTick does.
    ''' </summary>
    Private Sub NotifyBars(ByVal oRTData As IOTRTData, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nNumBars As Integer) Implements IOTDataNotify.NotifyBars
    End Sub

    ''' <summary>
    ''' Data change notices are ignored.
    ''' </summary>
    Private Sub NotifyChange(ByVal oRTData As IOTRTData, ByVal nMessage As enuDataChangedType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) Implements IOTDataNotify.NotifyChange
    End Sub

#End Region

#Region " Properties "

    Public Property Mode() As enuMode
        Get
            Return mnMode
        End Get
        Set(ByVal nValue As enuMode)
            ' Set to simulation or lab mode so that CheckAlert stamps fires with the checked date
            ' rather than the current time.
            mnMode = nValue
        End Set
    End Property

    Public Property NumBands() As Short
        Get
            Return mnNumBands
        End Get
        Set(ByVal nValue As Short)
            mnNumBands = nValue
        End Set
    End Property

    ''' <summary>
    ''' 1 once the price has reached the line, 0 before.
    ''' </summary>
    Public Property Band() As Short
        Get
            Return mnBand
        End Get
        Set(ByVal nValue As Short)
            ' Only CheckAlert sets this on its own; Clone copies it.
            mnBand = nValue
        End Set
    End Property

    Public Property PriceAbove() As Boolean
        Get
            Return mbPriceAbove
        End Get
        Set(ByVal bValue As Boolean)
            ' Setting this directly does not update DirectionBelow; only EditTrendlineAlert keeps
            ' the two opposite.
            mbPriceAbove = bValue
        End Set
    End Property

    Public Property Fired() As Boolean
        Get
            Return mbFired
        End Get
        Set(ByVal bValue As Boolean)
            ' Setting False re-arms the alert, but CheckAlert also needs the status to be
            ' Alert_Active again.
            mbFired = bValue
        End Set
    End Property

    Public Property FiredAt() As Single
        Get
            Return mfFiredAt
        End Get
        Set(ByVal fValue As Single)
            ' Set together with RTValueHit when the alert fires.
            mfFiredAt = fValue
        End Set
    End Property

    Public Property DateFired() As Date
        Get
            Return mdDateFired
        End Get
        Set(ByVal dValue As Date)
            ' Set together with DateHit when the alert fires.
            mdDateFired = dValue
        End Set
    End Property

    Public Property Acknowledged() As Boolean
        Get
            Return mbAcknowledged
        End Get
        Set(ByVal bValue As Boolean)
            mbAcknowledged = bValue
        End Set
    End Property

    Public Property DateAcknowledged() As Date
        Get
            Return mdDateAcknowledged
        End Get
        Set(ByVal dValue As Date)
            mdDateAcknowledged = dValue
        End Set
    End Property

    Public Property AlertID() As Integer Implements IAlert.AlertID
        Get
            Return mnAlertID
        End Get
        Set(ByVal Value As Integer)
            mnAlertID = Value
        End Set
    End Property

    Public Property Symbol() As String Implements IAlert.Symbol
        Get
            Return msSymbol
        End Get
        Set(ByVal Value As String)
            msSymbol = Value
        End Set
    End Property

    Public Property Country() As String Implements IAlert.Country
        Get
            Return msCountry
        End Get
        Set(ByVal Value As String)
            msCountry = Value
        End Set
    End Property

    Public Property Exchange() As String Implements IAlert.Exchange
        Get
            Return msExchange
        End Get
        Set(ByVal Value As String)
            msExchange = Value
        End Set
    End Property

    Public Property SymbolType() As enuSymbolType Implements IAlert.SymbolType
        Get
            Return mnSymbolType
        End Get
        Set(ByVal Value As enuSymbolType)
            mnSymbolType = Value
        End Set
    End Property

    Public Property Periodicity() As enuPeriodicity Implements IAlert.Periodicity
        Get
            Return mnPeriodicity
        End Get
        Set(ByVal Value As enuPeriodicity)
            mnPeriodicity = Value
        End Set
    End Property

    Public Property Compression() As Short Implements IAlert.Compression
        Get
            Return mnCompression
        End Get
        Set(ByVal Value As Short)
            mnCompression = Value
        End Set
    End Property

    Public Property Limit() As Single Implements IAlert.Limit
        Get
            Return mfLimit
        End Get
        Set(ByVal Value As Single)
            ' For a trendline alert, a value set here lasts only until the next check or edit
            ' recomputes it.
            mfLimit = Value
        End Set
    End Property

    Public Property DirectionBelow() As Boolean Implements IAlert.DirectionBelow
        Get
            Return mbDirectionBelow
        End Get
        Set(ByVal Value As Boolean)
            ' Read by CheckAlert only when the alert is not a trendline.
            mbDirectionBelow = Value
        End Set
    End Property

    Public Property RTField() As IAlertManager.enuAlertType Implements IAlert.RTField
        Get
            Return mnRTField
        End Get
        Set(ByVal Value As IAlertManager.enuAlertType)
            mnRTField = Value
        End Set
    End Property

    Public Property Status() As IAlertManager.enuAlertStatus Implements IAlert.Status
        Get
            Return mnStatus
        End Get
        Set(ByVal Value As IAlertManager.enuAlertStatus)
            ' CheckAlert acts only on Alert_Active and changes it to Alert_Triggered when the
            ' alert fires.
            mnStatus = Value
        End Set
    End Property

    Public Property GTC() As Boolean Implements IAlert.GTC
        Get
            Return mbGTC
        End Get
        Set(ByVal Value As Boolean)
            mbGTC = Value
        End Set
    End Property

    Public Property DateCreated() As Date Implements IAlert.DateCreated
        Get
            Return mdDateCreated
        End Get
        Set(ByVal Value As Date)
            mdDateCreated = Value
        End Set
    End Property

    Public Property AlertType() As Integer Implements IAlert.AlertType
        Get
            Return mnAlertType
        End Get
        Set(ByVal Value As Integer)
            mnAlertType = Value
        End Set
    End Property

    Public Property WAVPath() As String Implements IAlert.WAVPath
        Get
            Return msWAVPath
        End Get
        Set(ByVal Value As String)
            msWAVPath = Value
        End Set
    End Property

    Public Property DateHit() As Date Implements IAlert.DateHit
        Get
            Return mdDateHit
        End Get
        Set(ByVal Value As Date)
            mdDateHit = Value
        End Set
    End Property

    Public Property RTValueHit() As Single Implements IAlert.RTValueHit
        Get
            Return mfRTValueHit
        End Get
        Set(ByVal Value As Single)
            mfRTValueHit = Value
        End Set
    End Property

    Public Property Trendline() As Boolean Implements IAlert.Trendline
        Get
            Return mbTrendline
        End Get
        Set(ByVal Value As Boolean)
            ' Switches CheckAlert between the line test and the fixed-limit test. The anchors must
            ' be set for the line test to mean anything.
            mbTrendline = Value
        End Set
    End Property

    Public Property TrendlineDate1() As Date Implements IAlert.TrendlineDate1
        Get
            Return mdTrendlineDate1
        End Get
        Set(ByVal Value As Date)
            ' Changing an anchor does not recompute Limit; the next check or EditTrendlineAlert
            ' does.
            mdTrendlineDate1 = Value
        End Set
    End Property

    Public Property TrendlineDate2() As Date Implements IAlert.TrendlineDate2
        Get
            Return mdTrendlineDate2
        End Get
        Set(ByVal Value As Date)
            mdTrendlineDate2 = Value
        End Set
    End Property

    Public Property TrendlinePrice1() As Single Implements IAlert.TrendlinePrice1
        Get
            Return mfTrendlinePrice1
        End Get
        Set(ByVal Value As Single)
            mfTrendlinePrice1 = Value
        End Set
    End Property

    Public Property TrendlinePrice2() As Single Implements IAlert.TrendlinePrice2
        Get
            Return mfTrendlinePrice2
        End Get
        Set(ByVal Value As Single)
            ' Also the flat value of the line when both anchors map to the same x.
            mfTrendlinePrice2 = Value
        End Set
    End Property

    Public Property AlertSignalType() As Integer Implements IAlert.AlertSignalType
        Get
            Return mnAlertSignalType
        End Get
        Set(ByVal Value As Integer)
            mnAlertSignalType = Value
        End Set
    End Property

    Public Property AlertSignalDirection() As enuSignalAlertDirections Implements IAlert.AlertSignalDirection
        Get
            Return mnAlertSignalDirection
        End Get
        Set(ByVal Value As enuSignalAlertDirections)
            mnAlertSignalDirection = Value
        End Set
    End Property

    Public Property AlertAlwaysActive() As Boolean Implements IAlert.AlertAlwaysActive
        Get
            Return mbAlertAlwaysActive
        End Get
        Set(ByVal Value As Boolean)
            mbAlertAlwaysActive = Value
        End Set
    End Property

#End Region

End Class
