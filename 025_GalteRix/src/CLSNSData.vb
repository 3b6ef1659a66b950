Option Strict Off
Option Explicit On

''' <summary>
''' The OmniData store as a data source of the program (goGlobals.goLSNSData): a symbol's daily
''' bars as the installed data and the service's updates give them together. The store is written
''' only by the data service, so it is read-only here.
''' </summary>
Public Class CLSNSData
    Implements INSLoadSave

    Public ReadOnly Property [ReadOnly]() As Boolean Implements INSLoadSave.ReadOnly
        Get
            Return True
        End Get
    End Property

    Public ReadOnly Property VendorName() As String
        Get
            Return "OmniData"
        End Get
    End Property

    Public Function IsInstalled(ByVal nSymbolType As enuSymbolType, ByVal bFullHistory As Boolean) As Boolean Implements INSLoadSave.IsInstalled
        InitializeDataGlobals(False, False)
        Return goDBCD.IsDatabaseInstalled("US", nSymbolType, bFullHistory)
    End Function

    ''' <summary>Drops the symbol's cached bars, so that they are read afresh.</summary>
    Public Sub DeleteSymbol(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal sDataPath As String, ByVal nProfileMode As enuProfileMode, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal bRefresh As Boolean) Implements INSLoadSave.DeleteSymbol
        DeleteCachedData(New TypeSymbol(sSymbol, sCountry, sExchange, nSymbolType))
    End Sub

    ''' <summary>
    ''' The symbol's newest daily bars (at most nNumRecsToLoad; all when it is 0 or less). Other
    ''' time frames are built by the caller from these, so they load none.
    ''' </summary>
    Public Function LoadData(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal sDataPath As String, ByVal nProfileMode As enuProfileMode, ByVal nNumRecsToLoad As Integer, ByVal dStartTime As Date, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef adDate() As Date, ByRef afOpen() As Single, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByRef afVolume() As Single, ByRef afOpenInt() As Single, ByRef dLastUpdated As Date) As Integer
        Dim atBars() As TypeBar = Nothing
        Dim nBars As Integer
        If nPeriodicity <> enuPeriodicity.enuPeriodDaily OrElse nCompression <> 1 Then Return 0

        Dim tSymbol As New TypeSymbol(sSymbol, sCountry, sExchange, nSymbolType)
        If Not modDataGlobal.LoadHistory(tSymbol, Date.MaxValue, If(nNumRecsToLoad > 0, nNumRecsToLoad, Integer.MaxValue), atBars, nBars) Then Return 0

        ReDim adDate(nBars - 1), afOpen(nBars - 1), afHigh(nBars - 1), afLow(nBars - 1), afClose(nBars - 1), afVolume(nBars - 1), afOpenInt(nBars - 1)
        For i As Integer = 0 To nBars - 1
            adDate(i) = atBars(i).dDate
            afOpen(i) = atBars(i).tQuote.fOpen
            afHigh(i) = atBars(i).tQuote.fHigh
            afLow(i) = atBars(i).tQuote.fLow
            afClose(i) = atBars(i).tQuote.fClose
            afVolume(i) = atBars(i).tQuote.fVolume
            afOpenInt(i) = atBars(i).tQuote.fOpenInt
        Next
        dLastUpdated = goDBCD.LastUpdatedDate(If(String.IsNullOrEmpty(sCountry), "US", sCountry), nSymbolType)
        Return nBars
    End Function

End Class
