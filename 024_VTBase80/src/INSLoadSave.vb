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
    ' The name of the data source (the vendor) whose files this store reads.
    ReadOnly Property VendorName() As String
    ' Loads the symbol's bars of the time frame (at most nNumRecsToLoad, the newest) into the
    ' arrays, oldest first, and returns their number; dLastUpdated says when they last changed.
    Function LoadData(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal sDataPath As String, ByVal nProfileMode As enuProfileMode, ByVal nNumRecsToLoad As Integer, ByVal dStartTime As Date, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef adDate() As Date, ByRef afOpen() As Single, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByRef afVolume() As Single, ByRef afOpenInt() As Single, ByRef dLastUpdated As Date) As Integer
    ' Saves the symbol's bars of the time frame (keeping at most nMaxRecs); nothing for a
    ' read-only store.
    Sub SaveData(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal sName As String, ByVal sDataPath As String, ByVal nProfileMode As enuProfileMode, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal bAppend As Boolean, ByVal nNumRec As Integer, ByVal adDate() As Date, ByVal afOpen() As Single, ByVal afHigh() As Single, ByVal afLow() As Single, ByVal afClose() As Single, ByVal afVolume() As Single, ByVal afOpenInt() As Single, ByVal nMaxRecs As Integer)
End Interface
