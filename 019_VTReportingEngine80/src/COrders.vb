' Stores each symbol's strategy orders as one serialized binary row in a per-strategy table of the
' results database, and computes trade statistics over an in-memory cache of those rows.
' Initialize, InitializeDB or ChangeOrdersTable select the table; InitializeDB also links a symbol
' filter table from the profile database, and the 8-argument Initialize fixes the symbol whose
' SymbolIndex keys SaveOrders. SaveOrders converts strategy orders into a COrderData, serializes
' it in chunks and upserts it, while LoadOrders or LoadOrdersForSymbol read rows back into
' maoOrderData. Each statistic clones that cache and passes it through symbol,
' back-test/forward-test or date, order-type and optional advisor filters before aggregating the
' surviving COrderRecord values. Database work uses the shared goDBResults and
' goGlobals.gdbProfile connections, and exceptions accepted by FilterNativeException are logged
' and swallowed, so the method returns its type's default.
Option Explicit On
Option Strict ON

Imports System.IO
Imports System.Runtime.InteropServices
Imports VTBase80
Imports VTDataStoreAPI80
Imports VTUtility80

''' <summary>
''' Exposed to COM through the ComClass attribute, whose three GUIDs are the class, interface and
''' events identifiers; COM clients registered against these values depend on them staying the same.
''' </summary>
<Microsoft.VisualBasic.ComClass("EAC047DC-4AE5-4094-84CA-3D3CA16A042D", "B47E9B67-73C8-455D-B5E7-DC03129AD6C6", "07453C40-051F-47BE-B8E4-6FA8B5F26CB8")> _
Public Class COrders
    'Private Variables
    Private Const SYMBOLS_FILTER_TABLE As String = "_SymbolsFilter"
    Private Const RESULTS_DB_EXT As String = ".otr"
    Private Const PROFILE_DB_EXT As String = ".vtp"
    Private Const RESULTS_FOLDER As String = "\Results\"
    Private Const PROFILE_FOLDER As String = "\Profiles\"
    ''' <summary>
    ''' Prefix for the per-strategy orders table; InitializeDB and ChangeOrdersTable append the
    ''' strategy name, or "All Strategies" when none is given, and pass the result through
    ''' SafeTableName.
    ''' </summary>
    Private Const TABLE_NAME_BASE As String = "Orders_"
    ''' <summary>
    ''' First choice of source table for the symbol filter link in the profile database;
    ''' InitializeDB falls back to the simulation table and then to FocusList when it is absent.
    ''' </summary>
    Friend Const ANALYZED_SYMBOLS_TABLE As String = "_AnalyzedSymbols"
    Friend Const SIMULATION_SYMBOLS_TABLE As String = "_SimulationSymbols"

    ''' <summary>
    ''' Largest number of bytes passed to a single AppendChunk call when SaveOrderDataToBinary
    ''' writes a serialized COrderData into the OrderData field.
    ''' </summary>
    Private Const CHUNK_SIZE As Integer = 16384

    ''' <summary>
    ''' Resolves symbol, country, exchange, type, periodicity and compression to the SymbolIndex key
    ''' of the orders table, and supplies the symbol table name used in the SQL joins.
    ''' </summary>
    Private moSymbolMgr As CResultSymbolMgr
    ''' <summary>
    ''' Passed to both ToBinary and FromBinary, so serialized data is written and read back through
    ''' the same manager instance.
    ''' </summary>
    Private moConditionMgr As CConditionManager

    ''' <summary>
    ''' Name of the orders table in use; it stays empty until InitializeDB or ChangeOrdersTable
    ''' runs, and the delete methods return early while it is empty.
    ''' </summary>
    Private msTableName As String
    ''' <summary>
    ''' Copy of the analysis settings given to Initialize; only NumberOfYearsInTestPeriod reads it,
    ''' for the back-test and forward-test lengths.
    ''' </summary>
    Private mtSettings As VTBase80.TypeAnalyzeSettings
    ''' <summary>
    ''' When True, FilterByBackTest passes its data through unchanged, so back-test and forward-test
    ''' orders are counted together.
    ''' </summary>
    Private mbBTFilterDisabled As Boolean
    ''' <summary>
    ''' In-memory cache with one COrderData per stored row. Every statistic works on clones of it.
    ''' LoadOrders, LoadOrdersForSymbol, AddOrderData and the OrderData setter replace or extend it.
    ''' </summary>
    Private maoOrderData() As COrderData

    ''' <summary>
    ''' The symbol and condition managers that the orders table is keyed and stored through.
    ''' </summary>
    Public Sub New()
        ' Both managers must exist before Initialize: the 8-argument overload calls SetSymbolInfo,
        ' and GetOrderData deserializes through the condition manager.
        moSymbolMgr = New CResultSymbolMgr
        moConditionMgr = New CConditionManager
    End Sub
