''' <summary>
''' The tests' data pack (in the program, 018's CDP): bars a test builds, one bar a day from 2 Jan 2020
''' unless their dates, periodicity and tick size are given.
''' </summary>
Public Class CSeriesDP
    Inherits COTDPBase

    ''' <summary>
    ''' The price lists are filled independently, so their lengths can differ. NumRec follows the
    ''' close list only, and an accessor given a record past a shorter list throws
    ''' ArgumentOutOfRangeException from the list indexer.
    ''' </summary>
    Private ReadOnly moOpen As New List(Of Single), moHigh As New List(Of Single), moLow As New List(Of Single)
    ''' <summary>
    ''' moDate may be shorter than the price lists, or empty. The Date property then generates a
    ''' date for each record beyond it.
    ''' </summary>
    Private ReadOnly moClose As New List(Of Single), moVolume As New List(Of Single), moDate As New List(Of Date)
    ''' <summary>
    ''' Daily periodicity and a tick of 0.01 apply unless the full constructor replaces them.
    ''' Because the fields are ReadOnly, that constructor is the only place they can change.
    ''' </summary>
    Private ReadOnly mnPeriodicity As enuPeriodicity = enuPeriodicity.enuPeriodDaily
    Private ReadOnly mdTickSize As Double = 0.01

    ''' <summary>
    ''' Starts an empty series to be filled with AddBar or AddClose. No dates are stored, so every
    ''' record's date is generated.
    ''' </summary>
    Public Sub New()
    End Sub

    ''' <summary>
    ''' Copies each array into its list as given. Nothing checks that the lengths match or that high
    ''' is at least low, and a Nothing array makes AddRange throw ArgumentNullException.
    ''' </summary>
    Public Sub New(ByVal adDate() As Date, ByVal afOpen() As Single, ByVal afHigh() As Single, ByVal afLow() As Single, ByVal afClose() As Single, ByVal afVolume() As Single, ByVal nPeriodicity As enuPeriodicity, ByVal dTickSize As Double)
        moDate.AddRange(adDate) : moOpen.AddRange(afOpen) : moHigh.AddRange(afHigh) : moLow.AddRange(afLow) : moClose.AddRange(afClose) : moVolume.AddRange(afVolume)
        mnPeriodicity = nPeriodicity : mdTickSize = dTickSize
    End Sub

    ''' <summary>
    ''' Appends one bar without a date, so its date comes from the fallback in the Date property.
    ''' Overloads keeps the base class's dated AddBar visible beside this one, and this class
    ''' overrides that one to throw.
    ''' </summary>
    Public Overloads Sub AddBar(ByVal fOpen As Single, ByVal fHigh As Single, ByVal fLow As Single, ByVal fClose As Single, Optional ByVal fVolume As Single = 1000)
        moOpen.Add(fOpen) : moHigh.Add(fHigh) : moLow.Add(fLow) : moClose.Add(fClose) : moVolume.Add(fVolume)
    End Sub

    ''' <summary>A bar that opens at the last close and closes at fClose, its range fSpread beyond both.</summary>
    Public Sub AddClose(ByVal fClose As Single, Optional ByVal fSpread As Single = 0.2F, Optional ByVal fVolume As Single = 1000)
        ' The first bar has no earlier close, so it opens at its own close. Each later bar opens
        ' at the previous close, which leaves no gaps between bars.
        Dim fOpen As Single = If(moClose.Count = 0, fClose, moClose(moClose.Count - 1))
        ' With a last close of 10, AddClose(11) gives open 10, high 11.2, low 9.8 and close 11. A
        ' first bar from AddClose(5) gives open 5, high 5.2, low 4.8 and close 5, to Single
        ' precision.
        AddBar(fOpen, Math.Max(fOpen, fClose) + fSpread, Math.Min(fOpen, fClose) - fSpread, fClose, fVolume)
    End Sub

    Public Overrides ReadOnly Property NumRec() As Integer
        Get
            ' Counts closes only. A series from the full constructor whose open, high, low or
            ' volume arrays are shorter still counts every close here.
            Return moClose.Count
        End Get
    End Property
    Public Overrides ReadOnly Property Open(ByVal nRec As Integer) As Single
        Get
            ' Indexes straight into the list, so nRec is zero-based and must be below that list's
            ' count. No clamping is done.
            Return moOpen(nRec)
        End Get
    End Property
    Public Overrides ReadOnly Property High(ByVal nRec As Integer) As Single
        Get
            Return moHigh(nRec)
        End Get
    End Property
    Public Overrides ReadOnly Property Low(ByVal nRec As Integer) As Single
        Get
            Return moLow(nRec)
        End Get
    End Property
    Public Overrides ReadOnly Property Close(ByVal nRec As Integer) As Single
        Get
            Return moClose(nRec)
        End Get
    End Property
    Public Overrides ReadOnly Property Volume(ByVal nRec As Integer) As Single
        Get
            Return moVolume(nRec)
        End Get
    End Property
    Public Overrides ReadOnly Property [Date](ByVal nRec As Integer) As Date
        Get
            ' A record with a stored date returns it. A record past the stored dates gets the
            ' fixed base date plus nRec days, so in a series from the empty constructor record 3
            ' falls three days after the base, whatever the periodicity.
            Return If(nRec < moDate.Count, moDate(nRec), #1/2/2020#.AddDays(nRec))
        End Get
    End Property
    Public Overrides Function ArrDate() As Date()
        ' Built through the Date property, one entry per close, so stored and generated dates mix
        ' exactly as single lookups see them.
        Return Enumerable.Range(0, NumRec).Select(Function(n) [Date](n)).ToArray
    End Function
    ''' <summary>
    ''' Periodicity and TickSize report what the constructor set, so a minute series built with tick
    ''' 1 answers those values rather than the daily defaults.
    ''' </summary>
    Public Overrides ReadOnly Property Periodicity() As enuPeriodicity
        Get
            Return mnPeriodicity
        End Get
    End Property
    Public Overrides ReadOnly Property TickSize() As Double
        Get
            Return mdTickSize
        End Get
    End Property
    Public Overrides Function ArrOpen() As Single()
        ' Each Arr function returns a new array from List.ToArray, so a caller that writes into it
        ' leaves the series unchanged.
        Return moOpen.ToArray
    End Function
    Public Overrides Function ArrHigh() As Single()
        Return moHigh.ToArray
    End Function
    Public Overrides Function ArrLow() As Single()
        Return moLow.ToArray
    End Function
    Public Overrides Function ArrClose() As Single()
        Return moClose.ToArray
    End Function
    Public Overrides Function ArrVolume() As Single()
        Return moVolume.ToArray
    End Function
    Public Overrides ReadOnly Property ArrTBO() As Integer()
        Get
            ' Each record's TBO is its own index, so three bars give {0, 1, 2}, whatever dates are
            ' stored.
            Return Enumerable.Range(0, moClose.Count).ToArray
        End Get
    End Property
    Public Overrides Function FindRecordByDate(ByVal dDate As Date) As Integer
        ' Counts whole days from the same base date the Date fallback uses, taking only the date
        ' part of dDate. Dates passed to the full constructor are not consulted.
        Dim nRec As Integer = CInt((dDate.Date - #1/2/2020#).TotalDays)
        ' Days outside the bars answer -1. With ten bars, the base date plus five days gives 5,
        ' the day before the base gives -1, and the base plus ten gives -1. And evaluates both
        ' comparisons, which are plain integer tests.
        Return If(nRec >= 0 And nRec < moClose.Count, nRec, -1)
    End Function
    ''' <summary>
    ''' From here to the end, each member throws NotSupportedException. A finder that needs symbol
    ''' setup, calculations, editing, TBO conversion or pair data therefore fails its test at that
    ''' call instead of reading an invented value.
    ''' </summary>
    Public Overrides Sub Initialize(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal dTickSize As Double, ByVal oPeriod As IPeriod, ByVal oTradePeriod As INSTradePeriodPC, ByVal oDPMgr As IOTDPMgr, ByVal oCOTCmdtyData As CCOTCommodityDataBase, ByVal oSeasonalityData As CSeasonalityBase, ByVal bSetTradePeriodDP As Boolean)
        Throw New NotSupportedException()
    End Sub
    Public Overrides Sub SetSymbol(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType)
        Throw New NotSupportedException()
    End Sub
    Public Overrides Function GetSymbolObject() As INSSymbol
        Throw New NotSupportedException()
    End Function
    Public Overrides Function GetDPMgr() As IOTDPMgr
        Throw New NotSupportedException()
    End Function
    Public Overrides ReadOnly Property TradePeriodPC() As INSTradePeriodPC
        Get
            Throw New NotSupportedException()
        End Get
    End Property
    Public Overrides Property InitialSize() As Integer
        Get
            Throw New NotSupportedException()
        End Get
        Set(ByVal Value As Integer)
            Throw New NotSupportedException()
        End Set
    End Property
    Public Overrides Function COTCmdtyData() As CCOTCommodityDataBase
        Throw New NotSupportedException()
    End Function
    Public Overrides Sub UpdateCOTData(ByVal oCOTData As CCOTCommodityDataBase)
        Throw New NotSupportedException()
    End Sub
    Public Overrides Function SeasonalityData() As CSeasonalityBase
        Throw New NotSupportedException()
    End Function
    Public Overrides ReadOnly Property Dirty() As Boolean
        Get
            Throw New NotSupportedException()
        End Get
    End Property
    Public Overrides ReadOnly Property OHLC() As Boolean
        Get
            Throw New NotSupportedException()
        End Get
    End Property
    Public Overrides Function ArrPairRatio() As Single()
        Throw New NotSupportedException()
    End Function
    Public Overrides Function FindRecordByTBO(ByVal lTBO As Integer) As Integer
        Throw New NotSupportedException()
    End Function
    Public Overrides Function ConvertDateToTBO(ByVal dDate As Date, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Integer
        Throw New NotSupportedException()
    End Function
    Public Overrides Function ConvertTBOToDate(ByVal lTBO As Integer, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Date
        Throw New NotSupportedException()
    End Function
    Public Overrides Function GetPivotPointForDate(ByVal dMarketDate As Date, ByVal nPivotPointType As enuPivotPointType) As Integer
        Throw New NotSupportedException()
    End Function
    ''' <summary>
    ''' The dated AddBar from the base contract throws. Bars enter only through the undated overload
    ''' or the full constructor.
    ''' </summary>
    Public Overrides Sub AddBar(ByVal dDate As Date, ByVal lTBO As Integer, ByVal fOpen As Single, ByVal fHigh As Single, ByVal fLow As Single, ByVal fClose As Single, ByVal fVolume As Single, ByVal fOpenInt As Single, ByVal bLastBar As Boolean)
        Throw New NotSupportedException()
    End Sub
    Public Overrides Function AddBarsToDP(ByVal nNumBars As Integer, ByRef afOpen() As Single, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByRef afVolume() As Single, ByRef adDate() As Date, ByRef afOpenInt() As Single) As Integer
        Throw New NotSupportedException()
    End Function
    Public Overrides Sub SetPriceArr(ByVal lNumRec As Integer, ByRef afOpen() As Single, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByRef afVolume() As Single, ByRef adDate() As Date, ByRef afOpenInt() As Single)
        Throw New NotSupportedException()
    End Sub
    Public Overrides Sub SetPrice(ByVal nRec As Integer, ByVal fOpen As Single, ByVal fHigh As Single, ByVal fLow As Single, ByVal fClose As Single, ByVal fVolume As Single, ByVal fOpenInt As Single)
        Throw New NotSupportedException()
    End Sub
    ''' <summary>
    ''' Dates cannot be changed after construction. Particular dates have to be passed to the full
    ''' constructor.
    ''' </summary>
    Public Overrides Sub SetDate(ByVal nRec As Integer, ByRef dDate As Date)
        Throw New NotSupportedException()
    End Sub
    Public Overrides Sub SetArrTBO(ByRef alTBO() As Integer)
        Throw New NotSupportedException()
    End Sub
    Public Overrides Sub SetNumRec(ByVal lNumRec As Integer)
        Throw New NotSupportedException()
    End Sub
    Public Overrides Sub ProcessDP(ByVal bCalcTBO As Boolean, ByVal bValidate As Boolean, ByVal lStartRec As Integer, ByVal bTraceData As Boolean)
        Throw New NotSupportedException()
    End Sub
    Public Overrides Sub AdjustDPDataWithPriceModifier(ByVal fPriceModifier As Single)
        Throw New NotSupportedException()
    End Sub
    Public Overrides Function ReduceDataByEndDate(ByVal dEndDate As Date) As Boolean
        Throw New NotSupportedException()
    End Function
    Public Overrides Function ReduceDataByStartDate(ByVal dStartDate As Date) As Boolean
        Throw New NotSupportedException()
    End Function
    ''' <summary>
    ''' Neither Copy overload is supported, so code that copies the data pack before working on it
    ''' cannot run against this series.
    ''' </summary>
    Public Overrides Function Copy(ByVal nNumRec As Integer) As IOTDP
        Throw New NotSupportedException()
    End Function
    Public Overrides Function Copy() As IOTDP
        Throw New NotSupportedException()
    End Function
    Public Overrides Function CalculationExist(ByVal sIdentifier As String) As Boolean
        Throw New NotSupportedException()
    End Function
    Public Overrides Sub UpdateCalculations(ByVal lStartRec As Integer)
        Throw New NotSupportedException()
    End Sub
    Public Overrides Sub RemoveCalculations(ByVal bIncludeNative As Boolean)
        Throw New NotSupportedException()
    End Sub
    Public Overrides Sub AddCalculation(ByVal oCalculation As CCalculationsBase)
        Throw New NotSupportedException()
    End Sub
    Public Overrides Sub RemoveCalculation(ByVal oCalculation As CCalculationsBase)
        Throw New NotSupportedException()
    End Sub
    Public Overrides Function GetCalculation(ByVal sIdentifier As String) As CCalculationsBase
        Throw New NotSupportedException()
    End Function
    Public Overrides Function GetDPCalculation(ByVal nType As enuDPCalculationType, ByVal nTerm As enuTerm, ByRef afParam() As Single) As CCalculationsBase
        Throw New NotSupportedException()
    End Function
    ''' <summary>
    ''' Symbol, country, exchange, symbol type, period and compression all throw, so the series
    ''' carries nothing beyond its bars, dates, periodicity and tick size.
    ''' </summary>
    Public Overrides ReadOnly Property Symbol() As String
        Get
            Throw New NotSupportedException()
        End Get
    End Property
    Public Overrides ReadOnly Property Country() As String
        Get
            Throw New NotSupportedException()
        End Get
    End Property
    Public Overrides ReadOnly Property Exchange() As String
        Get
            Throw New NotSupportedException()
        End Get
    End Property
    Public Overrides ReadOnly Property SymbolType() As enuSymbolType
        Get
            Throw New NotSupportedException()
        End Get
    End Property
    Public Overrides ReadOnly Property Period() As IPeriod
        Get
            Throw New NotSupportedException()
        End Get
    End Property
    Public Overrides ReadOnly Property Compression() As Short
        Get
            Throw New NotSupportedException()
        End Get
    End Property
    Public Overrides ReadOnly Property TradePeriod(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As INSTradePeriodPC
        Get
            Throw New NotSupportedException()
        End Get
    End Property
    Public Overrides ReadOnly Property ArrOpenInt() As Single()
        Get
            Throw New NotSupportedException()
        End Get
    End Property
    Public Overrides ReadOnly Property CloseDate(ByVal lRec As Integer) As Date
        Get
            Throw New NotSupportedException()
        End Get
    End Property
    Public Overrides ReadOnly Property OpenInt(ByVal lRec As Integer) As Single
        Get
            Throw New NotSupportedException()
        End Get
    End Property
    ''' <summary>
    ''' TBOs are available only through ArrTBO here. The per-record property throws on both get and
    ''' set.
    ''' </summary>
    Public Overrides Property TBO(ByVal lRec As Integer) As Integer
        Get
            Throw New NotSupportedException()
        End Get
        Set(ByVal Value As Integer)
            Throw New NotSupportedException()
        End Set
    End Property
    ''' <summary>
    ''' The average-range lookups throw as well, and nothing here computes them from the bars.
    ''' </summary>
    Public Overrides ReadOnly Property ATR(ByVal lRec As Integer) As Single
        Get
            Throw New NotSupportedException()
        End Get
    End Property
    Public Overrides ReadOnly Property ATREx(ByVal lRec As Integer, ByVal lPeriods As Integer) As Single
        Get
            Throw New NotSupportedException()
        End Get
    End Property
    Public Overrides Function FindRecordByCloseDate(ByVal dDate As Date) As Integer
        Throw New NotSupportedException()
    End Function
    Public Overrides Function GetDP(ByVal nType As enuDPConfirmation, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As CNSDPBase
        Throw New NotSupportedException()
    End Function
    Public Overrides Function GetDPEx(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As CNSDPBase
        Throw New NotSupportedException()
    End Function
    Public Overrides Function GetDPExEx(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal bKeepReference As Boolean) As CNSDPBase
        Throw New NotSupportedException()
    End Function
    Public Overrides ReadOnly Property SupportsOptions() As Boolean
        Get
            Throw New NotSupportedException()
        End Get
    End Property
    Public Overrides Property IsPairTrader() As Boolean
        Get
            Throw New NotSupportedException()
        End Get
        Set(ByVal Value As Boolean)
            Throw New NotSupportedException()
        End Set
    End Property
    Public Overrides Property SpreadOperation() As enuSpreadOperation
        Get
            Throw New NotSupportedException()
        End Get
        Set(ByVal Value As enuSpreadOperation)
            Throw New NotSupportedException()
        End Set
    End Property
    ''' <summary>
    ''' All pair-trading members throw, on get and set alike, so the series can stand only as a
    ''' single instrument.
    ''' </summary>
    Public Overrides Property PairDP1() As IOTDP
        Get
            Throw New NotSupportedException()
        End Get
        Set(ByVal Value As IOTDP)
            Throw New NotSupportedException()
        End Set
    End Property
    Public Overrides Property PairDP2() As IOTDP
        Get
            Throw New NotSupportedException()
        End Get
        Set(ByVal Value As IOTDP)
            Throw New NotSupportedException()
        End Set
    End Property
    Public Overrides ReadOnly Property PairPrice1(ByVal nPriceType As enuPrice, ByVal dDate As Date) As Single
        Get
            Throw New NotSupportedException()
        End Get
    End Property
    Public Overrides ReadOnly Property PairPrice2(ByVal nPriceType As enuPrice, ByVal dDate As Date) As Single
        Get
            Throw New NotSupportedException()
        End Get
    End Property
    Public Overrides ReadOnly Property PairWeight1(ByVal nRec As Integer) As Single
        Get
            Throw New NotSupportedException()
        End Get
    End Property
    Public Overrides ReadOnly Property PairWeight2(ByVal nRec As Integer) As Single
        Get
            Throw New NotSupportedException()
        End Get
    End Property
End Class
