' Maps countries, symbol types and symbols to files under one root folder and reads and writes
' those files: symbols databases (.osd), opened once and then cached, per-symbol history files,
' and daily data files made of one line per symbol. Initialize sets the root and closes any
' databases cached for an earlier root, so every path method relies on it having been called. Date
' settings, OmniScan entitlements and file requests live in the symbols database of a country and
' type. They therefore read as defaults, and writes to them are dropped, when that database isn't
' installed. SymbolToFile turns symbols into file names, and MakeReadableFileName reverses it.
Option Strict Off
Option Explicit On

Imports System.IO

''' <summary>
''' An OmniData store under a root folder (modNSDataStorage describes the layout): the symbols
''' databases of the installed data, the history files and the daily data files. The program keeps
''' two: goDBCD, the installed data, and goDBUpdates, the updates the data service sent.
''' </summary>
Public Class CFileDatabase

    ''' <summary>
    ''' The original database's file name is the working one prefixed with "_".
    ''' </summary>
    Public Enum enuDatabaseType
        enuWorking
        enuOriginal
    End Enum

    ''' <summary>
    ''' The settings section of the symbols database where file requests are kept.
    ''' </summary>
    Private Const SECT_FILEREQUESTS As String = "FileRequests"

    Private msRoot As String = ""
    ''' <summary>
    ''' Cache of open symbols databases, keyed by full file path ignoring case. It is filled by
    ''' GetSymbolsDatabase and emptied by Terminate and ReleaseDatabase.
    ''' </summary>
    Private ReadOnly mcolDatabases As New Dictionary(Of String, CClientDatabase)(StringComparer.OrdinalIgnoreCase)
    Private moOnStatus As DelegateFileStatus
    Private moOnProgress As DelegateFileProgress
    ''' <summary>
    ''' Optional callbacks set by InitializeStatus; any of them may be Nothing.
    ''' </summary>
    Private moIsCancelled As DelegateIsCancelled

    Public Sub New()
    End Sub

    Public Sub New(ByVal nSymbolType As enuSymbolType)
    End Sub

    ''' <summary>Opens the store under sRoot (created when missing).</summary>
    Public Sub Initialize(ByVal sRoot As String, ByVal bReadOnly As Boolean, ByVal bMaintenance As Boolean, ByVal bCreate As Boolean, ByVal bReload As Boolean)
        ' Closes the databases of any previous root before the root changes, so no cached handle
        ' points into the old folder.
        Terminate()
        ' Trailing separators are trimmed so that the root combines cleanly; a root ending in "\"
        ' becomes the same folder without it.
        msRoot = sRoot.TrimEnd("\"c, "/"c)
    End Sub

    Public Sub Terminate()
        For Each oDB As CClientDatabase In mcolDatabases.Values
            oDB.Close()
        Next
        mcolDatabases.Clear()
    End Sub

    Public ReadOnly Property RootPath() As String
        Get
            Return msRoot
        End Get
    End Property

    Public Sub InitializeStatus(ByVal oOnStatus As DelegateFileStatus, ByVal oOnProgress As DelegateFileProgress, ByVal oIsCancelled As DelegateIsCancelled)
        moOnStatus = oOnStatus
        moOnProgress = oOnProgress
        moIsCancelled = oIsCancelled
    End Sub

    Friend Sub ReportStatus(ByVal sMessage As String, ByVal nProgress As Integer)
        ' Each callback is called only when it was supplied, so status and progress can be
        ' reported to either one alone.
        If moOnStatus IsNot Nothing Then moOnStatus(sMessage)
        If moOnProgress IsNot Nothing Then moOnProgress(nProgress)
    End Sub

    Friend Function IsCancelled() As Boolean
        ' Without a cancel callback, work is never cancelled.
        Return moIsCancelled IsNot Nothing AndAlso moIsCancelled()
    End Function

#Region "Names"

    ''' <summary>
    ''' A symbol (or list name) as a file name: characters a file name can't hold become %XX (their
    ''' code in hex), and so does %. MakeReadableFileName turns it back.
    ''' </summary>
    Public Shared Function SymbolToFile(ByVal sSymbol As String) As String
        Dim oText As New Text.StringBuilder
        For Each c As Char In sSymbol
            ' Example: "BRK/A" becomes "BRK%2FA", because "/" has code 2F, and "%" itself becomes
            ' "%25", so a real % is never mistaken for an escape when the name is read back.
            If c = "%"c OrElse c = "\"c OrElse c = "/"c OrElse c = ":"c OrElse c = "*"c OrElse c = "?"c OrElse c = """"c OrElse c = "<"c OrElse c = ">"c OrElse c = "|"c OrElse AscW(c) < 32 Then
                oText.Append("%"c).Append(AscW(c).ToString("X2"))
            Else
                oText.Append(c)
            End If
        Next
        Return oText.ToString()
    End Function

    Public Shared Function MakeReadableFileName(ByVal sFileName As String) As String
        Dim oText As New Text.StringBuilder
        Dim i As Integer = 0
        Do While i < sFileName.Length
            ' A "%" is decoded only when two hex digits follow it. Any other "%", including one
            ' too close to the end, is kept as it is: "BRK%2FA" gives "BRK/A", while "50%" stays
            ' "50%".
            If sFileName.Chars(i) = "%"c AndAlso i + 2 < sFileName.Length + 0 AndAlso Uri.IsHexDigit(sFileName.Chars(i + 1)) AndAlso Uri.IsHexDigit(sFileName.Chars(i + 2)) Then
                oText.Append(ChrW(Convert.ToInt32(sFileName.Substring(i + 1, 2), 16)))
                i += 3
            Else
                oText.Append(sFileName.Chars(i))
                i += 1
            End If
        Loop
        Return oText.ToString()
    End Function

    Public Shared Function GetSymbolsDatabaseName(ByVal sRoot As String, ByVal sCountry As String, ByVal nSymbolType As enuSymbolType, ByVal nDatabaseType As enuDatabaseType) As String
        ' The name is the type's list name plus ".osd", in a folder named after the country:
        ' <root>\<country>\<list>.osd, or <root>\<country>\_<list>.osd for the original.
        Dim sName As String = SymbolTypeToList(nSymbolType) & ".osd"
        If nDatabaseType = enuDatabaseType.enuOriginal Then sName = "_" & sName
        Return Path.Combine(Path.Combine(sRoot.TrimEnd("\"c, "/"c), sCountry), sName)
    End Function

    Public Function GetSymbolsDatabaseName(ByVal sCountry As String, ByVal nSymbolType As enuSymbolType) As String
        ' The instance overload always names the working database under this store's root.
        Return GetSymbolsDatabaseName(msRoot, sCountry, nSymbolType, enuDatabaseType.enuWorking)
    End Function

    ''' <summary>The folder of a type's files: &lt;root&gt;\&lt;country&gt;\&lt;list&gt;.</summary>
    Friend Function GetTypePath(ByVal sCountry As String, ByVal nSymbolType As enuSymbolType) As String
        Return Path.Combine(Path.Combine(msRoot, sCountry), SymbolTypeToList(nSymbolType))
    End Function

    Public Function GetHistoryPath(ByVal tSymbol As TypeSymbol) As String
        ' History lives in <root>\<country>\<list>\History, with a missing country treated as US.
        Return Path.Combine(GetTypePath(CountryOf(tSymbol), tSymbol.nType), "History")
    End Function

    Public Function GetHistoryFileName(ByVal tSymbol As TypeSymbol) As String
        ' Each symbol has one file, named by SymbolToFile plus HISTORY_EXTENSION, so symbols with
        ' characters such as "/" still get a valid file.
        Return Path.Combine(GetHistoryPath(tSymbol), SymbolToFile(tSymbol.sSymbol) & HISTORY_EXTENSION)
    End Function

    ''' <summary>The file of a symbol's option chain (its contracts as XML).</summary>
    Public Function GetInfoFileName(ByVal tSymbol As TypeSymbol) As String
        Return Path.Combine(GetHistoryPath(tSymbol), SymbolToFile(tSymbol.sSymbol) & ".xml")
    End Function

    ''' <summary>The folder the daily data files of a type are kept (and downloaded) in.</summary>
    Public Function GetDataPath(ByVal sCountry As String, ByVal nSymbolType As enuSymbolType) As String
        Return Path.Combine(GetTypePath(sCountry, nSymbolType), "Data")
    End Function

    Private Shared Function CountryOf(ByVal tSymbol As TypeSymbol) As String
        ' Nothing or an empty country falls back to "US".
        If tSymbol.sCountry Is Nothing OrElse tSymbol.sCountry.Length = 0 Then Return "US"
        Return tSymbol.sCountry
    End Function

