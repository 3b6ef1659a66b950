' Keeps one strategy's results in a table of the shared results database: Initialize builds or
' checks that table and its three indexes, then rebuilds four stored parameter queries against it.
' GetResult hands out CResult objects bound to an open table recordset on the seek index, and the
' QueryDef and Cache members give that code the stored queries and a shared CDataCache. The delete
' methods prune rows by symbol, by a linked symbol list or by a filter. Every member except the
' constructor and the shared DeleteAllResults needs goDBResults() to be open already. The two
' shared string helpers write and read a one-byte length-prefixed string.
Option Strict Off
Option Explicit On

Imports VTUtility80.modUtility
Imports VTUtility80.modDBUtils
Imports VTBase80.modOTError
Imports VTBase80
Imports System.IO
Imports System.Runtime.InteropServices
Imports dao

<ComClass("F233918A-C8B7-4BEF-81B1-048A6F386937", "1811D5ED-FC4D-462A-99B8-09FF937621D0")>
Public Class CResultsMgr

    ''' <summary>
    ''' The table name is this prefix followed by SafeTableName of the strategy; every method
    ''' rebuilds it the same way, so all of them work on one table per strategy.
    ''' </summary>
    Private Const RESULTS_PREFIX As String = "Results_"
    ''' <summary>
    ''' Query names are the table name plus one of these suffixes, e.g.
    ''' "Results_Alpha_INSERT_RESULTS" for table "Results_Alpha"; SetupQueryDefs deletes and
    ''' recreates exactly these four names.
    ''' </summary>
    Private Const QUERYDEF_INSERT_NAME As String = "_INSERT_RESULTS"
    Private Const QUERYDEF_UPDATE_NAME As String = "_UPDATE_RESULTS"
    Private Const QUERYDEF_DELETE_ALL_NAME As String = "_DELETE_ALL_RESULTS"
    Private Const QUERYDEF_DELETE_ITEM_NAME As String = "_DELETE_ITEM_RESULTS"
    ''' <summary>
    ''' Index suffixes must match the names built in CreateResultsTable: IndexesExist looks for all
    ''' three, and GetResult selects the seek index by this name.
    ''' </summary>
    Private Const INDEX_NAME_SEEK As String = "_SEEK_RESULTS"
    Private Const INDEX_NAME_UPDATE As String = "_UPDATE_RESULTS"
    Private Const INDEX_NAME_SYMBOL_DELETE As String = "_DELETE_SYMBOL_RESULTS"
    Private msResultsPath As String
    Private msStrategy As String
    ''' <summary>
    ''' Created fresh by every Initialize call and dropped by Dispose, so ResetCache and
    ''' DeleteSymbolResults fail if used after Dispose.
    ''' </summary>
    Private moCache As CDataCache

    ''' <summary>
    ''' The strategy manager makes one per strategy with its profile's results database: that file
    ''' becomes the shared results database (goDBResults), then the strategy's table is set up.
    ''' </summary>
    Public Sub New(ByVal sResultsPath As String, ByVal sStrategy As String)
        OpenResultsDB(sResultsPath)
        Initialize(sResultsPath, sStrategy)
    End Sub

    Public Sub Dispose()
        Dim sAns As String
        sAns = String.Empty

        Try

            ' Only the cache reference is released; the shared results database stays open for
            ' other managers.
            moCache = Nothing

            System.GC.SuppressFinalize(Me)

            Exit Sub

        Catch oEx As Exception When FilterNativeException(IntPtr.Zero, sAns)
            LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sAns, False)
        End Try
    End Sub

    Friend ReadOnly Property Cache() As CDataCache
        Get

            Cache = moCache
        End Get
    End Property


    Public Sub ResetCache()
        Dim sAns As String
        sAns = String.Empty

        Try

            ' Empties the whole cache, not just one symbol's entries.
            moCache.Reset()

            Exit Sub

        Catch oEx As Exception When FilterNativeException(IntPtr.Zero, sAns)
            LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sAns, False)
        End Try
    End Sub

    Public Sub Initialize(ByVal sResultsPath As String, ByVal sStrategy As String)
        Dim sAns As String
        sAns = String.Empty

        Try

            Dim sTableName As String

            ' A new cache is made on every Initialize, so calling Initialize again on the same
            ' object throws away all cached entries.
            moCache = New CDataCache(4000)

            msResultsPath = sResultsPath
            msStrategy = sStrategy

            'make sure the results table exists - add to the 'strategy.mdb
            sTableName = RESULTS_PREFIX & SafeTableName(sStrategy)

            ' Refreshing first makes tables created through other Database objects on the same
            ' file visible to DAOTableExists.
            goDBResults().TableDefs.Refresh()

            If Not DAOTableExists(goDBResults(), sTableName) Then
                'create it
                CreateResultsTable(sTableName)
            Else
                If Not IndexesExist(sTableName) Then
                    ' A table that exists without all three named indexes is rejected rather than
                    ' repaired; the raised error jumps past SetupQueryDefs, so no stored queries
                    ' are built for it.
                    Err.Raise(-1, "CResultsMgr.Initialize", "Table: " & sTableName & " does not have valid indexes.")
                End If
            End If

            'setup the query defs that will be used to query/insert/update data
            SetupQueryDefs(sTableName)

            Exit Sub

        Catch oEx As Exception When FilterNativeException(IntPtr.Zero, sAns)
            LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sAns, False)
        End Try
    End Sub

    Public ReadOnly Property ResultsPath() As String
        Get
            Dim sAns As String
            sAns = String.Empty

            Try

                ResultsPath = msResultsPath

                Exit Property

            Catch oEx As Exception When FilterNativeException(IntPtr.Zero, sAns)
                LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sAns, False)
            End Try
        End Get
    End Property

    Public Sub DeleteResultsNotInFL(ByVal sProfilePath As String, ByVal sResultsTable As String)
        Dim sAns As String
        sAns = String.Empty

        Try

            Dim sSQL As String
            Dim bDoRemoveFL As Boolean

            ' An empty table name falls back to this manager's own strategy table.
            If sResultsTable.Length = 0 Then sResultsTable = RESULTS_PREFIX & SafeTableName(msStrategy)

            goDBResults().TableDefs.Refresh()

            ' Nothing to prune when the table is missing; this is not treated as an error.
            If Not DAOTableExists(goDBResults(), sResultsTable) Then Exit Sub

            'add our linked FocusList table so we can delete all symbols not in FocusList
            If Not DAOTableExists(goDBResults(), "FocusList") Then
                ' The FocusList table from the profile database is linked in only for the length
                ' of this delete; a FocusList table that already exists in the results database is
                ' used as it is and left in place.
                DAOCreateLinkedTable(goDBResults(), "FocusList", "FocusList", sProfilePath)
                bDoRemoveFL = True
            End If

            'now go and remove all results not in our focuslist
            sSQL = "DELETE [" & sResultsTable & "].* FROM [" & sResultsTable & "] LEFT JOIN [FocusList] ON [" & sResultsTable & "].[Symbol] = [FocusList].[Symbol] WHERE [FocusList].[Symbol] IS NULL"
            goDBResults().Execute(sSQL)

            If bDoRemoveFL Then
                DAODeleteTable(goDBResults(), "FocusList")
            End If

            Exit Sub

        Catch oEx As Exception When FilterNativeException(IntPtr.Zero, sAns)
            LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sAns, False)
        End Try
    End Sub

    Public Sub DeleteResultsByFilter(ByVal sProfilePath As String, ByVal sOmniDataDBPath As String, ByVal sResultsTable As String, _
                                     ByVal sKeepFilter As String, ByVal bStaticList As Boolean)
        Dim sAns As String
        sAns = String.Empty

        Try

            Dim sSQL As String
            Dim sCheckDB As String
            Dim sCheckTable As String
            Dim bAddTable As Boolean

            If sResultsTable.Length = 0 Then sResultsTable = RESULTS_PREFIX & SafeTableName(msStrategy)

            goDBResults().TableDefs.Refresh()

            If Not DAOTableExists(goDBResults(), sResultsTable) Then Exit Sub

            'add our linked FocusList table so we can delete all symbols not in FocusList
            sCheckDB = IIf(bStaticList, sProfilePath, sOmniDataDBPath)
            ' A static list checks against FocusList in the profile database; otherwise it checks
            ' against the Symbols table in the database at sOmniDataDBPath. With Option Strict Off
            ' the Object that IIf returns is turned into a String implicitly.
            sCheckTable = IIf(bStaticList, "FocusList", "Symbols")

            If Not DAOTableExists(goDBResults(), sCheckTable) Then
                ' As in DeleteResultsNotInFL, the link is removed afterwards only when it was
                ' added here.
                DAOCreateLinkedTable(goDBResults(), sCheckTable, sCheckTable, sCheckDB)
                bAddTable = True
            End If

            'note - deleting all leaving RESULTS_* table that are 'Keep Filter' AND where there is still a record in SYMBOLS_TABLE
            sSQL = "DELETE [" & sResultsTable & "].* FROM [" & sResultsTable & "] LEFT JOIN [" & sCheckTable & _
                   "] ON [" & sResultsTable & "].[Symbol] = [" & sCheckTable & "].[Symbol] WHERE NOT (" & sKeepFilter & ") OR [" & sCheckTable & "].[Symbol] IS NULL"
            goDBResults().Execute(sSQL)

            If bAddTable Then
                DAODeleteTable(goDBResults(), sCheckTable)
            End If

            Exit Sub

        Catch oEx As Exception When FilterNativeException(IntPtr.Zero, sAns)
            LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sAns, False)
        End Try
    End Sub

    Public Sub DeleteSymbolResults(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType)
        Dim sAns As String
        sAns = String.Empty

        Try

            Dim sSQL As String
            Dim sTableName As String

            sTableName = RESULTS_PREFIX & SafeTableName(msStrategy)

            ' Each text value goes through SQLFixup before being quoted; the enum is appended as
            ' its numeric value. All periodicities, dates and items of that symbol are removed for
            ' every UniqueID.
            sSQL = "DELETE FROM [" & sTableName & "] WHERE [Symbol]='" & SQLFixup(sSymbol) & _
                   "' AND [Country]='" & SQLFixup(sCountry) & "' AND [Exchange]='" & SQLFixup(sExchange) & _
                   "' AND [SymbolType]=" & nSymbolType

            goDBResults().Execute(sSQL)

            'reset the cache 
            moCache.Reset()

            Exit Sub

        Catch oEx As Exception When FilterNativeException(IntPtr.Zero, sAns)
            LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sAns, False)
        End Try
    End Sub

    ''' <summary>
    ''' Shared, so it works without an instance or an open goDBResults: it opens its own Database on
    ''' the path through goDBEngine and closes it afterwards. No cache is touched.
    ''' </summary>
    Public Shared Sub DeleteAllResults(ByVal sResultsPath As String, ByVal sStrategy As String)
        Dim sAns As String
        sAns = String.Empty

        Try

            Dim sSQL As String
            Dim sResultsTable As String
            Dim dbResults As Database

            sResultsTable = RESULTS_PREFIX & SafeTableName(sStrategy)
            dbResults = goDBEngine.OpenDatabase(sResultsPath)

            If DAOTableExists(dbResults, sResultsTable) Then
                sSQL = "DROP TABLE [" & sResultsTable & "]"
                dbResults.Execute(sSQL)
            End If
            dbResults.Close()

            Exit Sub

        Catch oEx As Exception When FilterNativeException(IntPtr.Zero, sAns)
            LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sAns, False)
        End Try
    End Sub

    ''' <summary>
    ''' Instance form of the shared method above, working on the already open goDBResults and
    ''' resetting this manager's cache after the drop.
    ''' </summary>
    Private Sub DeleteAllResults()
        Dim sSQL As String
        Dim sResultsTable As String

        sResultsTable = RESULTS_PREFIX & SafeTableName(msStrategy)
        If DAOTableExists(goDBResults, sResultsTable) Then
            sSQL = "DROP TABLE [" & sResultsTable & "]"
            goDBResults().Execute(sSQL)
        End If

        'reset the cache - 
        moCache.Reset()
    End Sub

    Private Sub CreateResultsTable(ByVal sTableName As String)
        Dim sSQL As String

        ' The primary key spans ten columns, so one row is one value per (UniqueID, symbol
        ' identity, periodicity, compression, date, item, item number). Only DataSingle is written
        ' by the stored insert and update queries; DataDate and DataBlob are left to other code.
        goDBResults().Execute("CREATE TABLE [" & sTableName & "] ([UniqueID]         TEXT(255) NOT NULL, " & _
                              "[Symbol]            TEXT(255) NOT NULL, [Country]           TEXT(255) NOT NULL, " & _
                              "[Exchange]          TEXT(255) NOT NULL, [SymbolType]        INT NOT NULL, " & _
                              "[Periodicity]       INT NOT NULL, [Compression]       INT NOT NULL, [Date]              DATE, " & _
                              "[Item]              TEXT(255) NOT NULL, [ItemNr]            INT NOT NULL, " & _
                              "[DataSingle]        SINGLE, [DataDate]          DATE, [DataBlob]          IMAGE, " & _
                              "Primary Key ([UniqueID], [Symbol], [Country], [Exchange], [SymbolType], [Periodicity], [Compression], [Date], [Item], [ItemNr]))")

        'create our index

        'seek index
        sSQL = "Create Index [" & sTableName & "_SEEK_RESULTS] ON [" & sTableName & _
               "] ([UniqueID], [Symbol], [Country], [Exchange], [SymbolType], [Periodicity], [Compression], [Date], [Item], [ItemNr]);"
        goDBResults().Execute(sSQL)

        'update index
        sSQL = "Create Index [" & sTableName & "_UPDATE_RESULTS] ON [" & sTableName & "] ([Periodicity], [Compression], [Date], [Item], [ItemNr]);"
        goDBResults().Execute(sSQL)

        'delete symbol results (also used by Symbol Search browse)
        sSQL = "Create Index [" & sTableName & "_DELETE_SYMBOL_RESULTS] ON [" & sTableName & "] ([Symbol], [Country], [Exchange], [SymbolType]);"
        goDBResults().Execute(sSQL)
    End Sub

    Public Function GetResult(ByVal sUniqueID As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As CVotingResultBase
        Dim sAns As String
        sAns = String.Empty

        Try

            Dim rs As Recordset
            Dim sResultsTable As String
            Dim oResult As CResult

            sResultsTable = RESULTS_PREFIX & SafeTableName(msStrategy)

            ' A table-type recordset is required because only that type supports setting Index for
            ' seeks.
            rs = goDBResults().OpenRecordset(sResultsTable, RecordsetTypeEnum.dbOpenTable)
            rs.Index = sResultsTable & INDEX_NAME_SEEK

            ' The open recordset and this manager are handed to CResult, which works with the rows
            ' of that one UniqueID and symbol identity. On a caught error the function returns
            ' Nothing.
            oResult = New CResult(Me, sUniqueID, sSymbol, sCountry, sExchange, nSymbolType, sResultsTable, rs)
            GetResult = oResult

            Exit Function

        Catch oEx As Exception When FilterNativeException(IntPtr.Zero, sAns)
            LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sAns, False)
        End Try
    End Function

    Private Function IndexesExist(ByVal sTableName As String) As Boolean
        Dim i As Integer, lCount As Integer

        ' StrComp with compare mode 1 is a text, case-insensitive comparison. Each matching index
        ' adds one to the count, and only a count of three means all three are present.
        For i = 0 To goDBResults().TableDefs.Item(sTableName).Indexes.Count - 1
            If StrComp(goDBResults().TableDefs.Item(sTableName).Indexes(i).Name, sTableName & INDEX_NAME_SEEK, 1) = 0 Or _
               StrComp(goDBResults().TableDefs.Item(sTableName).Indexes(i).Name, sTableName & INDEX_NAME_UPDATE, 1) = 0 Or _
               StrComp(goDBResults().TableDefs.Item(sTableName).Indexes(i).Name, sTableName & INDEX_NAME_SYMBOL_DELETE, 1) = 0 Then
                lCount = lCount + 1
            End If

            If lCount = 3 Then Exit For
        Next

        If lCount = 3 Then IndexesExist = True
    End Function


    ''' <summary>
    ''' Errors do not propagate: On Error sends them to ErrHandler, which logs and returns, so a
    ''' failed rebuild leaves some of the four queries missing without the caller knowing.
    ''' </summary>
    Private Sub SetupQueryDefs(ByVal sTableName As String)
        On Error GoTo ErrHandler

        Dim oQD As QueryDef
        Dim sSQL As String
        Dim j As Integer
        Dim i As Integer = 1
        Dim sMsg As String

        ' j is advanced only when nothing is deleted, because deleting shifts the next query def
        ' down into index j; advancing after a delete would skip it.
        Do While j < goDBResults().QueryDefs.Count
            'Mod to rec-create querydefs for all relevant tables
            If StrComp(goDBResults().QueryDefs(j).Name, sTableName & QUERYDEF_UPDATE_NAME, 1) = 0 Or _
               StrComp(goDBResults().QueryDefs(j).Name, sTableName & QUERYDEF_INSERT_NAME, 1) = 0 Or _
               StrComp(goDBResults().QueryDefs(j).Name, sTableName & QUERYDEF_DELETE_ALL_NAME, 1) = 0 Or _
               StrComp(goDBResults().QueryDefs(j).Name, sTableName & QUERYDEF_DELETE_ITEM_NAME, 1) = 0 Then
                goDBResults().QueryDefs.Delete(goDBResults().QueryDefs(j).Name)
            Else
                j = j + 1
            End If
        Loop

        'update statement
        'UPDATE QUERY
        '// 20130109 Simplified by removing join with strategies table thus making primary key 'Strategy' superfluous
        i = 2
        ' Each stored query uses a Jet PARAMETERS clause, so callers set values by name, e.g.
        ' [parSymbol], instead of building SQL text. The update changes only DataSingle on the one
        ' row matching all ten key parameters.
        sSQL = "Parameters [parUniqueID] Text, [parSymbol] Text, [parCountry] Text, [parExchange] Text, " & _
               "[parSymbolType] Int, [parPeriodicity] Int, [parCompression] Int, [parDate] Date, " & _
               "[parItem] Text, [parItemNr] Int, [parData] Single; " & _
               "Update [" & sTableName & "] Set [DataSingle] = [parData] " & _
               "Where [UniqueID] = [parUniqueID] " & _
               "And [Symbol] = [parSymbol] AND [Country] = [parCountry] AND [Exchange] = [parExchange] " & _
               "AND [SymbolType] = [parSymbolType] AND [Periodicity] = [parPeriodicity] AND [Compression] = [parCompression] " & _
               "AND [Date] = [parDate] AND [Item] = [parItem] AND [ItemNr] = [parItemNr];"

        'insert statement
        '// 20130109 Simplified by removing join with strategies table thus making primary key 'Strategy' superfluous
        i = 3
        Dim sInsertSQL As String
        sInsertSQL = "Parameters [parUniqueID] Text, [parSymbol] Text, [parCountry] Text, [parExchange] Text, " & _
                     "[parSymbolType] Int, [parPeriodicity] Int, [parCompression] Int, [parDate] Date, " & _
                     "[parItem] Text, [parItemNr] Int, [parData] Single; " & _
                     "Insert Into [" & sTableName & "] " & _
                     "([UniqueID], [Symbol], [Country], [Exchange], [SymbolType], [Periodicity], [Compression], [Date], " & _
                     "[Item], [ItemNr], [DataSingle]) " & _
                     "Values([parUniqueID], [parSymbol], [parCountry], [parExchange], [parSymbolType], [parPeriodicity], " & _
                     "[parCompression], [parDate], [parItem], [parItemNr], [parData]);"

        'have to delete all from results table
        '// 20130109 Simplified by removing join with strategies table thus making primary key 'Strategy' superfluous
        i = 4
        Dim sDeleteAllSQL As String
        ' Removes every row of one UniqueID and symbol identity across all periodicities, dates
        ' and items.
        sDeleteAllSQL = "Parameters [parUniqueID] Text, [parSymbol] Text, [parCountry] Text, [parExchange] Text, " & _
                        "[parSymbolType] Int; Delete From [" & sTableName & "] Where [UniqueID] = [parUniqueID] " & _
                        "And [Symbol] = [parSymbol] AND [Country] = [parCountry] AND [Exchange] = [parExchange] AND [SymbolType] = [parSymbolType];"

        'Add query to delete a single Item
        '// 20130109 Simplified by removing join with strategies table thus making primary key 'Strategy' superfluous
        i = 5
        Dim sDeleteItemSQL As String
        ' ItemNr is left out of the condition, so all item numbers of one item on one date are
        ' deleted together.
        sDeleteItemSQL = "Parameters [parUniqueID] Text, [parSymbol] Text, [parCountry] Text, [parExchange] Text, " & _
                         "[parSymbolType] Int, [parPeriodicity] Int, [parCompression] Int, [parDate] Date, [parItem] Text; " & _
                         "Delete From [" & sTableName & "] Where [UniqueID] = [parUniqueID] " & _
                         "And [Symbol] = [parSymbol] AND [Country] = [parCountry] AND [Exchange] = [parExchange] " & _
                         "AND [SymbolType] = [parSymbolType] AND [Periodicity] = [parPeriodicity] AND [Compression] = [parCompression] " & _
                         "AND [Date] = [parDate] AND [Item] = [parItem];"

        'open database and create a querydef if it doesn't exist
        i = 6
        ' Creation comes after the deletions above; creating a name that still existed would raise
        ' an error into ErrHandler.
        goDBResults().CreateQueryDef(sTableName & QUERYDEF_UPDATE_NAME, sSQL)

        i = 7
        goDBResults().CreateQueryDef(sTableName & QUERYDEF_INSERT_NAME, sInsertSQL)

        i = 8
        goDBResults().CreateQueryDef(sTableName & QUERYDEF_DELETE_ALL_NAME, sDeleteAllSQL)

        i = 9
        goDBResults().CreateQueryDef(sTableName & QUERYDEF_DELETE_ITEM_NAME, sDeleteItemSQL)

        i = 10

        Exit Sub
ErrHandler:
        sMsg = "CResultsMgr " & "SetUpQueryDefs" & i
        Log(sMsg)
        sMsg = "CResultsMgr " & "SetUpQueryDefs" & " sTableName" & sTableName
        Log(sMsg)
        ' j here is the loop position, which after the loop equals the query def count, so this
        ' lookup can itself fail inside the handler.
        sMsg = "CResultsMgr " & "SetUpQueryDefs" & " QueryDef Name" & goDBResults().QueryDefs.Item(j).Name
        Log(sMsg)
        sMsg = "CResultsMgr " & "SetUpQueryDefs" & " " & goDBResults().Name
        Log(sMsg)
        sMsg = "CResultsMgr " & "SetUpQueryDefs" & " " & CStr(j)
        Log(sMsg)
    End Sub

    Friend ReadOnly Property QueryDef(ByVal sName As String) As QueryDef
        Get
            ' Looks the stored query up by its full name, table name plus suffix, in
            ' goDBResults().
            QueryDef = goDBResults().QueryDefs(sName)
        End Get
    End Property

    Public Shared Sub StringToBinary(ByVal sString As String, ByVal oBin As BinaryWriter)
        Dim sAns As String
        sAns = String.Empty

        Try

            If sString Is Nothing Then sString = ""

            ' The length prefix is a single byte, so only strings of 0 to 255 characters fit; a
            ' longer string makes the Byte conversion throw before anything is written. For "AB"
            ' this writes 2 and then the two characters in the writer's encoding. Nothing is
            ' written as an empty string.
            oBin.Write(CType(sString.Length, Byte))
            oBin.Write(sString.ToCharArray())

            Exit Sub

        Catch oEx As Exception When FilterNativeException(IntPtr.Zero, sAns)
            LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sAns, False)
        End Try
    End Sub


    Public Shared Function StringFromBinary(ByVal oBin As BinaryReader) As String
        Dim sAns As String
        sAns = String.Empty

        Try

            Dim nLen As Byte

            ' Reads the one-byte count written by StringToBinary and then that many characters, so
            ' reader and writer must use the same encoding; for the bytes of "AB" the count is 2
            ' and the result is "AB".
            nLen = oBin.ReadByte()
            StringFromBinary = New String(oBin.ReadChars(nLen))

            Exit Function

        Catch oEx As Exception When FilterNativeException(IntPtr.Zero, sAns)
            LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sAns, False)
        End Try
    End Function

End Class
