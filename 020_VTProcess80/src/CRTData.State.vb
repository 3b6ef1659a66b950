Option Strict Off
Option Explicit On
Imports VTBase80
Imports VTUtility80
Imports VTVotingEngine80

''' <summary>
''' The state of one symbol's data: its identity, its periods (one data pack each), the latest
''' real-time fields, its listeners and, for groups and pair traders, its member symbols. The
''' interface members the other pieces call through their IOTRTData_ names are here too.
''' </summary>
Partial Public Class CRTData
    Implements IOTRTData, IOTDataNotify

#Region " Declarations "

    ''' <summary>
    ''' One period of the symbol: the data pack, its trade period, the load and request state and
    ''' the ticks that wait to be written into the pack.
    ''' </summary>
    Private Structure TypePCS
        Dim oPeriod As CPeriod
        Dim oDP As CDP
        Dim oTradePeriodPC As INSTradePeriodPC
        Dim MinRecs As Integer
        Dim DataLoadIsPending As Boolean
        Dim InitialDataLoaded As Boolean
        Dim DataOutdated As Boolean
        Dim bDataRequested As Boolean
        Dim bDataSavedUpToDate As Boolean
        Dim dStartDate As Date
        Dim dEndDate As Date
        Dim dRequested As Date
        Dim dLastSaved As Date
        Dim lNumRecsRequested As Integer
        Dim nTicks As Integer
        Dim nMaxTicks As Integer
        Dim adTimes() As Date
        Dim afPrices() As Single
        Dim afVolume() As Single
        Dim dLastTick As Date
        Dim dLastTickNotified As Date
        Dim dNextBar As Date
        Dim dNextBarNotified As Date
        Dim fLastUpdated As Double
    End Structure

    ''' <summary>
    ''' Whether the last trade is current (within 10 minutes of now) or delayed.
    ''' </summary>
    Private Enum enuDataStatus
        enuUnknown
        enuRealTime
        enuDelayed
    End Enum

    ' Field interest handles start here, so 0 is never a valid handle.
    Private Const mlFIELDINTERESTHANDLEOFFSET As Integer = 1000
    ' The fields of a whole bar: open, high, low and close, and with volume.
    Private Const OHLC_MASK As Integer = enuField.enuFieldOpen Or enuField.enuFieldHigh Or enuField.enuFieldLow Or enuField.enuFieldClose
    Private Const BAR_MASK As Integer = OHLC_MASK Or enuField.enuFieldVolume
    ' Seconds a request of fewer than 1000 records may take before it is sent again.
    Private Const TIMEOUTPERIOD As Integer = 60

    Private msSymbol As String = ""
    Private msName As String = ""
    Private msCountry As String = ""
    Private msExchange As String = ""
    Private msExchangeAll As String = ""
    Private msGroup As String = ""
    Private msBaseSymbol As String = ""
    Private msRelativeSymbol As String = ""
    Private msOldParameters As String = ""
    Private mnSymbolType As enuSymbolType
    Private mnSymbolClass As enuSymbolClass
    Private mfWeight As Single = 1

    Private msDataSource As String = ""
    Private msDataPath As String = ""
    Private msPath As String = ""
    Private mnSourceIndex As Short
    Private moLoadSave As INSLoadSave
    Private mbNativeDataSource As Boolean

    Private mnHandle As Integer
    Private mbEnabled As Boolean = True
    Private mbBadSymbol As Boolean
    Private mbAllSessions As Boolean
    Private mnDataStatus As enuDataStatus
    Private mbCallLoadOTData As Boolean
    Private mdStartDate As Date
    Private mbAdjustNumRec As Boolean
    Private mfPriceModifier As Single
    Private mfSavedPriceModifier As Single

    Private mnPCCount As Integer
    Private maryPCS() As TypePCS = New TypePCS() {}

    Private mcolNotify As New Collection
    Private mcolNotifyTicks As New Collection
    Private mcolRTData As New SortedList(Of String, CRTData)

    Private mbPairTrader As Boolean
    Private mtRatioSettings As t_RatioSettings
    Private mafRatios() As Single = New Single() {}

    Private mnNumFieldInterest As Integer
    Private malFieldInterest() As enuField
    Private mlFLFieldInterestHandle As Integer

    ' The latest real-time fields.
    Private mfFieldOpen As Double
    Private mfFieldHigh As Double
    Private mfFieldLow As Double
    Private mfFieldLast As Double
    Private mfFieldClose As Double
    Private mfFieldPrevClose As Double
    Private mfFieldBid As Double
    Private mfFieldAsk As Double
    Private mfFieldVolume As Double
    Private mfFieldOpenInt As Double
    Private mfFieldTradeSize As Double
    Private mfFieldBidSize As Double
    Private mfFieldAskSize As Double
    Private mfField52WeekHigh As Double
    Private mfField52WeekLow As Double
    Private mfFieldNet As Double
    Private mfFieldNetPct As Double
    Private msFieldBidExchange As String = ""
    Private msFieldAskExchange As String = ""
    Private msFieldBidIndicator As String = ""
    Private mdFieldTradeTime As Date
    Private mdFieldSharesOutstanding As Double

