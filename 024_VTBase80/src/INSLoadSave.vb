''' <summary>
''' A store of symbol history that data is loaded from and saved to (the program's own data files,
''' CSV files ...).
''' </summary>
<System.Runtime.InteropServices.Guid("1A0D20F5-D9E1-44E7-9526-E6D41B0EBA3C")> _
Public Interface INSLoadSave
    ' True when the store may not be changed.
    ReadOnly Property [ReadOnly]() As Boolean
    ' True when data of nSymbolType is installed (with its full history when bFullHistory).
    Function IsInstalled(ByVal nSymbolType As enuSymbolType, ByVal bFullHistory As Boolean) As Boolean
    ' Removes one time frame of a symbol, so that it is loaded afresh.
    Sub DeleteSymbol(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal sDataPath As String, ByVal nProfileMode As enuProfileMode, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal bRefresh As Boolean)
End Interface