#Region "Public Methods"
    ''' <summary>
    ''' Drops the linked filter table from the results database, disposes the symbol manager and
    ''' clears the cache. Afterwards moSymbolMgr is Nothing, so the instance must not be used again.
    ''' This Catch clause, like every one in the class, handles only exceptions that
    ''' FilterNativeException accepts and logs them; any other exception propagates to the caller.
    ''' </summary>
    Public Sub Dispose()
        Dim msADOErrDesc As String = String.Empty

        Try
            'destroy variables
            If Not goDBResults Is Nothing Then modDBUtils.DAODeleteTable(goDBResults, SYMBOLS_FILTER_TABLE)
            If Not moSymbolMgr Is Nothing Then moSymbolMgr.Dispose()
            moSymbolMgr = Nothing
            If Not moConditionMgr Is Nothing Then moConditionMgr = Nothing
            maoOrderData = Nothing

            GC.SuppressFinalize(Me)
        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, msADOErrDesc)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & msADOErrDesc, False)
        End Try
    End Sub

    ''' <summary>
    ''' Lets other code join against the same linked-table name without depending on the private
    ''' constant.
    ''' </summary>
    Public Shared Function SymbolFilterTable() As String
        Dim msADOErrDesc As String = String.Empty

        Try
            Return SYMBOLS_FILTER_TABLE
        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, msADOErrDesc)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & msADOErrDesc, False)
        End Try
    End Function
    ''' <summary>
    ''' Returns the absolute value of the summed opening value of all legs; for each leg, the first
    ''' trade-plan entry in array order contributes fPrice × fQuantity. Example: leg 0 first entry
    ''' 10 × 100 = 1000 and leg 1 first entry 2 × -5 = -10 give |990| = 990.
    ''' </summary>
    Public Shared Function ProfitPctDivisor(ByVal aoOrderTradePlan() As VTBase80.COrderTradePlan) As Single
        Dim msADOErrDesc As String = String.Empty

        Try
            Dim fTotalMarginAtFirstEntry As Single = 0.0
            Dim nLegIndex As Integer
            'get tradeplan group by leg
            Dim oOrderTradeplanByLeg As SortedList(Of Short, VTBase80.COrderTradePlan()) = GetOrderTradplanGroupedByLegID(aoOrderTradePlan)
            ' A Nothing or empty plan ends here with 0, and callers that divide by this value must
            ' handle that case.
            If oOrderTradeplanByLeg Is Nothing OrElse oOrderTradeplanByLeg.Count = 0 Then Return fTotalMarginAtFirstEntry
            For nLegIndex = 0 To oOrderTradeplanByLeg.Count - 1
                ' Reuses the ByVal parameter to hold each leg's array; the caller's array
                ' reference is not affected.
                aoOrderTradePlan = oOrderTradeplanByLeg.Values(nLegIndex)
                fTotalMarginAtFirstEntry += aoOrderTradePlan(0).fPrice * aoOrderTradePlan(0).fQuantity
            Next

            ' Math.Abs keeps the divisor positive even when the opening is net short, that is,
            ' when the summed quantities are negative.
            Return Math.Abs(fTotalMarginAtFirstEntry)
        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, msADOErrDesc)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & msADOErrDesc, False)
        End Try
    End Function
    ''' <summary>
    ''' Full setup for saving or reading one symbol. It stores the settings, selects or creates the
    ''' strategy's orders table and filter link, then fixes the symbol so that
    ''' moSymbolMgr.SymbolIndex is the key SaveOrders writes under. If InitializeDB returns False
    ''' because a database is missing, the symbol is still set, but msTableName keeps its previous
    ''' value.
    ''' </summary>
    Public Sub Initialize(ByVal sStrategyName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef tSettings As TypeAnalyzeSettings)
        Dim msADOErrDesc As String = String.Empty

        Try
            mtSettings = tSettings
            InitializeDB(sStrategyName)
            moSymbolMgr.SetSymbolInfo(sSymbol, sCountry, sExchange, nSymbolType, nPeriodicity, nCompression)
        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, msADOErrDesc)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & msADOErrDesc, False)
        End Try
    End Sub
    ''' <summary>
    ''' Table-only setup, used by DeleteAllOrders and DumpTrades; SymbolIndex stays whatever an
    ''' earlier SetSymbolInfo left.
    ''' </summary>
    Public Sub Initialize(ByVal sStrategyName As String, ByRef tSettings As TypeAnalyzeSettings)
        Dim msADOErrDesc As String = String.Empty

        Try
            mtSettings = tSettings
            InitializeDB(sStrategyName)
        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, msADOErrDesc)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & msADOErrDesc, False)
        End Try
    End Sub

    ''' <summary>
    ''' Returns False without side effects unless both the results database and the profile database
    ''' are open. Otherwise it derives the table name, creates the table when missing, and rebuilds
    ''' the _SymbolsFilter link from the first of _AnalyzedSymbols, _SimulationSymbols or FocusList.
    ''' Returns True on success; a handled exception yields False.
    ''' </summary>
    Public Function InitializeDB(ByVal sStrategyName As String) As Boolean
        Dim msADOErrDesc As String = String.Empty

        Try
            ' Uses Or rather than OrElse, so both sides are always evaluated and goGlobals must be
            ' non-Nothing here.
            If goDBResults Is Nothing Or goGlobals.gdbProfile Is Nothing Then Return False

            If sStrategyName Is Nothing OrElse sStrategyName.Length = 0 Then sStrategyName = "All Strategies"
            'set name of orders table
            msTableName = modDBUtils.SafeTableName(TABLE_NAME_BASE & sStrategyName)

            ' Refreshes the DAO TableDefs collection so that TableExists sees tables created or
            ' dropped since the collection was last read.
            goDBResults.TableDefs.Refresh()
            'create orders table if not exists
            If Not TableExists(goDBResults, msTableName) Then CreateOrdersTable(msTableName)
            'create/refresh link to _AnalyzedSymbols
            modDBUtils.DAODeleteTable(goDBResults, SYMBOLS_FILTER_TABLE)
            ' Dropping the link first and relinking on every call makes it follow whichever list
            ' table the profile database currently holds; the checks run in priority order.
            If modDBUtils.DAOTableExists(goGlobals.gdbProfile, ANALYZED_SYMBOLS_TABLE) Then
                modDBUtils.DAOCreateLinkedTable(goDBResults, SYMBOLS_FILTER_TABLE, ANALYZED_SYMBOLS_TABLE, goGlobals.gdbProfile.Name)
            ElseIf modDBUtils.DAOTableExists(goGlobals.gdbProfile, SIMULATION_SYMBOLS_TABLE) Then
                modDBUtils.DAOCreateLinkedTable(goDBResults, SYMBOLS_FILTER_TABLE, SIMULATION_SYMBOLS_TABLE, goGlobals.gdbProfile.Name)
            Else
                ' FocusList is linked without checking that it exists in the profile database.
                modDBUtils.DAOCreateLinkedTable(goDBResults, SYMBOLS_FILTER_TABLE, "FocusList", goGlobals.gdbProfile.Name)
            End If
            Return True
        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, msADOErrDesc)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & msADOErrDesc, False)
        End Try
    End Function

    ''' <summary>
    ''' Converts one symbol's strategy orders and writes them as a single row keyed by
    ''' moSymbolMgr.SymbolIndex, so the 8-argument Initialize or another SetSymbolInfo call must set
    ''' the matching symbol first. If no order is accepted, nothing is written and any earlier row
    ''' for the symbol stays in place.
    ''' </summary>
    Public Sub SaveOrders(ByVal oDP As CNSDPBase, ByVal aoOrders() As VTBase80.COrderStrategy, ByVal tStats As TSTATS, ByVal tSettings As TypeAnalyzeSettings)
        Dim msADOErrDesc As String = String.Empty

        Try
            Dim oOrderData As New COrderData

            'fill COrderData
            oOrderData = ConvertOrders(oDP, aoOrders, tStats, tSettings)

            SaveOrderData(oOrderData)
        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, msADOErrDesc)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & msADOErrDesc, False)
        End Try
    End Sub

    ''' <summary>
    ''' Builds a COrderData holding the symbol's identity, profit settings, optimization interval
    ''' lengths and statistics. It adds a COrderRecord for each order that has both an entry and an
    ''' exit execution, exits on or after its entry bar, and enters inside the back-test or
    ''' forward-test window. When aoOrders is Nothing or empty, a new COrderData with no symbol data
    ''' is returned.
    ''' </summary>
    Public Function ConvertOrders(ByVal oDP As CNSDPBase, ByVal aoOrders() As VTBase80.COrderStrategy, ByVal tStats As TSTATS, ByVal tSettings As TypeAnalyzeSettings) As COrderData
        Dim msADOErrDesc As String = String.Empty

        Try
            Dim oOrderData As New COrderData
            Dim nBTIndex As Integer
            Dim nFTIndex As Integer
            Dim nArrValue() As Integer
            Dim oOptionContract As VTBase80.IOptionContract = Nothing
            Dim oOrder As VTBase80.COrderStrategy

            If Not aoOrders Is Nothing AndAlso aoOrders.Length > 0 Then
                oOrderData = New COrderData
                oOrderData.sSymbol = oDP.Symbol
                oOrderData.sCountry = oDP.Country
                oOrderData.sExchange = oDP.Exchange
                oOrderData.nSymbolType = oDP.SymbolType

                ' The cast requires oDP to be a COTDPBase; any other provider type raises an
                ' InvalidCastException here.
                nArrValue = CType(oDP, COTDPBase).ArrTBO
                oOrderData.nCurrencyIndicator = oDP.ProfitData.CurrencyIndicator
                oOrderData.dPriceFactor = oDP.ProfitData.PriceFactor

                ' Fills nBTIndex, nFTIndex and the two lengths ByRef. Each window runs from its
                ' index to index + length - 1, so a start of 100 with length 50 covers bars 100 to
                ' 149.
                CStrategyBlockUtils.GetOptimizationIntervals(oDP, tSettings, nBTIndex, oOrderData.nBTLength, nFTIndex, oOrderData.nFTLength)

                'fill properties
                oOrderData.nNumBarsPerYear = tStats.BarsPerYear
                ' The whole statistics structure is stored with the symbol's record set, so it is
                ' saved and reloaded together with the orders.
                oOrderData.tBTStats = tStats

                ' fill oOrderData & oOrderRecord
                ' oOrderData: entity(symbol, symboltype) konstante werte
                '   oOrderRecord : orders eines entities(symbols) entity x millionen positions die einmal angehandelt worden ist

                'fill order array
                ReDim oOrderData.aoOrders(aoOrders.Length - 1)
                Dim nFill As Integer
                ' nFill counts accepted orders. A record created at nFill for a rejected order is
                ' overwritten on the next pass, so accepted records sit densely from index 0.
                For Each oOrder In aoOrders
                    oOrderData.aoOrders(nFill) = New COrderRecord
                    ' Skips orders without an entry or exit execution, and orders whose exit bar
                    ' precedes the entry bar; this also guarantees that the bar loops in
                    ' HighestHigh and LowestLow run at least once.
                    If oOrder.nEntryExecution <> VTBase80.enuExecution.exNone AndAlso oOrder.nExitExecution <> VTBase80.enuExecution.exNone AndAlso oOrder.nExitRec >= oOrder.nEntryRec Then
                        ' Uses non-short-circuit And/Or, so all four bounds are evaluated. An
                        ' order qualifies when its entry bar falls inside either window, with both
                        ' ends inclusive.
                        If (oOrder.nEntryRec >= nBTIndex And oOrder.nEntryRec <= nBTIndex + oOrderData.nBTLength - 1) Or (oOrder.nEntryRec >= nFTIndex And oOrder.nEntryRec <= nFTIndex + oOrderData.nFTLength - 1) Then
                            ' In auto-testing, a record is kept only if it enters on or before the
                            ' last back-test bar and exits on or after it. With the back-test
                            ' ending at bar 149, entry 140 with exit 160 is kept, while entry 120
                            ' with exit 130, or any forward-test entry, is skipped. bBackTest
                            ' keeps its default value.
                            If goGlobals.AutoTesting Then
                                'für autotesting, order mit spanning mpc berücksichtigen
                                If (oOrder.nEntryRec <= nBTIndex + oOrderData.nBTLength - 1 AndAlso oOrder.nExitRec >= nBTIndex + oOrderData.nBTLength - 1) = False Then
                                    'für autotesting und austritte >= BT treten daher nicht filtern
                                    Continue For
                                End If
                            Else
                                ' Outside auto-testing, records entering up to the last back-test
                                ' bar are marked as back-test and later ones as forward-test;
                                ' FilterByBackTest splits on this flag.
                                oOrderData.aoOrders(nFill).bBackTest = oOrder.nEntryRec <= nBTIndex + oOrderData.nBTLength - 1
                            End If
                            ' Extremes are taken over the order's whole bar span and later feed
                            ' WDD, Efficiency and UnrealizedGain.
                            oOrderData.aoOrders(nFill).fHighestHigh = HighestHigh(oOrder, oDP)
                            oOrderData.aoOrders(nFill).fLowestLow = LowestLow(oOrder, oDP)
                            oOrderData.aoOrders(nFill).dEntryDate = oDP.Date(oOrder.nEntryRec)
                            oOrderData.aoOrders(nFill).dExitDate = oDP.Date(oOrder.nExitRec)
                            oOrderData.aoOrders(nFill).dMargin = oOrder.fMargin
                            oOrderData.aoOrders(nFill).fEntryValue = oOrder.fEntryValue
                            oOrderData.aoOrders(nFill).fExitValue = oOrder.fExitValue
                            oOrderData.aoOrders(nFill).bLong = oOrder.bLong
                            oOrderData.aoOrders(nFill).nADV = oOrder.nADV

                            ' The record gets its own newly allocated array of the same length,
                            ' filled element by element from the order's trade plan.
                            If Not oOrder.aoOrderTradePlan Is Nothing Then
                                ReDim oOrderData.aoOrders(nFill).aoOrderTradePlan(oOrder.aoOrderTradePlan.Length - 1)
                                oOrderData.aoOrders(nFill).nNumOrderTradePlan = oOrder.aoOrderTradePlan.Length
                                For nIndex As Integer = 0 To oOrder.aoOrderTradePlan.Length - 1
                                    oOrderData.aoOrders(nFill).aoOrderTradePlan(nIndex) = oOrder.aoOrderTradePlan(nIndex)
                                Next
                            End If
                            nFill += 1
                        End If
                    End If
                Next
                ' Trims unused slots. When nothing was accepted, nFill is 0 and ReDim Preserve to
                ' -1 leaves an empty array, which SaveOrderData treats as nothing to save.
                If oOrderData.aoOrders.Length <> nFill Then ReDim Preserve oOrderData.aoOrders(nFill - 1)
            End If

            Return oOrderData
        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, msADOErrDesc)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & msADOErrDesc, False)
        End Try
    End Function

    ''' <summary>
    ''' Replaces the cache with every stored row whose SymbolIndex belongs to a symbol of the given
    ''' periodicity and compression that also appears in the linked _SymbolsFilter table, matched on
    ''' symbol, country, exchange and type. Without a results database it returns and leaves the
    ''' cache unchanged. With no matching rows the cache becomes an empty array rather than Nothing.
    ''' </summary>
    Public Sub LoadOrders(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short)
        Dim msADOErrDesc As String = String.Empty

        Try
            Dim sSQL As String
            Dim sFilter As String
            Dim rsRecSet As dao.Recordset
            Dim sSymbolTable As String
            Dim nInd As Integer

            If goDBResults Is Nothing Then Exit Sub

            'clean cache
            maoOrderData = Nothing
            'filtered order data
            sSymbolTable = "[" & modDBUtils.SQLFixup(moSymbolMgr.TableName) & "]"
            ' The {0} placeholders are filled with SYMBOLS_FILTER_TABLE by String.Format. Symbol
            ' table columns are matched against the filter table's Symbol, Country, ExchangeName
            ' and Type columns, and periodicity and compression are inlined as numbers.
            sSQL = "Select [" & msTableName & "].[OrderData] From [" & msTableName & "] Where [" & msTableName & "].[SymbolIndex] In (Select " & sSymbolTable & ".[SymbolIndex] From " & sSymbolTable & " Inner Join [{0}] On " & sSymbolTable & ".[Symbol] = [{0}].[Symbol] Where " & sSymbolTable & ".[Country] = [{0}].[Country] AND       " & sSymbolTable & ".[Exchange] = [{0}].[ExchangeName] AND       " & sSymbolTable & ".[SymbolType] = [{0}].[Type] AND       " & sSymbolTable & ".[Periodicity] = " & nPeriodicity & " AND       " & sSymbolTable & ".[Compression] = " & nCompression & ")"
            'get filtered order data from db
            sFilter = System.String.Format(sSQL, SYMBOLS_FILTER_TABLE)
            rsRecSet = goDBResults.OpenRecordset(sFilter, dao.RecordsetTypeEnum.dbOpenDynaset)

            ' A DAO dynaset reports RecordCount only for rows visited so far, so moving to the
            ' last record and back makes RecordCount the full row count before the array is sized.
            If Not rsRecSet.EOF Then
                rsRecSet.MoveLast()
                rsRecSet.MoveFirst()
            End If

            ' Sized from RecordCount; a count of 0 gives an empty array.
            ReDim maoOrderData(rsRecSet.RecordCount - 1)

            'load order data to cache
            While Not rsRecSet.EOF
                ' Grows by 1000 slots if more rows arrive than RecordCount predicted; the trim
                ' after the loop removes the spare slots.
                If nInd >= maoOrderData.Length Then ReDim Preserve maoOrderData(nInd + 1000)
                ' GetOrderData returns Nothing for a Null field, so the cache can hold Nothing
                ' entries for such rows.
                maoOrderData(nInd) = GetOrderData(rsRecSet.Fields("OrderData"))
                nInd += 1
                rsRecSet.MoveNext()
            End While

            If maoOrderData.Length <> nInd Then ReDim Preserve maoOrderData(nInd - 1)

            rsRecSet.Close()
        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, msADOErrDesc)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & msADOErrDesc, False)
        End Try
    End Sub

    ''' <summary>
    ''' Points the symbol manager at the given symbol, then loads that symbol's row into a
    ''' one-element cache. If no row exists, the cache stays Nothing, which every statistic treats
    ''' as no data. The symbol manager keeps this symbol afterwards, so a later SaveOrders writes to
    ''' it.
    ''' </summary>
    Public Sub LoadOrdersForSymbol(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short)
        Dim msADOErrDesc As String = String.Empty

        Try
            Dim sSQL As String
            Dim rsRecSet As dao.Recordset

            If goDBResults Is Nothing Then Exit Sub

            'clean cache
            maoOrderData = Nothing

            moSymbolMgr.SetSymbolInfo(sSymbol, sCountry, sExchange, nSymbolType, nPeriodicity, nCompression)

            ' SymbolIndex is the table's primary key, so at most one row can match.
            sSQL = "Select [OrderData] From [" & msTableName & "] Where [SymbolIndex] = " & moSymbolMgr.SymbolIndex
            'get filtered order data from db
            rsRecSet = goDBResults.OpenRecordset(sSQL, dao.RecordsetTypeEnum.dbOpenDynaset)
            If Not rsRecSet.EOF Then
                ReDim maoOrderData(0)
                'load order data to cache
                maoOrderData(0) = GetOrderData(rsRecSet.Fields("OrderData"))
            End If
            rsRecSet.Close()
        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, msADOErrDesc)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & msADOErrDesc, False)
        End Try
    End Sub

    ''' <summary>
    ''' Appends one COrderData to the cache, growing the array by one slot per call; a Nothing cache
    ''' becomes a one-element array. The reference is stored as given, so later changes to the
    ''' caller's object also show in the cache.
    ''' </summary>
    Public Sub AddOrderData(ByVal tOrderData As COrderData)
        Dim msADOErrDesc As String = String.Empty

        Try
            If maoOrderData Is Nothing OrElse maoOrderData.Length < 0 Then
                ReDim maoOrderData(0)
            Else
                ' ReDim Preserve to the old Length adds exactly one slot at the end; for example,
                ' 3 elements (0..2) become 4 (0..3).
                ReDim Preserve maoOrderData(maoOrderData.Length)
            End If

            maoOrderData(maoOrderData.Length - 1) = tOrderData
        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, msADOErrDesc)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & msADOErrDesc, False)
        End Try
    End Sub

    ''' <summary>
    ''' Drops the whole orders table for a strategy through a temporary instance; an empty or
    ''' Nothing strategy name resolves to the "All Strategies" table. The settings argument is
    ''' passed as Nothing, so the temporary instance holds default settings.
    ''' </summary>
    Public Shared Sub DeleteAllOrders(ByVal sProfileName As String, ByVal sStrategyName As String)
        Dim msADOErrDesc As String = String.Empty

        Try
            Dim oOrders As COrders = Nothing

            oOrders = New COrders
            oOrders.Initialize(sStrategyName, Nothing)
            oOrders.DeleteAllOrders()
            oOrders.Dispose()
        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, msADOErrDesc)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & msADOErrDesc, False)
        End Try
    End Sub

    ''' <summary>
    ''' Drops the current strategy's table, including every symbol's row. Does nothing when no table
    ''' name is set, no results database is open, or the table is absent.
    ''' </summary>
    Public Sub DeleteAllOrders()
        Dim msADOErrDesc As String = String.Empty

        Try
            If msTableName Is Nothing OrElse msTableName.Length = 0 Then Exit Sub
            If goDBResults Is Nothing Then Exit Sub

            goDBResults.TableDefs.Refresh()
            ' DROP TABLE runs only after TableExists confirms the table, because Jet raises an
            ' error when asked to drop a missing table.
            If TableExists(goDBResults, msTableName) Then goDBResults.Execute("DROP TABLE [" & msTableName & "]")
        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, msADOErrDesc)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & msADOErrDesc, False)
        End Try
    End Sub

    ''' <summary>
    ''' Deletes the rows of every symbol-table entry matching symbol, country and type, so the
    ''' symbol loses its orders in the current table across all exchanges, periodicities and
    ''' compressions. Text values pass through SQLFixup before they are embedded in the SQL.
    ''' </summary>
    Public Sub DeleteSymbolOrders(ByVal sSymbol As String, ByVal sCountry As String, ByVal nSymbolType As enuSymbolType)
        Dim msADOErrDesc As String = String.Empty

        Try
            Dim sSQL As String
            Dim sSymbolTable As String

            If msTableName Is Nothing OrElse msTableName.Length = 0 Then Exit Sub
            If goDBResults Is Nothing Then Exit Sub

            sSymbolTable = "[" & modDBUtils.SQLFixup(moSymbolMgr.TableName) & "]"

            sSQL = "Delete [" & modDBUtils.SQLFixup(msTableName) & "].* From [" & modDBUtils.SQLFixup(msTableName) & "] Inner Join " & sSymbolTable & " On [" & _
                    modDBUtils.SQLFixup(msTableName) & "].[SymbolIndex] = " & sSymbolTable & ".[SymbolIndex] Where " & sSymbolTable & ".[Symbol] = '" & modDBUtils.SQLFixup(sSymbol) & "' AND       " & _
                    sSymbolTable & ".[Country] = '" & modDBUtils.SQLFixup(sCountry) & "' AND       " & sSymbolTable & ".[SymbolType] = " & nSymbolType

            goDBResults.Execute(sSQL)
        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, msADOErrDesc)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & msADOErrDesc, False)
        End Try
    End Sub

    ''' <summary>
    ''' Delegates to the symbol manager; returns silently once Dispose has released it.
    ''' </summary>
    Public Sub DeleteSymbolsNotInFL(ByVal sProfileDBPath As String)
        Dim msADOErrDesc As String = String.Empty

        Try
            If moSymbolMgr Is Nothing Then Exit Sub
            moSymbolMgr.DeleteSymbolsNotInFL(sProfileDBPath)
        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, msADOErrDesc)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & msADOErrDesc, False)
        End Try
    End Sub

    ''' <summary>
    ''' Delegates to the symbol manager, passing the profile and data paths, the keep-filter text
    ''' and whether the list is static; returns silently once the manager has been released.
    ''' </summary>
    Public Sub DeleteSymbolsByFilter(ByVal sProfilePath As String, ByVal sOmniDataDBPath As String, ByVal sKeepFilter As String, ByVal bStaticList As Boolean)
        Dim msADOErrDesc As String = String.Empty

        Try
            If moSymbolMgr Is Nothing Then Exit Sub
            moSymbolMgr.DeleteSymbolsByFilter(sProfilePath, sOmniDataDBPath, sKeepFilter, bStaticList)
        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, msADOErrDesc)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & msADOErrDesc, False)
        End Try
    End Sub

    ''' <summary>
    ''' Deletes orphaned rows. The LEFT JOIN leaves the symbol columns Null for rows whose
    ''' SymbolIndex has no symbol entry, and exactly those rows are removed. An empty name targets
    ''' the current orders table, and the method returns if the table does not exist.
    ''' </summary>
    Public Sub CleanupTable(ByVal sTableName As String)
        Dim msADOErrDesc As String = String.Empty

        Try
            Dim sSQL As String
            Dim sSymbolTable As String

            ' sTableName must not be Nothing, because its Length is read before the fallback to
            ' msTableName.
            If sTableName.Length = 0 Then sTableName = msTableName
            If Not DAOTableExists(goDBResults, sTableName) Then Exit Sub

            sSymbolTable = "[" & modDBUtils.SQLFixup(moSymbolMgr.TableName) & "]"

            sSQL = "DELETE [" & modDBUtils.SQLFixup(sTableName) & "].* FROM [" & modDBUtils.SQLFixup(sTableName) & "] LEFT JOIN " & sSymbolTable & " ON [" & sTableName & "].[SymbolIndex]=" & sSymbolTable & ".[SymbolIndex] WHERE " & sSymbolTable & ".[SymbolIndex] IS NULL"

            goDBResults.Execute(sSQL)
        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, msADOErrDesc)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & msADOErrDesc, False)
        End Try
    End Sub

    ''' <summary>
    ''' Loads the strategy's orders for one periodicity and compression, then appends one CSV line
    ''' for each order whose entry date lies between dStartDate and dEndDate. As a side effect it
    ''' replaces this instance's table selection and cache. It does nothing for an empty strategy
    ''' name or an empty result, and writes the header only when the file did not exist beforehand.
    ''' </summary>
    Public Sub DumpTrades(ByVal sStrategy As String, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal dStartDate As Date, ByVal dEndDate As Date, ByVal sFile As String)
        Dim msADOErrDesc As String = String.Empty

        Try
            Dim nRecordInd As Integer
            Dim bNewFile As Boolean
            Dim tOrderData As COrderData
            Dim oOutStream As System.IO.StreamWriter
            Dim sLine As String

            ' An empty strategy name skips everything, including opening the file.
            If sStrategy.Length > 0 Then
                Initialize(sStrategy, Nothing)
                LoadOrders(nPeriodicity, nCompression)
                If maoOrderData Is Nothing OrElse maoOrderData.Length <= 0 Then Exit Sub
                ' Checked before the FileStream opens, because opening in Append mode creates the
                ' file.
                bNewFile = Not FileExists(sFile)
                'open file and append trades order by symbol entry date
                oOutStream = New System.IO.StreamWriter(New FileStream(sFile, FileMode.Append, FileAccess.Write, FileShare.ReadWrite))
                oOutStream.AutoFlush = True
                'write header if new file
                If bNewFile Then oOutStream.WriteLine("Symbol, Entry Date, Exit Date, Entry Price, Exit Price, Score")
                For Each tOrderData In maoOrderData
                    If Not tOrderData.aoOrders Is Nothing Then
                        With tOrderData
                            For nRecordInd = 0 To .aoOrders.Length - 1
                                ' Both date bounds are inclusive.
                                If .aoOrders(nRecordInd).dEntryDate >= dStartDate AndAlso .aoOrders(nRecordInd).dEntryDate <= dEndDate Then
                                    ' Fields are joined with ", " in header order, and the last
                                    ' column, headed Score, receives nADV. Dates and numbers use
                                    ' the default string conversion of the current culture.
                                    sLine = .sSymbol & ", " & .aoOrders(nRecordInd).dEntryDate & ", " & _
                                                            .aoOrders(nRecordInd).dExitDate & ", " & _
                                                            .aoOrders(nRecordInd).EntryValue & ", " & _
                                                            .aoOrders(nRecordInd).ExitValue & ", " & _
                                                            .aoOrders(nRecordInd).nADV
                                    oOutStream.WriteLine(sLine)
                                End If
                            Next
                        End With
                    End If
                Next
                oOutStream.Close()
            End If
        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, msADOErrDesc)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & msADOErrDesc, False)
        End Try
    End Sub

    ''' <summary>
    ''' Switches to another strategy's table and creates it if missing, without touching the filter
    ''' link or the cache; unlike InitializeDB, it needs only the results database.
    ''' </summary>
    Public Sub ChangeOrdersTable(ByVal sStrategyName As String)
        Dim msADOErrDesc As String = String.Empty

        Try
            If goDBResults Is Nothing Then Exit Sub

            If sStrategyName Is Nothing OrElse sStrategyName.Length = 0 Then sStrategyName = "All Strategies"
            'set name of orders table
            msTableName = modDBUtils.SafeTableName(TABLE_NAME_BASE & sStrategyName)

            goDBResults.TableDefs.Refresh()
            'create orders table if not exists
            If Not TableExists(goDBResults, msTableName) Then CreateOrdersTable(msTableName)
        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, msADOErrDesc)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & msADOErrDesc, False)
        End Try
    End Sub

    ''' <summary>
    ''' Returns clones of the cached entries narrowed by symbol, back-test flag and order type, plus
    ''' advisor level when bAdvisorFilter is set; returns Nothing when the cache is empty. Only the
    ''' symbol filter removes whole entries; the others shrink each entry's aoOrders, so an entry
    ''' whose orders were all rejected is still returned with an empty array.
    ''' </summary>
    Public Function FilterOrderData(ByVal sSymbol As String, ByVal bBacktest As Boolean, ByVal nOrderType As enuTradeTypes, ByVal bAdvisorFilter As Boolean, ByVal nAdvisorLevel As Integer) As COrderData()
        Dim msADOErrDesc As String = String.Empty

        Try
            Dim aoOFiltered() As COrderData
            Dim nInd As Integer

            If maoOrderData Is Nothing OrElse maoOrderData.Length <= 0 Then Return Nothing
            'clone data in order to filter it
            ReDim aoOFiltered(maoOrderData.Length - 1)
            ' The later filters write into and resize each entry's aoOrders, so they are given
            ' Clone() results instead of the cached objects.
            For nInd = 0 To maoOrderData.Length - 1
                aoOFiltered(nInd) = maoOrderData(nInd).Clone()
            Next

            ' The steps can run in any order with the same result, because each later filter acts
            ' per entry on whatever the earlier ones left.
            aoOFiltered = FilterBySymbol(sSymbol, aoOFiltered)
            aoOFiltered = FilterByBackTest(bBacktest, aoOFiltered)
            aoOFiltered = FilterByOrderType(nOrderType, aoOFiltered)

            If bAdvisorFilter Then
                aoOFiltered = FilterByAdvisor(nAdvisorLevel, aoOFiltered)
            End If
            Return aoOFiltered
        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, msADOErrDesc)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & msADOErrDesc, False)
        End Try
    End Function
    ''' <summary>
    ''' Same pipeline with an inclusive entry-date range in place of the back-test flag, so
    ''' mbBTFilterDisabled has no effect here.
    ''' </summary>
    Public Function FilterOrderData(ByVal sSymbol As String, ByVal dMinDate As Date, ByVal dMaxDate As Date, ByVal nOrderType As enuTradeTypes, ByVal bAdvisorFilter As Boolean, ByVal nAdvisorLevel As Integer) As COrderData()
        Dim msADOErrDesc As String = String.Empty

        Try
            Dim aoOFiltered() As COrderData
            Dim nInd As Integer

            If maoOrderData Is Nothing OrElse maoOrderData.Length <= 0 Then Return Nothing
            'clone data in order to filter it
            ReDim aoOFiltered(maoOrderData.Length - 1)
            For nInd = 0 To maoOrderData.Length - 1
                aoOFiltered(nInd) = maoOrderData(nInd).Clone()
            Next

            aoOFiltered = FilterBySymbol(sSymbol, aoOFiltered)
            aoOFiltered = FilterByDateRange(dMinDate, dMaxDate, aoOFiltered)
            aoOFiltered = FilterByOrderType(nOrderType, aoOFiltered)

            If bAdvisorFilter Then aoOFiltered = FilterByAdvisor(nAdvisorLevel, aoOFiltered)
            Return aoOFiltered
        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, msADOErrDesc)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & msADOErrDesc, False)
        End Try
    End Function
    ''' <summary>
    ''' Filters by date range and order type only, across all symbols and without the advisor
    ''' filter.
    ''' </summary>
    Public Function FilterOrderData(ByVal dMinDate As Date, ByVal dMaxDate As Date, ByVal nOrderType As enuTradeTypes) As COrderData()
        Dim msADOErrDesc As String = String.Empty

        Try
            Dim aoOFiltered() As COrderData
            Dim nInd As Integer

            If maoOrderData Is Nothing OrElse maoOrderData.Length <= 0 Then Return Nothing
            'clone data in order to filter it
            ReDim aoOFiltered(maoOrderData.Length - 1)
            For nInd = 0 To maoOrderData.Length - 1
                aoOFiltered(nInd) = maoOrderData(nInd).Clone()
            Next

            aoOFiltered = FilterByDateRange(dMinDate, dMaxDate, aoOFiltered)
            aoOFiltered = FilterByOrderType(nOrderType, aoOFiltered)

            Return aoOFiltered
        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, msADOErrDesc)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & msADOErrDesc, False)
        End Try
    End Function