#End Region

#Region " Identity "

    Public Property Symbol() As String Implements IOTRTData.Symbol
        Get
            Return msSymbol
        End Get
        Set(ByVal Value As String)
            msSymbol = Value
        End Set
    End Property

    Public Property Name() As String Implements IOTRTData.Name
        Get
            Return msName
        End Get
        Set(ByVal Value As String)
            msName = Value
        End Set
    End Property

    Public Property Country() As String Implements IOTRTData.Country
        Get
            Return msCountry
        End Get
        Set(ByVal Value As String)
            msCountry = Value
        End Set
    End Property

    Public Property Exchange() As String Implements IOTRTData.Exchange
        Get
            Return msExchange
        End Get
        Set(ByVal Value As String)
            msExchange = Value
        End Set
    End Property

    ''' <summary>
    ''' The exchange whose sessions cover all trading hours; intraday periods use it when
    ''' AllSessions is on.
    ''' </summary>
    Public Property ExchangeAll() As String Implements IOTRTData.ExchangeAll
        Get
            Return msExchangeAll
        End Get
        Set(ByVal Value As String)
            msExchangeAll = Value
        End Set
    End Property

    Public Property SymbolType() As enuSymbolType Implements IOTRTData.SymbolType
        Get
            Return mnSymbolType
        End Get
        Set(ByVal Value As enuSymbolType)
            mnSymbolType = Value
        End Set
    End Property

    Public Property Group() As String Implements IOTRTData.Group
        Get
            Return msGroup
        End Get
        Set(ByVal Value As String)
            msGroup = Value
        End Set
    End Property

    ''' <summary>
    ''' The underlying symbol of a member added to a group (AddSymbolToGroupVT).
    ''' </summary>
    Public Property BaseSymbol() As String
        Get
            Return msBaseSymbol
        End Get
        Set(ByVal Value As String)
            msBaseSymbol = Value
        End Set
    End Property

    ''' <summary>
    ''' The weight of a member of a pair trader (AddSymbolToPairTrader).
    ''' </summary>
    Public Property Weight() As Single
        Get
            Return mfWeight
        End Get
        Set(ByVal Value As Single)
            mfWeight = Value
        End Set
    End Property

    ''' <summary>
    ''' Switching between the regular session and all sessions rebuilds the intraday trade
    ''' periods and reloads the data.
    ''' </summary>
    Public Property AllSessions() As Boolean Implements IOTRTData.AllSessions
        Get
            Return mbAllSessions
        End Get
        Set(ByVal Value As Boolean)
            If mbAllSessions = Value Then Exit Property
            mbAllSessions = Value
            UpdateAllSessions()
        End Set
    End Property

    ''' <summary>
    ''' The data server's handle of this symbol's feed interest; 0 when none is open.
    ''' </summary>
    Public Property Handle() As Integer
        Get
            Return mnHandle
        End Get
        Set(ByVal Value As Integer)
            mnHandle = Value
        End Set
    End Property

    ''' <summary>
    ''' A member of a group: it names the group it belongs to (RelativeSymbol).
    ''' </summary>
    Public ReadOnly Property IsGroupSymbol() As Boolean
        Get
            Return Len(msRelativeSymbol) > 0
        End Get
    End Property

    ''' <summary>
    ''' A symbol of the group class: the group itself.
    ''' </summary>
    Public ReadOnly Property IsGroupSymbolClass() As Boolean
        Get
            Return (mnSymbolClass And enuSymbolClass.enuGroup) <> 0
        End Get
    End Property

    Public ReadOnly Property IsETFSymbol() As Boolean
        Get
            Return (mnSymbolClass And enuSymbolClass.enuETF) <> 0
        End Get
    End Property

    Public ReadOnly Property DataSource() As String
        Get
            Return msDataSource
        End Get
    End Property

#End Region

#Region " Data packs "

    ''' <summary>
    ''' The data pack of a period; the period is added (empty, to be loaded) when it is new.
    ''' </summary>
    Public Function DPObject(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As CDP
        ' The record first: adding it may make the array anew.
        Dim nIndex As Integer = PCRecord(nPeriodicity, nCompression)
        Return maryPCS(nIndex).oDP
    End Function

    ''' <summary>
    ''' The trade period of a period; the period is added when it is new.
    ''' </summary>
    Public Function TP(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As INSTradePeriodPC
        ' The record first: adding it may make the array anew.
        Dim nIndex As Integer = PCRecord(nPeriodicity, nCompression)
        Return maryPCS(nIndex).oTradePeriodPC
    End Function

    Public ReadOnly Property DP(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As IOTDP Implements IOTRTData.DP
        Get
            Return DPObject(nPeriodicity, nCompression)
        End Get
    End Property

    Public ReadOnly Property TradePeriodPC(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As INSTradePeriodPC Implements IOTRTData.TradePeriodPC
        Get
            Return TP(nPeriodicity, nCompression)
        End Get
    End Property

    ''' <summary>
    ''' Loads the symbol's periods from the symbol's own data path (as the members of a group are
    ''' loaded).
    ''' </summary>
    Public Sub LoadData()
        Dim oSymbol As New CSymbol
        Try
            oSymbol.SymType = mnSymbolType
            oSymbol.Symbol = msSymbol
            LoadData(oSymbol.PathName, oSymbol.PathIndex)
        Finally
            oSymbol.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Periods of bars built from the live ticks (Tick) have no stored history to load or request.
    ''' </summary>
    Private Shared Function HaveHistory(ByVal nPeriodicity As enuPeriodicity) As Boolean
        Return nPeriodicity <> enuPeriodicity.Tick
    End Function

    ''' <summary>
    ''' Whether history of this periodicity may be requested from the feed: not for a period that
    ''' is not set, and no intraday data while the data server runs end-of-day.
    ''' </summary>
    Private Function AllowRequestData(ByVal nPeriodicity As enuPeriodicity) As Boolean
        If nPeriodicity = enuPeriodicity.None Then Return False
        If goDataServer IsNot Nothing AndAlso goDataServer.EOD AndAlso CPeriod.IsIntradayPeriodicity(nPeriodicity) Then Return False
        Return True
    End Function

