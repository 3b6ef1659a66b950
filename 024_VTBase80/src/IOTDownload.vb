''' <summary>
''' Connection to a data vendor. Initialize supplies credentials, a timeout and retry counts, and
''' Connect and Disconnect manage the session. GetHistory fetches bars for one symbol over a date
''' range, and GetQuote fetches one date's values for a batch of symbols.
''' </summary>
<System.Runtime.InteropServices.Guid("5C1D148D-07C1-4756-892D-7AACEBE2763C")> _
Public Interface IOTDownload

    ' Initialisation of connection
    ' User, Password, Connection timeout and Connection retries
    Sub Initialize(ByVal sUser As String, ByVal sPassword As String, ByVal nTimeOut As Short, ByVal nReTries As Short, ByVal nLoginRetries As Short)

    ' Connect/Disconnect to the provider
    Function Connect() As Boolean
    Sub Disconnect()

    ''' <summary>
    ''' nNumRecs is a ByRef Short, so the reported record count cannot exceed 32767.
    ''' </summary>
    Function GetHistory(ByVal sOTSymbol As String, ByVal sOTExchange As String, ByVal nSymbolType As enuSymbolType, ByVal dStartDate As Date, ByVal dEndDate As Date, ByRef nNumRecs As Short, ByRef adArrDate() As Date, ByRef afArrOpen() As Single, ByRef afArrHigh() As Single, ByRef afArrLow() As Single, ByRef afArrClose() As Single, ByRef afArrVolume() As Single, ByRef afArrOpenInt() As Single) As Boolean
    ''' <summary>
    ''' The symbol, exchange and type arrays and abArrSuccess sit beside nNumSymbols, so a success
    ''' flag is kept per entry alongside the overall Boolean result.
    ''' </summary>
    Function GetQuote(ByVal nNumSymbols As Short, ByRef asArrOTSymbol() As String, ByRef asArrOTExchange() As String, ByRef anArrOTSymbolType() As enuSymbolType, ByVal dQuoteDate As Date, ByRef abArrSuccess() As Boolean, ByRef afArrOpen() As Single, ByRef afArrHigh() As Single, ByRef afArrLow() As Single, ByRef afArrClose() As Single, ByRef afArrVolume() As Single, ByRef afArrOpenInt() As Single) As Boolean

    ReadOnly Property Connected() As Boolean
    ReadOnly Property VendorName() As String
    ReadOnly Property QuotesSeperate() As Boolean

    Function VendorSymbol(ByVal sOTSymbol As String, ByVal sOTExchange As String, ByVal nSymbolType As enuSymbolType) As String

End Interface
