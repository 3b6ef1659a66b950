''' <summary>
''' Describes one tradable symbol keyed by symbol, country, exchange and symbol type. It exposes
''' identity strings, contract figures such as tick size, margin and leverage, and free-form fields
''' that are read and written by name through typed accessors. GetSymbol and GetConfirmSymbol take
''' the same four keys and return another INSSymbol, so an instance is also the way to reach other
''' symbols.
''' </summary>
<System.Runtime.InteropServices.Guid("CF38D60E-AFF8-44B2-8679-3A45865CD91E")> _
Public Interface INSSymbol

    ' The VB NSSymbol Class will manage Symbol and key information 
    Sub Initialize(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType)
    Function GetSymbol(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As INSSymbol
    Sub Dispose()
    ReadOnly Property Symbol() As String
    ReadOnly Property Name() As String
    ReadOnly Property Country() As String
    ReadOnly Property Exchange() As String
    ReadOnly Property MainExchange() As String
    ReadOnly Property ExchangeAll() As String
    ReadOnly Property BrokerRoute() As String
    ReadOnly Property SymbolType() As enuSymbolType

    ReadOnly Property TickSize() As Double
    ReadOnly Property Commodity() As String
    ReadOnly Property PriceFactor() As Double
    ReadOnly Property Margin() As Double
    ReadOnly Property TypicalPrice() As Single
    ReadOnly Property FirstNoticeDate() As Date
    ReadOnly Property Pip() As Double
    ReadOnly Property Spread() As Double
    ReadOnly Property Leverage() As Double
    ReadOnly Property GlobalCurrencyIndicator() As enuGlobalCurrencyIndicator
    ReadOnly Property CurrencyRate() As Double

    Sub BeginUpdate()
    Sub EndUpdate()

    ''' <summary>
    ''' FieldExists checks a field by name and enuFieldType; the Get and Set pairs below address
    ''' fields by the same name string, with one pair per value type.
    ''' </summary>
    Function FieldExists(ByVal sField As String, ByVal nType As enuFieldType) As Boolean
    Function GetString(ByVal sField As String) As String
    Sub SetString(ByVal sField As String, ByVal sValue As String)
    Function GetLong(ByVal sField As String) As Integer
    Sub SetLong(ByVal sField As String, ByVal lValue As Integer)
    Function GetDouble(ByVal sField As String) As Double
    Sub SetDouble(ByVal sField As String, ByVal dValue As Double)
    ''' <summary>
    ''' Only the date accessors carry a bConfirm flag, and it must be passed on both the read and
    ''' the write.
    ''' </summary>
    Function GetDate(ByVal sField As String, ByVal bConfirm As Boolean) As Date
    Sub SetDate(ByVal sField As String, ByVal bConfirm As Boolean, ByVal dValue As Date)
    Function GetBoolean(ByVal sField As String) As Boolean
    Sub SetBoolean(ByVal sField As String, ByVal bValue As Boolean)
    Function SymbolExistsInFL(ByVal sSymbol As String, ByVal bAdd As Boolean) As Boolean
    ''' <summary>
    ''' GetConfirmSymbol also writes a tSymbol through the ByRef tDPSymbol and takes a bAddd flag,
    ''' in addition to returning the INSSymbol.
    ''' </summary>
    Function GetConfirmSymbol(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByRef tDPSymbol As tSymbol, ByVal bAddd As Boolean) As INSSymbol
End Interface