#End Region

#Region " Real-time fields "

    Private Function IOTRTData_GetRTFieldDouble(ByVal nField As enuField) As Double Implements IOTRTData.GetRTFieldDouble
        Select Case nField
            Case enuField.enuFieldOpen : Return mfFieldOpen
            Case enuField.enuFieldHigh : Return mfFieldHigh
            Case enuField.enuFieldLow : Return mfFieldLow
            Case enuField.enuFieldLast : Return mfFieldLast
            Case enuField.enuFieldClose : Return mfFieldClose
            Case enuField.enuFieldPrevClose : Return mfFieldPrevClose
            Case enuField.enuFieldBid : Return mfFieldBid
            Case enuField.enuFieldAsk : Return mfFieldAsk
            Case enuField.enuFieldVolume : Return mfFieldVolume
            Case enuField.enuFieldOpenInt : Return mfFieldOpenInt
            Case enuField.enuFieldTradeSize : Return mfFieldTradeSize
            Case enuField.enuFieldBidSize : Return mfFieldBidSize
            Case enuField.enuFieldAskSize : Return mfFieldAskSize
            Case enuField.enuField52WeekHigh : Return mfField52WeekHigh
            Case enuField.enuField52WeekLow : Return mfField52WeekLow
            Case enuField.enuFieldNet : Return mfFieldNet
            Case enuField.enuFieldNetPct : Return mfFieldNetPct
        End Select
        Return 0
    End Function

    Private Function IOTRTData_GetRTFieldDate(ByVal nField As enuField) As Date Implements IOTRTData.GetRTFieldDate
        If nField = enuField.enuFieldTradeTime Then Return mdFieldTradeTime
        Return Nothing
    End Function

    ''' <summary>
    ''' The text fields as they came; the trade time and the numbers as text.
    ''' </summary>
    Private Function IOTRTData_GetRTFieldString(ByVal nField As enuField) As String Implements IOTRTData.GetRTFieldString
        Select Case nField
            Case enuField.enuFieldBidExchange : Return msFieldBidExchange
            Case enuField.enuFieldAskExchange : Return msFieldAskExchange
            Case enuField.enuFieldBidIndicator : Return msFieldBidIndicator
            Case enuField.enuFieldTradeTime
                Return IIf(mdFieldTradeTime = Nothing, "", Format(mdFieldTradeTime, "HH:mm:ss"))
        End Select
        Return FormatRTValue(nField, IOTRTData_GetRTFieldDouble(nField))
    End Function

    Private Function IOTRTData_GetRTStatistic(ByVal nField As enuField) As String Implements IOTRTData.GetRTStatistic
        Return IOTRTData_GetRTFieldString(nField)
    End Function

    ''' <summary>
    ''' A chart's real-time label: the field's name (short or long) and its value. The bar fields
    ''' come from the last bar of the chart's period; BarEnds counts down to the bar's close.
    ''' </summary>
    Private Function IOTRTData_GetRTStatisticEx(ByVal nField As enuChartField, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal bShort As Boolean) As String Implements IOTRTData.GetRTStatisticEx
        Dim sLabel As String = ""
        Dim sShort As String = ""
        Dim sValue As String = ""

        Select Case nField
            Case enuChartField.enuChartFieldOpen : sLabel = TL("Open") : sShort = TL("O") : sValue = IOTRTData_GetRTFieldString(enuField.enuFieldOpen)
            Case enuChartField.enuChartFieldHigh : sLabel = TL("High") : sShort = TL("H") : sValue = IOTRTData_GetRTFieldString(enuField.enuFieldHigh)
            Case enuChartField.enuChartFieldLow : sLabel = TL("Low") : sShort = TL("L") : sValue = IOTRTData_GetRTFieldString(enuField.enuFieldLow)
            Case enuChartField.enuChartFieldLast : sLabel = TL("Last") : sShort = TL("Lst") : sValue = IOTRTData_GetRTFieldString(enuField.enuFieldLast)
            Case enuChartField.enuChartFieldClose : sLabel = TL("Close") : sShort = TL("C") : sValue = IOTRTData_GetRTFieldString(enuField.enuFieldClose)
            Case enuChartField.enuChartFieldPrevClose : sLabel = TL("Prev Close") : sShort = TL("PC") : sValue = IOTRTData_GetRTFieldString(enuField.enuFieldPrevClose)
            Case enuChartField.enuChartFieldVolume : sLabel = TL("Volume") : sShort = TL("V") : sValue = IOTRTData_GetRTFieldString(enuField.enuFieldVolume)
            Case enuChartField.enuChartFieldOpenInt : sLabel = TL("Open Int") : sShort = TL("OI") : sValue = IOTRTData_GetRTFieldString(enuField.enuFieldOpenInt)
            Case enuChartField.enuChartFieldNet : sLabel = TL("Net") : sShort = TL("N") : sValue = IOTRTData_GetRTFieldString(enuField.enuFieldNet)
            Case enuChartField.enuChartFieldNetPct : sLabel = TL("Net %") : sShort = TL("N%") : sValue = IOTRTData_GetRTFieldString(enuField.enuFieldNetPct)
            Case enuChartField.enuChartField52WeekHigh : sLabel = TL("52 Wk High") : sShort = TL("52H") : sValue = IOTRTData_GetRTFieldString(enuField.enuField52WeekHigh)
            Case enuChartField.enuChartField52WeekLow : sLabel = TL("52 Wk Low") : sShort = TL("52L") : sValue = IOTRTData_GetRTFieldString(enuField.enuField52WeekLow)
            Case enuChartField.enuChartFieldTradeTime : sLabel = TL("Time") : sShort = TL("T") : sValue = IOTRTData_GetRTFieldString(enuField.enuFieldTradeTime)
            Case enuChartField.enuChartFieldTradeSize : sLabel = TL("Size") : sShort = TL("S") : sValue = IOTRTData_GetRTFieldString(enuField.enuFieldTradeSize)
            Case enuChartField.enuChartFieldBidIndicator : sLabel = TL("Bid Ind") : sShort = TL("BI") : sValue = msFieldBidIndicator
            Case enuChartField.enuChartFieldBid : sLabel = TL("Bid") : sShort = TL("B") : sValue = IOTRTData_GetRTFieldString(enuField.enuFieldBid)
            Case enuChartField.enuChartFieldAsk : sLabel = TL("Ask") : sShort = TL("A") : sValue = IOTRTData_GetRTFieldString(enuField.enuFieldAsk)
            Case enuChartField.enuChartFieldBidSize : sLabel = TL("Bid Size") : sShort = TL("BS") : sValue = IOTRTData_GetRTFieldString(enuField.enuFieldBidSize)
            Case enuChartField.enuChartFieldAskSize : sLabel = TL("Ask Size") : sShort = TL("AS") : sValue = IOTRTData_GetRTFieldString(enuField.enuFieldAskSize)
            Case enuChartField.enuChartFieldBidExchange : sLabel = TL("Bid Exch") : sShort = TL("BX") : sValue = msFieldBidExchange
            Case enuChartField.enuChartFieldAskExchange : sLabel = TL("Ask Exch") : sShort = TL("AX") : sValue = msFieldAskExchange
            Case enuChartField.enuChartFieldSymbol : sLabel = TL("Symbol") : sShort = "" : sValue = msSymbol
            Case enuChartField.enuChartFieldCountry : sLabel = TL("Country") : sShort = "" : sValue = msCountry
            Case enuChartField.enuChartFieldExchange : sLabel = TL("Exchange") : sShort = "" : sValue = msExchange
            Case enuChartField.enuChartFieldType : sLabel = TL("Type") : sShort = "" : sValue = mnSymbolType.ToString()
            Case enuChartField.enuChartFieldBarEnds
                sLabel = TL("Bar Ends") : sShort = TL("BE")
                sValue = GetTimeTillBarComplete(DPObject(nPeriodicity, nCompression))
            Case enuChartField.enuChartFieldBarOpen To enuChartField.enuChartFieldBarNetPct
                Dim oDP As CDP = DPObject(nPeriodicity, nCompression)
                Dim nRec As Integer = oDP.NumRec - 1
                Dim fValue As Double
                If nRec >= 0 Then
                    Select Case nField
                        Case enuChartField.enuChartFieldBarOpen : sLabel = TL("Bar Open") : sShort = TL("O") : fValue = oDP.Open(nRec)
                        Case enuChartField.enuChartFieldBarHigh : sLabel = TL("Bar High") : sShort = TL("H") : fValue = oDP.High(nRec)
                        Case enuChartField.enuChartFieldBarLow : sLabel = TL("Bar Low") : sShort = TL("L") : fValue = oDP.Low(nRec)
                        Case enuChartField.enuChartFieldBarClose : sLabel = TL("Bar Close") : sShort = TL("C") : fValue = oDP.Close(nRec)
                        Case enuChartField.enuChartFieldBarPrevClose : sLabel = TL("Bar Prev Close") : sShort = TL("PC") : fValue = IIf(nRec > 0, oDP.Close(nRec - 1), 0)
                        Case enuChartField.enuChartFieldBarVolume : sLabel = TL("Bar Volume") : sShort = TL("V") : fValue = oDP.Volume(nRec)
                        Case enuChartField.enuChartFieldBarNet : sLabel = TL("Bar Net") : sShort = TL("N") : fValue = IIf(nRec > 0, oDP.Close(nRec) - oDP.Close(nRec - 1), 0)
                        Case enuChartField.enuChartFieldBarNetPct
                            sLabel = TL("Bar Net %") : sShort = TL("N%")
                            fValue = IIf(nRec > 0 AndAlso oDP.Close(nRec - 1) <> 0, (oDP.Close(nRec) - oDP.Close(nRec - 1)) / oDP.Close(nRec - 1) * 100, 0)
                    End Select
                    sValue = Format(fValue, "0.00##")
                End If
            Case Else
                Return ""
        End Select

        If bShort Then
            Return IIf(sShort.Length > 0, sShort & " " & sValue, sValue)
        End If
        Return sLabel & ": " & sValue
    End Function

    Private Shared Function FormatRTValue(ByVal nField As enuField, ByVal fValue As Double) As String
        Select Case nField
            Case enuField.enuFieldVolume, enuField.enuFieldOpenInt, enuField.enuFieldTradeSize, enuField.enuFieldBidSize, enuField.enuFieldAskSize
                Return Format(fValue, "#,##0")
            Case enuField.enuFieldNetPct
                Return Format(fValue, "0.00") & "%"
        End Select
        Return Format(fValue, "0.00##")
    End Function

#End Region

#Region " IOTDataNotify: the members of a group "

    Private ReadOnly Property IOTDataNotify_Name() As String Implements IOTDataNotify.Name
        Get
            Return "CRTData: " & msSymbol
        End Get
    End Property

    Private ReadOnly Property IsChart() As Boolean Implements IOTDataNotify.IsChart
        Get
            Return False
        End Get
    End Property

    ''' <summary>
    ''' A member's tick moves the group's (or pair's) last bar; this symbol's listeners hear of it.
    ''' </summary>
    Private Sub NotifyTick(ByVal oRTData As IOTRTData, ByVal bTrade As Boolean, ByVal bLastTick As Boolean) Implements IOTDataNotify.NotifyTick
        Dim oNotify As IOTDataNotify

        If mcolRTData.Count = 0 Then Exit Sub
        CompositeUpdateLastBar()
        For Each oNotify In mcolNotify
            If Not oNotify Is Nothing Then oNotify.NotifyTick(Me, bTrade, bLastTick)
        Next
    End Sub

    ''' <summary>
    ''' New bars of a member rebuild the same period of the group.
    ''' </summary>
    Private Sub NotifyBars(ByVal oRTData As IOTRTData, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nNumBars As Integer) Implements IOTDataNotify.NotifyBars
        If mcolRTData.Count = 0 Then Exit Sub
        If PCRecordIndex(nPeriodicity, nCompression) < 0 Then Exit Sub
        CompositeCreateDP(nPeriodicity, nCompression)
    End Sub

    ''' <summary>
    ''' Once a member's period is loaded (or its data changed) the group's period is built again.
    ''' </summary>
    Private Sub NotifyChange(ByVal oRTData As IOTRTData, ByVal nMessage As enuDataChangedType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) Implements IOTDataNotify.NotifyChange
        If mcolRTData.Count = 0 Then Exit Sub
        Select Case nMessage
            Case enuDataChangedType.otdctPCLoadDone, enuDataChangedType.ctData, enuDataChangedType.ctDPChanged
                If PCRecordIndex(nPeriodicity, nCompression) >= 0 Then CompositeCreateDP(nPeriodicity, nCompression)
        End Select
    End Sub

