Option Strict Off
Option Explicit On

Imports System.IO

''' <summary>
''' The data library's state: the two stores (goDBCD, the installed data; goDBUpdates, what the
''' service sent since), the scans and their cache, and the history of a symbol as both stores
''' give it together (an update's bar replaces the installed one of the same date).
''' </summary>
Public Module modDataGlobal

    Public Delegate Sub DelegateFileStatus(ByVal sMessage As String)
    Public Delegate Sub DelegateFileProgress(ByVal nProgress As Integer)
    Public Delegate Function DelegateIsCancelled() As Boolean
    Public Delegate Sub DelegateEnableCancel(ByVal bEnable As Boolean)

    ''' <summary>"No date" as the stores and scans use it (and an end date meaning "no limit").</summary>
    Friend ReadOnly gdNULL_DATE As Date = #1/1/1900#

    Friend gsProfileDatabase As String = ""
    Friend gsCountry As String = "US"
    Friend gnSymbolType As enuSymbolType = enuSymbolType.enuSymbolTypeStock

    Friend goDBCD As CFileDatabase
    Friend goDBUpdates As CFileDatabase
    Friend goOneHistoryFile As CHistoryCacheFile
    Friend goFundamentalScans As CFundamentalScans
    Friend goTechnicalScans As CTechnicalScans
    ''' <summary>The batch download, which also fetches option chains and modeled history.</summary>
    Friend goOmniDataDownload As CBatchDownload

    Friend gbOmniScanInstalled As Boolean
    Friend gbOmniScanEntitled As Boolean
    Friend gdStocksLastCompleteDate As Date = gdNULL_DATE

    Private mbInitialized As Boolean
    Private ReadOnly mcolCache As New Dictionary(Of enuSymbolType, Dictionary(Of String, TypeBar()))

    ''' <summary>
    ''' Sets up the library once: its settings files, the licence checks and the two stores under
    ''' the data root (gsDalrizaINI [OmniData] Path, else the OmniData folder of the program).
    ''' </summary>
    Public Sub InitializeDataGlobals(ByVal bMaintenance As Boolean, ByVal bReload As Boolean)
        If mbInitialized AndAlso Not bReload Then Exit Sub

        If String.IsNullOrEmpty(gsDalrizaINI) Then gsDalrizaINI = GetDalrizaIniFile()
        If String.IsNullOrEmpty(gsOmniDataINI) Then gsOmniDataINI = Path.Combine(Path.Combine(AppPath, "Database"), "OmniData.ini")
        If goSecurity Is Nothing Then
            goSecurity = New CSecurity
            goSecurity.Initialize()
        End If
        If String.IsNullOrEmpty(gsRootPath) Then gsRootPath = CIni.LoadStringFromIni(gsDalrizaINI, "OmniData", "Path", Path.Combine(AppPath, "OmniData"))
        gsRootPath = gsRootPath.TrimEnd("\"c, "/"c)

        If goDBCD Is Nothing Then goDBCD = New CFileDatabase
        goDBCD.Initialize(gsRootPath, False, bMaintenance, False, bReload)
        If goDBUpdates Is Nothing Then goDBUpdates = New CFileDatabase
        goDBUpdates.Initialize(Path.Combine(gsRootPath, "Updates"), False, bMaintenance, True, bReload)

        If goOneHistoryFile Is Nothing Then goOneHistoryFile = New CHistoryCacheFile
        If goFundamentalScans Is Nothing Then goFundamentalScans = New CFundamentalScans
        If goTechnicalScans Is Nothing Then goTechnicalScans = New CTechnicalScans

        gdStocksLastCompleteDate = goDBCD.LastCompleteDate("US", enuSymbolType.enuSymbolTypeStock)
        mbInitialized = True
    End Sub

    ''' <summary>The batch download's setup: the stores again under the (new) data root.</summary>
    Public Sub InitializeGlobals(ByVal bBatch As Boolean, ByVal bMaintenance As Boolean, ByVal bReload As Boolean)
        InitializeDataGlobals(bMaintenance, True)
    End Sub

    ''' <summary>
    ''' Opens the OmniScan lists of the type's symbols database and the custom groups; False when
    ''' the database lacks the OmniScan tables.
    ''' </summary>
    Public Function InitializeOmniScans(ByVal nSymbolType As enuSymbolType, ByVal bLoadLists As Boolean, ByVal bForce As Boolean, ByVal bMaintenance As Boolean) As Boolean
        InitializeDataGlobals(bMaintenance, False)
        If goSymbolListManager IsNot Nothing AndAlso goSymbolListManager.IsInitialized AndAlso Not bForce Then Return True

        If goGroupsManager Is Nothing Then goGroupsManager = New CCustomGroupManager
        goGroupsManager.Initialize(Path.Combine(AppPath, "My Groups"))

        If goSymbolListManager IsNot Nothing Then goSymbolListManager.Terminate()
        goSymbolListManager = New CSymbolListManager
        If Not goSymbolListManager.Initialize(bLoadLists) Then Return False
        If gsProfileDatabase.Length <> 0 Then goSymbolListManager.InitializeProfile(gsProfileDatabase)
        Return True
    End Function

    Public Sub TerminateOmniScans()
        If goSymbolListManager IsNot Nothing Then
            goSymbolListManager.Terminate()
            goSymbolListManager = Nothing
        End If
        If goTechnicalScans IsNot Nothing Then goTechnicalScans.Terminate()
    End Sub

#Region "History"

    ''' <summary>
    ''' The symbol's bars from both stores up to dEndDate (no limit at 1/1/1900 or earlier or at
    ''' Date.MaxValue), at most the last nMaxBars. The type's cache holds the result when it is on.
    ''' </summary>
    Public Function LoadHistory(ByVal tSymbol As TypeSymbol, ByVal dEndDate As Date, ByVal nMaxBars As Integer, ByRef atBars() As TypeBar, ByRef nNumBars As Integer) As Boolean
        If LoadCachedHistory(tSymbol, dEndDate, nMaxBars, atBars, nNumBars) Then Return True

        InitializeDataGlobals(False, False)
        Dim atCD() As TypeBar = Nothing, atUpd() As TypeBar = Nothing
        Dim nCD As Integer, nUpd As Integer
        goDBCD.LoadHistory(tSymbol, Date.MaxValue, Integer.MaxValue, atCD, nCD)
        goDBUpdates.LoadHistory(tSymbol, Date.MaxValue, Integer.MaxValue, atUpd, nUpd)
        Dim atAll() As TypeBar = MergeBars(atCD, nCD, atUpd, nUpd)

        Dim colCache As Dictionary(Of String, TypeBar()) = Nothing
        SyncLock mcolCache
            If mcolCache.TryGetValue(tSymbol.nType, colCache) Then colCache(CacheKey(tSymbol)) = atAll
        End SyncLock
        Return SelectBars(atAll, dEndDate, nMaxBars, atBars, nNumBars)
    End Function

    ''' <summary>The last nMaxBars bars up to dEndDate; False when none.</summary>
    Private Function SelectBars(ByVal atAll() As TypeBar, ByVal dEndDate As Date, ByVal nMaxBars As Integer, ByRef atBars() As TypeBar, ByRef nNumBars As Integer) As Boolean
        Dim nLast As Integer = atAll.Length - 1
        If dEndDate > gdNULL_DATE Then
            Do While nLast >= 0 AndAlso atAll(nLast).dDate > dEndDate
                nLast -= 1
            Loop
        End If
        Dim nFirst As Integer = Math.Max(0, nLast + 1 - Math.Max(nMaxBars, 0))
        nNumBars = Math.Max(0, nLast - nFirst + 1)
        ReDim atBars(nNumBars - 1)
        If nNumBars > 0 Then Array.Copy(atAll, nFirst, atBars, 0, nNumBars)
        Return nNumBars > 0
    End Function

    ''' <summary>A new symbol's first history, in the update store.</summary>
    Public Sub SaveNewHistory(ByVal tSymbol As TypeSymbol, ByVal atBars() As TypeBar, ByVal nNumBars As Integer, ByVal bReplace As Boolean)
        goDBUpdates.UpdateHistory(tSymbol, atBars, nNumBars, True)
    End Sub

    ''' <summary>The date nBars bars before the symbol's last bar (its first bar when it has fewer).</summary>
    Public Function GetDateNBarsAgo(ByVal tSymbol As TypeSymbol, ByVal nBars As Integer) As Date
        Dim atBars() As TypeBar = Nothing
        Dim nNumBars As Integer
        If Not LoadHistory(tSymbol, Date.MaxValue, Integer.MaxValue, atBars, nNumBars) Then Return Date.Today
        Return atBars(Math.Max(0, nNumBars - nBars)).dDate
    End Function

    Private Function CacheKey(ByVal tSymbol As TypeSymbol) As String
        Return (tSymbol.sSymbol & ":" & tSymbol.sCountry).ToUpperInvariant()
    End Function

    ''' <summary>Turns the history cache of a type on (empty).</summary>
    Public Sub InitializeCache(ByVal nSymbolType As enuSymbolType)
        SyncLock mcolCache
            If Not mcolCache.ContainsKey(nSymbolType) Then mcolCache.Add(nSymbolType, New Dictionary(Of String, TypeBar()))
        End SyncLock
    End Sub

    ''' <summary>Empties a type's cache so its histories are read again (bClear turns it on if off).</summary>
    Public Sub RefreshCache(ByVal nSymbolType As enuSymbolType, ByVal bClear As Boolean)
        SyncLock mcolCache
            Dim colCache As Dictionary(Of String, TypeBar()) = Nothing
            If mcolCache.TryGetValue(nSymbolType, colCache) Then
                colCache.Clear()
            ElseIf bClear Then
                mcolCache.Add(nSymbolType, New Dictionary(Of String, TypeBar()))
            End If
        End SyncLock
    End Sub

    Public Function LoadCachedHistory(ByVal tSymbol As TypeSymbol, ByVal dEndDate As Date, ByVal nMaxBars As Integer, ByRef atBars() As TypeBar, ByRef nNumBars As Integer) As Boolean
        Dim colCache As Dictionary(Of String, TypeBar()) = Nothing
        Dim atAll() As TypeBar = Nothing
        SyncLock mcolCache
            If Not mcolCache.TryGetValue(tSymbol.nType, colCache) OrElse Not colCache.TryGetValue(CacheKey(tSymbol), atAll) Then Return False
        End SyncLock
        Return SelectBars(atAll, dEndDate, nMaxBars, atBars, nNumBars)
    End Function

    ''' <summary>Adds new bars to a cached history (nothing when the symbol isn't cached).</summary>
    Public Sub UpdateCachedQuotes(ByVal tSymbol As TypeSymbol, ByVal atBars() As TypeBar, ByVal nNumBars As Integer)
        Dim colCache As Dictionary(Of String, TypeBar()) = Nothing
        Dim atAll() As TypeBar = Nothing
        SyncLock mcolCache
            If mcolCache.TryGetValue(tSymbol.nType, colCache) AndAlso colCache.TryGetValue(CacheKey(tSymbol), atAll) Then
                colCache(CacheKey(tSymbol)) = MergeBars(atAll, atAll.Length, atBars, nNumBars)
            End If
        End SyncLock
    End Sub

    ''' <summary>Applies corrected bars to a cached history (bReplace drops the cached copy).</summary>
    Public Sub UpdateCachedCorrections(ByVal tSymbol As TypeSymbol, ByVal bReplace As Boolean, ByVal atBars() As TypeBar, ByVal nNumBars As Integer)
        If bReplace Then
            DeleteCachedData(tSymbol)
        Else
            UpdateCachedQuotes(tSymbol, atBars, nNumBars)
        End If
    End Sub

    Public Sub DeleteCachedData(ByVal tSymbol As TypeSymbol)
        Dim colCache As Dictionary(Of String, TypeBar()) = Nothing
        SyncLock mcolCache
            If mcolCache.TryGetValue(tSymbol.nType, colCache) Then colCache.Remove(CacheKey(tSymbol))
        End SyncLock
    End Sub

    ''' <summary>Drops the cached bars from dFromDate to dToDate.</summary>
    Public Sub DeleteCachedData(ByVal tSymbol As TypeSymbol, ByVal dFromDate As Date, ByVal dToDate As Date)
        Dim colCache As Dictionary(Of String, TypeBar()) = Nothing
        Dim atAll() As TypeBar = Nothing
        SyncLock mcolCache
            If mcolCache.TryGetValue(tSymbol.nType, colCache) AndAlso colCache.TryGetValue(CacheKey(tSymbol), atAll) Then
                colCache(CacheKey(tSymbol)) = Array.FindAll(atAll, Function(t) t.dDate.Date < dFromDate.Date OrElse t.dDate.Date > dToDate.Date)
            End If
        End SyncLock
    End Sub

#End Region

#Region "Symbols databases"

    ''' <summary>Closes the type's symbols database (and the lists' connections) before its table changes.</summary>
    Public Sub ReleaseDatabase(ByVal sCountry As String, ByVal nSymbolType As enuSymbolType, ByVal bForce As Boolean)
        If goDBCD IsNot Nothing Then goDBCD.ReleaseDatabase(sCountry, nSymbolType)
        If goSymbolListManager IsNot Nothing Then goSymbolListManager.ReleaseDatabaseObjects()
    End Sub

    ''' <summary>Opens the lists' connections again after ReleaseDatabase.</summary>
    Public Sub AcquireDatabase(ByVal sCountry As String, ByVal nSymbolType As enuSymbolType, ByVal bForce As Boolean)
        If goSymbolListManager IsNot Nothing Then goSymbolListManager.OpenDatabaseObjects()
    End Sub

    ''' <summary>Compacts the country's stock symbols database.</summary>
    Public Sub CompactDatabase(ByVal sCountry As String)
        ReleaseDatabase(sCountry, enuSymbolType.enuSymbolTypeStock, True)
        Try
            goDBCD.CompactDatabase(sCountry, enuSymbolType.enuSymbolTypeStock)
        Finally
            AcquireDatabase(sCountry, enuSymbolType.enuSymbolTypeStock, True)
        End Try
    End Sub

#End Region

End Module