#End Region

#Region "Symbols databases"

    Public Function IsDatabaseInstalled(ByVal sCountry As String, ByVal nSymbolType As enuSymbolType, ByVal bFullHistory As Boolean) As Boolean
        ' An uninitialised store (empty root) reports nothing installed instead of looking
        ' relative to the current folder.
        If msRoot.Length = 0 Then Return False
        Return File.Exists(GetSymbolsDatabaseName(sCountry, nSymbolType))
    End Function

    ''' <summary>The symbols database of the type, opened once; Nothing when it isn't installed.</summary>
    Public Function GetSymbolsDatabase(ByVal sCountry As String, ByVal nSymbolType As enuSymbolType) As CClientDatabase
        Dim sName As String = GetSymbolsDatabaseName(sCountry, nSymbolType)
        Dim oDB As CClientDatabase = Nothing
        SyncLock mcolDatabases
            ' The lock keeps two threads from opening the same file twice; returning from inside
            ' SyncLock still releases the lock.
            If mcolDatabases.TryGetValue(sName, oDB) Then Return oDB
            ' A missing file isn't cached, so a database installed later is found on the next
            ' call.
            If Not File.Exists(sName) Then Return Nothing
            oDB = New CClientDatabase(sName, nSymbolType)
            mcolDatabases.Add(sName, oDB)
        End SyncLock
        Return oDB
    End Function

    ''' <summary>Closes the type's database so that its file can be changed or compacted.</summary>
    Friend Sub ReleaseDatabase(ByVal sCountry As String, ByVal nSymbolType As enuSymbolType)
        Dim sName As String = GetSymbolsDatabaseName(sCountry, nSymbolType)
        Dim oDB As CClientDatabase = Nothing
        SyncLock mcolDatabases
            If mcolDatabases.TryGetValue(sName, oDB) Then
                ' The next GetSymbolsDatabase call opens the file again.
                oDB.Close()
                mcolDatabases.Remove(sName)
            End If
        End SyncLock
    End Sub

    Public Sub CompactDatabase(ByVal sCountry As String, ByVal nSymbolType As enuSymbolType)
        ' Releasing first means the cache holds no open handle to the file while the engine works
        ' on it.
        ReleaseDatabase(sCountry, nSymbolType)
        Dim oDB As dao.Database = VCheck.modGlobals.goDBEngine.OpenDatabase(GetSymbolsDatabaseName(sCountry, nSymbolType), False)
        Try
            oDB.Execute("VACUUM")
        Finally
            oDB.Close()
        End Try
    End Sub

    Public Property LastCompleteDate(ByVal sCountry As String, ByVal nSymbolType As enuSymbolType) As Date
        Get
            ' Every date property goes through GetDate and SetDate, keyed by its setting name in
            ' the type's symbols database.
            Return GetDate(sCountry, nSymbolType, "LastCompleteDate")
        End Get
        Set(ByVal Value As Date)
            SetDate(sCountry, nSymbolType, "LastCompleteDate", Value)
        End Set
    End Property

    Public Property LastUpdatedDate(ByVal sCountry As String, ByVal nSymbolType As enuSymbolType) As Date
        Get
            Return GetDate(sCountry, nSymbolType, "LastUpdatedDate")
        End Get
        Set(ByVal Value As Date)
            SetDate(sCountry, nSymbolType, "LastUpdatedDate", Value)
        End Set
    End Property

    Public Property FundamentalsDate(ByVal sCountry As String, ByVal nSymbolType As enuSymbolType) As Date
        Get
            Return GetDate(sCountry, nSymbolType, "FundamentalsDate")
        End Get
        Set(ByVal Value As Date)
            SetDate(sCountry, nSymbolType, "FundamentalsDate", Value)
        End Set
    End Property

    Public Property FundamentalsLastUpdated(ByVal sCountry As String, ByVal nSymbolType As enuSymbolType) As Date
        Get
            Return GetDate(sCountry, nSymbolType, "FundamentalsLastUpdated")
        End Get
        Set(ByVal Value As Date)
            SetDate(sCountry, nSymbolType, "FundamentalsLastUpdated", Value)
        End Set
    End Property

    Public Property LastOmniScanEntitledDate(ByVal sCountry As String, ByVal nSymbolType As enuSymbolType) As Date
        Get
            Return GetDate(sCountry, nSymbolType, "LastOmniScanEntitledDate")
        End Get
        Set(ByVal Value As Date)
            SetDate(sCountry, nSymbolType, "LastOmniScanEntitledDate", Value)
        End Set
    End Property

    ''' <summary>When the data (bData) or the subscriptions were last updated by the service.</summary>
    Public Property SubscriptionsLastUpdated(ByVal sCountry As String, ByVal nSymbolType As enuSymbolType, ByVal bData As Boolean) As Date
        Get
            ' bData picks between two separate settings, "DataSubscriptionsLastUpdated" and
            ' "SubscriptionsLastUpdated".
            Return GetDate(sCountry, nSymbolType, If(bData, "DataSubscriptionsLastUpdated", "SubscriptionsLastUpdated"))
        End Get
        Set(ByVal Value As Date)
            SetDate(sCountry, nSymbolType, If(bData, "DataSubscriptionsLastUpdated", "SubscriptionsLastUpdated"), Value)
        End Set
    End Property

    Public Function SubscriptionsLastUpdatedDate(ByVal sCountry As String, ByVal nSymbolType As enuSymbolType, ByVal bData As Boolean) As Date
        ' Function form of the property, returning the same value.
        Return SubscriptionsLastUpdated(sCountry, nSymbolType, bData)
    End Function

    Public Property SubscriptionsLastUpdatedLocalTime(ByVal sCountry As String, ByVal nSymbolType As enuSymbolType) As Date
        Get
            Return GetDate(sCountry, nSymbolType, "SubscriptionsLastUpdatedLocalTime")
        End Get
        Set(ByVal Value As Date)
            SetDate(sCountry, nSymbolType, "SubscriptionsLastUpdatedLocalTime", Value)
        End Set
    End Property

    Public Property IsEntitledForOmniScan(ByVal sProduct As String, ByVal sCountry As String, ByVal nSymbolType As enuSymbolType) As Boolean
        Get
            ' Entitlements are kept per product. A type with no database reads False and ignores a
            ' set.
            Dim oDB As CClientDatabase = GetSymbolsDatabase(sCountry, nSymbolType)
            Return oDB IsNot Nothing AndAlso oDB.IsEntitledForOmniScan(sProduct)
        End Get
        Set(ByVal Value As Boolean)
            Dim oDB As CClientDatabase = GetSymbolsDatabase(sCountry, nSymbolType)
            If oDB IsNot Nothing Then oDB.IsEntitledForOmniScan(sProduct) = Value
        End Set
    End Property

    Private Function GetDate(ByVal sCountry As String, ByVal nSymbolType As enuSymbolType, ByVal sKey As String) As Date
        Dim oDB As CClientDatabase = GetSymbolsDatabase(sCountry, nSymbolType)
        ' A missing database reads as gdNULL_DATE instead of raising an error.
        If oDB Is Nothing Then Return gdNULL_DATE
        Return oDB.DateSetting(sKey)
    End Function

    Private Sub SetDate(ByVal sCountry As String, ByVal nSymbolType As enuSymbolType, ByVal sKey As String, ByVal dValue As Date)
        Dim oDB As CClientDatabase = GetSymbolsDatabase(sCountry, nSymbolType)
        ' Without a database, the value is silently dropped.
        If oDB IsNot Nothing Then oDB.SetDateSetting(sKey, dValue)
    End Sub

    ''' <summary>
    ''' The symbols of the Symbols table that sWhere selects (active ones only with bActive).
    ''' </summary>
    Public Sub GetSymbolListSQL(ByVal sCountry As String, ByVal nSymbolType As enuSymbolType, ByVal sWhere As String, ByVal bActive As Boolean, ByRef atSymbols() As TypeSymbol, ByRef nNumSymbols As Integer)
        Dim sSQL As String = "SELECT * FROM [Symbols]"
        ' The caller's condition is wrapped in parentheses so that an OR inside it can't escape
        ' the Status test. For example, "[Exchange]='N'" with bActive gives "... WHERE
        ' ([Exchange]='N') AND ([Status] = 'A') ORDER BY [Symbol]".
        If sWhere IsNot Nothing AndAlso sWhere.Length <> 0 Then
            sSQL &= " WHERE (" & sWhere & ")" & If(bActive, " AND ([Status] = 'A')", "")
        ElseIf bActive Then
            sSQL &= " WHERE [Status] = 'A'"
        End If
        GetSymbolListFullSQL(sCountry, nSymbolType, sSQL & " ORDER BY [Symbol]", atSymbols, nNumSymbols)
    End Sub

    ''' <summary>The symbols a whole query on the symbols database returns.</summary>
    Public Sub GetSymbolListFullSQL(ByVal sCountry As String, ByVal nSymbolType As enuSymbolType, ByVal sSQL As String, ByRef atSymbols() As TypeSymbol, ByRef nNumSymbols As Integer)
        ' The outputs are reset first, so a missing database yields zero symbols and an empty
        ' array rather than the caller's old values.
        nNumSymbols = 0
        atSymbols = New TypeSymbol() {}
        Dim oDB As CClientDatabase = GetSymbolsDatabase(sCountry, nSymbolType)
        If oDB Is Nothing Then Exit Sub
        Dim oTable As DataTable = oDB.GetDataTable(sSQL, "Symbols")
        ' With no rows, the bound is -1, which gives an empty array.
        ReDim atSymbols(oTable.Rows.Count - 1)
        For Each oRow As DataRow In oTable.Rows
            atSymbols(nNumSymbols) = CClientDatabase.SymbolFromRow(oRow, nSymbolType)
            ' A GroupName column, when the query returns one and it holds a value, becomes the
            ' symbol's sub-group.
            If oTable.Columns.Contains("GroupName") AndAlso Not IsDBNull(oRow("GroupName")) Then atSymbols(nNumSymbols).sSubGroup = CStr(oRow("GroupName"))
            nNumSymbols += 1
        Next
    End Sub

    Public Sub GetNumSymbolSQL(ByVal nSymbolType As enuSymbolType, ByVal sWhere As String, ByVal bActive As Boolean, ByRef nNumSymbols As Integer)
        Dim atSymbols() As TypeSymbol = Nothing
        ' Counts only in the US databases; the symbol list itself is thrown away.
        GetSymbolListSQL("US", nSymbolType, sWhere, bActive, atSymbols, nNumSymbols)
    End Sub

    ''' <summary>Looks the symbol up in the country's stock database, then its other databases.</summary>
    Public Function GetSymbolInfo(ByVal sCountry As String, ByVal sSymbol As String, ByRef tInfo As TypeHistoryInfo) As Boolean
        ' The first database that knows the symbol wins, in the order stock, index, fund, group. A
        ' type that isn't installed is skipped.
        For Each nType As enuSymbolType In New enuSymbolType() {enuSymbolType.enuSymbolTypeStock, enuSymbolType.enuSymbolTypeIndex, enuSymbolType.enuSymbolTypeFund, enuSymbolType.enuSymbolTypeGroup}
            Dim oDB As CClientDatabase = GetSymbolsDatabase(sCountry, nType)
            If oDB IsNot Nothing AndAlso oDB.GetSymbolInfo(sSymbol, tInfo) Then Return True
        Next
        Return False
    End Function

    ''' <summary>A numeric field of the symbol's row; False when the row or value is missing.</summary>
    Public Function GetFieldDouble(ByVal tSymbol As TypeSymbol, ByVal sField As String, ByRef dValue As Double) As Boolean
        ' A symbol type of 0 is treated as a stock.
        Dim oDB As CClientDatabase = GetSymbolsDatabase(CountryOf(tSymbol), If(tSymbol.nType = 0, enuSymbolType.enuSymbolTypeStock, tSymbol.nType))
        ' The field name is checked against the Symbols table before it is placed in the SQL text
        ' in brackets; the symbol itself is passed as the parSymbol parameter.
        If oDB Is Nothing OrElse Not oDB.FieldExists("Symbols", sField) Then Return False
        Dim oValue As Object = oDB.ExecuteScalar("PARAMETERS [parSymbol] Text; SELECT [" & sField & "] FROM [Symbols] WHERE [Symbol] = [parSymbol]", tSymbol.sSymbol)
        ' A symbol with no row (Nothing) or a null field both give False and leave dValue
        ' unchanged.
        If oValue Is Nothing OrElse IsDBNull(oValue) Then Return False
        dValue = CDbl(oValue)
        Return True
    End Function

#End Region

#Region "History"

    Public Function HistoryExists(ByVal tSymbol As TypeSymbol) As Boolean
        Return File.Exists(GetHistoryFileName(tSymbol))
    End Function

    ''' <summary>
    ''' The symbol's bars up to dEndDate (all when it is 1/1/1900 or earlier), at most the last
    ''' nMaxBars of them. False when the symbol has no history here.
    ''' </summary>
    Public Function LoadHistory(ByVal tSymbol As TypeSymbol, ByVal dEndDate As Date, ByVal nMaxBars As Integer, ByRef atBars() As TypeBar, ByRef nNumBars As Integer) As Boolean
        Dim atAll() As TypeBar = Nothing
        Dim nAll As Integer
        If Not ReadHistoryFile(GetHistoryFileName(tSymbol), atAll, nAll) OrElse nAll = 0 Then
            nNumBars = 0
            Return False
        End If
        Dim nLast As Integer = nAll - 1
        ' Scanning back from the newest bar relies on the bars being stored oldest first.
        If dEndDate > gdNULL_DATE Then
            Do While nLast >= 0 AndAlso atAll(nLast).dDate > dEndDate
                nLast -= 1
            Loop
        End If
        ' Example: 10 bars, the last two after dEndDate, and nMaxBars 5. Then nLast = 7, nFirst =
        ' max(0, 8 - 5) = 3, and bars 3 to 7 are returned. An nMaxBars of 0 or less gives no bars
        ' and False.
        Dim nFirst As Integer = Math.Max(0, nLast + 1 - Math.Max(nMaxBars, 0))
        nNumBars = nLast - nFirst + 1
        ' This also covers the case where every bar is after dEndDate (nLast = -1).
        If nNumBars <= 0 Then
            nNumBars = 0
            Return False
        End If
        ReDim atBars(nNumBars - 1)
        Array.Copy(atAll, nFirst, atBars, 0, nNumBars)
        Return True
    End Function

    ''' <summary>Adds bars to the symbol's history; a bar of a date it has replaces the old one.</summary>
    Public Sub UpdateHistory(ByVal tSymbol As TypeSymbol, ByVal atNewData() As TypeBar, ByVal nNewBars As Integer, ByVal bReplace As Boolean)
        Dim atOld() As TypeBar = Nothing
        Dim nOld As Integer
        Dim sFile As String = GetHistoryFileName(tSymbol)
        ' With bReplace, the old file isn't read, so the written history holds only the new bars.
        If Not bReplace Then ReadHistoryFile(sFile, atOld, nOld)
        Dim atAll() As TypeBar = MergeBars(atOld, nOld, atNewData, nNewBars)
        WriteHistoryFile(sFile, PriceTypeOf(tSymbol.nType), atAll, atAll.Length)
    End Sub

    ''' <summary>Copies the symbol's history file to a .bak beside it.</summary>
    Public Sub BackupHistory(ByVal tSymbol As TypeSymbol, ByVal bOverwrite As Boolean)
        Dim sFile As String = GetHistoryFileName(tSymbol)
        ' The copy is named "<history file>.bak" and replaces any earlier backup.
        If File.Exists(sFile) Then File.Copy(sFile, sFile & ".bak", True)
    End Sub

    ''' <summary>Deletes the symbol's whole history (after a backup with bBackup).</summary>
    Public Sub DeleteHistory(ByVal tSymbol As TypeSymbol, ByVal bBackup As Boolean, ByVal bRemoveSymbol As Boolean)
        Dim sFile As String = GetHistoryFileName(tSymbol)
        ' The backup, when asked for, is taken before the delete, so the history can be restored
        ' from the .bak file.
        If bBackup Then BackupHistory(tSymbol, True)
        If File.Exists(sFile) Then File.Delete(sFile)
    End Sub

    ''' <summary>Deletes the symbol's bars from dFromDate to dToDate.</summary>
    Public Sub DeleteHistory(ByVal tSymbol As TypeSymbol, ByVal dFromDate As Date, ByVal dToDate As Date)
        Dim atBars() As TypeBar = Nothing
        Dim nBars As Integer
        Dim sFile As String = GetHistoryFileName(tSymbol)
        If Not ReadHistoryFile(sFile, atBars, nBars) Then Exit Sub
        Dim colKeep As New List(Of TypeBar)
        For i As Integer = 0 To nBars - 1
            ' Only calendar days are compared, so both ends are inclusive whatever the bar times:
            ' 1 to 5 March removes every bar dated 1 through 5 March.
            If atBars(i).dDate.Date < dFromDate.Date OrElse atBars(i).dDate.Date > dToDate.Date Then colKeep.Add(atBars(i))
        Next
        ' The file is rewritten even when no bar fell in the range; a file that can't be read is
        ' left untouched.
        WriteHistoryFile(sFile, PriceTypeOf(tSymbol.nType), colKeep.ToArray(), colKeep.Count)
    End Sub

    ''' <summary>
    ''' Logs a history or data file that can't be read, deletes it and asks the service for it
    ''' again at the next update.
    ''' </summary>
    Public Sub HandleDecodingException(ByVal sProc As String, ByVal oEx As Exception, ByVal sCountry As String, ByVal nSymbolType As enuSymbolType, ByVal sFileName As String, ByVal nFileType As enuFileType)
        Log("{0}: {1} can't be read ({2}); it is requested again.", sProc, sFileName, oEx.Message)
        ' Deleting the bad file first means the next update downloads a fresh copy instead of
        ' reading the broken one again.
        If File.Exists(sFileName) Then File.Delete(sFileName)
        AddFileRequest(sCountry, nSymbolType, nFileType, sFileName, "Decoding Error")
    End Sub

#End Region

#Region "File requests"

    ''' <summary>
    ''' Asks the data service for a file again at the next update (the symbols database's
    ''' [FileRequests]: file name = type|date recorded|reason).
    ''' </summary>
    Public Sub AddFileRequest(ByVal sCountry As String, ByVal nSymbolType As enuSymbolType, ByVal nFileType As enuFileType, ByVal sFileName As String, ByVal sReason As String)
        Dim oDB As CClientDatabase = GetSymbolsDatabase(sCountry, nSymbolType)
        If oDB Is Nothing Then Exit Sub
        ' The key is the bare file name without its folder. The value packs the file type number,
        ' the time recorded in US date format, and the reason, separated by "|".
        oDB.Settings.SaveData(SECT_FILEREQUESTS, Path.GetFileName(sFileName), CInt(nFileType) & "|" & VTUtility80.modDBUtils.DateFormatToUS(Now) & "|" & sReason)
    End Sub

    Public Sub DeleteFileRequest(ByVal tSymbol As TypeSymbol)
        Dim oDB As CClientDatabase = GetSymbolsDatabase(CountryOf(tSymbol), tSymbol.nType)
        If oDB Is Nothing Then Exit Sub
        ' Works out the history file name, so this removes only a request made for the symbol's
        ' history file.
        oDB.Settings.DeleteItem(SECT_FILEREQUESTS, Path.GetFileName(GetHistoryFileName(tSymbol)))
    End Sub

    ''' <summary>The requests of a type, for the next update; their number.</summary>
    Friend Function GetFileRequests(ByVal sCountry As String, ByVal nSymbolType As enuSymbolType, ByRef adDateRecorded() As Date, ByRef asFileNames() As String, ByRef anFileTypes() As enuFileType, ByRef asReasons() As String) As Integer
        Dim colItems As SortedList = Nothing
        Dim oDB As CClientDatabase = GetSymbolsDatabase(sCountry, nSymbolType)
        adDateRecorded = New Date() {}
        asFileNames = New String() {}
        anFileTypes = New enuFileType() {}
        asReasons = New String() {}
        ' The outputs are already empty here, so a missing database or section returns 0 with four
        ' empty arrays.
        If oDB Is Nothing OrElse Not oDB.Settings.GetItemListInSection(SECT_FILEREQUESTS, colItems) Then Return 0
        Dim n As Integer = colItems.Count
        ReDim adDateRecorded(n - 1)
        ReDim asFileNames(n - 1)
        ReDim anFileTypes(n - 1)
        ReDim asReasons(n - 1)
        For i As Integer = 0 To n - 1
            Dim asPart() As String = CStr(colItems.GetByIndex(i)).Split("|"c)
            asFileNames(i) = CStr(colItems.GetKey(i))
            ' The first part must be a number, or CInt throws. A missing date part becomes Now and
            ' a missing reason becomes "".
            anFileTypes(i) = CType(CInt(asPart(0)), enuFileType)
            adDateRecorded(i) = If(asPart.Length > 1, DateStringToUS(asPart(1)), Now)
            asReasons(i) = If(asPart.Length > 2, asPart(2), "")
        Next
        Return n
    End Function

    Friend Sub ClearFileRequests(ByVal sCountry As String, ByVal nSymbolType As enuSymbolType)
        Dim oDB As CClientDatabase = GetSymbolsDatabase(sCountry, nSymbolType)
        ' Removes every request of the type at once.
        If oDB IsNot Nothing Then oDB.Settings.DeleteSection(SECT_FILEREQUESTS)
    End Sub

