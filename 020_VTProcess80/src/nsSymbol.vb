' Manages one symbol's records in the DAO symbols database, together with its focus-list,
' confirm-list, joined Commodities and paths recordsets. Assigning SymType and then Symbol runs
' SetSymbol, which closes every recordset, resolves the symbol type, opens that type's table, sets
' the In* presence flags and caches common values such as name, commodity, price factor and forex
' currency rate. Field getters look in the focus list first, then the database, joined and paths
' recordsets, and turn nulls into defaults for the column type. Field setters write the value to
' every open recordset whose field list names the field. BeginUpdate and EndUpdate wrap a batch of
' edits through mbEditing. The INSSymbol members return the cached values and can initialize the
' object from a symbol, country, exchange and type, using the shared goGlobals.gdbSymbols database
' and the go* managers.
Option Strict Off
Option Explicit On 
Imports VTUtility80.modOptionsUtils
Imports VCheck.modLocalize
Imports VTUtility80
Imports VTBase80

''' <summary>This class management the symbol databases such as Stocks, Futures, Indexes, and so on</summary>
''' <remarks>VT 7.0 database was designed to have a central repository for all symbols. This required some complex code that migrated data as it was obtained
''' from the web to disk. This new version will work against the remote database directly and therefore the methods that do caching should not
''' be used. This requires that the base interfaces remain the same while the code changes.
''' </remarks>
<ComClass("DF11FA38-0D2D-4D44-9FC1-942AB9D7C9F4", "0E90CDE8-5286-4B2A-8705-14E050730761")> Partial Public Class CSymbol
    Implements INSSymbol, IDisposable

    ''' <summary>
    ''' Error numbers are offsets from vbObjectError. The interface getters and setters raise
    ''' ERROR_FIELD_NOT_FOUND, and CheckFieldType raises ERROR_INVALID_FIELD_TYPE for a field type
    ''' it does not handle.
    ''' </summary>
    Private Const ERROR_BASE As Integer = vbObjectError + 2000
    Private Const ERROR_FIELD_NOT_FOUND As Integer = ERROR_BASE
    Private Const ERROR_INVALID_FIELD_TYPE As Integer = ERROR_BASE + 1

    'Array of symbol types in collection
    Private manSymbolTypes() As enuSymbolType
    'Number of symbol types in collection
    Private mnNumSymbolTypes As Short
    'Recordset holding focus list
    Private mrsFocusList As dao.Recordset
    'Recordset holding confirm list
    Private mrsConfirmList As dao.Recordset
    'Recordset holding database symbol is currently in
    Private mrsDatabase As dao.Recordset
    'Recordset holding table that's joined to mrsDatabase (ex. Commodities table joined to Futures table)
    Private mrsJoined As dao.Recordset
    'Recordset holding source (dir/file) symbol is found in
    Private mrsPaths As dao.Recordset

    'Handy arrays of tables
    Private masTables() As String

    'Symbol existence flags
    Private mbInFocusList As Boolean
    Private mbInConfirmList As Boolean
    Private mbInDatabase As Boolean
    Private mbInJoined As Boolean
    Private mbInPaths As Boolean

    'True if focus list is open
    Private mbFocusListOpen As Boolean

    'Field lists for each database
    Private msDatabaseFields As String
    ''' <summary>
    ''' Lookups search these strings with InStr for "|FIELD|", where the field name is upper-cased.
    ''' A field is found only if its list holds the name in that pipe-delimited, upper-case form. A
    ''' name that only appears inside a longer name does not match.
    ''' </summary>
    Private msFocusListFields As String
    Private msConfirmListFields As String
    Private msPathsFields As String
    Private msJoinedFields As String

    'Common cached fields for each symbol
    Private msSymbol As String
    ''' <summary>
    ''' SetCommonFields, SetCommonFieldsForex and INSSymbol_Initialize fill these cached values. The
    ''' INSSymbol properties return them directly and do not read the database again. A failed
    ''' lookup keeps whatever values were cached before.
    ''' </summary>
    Private msName As String
    Private msCountry As String
    Private msExchange As String
    Private msMainExchange As String
    Private msExchangeAll As String
    Private msBrokerRoute As String
    Private mnSymbolType As enuSymbolType
    Private msCommodity As String
    Private mdPriceFactor As Double
    Private mdMargin As Double
    Private mfTypicalPrice As Single
    Private mdFirstNoticeDate As Date
    Private mdPip As Double
    Private mdTickSize As Double
    Private mdSpread As Double
    Private mdLeverage As Double
    Private mdCurrencyRate As Double
    Private mnCurrencyIndicator As enuGlobalCurrencyIndicator

    ''' <summary>
    ''' Holds the table name GetSymTable returns for the symbol's type. SetInDatabaseFlag opens this
    ''' table.
    ''' </summary>
    Private msTable As String
    ''' <summary>
    ''' The SymType setter sets this flag and the next SetSymbol clears it. A type assigned before
    ''' Symbol therefore applies to exactly one symbol load; after that the type falls back to 0,
    ''' meaning search all types.
    ''' </summary>
    Private mbTypeSet As Boolean
    ''' <summary>
    ''' True between BeginUpdate and EndUpdate. While it is set, the setters skip their own Edit and
    ''' Update calls, so several field writes are committed by one Update in EndUpdate.
    ''' </summary>
    Private mbEditing As Boolean
    Public moStackTrace As System.Diagnostics.StackTrace

    ''' <summary>
    ''' Closes every recordset through CloseRecordsets, which also removes this object's focus-list
    ''' registration. It then suppresses finalization. An exception accepted by the
    ''' FilterNativeException filter is logged together with the native info that the filter
    ''' collected, and is not rethrown. The same catch pattern wraps most public members below.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Dim sNativeInfo As String = String.Empty
        Try
            CloseRecordsets()

            GC.SuppressFinalize(Me)
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    ''' <summary>Reset this class</summary>
    ''' <remarks>Use dispose to trully get rid of an object</remarks>
    Public Sub Reset()
        ' Clears the symbol, the type, the preset-type flag and the editing state after closing
        ' the recordsets. Country, exchange and the cached common values are left unchanged. A
        ' later Symbol assignment loads fresh values.
        Dim sNativeInfo As String = String.Empty
        Try
            'Close all recordsets and reset everything
            CloseRecordsets()

            msSymbol = ""
            mnSymbolType = 0
            mbTypeSet = False
            mbEditing = False
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    ''' <summary>Closes all then resets</summary>
    Private Sub CloseRecordsets()
        ' Closing the focus list is the only step here that also calls
        ' goSymbolMgr.RemoveSymbolObjectReference(Me). The call is made only when a focus-list
        ' recordset was actually open. The other recordsets are closed and released without any
        ' registration change.
        If mrsFocusList IsNot Nothing Then
            mrsFocusList.Close()
            mrsFocusList = Nothing
            goSymbolMgr.RemoveSymbolObjectReference(Me)
        End If
        If mrsConfirmList IsNot Nothing Then
            mrsConfirmList.Close()
            mrsConfirmList = Nothing
        End If
        If mrsDatabase IsNot Nothing Then
            mrsDatabase.Close()
            mrsDatabase = Nothing
        End If
        If mrsJoined IsNot Nothing Then
            mrsJoined.Close()
            mrsJoined = Nothing
        End If
        If mrsPaths IsNot Nothing Then
            mrsPaths.Close()
            mrsPaths = Nothing
        End If

        ' The flags are cleared after closing, so getters, setters and FieldExists, which check
        ' these flags first, never touch a closed recordset.
        mbInFocusList = False
        mbInConfirmList = False
        mbInDatabase = False
        mbInJoined = False
        mbInPaths = False
    End Sub

    ''' <summary>
    ''' Reads "name" from the symbol database only, through GetDBFieldString. The INSSymbol Name
    ''' property instead returns the cached msName, which may fall back to the exchange.
    ''' </summary>
    Public Function Name() As String
        Dim sNativeInfo As String = String.Empty
        Try
            Name = GetDBFieldString("name")
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' Returns "?" when the stored format is empty, null or only spaces. For example, a stored
    ''' value of "  " is returned as "?".
    ''' </summary>
    Public Function Format() As String
        Dim sNativeInfo As String = String.Empty
        Try
            Dim sFormat As String
            sFormat = GetDBFieldString("format")
            If Trim(sFormat) = "" Then sFormat = "?"
            Format = sFormat
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' GetDBField treats "Path" specially: it skips the database and joined recordsets and reads
    ''' only the paths recordset. It prefixes goGlobals.SymbolDir when the path is not empty and the
    ''' row's index is negative.
    ''' </summary>
    Public Function PathName() As String
        Dim sNativeInfo As String = String.Empty
        Try
            PathName = GetDBFieldString("Path")
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' Returns the "source" field of the symbol record, the path index that SetDataSource stores.
    ''' </summary>
    Public Function PathIndex() As Short
        Dim sNativeInfo As String = String.Empty
        Try
            PathIndex = GetDBFieldShort("source")
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' Asks goTradePeriodMgr for a trade-period reference keyed on symbol, country, exchange,
    ''' periodicity and compression, always in GMT. Country and Exchange fall back to the manager's
    ''' defaults when they are blank.
    ''' </summary>
    Public Function TPObject(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As INSTradePeriodPC
        Dim sNativeInfo As String = String.Empty
        Try
            TPObject = goTradePeriodMgr.GetReference(Symbol, CStr(Country), CStr(Exchange), nPeriodicity, nCompression, enuNSTimeZone.GMT, Nothing)
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary> Checks for symbol existence in the symbol databases </summary>
    ''' <param name="sSymbol">Symbol</param>
    ''' <param name="sCountry">Out variable receiving Country</param>
    ''' <param name="sExchange">Out variable receiving Exchange</param>
    ''' <param name="nSymbolType">In/Out variable... if symbol being looked up is invalid then it must be passed in... 
    ''' if it is valid then it should be an out variable</param>
    ''' <param name="bSymbolsDBOnly">No longer relevant: left here for compatibility</param>
    ''' <returns>True if symbol exists</returns>
    Public Function LookupDBSymbol(ByVal sSymbol As String,
                             ByRef sCountry As String,
                             ByRef sExchange As String,
                             ByRef nSymbolType As enuSymbolType,
                             ByVal bSymbolsDBOnly As Boolean) As Boolean
        ' Works on a fresh table recordset for each candidate type and does not touch this
        ' object's own recordsets. manSymbolTypes and masTables are read with the same index i, so
        ' the two arrays must stay in matching order. Country and exchange are written only on a
        ' match. When nothing matches, or no types are configured, the result is False and the
        ' ByRef arguments keep their input values.
        Dim sNativeInfo As String = String.Empty
        Try
            Dim i As Integer
            Dim rs As dao.Recordset

            LookupDBSymbol = False

            ' A type of -1 tries every configured table in order, and the first match wins. Any
            ' other value tries only the entry with that type.
            For i = 0 To mnNumSymbolTypes - 1
                If (nSymbolType = -1) Or (nSymbolType = manSymbolTypes(i)) Then
                    rs = goGlobals.gdbSymbols.OpenRecordset(masTables(i), dao.RecordsetTypeEnum.dbOpenTable)
                    rs.Index = "PrimaryKey"
                    ' The PrimaryKey seek uses symbol, country, exchange and type in that order.
                    ' Passing Nothing for country and exchange leaves them as wildcards, so only
                    ' the symbol and type have to match.
                    rs.Seek("=", sSymbol, Nothing, Nothing, manSymbolTypes(i))
                    If Not rs.NoMatch Then
                        sCountry = rs.Fields("Country").Value
                        sExchange = rs.Fields("Exchange").Value
                        ' For futures and forex the stored FutureSubType is reported instead of
                        ' the table type. ScreenForNull returns the table's own type when that
                        ' column is null.
                        If (manSymbolTypes(i) = enuSymbolType.FuturesRT) Or (manSymbolTypes(i) = enuSymbolType.Forex) Then
                            nSymbolType = ScreenForNull(rs.Fields("FutureSubType").Value, manSymbolTypes(i))
                        Else
                            nSymbolType = manSymbolTypes(i)
                        End If
                        LookupDBSymbol = True
                        ' The table is closed before the early exit, and also on the no-match
                        ' branch, so no recordset opened by this loop stays open.
                        rs.Close()
                        Exit Function
                    Else
                        rs.Close()
                    End If
                End If
            Next
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>Initializes an symbol given a symbol structure</summary>
    ''' <param name="tSymbolInfo">The symbol structure</param>
    Public Sub Initialize(ByRef tSymbolInfo As tSymbol)
        ' The order matters. Setting SymType first sets mbTypeSet, so the SetSymbol run by the
        ' Symbol setter keeps that type instead of searching all types. If the symbol text matches
        ' the current one without regard to case, SetSymbol does not run, and the preset flag
        ' stays pending for the next load.
        Dim sNativeInfo As String = String.Empty
        Try
            SymType = tSymbolInfo.nSymbolType
            Symbol = tSymbolInfo.sSymbol
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    ''' <summary>Set symbol so we may access field values from record</summary>
    ''' <param name="sSymbol">Symbol records to be accessed</param>
    ''' <exception cref="Exception">VTUtility.CException</exception>
    Private Sub SetSymbol(ByVal sSymbol As String)
        ' Loads sSymbol. It closes all recordsets, resolves the type (the preset type, or a
        ' FindSymbol search), opens the type's table, sets the presence flags, corrects spread and
        ' focus-list types, and finally caches common fields. Errors are not caught here; they
        ' reach the calling member's handler.
        Dim i As Integer

        'Clear out previous stuff
        If sSymbol = "" Then
            ' An empty symbol unloads everything through Reset and opens nothing.
            Reset()
            Exit Sub
        End If

        'Close all recordsets and reset everything
        CloseRecordsets()

        ' msSymbol stays blank while the type is being resolved, and the flag helpers exit when
        ' msSymbol is empty. No database recordset is opened until msSymbol is assigned again
        ' further down.
        msSymbol = ""
        mbFocusListOpen = False

        'If symbol type was not set by user (with SetSymbolType()) then set it to any
        If Not mbTypeSet Then
            ' With no preset type, 0 means unknown and triggers a FindSymbol search below. A
            ' preset type is used once and its flag is cleared, so the next load starts unknown
            ' again.
            mnSymbolType = 0
        Else
            mbTypeSet = False
        End If

        If mbFocusListOpen Then
            mrsFocusList.Seek("=", sSymbol)
            mbInFocusList = (Not mrsFocusList.NoMatch)
            If mbInFocusList Then mnSymbolType = mrsFocusList.Fields("type").Value
        Else
            mbInFocusList = False
            mbInConfirmList = False
        End If

        ' FindSymbol presets each configured type and calls SetSymbol again for it, so this
        ' nesting is only one level deep. After it returns, msSymbol and msTable are blanked and
        ' mnSymbolType keeps the type that was found. The database recordset left open by the
        ' successful pass is reused below, because SetInDatabaseFlag opens a table only when none
        ' is open.
        If mnSymbolType = 0 Then
            msSymbol = sSymbol
            FindSymbol(sSymbol)
            msSymbol = ""
            msTable = ""
        End If

        ' If no type could be resolved, the object stays with a blank symbol, all flags False and
        ' no open recordsets.
        If mnSymbolType = 0 Then Exit Sub

        If mbFocusListOpen Then
            ' The focus-list and confirm-list field strings are built for the resolved type, so
            ' later field lookups know which columns those recordsets hold.
            msFocusListFields = goSymbolMgr.RecordsetFields(mrsFocusList, mnSymbolType)
            msConfirmListFields = goSymbolMgr.RecordsetFields(mrsConfirmList, mnSymbolType)
        End If

        'Have it know its database table
        msTable = GetSymTable(sSymbol, mnSymbolType)

        ' msSymbol is assigned only now, so SetInDatabaseFlags runs its seeks with the final
        ' symbol and table.
        msSymbol = sSymbol

        SetInDatabaseFlags()

        ' Spread and FutureSpread both map to the AllSpreads table. The stored SymbolType column
        ' tells them apart. A record whose stored type is not Spread is treated as FutureSpread,
        ' and the already open AllSpreads recordset is kept.
        If (mnSymbolType = enuSymbolType.Spread) AndAlso mbInDatabase Then
            Dim nType As enuSymbolType = GetFieldInteger("SymbolType")
            If nType <> mnSymbolType Then
                mnSymbolType = enuSymbolType.FutureSpread
            End If
        End If

        'If symbol is in the focus list and we have the wrong symbol type then reset symbol type from database
        If mbInFocusList And (Not mbInDatabase) Then
            ' The temporary CSymbol's LookupDBSymbol writes country, exchange and type straight
            ' into this object's fields through the ByRef arguments. It searches only the current
            ' type, because mnSymbolType is passed rather than -1. Dispose then closes the
            ' temporary object's recordsets.
            Dim TempSymbol As New CSymbol
            If TempSymbol.LookupDBSymbol(msSymbol, msCountry, msExchange, mnSymbolType, True) Then
                msTable = GetSymTable(msSymbol, mnSymbolType)
                CloseRecordsets()
                SetInDatabaseFlags()
                ' The corrected values are written back through SetField, which updates only the
                ' focus-list, joined and database recordsets whose field lists name the column.
                SetField("Country", msCountry)
                SetField("ExchangeName", msExchange)
                SetField("Type", mnSymbolType)
            End If
            TempSymbol.Dispose()
        End If

        ' Common fields are cached only for a symbol found somewhere. Otherwise the previous
        ' cached values stay in place.
        If mbInDatabase Or mbInFocusList Then SetCommonFields()

    End Sub

    ''' <summary>
    ''' Seeks the paths recordset by index. When the index is missing, it adds a row with the given
    ''' path and a Count of 0 and marks the symbol as in paths. It then stores the index in the
    ''' symbol record's "source" field. SetDBField writes only when the symbol is in the database
    ''' and "source" is a listed field.
    ''' </summary>
    Public Sub SetDataSource(ByVal nPathIndex As Short, ByVal sPathName As String)
        Dim sNativeInfo As String = String.Empty
        Try
            'See if it is in the paths datasource
            mrsPaths.Seek("=", nPathIndex)
            If mrsPaths.NoMatch Then
                mrsPaths.AddNew()
                mrsPaths.Fields("[Index]").Value = nPathIndex
                mrsPaths.Fields("[Path]").Value = sPathName
                mrsPaths.Fields("[Count]").Value = 0
                mrsPaths.Update()
                mbInPaths = True
            End If
            SetDBField("source", nPathIndex)
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    ''' <summary>
    ''' The order is required: the joined and paths helpers exit unless mbInDatabase is already
    ''' True, so the database flag has to be computed first.
    ''' </summary>
    Private Sub SetInDatabaseFlags()
        SetInDatabaseFlag()
        SetInJoinedFlag()
        SetInPathsFlag()
    End Sub

    ''' <summary>
    ''' The table named by msTable is opened at most once per load and then reused, and the seek
    ''' runs on the SymbolKey index by symbol alone. Because an open recordset is kept,
    ''' CloseRecordsets has to run before the type or table changes, or the old table would be
    ''' searched.
    ''' </summary>
    Private Sub SetInDatabaseFlag()
        mbInDatabase = False
        'If no symbol set then exit: mbInDatabase is already false
        If msSymbol = "" Then Exit Sub

        ' When IsOptionSymbolDalrizaFormat returns False, the symbol counts as absent and no
        ' recordset is opened.
        If IsOptionSymbolDalrizaFormat(msSymbol) Then
            If mrsDatabase Is Nothing Then
                mrsDatabase = goGlobals.gdbSymbols.OpenRecordset(msTable, dao.RecordsetTypeEnum.dbOpenTable)
                ' The database field list is built when the table opens, for the type current at
                ' that moment.
                msDatabaseFields = goSymbolMgr.RecordsetFields(mrsDatabase, mnSymbolType)
                mrsDatabase.Index = "SymbolKey"
            End If
            mrsDatabase.Seek("=", msSymbol)
            mbInDatabase = (Not mrsDatabase.NoMatch)
        Else
            'Option with bogus symbol....
            mbInDatabase = False
        End If
    End Sub

    ''' <summary>
    ''' Only futures and forex symbols join the Commodities table, matched through the Commodity
    ''' value of the current symbol record. Every other type leaves mbInJoined False.
    ''' </summary>
    Private Sub SetInJoinedFlag()
        Dim sJoinField As String

        mbInJoined = False
        'If no symbol set then exit: mbInJoined is already false
        If (msSymbol = "") Or (Not mbInDatabase) Then Exit Sub

        ' sJoinField is assigned only for FuturesRT and Forex. Every other type exits inside this
        ' Select, so the seek below runs only for those two types.
        Select Case mnSymbolType
            Case enuSymbolType.FuturesRT, enuSymbolType.Forex
                sJoinField = "Commodity"
            Case enuSymbolType.FutureSpread, enuSymbolType.CustomGroup, enuSymbolType.Option
                'These types will never join in another table! Return False.
                mbInJoined = False
                Exit Sub
            Case Else
                mbInJoined = False
                Exit Sub
        End Select

        ' Commodities is opened once and reused for later seeks. Its index has to be set on this
        ' recordset itself, because an index set on another recordset does not carry over.
        If mrsJoined Is Nothing Then
            'NOTE: Index must be set on all tables individually!!!
            Select Case mnSymbolType
                Case enuSymbolType.FuturesRT
                    mrsJoined = goGlobals.gdbSymbols.OpenRecordset("Commodities", dao.RecordsetTypeEnum.dbOpenTable)
                    msJoinedFields = goSymbolMgr.RecordsetFields(mrsJoined, mnSymbolType)
                    mrsJoined.Index = "CommodityKey"
                Case enuSymbolType.Forex
                    mrsJoined = goGlobals.gdbSymbols.OpenRecordset("Commodities", dao.RecordsetTypeEnum.dbOpenTable)
                    msJoinedFields = goSymbolMgr.RecordsetFields(mrsJoined, mnSymbolType)
                    mrsJoined.Index = "CommodityKey"
            End Select
        End If

        ' The seek key is the Commodity field of the record that mrsDatabase is currently
        ' positioned on, so the database seek must have matched first.
        mrsJoined.Seek("=", mrsDatabase.Fields(sJoinField))
        mbInJoined = (Not mrsJoined.NoMatch)
    End Sub

    ''' <summary>
    ''' Every path through this method leaves mbInPaths False. Only SetDataSource sets it to True,
    ''' after adding a paths row.
    ''' </summary>
    Private Sub SetInPathsFlag()
        mbInPaths = False
        'If no symbol set then exit: mbInPaths is already false
        If (msSymbol = "") Or (Not mbInDatabase) Then Exit Sub

        mbInPaths = False
    End Sub

    ''' <summary>
    ''' Tries each configured type in array order. For each one it presets SymType and calls
    ''' SetSymbol, which runs the database and focus-list checks for that type. The first type under
    ''' which the symbol is found wins, so the order of manSymbolTypes decides between tables that
    ''' both hold the symbol. When nothing is found, it returns False with the type set to 0.
    ''' </summary>
    Public Function FindSymbol(ByVal sSymbol As String) As Boolean
        Dim sNativeInfo As String = String.Empty
        Try
            Dim i As Integer
            For i = 0 To mnNumSymbolTypes - 1
                SymType = manSymbolTypes(i)
                SetSymbol(sSymbol)
                ' msTable is derived again for the tried type, but only when that pass left the
                ' same symbol loaded, compared without regard to case.
                If StrComp(msSymbol, sSymbol, CompareMethod.Text) = 0 Then msTable = GetSymTable(sSymbol, manSymbolTypes(i))
                If mbInDatabase Or mbInFocusList Then
                    If (manSymbolTypes(i) = enuSymbolType.FuturesRT) Or (manSymbolTypes(i) = enuSymbolType.Forex) Then
                        ' For futures and forex, the type found is replaced by the stored
                        ' FutureSubType. A null FutureSubType keeps the table's own type.
                        mnSymbolType = GetDBFieldShort("FutureSubType")
                        If mnSymbolType = 0 Then mnSymbolType = manSymbolTypes(i)
                    End If
                    ' The object stays loaded with the found type and its open database recordset.
                    ' SetSymbol's caller reuses both.
                    FindSymbol = True
                    Exit Function
                End If
            Next i

            ' Type 0 tells SetSymbol that the symbol was not found, so it stops without loading.
            mnSymbolType = 0
            FindSymbol = False
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>Adds a new symbol to the database, does not make it active</summary>
    ''' <param name="sSymbol">Symbol</param>
    ''' <param name="sName">Name</param>
    ''' <param name="nType">Type</param>
    ''' <param name="sExchange">Exchange</param>
    ''' <param name="sCountry">Country</param>
    ''' <returns>True/False</returns>
    Public Function AddNew(ByVal sSymbol As String, _
                           ByVal sName As String, _
                           ByVal nType As enuSymbolType, _
                           ByVal sExchange As String, _
                           ByVal sCountry As String) As Boolean
        ' Loads the symbol under nType, which opens that type's table. If no record exists, it
        ' inserts one, filling in the default exchange and country for blank arguments. It then
        ' loads the symbol again so the flags and cached fields match the stored row. It returns
        ' False when the record already exists or no table could be opened.
        Dim sNativeInfo As String = String.Empty
        Try
            'Make current symbol records invalid
            SymType = nType
            Symbol = sSymbol

            AddNew = False
            ' mrsDatabase is still Nothing when SetSymbol opened no table, for example when the
            ' Symbol setter skipped SetSymbol because the text did not change.
            If (mrsDatabase Is Nothing) Then
                AddNew = False
            Else
                If Not InDatabase Then
                    mrsDatabase.AddNew()
                    mrsDatabase.Fields("symbol").Value = sSymbol
                    mrsDatabase.Fields("name").Value = sName
                    If Len(Trim(sExchange)) > 0 Then
                        mrsDatabase.Fields("Exchange").Value = sExchange
                    Else
                        mrsDatabase.Fields("Exchange").Value = goTradePeriodMgr.DefaultExchange
                    End If
                    ' The new row always gets an empty NVIndustry and the requested Type, whatever
                    ' the table.
                    mrsDatabase.Fields("NVIndustry").Value = ""
                    mrsDatabase.Fields("Type").Value = nType
                    If Len(Trim(sCountry)) > 0 Then
                        mrsDatabase.Fields("Country").Value = sCountry
                    Else
                        mrsDatabase.Fields("Country").Value = goTradePeriodMgr.DefaultCountry
                    End If
                    mrsDatabase.Update()
                    AddNew = True
                End If
                ' Blanking msSymbol makes the Symbol setter's case-insensitive compare see a
                ' change, so SetSymbol runs again and finds the new row.
                msSymbol = ""

                'Set the symbol back as a valid one
                SymType = nType
                Symbol = sSymbol
            End If
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' Reloads the current symbol from scratch. Unless a type was preset, SetSymbol searches every
    ''' type again. An empty current symbol ends up in Reset.
    ''' </summary>
    Public Sub ReQuery()
        Dim sNativeInfo As String = String.Empty
        Try
            CloseRecordsets()
            SetSymbol(msSymbol)
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    ''' <summary>
    ''' GetField returns a boxed value. DirectCast needs it to be a Date already, so nulls come back
    ''' as the dbDate default of 30 December 1899, and a non-date column throws.
    ''' </summary>
    Public Function GetFieldDate(ByVal sField As String) As Date
        Dim sNativeInfo As String = String.Empty
        Try
            GetFieldDate = DirectCast(GetField(sField, dao.DataTypeEnum.dbDate), Date)
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    Public Function GetFieldString(ByVal sField As String) As String
        Dim sNativeInfo As String = String.Empty
        Try
            GetFieldString = DirectCast(GetField(sField, dao.DataTypeEnum.dbText), String)
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' With Option Strict Off, the boxed result is converted to Short when assigned. A value
    ''' outside the Short range throws an overflow error, which the handler below may log.
    ''' </summary>
    Public Function GetFieldShort(ByVal sField As String) As Short
        Dim sNativeInfo As String = String.Empty
        Try
            GetFieldShort = GetField(sField, dao.DataTypeEnum.dbInteger)
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    Public Function GetFieldInteger(ByVal sField As String) As Integer
        Dim sNativeInfo As String = String.Empty
        Try
            GetFieldInteger = GetField(sField, dao.DataTypeEnum.dbLong)
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    Public Function GetFieldDouble(ByVal sField As String) As Double
        Dim sNativeInfo As String = String.Empty
        Try
            GetFieldDouble = GetField(sField, dao.DataTypeEnum.dbDouble)
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    Public Function GetFieldSingle(ByVal sField As String) As Single
        Dim sNativeInfo As String = String.Empty
        Try
            GetFieldSingle = GetField(sField, dao.DataTypeEnum.dbSingle)
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    Public Function GetFieldBoolean(ByVal sField As String) As Boolean
        Dim sNativeInfo As String = String.Empty
        Try
            GetFieldBoolean = DirectCast(GetField(sField, dao.DataTypeEnum.dbBoolean), Boolean)
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>Set the value of a field in focus list or symbol database</summary>
    ''' <param name="sField">Field name</param>
    ''' <param name="vValue">Value</param>
    Public Sub SetField(ByVal sField As String, ByVal vValue As Object)
        ' Normalizes the value according to the field's name suffix, handles the *_TYPE cancel
        ' rule, and then writes to the focus list, the joined table and the database wherever each
        ' recordset's field list names the field. A failure inside is logged and reported through
        ' Report and is not rethrown.
        Dim sNativeInfo As String = String.Empty
        Dim sSearch As String
        Dim oValue As Object
        Dim sType As String
        Dim nCompression As Short
        Dim nPeriodicity As enuPeriodicity
        Dim nCancelValue As Integer

        Try
            Try
                ' The suffix tests search this pipe-wrapped upper-case name, so "_SIG" also
                ' matches a longer name that contains it, such as "|X_SIGNAL|".
                sSearch = "|" & UCase(sField) & "|"
                If InStr(sSearch, "_SIG") Then
                    ' Signal fields are stored after passing through MaskSignal with a second
                    ' argument of 0.
                    oValue = MaskSignal(CInt(vValue), 0)
                Else
                    oValue = vValue
                End If

                ' For fields containing _ADV, and for those containing _BARS below, a zero is
                ' stored as DBNull. ConvertNull later reads these back as the default for the
                ' column type.
                If InStr(sSearch, "_ADV") Then
                    If CInt(oValue) = 0 Then
                        oValue = DBNull.Value
                    End If
                End If
                If InStr(sSearch, "_BARS") Then
                    If CInt(oValue) = 0 Then
                        oValue = DBNull.Value
                    End If
                End If

                ' For a *_TYPE field, the matching signal field name is rebuilt from the
                ' periodicity prefix plus "SIG". If that signal currently holds -10 and the new
                ' value is nonzero, the signal is rewritten: a value of 1 gives -7, a value of -1
                ' gives -8, and any other nonzero value writes -10 back. The signal is written to
                ' the focus list and the database before the type field itself is stored.
                If InStr(sSearch, "_TYPE") Then
                    CPeriod.DeductPrefix(sField, nPeriodicity, nCompression, sType)
                    sType = UCase(CPeriod.FieldPrefix(nPeriodicity, nCompression)) & "SIG"
                    nCancelValue = GetFieldInteger(sType)
                    If (nCancelValue = -10) And vValue Then
                        Select Case CInt(vValue)
                            Case 1
                                nCancelValue = -7
                            Case -1
                                nCancelValue = -8
                        End Select

                        If InFocusList() Then
                            If InStr(msFocusListFields, sType) <> 0 Then
                                If mbEditing Then
                                    mrsFocusList.Fields(sType).Value = nCancelValue
                                Else
                                    mrsFocusList.Edit()
                                    mrsFocusList.Fields(sType).Value = nCancelValue
                                    mrsFocusList.Update()
                                End If
                            End If
                        End If

                        SetDBField(sType, nCancelValue)
                    End If
                End If

                ' Memo and long-binary columns take non-null values through AppendChunk, while
                ' null or Nothing values are assigned directly. The same rule applies to the
                ' joined table below and in SetDBField.
                If mbInFocusList And (Not (mrsFocusList Is Nothing)) Then
                    If InStr(msFocusListFields, sSearch) Then
                        If Not mbEditing Then mrsFocusList.Edit()
                        If (mrsFocusList.Fields(sField).Type = dao.DataTypeEnum.dbLongBinary) Or (mrsFocusList.Fields(sField).Type = dao.DataTypeEnum.dbMemo) Then
                            If oValue Is Nothing OrElse oValue Is DBNull.Value Then
                                mrsFocusList.Fields(sField).Value = oValue
                            Else
                                mrsFocusList.Fields(sField).AppendChunk(oValue)
                            End If
                        Else
                            mrsFocusList.Fields(sField).Value = oValue
                        End If
                        If Not mbEditing Then mrsFocusList.Update()
                    End If
                End If

                If mbInJoined And (Not (mrsJoined Is Nothing)) Then
                    If InStr(msJoinedFields, sSearch) Then
                        If Not mbEditing Then mrsJoined.Edit()
                        If (mrsJoined.Fields(sField).Type = dao.DataTypeEnum.dbLongBinary) Or (mrsJoined.Fields(sField).Type = dao.DataTypeEnum.dbMemo) Then
                            If oValue Is Nothing OrElse oValue Is DBNull.Value Then
                                mrsJoined.Fields(sField).Value = oValue
                            Else
                                mrsJoined.Fields(sField).AppendChunk(oValue)
                            End If
                        Else
                            mrsJoined.Fields(sField).Value = oValue
                        End If
                        If Not mbEditing Then mrsJoined.Update()
                    End If
                End If

                ' The database write is always attempted. SetDBField checks mbInDatabase and its
                ' own field list itself.
                Call SetDBField(sField, oValue)
            Catch ex As Exception
                Log(msSymbol & ": " & ex.Message)
                Report("Problem encountered setting value for field = " & sField & vbCrLf & _
                       "with value = " & CStr(ScreenForNull(vValue, "<NULL>")))
            End Try
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    ''' <summary>Gets the value of a field in the database (ignores focus list)</summary>
    ''' <param name="sField">Field name</param>
    ''' <returns>Value of desired field</returns>
    Public Function GetDBFieldDate(ByVal sField As String) As Date
        ' Reads the symbol database, joined and paths recordsets only. Unlike GetFieldDate, it
        ' never consults the focus list.
        Dim sNativeInfo As String = String.Empty
        Try
            GetDBFieldDate = DirectCast(GetDBField(sField, dao.DataTypeEnum.dbDate), Date)
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    Public Function GetDBFieldString(ByVal sField As String) As String
        Dim sNativeInfo As String = String.Empty
        Try
            GetDBFieldString = DirectCast(GetDBField(sField, dao.DataTypeEnum.dbText), String)
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    Public Function GetDBFieldShort(ByVal sField As String) As Short
        Dim sNativeInfo As String = String.Empty
        Try
            GetDBFieldShort = GetDBField(sField, dao.DataTypeEnum.dbInteger)
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    Public Function GetDBFieldInteger(ByVal sField As String) As Integer
        Dim sNativeInfo As String = String.Empty
        Try
            GetDBFieldInteger = GetDBField(sField, dao.DataTypeEnum.dbLong)
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    Public Function GetDBFieldSingle(ByVal sField As String) As Single
        Dim sNativeInfo As String = String.Empty
        Try
            GetDBFieldSingle = GetDBField(sField, dao.DataTypeEnum.dbInteger)
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    Public Function GetDBFieldDouble(ByVal sField As String) As Double
        Dim sNativeInfo As String = String.Empty
        Try
            GetDBFieldDouble = GetDBField(sField, dao.DataTypeEnum.dbInteger)
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    Public Function GetDBFieldBoolean(ByVal sField As String) As Boolean
        Dim sNativeInfo As String = String.Empty
        Try
            GetDBFieldBoolean = DirectCast(GetDBField(sField, dao.DataTypeEnum.dbBoolean), Boolean)
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>Set the value of a field in the symbol database only</summary>
    ''' <param name="sField">Field name</param>
    ''' <param name="vValue">Value</param>
    Public Sub SetDBField(ByVal sField As String, ByVal vValue As Object)
        ' Writes only when the symbol is in the database and the field is in msDatabaseFields. In
        ' every other case it silently does nothing. Failures are logged and reported with
        ' Err.Description, and are not rethrown.
        Dim sNativeInfo As String = String.Empty
        Try
            Dim sSearch As String

            sSearch = "|" & UCase(sField) & "|"
            Try
                If mbInDatabase Then
                    If InStr(msDatabaseFields, sSearch) Then
                        If Not mbEditing Then mrsDatabase.Edit()
                        If (mrsDatabase.Fields(sField).Type = dao.DataTypeEnum.dbLongBinary) Or (mrsDatabase.Fields(sField).Type = dao.DataTypeEnum.dbMemo) Then
                            If vValue Is Nothing OrElse vValue Is DBNull.Value Then
                                mrsDatabase.Fields(sField).Value = vValue
                            Else
                                mrsDatabase.Fields(sField).AppendChunk(vValue)
                            End If
                        Else
                            mrsDatabase.Fields(sField).Value = vValue
                        End If
                        If Not mbEditing Then mrsDatabase.Update()
                    End If
                End If
            Catch ex As Exception
                Log(msSymbol & ": " & ex.Message)
                Report("Problem encountered setting value for field = " & sField & vbCrLf & _
                       "with value = " & CStr(ScreenForNull(vValue, "<NULL>")) & _
                       vbCrLf & "Error: " & Err.Description)
            End Try
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    ''' <summary>Copy outstanding fields to focus list and symbols database</summary>
    Public Sub CopyFields()
        ' Runs only when the symbol is in the focus list. Each focus-list field is paired with the
        ' first of the database, joined or paths recordsets that lists it, in that order of
        ' priority, and both recordsets go to DAOCopyField. Outside an update batch, the focus
        ' list is put in edit mode around the loop and committed once.
        Dim sNativeInfo As String = String.Empty
        Dim f As dao.Field
        Dim sSearch As String
        Dim sField As String

        Try
            If InFocusList Then
                If Not mbEditing Then mrsFocusList.Edit()

                For Each f In mrsFocusList.Fields
                    sField = UCase(f.Name)
                    sSearch = "|" & UCase(f.Name) & "|"
                    If InDatabase And (InStr(msDatabaseFields, sSearch) <> 0) Then
                        DAOCopyField(mrsFocusList, mrsDatabase, sField, sField)
                    ElseIf InJoined And (InStr(msJoinedFields, sSearch) <> 0) Then
                        DAOCopyField(mrsFocusList, mrsJoined, sField, sField)
                    ElseIf InPaths() And (InStr(msPathsFields, sSearch) <> 0) Then
                        DAOCopyField(mrsFocusList, mrsPaths, sField, sField)
                    End If
                Next

                If Not mbEditing Then mrsFocusList.Update()
            End If
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    ''' <summary>Checks to see if field name is valid</summary>
    ''' <param name="sField">Field name</param>
    ''' <returns>True/False</returns>
    Public Function IsField(ByVal sField As String) As Boolean
        ' Checks the focus list, database, joined and paths field lists in that order, and only
        ' those whose presence flag is True. It stops at the first match. The confirm list is
        ' never checked.
        Dim sNativeInfo As String = String.Empty
        Try
            Dim sSearch As String

            Dim i As Integer

            IsField = False

            sSearch = "|" & UCase(sField) & "|"

            If mbInFocusList Then
                IsField = Not (InStr(msFocusListFields, sSearch) = 0)
            End If
            If IsField Then Exit Function

            If mbInDatabase Then
                IsField = Not (InStr(msDatabaseFields, sSearch) = 0)
            End If
            If IsField Then Exit Function

            If mbInJoined Then
                IsField = Not (InStr(msJoinedFields, sSearch) = 0)
            End If
            If IsField Then Exit Function

            If mbInPaths Then
                IsField = Not (InStr(msPathsFields, sSearch) = 0)
            End If
            If IsField Then Exit Function
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>Returns the price factor and margin</summary>
    ''' <param name="fPriceFactor">Price factor of symbol</param>
    ''' <param name="fMargin">Margin</param>
    ''' <param name="fTypicalPrice">Typical price</param>
    Public Sub GetPriceFactorAndMargin(ByRef fPriceFactor As Double, ByRef fMargin As Double, ByRef fTypicalPrice As Double)
        ' Reads straight from the database record. For futures, a zero PFactor becomes 1. For
        ' forex, the price factor comes from LotSize, and a zero lot size becomes 100000. For
        ' FutureSpread, CustomGroup, Option and any other type, the ByRef arguments are left as
        ' the caller passed them.
        Dim sNativeInfo As String = String.Empty
        Try
            Select Case mnSymbolType
                Case enuSymbolType.FuturesRT
                    fPriceFactor = GetDBFieldDouble("PFactor")
                    fMargin = GetDBFieldDouble("Margin")
                    If fPriceFactor = 0 Then fPriceFactor = 1
                    fTypicalPrice = GetDBFieldDouble("Typical")
                Case enuSymbolType.Forex
                    fPriceFactor = GetDBFieldDouble("LotSize")
                    If fPriceFactor = 0 Then fPriceFactor = 100000
                    fMargin = GetDBFieldDouble("Margin")
                    fTypicalPrice = GetDBFieldDouble("Typical")
                Case enuSymbolType.FutureSpread, enuSymbolType.CustomGroup, enuSymbolType.Option
            End Select
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    ''' <summary>Updates the price factor based on the dynamic nature of the typical column</summary>
    ''' <param name="dPriceFactor">Original price factor</param>
    ''' <param name="dTypicalPrice">Typical price based on last year's average close</param>
    ''' <param name="fClose">Current close</param>
    ''' <returns>New price factor</returns>
    ''' <remarks>Because the typical column in the Futures database is actually the average daily close over the last year, the price factor
    ''' needs to be dynamic. This function will factor in the ratio of the typical to the current close (fClose) and if the ratio exceeds a factor
    ''' of 2.0, then the price factor will be multiplied or divided by 10 and the typical value will be considered again. This situation will only come into play
    ''' if we are operating with typical years out of date. If we are operating with a full typical column update at each database update then it is likely
    ''' that the ratio will not exceed the factor of 2.0 even once the price factor is changed.</remarks>
    Public Function UpdatePriceFactorByTypical(ByVal dPriceFactor As Double, ByVal dTypicalPrice As Double, ByVal fClose As Single) As Double
        ' Moves the price factor by the power of ten nearest to the ratio typical/close. The
        ' base-10 log of that ratio has to pass ±0.5, which is a ratio of about 3.16, before
        ' anything changes. For example, typical 1500 and close 15 give a ratio of 100 and log 2,
        ' so the factor is 10^Int(2.5) = 100. Typical 10 and close 1000 give a factor of 0.01. A
        ' ratio of 2.5 (log 0.40) leaves the factor unchanged.
        Dim sNativeInfo As String = String.Empty
        Try
            UpdatePriceFactorByTypical = dPriceFactor

            ' A non-positive typical price or close, or a zero factor, returns the factor
            ' unchanged. This also keeps Math.Log away from zero and negative arguments.
            If dTypicalPrice <= 0 Or fClose <= 0 Or dPriceFactor = 0 Then Exit Function

            Dim dRatioLn As Double, dFactor As Double

            dRatioLn = Math.Log(dTypicalPrice / fClose) / Math.Log(10)

            If dRatioLn > 0.5 Then
                ' Int(x + 0.5) rounds the positive log to the nearest whole exponent, with halves
                ' rounding up. The negative branch does the same on the absolute value and then
                ' negates it.
                dFactor = 10 ^ Int(dRatioLn + 0.5)
            ElseIf dRatioLn < -0.5 Then
                dFactor = 10 ^ -Int(Math.Abs(dRatioLn) + 0.5)
            Else
                dFactor = 1
            End If

            UpdatePriceFactorByTypical = dPriceFactor * dFactor
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>Begin updating symbol info</summary>
    Public Sub BeginUpdate()
        ' Puts each recordset the symbol is in into edit mode, in the order focus list, confirm
        ' list, database, and sets mbEditing. The joined recordset is not put into edit mode here.
        ' nAt records the last step reached: if Edit throws, the step number is logged and the
        ' error is rethrown as a CException.
        Dim sNativeInfo As String = String.Empty
        Dim nAt As Short

        Try
            Try
                nAt = 1

                If InFocusList Then
                    nAt = 2
                    mrsFocusList.Edit()
                    mbEditing = True
                End If

                nAt = 3

                If InConfirmList Then
                    nAt = 4
                    mrsConfirmList.Edit()
                    mbEditing = True
                End If

                nAt = 5

                If InDatabase Then
                    nAt = 6
                    mrsDatabase.Edit()
                    mbEditing = True
                End If
            Catch ex As Exception
                Log("BeginUpdate: Label=" & nAt)
                Throw New CException(ex.Message, ex)
            End Try
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    ''' <summary>End updating symbol info</summary>
    Public Sub EndUpdate()
        ' Does nothing outside a batch. Each recordset still in edit mode is committed. A
        ' committed focus-list row is also announced through frmFocusListRefreshRow, using Country
        ' and Exchange, which fall back to defaults when blank. mbEditing is cleared only after
        ' every Update succeeds, so a failing Update leaves the batch open.
        Dim sNativeInfo As String = String.Empty
        Try
            If Not mbEditing Then Exit Sub

            If InFocusList Then
                If mrsFocusList.EditMode Then
                    mrsFocusList.Update()
                    'Focus list update will be seen by data process
                    goOTProcessCallback.frmFocusListRefreshRow(msSymbol, CStr(Country), CStr(Exchange), mnSymbolType)
                End If
            End If

            If InConfirmList Then
                If mrsConfirmList.EditMode Then mrsConfirmList.Update()
            End If

            If InDatabase Then
                If mrsDatabase.EditMode Then mrsDatabase.Update()
            End If

            mbEditing = False
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    ''' <summary>Converts a null to known value, given its data type and returns it</summary>
    ''' <returns>Converted vaule</returns>
    ''' <param name="sField">Field name</param>
    ''' <param name="nFieldType">Field type (see dao.DataTypeEnum)</param>
    Private Function ConvertNull(ByVal rs As dao.Recordset, _
                                 ByVal sField As String, _
                                 ByVal nFieldType As dao.DataTypeEnum) As Object
        ' When a recordset is given, the caller's type is replaced by the column's real type from
        ' DataType, so the default for a null value matches the stored column. An empty recordset
        ' (BOF or EOF) also yields the default. Memo and long-binary values are read in full with
        ' GetChunk over FieldSize. Errors are logged with the step number and rethrown as a
        ' CException.
        Dim nAt As Short

        Try
            nAt = 1
            If rs Is Nothing Then
                ConvertNull = GetDefaultFieldValue(nFieldType)
                Exit Function
            End If

            nAt = 2
            nFieldType = DataType(rs, sField)

            nAt = 3
            If rs.BOF OrElse rs.EOF Then
                ConvertNull = GetDefaultFieldValue(nFieldType)
                Exit Function
            End If

            nAt = 4
            If rs.Fields(sField).Value IsNot System.DBNull.Value Then
                nAt = 5
                If (nFieldType = dao.DataTypeEnum.dbLongBinary) Or (nFieldType = dao.DataTypeEnum.dbMemo) Then
                    ConvertNull = rs.Fields(sField).GetChunk(0, rs.Fields(sField).FieldSize)
                Else
                    ConvertNull = rs.Fields(sField).Value
                End If
            Else
                nAt = 6
                ConvertNull = GetDefaultFieldValue(nFieldType)
            End If

        Catch ex As Exception
            Log(CStr(rs Is Nothing) & " " & sField & " " & msSymbol & " " & nFieldType & " " & nAt)
            Throw New CException(ex.Message, ex)
        End Try

    End Function

    ''' <summary>
    ''' Inserts a minimal row holding the trimmed symbol and the default country, with the default
    ''' exchange in ExchangeName. Any failure, including an unopened table, returns False without
    ''' logging. Presence flags and cached fields are not refreshed.
    ''' </summary>
    Public Function AddSymbol(ByVal sSymbol As String) As Boolean
        Dim sNativeInfo As String = String.Empty
        Try
            Try
                mrsDatabase.AddNew()
                mrsDatabase.Fields("Symbol").Value = Trim(sSymbol)
                mrsDatabase.Fields("Country").Value = goTradePeriodMgr.DefaultCountry
                mrsDatabase.Fields("ExchangeName").Value = goTradePeriodMgr.DefaultExchange
                mrsDatabase.Update()
                AddSymbol = True
            Catch ex As Exception
                AddSymbol = False
            End Try
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' Closes the focus and confirm lists without the RemoveSymbolObjectReference call that
    ''' CloseRecordsets makes, and leaves their presence flags unchanged. AcquireFocusList
    ''' recomputes everything.
    ''' </summary>
    Public Sub ReleaseFocusList()
        Dim sNativeInfo As String = String.Empty
        Try
            If mrsFocusList IsNot Nothing Then
                mrsFocusList.Close()
                mrsFocusList = Nothing
            End If

            If mrsConfirmList IsNot Nothing Then
                mrsConfirmList.Close()
                mrsConfirmList = Nothing
            End If
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    ''' <summary>
    ''' Loads the current symbol again through SetSymbol, which closes and reopens every recordset
    ''' and recomputes the flags.
    ''' </summary>
    Public Sub AcquireFocusList()
        Dim sNativeInfo As String = String.Empty
        Try
            SetSymbol(msSymbol)
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    ''' <summary>Checks field types</summary>
    ''' <param name="rs">Recordset</param>
    ''' <param name="sField">Field name</param>
    ''' <param name="nType">Field enumerated type (see VTBase80)</param>
    ''' <returns>True if is a field of requested type</returns>
    Private Function CheckFieldType(ByVal rs As dao.Recordset, _
                                    ByVal sField As String, _
                                    ByVal nType As enuFieldType) As Boolean
        ' Maps the enumerated field type to the DAO column types it accepts. Integer accepts Byte,
        ' BigInt, Long and Integer. Number accepts Single, Double and Currency but no integer
        ' types. MemoText accepts dbBinary. Any other requested type raises
        ' ERROR_INVALID_FIELD_TYPE. rs.Fields(sField) fails for a missing column, so callers check
        ' the field lists first.
        Dim fld As dao.Field
        fld = rs.Fields(sField)
        Select Case nType
            Case enuFieldType.text
                CheckFieldType = (fld.Type = dao.DataTypeEnum.dbText) Or (fld.Type = dao.DataTypeEnum.dbMemo)
            Case enuFieldType.Date
                CheckFieldType = (fld.Type = dao.DataTypeEnum.dbDate)
            Case enuFieldType.Boolean
                CheckFieldType = (fld.Type = dao.DataTypeEnum.dbBoolean)
            Case enuFieldType.Integer
                CheckFieldType = (fld.Type = dao.DataTypeEnum.dbByte) Or (fld.Type = dao.DataTypeEnum.dbBigInt) Or (fld.Type = dao.DataTypeEnum.dbLong) Or (fld.Type = dao.DataTypeEnum.dbInteger)
            Case enuFieldType.Single
                CheckFieldType = (fld.Type = dao.DataTypeEnum.dbSingle)
            Case enuFieldType.Number
                CheckFieldType = (fld.Type = dao.DataTypeEnum.dbSingle) Or (fld.Type = dao.DataTypeEnum.dbDouble) Or (fld.Type = dao.DataTypeEnum.dbCurrency)
            Case enuFieldType.MemoText
                CheckFieldType = (fld.Type = dao.DataTypeEnum.dbBinary)
            Case Else
                Err.Raise(ERROR_INVALID_FIELD_TYPE, "CheckFieldType", "Invalid field type: " & nType)
        End Select
    End Function

    ''' <summary>
    ''' The first recordset whose flag is set and whose list names the field decides the result. A
    ''' type mismatch there returns False, even when a later recordset holds the field with the
    ''' right type. The confirm list is tried last, and only when bConfirm is True.
    ''' </summary>
    Private Function FieldExists(ByVal sField As String, ByVal nType As enuFieldType, ByVal bConfirm As Boolean) As Boolean
        Dim sSearch As String

        sSearch = "|" & UCase(sField) & "|"
        If mbInFocusList AndAlso (InStr(msFocusListFields, sSearch) <> 0) Then
            FieldExists = CheckFieldType(mrsFocusList, sField, nType)
        ElseIf mbInDatabase AndAlso (InStr(msDatabaseFields, sSearch) <> 0) Then
            FieldExists = CheckFieldType(mrsDatabase, sField, nType)
        ElseIf mbInJoined AndAlso (InStr(msJoinedFields, sSearch) <> 0) Then
            FieldExists = CheckFieldType(mrsJoined, sField, nType)
        ElseIf mbInPaths AndAlso (InStr(msPathsFields, sSearch) <> 0) Then
            FieldExists = CheckFieldType(mrsPaths, sField, nType)
        ElseIf (bConfirm And mbInConfirmList) AndAlso (InStr(msConfirmListFields, sSearch) <> 0) Then
            FieldExists = CheckFieldType(mrsConfirmList, sField, nType)
        Else
            FieldExists = False
        End If
    End Function

    ''' <summary>Initialize common fields pertaining to symbol</summary>
    Private Sub SetCommonFields()
        ' Resets every cached value to its default first, so a type with no rule below still
        ' reports a factor of 1, margin 0, currency rate 1 and leverage 1.
        msName = ""
        msCommodity = ""
        mdPriceFactor = 1
        mdMargin = 0
        mfTypicalPrice = 0
        mdPip = 0
        mdSpread = 0
        mdCurrencyRate = 1
        mdLeverage = 1
        mdFirstNoticeDate = #1/1/1970#
        msExchangeAll = msExchange
        Dim nSymbolTypeIgnored As enuSymbolType
        Dim rs As dao.Recordset
        Dim sIgnored As String
        ' Futures, future spreads and forex take their commodity from goWorld.FindSymbolEx. When
        ' that call returns False or leaves the commodity empty, forex uses the record's Commodity
        ' value or the symbol itself. The other two types take the first two characters of a
        ' four-character symbol ("ABCD" gives "AB") or the first character of a three-character
        ' one ("ABC" gives "A"). Other lengths leave the commodity empty.
        If (mnSymbolType = enuSymbolType.FuturesRT) Or (mnSymbolType = enuSymbolType.FutureSpread) Or (mnSymbolType = enuSymbolType.Forex) Then
            If Not goWorld.FindSymbolEx(msSymbol, msCommodity, msName, sIgnored, sIgnored, sIgnored, nSymbolTypeIgnored) Or Len(msCommodity) = 0 Then
                If (mnSymbolType = enuSymbolType.Forex) Then
                    If mbInDatabase Then
                        msCommodity = ScreenForNull(mrsDatabase.Fields("Commodity").Value, msSymbol)
                    Else
                        msCommodity = msSymbol
                    End If
                Else
                    If Len(msSymbol) = 4 Then
                        msCommodity = Mid(msSymbol, 1, 2)
                    ElseIf Len(msSymbol) = 3 Then
                        msCommodity = Mid(msSymbol, 1, 1)
                    End If
                End If
            End If
            ' Len serves as a Boolean here, so the Commodities query runs only for a non-empty
            ' commodity.
            If Len(msCommodity) Then
                Dim sSQL As String

                ' SQLFixup is applied to the commodity before it is embedded in the quoted
                ' literal.
                sSQL = "SELECT * FROM Commodities WHERE [Commodity] = '" & SQLFixup(msCommodity) & "'"
                rs = goGlobals.gdbSymbols.OpenRecordset(sSQL, dao.RecordsetTypeEnum.dbOpenDynaset)
                If Not rs.EOF Then
                    ' A null Name or BrokerRoute falls back to the exchange.
                    msName = ScreenForNull(rs.Fields("Name").Value, msExchange)
                    msBrokerRoute = ScreenForNull(rs.Fields("BrokerRoute").Value, msExchange)
                    If (mnSymbolType = enuSymbolType.Forex) Then
                        ' Forex always converts against "USD" and passes no futures recordset, so
                        ' SetCommonFieldsForex queries the Futures table itself when it needs a
                        ' close.
                        SetCommonFieldsForex(rs, Nothing, msCommodity, "USD")
                    Else
                        msCommodity = ScreenForNull(rs.Fields("Commodity").Value, "")
                        mdPriceFactor = ScreenForNull(rs.Fields("PFactor").Value, 0)
                        ' A zero or null PFactor becomes 1, matching GetPriceFactorAndMargin.
                        If mdPriceFactor = 0 Then mdPriceFactor = 1
                        mdMargin = ScreenForNull(rs.Fields("Margin").Value, 0)
                        mfTypicalPrice = ScreenForNull(rs.Fields("Typical").Value, 0)
                        mdTickSize = ScreenForNull(rs.Fields("TickSize").Value, 0)
                    End If
                    ' ExchangeAll is read only for US symbols, compared without regard to case.
                    ' Otherwise it keeps the exchange assigned at the start.
                    If StrComp(msCountry, "US", CompareMethod.Text) = 0 Then msExchangeAll = ScreenForNull(rs.Fields("ExchangeAll").Value, msExchange)
                End If
                rs.Close()
            End If

        ElseIf (mnSymbolType = enuSymbolType.Option) Then
            ' Options get a fixed price factor of 100 and keep every other default.
            mdPriceFactor = 100
        ElseIf mnSymbolType = enuSymbolType.Stock Then
            ' Stocks take their name and ExchangeAll from the open database record, and only for
            ' US symbols.
            If (mrsDatabase IsNot Nothing) AndAlso (StrComp(msCountry, "US", CompareMethod.Text) = 0) Then
                msName = ScreenForNull(mrsDatabase.Fields("Name").Value, msExchange)
                msExchangeAll = ScreenForNull(mrsDatabase.Fields("ExchangeAll").Value, msExchange)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Passes the current symbol as context to goOTProcessCallback.ResolveSymbolEx. On success it
    ''' returns a new CSymbol initialized through INSSymbol with the resolved values; otherwise it
    ''' returns Nothing. The caller owns the new object and its open recordsets.
    ''' </summary>
    Public Function QuerySymbol(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As INSSymbol
        Dim tResults As tSymbol
        Dim sNativeInfo As String = String.Empty

        Try
            Dim tSymbolCur As tSymbol
            tSymbolCur.sSymbol = msSymbol
            tSymbolCur.sCountry = msCountry
            tSymbolCur.sExchange = msExchange
            tSymbolCur.nSymbolType = mnSymbolType
            If Not goOTProcessCallback.ResolveSymbolEx(sSymbol, _
                                                         sCountry, _
                                                         sExchange, _
                                                         nSymbolType, _
                                                         tSymbolCur, _
                                                         tResults) Then
                Return Nothing
            End If

            Dim CSym As New CSymbol
            Dim INSSym As INSSymbol
            INSSym = CSym

            INSSym.Initialize(tResults.sSymbol, tResults.sCountry, tResults.sExchange, tResults.nSymbolType)

            Return INSSym
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' Reads directly from the confirm list through ConvertNull. A null value, or a confirm list
    ''' that is not open, yields the default date.
    ''' </summary>
    Private Function GetConfirmFieldDate(ByVal sField As String) As Date
        Dim sSearch As String

        sSearch = "|" & UCase(sField) & "|"
        GetConfirmFieldDate = DirectCast(ConvertNull(mrsConfirmList, sField, dao.DataTypeEnum.dbDate), Date)
    End Function

    ''' <summary>
    ''' Writes to the confirm list with the same memo and long-binary handling as SetField. It skips
    ''' Edit and Update while a batch is open. The confirm list has to be open.
    ''' </summary>
    Private Sub SetConfirmField(ByVal sField As String, ByVal vValue As Object)
        Dim sSearch As String

        sSearch = "|" & UCase(sField) & "|"
        If Not mbEditing Then mrsConfirmList.Edit()
        If (mrsConfirmList.Fields(sField).Type = dao.DataTypeEnum.dbLongBinary) Or (mrsConfirmList.Fields(sField).Type = dao.DataTypeEnum.dbMemo) Then
            If vValue Is Nothing OrElse vValue Is DBNull.Value Then
                mrsConfirmList.Fields(sField).Value = vValue
            Else
                mrsConfirmList.Fields(sField).AppendChunk(vValue)
            End If
        Else
            mrsConfirmList.Fields(sField).Value = vValue
        End If
        If Not mbEditing Then mrsConfirmList.Update()
    End Sub

    ''' <summary>
    ''' Loads forex constants from the Commodities row and then works out a rate into
    ''' sGlobalCurrency. The commodity code is read as six letters: a base in positions 1–3 and a
    ''' counter in positions 4–6. If the counter equals the global currency, the rate stays 1. If
    ''' the base equals it, the rate is the pair's own close, or its typical price when there is no
    ''' close. Otherwise the rate comes from a cross pair. A rate still at 0 is logged.
    ''' </summary>
    Private Sub SetCommonFieldsForex(ByVal rsCommodities As dao.Recordset, ByVal rsFutures As dao.Recordset, ByVal sCommodity As String, ByVal sGlobalCurrency As String)
        'These are "Forex Constants"
        mdMargin = ScreenForNull(rsCommodities.Fields("Margin").Value, 0)
        mfTypicalPrice = ScreenForNull(rsCommodities.Fields("Typical").Value, 0)
        mdPip = ScreenForNull(rsCommodities.Fields("Pip").Value, 0)
        mdPriceFactor = ScreenForNull(rsCommodities.Fields("LotSize").Value, 0)
        mdSpread = ScreenForNull(rsCommodities.Fields("Spread").Value, 0)
        mdLeverage = ScreenForNull(rsCommodities.Fields("Leverage").Value, 0)
        ' Tick size is taken to be the pip.
        mdTickSize = mdPip
        If mdPriceFactor = 0 Then mdPriceFactor = 100000 'default lot size of 100000
        If mdLeverage <= 0 Then mdLeverage = 100 'default to Leverage 1:100
        mdCurrencyRate = 1 '1:1 parity until a currency match determines otherwise
        mnCurrencyIndicator = enuGlobalCurrencyIndicator.neither
        Dim rs As dao.Recordset = rsFutures
        Dim bCloseRs As Boolean

        Dim sXRate As String
        Dim sCommodityCounter As String
        Dim sCommodityBase As String
        Dim sGlobalCurrencyCountry As String

        sCommodityCounter = sCommodity
        ' Codes shorter than six characters stop here with the rate at 1 and the indicator set to
        ' neither.
        If Len(sCommodityCounter) < 6 Then
            Exit Sub
        End If
        ' For example, "EURUSD" with global USD matches the counter here, so no conversion is
        ' needed.
        If StrComp(Mid(sCommodityCounter, 4, 3), sGlobalCurrency, CompareMethod.Text) = 0 Then
            'Currency match, no crossrate is necessary
            Exit Sub
        End If
        ' For example, "USDJPY" with global USD matches the base. The indicator becomes currency
        ' and the rate is the pair's own close.
        If StrComp(Mid(sCommodityCounter, 1, 3), sGlobalCurrency, CompareMethod.Text) = 0 Then
            'Commodity Base equals trading currency...
            mnCurrencyIndicator = enuGlobalCurrencyIndicator.currency
            ' A supplied futures recordset is used as is. Otherwise a read-only, forward-only
            ' query is opened here, and only a query opened here is closed again below.
            If rs Is Nothing Then
                'If a recordset was not passed in then get typical from futures which will be faster than commodities...
                Dim sSQL As String
                sSQL = "SELECT [Close] FROM Futures WHERE [Commodity] = '" & SQLFixup(sCommodity) & "'"
                rs = goGlobals.gdbSymbols.OpenRecordset(sSQL, dao.RecordsetTypeEnum.dbOpenForwardOnly, dao.RecordsetOptionEnum.dbReadOnly)
                bCloseRs = True
            End If
            If Not rs.EOF Then
                ' The close is narrowed to Single before rounding to 6 decimals, so the rate
                ' carries single precision.
                mdCurrencyRate = System.Math.Round(CSng(ScreenForNull(rs.Fields("Close").Value, 0)), 6)
            End If
            If bCloseRs Then rs.Close()
            ' With no close available, the typical price becomes the rate.
            If mdCurrencyRate = 0 Then mdCurrencyRate = System.Math.Round(mfTypicalPrice, 6)
        Else
            ' Rate 0 marks that a cross rate is needed below.
            mnCurrencyIndicator = enuGlobalCurrencyIndicator.neither
            mdCurrencyRate = 0
        End If
        If mdCurrencyRate = 0 Then
            'Find crossrate...
            'NOTE: need a crossrate to convert baserate result to global currency...
            sXRate = sGlobalCurrency & sCommodity.Substring(3, 3)
            Dim sTable As String
            Dim sCountry As String
            Dim sExchange As String
            Dim dblPFactor As Double
            Dim tpc As CRTData
            Dim sMainExchange As String
            Dim sExchangeAll As String

            Dim nSymbolType As enuSymbolType
            ' FindSymbolEx supplies the exchange, country, table and type that GetReferenceVT
            ' needs. The close price is read and the reference is freed right away.
            If goWorld.FindSymbolEx(sXRate, sMainExchange, sExchange, sCountry, sTable, sExchangeAll, nSymbolType) Then
                tpc = CType(goDataServer.GetReferenceVT(sXRate, _
                                                        sExchange, _
                                                        sCountry, _
                                                        sTable, _
                                                        sExchangeAll, _
                                                        nSymbolType, _
                                                        False, False, Nothing), CRTData)
                mdCurrencyRate = System.Math.Round(tpc.GetRTFieldDouble(enuField.ClosePrice), 6)
                goDataServer.FreeReference(tpc, Nothing)
            End If
            If mdCurrencyRate = 0 Then
                'Try the other way around...
                sXRate = sCommodity.Substring(3, 3) & sGlobalCurrency
                If goWorld.FindSymbolEx(sXRate, sMainExchange, sExchange, sCountry, sTable, sExchangeAll, nSymbolType) Then
                    tpc = CType(goDataServer.GetReferenceVT(sXRate, _
                                                            sExchange, _
                                                            sCountry, _
                                                            sTable, _
                                                            sExchangeAll, _
                                                            nSymbolType, _
                                                            False, False, Nothing), CRTData)
                    mdCurrencyRate = System.Math.Round(tpc.GetRTFieldDouble(enuField.ClosePrice), 6)
                    goDataServer.FreeReference(tpc, Nothing)
                    ' The numeric rate serves as a Boolean here, so a zero close is not inverted.
                    If mdCurrencyRate Then
                        mdCurrencyRate = System.Math.Round((1 / mdCurrencyRate), 6)
                    End If
                End If
                If mdCurrencyRate = 0 Then
                    ' As a last resort, SetExchangeRate reads stored closes and typical prices
                    ' from the database. It uses the cached msCommodity, which SetCommonFields
                    ' also passes in as sCommodity.
                    SetExchangeRate(goGlobals.gdbSymbols, Me.msCommodity, sGlobalCurrency)
                End If
            End If
        End If
        If mdCurrencyRate = 0 Then
            Log(msSymbol & ": Crossrate vs USD not found. No signals will be generated.")
        End If
    End Sub

    ''' <summary>
    ''' Maps a symbol type to its table. FuturesRT and Forex share Futures, and Spread and
    ''' FutureSpread share AllSpreads. Funds are split by first letter: A–L (case-insensitive) or an
    ''' empty symbol goes to Funds_AL, and anything else, including digits, goes to Funds_MZ. Any
    ''' other type raises an error, which the handler below may log.
    ''' </summary>
    Public Shared Function GetSymTable(ByVal sSymbol As String, ByVal nSymType As enuSymbolType) As String
        Dim sNativeInfo As String = String.Empty

        Try
            Select Case nSymType
                Case enuSymbolType.Stock
                    GetSymTable = "Stocks"
                Case enuSymbolType.IndustryGroup
                    GetSymTable = "Industries"
                Case enuSymbolType.CustomGroup
                    GetSymTable = "CustomGroups"
                Case enuSymbolType.Index
                    GetSymTable = "Indexes"
                Case enuSymbolType.Spread
                    GetSymTable = "AllSpreads"
                Case enuSymbolType.Commodity
                    GetSymTable = "Commodities"
                Case enuSymbolType.FuturesRT
                    GetSymTable = "Futures"
                Case enuSymbolType.Forex
                    GetSymTable = "Futures"
                Case enuSymbolType.FutureSpread
                    GetSymTable = "AllSpreads"
                Case enuSymbolType.Fund
                    If (sSymbol.Length = 0) OrElse _
                       ((Char.ToUpper(sSymbol.Chars(0)) >= "A"c) AndAlso (Char.ToUpper(sSymbol.Chars(0)) <= "L"c)) Then
                        GetSymTable = "Funds_AL"
                    Else
                        GetSymTable = "Funds_MZ"
                    End If
                Case enuSymbolType.Option
                    GetSymTable = "Options"
                Case Else
                    Err.Raise(vbObjectError, "GetSymTable", "Invalid symbol type.")
                    GetSymTable = ""

            End Select
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' Returns localized names through TL. A type without its own case here, Forex among them,
    ''' yields "Unknown (n)" with its numeric value.
    ''' </summary>
    Public Shared Function ConvertSymbolTypeToString(ByVal nSymbolType As enuSymbolType) As String
        Dim sNativeInfo As String = String.Empty
        Try
            Select Case nSymbolType
                Case enuSymbolType.Commodity : ConvertSymbolTypeToString = TL("Commodity")
                Case enuSymbolType.Fund : ConvertSymbolTypeToString = TL("Fund")
                Case enuSymbolType.FuturesRT : ConvertSymbolTypeToString = TL("Future")
                Case enuSymbolType.FutureSpread : ConvertSymbolTypeToString = TL("FutureSpread")
                Case enuSymbolType.IndustryGroup : ConvertSymbolTypeToString = TL("Group")
                Case enuSymbolType.Index : ConvertSymbolTypeToString = TL("Index")
                Case enuSymbolType.Invalid : ConvertSymbolTypeToString = TL("Invalid Symbol Type")
                Case enuSymbolType.Stock : ConvertSymbolTypeToString = TL("Stock")
                Case enuSymbolType.Spread : ConvertSymbolTypeToString = TL("StockSpread")
                Case enuSymbolType.Option : ConvertSymbolTypeToString = TL("Option")
                Case enuSymbolType.CustomGroup : ConvertSymbolTypeToString = TL("Composite")
                Case Else : ConvertSymbolTypeToString = "Unknown (" & nSymbolType & ")"
            End Select
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>Returns the date type of field</summary>
    ''' <param name="rs">Recordset name</param>
    ''' <param name="sField">Field name</param>
    ''' <returns>Field type (dao.DataTypeEnum)</returns>
    ''' <remarks>MS Access 97 is not strongly typed and therefore does not always return the YOUR DESIRED VALUE IF
    ''' THE POSTCONDITION IS DESIRED - i.e. a DBNull is returned if fields are blank (instead of "" or 0 being returned)</remarks>
    <CLSCompliant(False)> Public Function DataType(ByVal rs As dao.Recordset, ByVal sField As String) As dao.DataTypeEnum
        ' Scans the fields, comparing names without regard to case, and returns the first match's
        ' type. A missing field throws, and the thrown exception goes to the same native-exception
        ' filter.
        Dim sNativeInfo As String = String.Empty
        Try
            Dim fld As dao.Field
            For Each fld In rs.Fields
                If StrComp(fld.Name, sField, CompareMethod.Text) = 0 Then
                    DataType = CType(fld.Type, dao.DataTypeEnum)
                    Exit Function
                End If
            Next
            Throw New Exception("DataType:Field " & sField & " Not found in collection")
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

#Region " INSSymbol Interface Implementation "
    ''' <summary>
    ''' Returns at once if the identity is unchanged and a database record is open. Otherwise it
    ''' stores the identity, closes only the database recordset, and searches each configured
    ''' table's PrimaryKey for the exact symbol, country, exchange and type. The first match stays
    ''' open. The other recordsets and their flags are left as they were. Common fields are
    ''' recomputed from whatever was found.
    ''' </summary>
    Public Sub INSSymbol_Initialize(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) Implements INSSymbol.Initialize
        Dim sNativeInfo As String = String.Empty
        Try
            Dim bSameValues As Boolean
            Dim rs As dao.Recordset
            Dim i As Int32

            bSameValues = (msSymbol = sSymbol) And (msCountry = sCountry) And (msExchange = sExchange) And (mnSymbolType = nSymbolType)
            If bSameValues And (Not (mrsDatabase Is Nothing)) Then
                Exit Sub
            End If

            msSymbol = sSymbol
            msCountry = sCountry
            msExchange = sExchange
            mnSymbolType = nSymbolType
            mbInDatabase = False
            If mrsDatabase IsNot Nothing Then
                mrsDatabase.Close()
                mrsDatabase = Nothing
            End If

            ' Custom groups are never searched, so mbInDatabase stays False and SetCommonFields
            ' sets only its defaults.
            If nSymbolType <> enuSymbolType.CustomGroup Then
                For i = 0 To mnNumSymbolTypes - 1
                    mrsDatabase = goGlobals.gdbSymbols.OpenRecordset(masTables(i), dao.RecordsetTypeEnum.dbOpenTable)
                    mrsDatabase.Index = "PrimaryKey"
                    mrsDatabase.Seek("=", sSymbol, sCountry, sExchange, nSymbolType)
                    If Not mrsDatabase.NoMatch Then
                        mbInDatabase = True
                        Exit For
                    Else
                        mrsDatabase.Close()
                        mrsDatabase = Nothing
                    End If
                Next i
            End If

            SetCommonFields()
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    ''' <summary>
    ''' Delegates to QuerySymbol, so the result is a new, separately owned CSymbol or Nothing.
    ''' </summary>
    Private Function INSSymbol_GetSymbol(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As INSSymbol Implements INSSymbol.GetSymbol
        Dim CurSym As INSSymbol

        Dim nSymbolTypeT As enuSymbolType

        CurSym = QuerySymbol(sSymbol, sCountry, sExchange, nSymbolType)
        If CurSym Is Nothing Then
            Return Nothing
        End If
        Return CurSym

    End Function

    Private Function INSSymbol_GetConfirmSymbol(ByVal sSymbol As String _
                                               , ByVal sCountry As String _
                                               , ByVal sExchange As String _
                                               , ByVal nSymbolType As enuSymbolType _
                                               , ByRef tDPSymbol As tSymbol _
                                               , ByVal bAdd As Boolean _
                                              ) As INSSymbol Implements INSSymbol.GetConfirmSymbol

        ' these are informal types
        Dim tResults As tSymbol

        ' Not binds before AndAlso, so this gives up only when resolution fails and the resolved
        ' type is -1. A failed resolution with any other type carries on.
        If Not goOTProcessCallback.ResolveSymbolEx(sSymbol _
                                                   , sCountry _
                                                   , sExchange _
                                                   , nSymbolType _
                                                   , tDPSymbol _
                                                   , tResults) _
           AndAlso tResults.nSymbolType = -1 _
        Then
            Return Nothing
        End If

        ' Without bAdd no object is created, even for a resolved symbol.
        If Not bAdd Then ' Add Symbol to the formal system?
            Return Nothing ' nope
        End If
        If Trim(tResults.sSymbol) = "" Then Return Nothing

        Dim Result As INSSymbol
        Dim SymbolObj As New CSymbol

        Result = SymbolObj

        Result.Initialize(tResults.sSymbol, tResults.sCountry, tResults.sExchange, tResults.nSymbolType)

        ' A new object returns as soon as it is already in the confirm list or focus list.
        If SymbolObj.InConfirmList OrElse SymbolObj.InFocusList Then
            Return Result ' Symbol already in the formal set
        End If

        ' Otherwise Initialize runs again with identical values. If the first call found a record,
        ' this second call returns at once.
        Result.Initialize(tResults.sSymbol, _
                          tResults.sCountry, _
                          tResults.sExchange, _
                          tResults.nSymbolType)
        ' did not add it to the db, because there are things missing, return the
        ' resolved symbol information.
        Return Result

    End Function

    ''' <summary>
    ''' Closes the recordsets and ends any edit batch. Unlike Dispose, it does not suppress
    ''' finalization, and the cached identity stays in place.
    ''' </summary>
    Private Sub INSSymbol_Dispose() Implements INSSymbol.Dispose
        CloseRecordsets()
        mbEditing = False
    End Sub

    Private Sub INSSymbol_BeginUpdate() Implements INSSymbol.BeginUpdate
        BeginUpdate()
    End Sub

    Private Sub INSSymbol_EndUpdate() Implements INSSymbol.EndUpdate
        EndUpdate()
    End Sub

    ''' <summary>
    ''' This property and the read-only properties after it return cached fields only. Their values
    ''' come from the last SetCommonFields, INSSymbol_Initialize or interface setter call, not from
    ''' a fresh database read.
    ''' </summary>
    Private ReadOnly Property INSSymbol_Symbol() As String Implements INSSymbol.Symbol
        Get
            Return msSymbol
        End Get
    End Property

    Private ReadOnly Property INSSymbol_Name() As String Implements INSSymbol.Name
        Get
            Return msName
        End Get
    End Property

    Private ReadOnly Property INSSymbol_Country() As String Implements INSSymbol.Country
        Get
            Return msCountry
        End Get
    End Property

    Private ReadOnly Property INSSymbol_Exchange() As String Implements INSSymbol.Exchange
        Get
            Return msExchange
        End Get
    End Property

    Private ReadOnly Property INSSymbol_MainExchange() As String Implements INSSymbol.MainExchange
        Get
            Return msMainExchange
        End Get
    End Property

    Private ReadOnly Property INSSymbol_ExchangeAll() As String Implements INSSymbol.ExchangeAll
        Get
            Return msExchangeAll
        End Get
    End Property

    Private ReadOnly Property INSSymbol_BrokerRoute() As String Implements INSSymbol.BrokerRoute
        Get
            Return msBrokerRoute
        End Get
    End Property

    ''' <summary>
    ''' Delegates the focus-list check, and the optional add, to goOTProcessCallback, with an empty
    ''' third argument.
    ''' </summary>
    Private Function INSSymbol_SymbolExistsInFL _
                       (ByVal sSymbol As String _
                        , ByVal bAdd As Boolean _
                       ) _
                    As Boolean _
                    Implements INSSymbol.SymbolExistsInFL

        Return goOTProcessCallback.frmFocusListSymbolExists(sSymbol, bAdd, "")

    End Function

    Private ReadOnly Property INSSymbol_SymbolType() As enuSymbolType Implements INSSymbol.SymbolType
        Get
            Return mnSymbolType
        End Get
    End Property

    Private ReadOnly Property INSSymbol_TickSize() As Double Implements INSSymbol.TickSize
        Get
            Return mdTickSize
        End Get
    End Property

    Private ReadOnly Property INSSymbol_Commodity() As String Implements INSSymbol.Commodity
        Get
            Return msCommodity
        End Get
    End Property

    Private ReadOnly Property INSSymbol_Margin() As Double Implements INSSymbol.Margin
        Get
            Return mdMargin
        End Get
    End Property

    Private ReadOnly Property INSSymbol_PriceFactor() As Double Implements INSSymbol.PriceFactor
        Get
            Return mdPriceFactor
        End Get
    End Property

    Private ReadOnly Property INSSymbol_TypicalPrice() As Single Implements INSSymbol.TypicalPrice
        Get
            Return mfTypicalPrice
        End Get
    End Property

    Private ReadOnly Property INSSymbol_FirstNoticeDate() As Date Implements INSSymbol.FirstNoticeDate
        Get
            Return mdFirstNoticeDate
        End Get
    End Property

    Private ReadOnly Property INSSymbol_Pip() As Double Implements INSSymbol.Pip
        Get
            Return mdPip
        End Get
    End Property

    Private ReadOnly Property INSSymbol_Spread() As Double Implements INSSymbol.Spread
        Get
            Return mdSpread
        End Get
    End Property

    Private ReadOnly Property INSSymbol_CurrencyRate() As Double Implements INSSymbol.CurrencyRate
        Get
            Return mdCurrencyRate
        End Get
    End Property

    Private ReadOnly Property INSSymbol_Leverage() As Double Implements INSSymbol.Leverage
        Get
            Return mdLeverage
        End Get
    End Property

    Private ReadOnly Property INSSymbol_GlobalCurrencyIndicator() As enuGlobalCurrencyIndicator Implements INSSymbol.GlobalCurrencyIndicator
        Get
            Return mnCurrencyIndicator
        End Get
    End Property

    ''' <summary>
    ''' Never considers the confirm list, because bConfirm is passed as False.
    ''' </summary>
    Private Function INSSymbol_FieldExists(ByVal sField As String, ByVal nType As enuFieldType) As Boolean Implements INSSymbol.FieldExists
        Return FieldExists(sField, nType, False)
    End Function

    ''' <summary>
    ''' Logs the object's identity and presence flags and raises ERROR_FIELD_NOT_FOUND when no
    ''' recordset holds the field as text or memo. Otherwise it reads through GetFieldString, which
    ''' prefers the focus list.
    ''' </summary>
    Private Function INSSymbol_GetString(ByVal sField As String) As String Implements INSSymbol.GetString
        If Not FieldExists(sField, enuFieldType.text, False) Then
            Log("INSSymbol_GetString: " & msSymbol & ", " & msCountry & ", " & msExchange & ", " & mnSymbolType & ", " & mbInFocusList & ", " & mbInDatabase & ", " & mbInJoined & ", " & mbInPaths & ").")
            Err.Raise(ERROR_FIELD_NOT_FOUND, "GetFieldString", "Field " & sField & " not found in the database.")
        End If
        INSSymbol_GetString = GetFieldString(sField)
    End Function

    ''' <summary>
    ''' Only "COMMODITY" is recognized, matched without regard to case. It changes the cached value
    ''' only and never writes a recordset. Other field names are ignored.
    ''' </summary>
    Private Sub INSSymbol_SetString(ByVal sField As String, ByVal sValue As String) Implements INSSymbol.SetString
        Dim sFieldName As String

        sFieldName = sField.ToUpper
        If sFieldName = "COMMODITY" Then
            msCommodity = sValue
        End If
    End Sub

    Private Function INSSymbol_GetLong(ByVal sField As String) As Integer Implements INSSymbol.GetLong
        If Not FieldExists(sField, enuFieldType.Integer, False) Then
            Log("INSSymbol_GetInteger: " & msSymbol & ", " & msCountry & ", " & msExchange & ", " & mnSymbolType & ", " & mbInFocusList & ", " & mbInDatabase & ", " & mbInJoined & ", " & mbInPaths & ").")
            Err.Raise(ERROR_FIELD_NOT_FOUND, "GetFieldInteger", "Field " & sField & " not found in the database.")
        End If
        INSSymbol_GetLong = GetFieldInteger(sField)
    End Function

    ''' <summary>
    ''' For a missing field, this raises only when the symbol is in the database. Otherwise the call
    ''' is logged and silently does nothing. A field that exists goes through SetField.
    ''' </summary>
    Private Sub INSSymbol_SetLong(ByVal sField As String, ByVal lValue As Integer) Implements INSSymbol.SetLong
        If Not FieldExists(sField, enuFieldType.Integer, False) Then
            Log("INSSymbol_SetInteger: " & msSymbol & ", " & msCountry & ", " & msExchange & ", " & mnSymbolType & ", " & mbInFocusList & ", " & mbInDatabase & ", " & mbInJoined & ", " & mbInPaths & ").")
            If mbInDatabase Then
                Err.Raise(ERROR_FIELD_NOT_FOUND, "SetFieldInteger", "Field " & sField & " not found in the database.")
            End If
        Else
            SetField(sField, lValue)
        End If
    End Sub

    Private Function INSSymbol_GetDouble(ByVal sField As String) As Double Implements INSSymbol.GetDouble
        If Not FieldExists(sField, enuFieldType.Number, False) Then
            Log("INSSymbol_GetDouble: " & msSymbol & ", " & msCountry & ", " & msExchange & ", " & mnSymbolType & ", " & mbInFocusList & ", " & mbInDatabase & ", " & mbInJoined & ", " & mbInPaths & ").")
            Err.Raise(ERROR_FIELD_NOT_FOUND, "GetFieldDouble", "Field " & sField & " not found in the database.")
        End If
        INSSymbol_GetDouble = GetFieldDouble(sField)
    End Function

    ''' <summary>
    ''' Updates cached values only: MARGIN, PRICEFACTOR and TYPICALPRICE, matched without regard to
    ''' case. The typical price is narrowed to Single. Other names are ignored.
    ''' </summary>
    Private Sub INSSymbol_SetDouble(ByVal sField As String, ByVal dValue As Double) Implements INSSymbol.SetDouble
        Dim sFieldName As String

        sFieldName = sField.ToUpper
        If sFieldName = "MARGIN" Then
            mdMargin = dValue
        ElseIf sFieldName = "PRICEFACTOR" Then
            mdPriceFactor = dValue
        ElseIf sFieldName = "TYPICALPRICE" Then
            mfTypicalPrice = dValue
        End If

    End Sub

    ''' <summary>
    ''' When bConfirm is set and the symbol is not in the focus list, the date is read from the
    ''' confirm list. Otherwise the usual focus-list-then-database lookup applies.
    ''' </summary>
    Private Function INSSymbol_GetDate(ByVal sField As String, ByVal bConfirm As Boolean) As Date Implements INSSymbol.GetDate
        If Not FieldExists(sField, enuFieldType.Date, bConfirm) Then
            Log("INSSymbol_GetDate: " & msSymbol & ", " & msCountry & ", " & msExchange & ", " & mnSymbolType & ", " & mbInFocusList & ", " & mbInDatabase & ", " & mbInJoined & ", " & mbInPaths & ").")
            Err.Raise(ERROR_FIELD_NOT_FOUND, "GetFieldDate", "Field " & sField & " not found in the database.")
        End If
        If mbInFocusList Or Not bConfirm Then
            INSSymbol_GetDate = GetFieldDate(sField)
        Else
            INSSymbol_GetDate = GetConfirmFieldDate(sField)
        End If
    End Function

    ''' <summary>
    ''' A field that exists is written through SetField when the symbol is in the focus list, or to
    ''' the confirm list when bConfirm is set and the symbol is in it. Any other case writes
    ''' nothing. A missing field raises only when the symbol is in the database.
    ''' </summary>
    Private Sub INSSymbol_SetDate(ByVal sField As String, ByVal bConfirm As Boolean, ByVal dValue As Date) Implements INSSymbol.SetDate
        If Not FieldExists(sField, enuFieldType.Date, bConfirm) Then
            Log("INSSymbol_SetDate: " & msSymbol & ", " & msCountry & ", " & msExchange & ", " & mnSymbolType & ", " & mbInFocusList & ", " & mbInDatabase & ", " & mbInJoined & ", " & mbInPaths & ").")
            If mbInDatabase Then
                Err.Raise(ERROR_FIELD_NOT_FOUND, "SetFieldDate", "Field " & sField & " not found in the database.")
            End If
        Else
            If mbInFocusList Then
                SetField(sField, dValue)
            ElseIf bConfirm And mbInConfirmList Then
                SetConfirmField(sField, dValue)
            End If
        End If
    End Sub

    Private Function INSSymbol_GetBoolean(ByVal sField As String) As Boolean Implements INSSymbol.GetBoolean
        If Not FieldExists(sField, enuFieldType.Boolean, False) Then
            Log("INSSymbol_GetBoolean: " & msSymbol & ", " & msCountry & ", " & msExchange & ", " & mnSymbolType & ", " & mbInFocusList & ", " & mbInDatabase & ", " & mbInJoined & ", " & mbInPaths & ").")
            Err.Raise(ERROR_FIELD_NOT_FOUND, "GetFieldBoolean", "Field " & sField & " not found in the database.")
        End If
        INSSymbol_GetBoolean = GetFieldBoolean(sField)
    End Function

    ''' <summary>
    ''' Same rule as SetLong: a missing field raises only when the symbol is in the database.
    ''' Otherwise the value goes through SetField.
    ''' </summary>
    Private Sub INSSymbol_SetBoolean(ByVal sField As String, ByVal bValue As Boolean) Implements INSSymbol.SetBoolean
        If Not FieldExists(sField, enuFieldType.Boolean, False) Then
            Log("INSSymbol_SetBoolean: " & msSymbol & ", " & msCountry & ", " & msExchange & ", " & mnSymbolType & ", " & mbInFocusList & ", " & mbInDatabase & ", " & mbInJoined & ", " & mbInPaths & ").")
            If mbInDatabase Then
                Err.Raise(ERROR_FIELD_NOT_FOUND, "SetFieldBoolean", "Field " & sField & " not found in the database.")
            End If
        Else
            SetField(sField, bValue)
        End If
    End Sub
#End Region '   INSSymbol Interface Implementation

    ''' <summary>
    ''' The setter compares without regard to case, so "abc" after "ABC" does not reload. A preset
    ''' type then stays pending.
    ''' </summary>
    Public Property Symbol() As String
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Symbol = msSymbol
            Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal sSymbol As String)
            If StrComp(sSymbol, msSymbol, CompareMethod.Text) <> 0 Then SetSymbol(sSymbol)
        End Set
    End Property

    ''' <summary>
    ''' A blank country falls back to goTradePeriodMgr.DefaultCountry. The Exchange property applies
    ''' the same rule with the default exchange.
    ''' </summary>
    Public ReadOnly Property Country() As String
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                If msCountry = "" Then
                    Country = goTradePeriodMgr.DefaultCountry
                Else
                    Country = msCountry
                End If
            Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    Public ReadOnly Property Exchange() As String
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                If msExchange = "" Then
                    Exchange = goTradePeriodMgr.DefaultExchange
                Else
                    Exchange = msExchange
                End If
            Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Setting the type marks it as preset, and the next SetSymbol uses and clears that mark.
    ''' </summary>
    Public Property SymType() As enuSymbolType
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                SymType = mnSymbolType
            Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal nType As enuSymbolType) 'This should be set through symbol code
            mnSymbolType = nType
            mbTypeSet = True
        End Set
    End Property

    ''' <summary>
    ''' This property and the other In* properties expose the presence flags that the last load or
    ''' seek set.
    ''' </summary>
    Public ReadOnly Property InFocusList() As Boolean
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                InFocusList = mbInFocusList
            Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    Public ReadOnly Property InConfirmList() As Boolean
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                InConfirmList = mbInConfirmList
            Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    Public ReadOnly Property InDatabase() As Boolean
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                InDatabase = mbInDatabase
            Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    Public ReadOnly Property InJoined() As Boolean
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                InJoined = mbInJoined
            Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    Public ReadOnly Property InPaths() As Boolean
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                InPaths = mbInPaths
            Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    Public ReadOnly Property SymTable() As String
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                SymTable = msTable
            Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Exposes the live recordset. Callers share its current record, and it becomes invalid once
    ''' CloseRecordsets or INSSymbol_Initialize closes it.
    ''' </summary>
    Public ReadOnly Property rsDatabase() As dao.Recordset
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                rsDatabase = mrsDatabase
            Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    ''' <summary>Gets the value of a field in the focus list or symbol database. Fix up null value.</summary>
    ''' <param name="sField">Field name</param>
    ''' <param name="nFieldType">Field's data type</param>
    Public Function GetField(ByVal sField As String, ByVal nFieldType As dao.DataTypeEnum) As Object
        ' The focus list wins when it lists the field. Otherwise the value comes from GetDBField's
        ' database, joined and paths lookup.
        Dim sNativeInfo As String = String.Empty
        Try
            Dim sSearch As String

            sSearch = "|" & UCase(sField) & "|"
            If mbInFocusList AndAlso InStr(msFocusListFields, sSearch) <> 0 Then
                GetField = ConvertNull(mrsFocusList, sField, nFieldType)
                Exit Function
            End If

            GetField = GetDBField(sField, nFieldType)
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>Gets the value of a field in the symbol database and fix up null values.</summary>
    ''' <param name="sField">Field name</param>
    ''' <param name="nFieldType">Field's data type</param>
    Public Function GetDBField(ByVal sField As String, ByVal nFieldType As dao.DataTypeEnum) As Object
        ' Starts from the default for the requested type, so a field no recordset holds returns
        ' that default. "PATH" skips the database and joined tables. A database Commodity is
        ' trimmed. The paths recordset is consulted only when the symbol is in paths.
        Dim sNativeInfo As String = String.Empty
        Try
            GetDBField = GetDefaultFieldValue(nFieldType)
            Dim sSearch As String = "|" & UCase(sField) & "|"
            If sSearch <> "|PATH|" Then
                If InDatabase AndAlso InStr(msDatabaseFields, sSearch) <> 0 Then
                    GetDBField = ConvertNull(mrsDatabase, sField, nFieldType)
                    If StrComp(sField, "Commodity", CompareMethod.Text) = 0 Then
                        GetDBField = Trim(CStr(GetDBField))
                    End If
                    Exit Function
                End If
                If InJoined AndAlso InStr(msJoinedFields, sSearch) <> 0 Then
                    GetDBField = ConvertNull(mrsJoined, sField, nFieldType)
                    Exit Function
                End If
            End If
            If InPaths Then
                If InStr(msPathsFields, sSearch) <> 0 Then
                    GetDBField = ConvertNull(mrsPaths, sField, nFieldType)
                    If UCase(sField) = "PATH" Then
                        ' And evaluates both sides, so the index is always read. ConvertNull
                        ' replaces the passed text type with the index column's real type. A
                        ' non-empty path with a negative index is prefixed with SymbolDir.
                        If Not (CStr(GetDBField) = "") And CInt(ConvertNull(mrsPaths, "index", nFieldType)) < 0 Then
                            GetDBField = goGlobals.SymbolDir & CStr(GetDBField)
                        End If
                    End If
                End If
                Exit Function
            End If
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <returns>Gets default value for field given it's type.</returns>
    ''' <param name="nFieldType">Field's data type</param>
    Private Function GetDefaultFieldValue(ByVal nFieldType As dao.DataTypeEnum) As Object
        ' Supplies the value returned for null, empty-recordset or absent fields. Text types give
        ' "", date gives the OLE zero date, Single and Double give typed zeros, long binary gives
        ' Nothing, and every other type gives the Integer 0.
        Select Case nFieldType
            Case dao.DataTypeEnum.dbText, dao.DataTypeEnum.dbMemo, dao.DataTypeEnum.dbChar : GetDefaultFieldValue = ""
            Case dao.DataTypeEnum.dbDate : GetDefaultFieldValue = #12/30/1899#    'Date 0 corresponds to 30 December 1899
            Case dao.DataTypeEnum.dbSingle : GetDefaultFieldValue = 0.0F
            Case dao.DataTypeEnum.dbCurrency, dao.DataTypeEnum.dbDouble : GetDefaultFieldValue = 0.0
            Case dao.DataTypeEnum.dbLongBinary : GetDefaultFieldValue = Nothing
            Case dao.DataTypeEnum.dbBoolean : GetDefaultFieldValue = False
            Case dao.DataTypeEnum.dbByte, dao.DataTypeEnum.dbInteger, _
                 dao.DataTypeEnum.dbLong : GetDefaultFieldValue = 0
            Case Else : GetDefaultFieldValue = 0
        End Select
    End Function


    ''' <summary>Set a splitting spread's exchange rate if missing (Canadian symbols)</summary>
    ''' <param name="sCommodity">Commodity to set exchange rate of</param>
    Private Sub SetExchangeRate(ByVal dbSymbols As dao.Database, ByVal sCommodity As String, ByVal sGlobalCurrency As String)
        ' Tries four stored sources in turn and stops at the first nonzero rate. With global USD
        ' and "EURGBP", it tries the Futures close of "USDGBP", then the inverted close of
        ' "GBPUSD", then the Commodities typical price of "USDGBP", then the inverted typical
        ' price of "GBPUSD". Codes shorter than six characters leave the rate unchanged.
        Dim sSQL As String
        Dim rs As dao.Recordset
        Dim sXRate As String

        If Len(sCommodity) < 6 Then Exit Sub

        sXRate = sGlobalCurrency & sCommodity.Substring(3, 3)
        sSQL = "SELECT [Close] FROM [Futures] WHERE [Commodity]='" & SQLFixup(sXRate) & "'"
        rs = dbSymbols.OpenRecordset(sSQL, dao.RecordsetTypeEnum.dbOpenForwardOnly, dao.RecordsetOptionEnum.dbReadOnly)
        If Not rs.EOF Then
            mdCurrencyRate = System.Math.Round(CSng(ScreenForNull(rs.Fields("Close").Value, 0)), 6)
        End If
        ' The first query is closed before the second one is opened. When the first query gives a
        ' rate, its recordset is closed by the Close that follows this block.
        If mdCurrencyRate = 0 Then
            rs.Close()
            sXRate = sCommodity.Substring(3, 3) & sGlobalCurrency
            sSQL = "SELECT [Close] FROM [Futures] WHERE [Commodity]='" & SQLFixup(sXRate) & "'"
            rs = dbSymbols.OpenRecordset(sSQL, dao.RecordsetTypeEnum.dbOpenForwardOnly, dao.RecordsetOptionEnum.dbReadOnly)
            If Not rs.EOF Then
                mdCurrencyRate = System.Math.Round(CSng(ScreenForNull(rs.Fields("Close").Value, 0)), 6)
                If mdCurrencyRate <> 0 Then
                    ' A stored close of 1.25 for the reversed pair becomes 1 / 1.25 = 0.8.
                    mdCurrencyRate = System.Math.Round((1 / mdCurrencyRate), 6)
                End If
            Else
                mdCurrencyRate = 0
            End If
        End If
        rs.Close()
        'No following data!!!
        If mdCurrencyRate = 0 Then
            ' When no close was found, the Commodities typical prices are tried with the same pair
            ' order and the same inversion rule.
            sXRate = sGlobalCurrency & sCommodity.Substring(3, 3)
            sSQL = "SELECT [Typical] FROM [Commodities] WHERE [Commodity]='" & SQLFixup(sXRate) & "'"
            rs = dbSymbols.OpenRecordset(sSQL, dao.RecordsetTypeEnum.dbOpenForwardOnly, dao.RecordsetOptionEnum.dbReadOnly)
            If Not rs.EOF Then
                mdCurrencyRate = System.Math.Round(CSng(ScreenForNull(rs.Fields("Typical").Value, 0)), 6)
            End If
            If mdCurrencyRate = 0 Then
                rs.Close()
                sXRate = sCommodity.Substring(3, 3) & sGlobalCurrency
                sSQL = "SELECT [Typical] FROM [Commodities] WHERE [Commodity]='" & SQLFixup(sXRate) & "'"
                rs = dbSymbols.OpenRecordset(sSQL, dao.RecordsetTypeEnum.dbOpenForwardOnly, dao.RecordsetOptionEnum.dbReadOnly)
                If Not rs.EOF Then
                    mdCurrencyRate = System.Math.Round(CSng(ScreenForNull(rs.Fields("Typical").Value, 0)), 6)
                    If mdCurrencyRate <> 0 Then
                        mdCurrencyRate = System.Math.Round((1 / mdCurrencyRate), 6)
                    End If
                End If
            End If
            rs.Close()
        End If
    End Sub
End Class
