Imports VTBase80

''' <summary>
''' A data pack of bars that a test makes (in the program, 018's CDP): one symbol's series in one
''' periodicity. Only what the plug-ins read answers; the rest is not supported.
''' </summary>
Public Class CTestDP
    Inherits CNSDPBase

    Private ReadOnly madDate() As Date
    Private ReadOnly mafOpen(), mafHigh(), mafLow(), mafClose(), mafVolume() As Single
    Private ReadOnly mnPeriodicity As enuPeriodicity
    Private ReadOnly mdTickSize As Double

    Public Sub New(ByVal adDate() As Date, ByVal afOpen() As Single, ByVal afHigh() As Single, ByVal afLow() As Single, ByVal afClose() As Single, ByVal afVolume() As Single, ByVal nPeriodicity As enuPeriodicity, ByVal dTickSize As Double)
        madDate = adDate : mafOpen = afOpen : mafHigh = afHigh : mafLow = afLow : mafClose = afClose : mafVolume = afVolume
        mnPeriodicity = nPeriodicity : mdTickSize = dTickSize
    End Sub

    Public Overrides ReadOnly Property NumRec() As Integer
        Get
            Return madDate.Length
        End Get
    End Property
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
        Return mafOpen
    End Function
    Public Overrides Function ArrHigh() As Single()
        Return mafHigh
    End Function
    Public Overrides Function ArrLow() As Single()
        Return mafLow
    End Function
    Public Overrides Function ArrClose() As Single()
        Return mafClose
    End Function
    Public Overrides Function ArrVolume() As Single()
        Return mafVolume
    End Function
    Public Overrides Function ArrDate() As Date()
        Return madDate
    End Function

#Region "Not read by the plug-ins"
    Public Overrides ReadOnly Property Symbol() As String
        Get
            Throw New NotSupportedException
        End Get
    End Property
    Public Overrides ReadOnly Property Country() As String
        Get
            Throw New NotSupportedException
        End Get
    End Property
    Public Overrides ReadOnly Property Exchange() As String
        Get
            Throw New NotSupportedException
        End Get
    End Property
    Public Overrides ReadOnly Property SymbolType() As enuSymbolType
        Get
            Throw New NotSupportedException
        End Get
    End Property
    Public Overrides ReadOnly Property Period() As IPeriod
        Get
            Throw New NotSupportedException
        End Get
    End Property
    Public Overrides ReadOnly Property Compression() As Short
        Get
            Throw New NotSupportedException
        End Get
    End Property
    Public Overrides ReadOnly Property TradePeriod(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As INSTradePeriodPC
        Get
            Throw New NotSupportedException
        End Get
    End Property
    Public Overrides ReadOnly Property ArrOpenInt() As Single()
        Get
            Throw New NotSupportedException
        End Get
    End Property
    Public Overrides ReadOnly Property Open(ByVal lRec As Integer) As Single
        Get
            Throw New NotSupportedException
        End Get
    End Property
    Public Overrides ReadOnly Property High(ByVal lRec As Integer) As Single
        Get
            Throw New NotSupportedException
        End Get
    End Property
    Public Overrides ReadOnly Property Low(ByVal lRec As Integer) As Single
        Get
            Throw New NotSupportedException
        End Get
    End Property
    Public Overrides ReadOnly Property Close(ByVal lRec As Integer) As Single
        Get
            Throw New NotSupportedException
        End Get
    End Property
    Public Overrides ReadOnly Property Volume(ByVal lRec As Integer) As Single
        Get
            Throw New NotSupportedException
        End Get
    End Property
    Public Overrides ReadOnly Property [Date](ByVal lRec As Integer) As Date
        Get
            Throw New NotSupportedException
        End Get
    End Property
    Public Overrides ReadOnly Property CloseDate(ByVal lRec As Integer) As Date
        Get
            Throw New NotSupportedException
        End Get
    End Property
    Public Overrides ReadOnly Property OpenInt(ByVal lRec As Integer) As Single
        Get
            Throw New NotSupportedException
        End Get
    End Property
    Public Overrides Property TBO(ByVal lRec As Integer) As Integer
        Get
            Throw New NotSupportedException
        End Get
        Set(ByVal Value As Integer)
            Throw New NotSupportedException
        End Set
    End Property
    Public Overrides ReadOnly Property ATR(ByVal lRec As Integer) As Single
        Get
            Throw New NotSupportedException
        End Get
    End Property
    Public Overrides ReadOnly Property ATREx(ByVal lRec As Integer, ByVal lPeriods As Integer) As Single
        Get
            Throw New NotSupportedException
        End Get
    End Property
    Public Overrides Function FindRecordByDate(ByVal dDate As Date) As Integer
        Throw New NotSupportedException
    End Function
    Public Overrides Function FindRecordByCloseDate(ByVal dDate As Date) As Integer
        Throw New NotSupportedException
    End Function
    Public Overrides Function GetDP(ByVal nType As enuDPConfirmation, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As CNSDPBase
        Throw New NotSupportedException
    End Function
    Public Overrides Function GetDPEx(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As CNSDPBase
        Throw New NotSupportedException
    End Function
    Public Overrides Function GetDPExEx(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal bKeepReference As Boolean) As CNSDPBase
        Throw New NotSupportedException
    End Function
    Public Overrides ReadOnly Property SupportsOptions() As Boolean
        Get
            Throw New NotSupportedException
        End Get
    End Property
    Public Overrides Property IsPairTrader() As Boolean
        Get
            Throw New NotSupportedException
        End Get
        Set(ByVal Value As Boolean)
            Throw New NotSupportedException
        End Set
    End Property
    Public Overrides Property SpreadOperation() As enuSpreadOperation
        Get
            Throw New NotSupportedException
        End Get
        Set(ByVal Value As enuSpreadOperation)
            Throw New NotSupportedException
        End Set
    End Property
    Public Overrides Property PairDP1() As IOTDP
        Get
            Throw New NotSupportedException
        End Get
        Set(ByVal Value As IOTDP)
            Throw New NotSupportedException
        End Set
    End Property
    Public Overrides Property PairDP2() As IOTDP
        Get
            Throw New NotSupportedException
        End Get
        Set(ByVal Value As IOTDP)
            Throw New NotSupportedException
        End Set
    End Property
    Public Overrides ReadOnly Property PairPrice1(ByVal nPriceType As enuPrice, ByVal dDate As Date) As Single
        Get
            Throw New NotSupportedException
        End Get
    End Property
    Public Overrides ReadOnly Property PairPrice2(ByVal nPriceType As enuPrice, ByVal dDate As Date) As Single
        Get
            Throw New NotSupportedException
        End Get
    End Property
    Public Overrides ReadOnly Property PairWeight1(ByVal nRec As Integer) As Single
        Get
            Throw New NotSupportedException
        End Get
    End Property
    Public Overrides ReadOnly Property PairWeight2(ByVal nRec As Integer) As Single
        Get
            Throw New NotSupportedException
        End Get
    End Property
#End Region

End Class
