' Declares the record types CBlockStops uses for stops, for entry, exit and re-entry execution
' settings and for per-entry exit results. It also upgrades a saved strategy's database tables one
' step at a time, driven by a version label kept in an ini file. CheckVersion runs that chain:
' each conversion rewrites the label, so the next test in the chain fires. Cache_CalculateExit
' sits in front of CalculateExit and, when mbCacheExits is set, memoizes exit records per cache
' slot and entry bar. The remaining functions test whether market, limit, stop and stop-limit
' orders fill within one bar's open, high and low.
Option Strict Off
Option Explicit On

Imports VTBase80
Imports System.Runtime.InteropServices
Imports VTGraphs80
Imports VTIndicators80
Imports VTUtility80
Imports VTConsensusMatrixSolver80
Imports VTNeuralNetworkSolver80
Imports VTGeneticAlgorithmSolver80
Imports VTVBA80

Partial Public Class CBlockStops
    Inherits CStrategyBlockBase
    Implements IDisposable
    Implements Runtime.Serialization.ISerializable
    ''' <summary>
    ''' Per-stop settings; the parameter arrays hold one slot per stop parameter (optimize flag,
    ''' range, step, optimized and default value).
    ''' </summary>
    Private Structure TypeStopInfo
        ''' <summary>
        ''' ReadOnly, so oStop can only be set through the constructor below; the other fields start
        ''' empty.
        ''' </summary>
        Public ReadOnly oStop As CStopBase
        Public bEnabled As Boolean
        Public bOptimize As Boolean
        Public abOptimize() As Boolean
        Public afMinParam() As Single
        Public afMaxParam() As Single
        Public afIncParam() As Single
        Public afOptParam() As Single
        Public afDefParam() As Single

        Public Sub New(ByVal oStop As CStopBase)
            Me.oStop = oStop
        End Sub
    End Structure

    ''' <summary>
    ''' Cache of exit results for one model and data series; Cache_CalculateExit indexes
    ''' atLongs/atShorts and the matching abCalculated flags by entry record.
    ''' </summary>
    Private Structure tCachedExits

        Public sModel As String
        Public sSymbol As String
        Public nPeriodicity As enuPeriodicity
        Public nCompression As Integer
        Public lNumRec As Long
        ' total # of bars in arrays and number of records processed
        Public nEndRec As Long
        Public fOpenPrice As Single
        Public fHighPrice As Single
        Public fLowPrice As Single
        Public fClosePrice As Single
        Public fVolume As Single
        Public dCreation As Date
        Public abLongFilterPass() As Boolean
        Public abShortFilterPass() As Boolean
        Public bCachedFilter As Boolean
        Public bPassAll As Boolean
        Public atLongs() As tPSTD ' Exit PSTD for long positions.
        Public atShorts() As tPSTD ' Exit PSTD for short positions.
        Public abCalculatedLong() As Boolean
        Public abCalculatedShort() As Boolean
        Public bModelCached As Boolean

        ''' <summary>
        ''' Only the count and the arrays are released; the identifying strings, prices and flags
        ''' keep their values.
        ''' </summary>
        Public Sub Dispose()
            lNumRec = 0
            abLongFilterPass = Nothing
            abShortFilterPass = Nothing

            atLongs = Nothing
            atShorts = Nothing
            abCalculatedLong = Nothing
            abCalculatedShort = Nothing
        End Sub

    End Structure

#Region " Cached Stops Structures "

    Private Enum enuSignalState
        [None]
        InLong
        PendingLong
        PendingExitLong
        ReEntryLong
        InShort
        PendingShort
        PendingExitShort
        ReEntryShort
    End Enum

    Friend Enum enumEnterTrades
        enuLongs
        enuShorts
        enuBoth
    End Enum

    'mnEntryExecution
    Friend Enum enumEntryExecution
        enuStopMarketDisabled
        enuMarketOnClose
        enuMarketOnOpen
        enuMarketRange
        enuLimitRange
        enuSWLevel
    End Enum

    'Type tEntryExecution
    Friend Structure TypeEntryExecution
        Public msName As String
        Public mnExecution As enumEntryExecution
        Public mnEnterTrades As enumEnterTrades
        Public mnOptimizeBy As enuCalculationType
        Public bEnabled As Boolean
        Public bOptimize As Boolean
        Public mnNumParam As Integer
        Public abOptimize() As Boolean
        Public afMinParam() As Single
        Public afMaxParam() As Single
        Public afIncParam() As Single
        Public afOptParam() As Single
        Public afDefParam() As Single
    End Structure

    ' mnExitExecution
    Public Enum enumExitExecution
        enuMarketOnClose
        enuMarketOnOpen
        enuStopMarket
        enuMarketOnCloseThruStop
        enuMarketReversal
    End Enum

    ' Type tExitExecution
    Friend Structure TypeExitExecution
        Public msName As String
        Public mnExecution As enumExitExecution
        Public mnOptimizeBy As enuCalculationType
    End Structure

    ' mnReEntryExecution
    Friend Enum enumReEntryExecution
        enuNone
        enuReEnter
        enuReverse
    End Enum

    ' Type tReEntryExecution
    Friend Structure TypeReEntryExecution
        Public msName As String
        Public mnExecution As enumReEntryExecution
        Public mnOptimizeBy As enuCalculationType
        Public bEnabled As Boolean
        Public bOptimize As Boolean
        Public mnNumParam As Integer
        Public abOptimize() As Boolean
        Public afMinParam() As Single
        Public afMaxParam() As Single
        Public afIncParam() As Single
        Public afOptParam() As Single
        Public afDefParam() As Single
    End Structure

    ' tPSTD : Exit PSTD
    Friend Structure tPSTD
        Public nRec As Integer
        Public nBarSigEntry As Integer
        Public nBarSigExit As Integer
        Public nBarEntry As Integer
        Public nBarExit As Integer
        Public sigExit As Integer
        Public fPrcEntry As Single
        Public fLossLevel As Single     'prepared by exit rules
        Public sLossStop As String
        Public fProfitLevel As Single    'prepared by exit rules
        Public sProfitStop As String
        Public asStops() As String
        Public afStopLevels() As Single
        Public abStopActive() As Boolean
        Public nNumStops As Integer
    End Structure

#End Region

#Region " Member Function to convert old files "

    ''' <summary>
    ''' Each If tests the label left by the step before it, so one call can carry an old file
    ''' through every later conversion in order. A label that matches none of the cases leaves the
    ''' tables untouched.
    ''' </summary>
    Private Sub CheckVersion(ByVal oIni As CIni, ByVal oConn As CADOConnection, ByVal sResultsPath As String)
        Dim sVersion As String

        ' Runs before StrategyVersion is read, so the chain below sees whatever label
        ' UpdateVersion leaves in the ini.
        UpdateVersion(oIni)

        sVersion = oIni.LoadData("General", "StrategyVersion", "")
        ' The third argument makes the comparison case-insensitive.
        If (String.Compare(sVersion, "2004 R1", True) = 0) Then
            ConvertFrom2004R1to2004R2(oConn)
            sVersion = "2004 R2"
            ' The label is saved after each step, so if a later step fails, the next load resumes
            ' after the last finished conversion rather than repeating it.
            oIni.SaveData("General", "StrategyVersion", sVersion)
        End If

        If (String.Compare(sVersion, "2004 R2", True) = 0) Then
            ConvertFrom2004R2to2005R1(oConn, sResultsPath)
            sVersion = "2005 R1"
            oIni.SaveData("General", "StrategyVersion", sVersion)
        End If

        If (String.Compare(sVersion, "2005 R1", True) = 0) Then
            ' The "2005 R1" label is handled by ConvertFrom2004R2to2005PR4C.
            ConvertFrom2004R2to2005PR4C(oConn)
            sVersion = "2005 PR4C"
            oIni.SaveData("General", "StrategyVersion", sVersion)
        End If

        If (String.Compare(sVersion, "2005 PR4C", True) = 0) Then
            ConvertFrom2005PR4cTo2006PR2C(oConn)
            sVersion = "2006 PR2C"
            oIni.SaveData("General", "StrategyVersion", sVersion)
        End If

        If (String.Compare(sVersion, "2006 PR2C", True) = 0) Then
            ConvertFrom2006PR2Cto2007PR3I(oConn)
            sVersion = "2007 PR3I"
            oIni.SaveData("General", "StrategyVersion", sVersion)
        End If

    End Sub

    Private Sub ConvertFrom2004R1to2004R2(ByVal oConn As CADOConnection)
        Dim sTable As String
        sTable = msUniqueID & "_Stops"

        ' Guard so a table that already has the column is logged and left alone instead of failing
        ' on ALTER TABLE.
        If oConn.FieldExists(sTable, "ClosePrices") = True Then
            modOTError.Log("ConvertFrom2004R1to2004R2: field ClosePrices already exists in " & sTable)
            Exit Sub
        End If

        oConn.ExecuteNonQuery("ALTER TABLE [" & sTable & "] ADD [ClosePrices] BIT")

    End Sub

    Private Sub ConvertFrom2004R2to2005R1(ByVal oConn As CADOConnection, ByVal sResultsPath As String)
        Dim sSQL As String

        'Increment  by 2 the parameter number from old saved models BUT keep the name of the parameter
        'The 2 new parameters will come from EntryParameters table
        sSQL = "UPDATE [" & msUniqueID & "_EntryParameters]" & " SET Parameter = Parameter + 2"
        ' Shifting every existing row first frees parameter slots 0 and 1; for example an old
        ' parameter 0 becomes 2. Doing it after the inserts would shift the new rows too.
        oConn.ExecuteNonQuery(sSQL)

        ' New slot 0: Optimize off, range 0 to 90 in steps of 10, default 0.
        sSQL = "INSERT INTO [" & msUniqueID & "_EntryParameters]" & " ([EntryRule], [Parameter], [ParameterName], [Optimize], [MinValue], [MaxValue], [Increment], [DefaultValue])" & " VALUES (" & "'" & modDBUtils.SQLFixup("TimeBoundary") & "'" & ", " & CStr(0) & "," & " '" & modDBUtils.SQLFixup("Minutes After Open") & "'" & ", " & CStr(False) & ", " & modDBUtils.NumericToUS(0) & ", " & modDBUtils.NumericToUS(90) & ", " & modDBUtils.NumericToUS(10) & ", " & modDBUtils.NumericToUS(0) & ")"
        oConn.ExecuteNonQuery(sSQL)

        ' New slot 1, with the same range and default as slot 0.
        sSQL = "INSERT INTO [" & msUniqueID & "_EntryParameters]" & " ([EntryRule], [Parameter], [ParameterName], [Optimize], [MinValue], [MaxValue], [Increment], [DefaultValue])" & " VALUES (" & "'" & modDBUtils.SQLFixup("TimeBoundary") & "'" & ", " & CStr(1) & "," & " '" & modDBUtils.SQLFixup("Minutes Before Close") & "'" & ", " & CStr(False) & ", " & modDBUtils.NumericToUS(0) & ", " & modDBUtils.NumericToUS(90) & ", " & modDBUtils.NumericToUS(10) & ", " & modDBUtils.NumericToUS(0) & ")"
        oConn.ExecuteNonQuery(sSQL)

    End Sub

    Private Sub ConvertFrom2004R2to2005PR4C(ByVal oConn As CADOConnection)
        Dim sSQL As String
        ' Renames the Inactivity stop's parameter in place; its index and values are kept.
        sSQL = "UPDATE [" & msUniqueID & "_Parameters] SET [ParameterName] = 'ATR Periods' Where [Stop] = 'Inactivity' And [ParameterName] = 'Time Limit'"
        oConn.ExecuteNonQuery(sSQL)
    End Sub

    Private Sub ConvertFrom2005PR4cTo2006PR2C(ByVal oConn As CADOConnection)
        Const ksDARVAS_CLASSIC_STOP As String = "Darvas Box Classic Stop"
        Const ksRELATIVE_MINIMUM_STOP As String = "Relative Minimum Stop"
        Const ksEIGHTS As String = "Eights Stop"
        Const ksMOVING_AVERAGE_CROSSOVER_STOP As String = "Moving Average Crossover Stop"
        Const ksTWO_MOVING_AVERAGE_STOP As String = "Two Moving Average Stop"

        Dim rs As DataTable
        Dim sOrdersTable As String = SafeTableName(msUniqueID & "_Parameters")
        Dim sSQL As String

        sSQL = "SELECT * FROM [" & sOrdersTable & "] WHERE Stop='" & ksDARVAS_CLASSIC_STOP & "'"
        rs = oConn.GetDataTable(sSQL, sOrdersTable)
        ' The Darvas and Relative Minimum parameters are added only when that stop already has
        ' rows in the table.
        If rs.Rows.Count > 0 Then
            AddCushion(oConn, sOrdersTable, ksDARVAS_CLASSIC_STOP, 0, 3)
            AddATR(oConn, sOrdersTable, ksDARVAS_CLASSIC_STOP, 1)
        End If

        sSQL = "SELECT * FROM [" & sOrdersTable & "] WHERE Stop='" & ksRELATIVE_MINIMUM_STOP & "'"
        rs = oConn.GetDataTable(sSQL, sOrdersTable)
        If rs.Rows.Count > 0 Then
            AddCushion(oConn, sOrdersTable, ksRELATIVE_MINIMUM_STOP, 1, 2)
            AddATR(oConn, sOrdersTable, ksRELATIVE_MINIMUM_STOP, 2)
        End If

        ' These three stops get their parameters whether or not they have rows yet; AddCushion and
        ' AddATR skip only when the slot or parameter name is already present.
        AddCushion(oConn, sOrdersTable, ksEIGHTS, 3, 1)
        AddCushion(oConn, sOrdersTable, ksMOVING_AVERAGE_CROSSOVER_STOP, 2, 3)
        AddATR(oConn, sOrdersTable, ksMOVING_AVERAGE_CROSSOVER_STOP, 3)
        AddCushion(oConn, sOrdersTable, ksTWO_MOVING_AVERAGE_STOP, 3, 3)
        AddATR(oConn, sOrdersTable, ksTWO_MOVING_AVERAGE_STOP, 4)

    End Sub

    ''' <summary>
    ''' Inserts an optimizable Cushion parameter at nIndex ranging 0 to nMaxValue in steps of 0.5
    ''' with default 0. For Darvas (max 3) that gives seven values: 0, 0.5, and so on up to 3.
    ''' </summary>
    Private Sub AddCushion(ByVal oConn As CADOConnection, ByVal sOrdersTable As String, ByVal sStopName As String, ByVal nIndex As Integer, ByVal nMaxValue As Integer)
        Dim rs As DataTable
        Dim sSQL As String

        ' Matches either the target index or an existing Cushion row for this stop, so a second
        ' run, or a slot already used by another parameter, inserts nothing.
        sSQL = "SELECT * FROM [" & sOrdersTable & "] WHERE [Stop]= '" & SQLFixup(sStopName) & "' AND ([Parameter] = " & nIndex & " Or [ParameterName] = 'Cushion')"
        rs = oConn.GetDataTable(sSQL, sOrdersTable)
        If rs.Rows.Count = 0 Then
            sSQL = "INSERT INTO [" & sOrdersTable & "] " & "([Stop], [Parameter], [ParameterName], [Optimize], [MinValue], [MaxValue], [Increment], [DefaultValue]) " & "VALUES ('" & SQLFixup(sStopName) & "', " & nIndex & ", 'Cushion', " & True & ", " & NumericToUS(0) & ", " & NumericToUS(nMaxValue) & ", " & NumericToUS(0.5) & ", " & NumericToUS(0) & ")"
            oConn.ExecuteNonQuery(sSQL)
        End If
    End Sub

    ''' <summary>
    ''' Inserts an optimizable ATR Periods parameter at nIndex: 6 to 22 in steps of 4 (6, 10, 14,
    ''' 18, 22), default 14. It is skipped when the index or the name already exists for the stop.
    ''' </summary>
    Private Sub AddATR(ByVal oConn As CADOConnection, ByVal sOrdersTable As String, ByVal sStopName As String, ByVal nIndex As Integer)
        Dim rs As DataTable
        Dim sSQL As String

        sSQL = "SELECT * FROM [" & sOrdersTable & "] WHERE [Stop]= '" & SQLFixup(sStopName) & "' AND ([Parameter] = " & nIndex & " Or [ParameterName] = 'ATR Periods')"
        rs = oConn.GetDataTable(sSQL, sOrdersTable)
        If rs.Rows.Count = 0 Then
            sSQL = "INSERT INTO [" & sOrdersTable & "] " & "([Stop], [Parameter], [ParameterName], [Optimize], [MinValue], [MaxValue], [Increment], [DefaultValue]) " & "VALUES ('" & SQLFixup(sStopName) & "', " & nIndex & ", 'ATR Periods', " & True & ", " & NumericToUS(6) & ", " & NumericToUS(22) & ", " & NumericToUS(4) & ", " & NumericToUS(14) & ")"
            oConn.ExecuteNonQuery(sSQL)
        End If
    End Sub

    Private Sub ConvertFrom2006PR2Cto2007PR3I(ByVal oConn As CADOConnection)
        Dim sTable As String
        sTable = msUniqueID & "_Stops"

        ' Same guard as the ClosePrices conversion: if the column exists, the step is logged and
        ' skipped.
        If oConn.FieldExists(sTable, "EntryCalcOption") = True Then
            modOTError.Log("ConvertFrom2004R1to2004R2: field EntryCalcOption already exists in " & sTable)
            Exit Sub
        End If

        oConn.ExecuteNonQuery("ALTER TABLE [" & sTable & "] ADD [EntryCalcOption] INT NOT NULL")
        ' Gives every existing row the value 2 in the newly added column.
        oConn.ExecuteNonQuery("Update [" & sTable & "] Set [EntryCalcOption] = " & CStr(2))

    End Sub

#End Region

#Region "IDisposable"

    ''' <summary>
    ''' Any exception from CleanVBAObjs is caught only if FilterNativeException accepts it; it is
    ''' then logged together with sLocalBuffer as left by the filter. Otherwise it propagates to the
    ''' caller.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose

        Dim sLocalBuffer As String = String.Empty

        Try
            CleanVBAObjs()
        Catch exception As Exception When modOTError.FilterNativeException(IntPtr.Zero, sLocalBuffer)
            modOTError.LogError(exception, Err.Number, Err.Description, exception.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sLocalBuffer, False)
        End Try
    End Sub

    Private Sub CleanVBAObjs()
        If mcolStops Is Nothing = False Then
            Dim stopInfo As TypeStopInfo
            ' Disposes the stop object of every registered entry; the dictionary itself is not
            ' cleared.
            For Each stopInfo In mcolStops.Values
                stopInfo.oStop.Dispose()
            Next
        End If

    End Sub

#End Region

    ''' <summary>
    ''' When mbCacheExits is set, each exit is computed at most once per cache slot and entry
    ''' record, then copied into tPSTD. Without caching, CalculateExit writes straight into the
    ''' caller's tPSTD.
    ''' </summary>
    Private Sub Cache_CalculateExit(ByVal nCache As Integer, ByRef tPSTD As tPSTD, ByVal oDP As CNSDPBase, ByVal bLong As Boolean, ByVal nEntryRec As Integer, ByVal nEnd As Integer, ByVal fEntryValue As Single, ByVal anLongScore() As Short, ByVal anShortScore() As Short)

        If mbCacheExits = True Then
            ' This strategy is configured for cached systems.
            If bLong = True Then
                ' The flag is keyed only by cache slot and entry record, so later calls reuse the
                ' first result whatever nEnd, fEntryValue or scores they pass.
                If matExits(nCache).abCalculatedLong(nEntryRec) = False Then
                    CalculateExit(nCache, matExits(nCache).atLongs(nEntryRec), oDP, bLong, nEntryRec, nEnd, fEntryValue, anLongScore, anShortScore)
                    matExits(nCache).abCalculatedLong(nEntryRec) = True
                End If
                tPSTD = matExits(nCache).atLongs(nEntryRec)
            Else
                If matExits(nCache).abCalculatedShort(nEntryRec) = False Then
                    CalculateExit(nCache, matExits(nCache).atShorts(nEntryRec), oDP, bLong, nEntryRec, nEnd, fEntryValue, anLongScore, anShortScore)
                    matExits(nCache).abCalculatedShort(nEntryRec) = True
                End If
                tPSTD = matExits(nCache).atShorts(nEntryRec)
            End If
        Else
            ' Do not cache when there is not an advantage.
            CalculateExit(nCache, tPSTD, oDP, bLong, nEntryRec, nEnd, fEntryValue, anLongScore, anShortScore)
        End If

    End Sub


    ''' <summary>
    ''' A market order always fills at the bar's open.
    ''' </summary>
    Private Function CheckMarketOrder(ByVal fOpen As Single, ByRef fExecutedPrice As Single) As Boolean
        fExecutedPrice = fOpen
        CheckMarketOrder = True
    End Function

    Private Function CheckLimitOrder(ByVal bBuy As Boolean, ByVal fLimit As Single, ByVal fOpen As Single, ByVal fHigh As Single, ByVal fLow As Single, ByRef fPriceExecuted As Single) As Boolean
        ' A zero open, high or low returns False without touching fPriceExecuted.
        If fOpen = 0 Or fLow = 0 Or fHigh = 0 Then Exit Function

        ' Gap case: a buy limit of 100 with open 98 fills at 98; a sell limit fills at open when
        ' the open is at or above the limit.
        If (bBuy And fOpen <= fLimit) Or (Not bBuy) And (fOpen >= fLimit) Then
            ' Passed when open <= Limit in a buy.
            fPriceExecuted = fOpen
            CheckLimitOrder = True
        ElseIf ((bBuy And fLow <= fLimit) Or ((Not bBuy) And (fHigh >= fLimit))) Then
            ' Passed when the low <= Limit in a buy.
            fPriceExecuted = fLimit
            CheckLimitOrder = True
        End If
    End Function

    Private Function CheckStopMarketOrder(ByVal bBuy As Boolean, ByVal fStop As Single, ByVal fOpen As Single, ByVal fHigh As Single, ByVal fLow As Single, ByRef fExecutedPrice As Single) As Boolean
        If fOpen = 0 Or fLow = 0 Or fHigh = 0 Then Exit Function

        ' A buy stop of 100 with open 103 fills at the open, 103; sells mirror this with open at
        ' or below the stop.
        If (bBuy And fOpen >= fStop) Or (Not bBuy) And (fOpen <= fStop) Then
            ' Passed when open >= stop in a buy.
            fExecutedPrice = fOpen
            CheckStopMarketOrder = True
        ElseIf ((bBuy And fHigh >= fStop) Or ((Not bBuy) And (fLow <= fStop))) Then
            ' Passed when the high >= stop in a buy.
            fExecutedPrice = fStop
            CheckStopMarketOrder = True
        End If

    End Function

    Private Function CheckStopLimitOrder(ByVal bBuy As Boolean, ByVal fStop As Single, ByVal fLimit As Single, ByVal fOpen As Single, ByVal fHigh As Single, ByVal fLow As Single, ByRef fExecutedPrice As Single) As Boolean
        If fOpen = 0 Or fLow = 0 Or fHigh = 0 Then Exit Function

        ' Both branches only decide that the stop was triggered; the fill price then comes from
        ' CheckLimitOrder on the whole bar. For example, buy stop 100, limit 101, open 103, low
        ' 100: the open is above the limit, the low reaches it, so the order fills at 101.
        If (bBuy And fOpen >= fStop) Or (Not bBuy) And (fOpen <= fStop) Then
            ' Check if this is done on Open.
            CheckStopLimitOrder = CheckLimitOrder(bBuy, fLimit, fOpen, fHigh, fLow, fExecutedPrice)
        ElseIf ((bBuy And fHigh >= fStop) Or ((Not bBuy) And (fLow <= fStop))) Then
            ' Check if this is gone through the stop
            CheckStopLimitOrder = CheckLimitOrder(bBuy, fLimit, fOpen, fHigh, fLow, fExecutedPrice)
        End If

    End Function

    ''' <summary>
    ''' Linear search returning the first order whose nEntryRec matches; Nothing when the array is
    ''' Nothing or no order matches.
    ''' </summary>
    Private Function FindOrder(ByVal aoOrders() As COrderStrategy, ByVal nEntryRec As Integer) As COrderStrategy
        If aoOrders Is Nothing Then Return Nothing

        For Each oOrder As COrderStrategy In aoOrders
            If oOrder.nEntryRec = nEntryRec Then
                FindOrder = oOrder
                Exit Function
            End If
        Next

        Return Nothing

    End Function


End Class
