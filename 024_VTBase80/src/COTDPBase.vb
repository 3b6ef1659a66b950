''' <summary>
''' The data pack as the program itself keeps it: on top of the read side of CNSDPBase it is
''' initialized for a symbol and time frame, filled bar by bar or by whole arrays, processed into
''' time bar ordinals (TBO), trimmed, and carries the commodity data the indicators overlay. CDP in
''' VTVotingEngine80 supplies every member. Through IOTDP it serves the callers of the interface
''' (the data pack manager, the real-time data, the charts).
''' </summary>
Public MustInherit Class COTDPBase
    Inherits CNSDPBase
    Implements IOTDP

#Region "Set Up"

    ' bSetTradePeriodDP hands this pack to oTradePeriod (non time based periods only).
    Public MustOverride Sub Initialize(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal dTickSize As Double, ByVal oPeriod As IPeriod, ByVal oTradePeriod As INSTradePeriodPC, ByVal oDPMgr As IOTDPMgr, ByVal oCOTCmdtyData As CCOTCommodityDataBase, ByVal oSeasonalityData As CSeasonalityBase, ByVal bSetTradePeriodDP As Boolean)
    ''' <summary>
    ''' Unlike Initialize, SetSymbol takes no tick size, period, trade period, manager or data
    ''' objects, and it binds to IOTDP directly.
    ''' </summary>
    Public MustOverride Sub SetSymbol(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) Implements IOTDP.SetSymbol
    Public MustOverride Function GetSymbolObject() As INSSymbol Implements IOTDP.GetSymbolObject
    ''' <summary>
    ''' GetDPMgr has no Implements clause, so a caller needs a COTDPBase reference, not an IOTDP
    ''' one, to reach it.
    ''' </summary>
    Public MustOverride Function GetDPMgr() As IOTDPMgr
    Public MustOverride ReadOnly Property TradePeriodPC() As INSTradePeriodPC Implements IOTDP.TradePeriodPC
    ' Number of bars the arrays are first sized for.
    Public MustOverride Property InitialSize() As Integer Implements IOTDP.InitialSize

    ''' <summary>
    ''' COTCmdtyData, UpdateCOTData and SeasonalityData work with the concrete base classes that
    ''' Initialize takes, not their interfaces. None of them is part of IOTDP.
    ''' </summary>
    Public MustOverride Function COTCmdtyData() As CCOTCommodityDataBase
    Public MustOverride Sub UpdateCOTData(ByVal oCOTData As CCOTCommodityDataBase)
    Public MustOverride Function SeasonalityData() As CSeasonalityBase

#End Region

#Region "Data"

    ' True once the arrays have changed.
    Public MustOverride ReadOnly Property Dirty() As Boolean Implements IOTDP.Dirty
    ' False for close-only data.
    Public MustOverride ReadOnly Property OHLC() As Boolean
    ''' <summary>
    ''' The ordinals are written through ProcessDP when bCalcTBO is set, through SetArrTBO as a
    ''' whole array, or one record at a time through the TBO setter.
    ''' </summary>
    Public MustOverride ReadOnly Property ArrTBO() As Integer() Implements IOTDP.ArrTBO
    Public MustOverride Function ArrPairRatio() As Single()

    Public MustOverride Function FindRecordByTBO(ByVal lTBO As Integer) As Integer Implements IOTDP.FindRecordByTBO
    ''' <summary>
    ''' Periodicity and compression are arguments rather than fixed, so the caller names the time
    ''' frame the conversion uses. ConvertTBOToDate takes the same pair for the reverse direction.
    ''' </summary>
    Public MustOverride Function ConvertDateToTBO(ByVal dDate As Date, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Integer Implements IOTDP.ConvertDateToTBO
    Public MustOverride Function ConvertTBOToDate(ByVal lTBO As Integer, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Date Implements IOTDP.ConvertTBOToDate
    Public MustOverride Function GetPivotPointForDate(ByVal dMarketDate As Date, ByVal nPivotPointType As enuPivotPointType) As Integer Implements IOTDP.GetPivotPointForDate

#End Region

#Region "Modifying Data"

    ''' <summary>
    ''' AddBar takes one bar whose TBO is already known. AddBarsToDP and SetPriceArr take parallel
    ''' arrays with a count and no TBOs, which ProcessDP can work out afterwards.
    ''' </summary>
    Public MustOverride Sub AddBar(ByVal dDate As Date, ByVal lTBO As Integer, ByVal fOpen As Single, ByVal fHigh As Single, ByVal fLow As Single, ByVal fClose As Single, ByVal fVolume As Single, ByVal fOpenInt As Single, ByVal bLastBar As Boolean) Implements IOTDP.AddBar
    ''' <summary>
    ''' The arrays are ByRef, so the language lets an implementation replace the caller's array
    ''' references, not only read them.
    ''' </summary>
    Public MustOverride Function AddBarsToDP(ByVal nNumBars As Integer, ByRef afOpen() As Single, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByRef afVolume() As Single, ByRef adDate() As Date, ByRef afOpenInt() As Single) As Integer Implements IOTDP.AddBarsToDP
    Public MustOverride Sub SetPriceArr(ByVal lNumRec As Integer, ByRef afOpen() As Single, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByRef afVolume() As Single, ByRef adDate() As Date, ByRef afOpenInt() As Single) Implements IOTDP.SetPriceArr
    Public MustOverride Sub SetPrice(ByVal nRec As Integer, ByVal fOpen As Single, ByVal fHigh As Single, ByVal fLow As Single, ByVal fClose As Single, ByVal fVolume As Single, ByVal fOpenInt As Single) Implements IOTDP.SetPrice
    ''' <summary>
    ''' dDate is ByRef although a single value goes in. Implements requires the passing mode to
    ''' match the interface member it binds to.
    ''' </summary>
    Public MustOverride Sub SetDate(ByVal nRec As Integer, ByRef dDate As Date) Implements IOTDP.SetDate
    Public MustOverride Sub SetArrTBO(ByRef alTBO() As Integer) Implements IOTDP.SetArrTBO
    Public MustOverride Sub SetNumRec(ByVal lNumRec As Integer) Implements IOTDP.SetNumRec
    ' Works out TBOs (bCalcTBO) and checks the bars (bValidate) from lStartRec on.
    Public MustOverride Sub ProcessDP(ByVal bCalcTBO As Boolean, ByVal bValidate As Boolean, ByVal lStartRec As Integer, ByVal bTraceData As Boolean)
    ''' <summary>
    ''' The price modifier and the two date trims have no Implements clause, so they are reachable
    ''' only through a COTDPBase reference.
    ''' </summary>
    Public MustOverride Sub AdjustDPDataWithPriceModifier(ByVal fPriceModifier As Single)
    Public MustOverride Function ReduceDataByEndDate(ByVal dEndDate As Date) As Boolean
    Public MustOverride Function ReduceDataByStartDate(ByVal dStartDate As Date) As Boolean

    ''' <summary>
    ''' The interface declares Copy twice, once without and once with a record count. Each overload
    ''' here binds to its own.
    ''' </summary>
    Public MustOverride Function Copy() As IOTDP Implements IOTDP.Copy
    Public MustOverride Function Copy(ByVal nNumRec As Integer) As IOTDP Implements IOTDP.Copy

#End Region

#Region "Calculations"

    ''' <summary>
    ''' These take CCalculationsBase. The IOTDP versions further down take INSCalculations and cast
    ''' it, so a calculation reaching them through the interface must derive from CCalculationsBase.
    ''' </summary>
    Public MustOverride Sub AddCalculation(ByVal oCalculation As CCalculationsBase)
    Public MustOverride Sub RemoveCalculation(ByVal oCalculation As CCalculationsBase)
    Public MustOverride Function GetCalculation(ByVal sIdentifier As String) As CCalculationsBase
    Public MustOverride Function GetDPCalculation(ByVal nType As enuDPCalculationType, ByVal nTerm As enuTerm, ByRef afParam() As Single) As CCalculationsBase
    ''' <summary>
    ''' CalculationExist, UpdateCalculations and RemoveCalculations use only plain types, so they
    ''' bind to IOTDP directly and need no forwarder.
    ''' </summary>
    Public MustOverride Function CalculationExist(ByVal sIdentifier As String) As Boolean Implements IOTDP.CalculationExist
    Public MustOverride Sub UpdateCalculations(ByVal lStartRec As Integer) Implements IOTDP.UpdateCalculations
    Public MustOverride Sub RemoveCalculations(ByVal bIncludeNative As Boolean) Implements IOTDP.RemoveCalculations

#End Region

#Region "IOTDP"

    ' The read side as the interface names it; CNSDPBase declares it and the data pack supplies it.
    Public MustOverride Overrides ReadOnly Property Symbol() As String Implements IOTDP.Symbol
    Public MustOverride Overrides ReadOnly Property Country() As String Implements IOTDP.Country
    Public MustOverride Overrides ReadOnly Property Exchange() As String Implements IOTDP.Exchange
    Public MustOverride Overrides ReadOnly Property SymbolType() As enuSymbolType Implements IOTDP.SymbolType
    Public MustOverride Overrides ReadOnly Property Periodicity() As enuPeriodicity Implements IOTDP.Periodicity
    Public MustOverride Overrides ReadOnly Property Compression() As Short Implements IOTDP.Compression
    Public MustOverride Overrides ReadOnly Property TickSize() As Double Implements IOTDP.TickSize
    Public MustOverride Overrides ReadOnly Property NumRec() As Integer Implements IOTDP.NumRec
    Public MustOverride Overrides ReadOnly Property ArrOpenInt() As Single() Implements IOTDP.ArrOpenInt
    Public MustOverride Overrides ReadOnly Property Open(ByVal lRec As Integer) As Single Implements IOTDP.Open
    Public MustOverride Overrides ReadOnly Property High(ByVal lRec As Integer) As Single Implements IOTDP.High
    Public MustOverride Overrides ReadOnly Property Low(ByVal lRec As Integer) As Single Implements IOTDP.Low
    Public MustOverride Overrides ReadOnly Property Close(ByVal lRec As Integer) As Single Implements IOTDP.Close
    Public MustOverride Overrides ReadOnly Property Volume(ByVal lRec As Integer) As Single Implements IOTDP.Volume
    Public MustOverride Overrides ReadOnly Property [Date](ByVal lRec As Integer) As Date Implements IOTDP.Date
    Public MustOverride Overrides ReadOnly Property OpenInt(ByVal lRec As Integer) As Single Implements IOTDP.OpenInt
    ''' <summary>
    ''' TBO is the only member of this group declared read-write. Overrides must match, so
    ''' CNSDPBase's TBO is read-write too, and a record's ordinal can be set through the class or
    ''' through IOTDP.
    ''' </summary>
    Public MustOverride Overrides Property TBO(ByVal lRec As Integer) As Integer Implements IOTDP.TBO
    Public MustOverride Overrides Function FindRecordByDate(ByVal dDate As Date) As Integer Implements IOTDP.FindRecordByDate

    ' A pack made through the interface hands its trade period this pack, as the program's own
    ' set-up does.
    Private Sub IOTDP_Initialize(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal dTickSize As Double, ByVal oTimeframe As IPeriod, ByVal oTradePeriod As INSTradePeriodPC, ByVal oDPMgr As IOTDPMgr, ByVal oCOTCmdtyData As IOTCOTCommodityData, ByVal oSeasonalityData As IOTSeasonalityData) Implements IOTDP.Initialize
        ' The interface's Initialize uses interface types for the commodity and seasonality data
        ' and has no trade-period flag, so it cannot bind to the MustOverride Initialize. This
        ' bridge fixes the flag to True and casts both objects. CType throws InvalidCastException
        ' when either object does not derive from the expected base class, while Nothing passes
        ' through as Nothing.
        Initialize(sSymbol, sCountry, sExchange, nSymbolType, dTickSize, oTimeframe, oTradePeriod, oDPMgr, CType(oCOTCmdtyData, CCOTCommodityDataBase), CType(oSeasonalityData, CSeasonalityBase), True)
    End Sub
    ''' <summary>
    ''' ProfitData is inherited and not redeclared here. Because this pair is Private, it exposes
    ''' ProfitData for reading and writing only through an IOTDP reference.
    ''' </summary>
    Private Property IOTDP_ProfitData() As IProfitData Implements IOTDP.ProfitData
        Get
            Return ProfitData
        End Get
        Set(ByVal oValue As IProfitData)
            ProfitData = oValue
        End Set
    End Property
    ''' <summary>
    ''' CNSDPBase's ArrOpen to ArrDate are not redeclared in this class, so these private read-only
    ''' members bind them to IOTDP and return exactly what the base returns.
    ''' </summary>
    Private ReadOnly Property IOTDP_ArrOpen() As Single() Implements IOTDP.ArrOpen
        Get
            Return ArrOpen()
        End Get
    End Property
    Private ReadOnly Property IOTDP_ArrHigh() As Single() Implements IOTDP.ArrHigh
        Get
            Return ArrHigh()
        End Get
    End Property
    Private ReadOnly Property IOTDP_ArrLow() As Single() Implements IOTDP.ArrLow
        Get
            Return ArrLow()
        End Get
    End Property
    Private ReadOnly Property IOTDP_ArrClose() As Single() Implements IOTDP.ArrClose
        Get
            Return ArrClose()
        End Get
    End Property
    Private ReadOnly Property IOTDP_ArrVolume() As Single() Implements IOTDP.ArrVolume
        Get
            Return ArrVolume()
        End Get
    End Property
    Private ReadOnly Property IOTDP_ArrDate() As Date() Implements IOTDP.ArrDate
        Get
            Return ArrDate()
        End Get
    End Property
    ''' <summary>
    ''' GetDP, GetDPEx and GetDPExEx come from the base and are forwarded with their arguments in
    ''' order.
    ''' </summary>
    Private Function IOTDP_GetDP(ByVal nType As enuDPConfirmation, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As IOTDP Implements IOTDP.GetDP
        Return GetDP(nType, nPeriodicity, nCompression)
    End Function
    Private Function IOTDP_GetDPEx(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As IOTDP Implements IOTDP.GetDPEx
        Return GetDPEx(sSymbol, sCountry, sExchange, nSymbolType, nPeriodicity, nCompression)
    End Function
    ''' <summary>
    ''' bKeepReference is the only extra argument over GetDPEx, and it is passed on untouched.
    ''' </summary>
    Private Function IOTDP_GetDPExEx(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal bKeepReference As Boolean) As IOTDP Implements IOTDP.GetDPExEx
        Return GetDPExEx(sSymbol, sCountry, sExchange, nSymbolType, nPeriodicity, nCompression, bKeepReference)
    End Function
    Private Sub IOTDP_AddCalculation(ByVal oCalculations As INSCalculations) Implements IOTDP.AddCalculation
        ' This is the same cast as in the Initialize bridge: an INSCalculations that is not a
        ' CCalculationsBase throws InvalidCastException here, before RemoveCalculation or
        ' AddCalculation runs.
        AddCalculation(CType(oCalculations, CCalculationsBase))
    End Sub
    Private Sub IOTDP_RemoveCalculation(ByVal oCalculations As INSCalculations) Implements IOTDP.RemoveCalculation
        RemoveCalculation(CType(oCalculations, CCalculationsBase))
    End Sub
    Private Function IOTDP_GetCalculation(ByVal sIdentifier As String) As INSCalculations Implements IOTDP.GetCalculation
        ' The CCalculationsBase found by name is handed back typed as INSCalculations, so
        ' interface callers never see the concrete class.
        Return GetCalculation(sIdentifier)
    End Function
    ''' <summary>
    ''' afParam stays ByRef through the forwarder, so any array an implementation assigns to it
    ''' reaches the interface caller.
    ''' </summary>
    Private Function IOTDP_GetDPCalculation(ByVal nType As enuDPCalculationType, ByVal nTerm As enuTerm, ByRef afParam() As Single) As INSCalculations Implements IOTDP.GetDPCalculation
        Return GetDPCalculation(nType, nTerm, afParam)
    End Function

#End Region

End Class
