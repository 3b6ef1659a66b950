' Keeps recent daily bars of the active US stocks in memory, keyed by symbol ignoring case, and in
' one binary file, so a scan reads one file instead of one per symbol. Create fills the dictionary
' from the stores and writes the file, and Load reads it back; both set EndDate to the newest last
' bar. LoadHistory answers from the dictionary and falls back to the stores for a symbol it lacks,
' or when nothing is loaded. Create uses the delegates set by InitializeStatus for status,
' progress and cancelling.
Option Strict Off
Option Explicit On

Imports System.IO

''' <summary>
''' The scans' cache file (&lt;root&gt;\US\Stocks.cch): the last MaxNumBars bars of every active US
''' stock in one file, so a scan over thousands of symbols reads one file. A symbol the file lacks
''' is read from the stores. The file: "OTC1", the symbol count, then per symbol its text, its bar
''' count and its bars.
''' </summary>
Public Class CHistoryCacheFile

    ''' <summary>
    ''' Written as four characters at the start of the file; Load rejects a file that does not begin
    ''' with them.
    ''' </summary>
    Private Const CACHE_MAGIC As String = "OTC1"

    ''' <summary>
    ''' Nothing until Create or Load runs; Loaded tests this, and Unload sets it back to Nothing.
    ''' </summary>
    Private mcolBars As Dictionary(Of String, TypeBar())
    Private mnMaxNumBars As Integer
    Private mdEndDate As Date = gdNULL_DATE
    Private moOnStatus As DelegateFileStatus
    Private moOnProgress As DelegateFileProgress
    Private moIsCancelled As DelegateIsCancelled
    Private moEnableCancel As DelegateEnableCancel

    Private ReadOnly Property FileName() As String
        Get
            Return Path.Combine(Path.Combine(gsRootPath, "US"), "Stocks.cch")
        End Get
    End Property

    ''' <summary>Bars kept per symbol ([OmniScan] NumBarsCached, 260 by default).</summary>
    Public Property MaxNumBars() As Integer
        Get
            ' Read lazily from the INI. Val turns text that is not a number into 0, which is not
            ' kept, so such a setting is read again on every get.
            If mnMaxNumBars <= 0 Then mnMaxNumBars = CInt(Val(CIni.LoadStringFromIni(gsDalrizaINI, "OmniScan", "NumBarsCached", "260")))
            Return mnMaxNumBars
        End Get
        Set(ByVal Value As Integer)
            mnMaxNumBars = Value
        End Set
    End Property

    ''' <summary>The date of the newest bar in the loaded cache.</summary>
    Public ReadOnly Property EndDate() As Date
        Get
            Return mdEndDate
        End Get
    End Property

    ''' <summary>Loads the cache, building it first when bUpdate and it is older than the data.</summary>
    Public Sub Initialize(ByVal bUpdate As Boolean)
        ' Rebuilds only when asked, when the file already exists and when its write time is older
        ' than the newest History folder of the two stores; otherwise nothing happens here.
        If bUpdate AndAlso Exists() AndAlso File.GetLastWriteTime(FileName) < LastDataChange() Then Create()
    End Sub

    Private Function LastDataChange() As Date
        ' Newest write time of the US stock History folders of the installed data and of the
        ' updates; gdNULL_DATE when neither folder exists.
        Dim dLast As Date = gdNULL_DATE
        For Each oStore As CFileDatabase In New CFileDatabase() {goDBCD, goDBUpdates}
            Dim sPath As String = Path.Combine(oStore.GetTypePath("US", enuSymbolType.enuSymbolTypeStock), "History")
            If Directory.Exists(sPath) AndAlso Directory.GetLastWriteTime(sPath) > dLast Then dLast = Directory.GetLastWriteTime(sPath)
        Next
        Return dLast
    End Function

    Public Function Exists() As Boolean
        Return File.Exists(FileName)
    End Function

    Public Function Loaded() As Boolean
        Return mcolBars IsNot Nothing
    End Function

    ''' <summary>Builds the file from the active US stocks' histories and loads it.</summary>
    Public Sub Create()
        Dim atSymbols() As TypeSymbol = Nothing
        Dim nNumSymbols As Integer
        goDBCD.GetSymbolListSQL("US", enuSymbolType.enuSymbolTypeStock, "", True, atSymbols, nNumSymbols)

        mcolBars = New Dictionary(Of String, TypeBar())(StringComparer.OrdinalIgnoreCase)
        mdEndDate = gdNULL_DATE
        For i As Integer = 0 To nNumSymbols - 1
            ' A cancel stops the loop, but the file is still written below, holding only the
            ' symbols done so far.
            If moIsCancelled IsNot Nothing AndAlso moIsCancelled() Then Exit For
            If moOnStatus IsNot Nothing Then moOnStatus(TL("Caching %1...", atSymbols(i).sSymbol))
            ' Percent done before this symbol: symbol 50 of 200 gives 25.
            If moOnProgress IsNot Nothing Then moOnProgress(CInt(100 * i / nNumSymbols))
            Dim atBars() As TypeBar = Nothing
            Dim nBars As Integer
            If modDataGlobal.LoadHistory(atSymbols(i), Date.MaxValue, MaxNumBars, atBars, nBars) Then
                ' Only symbols whose history loads are cached. A symbol met twice, in any letter
                ' case, keeps the bars of its last load.
                mcolBars(atSymbols(i).sSymbol) = atBars
                If atBars(nBars - 1).dDate > mdEndDate Then mdEndDate = atBars(nBars - 1).dDate
            End If
        Next

        Directory.CreateDirectory(Path.GetDirectoryName(FileName))
        Using oWriter As New BinaryWriter(File.Create(FileName))
            ' The layout Load reads back in the same order: the magic, an Int32 symbol count, then
            ' per symbol a length-prefixed string, an Int32 bar count and its bars.
            oWriter.Write(CACHE_MAGIC.ToCharArray())
            oWriter.Write(mcolBars.Count)
            For Each oEntry As KeyValuePair(Of String, TypeBar()) In mcolBars
                oWriter.Write(oEntry.Key)
                oWriter.Write(oEntry.Value.Length)
                For Each tBar As TypeBar In oEntry.Value
                    ' Bars are written as OHLCV; Load must read them with the same price type.
                    tBar.ToBinary(oWriter, enuPriceType.enuOHLCV)
                Next
            Next
        End Using
    End Sub

    Public Sub Load()
        mcolBars = New Dictionary(Of String, TypeBar())(StringComparer.OrdinalIgnoreCase)
        mdEndDate = gdNULL_DATE
        Using oReader As New BinaryReader(File.OpenRead(FileName))
            If New String(oReader.ReadChars(4)) <> CACHE_MAGIC Then Throw New CNSException(enuNSError.enuBadData, "Not a cache file: " & FileName)
            Dim nSymbols As Integer = oReader.ReadInt32()
            For i As Integer = 1 To nSymbols
                Dim sSymbol As String = oReader.ReadString()
                ' A count of 0 gives an upper bound of -1, so an empty array, which the Length
                ' test below keeps out of EndDate.
                Dim atBars(oReader.ReadInt32() - 1) As TypeBar
                For j As Integer = 0 To atBars.Length - 1
                    atBars(j).FromBinary(oReader, enuPriceType.enuOHLCV)
                Next
                mcolBars(sSymbol) = atBars
                If atBars.Length > 0 AndAlso atBars(atBars.Length - 1).dDate > mdEndDate Then mdEndDate = atBars(atBars.Length - 1).dDate
            Next
        End Using
    End Sub

    Public Sub Unload()
        mcolBars = Nothing
    End Sub

    Public Sub Terminate()
        Unload()
        ' Also drops the status delegates, so a later Create runs without reporting.
        ResetUserStatus()
    End Sub

    Public Sub InitializeStatus(ByVal oOnStatus As DelegateFileStatus, ByVal oOnProgress As DelegateFileProgress, ByVal oIsCancelled As DelegateIsCancelled, ByVal oEnableCancel As DelegateEnableCancel)
        moOnStatus = oOnStatus
        moOnProgress = oOnProgress
        moIsCancelled = oIsCancelled
        moEnableCancel = oEnableCancel
        If moEnableCancel IsNot Nothing Then moEnableCancel(True)
    End Sub

    Public Sub ResetUserStatus()
        moOnStatus = Nothing
        moOnProgress = Nothing
        moIsCancelled = Nothing
        moEnableCancel = Nothing
    End Sub

    ''' <summary>
    ''' The symbol's bars up to dEndDate (all at 1/1/1900) as arrays, from the cache when it holds
    ''' the symbol, else from the stores. False when it has none.
    ''' </summary>
    Public Function LoadHistory(ByVal tSymbol As TypeSymbol, ByVal dEndDate As Date, ByRef adDate() As Date, ByRef afLow() As Single, ByRef afOpen() As Single, ByRef afHigh() As Single, ByRef afClose() As Single, ByRef afVolume() As Single, ByRef afOpenInt() As Single, ByRef nNumRec As Integer) As Boolean
        Dim atBars() As TypeBar = Nothing
        ' Falls back to the stores, for up to MaxNumBars bars, when nothing is loaded or the
        ' symbol is not in the cache. The nNumRec that load sets is replaced by the filtered count
        ' below.
        If mcolBars Is Nothing OrElse Not mcolBars.TryGetValue(tSymbol.sSymbol, atBars) Then
            If Not modDataGlobal.LoadHistory(tSymbol, Date.MaxValue, MaxNumBars, atBars, nNumRec) Then Return False
        End If
        Dim colBars As New List(Of TypeBar)
        For Each tBar As TypeBar In atBars
            ' Keeps, in their order, the bars on or before dEndDate, or all of them when dEndDate
            ' is gdNULL_DATE or earlier: bars of day 1 to day 10 with dEndDate on day 5 keep days
            ' 1 to 5.
            If dEndDate <= gdNULL_DATE OrElse tBar.dDate <= dEndDate Then colBars.Add(tBar)
        Next
        nNumRec = colBars.Count
        If nNumRec = 0 Then Return False
        ' The parameters list afLow before afOpen, so a caller passing arguments by position must
        ' follow that order.
        ReDim adDate(nNumRec - 1), afLow(nNumRec - 1), afOpen(nNumRec - 1), afHigh(nNumRec - 1), afClose(nNumRec - 1), afVolume(nNumRec - 1), afOpenInt(nNumRec - 1)
        For i As Integer = 0 To nNumRec - 1
            With colBars(i)
                adDate(i) = .dDate
                afOpen(i) = .tQuote.fOpen
                afHigh(i) = .tQuote.fHigh
                afLow(i) = .tQuote.fLow
                afClose(i) = .tQuote.fClose
                afVolume(i) = .tQuote.fVolume
                afOpenInt(i) = .tQuote.fOpenInt
            End With
        Next
        Return True
    End Function

End Class
