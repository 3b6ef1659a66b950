''' <summary>
''' The data pack as the program itself keeps it: on top of the read side of CNSDPBase it is
''' initialized for a symbol and time frame, filled bar by bar or by whole arrays, processed into
''' time bar ordinals (TBO), trimmed, and carries the commodity data the indicators overlay. CDP in
''' VTVotingEngine80 supplies every member.
''' </summary>
Public MustInherit Class COTDPBase
    Inherits CNSDPBase

#Region "Set Up"

    ' bSetTradePeriodDP hands this pack to oTradePeriod (non time based periods only).
    Public MustOverride Sub Initialize(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal dTickSize As Double, ByVal oPeriod As IPeriod, ByVal oTradePeriod As INSTradePeriodPC, ByVal oDPMgr As IOTDPMgr, ByVal oCOTCmdtyData As CCOTCommodityDataBase, ByVal oSeasonalityData As CSeasonalityBase, ByVal bSetTradePeriodDP As Boolean)
    Public MustOverride Sub SetSymbol(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType)
    Public MustOverride Function GetSymbolObject() As INSSymbol
    Public MustOverride Function GetDPMgr() As IOTDPMgr
    Public MustOverride ReadOnly Property TradePeriodPC() As INSTradePeriodPC
    ' Number of bars the arrays are first sized for.
    Public MustOverride Property InitialSize() As Integer

    Public MustOverride Function COTCmdtyData() As CCOTCommodityDataBase
    Public MustOverride Sub UpdateCOTData(ByVal oCOTData As CCOTCommodityDataBase)
    Public MustOverride Function SeasonalityData() As CSeasonalityBase

#End Region

#Region "Data"

    ' True once the arrays have changed.
    Public MustOverride ReadOnly Property Dirty() As Boolean
    ' False for close-only data.
    Public MustOverride ReadOnly Property OHLC() As Boolean
    Public MustOverride ReadOnly Property ArrTBO() As Integer()
    Public MustOverride Function ArrPairRatio() As Single()

    Public MustOverride Function FindRecordByTBO(ByVal lTBO As Integer) As Integer
    Public MustOverride Function ConvertDateToTBO(ByVal dDate As Date, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Integer
    Public MustOverride Function ConvertTBOToDate(ByVal lTBO As Integer, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Date
    Public MustOverride Function GetPivotPointForDate(ByVal dMarketDate As Date, ByVal nPivotPointType As enuPivotPointType) As Integer

#End Region

#Region "Modifying Data"

    Public MustOverride Sub AddBar(ByVal dDate As Date, ByVal lTBO As Integer, ByVal fOpen As Single, ByVal fHigh As Single, ByVal fLow As Single, ByVal fClose As Single, ByVal fVolume As Single, ByVal fOpenInt As Single, ByVal bLastBar As Boolean)
    Public MustOverride Function AddBarsToDP(ByVal nNumBars As Integer, ByRef afOpen() As Single, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByRef afVolume() As Single, ByRef adDate() As Date, ByRef afOpenInt() As Single) As Integer
    Public MustOverride Sub SetPriceArr(ByVal lNumRec As Integer, ByRef afOpen() As Single, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByRef afVolume() As Single, ByRef adDate() As Date, ByRef afOpenInt() As Single)
    Public MustOverride Sub SetPrice(ByVal nRec As Integer, ByVal fOpen As Single, ByVal fHigh As Single, ByVal fLow As Single, ByVal fClose As Single, ByVal fVolume As Single, ByVal fOpenInt As Single)
    Public MustOverride Sub SetDate(ByVal nRec As Integer, ByRef dDate As Date)
    Public MustOverride Sub SetArrTBO(ByRef alTBO() As Integer)
    Public MustOverride Sub SetNumRec(ByVal lNumRec As Integer)
    ' Works out TBOs (bCalcTBO) and checks the bars (bValidate) from lStartRec on.
    Public MustOverride Sub ProcessDP(ByVal bCalcTBO As Boolean, ByVal bValidate As Boolean, ByVal lStartRec As Integer, ByVal bTraceData As Boolean)
    Public MustOverride Sub AdjustDPDataWithPriceModifier(ByVal fPriceModifier As Single)
    Public MustOverride Function ReduceDataByEndDate(ByVal dEndDate As Date) As Boolean
    Public MustOverride Function ReduceDataByStartDate(ByVal dStartDate As Date) As Boolean

    Public MustOverride Function Copy() As IOTDP
    Public MustOverride Function Copy(ByVal nNumRec As Integer) As IOTDP

#End Region

#Region "Calculations"

    Public MustOverride Sub AddCalculation(ByVal oCalculation As CCalculationsBase)
    Public MustOverride Sub RemoveCalculation(ByVal oCalculation As CCalculationsBase)
    Public MustOverride Function GetCalculation(ByVal sIdentifier As String) As CCalculationsBase
    Public MustOverride Function GetDPCalculation(ByVal nType As enuDPCalculationType, ByVal nTerm As enuTerm, ByRef afParam() As Single) As CCalculationsBase
    Public MustOverride Function CalculationExist(ByVal sIdentifier As String) As Boolean
    Public MustOverride Sub UpdateCalculations(ByVal lStartRec As Integer)
    Public MustOverride Sub RemoveCalculations(ByVal bIncludeNative As Boolean)

#End Region

End Class
