''' <summary>
''' A fixed price series for the tests: bars given as open/high/low/close rows.
''' </summary>
Friend Class FakeDP
    Inherits CNSDPBase

    Private ReadOnly mafBars(,) As Single

    Public Sub New(ByVal afBars(,) As Single)
        mafBars = afBars
    End Sub

    Public Overrides ReadOnly Property Symbol As String = "TEST"
    Public Overrides ReadOnly Property Country As String = "US"
    Public Overrides ReadOnly Property Exchange As String = "NASDAQ"
    Public Overrides ReadOnly Property SymbolType As enuSymbolType = enuSymbolType.enuSymbolTypeStock
    Public Overrides ReadOnly Property Periodicity As enuPeriodicity = enuPeriodicity.Daily
    Public Overrides ReadOnly Property Compression As Short = 1
    Public Overrides ReadOnly Property TickSize As Double = 0.01
    Public Overrides Property OptionData As IOptionable
    Public Overrides ReadOnly Property NumRec As Integer
        Get
            Return mafBars.GetLength(0)
        End Get
    End Property
    Public Overrides ReadOnly Property [Date](ByVal nRec As Integer) As Date
        Get
            Return #1/2/2020#.AddDays(nRec)
        End Get
    End Property
    Public Overrides ReadOnly Property Open(ByVal nRec As Integer) As Single
        Get
            Return mafBars(nRec, 0)
        End Get
    End Property
    Public Overrides ReadOnly Property High(ByVal nRec As Integer) As Single
        Get
            Return mafBars(nRec, 1)
        End Get
    End Property
    Public Overrides ReadOnly Property Low(ByVal nRec As Integer) As Single
        Get
            Return mafBars(nRec, 2)
        End Get
    End Property
    Public Overrides ReadOnly Property Close(ByVal nRec As Integer) As Single
        Get
            Return mafBars(nRec, 3)
        End Get
    End Property
    Public Overrides ReadOnly Property ATR(ByVal nRec As Integer) As Single
        Get
            Return 0
        End Get
    End Property
    Public Overrides Function FindRecordByDate(ByVal dDate As Date) As Integer
        Return CInt((dDate - #1/2/2020#).TotalDays)
    End Function
    Public Overrides Function GetDP(ByVal nType As enuDPConfirmation, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As CNSDPBase
        Return Me
    End Function
    Public Overrides Function GetDPEx(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As CNSDPBase
        Return Me
    End Function
    Public Overrides ReadOnly Property Period() As IPeriod
        Get
            Throw New NotSupportedException()
        End Get
    End Property
    Public Overrides ReadOnly Property TradePeriod(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As INSTradePeriodPC
        Get
            Throw New NotSupportedException()
        End Get
    End Property
    Public Overrides Function ArrOpen() As Single()
        Throw New NotSupportedException()
    End Function
    Public Overrides Function ArrHigh() As Single()
        Throw New NotSupportedException()
    End Function
    Public Overrides Function ArrLow() As Single()
        Throw New NotSupportedException()
    End Function
    Public Overrides Function ArrClose() As Single()
        Throw New NotSupportedException()
    End Function
    Public Overrides Function ArrVolume() As Single()
        Throw New NotSupportedException()
    End Function
    Public Overrides Function ArrDate() As Date()
        Throw New NotSupportedException()
    End Function
    Public Overrides ReadOnly Property ArrOpenInt() As Single()
        Get
            Throw New NotSupportedException()
        End Get
    End Property
    Public Overrides ReadOnly Property Volume(ByVal lRec As Integer) As Single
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
    Public Overrides Property TBO(ByVal lRec As Integer) As Integer
        Get
            Throw New NotSupportedException()
        End Get
        Set(ByVal Value As Integer)
            Throw New NotSupportedException()
        End Set
    End Property
    Public Overrides ReadOnly Property ATREx(ByVal lRec As Integer, ByVal lPeriods As Integer) As Single
        Get
            Throw New NotSupportedException()
        End Get
    End Property
    Public Overrides Function FindRecordByCloseDate(ByVal dDate As Date) As Integer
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
