Imports VTBase80

''' <summary>
''' The trade period manager behind goTradePeriodMgr: the default market, and the trade period
''' (sessions, trade dates) of a symbol at a periodicity and compression.
''' </summary>
Public Interface ITradePeriodMgr
    ReadOnly Property DefaultCountry() As String
    ReadOnly Property DefaultExchange() As String
    ReadOnly Property TimeZoneMgr() As INSTimeZoneMgr
    ''' <summary>
    ''' The trade period of the default market (DefaultCountry, DefaultExchange) at a periodicity
    ''' and compression.
    ''' </summary>
    Function DefaultTP(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As INSTradePeriodPC
    Function InstancePC(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As INSTradePeriodPC
    Function GetReference(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, Optional ByVal nTimeZone As enuNSTimeZone = 0, Optional ByVal oDP As Object = Nothing) As INSTradePeriodPC
    Function GetReferenceEx(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nBasePeriodicity As enuPeriodicity, ByVal nBaseCompression As Short, Optional ByVal nTimeZone As enuNSTimeZone = 0, Optional ByVal nOffset As Integer = 0, Optional ByVal nSessionOffset As Integer = 0, Optional ByVal bAllSessions As Boolean = False, Optional ByVal oDP As Object = Nothing) As INSTradePeriodPC
    Function MakeTradeDate(ByVal sCountry As String, ByVal sExchange As String, ByVal dDate As Date, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Date
End Interface
