' Declares a module that is set up against a parent handle and then shows its UI or analyzes one
' symbol, identified by symbol, country, exchange and type.
Imports System.Runtime.InteropServices

<Guid("E7F75256-C4DE-4760-8223-5F5E0F7B6D1B")> _
Public Interface IMoneyZoneModuleBase

    Sub Initialize(ByVal nParentHandle As Integer, ByVal bLoadSettings As Boolean)
    Sub ShowUI(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType)
    ''' <summary>
    ''' Dispose is a plain member here, not System.IDisposable, so callers must call it through this
    ''' interface.
    ''' </summary>
    Sub Dispose()
    Sub Analyze(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal bReloadData As Boolean)

End Interface
