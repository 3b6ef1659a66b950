' Keeps one symbol's identity (symbol, country, exchange, type, periodicity, compression) and maps
' it to a SymbolIndex row in the SymbolInfo table of the shared DAO database goDBResults,
' inserting the row when a seek finds none. Query methods build SQL that joins SymbolInfo with an
' orders table and/or a filter table to return matching symbols, indexes or a count. The delete
' methods prune SymbolInfo rows whose symbol is missing from a list table that is linked in
' temporarily. When MemoryDatabase is True, database work is skipped: the index becomes -1 and the
' queries return Nothing, so set it before calling SetSymbolInfo. Exceptions that pass
' FilterNativeException are logged and swallowed, so a failing public method returns its type's
' default value instead of throwing.
Option Strict Off
Option Explicit On
Imports VTUtility80.modUtility
Imports VTUtility80.modDBUtils
Imports VTBase80
Imports VTBase80.modOTError
Imports dao
Imports VB = Microsoft.VisualBasic

Public Class CResultSymbolMgr
'***************************************************************************
'	PURPOSE:    Handles interactions between VTrader results.mdb and Symbol
'				info.
'
'	*** Key Methods Provided ***
'	DeleteSymbolsByFilter
'	DeleteSymbolsNotInFL
'	GetIndexes(sSymbol, sTableName)
'	GetSymbols(nPeriodicity, nCompression, sFilterTable)
'	GetOrderSymbols(nPeriodicity, nCompression, sOrdersTable, sFilterTable)
'
'    ***************************************************************************

    '------------------------------------------------------------------'
    '--------------------------- Constants ----------------------------'
    '------------------------------------------------------------------'
    Const SYMBOL_INFO_TABLE As String = "SymbolInfo"
    ''' <summary>
    ''' Appended to SYMBOL_INFO_TABLE to name the index "SymbolInfo_SEEK_RESULTS" that
    ''' GetSymbolIndex seeks on; the Seek calls pass six values, so the index's key columns must be
    ''' in the same order.
    ''' </summary>
    Const INDEX_NAME_SEEK As String = "_SEEK_RESULTS"

    'Queries used for inserts and deletes
    Const QUERYDEF_INSERT As String = "_INSERT_SYMBOL"
    ''' <summary>
    ''' Suffixes for stored parameterized queries; the plain delete matches on symbol, country,
    ''' exchange and type only, while the _PC variant also matches periodicity and compression.
    ''' </summary>
    Const QUERYDEF_DELETE As String = "_DELETE_SYMBOL"
    Const QUERYDEF_DELETE_PC As String = "_DELETE_SYMBOL_PC"
    ''' <summary>
    ''' The six identity fields below are set only by SetSymbolInfo and feed the key, the seek and
    ''' the stored queries.
    ''' </summary>
    Dim msSymbol As String
    Dim msCountry As String
    Dim msExchange As String
    Dim mnSymbolType As enuSymbolType
    Dim mnPeriodicity As enuPeriodicity
    Dim mnCompression As Short


    'Local variables for the properties
    Dim mnSymbolIndex As Integer
    ''' <summary>
    ''' Semicolon-joined identity; for symbol "ABC", country "US", exchange "X", type 1, periodicity
    ''' 2, compression 5 it holds "ABC;US;X;1;2;5".
    ''' </summary>
    Dim msKey As String

    ''' <summary>
    ''' When True, every database path in the class returns early, so no SymbolInfo row is read,
    ''' inserted or deleted.
    ''' </summary>
    Dim mbMemoryDatabase As Boolean

    ''' <summary>
    ''' Only suppresses finalization; the class releases no resources here.
    ''' </summary>
    Public Sub Dispose()
        Const sPROC As String = "Dispose"

        Dim sCallStack As String = String.Empty
        Try

            GC.SuppressFinalize(Me)
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sCallStack)
            LogError(ex, Err().Number, Err().Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sCallStack, False)
        End Try
    End Sub

    ''' <summary>
    ''' Stores the identity, builds the key with MakeKey and then resolves SymbolIndex, which can
    ''' insert a new SymbolInfo row as a side effect.
    ''' </summary>
    Public Sub SetSymbolInfo(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short)
        Const sPROC As String = "SET: SymbolInfo"

        Dim sCallStack As String = String.Empty
        Try


            'Set the key Symbol params
            msSymbol = sSymbol
            msCountry = sCountry
            msExchange = sExchange
            mnSymbolType = nSymbolType
            mnPeriodicity = nPeriodicity
            mnCompression = nCompression

            msKey = MakeKey(msSymbol, msCountry, msExchange, mnSymbolType, mnPeriodicity, mnCompression)

            If mbMemoryDatabase Then
                ' -1 marks "no database row" in memory mode, so callers can tell it apart from a
                ' real index.
                mnSymbolIndex = -1
            Else
                'Get the unique Key for the symbol
                mnSymbolIndex = GetSymbolIndex()
            End If
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sCallStack)
            LogError(ex, Err().Number, Err().Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sCallStack, False)
        End Try
    End Sub

    ''' <summary>
    ''' Overload for a caller that already knows the index: it skips the database entirely and
    ''' trusts nSymbolIndex as given.
    ''' </summary>
    Public Sub SetSymbolInfo(ByVal nSymbolIndex As Integer, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short)
        Const sPROC As String = "SET: SymbolInfo"

        Dim sCallStack As String = String.Empty
        Try


            'Set the key Symbol params
            mnSymbolIndex = nSymbolIndex
            msSymbol = sSymbol
            msCountry = sCountry
            msExchange = sExchange
            mnSymbolType = nSymbolType
            mnPeriodicity = nPeriodicity
            mnCompression = nCompression
            ' Builds the same format as MakeKey inline, so a change to one key format must be
            ' copied to the other or keys from the two overloads will stop matching.
            msKey = msSymbol & ";" & msCountry & ";" & msExchange & ";" & CInt(mnSymbolType).ToString & ";" & CInt(nPeriodicity).ToString & ";" & CInt(nCompression).ToString
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sCallStack)
            LogError(ex, Err().Number, Err().Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sCallStack, False)
        End Try

    End Sub

    ''' <summary>
    ''' Returns the SymbolIndex of every SymbolInfo row with this symbol, across all countries,
    ''' exchanges, types, periodicities and compressions, that has at least one matching row in
    ''' sTableName; an index appears once per matching row in that table.
    ''' </summary>
    Public Function GetIndexes(ByVal sSymbol As String, ByVal sTableName As String) As Integer()
        Const sPROC As String = "GetIndexes"

        Dim sCallStack As String = String.Empty
        ' Stays Nothing when the query returns no rows, so callers get Nothing, not an empty
        ' array, for "no matches" as well as for errors.
        Dim m_aIndexes() As Integer = Nothing
        Dim m_nUBound As Integer
        Dim m_rs As Recordset
        Dim m_sSQL As String
        Try

            If goDBResults Is Nothing Then Return Nothing
            If mbMemoryDatabase Then Return Nothing
            ' The cleaned name is used in both the join target and the ON clause below.
            sTableName = SQLFixup(sTableName)
            m_sSQL = "SELECT [SymbolInfo].[SymbolIndex]" & _
                     " FROM [SymbolInfo]" & _
                     " INNER JOIN [" & sTableName & "]" & _
                       " ON [SymbolInfo].[SymbolIndex] =    [" & sTableName & "].[SymbolIndex]" & _
                     " WHERE [SymbolInfo].[Symbol] = '" & SQLFixup(sSymbol) & "'"
            m_rs = goDBResults.OpenRecordset(m_sSQL, Type:=RecordsetTypeEnum.dbOpenForwardOnly, Options:=RecordsetOptionEnum.dbReadOnly)
            Do While Not m_rs.EOF
                ' Grows the array by one slot per row, so m_nUBound ends equal to the row count;
                ' three rows give indexes 0, 1 and 2.
                ReDim Preserve m_aIndexes(m_nUBound)
                m_aIndexes(m_nUBound) = m_rs("SymbolIndex").Value
                m_nUBound += 1
                m_rs.MoveNext()
            Loop
            m_rs.Close()

            Return m_aIndexes
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sCallStack)
            LogError(ex, Err().Number, Err().Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sCallStack, False)
        End Try
    End Function
    ''' <summary>
    ''' Lists symbols of the given periodicity and compression whose symbol, country, exchange and
    ''' type all match a row in sFilterTable; the filter table's columns are named ExchangeName and
    ''' Type rather than Exchange and SymbolType.
    ''' </summary>
    Public Function GetSymbols(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal sFilterTable As String) As String()
        Const sPROC As String = "GetSymbols"

        Dim sCallStack As String = String.Empty
        Dim sSymbols() As String = Nothing
        Dim nUBound As Integer
        Dim rs As Recordset
        Dim sSQL As String
        Try

            If goDBResults Is Nothing Then Return Nothing
            If mbMemoryDatabase Then Return Nothing
            ' The WHERE columns are unqualified, so they resolve to SymbolInfo only while the
            ' filter table has no Periodicity or Compression column of its own; the enum is
            ' concatenated as its numeric value.
            sSQL = "SELECT [SymbolInfo].[Symbol]" & _
                   " FROM [SymbolInfo]" & _
                   " INNER JOIN [" & sFilterTable & "]" & _
                     " ON [SymbolInfo].[Symbol]=[" & sFilterTable & "].[Symbol]" & _
                    " AND [SymbolInfo].[Country]=[" & sFilterTable & "].[Country]" & _
                    " AND [SymbolInfo].[Exchange]=[" & sFilterTable & "].[ExchangeName]" & _
                    " AND [SymbolInfo].[SymbolType]=[" & sFilterTable & "].[Type]" & _
                   " WHERE [Periodicity] = " & nPeriodicity & _
                   " AND       [Compression] = " & nCompression
            rs = goDBResults.OpenRecordset(sSQL, Type:=RecordsetTypeEnum.dbOpenForwardOnly, Options:=RecordsetOptionEnum.dbReadOnly)
            Do While Not rs.EOF
                ' Same grow-by-one pattern as GetIndexes, leaving Nothing when no symbol matches.
                ReDim Preserve sSymbols(nUBound)
                sSymbols(nUBound) = rs("Symbol").Value
                nUBound += 1
                rs.MoveNext()
            Loop
            rs.Close()

            Return sSymbols
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sCallStack)
            LogError(ex, Err().Number, Err().Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sCallStack, False)
        End Try
    End Function

    ''' <summary>
    ''' Like GetSymbols but also requires a row in the orders table keyed by SymbolIndex; a symbol
    ''' is returned once per order row, sorted by symbol, so duplicates are adjacent.
    ''' </summary>
    Public Function GetOrderSymbols(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal sOrdersTable As String, ByVal sFilterTable As String) As String()
        Const sPROC As String = "GetSymbols"

        Dim sCallStack As String = String.Empty
        Dim sSymbols() As String = Nothing
        Dim nUBound As Integer
        Dim rs As Recordset
        Dim sSQL As String
        Try

            If goDBResults Is Nothing Then Return Nothing
            If mbMemoryDatabase Then Return Nothing
            ' Access needs the first join wrapped in parentheses when a second INNER JOIN follows.
            sSQL = "SELECT [SymbolInfo].[Symbol]" & _
                   " FROM ([SymbolInfo]" & _
                   " INNER JOIN [" & SQLFixup(sOrdersTable) & "]" & _
                     " ON [" & SQLFixup(sOrdersTable) & "].[SymbolIndex] = [SymbolInfo].[SymbolIndex])" & _
                   " INNER JOIN [" & sFilterTable & "]" & _
                     " ON [SymbolInfo].[Symbol]=[" & sFilterTable & "].[Symbol]" & _
                    " AND [SymbolInfo].[Country]=[" & sFilterTable & "].[Country]" & _
                    " AND [SymbolInfo].[Exchange]=[" & sFilterTable & "].[ExchangeName]" & _
                    " AND [SymbolInfo].[SymbolType]=[" & sFilterTable & "].[Type]" & _
                   " WHERE [SymbolInfo].[Periodicity] = " & nPeriodicity & _
                   " AND       [SymbolInfo].[Compression] = " & nCompression & _
                   " ORDER BY [SymbolInfo].[Symbol]"
            rs = goDBResults.OpenRecordset(sSQL, Type:=RecordsetTypeEnum.dbOpenForwardOnly, Options:=RecordsetOptionEnum.dbReadOnly)
            Do While Not rs.EOF
                ReDim Preserve sSymbols(nUBound)
                sSymbols(nUBound) = rs("Symbol").Value
                nUBound += 1
                rs.MoveNext()
            Loop
            rs.Close()

            Return sSymbols
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sCallStack)
            LogError(ex, Err().Number, Err().Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sCallStack, False)
        End Try
    End Function
    ''' <summary>
    ''' Counts joined rows with the same joins as GetOrderSymbols, so the result is the number of
    ''' order rows, not of distinct symbols: two orders for one symbol count as 2.
    ''' </summary>
    Public Function GetOrderCount(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal sOrdersTable As String, ByVal sFilterTable As String) As Integer
        Const sPROC As String = "GetOrderCount"

        Dim sCallStack As String = String.Empty
        Dim nCount As Integer
        Dim rs As dao.Recordset
        Dim sSQL As String
        Try

            ' Return Nothing in an Integer function yields 0, so a missing database, memory mode
            ' and an error all read as a count of zero.
            If goDBResults Is Nothing Then Return Nothing
            If mbMemoryDatabase Then Return Nothing
            sSQL = "SELECT COUNT([SymbolInfo].[Symbol]) As [NumSymbols]" & _
                   " FROM ([SymbolInfo]" & _
                   " INNER JOIN [" & SQLFixup(sOrdersTable) & "]" & _
                     " ON [" & SQLFixup(sOrdersTable) & "].[SymbolIndex] = [SymbolInfo].[SymbolIndex])" & _
                   " INNER JOIN [" & sFilterTable & "]" & _
                     " ON [SymbolInfo].[Symbol]=[" & sFilterTable & "].[Symbol]" & _
                    " AND [SymbolInfo].[Country]=[" & sFilterTable & "].[Country]" & _
                    " AND [SymbolInfo].[Exchange]=[" & sFilterTable & "].[ExchangeName]" & _
                    " AND [SymbolInfo].[SymbolType]=[" & sFilterTable & "].[Type]" & _
                   " WHERE [SymbolInfo].[Periodicity] = " & nPeriodicity & _
                   " AND       [SymbolInfo].[Compression] = " & nCompression
            rs = goDBResults.OpenRecordset(sSQL, Type:=RecordsetTypeEnum.dbOpenForwardOnly, Options:=RecordsetOptionEnum.dbReadOnly)
            ' COUNT returns one row even when nothing matches, giving 0; the EOF test only guards
            ' against an empty result.
            If Not rs.EOF Then nCount = rs("NumSymbols").Value
            rs.Close()

            Return nCount
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sCallStack)
            LogError(ex, Err().Number, Err().Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sCallStack, False)
        End Try
    End Function

    ''' <summary>
    ''' Runs the stored insert query with all six identity fields; it has no handler of its own, so
    ''' a failure propagates to GetSymbolIndex and then to SetSymbolInfo's handler.
    ''' </summary>
    Private Function InsertSymbolInfo() As Boolean
        Const sPROC As String = "INSERT: SymbolInfo"

        Dim qd As QueryDef

        ' Return Nothing here means False for a Boolean result.
        If mbMemoryDatabase Then Return Nothing
        qd = goDBResults.QueryDefs(SYMBOL_INFO_TABLE & QUERYDEF_INSERT)
        qd.Parameters("parSymbol").Value = msSymbol
        qd.Parameters("parCountry").Value = msCountry
        qd.Parameters("parExchange").Value = msExchange
        qd.Parameters("parSymbolType").Value = mnSymbolType
        qd.Parameters("parPeriodicity").Value = mnPeriodicity
        qd.Parameters("parCompression").Value = mnCompression
        qd.Execute()
        Return True
    End Function
    ''' <summary>
    ''' Removes SymbolInfo rows whose Symbol has no row in FocusList; the match is on the symbol
    ''' text alone, so country, exchange and type are ignored.
    ''' </summary>
    Public Sub DeleteSymbolsNotInFL(ByVal sProfileDBPath As String)
        Const sPROC As String = "DeleteSymbolsNotInFL"

        Dim sCallStack As String = String.Empty
        Dim bOwnFL As Boolean
        Dim sSQL As String
        Try

            If mbMemoryDatabase Then Exit Sub
            ' Refreshes the TableDefs collection so the existence checks below see the database's
            ' current tables.
            goDBResults.TableDefs.Refresh()
            'If the table doesn't exist, we don't
            'need to delete any symbols
            If Not DAOTableExists(goDBResults, Me.TableName) Then
                Exit Sub
            End If
            If Not DAOTableExists(goDBResults, "FocusList") Then
                ' FocusList is linked in from the profile database only when absent, and bOwnFL
                ' records that, so a table that already existed is never dropped afterwards.
                Call DAOCreateLinkedTable(goDBResults, "FocusList", "FocusList", sProfileDBPath)
                bOwnFL = True
            End If
            sSQL = "DELETE [" & SQLFixup(Me.TableName) & "].*" & _
                   " FROM [" & SQLFixup(Me.TableName) & "]" & _
                   " LEFT JOIN [FocusList]" & _
                     " ON [" & SQLFixup(Me.TableName) & "].[Symbol] = [FocusList].[Symbol]" & _
                   " WHERE [FocusList].[Symbol] IS NULL"
            ' dbFailOnError makes DAO raise an error and roll back the partial delete if any row
            ' fails.
            goDBResults.Execute(sSQL, Options:=RecordsetOptionEnum.dbFailOnError)
            If bOwnFL Then
                Call DAODeleteTable(goDBResults, "FocusList")
            End If
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sCallStack)
            LogError(ex, Err().Number, Err().Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sCallStack, False)
        End Try
    End Sub
    ''' <summary>
    ''' Deletes SymbolInfo rows whose symbol is missing from the chosen list or that fail
    ''' sKeepFilter; bStaticList True links FocusList from sProfilePath, False links Symbols from
    ''' sOmniDataDBPath.
    ''' </summary>
    Public Sub DeleteSymbolsByFilter(ByVal sProfilePath As String, ByVal sOmniDataDBPath As String, ByVal sKeepFilter As String, ByVal bStaticList As Boolean)
        Const sPROC As String = "DeleteSymbolsByFilter"

        Dim sCallStack As String = String.Empty
        Dim bOwnList As Boolean
        Dim sSQL As String
        Try

            If mbMemoryDatabase Then Exit Sub
            goDBResults.TableDefs.Refresh()
            'If the table doesn't exist, we don't
            'need to delete any symbols
            If Not DAOTableExists(goDBResults, Me.TableName) Then
                Exit Sub
            End If
            Dim sPath As String
            ' IIf evaluates both arguments, which is harmless here because both are plain strings.
            sPath = IIf(bStaticList, sProfilePath, sOmniDataDBPath)
            Dim sList As String
            sList = IIf(bStaticList, "FocusList", "Symbols")
            If Not DAOTableExists(goDBResults, sList) Then
                Call DAOCreateLinkedTable(goDBResults, sList, sList, sPath)
                bOwnList = True
            End If
            ' sKeepFilter is pasted in as a raw SQL boolean expression and evaluated over the
            ' joined row, so it may refer to columns of either table.
            sSQL = "DELETE [" & Me.TableName & "].*" & _
                   " FROM [" & Me.TableName & "]" & _
                   " LEFT JOIN [" & sList & "]" & _
                     " ON [" & Me.TableName & "].[Symbol] = [" & sList & "].[Symbol]" & _
                   " WHERE (NOT (" & sKeepFilter & "))" & _
                     " OR [" & sList & "].[Symbol] IS NULL"
            goDBResults.Execute(sSQL, Options:=RecordsetOptionEnum.dbFailOnError)
            ' Drops only the link this call created, leaving a list table that already existed in
            ' place.
            If bOwnList Then
                Call DAODeleteTable(goDBResults, sList)
            End If
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sCallStack)
            LogError(ex, Err().Number, Err().Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sCallStack, False)
        End Try
    End Sub
    ''' <summary>
    ''' Runs the stored delete with only the four identity fields, so it covers every periodicity
    ''' and compression of the symbol.
    ''' </summary>
    Private Function DeleteResults() As Boolean
        Const sPROC As String = "DELETE: Results"

        Dim qd As QueryDef

        If goDBResults Is Nothing Then Return Nothing
        If mbMemoryDatabase Then Return Nothing
        qd = goDBResults.QueryDefs(SYMBOL_INFO_TABLE & QUERYDEF_DELETE)
        qd.Parameters("parSymbol").Value = msSymbol
        qd.Parameters("parCountry").Value = msCountry
        qd.Parameters("parExchange").Value = msExchange
        qd.Parameters("parSymbolType").Value = mnSymbolType
        qd.Execute()
        Return True
    End Function
    ''' <summary>
    ''' Narrower delete that also binds periodicity and compression, so only this exact SymbolInfo
    ''' entry is targeted.
    ''' </summary>
    Private Function DeleteSymbolInfoPC() As Boolean
        Const sPROC As String = "DELETE: SymbolInfo"

        Dim qd As QueryDef

        If goDBResults Is Nothing Then Return Nothing
        If mbMemoryDatabase Then Return Nothing
        qd = goDBResults.QueryDefs(SYMBOL_INFO_TABLE & QUERYDEF_DELETE_PC)
        qd.Parameters("parSymbol").Value = msSymbol
        qd.Parameters("parCountry").Value = msCountry
        qd.Parameters("parExchange").Value = msExchange
        qd.Parameters("parSymbolType").Value = mnSymbolType
        qd.Parameters("parPeriodicity").Value = mnPeriodicity
        qd.Parameters("parCompression").Value = mnCompression
        qd.Execute()
        Return True
    End Function
    Public ReadOnly Property Symbol() As String
        Get
            Const sPROC As String = "GET: Symbol"

            Dim sCallStack As String = String.Empty
            Try

                Symbol = msSymbol
            Catch ex As Exception When FilterNativeException(IntPtr.Zero, sCallStack)
                LogError(ex, Err().Number, Err().Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sCallStack, False)
            End Try
        End Get
    End Property

    Public ReadOnly Property Country() As String
        Get
            Const sPROC As String = "GET: Country"

            Dim sCallStack As String = String.Empty
            Try

                Country = msCountry
            Catch ex As Exception When FilterNativeException(IntPtr.Zero, sCallStack)
                LogError(ex, Err().Number, Err().Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sCallStack, False)
            End Try
        End Get
    End Property

    Public ReadOnly Property Exchange() As String
        Get
            Const sPROC As String = "GET: Exchange"

            Dim sCallStack As String = String.Empty
            Try

                Exchange = msExchange
            Catch ex As Exception When FilterNativeException(IntPtr.Zero, sCallStack)
                LogError(ex, Err().Number, Err().Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sCallStack, False)
            End Try
        End Get
    End Property

    Public ReadOnly Property SymbolType() As enuSymbolType
        Get
            Const sPROC As String = "GET: Symbol Type"

            Dim sCallStack As String = String.Empty
            Try

                SymbolType = mnSymbolType
            Catch ex As Exception When FilterNativeException(IntPtr.Zero, sCallStack)
                LogError(ex, Err().Number, Err().Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sCallStack, False)
            End Try
        End Get
    End Property

    Public ReadOnly Property Periodicity() As enuPeriodicity
        Get
            Const sPROC As String = "GET: Periodicity"

            Dim sCallStack As String = String.Empty
            Try

                Periodicity = mnPeriodicity
            Catch ex As Exception When FilterNativeException(IntPtr.Zero, sCallStack)
                LogError(ex, Err().Number, Err().Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sCallStack, False)
            End Try
        End Get
    End Property

    Public ReadOnly Property Compression() As Short
        Get
            Const sPROC As String = "GET: Compression"

            Dim sCallStack As String = String.Empty
            Try

                Compression = mnCompression
            Catch ex As Exception When FilterNativeException(IntPtr.Zero, sCallStack)
                LogError(ex, Err().Number, Err().Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sCallStack, False)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Read by every database method, and by SetSymbolInfo when it chooses between -1 and a lookup,
    ''' so assign it before SetSymbolInfo.
    ''' </summary>
    Public Property MemoryDatabase() As Boolean
        Get
            Const sPROC As String = "GET: Memory Database"

            Dim sCallStack As String = String.Empty
            Try

                MemoryDatabase = mbMemoryDatabase
            Catch ex As Exception When FilterNativeException(IntPtr.Zero, sCallStack)
                LogError(ex, Err().Number, Err().Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sCallStack, False)
            End Try
        End Get
        Set(ByVal Value As Boolean)
            Const sPROC As String = "SET: Memory Database"

            mbMemoryDatabase = Value
        End Set
    End Property

    ''' <summary>
    ''' -1 in memory mode, 0 when GetSymbolIndex found no database or still found no row, otherwise
    ''' the stored SymbolIndex.
    ''' </summary>
    Public ReadOnly Property SymbolIndex() As Integer
        Get
            Const sPROC As String = "GET: Unique Symbol Key"

            Dim sCallStack As String = String.Empty
            Try

                SymbolIndex = mnSymbolIndex
            Catch ex As Exception When FilterNativeException(IntPtr.Zero, sCallStack)
                LogError(ex, Err().Number, Err().Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sCallStack, False)
            End Try
        End Get

    End Property

    Public ReadOnly Property Key() As String
        Get
            Const sPROC As String = "GET: Key"

            Dim sCallStack As String = String.Empty
            Try

                Key = msKey
            Catch ex As Exception When FilterNativeException(IntPtr.Zero, sCallStack)
                LogError(ex, Err().Number, Err().Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sCallStack, False)
            End Try
        End Get

    End Property

    ''' <summary>
    ''' Always "SymbolInfo"; the delete methods use it as the target table.
    ''' </summary>
    Public ReadOnly Property TableName() As String
        Get
            Const sPROC As String = "GET: TableName"

            Dim sCallStack As String = String.Empty
            Try

                TableName = SYMBOL_INFO_TABLE
            Catch ex As Exception When FilterNativeException(IntPtr.Zero, sCallStack)
                LogError(ex, Err().Number, Err().Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sCallStack, False)
            End Try
        End Get

    End Property

    ''' <summary>
    ''' Shared so callers can build a key without an instance; periodicity and compression are
    ''' written as integers, for example compression 5 gives a final field of "5".
    ''' </summary>
    Public Shared Function MakeKey(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As String
        Const sPROC As String = "Make Key"

        Dim sCallStack As String = String.Empty
        Try

            MakeKey = sSymbol & ";" & sCountry & ";" & sExchange & ";" & CInt(nSymbolType).ToString & ";" & CInt(nPeriodicity).ToString & ";" & CInt(nCompression).ToString
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sCallStack)
            LogError(ex, Err().Number, Err().Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sCallStack, False)
        End Try
    End Function
    ''' <summary>
    ''' Looks up the row for the current identity by an indexed Seek on a table-type recordset,
    ''' inserting the row when it is missing; it returns 0 without a database and -1 in memory mode.
    ''' </summary>
    Private Function GetSymbolIndex() As Integer
        Const sPROC As String = "Symbol:GetSymbolIndex"

        Dim rs As Recordset

        If goDBResults Is Nothing Then Exit Function
        If mbMemoryDatabase Then
            Return -1
        End If

        ' Seek works only on a table-type recordset with its Index set, which is why the table is
        ' opened directly rather than through SQL.
        rs = goDBResults.OpenRecordset(SYMBOL_INFO_TABLE, Type:=RecordsetTypeEnum.dbOpenTable)
        rs.Index = SYMBOL_INFO_TABLE & INDEX_NAME_SEEK
        'Find the symbol in the database
        rs.Seek("=", msSymbol, msCountry, msExchange, mnSymbolType, mnPeriodicity, mnCompression)

        'If it exists, return the key
        If Not rs.NoMatch Then
            GetSymbolIndex = rs("SymbolIndex").Value
        Else
            'If it's not there, insert it, then find it
            InsertSymbolInfo()
            ' After inserting, the same recordset is sought again; if there is still no match, the
            ' result stays 0.
            rs.Seek("=", msSymbol, msCountry, msExchange, mnSymbolType, mnPeriodicity, mnCompression)
            If Not rs.NoMatch Then
                GetSymbolIndex = rs("SymbolIndex").Value
            End If
        End If
        ' The recordset is closed on both paths before returning.
        rs.Close()
    End Function

End Class