#End Region

#Region "Properties"
    ''' <summary>
    ''' FilterByBackTest reads this on every call, so changing it alters every later
    ''' back-test/forward-test statistic of this instance.
    ''' </summary>
    Public Property BTFilterDisabled() As Boolean
        Get
            Dim msADOErrDesc As String = String.Empty

            Try
                BTFilterDisabled = mbBTFilterDisabled
            Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, msADOErrDesc)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & msADOErrDesc, False)
            End Try
        End Get
        Set(ByVal Value As Boolean)
            mbBTFilterDisabled = Value
        End Set
    End Property
    ''' <summary>
    ''' Exposes the cache array itself, not a copy; setting it replaces the data every statistic
    ''' reads.
    ''' </summary>
    Public Property OrderData() As COrderData()
        Get
            Dim msADOErrDesc As String = String.Empty

            Try
                OrderData = maoOrderData
            Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, msADOErrDesc)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & msADOErrDesc, False)
            End Try
        End Get
        Set(ByVal Value As COrderData())
            maoOrderData = Value
        End Set
    End Property

    ''' <summary>
    ''' Rebuilds a symbol list table in the profile database from the scan list chosen by nWhatList.
    ''' The table is dropped, recreated with Symbol, Country, ExchangeName and Type columns, and
    ''' filled by INSERT ... SELECT. A static list selects from FocusList, a dynamic one from
    ''' Symbols joined to FocusList, each left-joined to Stocks so the filter can test stock
    ''' columns; with no filter, all of FocusList is copied.
    ''' </summary>
    Public Sub CreateListSymbolsTable(ByVal nWhatList As enuScanList, ByVal sListID As String, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal sTableName As String, ByRef iOmniScans As IOmniScans)
        Dim msADOErrDesc As String = String.Empty

        Try
            Dim sSQL As String
            Dim sFilter As String
            Dim bStatic As Boolean

            ' Non-short-circuit Or evaluates every operand; the method changes nothing unless
            ' OmniScans is enabled and the scan object, profile and profile database all exist.
            If Not goGlobals.OmniScans Or iOmniScans Is Nothing Or goProfile Is Nothing Or goGlobals.gdbProfile Is Nothing Then Exit Sub

            ' The table is dropped first so the table creation below never collides with an
            ' earlier list.
            modDBUtils.DAODeleteTable(goGlobals.gdbProfile, sTableName)

            'create Symbols table in Profile DB
            Dim tTableDef As dao.TableDef = modDBUtils.DAOCreateTable(goGlobals.gdbProfile, sTableName)
            modDBUtils.CreateDBFieldText(tTableDef, "Symbol", 16, True, "")
            modDBUtils.CreateDBFieldText(tTableDef, "Country", 16, True, "US")
            modDBUtils.CreateDBFieldText(tTableDef, "ExchangeName", 16, True, "US")
            modDBUtils.CreateDBField(tTableDef, "Type", dao.DataTypeEnum.dbInteger, True, CStr(0))
            goGlobals.gdbProfile.TableDefs.Append(tTableDef)

            ' Use the scan list expression to filter the data
            sFilter = GetProfileFilter(goGlobals.gdbProfile, goProfileIni, nWhatList, goGlobals.OmniScans, sListID, bStatic, iOmniScans)
            ' Removes any {p} marker before the text is spliced into the WHERE clause.
            sFilter = FormatListFilter(sFilter)

            ' Create a ListView from the base FocusList table
            If Len(sFilter) > 0 Then
                If bStatic Then
                    ' Static lists take their rows from FocusList; the LEFT JOIN to Stocks only
                    ' adds columns the filter can test, so it never drops FocusList rows by
                    ' itself.
                    sSQL = "INSERT INTO [" & sTableName & "] " & _
                        "SELECT FocusList.Symbol, FocusList.Country, FocusList.ExchangeName, " & _
                            "FocusList.Type " & _
                        "FROM [FocusList] LEFT JOIN [Stocks] ON " & _
                            "FocusList.Symbol = Stocks.Symbol AND " & _
                            "FocusList.Country = Stocks.Country AND " & _
                            "FocusList.ExchangeName = Stocks.ExchangeName  " & _
                        "WHERE " & sFilter
                Else
                    ' Dynamic Lists are a little more complex
                    sSQL = "INSERT INTO [" & sTableName & "] " & _
                        "SELECT Symbols.Symbol, Symbols.Country, Symbols.Exchange As ExchangeName, " & _
                            "Symbols.Type " & _
                        "FROM ([Symbols] LEFT JOIN [FocusList] ON " & _
                            "Symbols.Symbol = FocusList.Symbol AND " & _
                            "Symbols.Country = FocusList.Country AND " & _
                            "Symbols.Exchange = FocusList.ExchangeName AND " & _
                            "Symbols.Type = FocusList.Type) " & _
                                "LEFT JOIN [Stocks] ON " & _
                                    "Symbols.Symbol = Stocks.Symbol AND " & _
                                    "Symbols.Country = Stocks.Country AND " & _
                                    "Symbols.Exchange = Stocks.ExchangeName " & _
                        "WHERE " & sFilter
                End If
            Else
                ' If no filter, base the ListView off of FocusList
                sSQL = "INSERT INTO [" & sTableName & "] " & _
                    "SELECT Symbol, Country, ExchangeName, Type " & _
                    "FROM [FocusList]"
            End If

            ' And add it to the database
            goGlobals.gdbProfile.Execute(sSQL)
        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, msADOErrDesc)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & msADOErrDesc, False)
        End Try
    End Sub

    ''' <summary>
    ''' Strips the {p} marker, matched case-insensitively. When the marker is present, the whole
    ''' filter is lower-cased first, so "{P}Close &gt; 5" becomes "close &gt; 5"; a filter without
    ''' the marker is returned unchanged.
    ''' </summary>
    Public Function FormatListFilter(ByVal sFilter As String) As String
        Dim msADOErrDesc As String = String.Empty

        Try
            If sFilter.IndexOf("{p}", 0, StringComparison.CurrentCultureIgnoreCase) >= 0 Then
                sFilter = sFilter.ToLower().Replace("{p}", "")
            End If
            Return sFilter
        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, msADOErrDesc)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & msADOErrDesc, False)
        End Try
    End Function

    ' Get the filter used for the scan lists in the Profile DB
    Public Function GetProfileFilter(ByVal dbProfile As dao.Database, ByVal oProfileIni As INSINI, _
            ByVal nWhatList As enuScanList, ByVal bOmniScan As Boolean, ByRef sListID As String, _
            ByRef bStaticList As Boolean, ByRef iOmniScan As IOmniScans) As String
        ' Produces the parenthesised WHERE text for a scan list and reports through ByRef whether
        ' the list is static. Returns "" when no profile is loaded, OmniScans is off, or the
        ' chosen list is not active. For the simulation list it returns "" with bStaticList set to
        ' True.
        Dim msADOErrDesc As String = String.Empty

        Try
            Dim sFilter As String
            Dim sAnalSymbolFilter As String
            Dim sListFilter As String
            Dim bActiveList As Boolean

            sFilter = ""
            If goProfile Is Nothing Then Return sFilter

            If Not bOmniScan Then Return sFilter

            ' Decide on sListID
            Select Case nWhatList
                ' The focus list has the fixed ID "1". Watch and active lists read the active list
                ' ID from the OmniScans section of the profile INI, defaulting to "0". The other
                ' two cases keep the sListID the caller passed.
                Case enuScanList.eslFocusList
                    sListID = "1"
                Case enuScanList.eslWatchLists, enuScanList.eslActiveList
                    sListID = oProfileIni.LoadString("OmniScans", "ActiveList", CStr(0))
                Case enuScanList.eslAllOmniScanLists
                    ' Do Nothing
                Case enuScanList.eslSimulationList
                    ' Do nothing
            End Select

            If nWhatList = enuScanList.eslSimulationList Then
                bStaticList = True
                sFilter = ""
            Else
                ' GetListFilter also fills bStaticList and bActiveList ByRef. An inactive list
                ' ends the method with an empty filter, so CreateListSymbolsTable then copies the
                ' whole FocusList.
                sFilter = iOmniScan.GetListFilter(sListID, True, bStaticList, bActiveList)
                If bActiveList = False Then Return ""

                ' For the focus list, the list's own filter is discarded and rebuilt as the OR of
                ' analysed static lists, analysed scan lists and analysed positions; a scan-list
                ' part makes the result dynamic. With parts X, Y and Z the returned text is "(X OR
                ' (Y) OR (Z))".
                If sListID = "1" Then
                    sFilter = iOmniScan.GetStaticListsAnalyzedSQL(dbProfile)

                    sAnalSymbolFilter = iOmniScan.GetScanListsAnalyzedSQL(dbProfile)
                    If Len(sAnalSymbolFilter) > 0 Then
                        sFilter = sFilter & " OR (" & sAnalSymbolFilter & ")"
                        bStaticList = False
                    Else
                        bStaticList = True
                    End If

                    ' The positions part is OR-ed in whenever it is non-empty, and it does not
                    ' change bStaticList.
                    sListFilter = iOmniScan.GetPositionsAnalyzedSQL()
                    If Len(sListFilter) > 0 Then
                        sFilter = sFilter & " OR (" & sListFilter & ")"
                    End If
                End If
            End If

            If sFilter <> "" Then sFilter = "(" & sFilter & ")"
            'Valid filter except for FocusList
            Return sFilter
        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, msADOErrDesc)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & msADOErrDesc, False)
        End Try
    End Function

    ''' <summary>
    ''' Sample standard deviation, with divisor n - 1, of the net profit percentages of the trades
    ''' that pass the symbol, back-test and order-type filters; 0 for fewer than two trades.
    ''' Example: 2, 4 and 6 give mean 4, squared deviations summing to 8, 8 / 2 = 4, and a result of
    ''' 2. The cache is filtered three times: here, in NumberofTrades and in AverageNetProfitPct.
    ''' </summary>
    Public Function StandardDeviation(ByVal sSymbol As String, ByVal bBackTest As Boolean, ByVal nOrderType As enuTradeTypes) As Single
        Dim msADOErrDesc As String = String.Empty

        Try
            Dim aoOFiltered() As COrderData
            Dim dSum As Double
            Dim nTotalTrades As Integer
            Dim fMean As Single
            Dim tData As COrderData
            Dim tOData As COrderRecord

            If maoOrderData Is Nothing OrElse maoOrderData.Length <= 0 Then Exit Function
            'clone data in order to filter it
            aoOFiltered = FilterOrderData(sSymbol, bBackTest, nOrderType, False, Nothing)
            If Not aoOFiltered Is Nothing Then
                nTotalTrades = NumberofTrades(sSymbol, bBackTest, nOrderType)
                ' Protects the n - 1 divisor below.
                If nTotalTrades < 2 Then Return 0
                fMean = AverageNetProfitPct(sSymbol, bBackTest, nOrderType)
                For Each tData In aoOFiltered
                    For Each tOData In tData.aoOrders
                        dSum += Math.Pow((tOData.PctNetProfit(tData.sSymbol, tData.sCountry, tData.sExchange, tData.nSymbolType, tData.dPriceFactor) - fMean), 2) 'VT-15472
                    Next
                Next
            End If

            Dim fTmp As Single = CSng(Math.Sqrt(dSum / (nTotalTrades - 1)))
            Return fTmp
        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, msADOErrDesc)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & msADOErrDesc, False)
        End Try
    End Function

    ''' <summary>
    ''' Sample excess kurtosis: n(n+1)/((n-1)(n-2)(n-3)) × Σ(x - mean)^4 / s^4 -
    ''' 3(n-1)^2/((n-2)(n-3)), with s taken from StandardDeviation over the same filters. For n = 4
    ''' the two factors are 20/6 ≈ 3.33 and 27/2 = 13.5.
    ''' </summary>
    Public Function Kurtosis(ByVal sSymbol As String, ByVal bBackTest As Boolean, ByVal nOrderType As enuTradeTypes) As Double
        Dim msADOErrDesc As String = String.Empty

        Try
            Dim aoOFiltered() As COrderData
            Dim nTotalTrades As Integer
            Dim fMean As Single
            Dim dDividend As Double
            Dim dSum As Double
            Dim tData As COrderData
            Dim tOData As COrderRecord

            If maoOrderData Is Nothing OrElse maoOrderData.Length <= 0 Then Exit Function
            'clone data in order to filter it
            aoOFiltered = FilterOrderData(sSymbol, bBackTest, nOrderType, False, Nothing)
            If Not aoOFiltered Is Nothing Then
                nTotalTrades = NumberofTrades(sSymbol, bBackTest, nOrderType)
                ' The (n-2)(n-3) denominators need at least four trades, so smaller samples return
                ' 0.
                If nTotalTrades < 4 Then Return 0
                fMean = AverageNetProfitPct(sSymbol, bBackTest, nOrderType)
                For Each tData In aoOFiltered
                    For Each tOData In tData.aoOrders
                        dSum += Math.Pow((tOData.PctNetProfit(tData.sSymbol, tData.sCountry, tData.sExchange, tData.nSymbolType, tData.dPriceFactor) - fMean), 4) 'VT-15472
                    Next
                Next
            End If

            ' s^4 is recomputed through StandardDeviation, which filters the cache again.
            dDividend = Math.Pow(StandardDeviation(sSymbol, bBackTest, nOrderType), 4)

            Dim dTmp As Double = (dSum * nTotalTrades * (nTotalTrades + 1) / (dDividend * (nTotalTrades - 1) * (nTotalTrades - 2) * (nTotalTrades - 3)) - ((3 * ((nTotalTrades - 1) ^ 2)) / ((nTotalTrades - 2) * (nTotalTrades - 3))))
            Return dTmp
        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, msADOErrDesc)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & msADOErrDesc, False)
        End Try
    End Function
    ''' <summary>
    ''' Counts all cached order records of one type across every symbol, ignoring the symbol and
    ''' back-test/forward-test filters.
    ''' </summary>
    Public Function NumOrders(ByVal nOrderType As enuTradeTypes) As Integer
        Dim msADOErrDesc As String = String.Empty

        Try
            Dim aoOFiltered() As COrderData
            Dim nTotalOrders As Integer
            Dim tData As COrderData
            Dim nInd As Integer

            If maoOrderData Is Nothing OrElse maoOrderData.Length <= 0 Then
                Return 0
            End If

            ' Sized one slot larger than the cache, which leaves a trailing Nothing slot;
            ' FilterByOrderType and the counting loop both skip Nothing entries.
            ReDim aoOFiltered(maoOrderData.Length)
            For nInd = 0 To maoOrderData.Length - 1
                aoOFiltered(nInd) = maoOrderData(nInd).Clone()
            Next

            aoOFiltered = FilterByOrderType(nOrderType, aoOFiltered)

            If Not aoOFiltered Is Nothing Then
                For Each tData In aoOFiltered
                    If Not tData Is Nothing Then nTotalOrders += tData.aoOrders.Length
                Next
            End If

            Return nTotalOrders
        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, msADOErrDesc)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & msADOErrDesc, False)
        End Try
    End Function

    ''' <summary>
    ''' Asks the symbol manager for the symbols that have rows in the current orders table,
    ''' restricted by periodicity, compression and the linked filter table; returns Nothing without
    ''' a results database.
    ''' </summary>
    Public Function GetSymbols(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As String()
        Dim msADOErrDesc As String = String.Empty

        Try
            If goDBResults Is Nothing Then Return Nothing

            Return moSymbolMgr.GetOrderSymbols(nPeriodicity, nCompression, msTableName, SYMBOLS_FILTER_TABLE)
        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, msADOErrDesc)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & msADOErrDesc, False)
        End Try
    End Function

    ''' <summary>
    ''' Counts the entries left after filtering. Only the symbol filter drops entries, so an entry
    ''' whose orders were all filtered out still counts, and several entries for one symbol each
    ''' count. Returns 0 with an empty cache.
    ''' </summary>
    Public Function UniqueSymbolCount(ByVal sSymbol As String, ByVal bBackTest As Boolean, ByVal nOrderType As enuTradeTypes) As Integer
        Dim msADOErrDesc As String = String.Empty

        Try
            Dim aoOFiltered() As COrderData
            If maoOrderData Is Nothing OrElse maoOrderData.Length <= 0 Then Return 0

            aoOFiltered = FilterOrderData(sSymbol, bBackTest, nOrderType, False, Nothing)
            If Not aoOFiltered Is Nothing Then Return aoOFiltered.Length
        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, msADOErrDesc)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & msADOErrDesc, False)
        End Try
    End Function

    ''' <summary>
    ''' Returns nNumBarsPerYear of the first cached entry. The order-type filter never removes
    ''' entries, so the value is the same for every nOrderType; 0 with an empty cache.
    ''' </summary>
    Public Function BarsPerYear(ByVal nOrderType As enuTradeTypes) As Integer
        Dim msADOErrDesc As String = String.Empty

        Try
            Dim aoOFiltered() As COrderData
            Dim nInd As Integer

            If maoOrderData Is Nothing OrElse maoOrderData.Length <= 0 Then Return 0
            'clone data in order to filter it
            ReDim aoOFiltered(maoOrderData.Length)
            For nInd = 0 To maoOrderData.Length - 1
                aoOFiltered(nInd) = maoOrderData(nInd).Clone()
            Next

            aoOFiltered = FilterByOrderType(nOrderType, aoOFiltered)
            If Not aoOFiltered Is Nothing AndAlso aoOFiltered.Length > 0 Then Return aoOFiltered(0).nNumBarsPerYear
        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, msADOErrDesc)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & msADOErrDesc, False)
        End Try
    End Function

    ''' <summary>
    ''' Total number of order records that survive the symbol, back-test and order-type filters,
    ''' summed over all entries.
    ''' </summary>
    Public Function NumberofTrades(ByVal sSymbol As String, ByVal bBackTest As Boolean, ByVal nOrderType As enuTradeTypes) As Integer
        Dim msADOErrDesc As String = String.Empty

        Try
            Dim aoOFiltered() As COrderData
            Dim nTotalTrades As Integer
            Dim tData As COrderData
            If maoOrderData Is Nothing OrElse maoOrderData.Length <= 0 Then Exit Function
            'clone data in order to filter it
            aoOFiltered = FilterOrderData(sSymbol, bBackTest, nOrderType, False, Nothing)
            If Not aoOFiltered Is Nothing Then
                For Each tData In aoOFiltered
                    If Not tData.aoOrders Is Nothing Then
                        nTotalTrades += tData.aoOrders.Length
                    End If
                Next
            End If

            Return nTotalTrades
        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, msADOErrDesc)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & msADOErrDesc, False)
        End Try
    End Function
    ''' <summary>
    ''' Same count, using an inclusive entry-date range and the optional advisor level in place of
    ''' the back-test flag.
    ''' </summary>
    Public Function NumberofTrades(ByVal sSymbol As String, ByVal dMinDate As Date, ByVal dMaxDate As Date, ByVal nOrderType As enuTradeTypes, ByVal bAdvisorFilter As Boolean, ByVal nAdvisorLevel As Integer) As Integer
        Dim msADOErrDesc As String = String.Empty

        Try
            Dim aoOFiltered() As COrderData
            Dim nTotalTrades As Integer
            Dim tData As COrderData

            If maoOrderData Is Nothing OrElse maoOrderData.Length <= 0 Then Return 0
            'clone data in order to filter it
            aoOFiltered = FilterOrderData(sSymbol, dMinDate, dMaxDate, nOrderType, bAdvisorFilter, nAdvisorLevel)
            If Not aoOFiltered Is Nothing Then
                For Each tData In aoOFiltered
                    If Not tData.aoOrders Is Nothing Then
                        nTotalTrades += tData.aoOrders.Length
                    End If
                Next
            End If

            Return nTotalTrades
        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, msADOErrDesc)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & msADOErrDesc, False)
        End Try
    End Function
    ''' <summary>
    ''' Sums each filtered entry's own BarsInTrade() result; entries without an aoOrders array are
    ''' skipped.
    ''' </summary>
    Public Function NumberOfBarsInTrade(ByVal sSymbol As String, ByVal bBackTest As Boolean, ByVal nOrderType As enuTradeTypes) As Integer
        Dim msADOErrDesc As String = String.Empty

        Try
            Dim aoOFiltered() As COrderData
            Dim nTotalBars As Integer
            Dim tData As COrderData
            If maoOrderData Is Nothing OrElse maoOrderData.Length <= 0 Then Exit Function
            'clone data in order to filter it
            aoOFiltered = FilterOrderData(sSymbol, bBackTest, nOrderType, False, Nothing)
            If Not aoOFiltered Is Nothing Then
                For Each tData In aoOFiltered
                    If Not tData.aoOrders Is Nothing Then
                        nTotalBars += tData.BarsInTrade()
                    End If
                Next
            End If
            Return nTotalBars
        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, msADOErrDesc)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & msADOErrDesc, False)
        End Try
    End Function
    ''' <summary>
    ''' Converts the configured back-test or forward-test length in bars into years, using the
    ''' settings given to Initialize rather than the cached orders. Example: nLenBT 504 with 252
    ''' bars per year gives 2.0. nNumBarsPerYear must be non-zero for a finite result.
    ''' </summary>
    Public Function NumberOfYearsInTestPeriod(ByVal bBackTest As Boolean, ByVal nNumBarsPerYear As Integer) As Single
        Dim msADOErrDesc As String = String.Empty

        Try
            If bBackTest Then
                Return CSng(mtSettings.nLenBT / nNumBarsPerYear)
            End If

            Return CSng(mtSettings.nLenFT / nNumBarsPerYear)
        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, msADOErrDesc)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & msADOErrDesc, False)
        End Try
    End Function

    ''' <summary>
    ''' Counts filtered trades whose net, weighted profit from CalculateProfit over their trade plan
    ''' is positive. A record without a trade plan yields a profit of 0 and is never counted, unlike
    ''' in the percentage statistics, which use PctNetProfit.
    ''' </summary>
    Public Function ProfitableTrades(ByVal sSymbol As String, ByVal bBackTest As Boolean, ByVal nOrderType As enuTradeTypes) As Integer
        Dim msADOErrDesc As String = String.Empty

        Try
            Dim aoOFiltered() As COrderData
            Dim nProfitableTrades As Integer
            Dim tData As COrderData
            Dim tOData As COrderRecord

            If maoOrderData Is Nothing OrElse maoOrderData.Length <= 0 Then Exit Function
            'clone data in order to filter it
            aoOFiltered = FilterOrderData(sSymbol, bBackTest, nOrderType, False, Nothing)
            If Not aoOFiltered Is Nothing Then
                For Each tData In aoOFiltered
                    If Not tData.aoOrders Is Nothing Then
                        For Each tOData In tData.aoOrders
                            If CalculateProfit(tOData.aoOrderTradePlan, tData.nSymbolType, tData.dPriceFactor, True, True) > 0 Then
                                nProfitableTrades += 1
                            End If
                        Next
                    End If
                Next
            End If

            Return nProfitableTrades
        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, msADOErrDesc)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & msADOErrDesc, False)
        End Try
    End Function

    ''' <summary>
    ''' Percentage of profitable trades: 7 of 20 gives 0.35 × 100 = 35; 0 when no trade passes the
    ''' filters.
    ''' </summary>
    Public Function AverageHitRate(ByVal sSymbol As String, ByVal bBackTest As Boolean, ByVal nOrderType As enuTradeTypes) As Single
        Dim msADOErrDesc As String = String.Empty

        Try
            Dim nNumberOfTrades As Integer
            Dim nProfitableTrades As Integer
            Dim fAverageHitRate As Single

            If maoOrderData Is Nothing OrElse maoOrderData.Length <= 0 Then Exit Function

            nNumberOfTrades = NumberofTrades(sSymbol, bBackTest, nOrderType)
            nProfitableTrades = ProfitableTrades(sSymbol, bBackTest, nOrderType)

            If nNumberOfTrades > 0 Then fAverageHitRate = CSng(nProfitableTrades / nNumberOfTrades)
            'convert it to percent
            Return fAverageHitRate * 100
        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, msADOErrDesc)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & msADOErrDesc, False)
        End Try
    End Function

    ''' <summary>
    ''' Arithmetic mean of PctNetProfit over every filtered trade; 0 when there are none.
    ''' </summary>
    Public Function AverageNetProfitPct(ByVal sSymbol As String, ByVal bBackTest As Boolean, ByVal nOrderType As enuTradeTypes) As Single
        Dim msADOErrDesc As String = String.Empty

        Try
            Dim aoOFiltered() As COrderData
            Dim tData As COrderData
            Dim tOData As COrderRecord
            Dim fSumPctProfit As Single
            Dim fAverage As Single
            Dim nTotalTrades As Integer

            If maoOrderData Is Nothing OrElse maoOrderData.Length <= 0 Then Exit Function
            'clone data in order to filter it
            aoOFiltered = FilterOrderData(sSymbol, bBackTest, nOrderType, False, Nothing)
            If Not aoOFiltered Is Nothing Then
                For Each tData In aoOFiltered
                    If Not tData.aoOrders Is Nothing Then
                        For Each tOData In tData.aoOrders
                            fSumPctProfit += tOData.PctNetProfit(tData.sSymbol, tData.sCountry, tData.sExchange, tData.nSymbolType, tData.dPriceFactor)
                            nTotalTrades += 1
                        Next
                    End If
                Next
                If nTotalTrades > 0 Then fAverage = fSumPctProfit / nTotalTrades
            End If

            Return fAverage
        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, msADOErrDesc)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & msADOErrDesc, False)
        End Try
    End Function

    ''' <summary>
    ''' Sums the profit percentages of all filtered trades and divides by the number of distinct
    ''' symbol names that still have trades, giving a per-symbol total rather than a per-trade mean.
    ''' Example: symbol A with 2 and 4 and symbol B with 6 give 12 / 2 = 6.
    ''' </summary>
    Public Function AverageNetProfitPctSymbol(ByVal sSymbol As String, ByVal bBackTest As Boolean, ByVal nOrderType As enuTradeTypes) As Single
        Dim msADOErrDesc As String = String.Empty

        Try
            Dim aoOFiltered() As COrderData
            Dim tData As COrderData
            Dim tOData As COrderRecord
            Dim fSumPctProfit As Single
            Dim fAverage As Single
            If maoOrderData Is Nothing OrElse maoOrderData.Length <= 0 Then Exit Function
            'clone data in order to filter it
            aoOFiltered = FilterOrderData(sSymbol, bBackTest, nOrderType, False, Nothing)
            If Not aoOFiltered Is Nothing Then
                Dim oSymbols As New System.Collections.Specialized.StringCollection
                For Each tData In aoOFiltered
                    If Not tData.aoOrders Is Nothing AndAlso tData.aoOrders.Length > 0 Then
                        For Each tOData In tData.aoOrders
                            fSumPctProfit += tOData.PctNetProfit(tData.sSymbol, tData.sCountry, tData.sExchange, tData.nSymbolType, tData.dPriceFactor)
                        Next
                        ' StringCollection.Contains compares case-sensitively, so names that
                        ' differ only in case count as separate symbols.
                        If Not oSymbols.Contains(tData.sSymbol) Then oSymbols.Add(tData.sSymbol)
                    End If
                Next
                If oSymbols.Count > 0 Then fAverage = fSumPctProfit / oSymbols.Count
            End If

            Return fAverage
        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, msADOErrDesc)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & msADOErrDesc, False)
        End Try
    End Function

    ''' <summary>
    ''' Mean of NetProfit in money terms, not percent, over the filtered trades, using each entry's
    ''' symbol type and price factor.
    ''' </summary>
    Public Function AverageNetProfit(ByVal sSymbol As String, ByVal bBackTest As Boolean, ByVal nOrderType As enuTradeTypes) As Single
        Dim msADOErrDesc As String = String.Empty

        Try
            Dim aoOFiltered() As COrderData
            Dim tData As COrderData
            Dim tOData As COrderRecord
            Dim fSumProfit As Single
            Dim fAverage As Single
            Dim nTotalTrades As Integer

            If maoOrderData Is Nothing OrElse maoOrderData.Length <= 0 Then Exit Function
            'clone data in order to filter it
            aoOFiltered = FilterOrderData(sSymbol, bBackTest, nOrderType, False, Nothing)
            If Not aoOFiltered Is Nothing Then
                For Each tData In aoOFiltered
                    If Not tData.aoOrders Is Nothing Then
                        For Each tOData In tData.aoOrders
                            fSumProfit += tOData.NetProfit(tData.nSymbolType, tData.dPriceFactor)
                            nTotalTrades += 1
                        Next
                    End If
                Next
                If nTotalTrades > 0 Then fAverage = fSumProfit / nTotalTrades
            End If

            Return fAverage
        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, msADOErrDesc)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & msADOErrDesc, False)
        End Try
    End Function

    ''' <summary>
    ''' Mean bars in trade. Dividing the Integer sum with / keeps the fraction, so 25 bars over 4
    ''' trades gives 6.25.
    ''' </summary>
    Public Function AverageTradeLength(ByVal sSymbol As String, ByVal bBackTest As Boolean, ByVal nOrderType As enuTradeTypes) As Single
        Dim msADOErrDesc As String = String.Empty

        Try
            Dim aoOFiltered() As COrderData
            Dim tData As COrderData
            Dim tOData As COrderRecord
            Dim nSumBarsInTrade As Integer
            Dim fAverage As Single
            Dim nTotalTrades As Integer

            If maoOrderData Is Nothing OrElse maoOrderData.Length <= 0 Then Exit Function
            'clone data in order to filter it
            aoOFiltered = FilterOrderData(sSymbol, bBackTest, nOrderType, False, Nothing)
            If Not aoOFiltered Is Nothing Then
                For Each tData In aoOFiltered
                    If Not tData.aoOrders Is Nothing Then
                        For Each tOData In tData.aoOrders
                            nSumBarsInTrade += tOData.BarsInTrade()
                            nTotalTrades += 1
                        Next
                    End If
                Next
                If nTotalTrades > 0 Then fAverage = CSng(nSumBarsInTrade / nTotalTrades)
            End If

            Return fAverage
        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, msADOErrDesc)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & msADOErrDesc, False)
        End Try
    End Function

    ''' <summary>
    ''' Bar-weighted mean APR, where each trade's APR is weighted by its bars in trade. Example: APR
    ''' 10 over 5 bars and APR 20 over 15 bars give (50 + 300) / 20 = 17.5. Trades of zero bars add
    ''' nothing, and the result is 0 when every trade has zero bars.
    ''' </summary>
    Public Function AverageAPR(ByVal sSymbol As String, ByVal bBackTest As Boolean, ByVal nOrderType As enuTradeTypes) As Single
        Dim msADOErrDesc As String = String.Empty

        Try
            Dim aoOFiltered() As COrderData
            Dim tData As COrderData
            Dim tOData As COrderRecord
            Dim fSumAPR As Single
            Dim fAverage As Single
            Dim nTotalDenominator As Integer
            Dim nDenominator As Integer

            If maoOrderData Is Nothing OrElse maoOrderData.Length <= 0 Then Exit Function
            'clone data in order to filter it
            aoOFiltered = FilterOrderData(sSymbol, bBackTest, nOrderType, False, Nothing)
            If Not aoOFiltered Is Nothing Then
                For Each tData In aoOFiltered
                    If Not tData.aoOrders Is Nothing Then
                        For Each tOData In tData.aoOrders
                            nDenominator = tOData.BarsInTrade()
                            fSumAPR += tOData.APR(tData.nNumBarsPerYear, tData.sSymbol, tData.sCountry, tData.sExchange, tData.nSymbolType, tData.dPriceFactor) * nDenominator
                            nTotalDenominator += nDenominator
                        Next
                    End If
                Next
                If nTotalDenominator <> 0 Then fAverage = fSumAPR / nTotalDenominator
            End If

            Return fAverage
        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, msADOErrDesc)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & msADOErrDesc, False)
        End Try
    End Function

    ''' <summary>
    ''' Annualises the per-trade geometric mean growth factor by raising it to BarsPerYear / average
    ''' exposure, then passes the result to MakePercent. Example: a factor of 1.002 with 252 bars
    ''' per year and exposure 10 gives 1.002^25.2 ≈ 1.0516. Returns 0 for an empty cache or zero
    ''' exposure.
    ''' </summary>
    Public Function EPR(ByVal sSymbol As String, ByVal bBackTest As Boolean, ByVal nOrderType As enuTradeTypes) As Single
        Dim msADOErrDesc As String = String.Empty

        Try
            Dim fValue As Single
            Dim fExposure As Single

            If maoOrderData Is Nothing OrElse maoOrderData.Length <= 0 Then Return 0.0#

            fExposure = AverageExposure(sSymbol, bBackTest, nOrderType)

            If fExposure = 0 Then Return 0.0#

            Dim fGeometryMean As Single = GeometryMean(sSymbol, bBackTest, nOrderType)

            ' BarsPerYear reads only the first cached entry, so entries with another bars-per-year
            ' value do not change the exponent.
            fValue = CSng(fGeometryMean ^ (BarsPerYear(nOrderType) / fExposure))

            Return modMathUtils.MakePercent(fValue)
        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, msADOErrDesc)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & msADOErrDesc, False)
        End Try
    End Function

    ''' <summary>
    ''' Like EPR, but the exponent divides bars per year by the average trade length in bars: 252 /
    ''' 12.6 = 20, so 1.002 becomes 1.002^20 ≈ 1.0408.
    ''' </summary>
    Public Function LPR(ByVal sSymbol As String, ByVal bBackTest As Boolean, ByVal nOrderType As enuTradeTypes) As Single
        Dim msADOErrDesc As String = String.Empty

        Try
            Dim fValue As Single
            Dim fAverageTradeLength As Single

            If maoOrderData Is Nothing OrElse maoOrderData.Length <= 0 Then Return 0.0#

            fAverageTradeLength = AverageTradeLength(sSymbol, bBackTest, nOrderType)
            If fAverageTradeLength = 0 Then Return 0.0#

            Dim fGeometryMean As Single = GeometryMean(sSymbol, bBackTest, nOrderType)

            fValue = CSng(fGeometryMean ^ (BarsPerYear(nOrderType) / fAverageTradeLength))

            Return modMathUtils.MakePercent(fValue)
        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, msADOErrDesc)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & msADOErrDesc, False)
        End Try
    End Function

    ''' <summary>
    ''' EPR computed from the best geometric mean over the scaling factors tried by GeometryMeanF,
    ''' instead of the unscaled one.
    ''' </summary>
    Public Function EPROptimal(ByVal sSymbol As String, ByVal bBackTest As Boolean, ByVal nOrderType As enuTradeTypes) As Single
        Dim msADOErrDesc As String = String.Empty

        Dim fValue As Single
        Dim fGeometryMean As Single
        Dim fExposure As Single
        Dim fBestAlpha As Single

        Try
            If maoOrderData Is Nothing OrElse maoOrderData.Length <= 0 Then Return 0.0#

            fExposure = AverageExposure(sSymbol, bBackTest, nOrderType)
            If fExposure = 0 Then Return 0.0#

            fGeometryMean = GeometryMeanF(sSymbol, bBackTest, nOrderType, fBestAlpha)

            fValue = CSng(fGeometryMean ^ (BarsPerYear(nOrderType) / fExposure))

            Return modMathUtils.MakePercent(fValue)
        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, msADOErrDesc)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & msADOErrDesc, False)
        End Try
    End Function

    ''' <summary>
    ''' LPR using the best scaled geometric mean; the chosen factor is discarded here and can be
    ''' read through OptimalAlpha.
    ''' </summary>
    Public Function LPROptimal(ByVal sSymbol As String, ByVal bBackTest As Boolean, ByVal nOrderType As enuTradeTypes) As Single
        Dim msADOErrDesc As String = String.Empty

        Dim fValue As Single
        Dim fAverageTradeLength As Single
        Dim fGeometryMean As Single
        Dim fBestAlpha As Single

        Try
            If maoOrderData Is Nothing OrElse maoOrderData.Length <= 0 Then Return 0.0#

            fAverageTradeLength = AverageTradeLength(sSymbol, bBackTest, nOrderType)
            If fAverageTradeLength = 0 Then Return 0.0#

            fGeometryMean = GeometryMeanF(sSymbol, bBackTest, nOrderType, fBestAlpha)

            fValue = CSng(fGeometryMean ^ (BarsPerYear(nOrderType) / fAverageTradeLength))

            Return modMathUtils.MakePercent(fValue)
        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, msADOErrDesc)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & msADOErrDesc, False)
        End Try
    End Function

    ''' <summary>
    ''' Returns the factor between 0 and 10, in steps of 0.05, that maximised the geometric mean of
    ''' 1 + factor × return. The result is 0 when no factor beat the factor-0 result of 1, or when
    ''' there are no trades.
    ''' </summary>
    Public Function OptimalAlpha(ByVal sSymbol As String, ByVal bBackTest As Boolean, ByVal nOrderType As enuTradeTypes) As Single
        Dim msADOErrDesc As String = String.Empty

        Try
            Dim fBestAlpha As Single

            If maoOrderData Is Nothing OrElse maoOrderData.Length <= 0 Then Return 0.0#

            GeometryMeanF(sSymbol, bBackTest, nOrderType, fBestAlpha)

            Return fBestAlpha
        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, msADOErrDesc)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & msADOErrDesc, False)
        End Try
    End Function

    ''' <summary>
    ''' Same search over trades selected by symbol, inclusive entry-date range and order type,
    ''' without the back-test flag or the advisor filter.
    ''' </summary>
    Public Function OptimalAlpha(ByVal sSymbol As String, ByVal dMinDate As Date, ByVal dMaxDate As Date, ByVal nOrderType As enuTradeTypes) As Single
        Dim msADOErrDesc As String = String.Empty

        Try
            Dim fBestAlpha As Single

            If maoOrderData Is Nothing OrElse maoOrderData.Length <= 0 Then Return 0.0#

            GeometryMeanF(sSymbol, dMinDate, dMaxDate, nOrderType, fBestAlpha)

            Return fBestAlpha
        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, msADOErrDesc)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & msADOErrDesc, False)
        End Try
    End Function

    ''' <summary>
    ''' Scales the sum of PctNetProfitSimple over the filtered trades by bars per year divided by
    ''' the total bars spent in trades. Example: a sum of 12 with 252 bars per year and 60 bars in
    ''' trades gives 12 × 252 / 60 = 50.4. Returns 0 when no bars were spent in trades.
    ''' </summary>
    Public Function AverageAPROffProfitPct(ByVal sSymbol As String, ByVal bBackTest As Boolean, ByVal nOrderType As enuTradeTypes) As Single
        Dim msADOErrDesc As String = String.Empty

        Try
            Dim aoOFiltered() As COrderData
            Dim tData As COrderData
            Dim tOData As COrderRecord
            Dim fSumPctProfit As Single
            Dim fAverage As Single
            Dim nBarsPerYear As Integer
            Dim nTradeLength As Integer

            If maoOrderData Is Nothing OrElse maoOrderData.Length <= 0 Then Exit Function
            nBarsPerYear = BarsPerYear(nOrderType)
            'get average trade length
            nTradeLength = TotalTradeLength(sSymbol, bBackTest, nOrderType)
            If nTradeLength > 0 Then
                'clone data in order to filter it
                aoOFiltered = FilterOrderData(sSymbol, bBackTest, nOrderType, False, Nothing)
                If Not aoOFiltered Is Nothing Then
                    For Each tData In aoOFiltered
                        If Not tData.aoOrders Is Nothing Then
                            For Each tOData In tData.aoOrders
                                fSumPctProfit += tOData.PctNetProfitSimple(tData, nBarsPerYear)
                            Next
                        End If
                    Next
                    fAverage = fSumPctProfit * nBarsPerYear / nTradeLength
                End If
            End If

            Return fAverage
        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, msADOErrDesc)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & msADOErrDesc, False)
        End Try
    End Function

    ''' <summary>
    ''' Largest BarsInTrade among the filtered trades; 0 if there are none.
    ''' </summary>
    Public Function LongestTrade(ByVal sSymbol As String, ByVal bBackTest As Boolean, ByVal nOrderType As enuTradeTypes) As Integer
        Dim msADOErrDesc As String = String.Empty

        Try
            Dim aoOFiltered() As COrderData
            Dim tData As COrderData
            Dim tOData As COrderRecord
            Dim nLongestTrade As Integer

            If maoOrderData Is Nothing OrElse maoOrderData.Length <= 0 Then Exit Function
            'clone data in order to filter it
            aoOFiltered = FilterOrderData(sSymbol, bBackTest, nOrderType, False, Nothing)
            If Not aoOFiltered Is Nothing Then
                For Each tData In aoOFiltered
                    If Not tData.aoOrders Is Nothing Then
                        For Each tOData In tData.aoOrders
                            If nLongestTrade < tOData.BarsInTrade() Then nLongestTrade = tOData.BarsInTrade()
                        Next
                    End If
                Next
            End If

            Return nLongestTrade
        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, msADOErrDesc)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & msADOErrDesc, False)
        End Try
    End Function

    ''' <summary>
    ''' Seeds the minimum with LongestTrade so the first comparison needs no special case; with no
    ''' trades both results are 0.
    ''' </summary>
    Public Function ShortestTrade(ByVal sSymbol As String, ByVal bBackTest As Boolean, ByVal nOrderType As enuTradeTypes) As Integer
        Dim msADOErrDesc As String = String.Empty

        Try
            Dim aoOFiltered() As COrderData
            Dim tData As COrderData
            Dim tOData As COrderRecord
            Dim nShortestTrade As Integer

            If maoOrderData Is Nothing OrElse maoOrderData.Length <= 0 Then Exit Function
            nShortestTrade = LongestTrade(sSymbol, bBackTest, nOrderType)
            'clone data in order to filter it
            aoOFiltered = FilterOrderData(sSymbol, bBackTest, nOrderType, False, Nothing)
            If Not aoOFiltered Is Nothing Then
                For Each tData In aoOFiltered
                    If Not tData.aoOrders Is Nothing Then
                        For Each tOData In tData.aoOrders
                            If nShortestTrade > tOData.BarsInTrade() Then nShortestTrade = tOData.BarsInTrade()
                        Next
                    End If
                Next
            End If

            Return nShortestTrade
        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, msADOErrDesc)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & msADOErrDesc, False)
        End Try
    End Function

    ''' <summary>
    ''' Sums the back-test or forward-test window length once per surviving entry; entries whose
    ''' orders were all filtered out stay in the array and still add their window.
    ''' </summary>
    Public Function TotalPeriodLength(ByVal sSymbol As String, ByVal bBackTest As Boolean, ByVal nOrderType As enuTradeTypes) As Integer
        Dim msADOErrDesc As String = String.Empty

        Try
            Dim aoOFiltered() As COrderData
            Dim tData As COrderData
            Dim nTotalLength As Integer

            If maoOrderData Is Nothing OrElse maoOrderData.Length <= 0 Then Exit Function
            'clone data in order to filter it
            aoOFiltered = FilterOrderData(sSymbol, bBackTest, nOrderType, False, Nothing)
            If Not aoOFiltered Is Nothing Then
                For Each tData In aoOFiltered
                    If bBackTest Then
                        nTotalLength += tData.nBTLength
                    Else
                        nTotalLength += tData.nFTLength
                    End If
                Next
            End If

            Return nTotalLength
        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, msADOErrDesc)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & msADOErrDesc, False)
        End Try
    End Function

    ''' <summary>
    ''' Total bars spent in the filtered trades; PercentInTrade divides it by TotalPeriodLength.
    ''' </summary>
    Public Function TotalTradeLength(ByVal sSymbol As String, ByVal bBackTest As Boolean, ByVal nOrderType As enuTradeTypes) As Integer
        Dim msADOErrDesc As String = String.Empty

        Try
            Dim aoOFiltered() As COrderData
            Dim tData As COrderData
            Dim tOData As COrderRecord
            Dim nTotalLength As Integer

            If maoOrderData Is Nothing OrElse maoOrderData.Length <= 0 Then Exit Function
            'clone data in order to filter it
            aoOFiltered = FilterOrderData(sSymbol, bBackTest, nOrderType, False, Nothing)
            If Not aoOFiltered Is Nothing Then
                For Each tData In aoOFiltered
                    If Not tData.aoOrders Is Nothing Then
                        For Each tOData In tData.aoOrders
                            nTotalLength += tOData.BarsInTrade()
                        Next
                    End If
                Next
            End If
            Return nTotalLength
        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, msADOErrDesc)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & msADOErrDesc, False)
        End Try
    End Function

    ''' <summary>
    ''' Mean of the positive profit percentages only; trades at or below 0 are left out of both the
    ''' sum and the count.
    ''' </summary>
    Public Function AverageProfitNotLoss(ByVal sSymbol As String, ByVal bBackTest As Boolean, ByVal nOrderType As enuTradeTypes) As Single
        Dim msADOErrDesc As String = String.Empty

        Try
            Dim aoOFiltered() As COrderData
            Dim tData As COrderData
            Dim tOData As COrderRecord
            Dim fPctProfit As Single
            Dim fSumPctProfit As Single
            Dim fAverage As Single
            Dim nTotalTrades As Integer

            If maoOrderData Is Nothing OrElse maoOrderData.Length <= 0 Then Exit Function
            'clone data in order to filter it
            aoOFiltered = FilterOrderData(sSymbol, bBackTest, nOrderType, False, Nothing)
            If Not aoOFiltered Is Nothing Then
                For Each tData In aoOFiltered
                    If Not tData.aoOrders Is Nothing Then
                        For Each tOData In tData.aoOrders
                            fPctProfit = tOData.PctNetProfit(tData.sSymbol, tData.sCountry, tData.sExchange, tData.nSymbolType, tData.dPriceFactor)
                            If fPctProfit > 0 Then
                                fSumPctProfit += fPctProfit
                                nTotalTrades += 1
                            End If
                        Next
                    End If
                Next
                If nTotalTrades > 0 Then fAverage = fSumPctProfit / nTotalTrades
            End If

            Return fAverage
        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, msADOErrDesc)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & msADOErrDesc, False)
        End Try
    End Function

    ''' <summary>
    ''' Largest positive profit percentage, or 0 when no trade gained.
    ''' </summary>
    Public Function HighestProfit(ByVal sSymbol As String, ByVal bBackTest As Boolean, ByVal nOrderType As enuTradeTypes) As Single
        Dim msADOErrDesc As String = String.Empty

        Try
            Dim aoOFiltered() As COrderData
            Dim tData As COrderData
            Dim tOData As COrderRecord
            Dim fPctProfit As Single
            Dim fHighestProfit As Single

            If maoOrderData Is Nothing OrElse maoOrderData.Length <= 0 Then Exit Function
            'clone data in order to filter it
            aoOFiltered = FilterOrderData(sSymbol, bBackTest, nOrderType, False, Nothing)
            If Not aoOFiltered Is Nothing Then
                For Each tData In aoOFiltered
                    If Not tData.aoOrders Is Nothing Then
                        For Each tOData In tData.aoOrders
                            fPctProfit = tOData.PctNetProfit(tData.sSymbol, tData.sCountry, tData.sExchange, tData.nSymbolType, tData.dPriceFactor)
                            If (fPctProfit > 0) AndAlso (fHighestProfit < fPctProfit) Then fHighestProfit = fPctProfit
                        Next
                    End If
                Next
            End If

            Return fHighestProfit
        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, msADOErrDesc)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & msADOErrDesc, False)
        End Try
    End Function

    ''' <summary>
    ''' Smallest positive profit percentage, seeded with HighestProfit: gains of 3, 1.5 and 8 give
    ''' 1.5, and no gains at all give 0.
    ''' </summary>
    Public Function LowestProfit(ByVal sSymbol As String, ByVal bBackTest As Boolean, ByVal nOrderType As enuTradeTypes) As Single
        Dim msADOErrDesc As String = String.Empty

        Try
            Dim aoOFiltered() As COrderData
            Dim tData As COrderData
            Dim tOData As COrderRecord
            Dim fPctProfit As Single
            Dim fLowestProfit As Single

            If maoOrderData Is Nothing OrElse maoOrderData.Length <= 0 Then Exit Function
            fLowestProfit = HighestProfit(sSymbol, bBackTest, nOrderType)
            'clone data in order to filter it
            aoOFiltered = FilterOrderData(sSymbol, bBackTest, nOrderType, False, Nothing)
            If Not aoOFiltered Is Nothing Then
                For Each tData In aoOFiltered
                    If Not tData.aoOrders Is Nothing Then
                        For Each tOData In tData.aoOrders
                            fPctProfit = tOData.PctNetProfit(tData.sSymbol, tData.sCountry, tData.sExchange, tData.nSymbolType, tData.dPriceFactor)
                            If (fPctProfit > 0) AndAlso (fPctProfit < fLowestProfit) Then fLowestProfit = fPctProfit
                        Next
                    End If
                Next
            End If

            Return fLowestProfit
        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, msADOErrDesc)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & msADOErrDesc, False)
        End Try
    End Function

    ''' <summary>
    ''' Longest run of trades with positive NetProfit, in iteration order entry by entry. The run
    ''' counter is not reset between entries, so a streak can continue from one symbol into the
    ''' next. A break-even trade ends a run: +, +, 0, + gives 2.
    ''' </summary>
    Public Function ConsecutiveWins(ByVal sSymbol As String, ByVal bBackTest As Boolean, ByVal nOrderType As enuTradeTypes) As Integer
        Dim msADOErrDesc As String = String.Empty

        Try
            Dim aoOFiltered() As COrderData
            Dim nMaxConsecutiveWins As Integer
            Dim nCurrentConsecutiveWins As Integer
            Dim tData As COrderData
            Dim tOData As COrderRecord
            Dim fPctProfit As Single

            If maoOrderData Is Nothing OrElse maoOrderData.Length <= 0 Then Exit Function
            'clone data in order to filter it
            aoOFiltered = FilterOrderData(sSymbol, bBackTest, nOrderType, False, Nothing)
            If Not aoOFiltered Is Nothing Then
                For Each tData In aoOFiltered
                    If Not tData.aoOrders Is Nothing Then
                        For Each tOData In tData.aoOrders
                            ' Only the sign of NetProfit is used here.
                            fPctProfit = tOData.NetProfit(tData.nSymbolType, tData.dPriceFactor)
                            If fPctProfit > 0 Then
                                nCurrentConsecutiveWins += 1
                                If nCurrentConsecutiveWins > nMaxConsecutiveWins Then nMaxConsecutiveWins = nCurrentConsecutiveWins
                            Else
                                nCurrentConsecutiveWins = 0
                            End If
                        Next
                    End If
                Next
            End If

            Return nMaxConsecutiveWins
        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, msADOErrDesc)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & msADOErrDesc, False)
        End Try
    End Function

    ''' <summary>
    ''' Mean of the negative profit percentages, so the result is 0 or negative: -2 and -4 give -3.
    ''' </summary>
    Public Function AverageLoss(ByVal sSymbol As String, ByVal bBackTest As Boolean, ByVal nOrderType As enuTradeTypes) As Single
        Dim msADOErrDesc As String = String.Empty

        Try
            Dim aoOFiltered() As COrderData
            Dim tData As COrderData
            Dim tOData As COrderRecord
            Dim fPctProfit As Single
            Dim fTotalProfit As Single
            Dim fAveragePctProfit As Single
            Dim nTotalLosses As Integer

            If maoOrderData Is Nothing OrElse maoOrderData.Length <= 0 Then Exit Function
            'clone data in order to filter it
            aoOFiltered = FilterOrderData(sSymbol, bBackTest, nOrderType, False, Nothing)
            If Not aoOFiltered Is Nothing Then
                For Each tData In aoOFiltered
                    If Not tData.aoOrders Is Nothing Then
                        For Each tOData In tData.aoOrders
                            fPctProfit = tOData.PctNetProfit(tData.sSymbol, tData.sCountry, tData.sExchange, tData.nSymbolType, tData.dPriceFactor)
                            If fPctProfit < 0 Then
                                fTotalProfit += fPctProfit
                                nTotalLosses += 1
                            End If
                        Next
                    End If
                Next
                If nTotalLosses > 0 Then fAveragePctProfit = fTotalProfit / nTotalLosses
            End If

            Return fAveragePctProfit
        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, msADOErrDesc)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & msADOErrDesc, False)
        End Try
    End Function

    ''' <summary>
    ''' Most negative profit percentage, or 0 when no trade lost.
    ''' </summary>
    Public Function HighestLoss(ByVal sSymbol As String, ByVal bBackTest As Boolean, ByVal nOrderType As enuTradeTypes) As Single
        Dim msADOErrDesc As String = String.Empty

        Try
            Dim aoOFiltered() As COrderData
            Dim tData As COrderData
            Dim tOData As COrderRecord
            Dim fPctProfit As Single
            Dim fHighestLoss As Single

            If maoOrderData Is Nothing OrElse maoOrderData.Length <= 0 Then Exit Function
            'clone data in order to filter it
            aoOFiltered = FilterOrderData(sSymbol, bBackTest, nOrderType, False, Nothing)
            If Not aoOFiltered Is Nothing Then
                For Each tData In aoOFiltered
                    If Not tData.aoOrders Is Nothing Then
                        For Each tOData In tData.aoOrders
                            fPctProfit = tOData.PctNetProfit(tData.sSymbol, tData.sCountry, tData.sExchange, tData.nSymbolType, tData.dPriceFactor)
                            If (fPctProfit < 0) AndAlso (fPctProfit < fHighestLoss) Then fHighestLoss = fPctProfit
                        Next
                    End If
                Next
            End If

            Return fHighestLoss
        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, msADOErrDesc)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & msADOErrDesc, False)
        End Try
    End Function
    ''' <summary>
    ''' Loss closest to zero, seeded with HighestLoss: losses of -8, -3 and -1 give -1.
    ''' </summary>
    Public Function LowestLoss(ByVal sSymbol As String, ByVal bBackTest As Boolean, ByVal nOrderType As enuTradeTypes) As Single
        Dim msADOErrDesc As String = String.Empty

        Try
            Dim aoOFiltered() As COrderData
            Dim tData As COrderData
            Dim tOData As COrderRecord
            Dim fPctProfit As Single
            Dim fLowestLoss As Single

            If maoOrderData Is Nothing OrElse maoOrderData.Length <= 0 Then Exit Function
            fLowestLoss = HighestLoss(sSymbol, bBackTest, nOrderType)
            'clone data in order to filter it
            aoOFiltered = FilterOrderData(sSymbol, bBackTest, nOrderType, False, Nothing)
            If Not aoOFiltered Is Nothing Then
                For Each tData In aoOFiltered
                    If Not tData.aoOrders Is Nothing Then
                        For Each tOData In tData.aoOrders
                            fPctProfit = tOData.PctNetProfit(tData.sSymbol, tData.sCountry, tData.sExchange, tData.nSymbolType, tData.dPriceFactor)
                            If (fPctProfit < 0) AndAlso (fPctProfit > fLowestLoss) Then fLowestLoss = fPctProfit
                        Next
                    End If
                Next
            End If
            Return fLowestLoss
        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, msADOErrDesc)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & msADOErrDesc, False)
        End Try
    End Function

    ''' <summary>
    ''' Longest run of trades with negative NetProfit, counted the same way as ConsecutiveWins; a
    ''' break-even trade ends a run.
    ''' </summary>
    Public Function ConsecutiveLosses(ByVal sSymbol As String, ByVal bBackTest As Boolean, ByVal nOrderType As enuTradeTypes) As Integer
        Dim msADOErrDesc As String = String.Empty

        Try
            Dim aoOFiltered() As COrderData
            Dim nMaxLosses As Integer
            Dim nCurrentLosses As Integer
            Dim tData As COrderData
            Dim tOData As COrderRecord
            Dim fPctProfit As Single

            If maoOrderData Is Nothing OrElse maoOrderData.Length <= 0 Then Exit Function
            'clone data in order to filter it
            aoOFiltered = FilterOrderData(sSymbol, bBackTest, nOrderType, False, Nothing)
            If Not aoOFiltered Is Nothing Then
                For Each tData In aoOFiltered
                    If Not tData.aoOrders Is Nothing Then
                        For Each tOData In tData.aoOrders
                            fPctProfit = tOData.NetProfit(tData.nSymbolType, tData.dPriceFactor)
                            If fPctProfit < 0 Then
                                nCurrentLosses += 1
                                If nCurrentLosses > nMaxLosses Then nMaxLosses = nCurrentLosses
                            Else
                                nCurrentLosses = 0
                            End If
                        Next
                    End If
                Next
            End If

            Return nMaxLosses
        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, msADOErrDesc)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & msADOErrDesc, False)
        End Try
    End Function

    ''' <summary>
    ''' Mean of each filtered record's WDD() value; 0 with no trades.
    ''' </summary>
    Public Function AverageWDD(ByVal sSymbol As String, ByVal bBackTest As Boolean, ByVal nOrderType As enuTradeTypes) As Single
        Dim msADOErrDesc As String = String.Empty

        Try
            Dim aoOFiltered() As COrderData
            Dim tData As COrderData
            Dim tOData As COrderRecord
            Dim fSum As Single
            Dim fAverage As Single
            Dim nTotalTrades As Integer

            If maoOrderData Is Nothing OrElse maoOrderData.Length <= 0 Then Exit Function
            'clone data in order to filter it
            aoOFiltered = FilterOrderData(sSymbol, bBackTest, nOrderType, False, Nothing)
            If Not aoOFiltered Is Nothing Then
                For Each tData In aoOFiltered
                    If Not tData.aoOrders Is Nothing Then
                        For Each tOData In tData.aoOrders
                            fSum += tOData.WDD()
                            nTotalTrades += 1
                        Next
                    End If
                Next
                If nTotalTrades > 0 Then fAverage = fSum / nTotalTrades
            End If

            Return fAverage
        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, msADOErrDesc)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & msADOErrDesc, False)
        End Try
    End Function

    ''' <summary>
    ''' Largest WDD() value among the filtered trades; the starting value keeps the result at 0 or
    ''' above.
    ''' </summary>
    Public Function WorstWDD(ByVal sSymbol As String, ByVal bBackTest As Boolean, ByVal nOrderType As enuTradeTypes) As Single
        Dim msADOErrDesc As String = String.Empty

        Try
            Dim aoOFiltered() As COrderData
            Dim tData As COrderData
            Dim tOData As COrderRecord
            Dim fLargestWDD As Single

            If maoOrderData Is Nothing OrElse maoOrderData.Length <= 0 Then Exit Function
            'clone data in order to filter it
            aoOFiltered = FilterOrderData(sSymbol, bBackTest, nOrderType, False, Nothing)
            If Not aoOFiltered Is Nothing Then
                For Each tData In aoOFiltered
                    If Not tData.aoOrders Is Nothing Then
                        For Each tOData In tData.aoOrders
                            If tOData.WDD() > fLargestWDD Then fLargestWDD = tOData.WDD()
                        Next
                    End If
                Next
            End If

            Return fLargestWDD
        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, msADOErrDesc)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & msADOErrDesc, False)
        End Try
    End Function

    ''' <summary>
    ''' Share of the test windows spent in trades, as a percentage: 60 trade bars over 240 window
    ''' bars gives 25. The guard checks the results database rather than the cache; with an empty
    ''' cache both totals are 0 and the result is 0.
    ''' </summary>
    Public Function PercentInTrade(ByVal sSymbol As String, ByVal bBackTest As Boolean, ByVal nOrderType As enuTradeTypes) As Single
        Dim msADOErrDesc As String = String.Empty

        Try
            Dim nDaysInvested As Integer
            Dim nTotalLength As Integer
            Dim fPercent As Single

            If goDBResults Is Nothing Then Exit Function
            'total length based on the optimization phase
            nTotalLength = TotalPeriodLength(sSymbol, bBackTest, nOrderType)
            'get total length of all trades
            nDaysInvested = TotalTradeLength(sSymbol, bBackTest, nOrderType)

            If nTotalLength > 0 Then fPercent = CSng(nDaysInvested / nTotalLength * 100)

            Return fPercent
        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, msADOErrDesc)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & msADOErrDesc, False)
        End Try
    End Function

    ''' <summary>
    ''' Largest UnrealizedGain() among the filtered trades, never below 0.
    ''' </summary>
    Public Function LargestUnrealGain(ByVal sSymbol As String, ByVal bBackTest As Boolean, ByVal nOrderType As enuTradeTypes) As Single
        Dim msADOErrDesc As String = String.Empty

        Try
            Dim aoOFiltered() As COrderData
            Dim tData As COrderData
            Dim tOData As COrderRecord
            Dim fLargestUnrealGain As Single

            If maoOrderData Is Nothing OrElse maoOrderData.Length <= 0 Then Return 0.0#
            'clone data in order to filter it
            aoOFiltered = FilterOrderData(sSymbol, bBackTest, nOrderType, False, Nothing)
            If Not aoOFiltered Is Nothing Then
                For Each tData In aoOFiltered
                    If Not tData.aoOrders Is Nothing Then
                        For Each tOData In tData.aoOrders
                            If tOData.UnrealizedGain() > fLargestUnrealGain Then fLargestUnrealGain = tOData.UnrealizedGain()
                        Next
                    End If
                Next
            End If

            Return fLargestUnrealGain
        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, msADOErrDesc)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & msADOErrDesc, False)
        End Try
    End Function

    ''' <summary>
    ''' Mean of Efficiency() over the filtered trades; 0 with no trades.
    ''' </summary>
    Public Function AverageEfficiency(ByVal sSymbol As String, ByVal bBackTest As Boolean, ByVal nOrderType As enuTradeTypes) As Single
        Dim msADOErrDesc As String = String.Empty

        Try
            Dim aoOFiltered() As COrderData
            Dim tData As COrderData
            Dim tOData As COrderRecord
            Dim fSum As Single
            Dim fAverage As Single
            Dim nTotalTrades As Integer

            If maoOrderData Is Nothing OrElse maoOrderData.Length <= 0 Then Exit Function
            'clone data in order to filter it
            aoOFiltered = FilterOrderData(sSymbol, bBackTest, nOrderType, False, Nothing)
            If Not aoOFiltered Is Nothing Then
                For Each tData In aoOFiltered
                    If Not tData.aoOrders Is Nothing Then
                        For Each tOData In tData.aoOrders
                            fSum += tOData.Efficiency()
                            nTotalTrades += 1
                        Next
                    End If
                Next
                If nTotalTrades > 0 Then fAverage = fSum / nTotalTrades
            End If

            Return fAverage
        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, msADOErrDesc)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & msADOErrDesc, False)
        End Try
    End Function
#End Region

#Region "Private Methods"
    ''' <summary>
    ''' Keeps entries whose sSymbol equals sSymbol under String.Compare's case-sensitive,
    ''' culture-aware comparison; an empty or Nothing symbol returns the input array itself. A new
    ''' array is built in 1000-slot increments and then trimmed, so no match gives an empty array
    ''' rather than Nothing.
    ''' </summary>
    Private Function FilterBySymbol(ByVal sSymbol As String, ByVal aoOrderData() As COrderData) As COrderData()
        Dim aoOFiltered() As COrderData = Nothing
        If aoOrderData Is Nothing Then Return Nothing
        'no symbol specified, return all symbols
        If sSymbol Is Nothing OrElse sSymbol.Length = 0 Then Return aoOrderData

        ' ReDim to -1 starts from an empty array, so the growth check below fires on the first
        ' match.
        ReDim aoOFiltered(-1)

        Dim nFill As Integer
        Dim tData As COrderData
        For Each tData In aoOrderData
            If Not tData Is Nothing AndAlso String.Compare(tData.sSymbol, sSymbol) = 0 Then
                If nFill >= aoOFiltered.Length Then ReDim Preserve aoOFiltered(nFill + 1000)
                aoOFiltered(nFill) = tData
                nFill += 1
            End If
        Next
        'resize array
        If aoOFiltered.Length <> nFill Then ReDim Preserve aoOFiltered(nFill - 1)
        Return aoOFiltered
    End Function
    ''' <summary>
    ''' For each entry, keeps the records whose bBackTest equals the requested phase, and drops
    ''' buy-and-hold records (exactly one trade-plan entry) in either phase. Survivors are written
    ''' back into the entry's own aoOrders from index 0, and the array is trimmed. Entries
    ''' themselves are never removed, and the input array is returned.
    ''' </summary>
    Private Function FilterByBackTest(ByVal bBackTest As Boolean, ByVal aoOrderData() As COrderData) As COrderData()
        If aoOrderData Is Nothing Then Return Nothing
        If mbBTFilterDisabled Then Return aoOrderData

        Dim aoSortList() As COrderRecord
        Dim nInd, nCount As Integer
        Dim oData As COrderRecord
        For nInd = 0 To aoOrderData.Length - 1
            If Not aoOrderData(nInd) Is Nothing AndAlso Not aoOrderData(nInd).aoOrders Is Nothing AndAlso aoOrderData(nInd).aoOrders.Length > 0 Then
                ' Records are first cloned into a scratch list, because the loop below overwrites
                ' aoOrders in place while it reads.
                ReDim aoSortList(aoOrderData(nInd).aoOrders.Length - 1)
                'copy data
                For nCount = 0 To aoOrderData(nInd).aoOrders.Length - 1
                    If Not aoOrderData(nInd).aoOrders(nCount) Is Nothing Then aoSortList(nCount) = aoOrderData(nInd).aoOrders(nCount).Clone()
                Next
                nCount = 0
                For Each oData In aoSortList
                    'ignore buy and hold records => see CreateBuyAndHoldOrder method
                    If oData.aoOrderTradePlan Is Nothing OrElse oData.aoOrderTradePlan.Length <> 1 Then
                        ' A record with no trade plan counts as a normal trade and is kept or
                        ' dropped by its flag alone.
                        If oData.bBackTest = bBackTest Then
                            aoOrderData(nInd).aoOrders(nCount) = oData
                            nCount += 1
                        End If
                    End If
                Next
                'resize array
                If aoOrderData(nInd).aoOrders.Length <> nCount Then ReDim Preserve aoOrderData(nInd).aoOrders(nCount - 1)
            End If
        Next
        Return aoOrderData
    End Function
    ''' <summary>
    ''' Same in-place scheme as FilterByBackTest, keeping records whose entry date lies between
    ''' dMinDate and dMaxDate inclusive, with date and time compared together; buy-and-hold records
    ''' are dropped here too.
    ''' </summary>
    Private Function FilterByDateRange(ByVal dMinDate As Date, ByVal dMaxDate As Date, ByVal aoOrderData() As COrderData) As COrderData()

        If aoOrderData Is Nothing Then Return Nothing

        Dim aoSortList() As COrderRecord
        Dim nInd, nCount As Integer
        Dim oData As COrderRecord
        For nInd = 0 To aoOrderData.Length - 1
            If Not aoOrderData(nInd) Is Nothing AndAlso Not aoOrderData(nInd).aoOrders Is Nothing AndAlso aoOrderData(nInd).aoOrders.Length > 0 Then
                ReDim aoSortList(aoOrderData(nInd).aoOrders.Length - 1)
                'copy data
                For nCount = 0 To aoOrderData(nInd).aoOrders.Length - 1
                    If Not aoOrderData(nInd).aoOrders(nCount) Is Nothing Then aoSortList(nCount) = aoOrderData(nInd).aoOrders(nCount).Clone()
                Next
                nCount = 0
                For Each oData In aoSortList
                    'ignore buy and hold records => see CreateBuyAndHoldOrder method
                    If oData.aoOrderTradePlan Is Nothing OrElse oData.aoOrderTradePlan.Length <> 1 Then
                        If oData.dEntryDate >= dMinDate And oData.dEntryDate <= dMaxDate Then
                            aoOrderData(nInd).aoOrders(nCount) = oData
                            nCount += 1
                        End If
                    End If
                Next
                'resize array
                If aoOrderData(nInd).aoOrders.Length <> nCount Then ReDim Preserve aoOrderData(nInd).aoOrders(nCount - 1)
            End If
        Next
        Return aoOrderData
    End Function

    ''' <summary>
    ''' enuBoth returns the input unchanged; enuLongs keeps records whose IsLong is True, and any
    ''' other value keeps those whose IsLong is False. Buy-and-hold records are not excluded, so
    ''' IsLong decides them like any other record.
    ''' </summary>
    Private Function FilterByOrderType(ByVal nOrderType As enuTradeTypes, ByVal aoOrderData() As COrderData) As COrderData()
        If aoOrderData Is Nothing Then Return Nothing
        'no order type specified
        If nOrderType = enuTradeTypes.enuBoth Then Return aoOrderData

        Dim aoSortList() As COrderRecord
        Dim nInd, nCount As Integer
        Dim oData As COrderRecord

        For nInd = 0 To aoOrderData.Length - 1
            If Not aoOrderData(nInd) Is Nothing AndAlso Not aoOrderData(nInd).aoOrders Is Nothing AndAlso aoOrderData(nInd).aoOrders.Length > 0 Then
                ReDim aoSortList(aoOrderData(nInd).aoOrders.Length - 1)
                'copy data
                For nCount = 0 To aoOrderData(nInd).aoOrders.Length - 1
                    If Not aoOrderData(nInd).aoOrders(nCount) Is Nothing Then aoSortList(nCount) = aoOrderData(nInd).aoOrders(nCount).Clone()
                Next
                nCount = 0
                For Each oData In aoSortList
                    'note: different behavior => dont ignore buy and hold records. Remark: using this method, BH records will be filtered like a long strategy
                    If oData.IsLong = (nOrderType = enuTradeTypes.enuLongs) Then
                        aoOrderData(nInd).aoOrders(nCount) = oData
                        nCount += 1
                    End If
                Next
                'resize array
                If aoOrderData(nInd).aoOrders.Length <> nCount Then ReDim Preserve aoOrderData(nInd).aoOrders(nCount - 1)
            End If
        Next
        Return aoOrderData
    End Function
    ''' <summary>
    ''' Keeps records whose nADV is at least nAdvisorLevel, so level 3 keeps 3 and 5 and drops 2;
    ''' level 0 returns the input unchanged. Buy-and-hold records are treated like the others.
    ''' </summary>
    Private Function FilterByAdvisor(ByVal nAdvisorLevel As Integer, ByVal aoOrderData() As COrderData) As COrderData()
        If aoOrderData Is Nothing Then Return Nothing
        'no advisor specified
        If nAdvisorLevel = 0 Then Return aoOrderData

        Dim aoSortList() As COrderRecord
        Dim nInd, nCount As Integer
        Dim oData As COrderRecord
        For nInd = 0 To aoOrderData.Length - 1
            If Not aoOrderData(nInd) Is Nothing AndAlso Not aoOrderData(nInd).aoOrders Is Nothing AndAlso aoOrderData(nInd).aoOrders.Length > 0 Then
                ReDim aoSortList(aoOrderData(nInd).aoOrders.Length - 1)
                'copy data
                For nCount = 0 To aoOrderData(nInd).aoOrders.Length - 1
                    If Not aoOrderData(nInd).aoOrders(nCount) Is Nothing Then aoSortList(nCount) = aoOrderData(nInd).aoOrders(nCount).Clone()
                Next
                nCount = 0
                For Each oData In aoSortList
                    If oData.nADV >= nAdvisorLevel Then
                        aoOrderData(nInd).aoOrders(nCount) = oData
                        nCount += 1
                    End If
                Next
                'resize array
                If aoOrderData(nInd).aoOrders.Length <> nCount Then ReDim Preserve aoOrderData(nInd).aoOrders(nCount - 1)
            End If
        Next
        Return aoOrderData
    End Function
    ''' <summary>
    ''' Reads the whole binary field with a single GetChunk of FieldSize bytes and deserializes it
    ''' through the condition manager also used for writing; returns Nothing for a Null or Nothing
    ''' field. Closing the BinaryReader also closes the underlying memory stream.
    ''' </summary>
    Private Function GetOrderData(ByVal oDataField As dao.Field) As COrderData
        Dim oOData As New COrderData
        Dim aBinary As Byte() = Nothing

        If IsDBNull(oDataField.Value) Or oDataField.Value Is Nothing Then Return Nothing
        'get data
        Dim nSize As Integer = oDataField.FieldSize
        aBinary = CType(oDataField.GetChunk(0, nSize), Byte())

        Dim oStream As New MemoryStream(aBinary)
        Dim oReader As New BinaryReader(oStream)

        oOData.FromBinary(oReader, moConditionMgr)
        oReader.Close()
        Return oOData
    End Function
    ''' <summary>
    ''' Upserts the row for the current SymbolIndex: a new row is added when none exists, otherwise
    ''' the existing row is edited, and OrderData is rewritten from the serialized object. Nothing
    ''' is written when the COrderData has no records, so an earlier row for that symbol stays as it
    ''' was.
    ''' </summary>
    Private Sub SaveOrderData(ByVal tOrderData As COrderData)
        If Not tOrderData.aoOrders Is Nothing Then
            If tOrderData.aoOrders.Length <= 0 Then Exit Sub

            Dim rsRecSet As dao.Recordset
            Dim sFilter As String
            'open db and fill only if its a symbol of the list in profile db
            sFilter = "Select * From [" & modDBUtils.SQLFixup(msTableName) & "] Where [SymbolIndex] = " & moSymbolMgr.SymbolIndex
            ' A dynaset lets the single-row result be edited in place, or appended to when the row
            ' is missing.
            rsRecSet = goDBResults.OpenRecordset(sFilter, dao.RecordsetTypeEnum.dbOpenDynaset)

            If rsRecSet.EOF Then
                rsRecSet.AddNew()
                ' The key is written only on insert; an edit keeps the existing key.
                rsRecSet.Fields("SymbolIndex").Value = moSymbolMgr.SymbolIndex
            Else
                rsRecSet.Edit()
            End If
            ' The field is filled between AddNew/Edit and Update, because DAO accepts AppendChunk
            ' on a recordset field only while a record is being edited.
            SaveOrderDataToBinary(tOrderData, rsRecSet.Fields("OrderData"))
            'save data to result db
            rsRecSet.Update(, False)
            rsRecSet.Close()

        End If
    End Sub
    ''' <summary>
    ''' Serializes the object into memory, clears the field, then appends the bytes in chunks of at
    ''' most CHUNK_SIZE; a 40000-byte stream goes out as 16384, 16384 and 7232 bytes. Returns
    ''' without touching the field when there are no records.
    ''' </summary>
    Private Sub SaveOrderDataToBinary(ByVal tOrderData As COrderData, ByVal oField As dao.Field)
        Dim aBinary As Byte()
        Dim nSize As Integer = CHUNK_SIZE

        If Not tOrderData.aoOrders Is Nothing Then
            'dont write empty chunk
            If tOrderData.aoOrders.Length = 0 Then Exit Sub

            'write data in memory stream
            Dim oStream As New MemoryStream
            Dim oWriter As New BinaryWriter(oStream)

            tOrderData.ToBinary(oWriter, moConditionMgr)

            'reset position pointer
            oStream.Position = 0
            'clean field
            oField.Value = Nothing
            'write chunks to binary field in db
            Do While oStream.Position < oStream.Length
                ' Shrinks the final chunk to the bytes left, so no padding is appended.
                If oStream.Position + nSize > oStream.Length Then
                    nSize = CInt(oStream.Length - oStream.Position)
                End If
                ReDim aBinary(nSize - 1)

                ' MemoryStream.Read returns the full count here, because the count never exceeds
                ' the bytes remaining.
                oStream.Read(aBinary, 0, nSize)
                oField.AppendChunk(aBinary)
            Loop

            oStream.Close()
        End If
    End Sub
    ''' <summary>
    ''' Creates the orders table with SymbolIndex as primary key, so each symbol index holds at most
    ''' one row, and OrderData as a binary IMAGE column for the serialized COrderData.
    ''' </summary>
    Private Sub CreateOrdersTable(ByVal sTableName As String)
        Dim sSQL As String

        sSQL = "CREATE TABLE [" & sTableName & "] " & _
                "([SymbolIndex]  INT NOT NULL, " & _
                " [OrderData]    IMAGE, " & _
                "Primary Key " & _
                "([SymbolIndex]))"
        goDBResults.Execute(sSQL)
    End Sub
    ''' <summary>
    ''' Case-insensitive scan of TableDefs, so a name that differs only in case counts as existing,
    ''' and CreateOrdersTable is not attempted for it.
    ''' </summary>
    Private Shared Function TableExists(ByVal oDB As dao.Database, ByVal sTableName As String) As Boolean
        Dim nCount As Integer

        '389130: duplicate confirmations
        'tableexists: do text compare instead of binary compare
        For nCount = 0 To oDB.TableDefs.Count - 1
            If StrComp(oDB.TableDefs(nCount).Name, sTableName, CompareMethod.Text) = 0 Then Return True
        Next

        Return False
    End Function

    ''' <summary>
    ''' Sums each trade-plan step's cash flow as -quantity × price × price factor, minus commissions
    ''' when bNet is set, so buys (positive quantity) count negative and sells positive. Example:
    ''' buying 100 at 10 and selling 100 at 12, with factor 1 and a commission of 1 each, gives
    ''' -1000 + 1200 - 2 = 198. Futures-option steps use the step's own price factor. Returns 0 for
    ''' an empty plan.
    ''' </summary>
    Public Shared Function CalculateProfit(ByVal aoOrderTradePlan As VTBase80.COrderTradePlan(), ByVal nMainSymbolType As VTBase80.enuSymbolType, ByVal dMainPriceFactor As Double, ByVal bNet As Boolean, ByVal bWeighted As Boolean) As Single
        Dim msADOErrDesc As String = String.Empty

        Try
            Dim fProfit As Double
            Dim nStep As Integer

            If aoOrderTradePlan Is Nothing OrElse aoOrderTradePlan.Length <= 0 Then Return 0.0#

            Dim fCalculatedPrice As Double
            Dim dPriceFactor As Double
            Dim nSymbolType As VTBase80.enuSymbolType

            For nStep = 0 To aoOrderTradePlan.Length - 1
                With aoOrderTradePlan(nStep)
                    ' Main-symbol steps take the caller's symbol type and price factor; other
                    ' steps take them from the step's oTradeOnSymbolX.
                    If .bMainSymbol Then
                        nSymbolType = nMainSymbolType
                        dPriceFactor = dMainPriceFactor
                    Else
                        nSymbolType = .oTradeOnSymbolX.nSymbolType
                        dPriceFactor = .oTradeOnSymbolX.dblPriceFactor
                    End If

                    ' Commissions are subtracted per step, so the commissions of every entry and
                    ' exit on every leg count.
                    If bNet Then fProfit -= .fCommissions

                    If nSymbolType = VTBase80.enuSymbolType.eSymbolTypeFuturesOption Then
                        fCalculatedPrice = -.fQuantity * .fPrice * .dPriceFactor
                    Else
                        fCalculatedPrice = -.fQuantity * .fPrice * dPriceFactor
                    End If

                    fProfit += fCalculatedPrice
                End With
            Next

            Return CSng(fProfit)
        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, msADOErrDesc)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & msADOErrDesc, False)
        End Try
    End Function

    ''' <summary>
    ''' Largest total absolute position across legs at any step, taken from the cumulative
    ''' quantities of GetClosableQuantityForEachLegPerStep. Example: legs at +2 and -2 after step 0,
    ''' then 0 and 0 after step 1, give 4. Returns 1 for a Nothing plan; with bWeighted set, the
    ''' result is never below 1.
    ''' </summary>
    Public Shared Function LargestInvestment(ByVal aoOrderTradePlan() As COrderTradePlan, ByVal bWeighted As Boolean) As Single
        Dim msADOErrDesc As String = String.Empty

        Try
            Dim fLargestInv As Single
            Dim fCurrentInv As Single
            Dim anQuantity()() As Single = Nothing
            Dim nLegLtr As Integer
            Dim nStep As Integer

            fCurrentInv = 0
            fLargestInv = 0

            If aoOrderTradePlan Is Nothing Then Return 1

            If bWeighted Then fLargestInv = 1.0#

            'get number of contracts
            GetClosableQuantityForEachLegPerStep(aoOrderTradePlan, anQuantity)

            For nStep = 0 To anQuantity.GetLength(0) - 1
                fCurrentInv = 0
                If Not anQuantity(nStep) Is Nothing Then
                    For nLegLtr = 0 To anQuantity(nStep).Length - 1
                        fCurrentInv += Math.Abs(anQuantity(nStep)(nLegLtr))
                    Next
                End If
                'set largest investment
                If fLargestInv < fCurrentInv Then fLargestInv = fCurrentInv
            Next

            Return fLargestInv
        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, msADOErrDesc)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & msADOErrDesc, False)
        End Try
    End Function

    ''' <summary>
    ''' Builds a jagged array indexed [step][leg] holding each leg's running position: each entry
    ''' adds the same leg's value from the previous step plus its own quantity. Leg IDs index an
    ''' array with one slot per distinct leg, so they must run from 0 to legCount - 1. The carry
    ''' reads the previous step as filled so far, so entries must come in ascending step order; a
    ''' leg with no entry at a step stays 0 there.
    ''' </summary>
    Public Shared Sub GetClosableQuantityForEachLegPerStep(ByVal aoOrderTradePlan() As COrderTradePlan, ByRef anQuantity()() As Single)
        Dim msADOErrDesc As String = String.Empty

        Try
            Dim nInd As Integer
            Dim nStep As Integer
            Dim nOrderTradeLeg As Integer
            Dim nTotalSteps As Integer
            Dim oOrderTradeplanByLeg As SortedList(Of Short, COrderTradePlan())

            anQuantity = Nothing
            If aoOrderTradePlan Is Nothing Then Exit Sub
            'get tradeplan grouped by leg id
            oOrderTradeplanByLeg = GetOrderTradplanGroupedByLegID(aoOrderTradePlan)

            'add quantity to existing quantity of this step
            nTotalSteps = GetTotalSteps(aoOrderTradePlan)
            'redim array
            ReDim anQuantity(nTotalSteps - 1)

            For nInd = 0 To aoOrderTradePlan.Length - 1
                If aoOrderTradePlan(nInd) Is Nothing Then Continue For
                nStep = aoOrderTradePlan(nInd).nStep
                nOrderTradeLeg = aoOrderTradePlan(nInd).nLegID
                'sum up contracts of this leg at this step
                If Not anQuantity(nStep) Is Nothing Then
                    ' Adds the same leg's running position from the previous step before this
                    ' entry's own quantity, so buying 2 at step 0 and selling 2 at step 1 leaves 0
                    ' at step 1.
                    If nStep > 0 AndAlso Not anQuantity(nStep - 1) Is Nothing Then anQuantity(nStep)(nOrderTradeLeg) += anQuantity(nStep - 1)(nOrderTradeLeg)
                    anQuantity(nStep)(nOrderTradeLeg) += aoOrderTradePlan(nInd).fQuantity
                Else
                    ' A step's row is created on its first entry, sized to the number of distinct
                    ' legs.
                    anQuantity(nStep) = New Single(oOrderTradeplanByLeg.Count - 1) {}
                    If nStep > 0 AndAlso Not anQuantity(nStep - 1) Is Nothing Then anQuantity(nStep)(nOrderTradeLeg) += anQuantity(nStep - 1)(nOrderTradeLeg)
                    anQuantity(nStep)(nOrderTradeLeg) += aoOrderTradePlan(nInd).fQuantity
                End If
            Next
        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, msADOErrDesc)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & msADOErrDesc, False)
        End Try
    End Sub

    ''' <summary>
    ''' Runs the same accumulation for steps up to nAtStep only and returns that step's per-leg row;
    ''' afQuantity stays Nothing when nAtStep lies past the last step or no entry falls on it. The
    ''' carry here reads the previous step's row without a Nothing check, so every earlier step
    ''' needs at least one entry.
    ''' </summary>
    Public Shared Sub GetClosableQuantityForEachLegAtStep(ByVal aoOrderTradePlan() As COrderTradePlan, ByVal nAtStep As Integer, ByRef afQuantity() As Single)
        Dim msADOErrDesc As String = String.Empty

        Try
            Dim anQuantity()() As Single = Nothing
            Dim nInd As Integer
            Dim nStep As Integer
            Dim nOrderTradeLeg As Integer
            Dim nTotalSteps As Integer
            Dim oOrderTradeplanByLeg As SortedList(Of Short, COrderTradePlan())

            afQuantity = Nothing
            If aoOrderTradePlan Is Nothing Then Exit Sub
            'get tradeplan grouped by leg id
            oOrderTradeplanByLeg = GetOrderTradplanGroupedByLegID(aoOrderTradePlan)

            'add quantity to existing quantity of this step
            nTotalSteps = GetTotalSteps(aoOrderTradePlan)
            'redim array
            ReDim anQuantity(nTotalSteps - 1)

            For nInd = 0 To aoOrderTradePlan.Length - 1
                If aoOrderTradePlan(nInd) Is Nothing Then Continue For
                nStep = aoOrderTradePlan(nInd).nStep
                nOrderTradeLeg = aoOrderTradePlan(nInd).nLegID
                'sum up contracts of this leg at this step
                If nStep <= nAtStep Then
                    If Not anQuantity(nStep) Is Nothing Then
                        If nStep > 0 Then anQuantity(nStep)(nOrderTradeLeg) += anQuantity(nStep - 1)(nOrderTradeLeg)
                        anQuantity(nStep)(nOrderTradeLeg) += aoOrderTradePlan(nInd).fQuantity
                    Else
                        anQuantity(nStep) = New Single(oOrderTradeplanByLeg.Count - 1) {}
                        If nStep > 0 Then anQuantity(nStep)(nOrderTradeLeg) += anQuantity(nStep - 1)(nOrderTradeLeg)
                        anQuantity(nStep)(nOrderTradeLeg) += aoOrderTradePlan(nInd).fQuantity
                    End If
                End If
            Next

            ' anQuantity must be long enough to hold nAtStep; otherwise afQuantity stays Nothing.
            If Not anQuantity Is Nothing AndAlso anQuantity.Length >= nAtStep + 1 Then afQuantity = anQuantity(nAtStep)
        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, msADOErrDesc)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & msADOErrDesc, False)
        End Try
    End Sub

    ''' <summary>
    ''' Number of step rows needed: the highest nStep plus one, so steps 0, 1 and 3 give 4. Nothing
    ''' entries are skipped, but the array itself must not be Nothing.
    ''' </summary>
    Private Shared Function GetTotalSteps(ByVal aoOrderTradeplan() As VTBase80.COrderTradePlan) As Integer
        Dim nInd As Integer
        Dim nMaxStep As Integer = 0

        For nInd = 0 To aoOrderTradeplan.Length - 1
            If aoOrderTradeplan(nInd) IsNot Nothing AndAlso aoOrderTradeplan(nInd).nStep > nMaxStep Then
                nMaxStep = aoOrderTradeplan(nInd).nStep
            End If
        Next
        Return nMaxStep + 1
    End Function

    ''' <summary>
    ''' Without a trade plan, falls back to the order's stored net or gross profit percentage
    ''' divided by 100, turning 5 into 0.05; otherwise it delegates to the trade-plan overload,
    ''' which also returns a fraction.
    ''' </summary>
    Public Shared Function CalculateProfitPercent(ByVal oOrder As VTBase80.COrderStrategy, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As VTBase80.enuSymbolType, ByVal dPriceFactor As Double, ByVal dMargin As Double, ByVal bNet As Boolean) As Single
        Dim msADOErrDesc As String = String.Empty

        Try
            If oOrder.aoOrderTradePlan Is Nothing OrElse oOrder.aoOrderTradePlan.Length <= 0 Then
                If bNet Then Return oOrder.fProfitPctNet / 100.0!
                Return oOrder.fProfitPctGross / 100.0!
            Else
                Return CalculateProfitPercent(oOrder.aoOrderTradePlan, sSymbol, sCountry, sExchange, nSymbolType, dPriceFactor, dMargin, bNet)
            End If
        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, msADOErrDesc)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & msADOErrDesc, False)
        End Try
    End Function

    ''' <summary>
    ''' Profit as a fraction of the margin that CTradeStats.Margin computes for the plan: a profit
    ''' of 198 against a margin of 1000 gives 0.198. Returns 0 for an empty plan.
    ''' </summary>
    Public Shared Function CalculateProfitPercent(ByVal aoOrderTradePlan() As VTBase80.COrderTradePlan, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As VTBase80.enuSymbolType, ByVal dPriceFactor As Double, ByVal dMargin As Double, ByVal bNet As Boolean) As Single
        Dim msADOErrDesc As String = String.Empty

        Try
            Dim fMargin As Single
            Dim fProfit As Single
            If aoOrderTradePlan Is Nothing OrElse aoOrderTradePlan.Length <= 0 Then Return 0.0#

            fMargin = CSng(CTradeStats.Margin(aoOrderTradePlan, 1, sSymbol, sCountry, sExchange))
            ' Zero margin returns 0 instead of dividing by zero.
            If fMargin = 0 Then Return 0.0#

            fProfit = CalculateProfit(aoOrderTradePlan, nSymbolType, dPriceFactor, bNet, True)

            Return CSng(fProfit / fMargin)
        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, msADOErrDesc)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & msADOErrDesc, False)
        End Try
    End Function

    ''' <summary>
    ''' Same as the weighted order overload, but it delegates to the unweighted trade-plan version.
    ''' </summary>
    Public Shared Function CalculateProfitPercentUnWeighted(ByVal oOrder As VTBase80.COrderStrategy, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As VTBase80.enuSymbolType, ByVal dPriceFactor As Double, ByVal dMargin As Double, ByVal bNet As Boolean) As Single
        Dim msADOErrDesc As String = String.Empty

        Try
            If oOrder.aoOrderTradePlan Is Nothing OrElse oOrder.aoOrderTradePlan.Length <= 0 Then
                If bNet Then Return oOrder.fProfitPctNet / 100.0!
                Return oOrder.fProfitPctGross / 100.0!
            Else
                Return CalculateProfitPercentUnWeighted(oOrder.aoOrderTradePlan, sSymbol, sCountry, sExchange, nSymbolType, dPriceFactor, dMargin, bNet)
            End If
        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, msADOErrDesc)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & msADOErrDesc, False)
        End Try
    End Function

    ''' <summary>
    ''' Same margin-based fraction, with bWeighted set to False when calling CalculateProfit.
    ''' </summary>
    Public Shared Function CalculateProfitPercentUnWeighted(ByVal aoOrderTradePlan() As VTBase80.COrderTradePlan, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As VTBase80.enuSymbolType, ByVal dPriceFactor As Double, ByVal dMargin As Double, ByVal bNet As Boolean) As Single
        Dim msADOErrDesc As String = String.Empty

        Try
            Dim fMargin As Single
            Dim fProfit As Single
            If aoOrderTradePlan Is Nothing OrElse aoOrderTradePlan.Length <= 0 Then Return 0.0#

            fMargin = CSng(CTradeStats.Margin(aoOrderTradePlan, 1, sSymbol, sCountry, sExchange))
            If fMargin = 0 Then Return 0.0#

            fProfit = CalculateProfit(aoOrderTradePlan, nSymbolType, dPriceFactor, bNet, False)

            Return CSng(fProfit / fMargin)
        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, msADOErrDesc)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & msADOErrDesc, False)
        End Try
    End Function

    ''' <summary>
    ''' For a plain order with no trade plan, returns the highest High from the entry bar to the
    ''' exit bar. For a trade-plan order, it values the position on every bar as Σ high × quantity
    ''' over one representative entry per leg, using the main symbol's High or the option contract's
    ''' historical high, and returns the largest total. Example: long 1 main share with High 20 and
    ''' short 2 options with high 1.5 give 20 - 3 = 17 for that bar.
    ''' </summary>
    Private Shared Function HighestHigh(ByVal oOrder As VTBase80.COrderStrategy, ByVal oDP As VTBase80.CNSDPBase) As Single
        Dim nBar As Integer
        Dim fHigh As Single
        Dim fPriceHigh As Single
        Dim oOptionContract As VTBase80.IOptionContract = Nothing
        Dim oOptionLeg As SortedList(Of Short, COrderTradePlan)
        Dim nLegIndex As Integer
        'get leg traded at this strategy
        oOptionLeg = GetSecurityByLegID(oOrder)
        'symbol, return the highest bar
        If oOptionLeg Is Nothing Then
            ' Seeding with the entry bar's High and scanning from the next bar covers the range
            ' from entry to exit inclusive.
            fHigh = oDP.High(oOrder.nEntryRec)
            For nBar = oOrder.nEntryRec + 1 To oOrder.nExitRec
                If oDP.High(nBar) > fHigh Then fHigh = oDP.High(nBar)
            Next
            Return fHigh
        End If
        'option strategy, go through all bars and calculate total entry
        fHigh = Single.MinValue
        ' Starting from Single.MinValue lets a negative combined value, as in a net-short
        ' position, still become the maximum.
        For nBar = oOrder.nEntryRec To oOrder.nExitRec
            'calculate price of this bar
            fPriceHigh = 0
            'calculate value for this step
            For nLegIndex = 0 To oOptionLeg.Count - 1
                'check if security is the main symbol, then just use this- else, resolve the option quote
                If oOptionLeg.Values(nLegIndex).bMainSymbol Then
                    fPriceHigh += (oDP.High(nBar) * oOptionLeg.Values(nLegIndex).fQuantity)
                Else
                    ' Each option leg is resolved by its symbol from the data provider's
                    ' historical option data, on every bar.
                    oOptionContract = oDP.OptionData.GetHistOptionContract(oOptionLeg.Values(nLegIndex).oTradeOnSymbolX.sSymbol)
                    fPriceHigh += (oOptionContract.HistHigh(oDP, nBar) * oOptionLeg.Values(nLegIndex).fQuantity)
                End If
            Next
            'return max
            If fHigh < fPriceHigh Then fHigh = fPriceHigh
        Next

        Return fHigh
    End Function

    ''' <summary>
    ''' Maps each leg ID to the first trade-plan entry of that leg in array order; returns Nothing
    ''' when there is no plan, which callers read as a plain symbol order.
    ''' </summary>
    Private Shared Function GetSecurityByLegID(ByVal oOrder As VTBase80.COrderStrategy) As SortedList(Of Short, VTBase80.COrderTradePlan)
        Dim nTradeIndex As Integer
        Dim oList As New SortedList(Of Short, VTBase80.COrderTradePlan)
        'no option strategy
        If oOrder.aoOrderTradePlan Is Nothing OrElse oOrder.aoOrderTradePlan.Length = 0 Then Return Nothing
        'as security can be traded on the first step on a leg, then we will ignore it on the following steps
        For nTradeIndex = 0 To oOrder.aoOrderTradePlan.Length - 1
            Dim oTradePlan As VTBase80.COrderTradePlan = oOrder.aoOrderTradePlan(nTradeIndex)
            ' ContainsKey keeps only the first entry seen for each leg and skips later ones.
            If Not oList.ContainsKey(oTradePlan.nLegID) Then oList.Add(oTradePlan.nLegID, oOrder.aoOrderTradePlan(nTradeIndex))
            oTradePlan = Nothing
        Next
        Return oList
    End Function
    ''' <summary>
    ''' Same mapping built from a stored COrderRecord, made available to the rest of the assembly.
    ''' </summary>
    Friend Shared Function GetSecurityByLegID(ByVal oOrder As COrderRecord) As SortedList(Of Short, VTBase80.COrderTradePlan)
        Dim nTradeIndex As Integer
        Dim oList As New SortedList(Of Short, VTBase80.COrderTradePlan)
        'no option strategy
        If oOrder.aoOrderTradePlan Is Nothing OrElse oOrder.aoOrderTradePlan.Length = 0 Then Return Nothing
        'as security can be traded on the first step on a leg, then we will ignore it on the following steps
        For nTradeIndex = 0 To oOrder.aoOrderTradePlan.Length - 1
            Dim oTradePlan As VTBase80.COrderTradePlan = oOrder.aoOrderTradePlan(nTradeIndex)
            If Not oList.ContainsKey(oTradePlan.nLegID) Then oList.Add(oTradePlan.nLegID, oOrder.aoOrderTradePlan(nTradeIndex))
            oTradePlan = Nothing
        Next
        Return oList
    End Function
    ''' <summary>
    ''' Groups trade-plan entries by leg ID into arrays that keep the original order within each
    ''' leg, with legs sorted by ID. Nothing entries are skipped, and a Nothing or empty input
    ''' returns Nothing.
    ''' </summary>
    Private Shared Function GetOrderTradplanGroupedByLegID(ByVal aoOrderTradeplan() As COrderTradePlan) As SortedList(Of Short, COrderTradePlan())
        Dim aoOrderTradeplanByLeg() As VTBase80.COrderTradePlan
        Dim nTradeIndex As Integer
        Dim aoTempList As ArrayList
        'note: we use sortedlist in order to be adcancedlegs save
        Dim oList As New SortedList(Of Short, ArrayList)
        Dim oOrderTradeplanByLeg As New SortedList(Of Short, VTBase80.COrderTradePlan())
        If aoOrderTradeplan Is Nothing OrElse aoOrderTradeplan.Length = 0 Then Return Nothing
        'first, get orderTradeplans grouped by orderTradeplanLegId
        For nTradeIndex = 0 To aoOrderTradeplan.Length - 1
            If aoOrderTradeplan(nTradeIndex) Is Nothing Then Continue For
            If oList.ContainsKey(aoOrderTradeplan(nTradeIndex).nLegID) Then
                aoTempList = oList.Item(aoOrderTradeplan(nTradeIndex).nLegID)
                aoTempList.Add(aoOrderTradeplan(nTradeIndex))
            Else
                aoTempList = New ArrayList
                aoTempList.Add(aoOrderTradeplan(nTradeIndex))
                oList.Add(aoOrderTradeplan(nTradeIndex).nLegID, aoTempList)
            End If
        Next
        'copy list to array
        For nTradeIndex = 0 To oList.Count - 1
            ReDim aoOrderTradeplanByLeg(oList.Values(nTradeIndex).Count - 1)
            ' ToArray with the element type yields a typed array, which replaces the one the ReDim
            ' allocated.
            aoOrderTradeplanByLeg = CType(oList.Values(nTradeIndex).ToArray(GetType(VTBase80.COrderTradePlan)), COrderTradePlan())
            oOrderTradeplanByLeg.Add(oList.Keys(nTradeIndex), aoOrderTradeplanByLeg)
        Next

        Return oOrderTradeplanByLeg
    End Function
    ''' <summary>
    ''' Mirror of HighestHigh: the lowest Low for a plain order; otherwise the smallest per-bar
    ''' combined value Σ low × quantity, starting from Single.MaxValue.
    ''' </summary>
    Private Shared Function LowestLow(ByVal oOrder As VTBase80.COrderStrategy, ByVal oDP As VTBase80.CNSDPBase) As Single
        Dim nBar As Integer
        Dim fLow As Single
        Dim fLowPrice As Single
        Dim oOptionContract As VTBase80.IOptionContract = Nothing
        Dim oOptionLeg As SortedList(Of Short, COrderTradePlan)
        Dim nLegIndex As Integer
        'get leg traded at this strategy
        oOptionLeg = GetSecurityByLegID(oOrder)
        'symbol, return the lowest bar
        If oOptionLeg Is Nothing Then
            fLow = oDP.Low(oOrder.nEntryRec)
            For nBar = oOrder.nEntryRec + 1 To oOrder.nExitRec
                If oDP.Low(nBar) < fLow Then fLow = oDP.Low(nBar)
            Next
            Return fLow
        End If
        'option strategy, go through all bars and calculate total entry
        fLow = Single.MaxValue
        For nBar = oOrder.nEntryRec To oOrder.nExitRec
            'calculate price of this bar
            fLowPrice = 0
            'calculate value for this step
            For nLegIndex = 0 To oOptionLeg.Count - 1
                'check if security is the main symbol, then just use this- else, resolve the option quote
                If oOptionLeg.Values(nLegIndex).bMainSymbol Then
                    fLowPrice += (oDP.Low(nBar) * oOptionLeg.Values(nLegIndex).fQuantity)
                Else
                    oOptionContract = oDP.OptionData.GetHistOptionContract(oOptionLeg.Values(nLegIndex).oTradeOnSymbolX.sSymbol)
                    fLowPrice += (oOptionContract.HistLow(oDP, nBar) * oOptionLeg.Values(nLegIndex).fQuantity)
                End If
            Next
            'return min
            If fLow > fLowPrice Then fLow = fLowPrice
        Next

        Return fLow
    End Function

    ''' <summary>
    ''' Adverse move from the entry value, as a percentage of that value. A long entered at 50 whose
    ''' lowest low was 45 gives (50 - 45) / 50 × 100 = 10; a short uses how far the highest high
    ''' rose above the entry. Returns 0 when the price never moved against the position or the entry
    ''' value is 0 or less.
    ''' </summary>
    Friend Shared Function WDD(ByVal tOrder As COrderRecord, ByVal fHighestHigh As Single, ByVal fLowestLow As Single) As Single
        If tOrder.EntryValue <= 0 Then Return 0.0#

        Dim fReverseDD As Single

        If tOrder.IsLong Then
            If tOrder.EntryValue - fLowestLow > 0 Then
                fReverseDD = (tOrder.EntryValue - fLowestLow) / tOrder.EntryValue
            End If
        Else
            If fHighestHigh - tOrder.EntryValue > 0 Then
                fReverseDD = Math.Abs((tOrder.EntryValue - fHighestHigh) / tOrder.EntryValue)
            End If
        End If

        Return fReverseDD * 100
    End Function
    ''' <summary>
    ''' Captured move as a percentage of the high-low range: entry 50, exit 55, highest high 60 and
    ''' lowest low 45 give |55 - 50| / 15 × 100 ≈ 33.3. A zero range returns 0 instead of dividing
    ''' by it.
    ''' </summary>
    Friend Shared Function Efficiency(ByVal tOrder As COrderRecord, ByVal fHighestHigh As Single, ByVal fLowestLow As Single) As Single
        If fHighestHigh = fLowestLow Then Return 0.0#

        Dim fEfficiency As Single
        'efficiency calculated wrong way, high-low instead of entry exit value
        If tOrder.IsLong Then
            fEfficiency = Math.Abs((tOrder.ExitValue - tOrder.EntryValue) / (fHighestHigh - fLowestLow))
        Else
            fEfficiency = Math.Abs((tOrder.EntryValue - tOrder.ExitValue) / (fHighestHigh - fLowestLow))
        End If

        Return fEfficiency * 100
    End Function

    ''' <summary>
    ''' Best move the trade offered, as a percentage of the entry value, counted only when it
    ''' exceeds the realized move. A long entered at 50 and exited at 55 with highest high 60 gives
    ''' (60 - 50) / 50 × 100 = 20; exiting at 60 gives 0.
    ''' </summary>
    Friend Shared Function UnrealizedGain(ByVal tOrder As COrderRecord, ByVal fHighestHigh As Single, ByVal fLowestLow As Single) As Single
        If tOrder.EntryValue <= 0 Then Return 0.0#

        Dim fUnrealGain As Single
        'fix unrealized gain; take lower delta
        If tOrder.IsLong Then
            If (tOrder.ExitValue - tOrder.EntryValue) < (fHighestHigh - tOrder.EntryValue) Then fUnrealGain = (fHighestHigh - tOrder.EntryValue) / tOrder.EntryValue
        Else
            If (tOrder.EntryValue - tOrder.ExitValue) < (tOrder.EntryValue - fLowestLow) Then fUnrealGain = (tOrder.EntryValue - fLowestLow) / tOrder.EntryValue
        End If

        Return fUnrealGain * 100
    End Function

    ''' <summary>
    ''' Sets the entry value to Σ price × quantity of each leg's first entry, and the exit value to
    ''' the same sum over each leg's last entry, both in array order within the leg. Example: one
    ''' leg bought 100 at 10 and sold -100 at 12 gives entry 1000 and exit -1200. Both values are 0
    ''' when there is no trade plan.
    ''' </summary>
    Public Shared Sub CalcEntryExitPriceForWholePosition(ByVal oOrderStrategy As COrderStrategy, ByRef fEntryPrice As Single, ByRef fExitPrice As Single)
        Dim msADOErrDesc As String = String.Empty

        Try
            Dim oOrderTradeplanByLeg As SortedList(Of Short, COrderTradePlan())
            Dim nLegIndex As Integer
            Dim aoOrderTradePlan() As COrderTradePlan

            oOrderTradeplanByLeg = GetOrderTradplanGroupedByLegID(oOrderStrategy.aoOrderTradePlan)
            fEntryPrice = 0
            fExitPrice = 0

            If oOrderTradeplanByLeg Is Nothing OrElse oOrderTradeplanByLeg.Count = 0 Then Exit Sub

            For nLegIndex = 0 To oOrderTradeplanByLeg.Count - 1
                aoOrderTradePlan = oOrderTradeplanByLeg.Values(nLegIndex)

                fEntryPrice += aoOrderTradePlan(0).fPrice * aoOrderTradePlan(0).fQuantity
                fExitPrice += aoOrderTradePlan(aoOrderTradePlan.Length - 1).fPrice * aoOrderTradePlan(aoOrderTradePlan.Length - 1).fQuantity
            Next
        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, msADOErrDesc)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & msADOErrDesc, False)
        End Try
    End Sub
    ''' <summary>
    ''' Linear search for the entry with the given leg and step; returns -1 when there is none.
    ''' </summary>
    Private Shared Function GetOrderTradeplanIndexByStepAndLegId(ByVal aoOrderTradeplan() As COrderTradePlan, ByVal nStep As Integer, ByVal nLegID As Integer) As Integer
        Dim nInd As Integer
        'loop through all orderTradeplan 
        For nInd = 0 To aoOrderTradeplan.Length - 1
            If aoOrderTradeplan(nInd).nLegID = nLegID AndAlso aoOrderTradeplan(nInd).nStep = nStep Then Return nInd
        Next

        Return -1
    End Function

    ''' <summary>
    ''' Collects each filtered trade's profit percentage divided by 100 as a return, then computes
    ''' the unscaled geometric mean factor. Spare slots beyond the filled count are passed along but
    ''' never read.
    ''' </summary>
    Private Function GeometryMean(ByVal sSymbol As String, ByVal bBackTest As Boolean, ByVal nOrderType As enuTradeTypes) As Single
        Dim aoOFiltered() As COrderData

        If maoOrderData Is Nothing Then Exit Function

        aoOFiltered = FilterOrderData(sSymbol, bBackTest, nOrderType, False, Nothing)

        Dim nData As Integer = 0
        ' Starts empty and grows by 1000 slots at a time.
        Dim aData() As Single = New Single() {}

        If Not aoOFiltered Is Nothing Then
            For Each tData As COrderData In aoOFiltered
                If Not tData.aoOrders Is Nothing Then
                    For Each tOData As COrderRecord In tData.aoOrders
                        If nData >= aData.Length Then ReDim Preserve aData(nData + 1000)
                        aData(nData) = tOData.PctNetProfit(tData.sSymbol, tData.sCountry, tData.sExchange, tData.nSymbolType, tData.dPriceFactor) / 100.0!
                        nData += 1
                    Next
                End If
            Next
        End If

        Return GeometryMean(aData, nData, 1.0!)
    End Function

    ''' <summary>
    ''' Filters by symbol, back-test flag and order type before the factor search.
    ''' </summary>
    Private Function GeometryMeanF(ByVal sSymbol As String, ByVal bBackTest As Boolean, ByVal nOrderType As enuTradeTypes, ByRef fBestAlpha As Single) As Single

        If maoOrderData Is Nothing Then Return 0.0#

        Dim aoOFiltered() As COrderData
        'clone data in order to filter it
        aoOFiltered = FilterOrderData(sSymbol, bBackTest, nOrderType, False, Nothing)

        Return GeometryMeanF(aoOFiltered, fBestAlpha)
    End Function
    Private Function GeometryMeanF(ByVal sSymbol As String, ByVal dMinDate As Date, ByVal dMaxDate As Date, ByVal nOrderType As enuTradeTypes, ByRef fBestAlpha As Single) As Single

        If maoOrderData Is Nothing Then Return 0.0#

        Dim aoOFiltered() As COrderData
        'clone data in order to filter it
        aoOFiltered = FilterOrderData(sSymbol, dMinDate, dMaxDate, nOrderType, False, Nothing)

        Return GeometryMeanF(aoOFiltered, fBestAlpha)
    End Function
    ''' <summary>
    ''' Tries 201 scaling factors, from 0 to 10 in steps of 0.05, returns the largest geometric
    ''' mean, and reports its factor through fBestAlpha. Factor 0 always gives 1, so with any trades
    ''' the result is at least 1, and a later factor replaces it only when strictly larger. With no
    ''' trades it returns 0 and leaves fBestAlpha unchanged.
    ''' </summary>
    Private Function GeometryMeanF(ByVal aoOrderData() As COrderData, ByRef fBestAlpha As Single) As Single
        Dim nData As Integer = 0
        Dim aData() As Single = New Single() {}

        If Not aoOrderData Is Nothing Then
            For Each tData As COrderData In aoOrderData
                If Not tData.aoOrders Is Nothing Then
                    For Each tOData As COrderRecord In tData.aoOrders
                        If nData >= aData.Length Then ReDim Preserve aData(nData + 1000)
                        aData(nData) = tOData.PctNetProfit(tData.sSymbol, tData.sCountry, tData.sExchange, tData.nSymbolType, tData.dPriceFactor) / 100.0!
                        nData += 1
                    Next
                End If
            Next
        End If
        If nData = 0 Then Return 0.0#

        ReDim Preserve aData(nData - 1)

        Dim nFC As Integer
        Dim fFactor As Single
        Dim fThisGeometricMean As Single
        Dim fMaximumGeometricMean As Single
        For nFC = 0 To 200
            ' Dividing the loop counter by 20 gives the factor, so 3 becomes 0.15.
            fFactor = nFC / 20.0!
            fThisGeometricMean = GeometryMean(aData, nData, fFactor)
            If fThisGeometricMean > fMaximumGeometricMean Then
                fMaximumGeometricMean = fThisGeometricMean
                fBestAlpha = fFactor
            End If
        Next

        Return fMaximumGeometricMean
    End Function

    ''' <summary>
    ''' Compounds 1 + factor × return over the first nNumValues returns and takes the nNumValues-th
    ''' root. Example: returns 0.10 and -0.05 with factor 1 give 1.1 × 0.95 = 1.045, and √1.045 ≈
    ''' 1.0223. A running product below zero, as from a single return of -1.5, is clamped to 0 and
    ''' ends the loop, giving 0.
    ''' </summary>
    Private Function GeometryMean(ByVal afData() As Single, ByVal nNumValues As Integer, ByVal fFactor As Single) As Single
        If nNumValues = 0 Then Return 0

        Dim fReturnValue As Single = 1
        Dim nCount As Integer
        Dim fGeometricMean As Single

        For nCount = 0 To nNumValues - 1
            fReturnValue *= (1 + fFactor * afData(nCount))
            ' A fractional power of a negative product is not a real number, so the product is
            ' held at 0 instead.
            If fReturnValue < 0 Then
                fReturnValue = 0
                Exit For
            End If
        Next

        fGeometricMean = CSng(fReturnValue ^ (1.0# / nNumValues))

        Return fGeometricMean
    End Function
    ''' <summary>
    ''' Mean of the records' Exposure values after the symbol, back-test and order-type filters; EPR
    ''' and EPROptimal divide bars per year by it.
    ''' </summary>
    Private Function AverageExposure(ByVal sSymbol As String, ByVal bBackTest As Boolean, ByVal nOrderType As enuTradeTypes) As Single
        Dim aoOFiltered() As COrderData

        If maoOrderData Is Nothing Then Exit Function
        aoOFiltered = FilterOrderData(sSymbol, bBackTest, nOrderType, False, Nothing)

        Dim tData As COrderData
        Dim tOData As COrderRecord
        Dim fSumExposure As Single
        Dim nTotalTrades As Integer

        If Not aoOFiltered Is Nothing Then
            For Each tData In aoOFiltered
                If Not tData.aoOrders Is Nothing Then
                    For Each tOData In tData.aoOrders
                        fSumExposure += tOData.Exposure
                        nTotalTrades += 1
                    Next
                End If
            Next
        End If

        If nTotalTrades = 0 Then Return 0.0#

        Return fSumExposure / nTotalTrades
    End Function
#End Region

End Class