#End Region

#Region "Daily data files"

    Friend Function DataFileName(ByVal nFileType As enuFileType, ByVal sCountry As String, ByVal nSymbolType As enuSymbolType, ByVal dFileDate As Date) As String
        ' The name is the kind's prefix, the date as eight digits (year, month, day) and
        ' DATA_EXTENSION, inside the type's Data folder.
        Return Path.Combine(GetDataPath(sCountry, nSymbolType), DataFilePrefix(nFileType) & dFileDate.ToString("yyyyMMdd") & DATA_EXTENSION)
    End Function

    ''' <summary>
    ''' The data files of a kind dated from dFromDate on, oldest first (aoFileDefs may be Nothing
    ''' when only the count is wanted).
    ''' </summary>
    Public Sub GetFileInfo(ByVal nFileType As enuFileType, ByVal sCountry As String, ByVal nSymbolType As enuSymbolType, ByVal dFromDate As Date, ByVal bArchivesOnly As Boolean, ByRef aoFileDefs() As TypeFileInfo, ByRef nNumFiles As Integer)
        Dim colFiles As New SortedList(Of Date, TypeFileInfo)
        Dim sPath As String = GetDataPath(sCountry, nSymbolType)
        Dim sPrefix As String = DataFilePrefix(nFileType)
        If Directory.Exists(sPath) Then
            For Each sFile As String In Directory.GetFiles(sPath, sPrefix & "*" & DATA_EXTENSION)
                Dim dDate As Date
                ' Files whose name after the prefix isn't exactly an eight-digit date are skipped,
                ' as are files dated before dFromDate's day.
                If Date.TryParseExact(Path.GetFileNameWithoutExtension(sFile).Substring(sPrefix.Length), "yyyyMMdd", Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.None, dDate) AndAlso dDate >= dFromDate.Date Then
                    Dim tInfo As TypeFileInfo
                    tInfo.sFileName = sFile
                    tInfo.nFileType = nFileType
                    tInfo.dFileDate = dDate
                    tInfo.dLastUpdated = File.GetLastWriteTime(sFile)
                    ' Every file found here is reported as not archived.
                    tInfo.bArchive = False
                    ' Keying by date sorts the result oldest first.
                    colFiles(dDate) = tInfo
                End If
            Next
        End If
        nNumFiles = colFiles.Count
        ' With no files, the bound is -1, so the caller gets an empty array.
        ReDim aoFileDefs(nNumFiles - 1)
        colFiles.Values.CopyTo(aoFileDefs, 0)
    End Sub

    ''' <summary>The lines of a data file keyed by symbol; False when there is no file of the date.</summary>
    Public Function LoadData(ByVal nFileType As enuFileType, ByVal sCountry As String, ByVal nSymbolType As enuSymbolType, ByVal dFileDate As Date, ByVal bArchive As Boolean, ByRef bArchiveFlag As Boolean, ByRef oLoadedData As SortedList) As Boolean
        Dim sFile As String = DataFileName(nFileType, sCountry, nSymbolType, dFileDate)
        ' Keys ignore case, so "ibm" and "IBM" are one symbol.
        oLoadedData = New SortedList(StringComparer.OrdinalIgnoreCase)
        bArchiveFlag = False
        If Not File.Exists(sFile) Then Return False
        For Each sLine As String In File.ReadAllLines(sFile)
            Dim nComma As Integer = sLine.IndexOf(","c)
            ' The key is the trimmed text before the first comma. Lines without a comma, or
            ' starting with one, are skipped, and a later line for the same symbol replaces an
            ' earlier one.
            If nComma > 0 Then oLoadedData(sLine.Substring(0, nComma).Trim) = sLine
        Next
        Return True
    End Function

    ''' <summary>Writes lines into the data file of the date: a symbol's line replaces its old one.</summary>
    Public Sub UpdateData(ByVal nFileType As enuFileType, ByVal sCountry As String, ByVal nSymbolType As enuSymbolType, ByVal dFileDate As Date, ByVal bArchive As Boolean, ByVal bArchiveFlag As Boolean, ByVal oLoadedData As SortedList)
        Dim oCurrent As SortedList = Nothing
        ' Starts from what the file already holds, or from an empty list when it doesn't exist
        ' yet.
        LoadData(nFileType, sCountry, nSymbolType, dFileDate, bArchive, bArchiveFlag, oCurrent)
        For Each oEntry As DictionaryEntry In oLoadedData
            ' A new line replaces the old line of the same symbol, ignoring case, and lines of
            ' symbols not in oLoadedData are kept.
            oCurrent(oEntry.Key) = oEntry.Value
        Next
        Dim sFile As String = DataFileName(nFileType, sCountry, nSymbolType, dFileDate)
        Directory.CreateDirectory(Path.GetDirectoryName(sFile))
        Dim asLines(oCurrent.Count - 1) As String
        oCurrent.Values.CopyTo(asLines, 0)
        ' The whole file is rewritten, its lines sorted by symbol.
        File.WriteAllLines(sFile, asLines)
    End Sub

#End Region

End Class