#End Region

#Region " Pair trader ratio "

    ''' <summary>
    ''' The span all packs cover: from the latest first bar to the earliest last bar. End-of-day
    ''' futures compare calendar dates only.
    ''' </summary>
    Private Shared Sub FindTheDateRangeToCoverAllDPs(ByVal oDP1 As CDP, ByVal oDP2 As CDP, ByVal oDPRef As CDP, ByRef dStartDate As Date, ByRef dEndDate As Date, ByVal bEODFutures As Boolean)
        dStartDate = TIIf(oDP1.Date(0) > oDP2.Date(0), oDP1.Date(0), oDP2.Date(0))
        dEndDate = TIIf(oDP1.Date(oDP1.NumRec - 1) < oDP2.Date(oDP2.NumRec - 1), oDP1.Date(oDP1.NumRec - 1), oDP2.Date(oDP2.NumRec - 1))
        If oDPRef IsNot Nothing AndAlso oDPRef.NumRec > 0 Then
            If oDPRef.Date(0) > dStartDate Then dStartDate = oDPRef.Date(0)
            If oDPRef.Date(oDPRef.NumRec - 1) < dEndDate Then dEndDate = oDPRef.Date(oDPRef.NumRec - 1)
        End If
        If bEODFutures Then
            dStartDate = dStartDate.Date
            dEndDate = dEndDate.Date
        End If
    End Sub

    ''' <summary>
    ''' Drops the bars before the common start from each pack.
    ''' </summary>
    Private Shared Sub MakeDpsWithSameStartDate(ByVal oDP1 As CDP, ByVal oDP2 As CDP, ByVal oDPRef As CDP, ByVal dStartDate As Date, ByVal dEndDate As Date)
        If oDP1.ReduceDataByStartDate(dStartDate) Then oDP1.ProcessDP(True, False, 0, False)
        If oDP2.ReduceDataByStartDate(dStartDate) Then oDP2.ProcessDP(True, False, 0, False)
        If oDPRef IsNot Nothing Then
            If oDPRef.ReduceDataByStartDate(dStartDate) Then oDPRef.ProcessDP(True, False, 0, False)
        End If
    End Sub

    ''' <summary>
    ''' The ratio of the second leg to the first, bar by bar from dStartDate to dEndDate, over the
    ''' last nLookback bars: the price ratio (or, for Correlation, the legs' betas against the
    ''' reference), optionally detrended over nDetrendPeriod bars. Before a full lookback the
    ''' fixed ratio fRatio is used.
    ''' </summary>
    Private Shared Sub DetrendOrDynamicCalculation(ByVal oDP1 As CDP, ByVal oDP2 As CDP, ByVal oDPRef As CDP, ByVal dStartDate As Date, ByVal dEndDate As Date, _
            ByVal nLookback As Integer, ByVal nDetrendPeriod As Integer, ByVal nRatioMethod As enuSymPairRatioMethod, ByVal nRatioType As enuPairRatioDateType, _
            ByVal fRatio As Single, ByVal bUseDetrend As Boolean, ByRef afRatio() As Single)
        Dim nNum As Integer = oDP1.TradePeriodPC.NumTradeBarsBetween(dStartDate, dEndDate) + 1
        Dim i As Integer, j As Integer, n1 As Integer, n2 As Integer, nRef As Integer
        Dim dDate As Date

        If nNum <= 0 Then Exit Sub
        If nLookback < 2 Then nLookback = 2
        ReDim afRatio(nNum - 1)
        For i = 0 To nNum - 1
            dDate = oDP1.TradePeriodPC.DateBarsAfter(dStartDate, i)
            n1 = oDP1.FindRecordByDate(dDate)
            n2 = oDP2.FindRecordByDate(dDate)
            afRatio(i) = fRatio
            If n1 + 1 < nLookback OrElse n2 + 1 < nLookback Then Continue For
            If nRatioMethod = enuSymPairRatioMethod.Correlation AndAlso oDPRef IsNot Nothing Then
                nRef = oDPRef.FindRecordByDate(dDate)
                If nRef + 1 < nLookback Then Continue For
                Dim fBeta1 As Double = Beta(oDP1, n1, oDPRef, nRef, nLookback)
                Dim fBeta2 As Double = Beta(oDP2, n2, oDPRef, nRef, nLookback)
                If fBeta2 <> 0 Then afRatio(i) = CSng(Math.Abs(fBeta1 / fBeta2))
            Else
                Dim fSum1 As Double = 0, fSum2 As Double = 0
                For j = 0 To nLookback - 1
                    fSum1 += oDP1.Close(n1 - j)
                    fSum2 += oDP2.Close(n2 - j)
                Next
                If fSum2 <> 0 Then afRatio(i) = CSng(fSum1 / fSum2)
            End If
        Next
        If bUseDetrend AndAlso nDetrendPeriod > 1 Then
            Dim afMean(nNum - 1) As Single
            For i = 0 To nNum - 1
                Dim fSum As Double = 0
                Dim nCount As Integer = 0
                For j = Math.Max(0, i - nDetrendPeriod + 1) To i
                    fSum += afRatio(j)
                    nCount += 1
                Next
                afMean(i) = CSng(fSum / nCount)
            Next
            afRatio = afMean
        End If
    End Sub

    ' The beta of a pack's returns against the reference's over nLookback bars ending at nRec/nRef.
    Private Shared Function Beta(ByVal oDP As CDP, ByVal nRec As Integer, ByVal oDPRef As CDP, ByVal nRef As Integer, ByVal nLookback As Integer) As Double
        Dim j As Integer
        Dim fMeanX As Double, fMeanY As Double, fCov As Double, fVar As Double
        Dim afX(nLookback - 2) As Double, afY(nLookback - 2) As Double
        For j = 0 To nLookback - 2
            afX(j) = IIf(oDPRef.Close(nRef - j - 1) <> 0, oDPRef.Close(nRef - j) / oDPRef.Close(nRef - j - 1) - 1, 0)
            afY(j) = IIf(oDP.Close(nRec - j - 1) <> 0, oDP.Close(nRec - j) / oDP.Close(nRec - j - 1) - 1, 0)
            fMeanX += afX(j) / (nLookback - 1)
            fMeanY += afY(j) / (nLookback - 1)
        Next
        For j = 0 To nLookback - 2
            fCov += (afX(j) - fMeanX) * (afY(j) - fMeanY)
            fVar += (afX(j) - fMeanX) ^ 2
        Next
        If fVar = 0 Then Return 0
        Return fCov / fVar
    End Function

#End Region

End Class

''' <summary>
''' A pair trader's settings: the legs' weights, how the ratio between the legs is found and over
''' how many bars.
''' </summary>
Public Structure t_RatioSettings
    Public sSym1 As String
    Public fWt1 As Single
    Public fWt2 As Single
    Public RatioMethod As enuSymPairRatioMethod
    Public RatioType As enuPairRatioDateType
    Public UseDetrend As Boolean
    Public DetrendPeriod As Integer
    Public RatioLookbackPeriod As Integer
    Public sBetaRefSymbol As String
End Structure
