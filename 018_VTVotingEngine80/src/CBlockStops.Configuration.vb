' Holds the configuration side of a block that votes on a combination of stops: it registers stop
' objects, reports whether any stop parameter is marked for optimization, reloads settings when
' stop scripts change, and checks or creates the block's database tables. Stops enter through
' AddStop by name, which resolves the name in gcolAllStops, creates the object and passes it to
' the object overload; that overload stores a TypeStopInfo in mcolStops, keyed by stop name.
' AnalyzePC runs one analysis pass. It reads the stops' own votes, merges the other child votes,
' runs the stop, entry and re-entry preparation steps in that order, then applies the stops and
' writes the vote line and orders back to the signals. Stop-script notifications reload from
' msStrategyPath and reset the cached stops. AnalyzePC also resets that cache when the symbol
' changes, but only while mbCacheExits is set. ValidateTables and the Create*Table methods
' describe the same four msUniqueID-prefixed tables.
Option Strict Off
Option Explicit On

Imports VTUtility80
Imports VTBase80
Imports VTDataStoreAPI80

Partial Public Class CBlockStops
    Inherits CStrategyBlockBase

#Region "TYPE & MEMBER DECLARATIONS"

    ' Database table block configuration information
    ' Voting block for voting on a stop combination
#End Region 'TYPE & MEMBER DECLARATIONS

#Region "INTERFACE PROPERTIES & FUNCTIONS"

    ''' <summary>
    ''' Returns True only when no enabled, optimize-flagged row in mdtStops has a matching row in
    ''' mdtParameters with Optimize set. For example, stop row "X" (Enabled, Optimize) with
    ''' parameter rows for "X" all having Optimize False gives True. Setting Optimize on any one of
    ''' those parameter rows gives False.
    ''' </summary>
    Public Overrides Function NoOptimization() As Boolean
        Dim bReturn As Boolean
        Dim oStopsRow, oParamRow As DataRow
        Dim sStop As String
        Dim sNativeInfo As String = String.Empty

        Try
            ' With no stops table loaded the answer is False, the same as when an optimizable
            ' parameter is found.
            If mdtStops Is Nothing Then
                bReturn = False
                GoTo NextExit
            End If

            With mdtStops

                For Each oStopsRow In .Rows
                    ' Deleted rows are skipped because reading an item from a deleted DataRow
                    ' throws.
                    If oStopsRow.RowState <> DataRowState.Deleted Then
                        If CBool(oStopsRow.Item("Enabled")) Then
                            If CBool(oStopsRow.Item("Optimize")) Then

                                sStop = CStr(oStopsRow.Item("Stop"))

                                With mdtParameters
                                    For Each oParamRow In .Rows
                                        ' String.Compare here is case-sensitive, so a parameter
                                        ' row matches its stop only when the names agree exactly
                                        ' in case.
                                        If String.Compare(sStop, oParamRow.Item("Stop").ToString()) = 0 Then
                                            If CBool(oParamRow.Item("Optimize")) Then

                                                ' The first optimizable parameter ends the search at
                                                ' once, and the remaining rows are not examined.
                                                bReturn = False
                                                GoTo NextExit
                                            End If
                                        End If
                                    Next
                                End With
                            End If
                        End If
                    End If
                Next
            End With

            ' Reached only after every row has been checked without a hit, which includes an empty
            ' stops table.
            bReturn = True

        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
            ' When the filter accepts the exception, it is logged and swallowed. Control then
            ' falls through to NextExit with bReturn still at its default of False.
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeInfo, False)
        End Try

' Shared exit point for the early GoTo jumps and for normal completion.
NextExit:
        Return bReturn
    End Function

#Region "VBASCRIPT EVENT IMPLEMENTATION"
    ''' <summary>
    ''' The notification name is the block's Name(). If that call fails and the error is logged,
    ''' Nothing is returned.
    ''' </summary>
    Public Overrides ReadOnly Property VBAScriptNotifyName() As String
        Get
            Dim sNativeInfo As String = String.Empty
            Dim sReturn As String

            Try
                sReturn = Name()
            Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeInfo, False)
            End Try

            Return sReturn
        End Get
    End Property
    ''' <summary>
    ''' The priority is fixed at medium and does not depend on any block state.
    ''' </summary>
    Public Overrides ReadOnly Property VBAScriptNotifyPriority() As VTBase80.enumNotifyPriority
        Get
            Dim sNativeInfo As String = String.Empty
            Dim eReturn As VTBase80.enumNotifyPriority

            Try
                eReturn = VTBase80.enumNotifyPriority.ciVTBase80_NotifyPriorityMedium
            Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeInfo, False)
            End Try

            Return eReturn
        End Get
    End Property

    ''' <summary>
    ''' Only the deletion of a stop-type script matters here. If no strategy path is stored, there
    ''' are no settings to reload, so the call returns at once.
    ''' </summary>
    Public Overrides Sub VBAScriptDeleted(ByVal nType As VTBase80.enumVBAScriptType, ByVal sProgID As String)
        Dim sNativeInfo As String = String.Empty

        Try
            If nType <> enumVBAScriptType.ciVTBase80_VBAScriptTypeStop Then
                Exit Sub
            End If

            If msStrategyPath Is Nothing Then
                Exit Sub
            End If

            ' Settings are reloaded first and the cached stops are reset afterwards, so the reset
            ' acts on the freshly loaded configuration.
            LoadSettings(msStrategyPath, "", "", msStrategyPassWord)
            ResetCachedStops()

        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeInfo, False)
        End Try
    End Sub

    ''' <summary>
    ''' Scans the changed types until the first stop-type entry and then reloads once, however many
    ''' entries match. For example, {other, stop, stop} stops the scan at index 1 and reloads a
    ''' single time. An empty array reloads nothing.
    ''' </summary>
    Public Overrides Sub VBAScriptChanged(ByRef anType() As VTBase80.enumVBAScriptType, ByRef asProgID() As String)
        Dim sNativeInfo As String = String.Empty
        Dim bChanged As Boolean
        Dim n As Integer

        Try
            If msStrategyPath Is Nothing Then
                Exit Sub
            End If
            For n = 0 To anType.Length - 1
                ' GetValue returns Object, so each entry is converted with CInt before it is
                ' compared with the enum value.
                If CInt(anType.GetValue(n)) = enumVBAScriptType.ciVTBase80_VBAScriptTypeStop Then
                    bChanged = True
                    Exit For
                End If
            Next

            If bChanged = True Then
                LoadSettings(msStrategyPath, "", "", msStrategyPassWord)
                ResetCachedStops()
            End If

        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeInfo, False)
        End Try
    End Sub
    ''' <summary>
    ''' The Try block is empty, so this block does nothing on the final change notification.
    ''' </summary>
    Public Overrides Sub VBAScriptChangedFinalCall()
        Dim sNativeInfo As String = String.Empty

        Try
        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeInfo, False)
        End Try
    End Sub

#End Region 'VBASCRIPT EVENT IMPLEMENTATION
#End Region 'INTERFACE PROPERTIES & FUNCTIONS

#Region "PUBLIC PROPERTIES AND FUNCTIONS"
    ''' <summary>
    ''' Reads mbCacheExits, which AnalyzePC checks to decide whether a change of symbol must reset
    ''' the cached stops.
    ''' </summary>
    Public Property CacheExits() As Boolean
        Get
            Dim sNativeInfo As String = String.Empty
            Dim bReturn As Boolean

            Try
                bReturn = mbCacheExits
            Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeInfo, False)
            End Try

            Return bReturn
        End Get
        Set(ByVal Value As Boolean)
            mbCacheExits = Value
            ' Turning caching off drops cached data at once through ResetCache, even if caching
            ' was already off. Turning it on has no immediate effect.
            If mbCacheExits = False Then
                ResetCache()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Stores a plain flag. Neither accessor validates the value or triggers other work.
    ''' </summary>
    Public Property UseEntries() As Boolean
        Get
            Dim sNativeInfo As String = String.Empty
            Dim bReturn As Boolean

            Try
                bReturn = mbUseEntries
            Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeInfo, False)
            End Try

            Return bReturn
        End Get
        Set(ByVal Value As Boolean)
            mbUseEntries = Value
        End Set
    End Property

    ''' <summary>
    ''' Friend accessor with no error wrapper, unlike the public properties above.
    ''' </summary>
    Friend Property ReversingSignals() As Boolean
        Get
            Return mbReversingSignals
        End Get
        Set(ByVal Value As Boolean)
            mbReversingSignals = Value
        End Set
    End Property
#End Region

#Region "PUBLIC STOP AND STRATEGY BLOCK CONFIGURATION FUNCTIONS"
    ''' <summary>
    ''' Registers a stop and takes ownership of it. A duplicate name disposes the passed object and
    ''' adds nothing. A new stop starts enabled and not optimized. Each numeric parameter gets
    ''' default, min and max set to its current value and an increment of 1, so its range is a
    ''' single point. For example, parameters [2.5, text, 10] give afDefParam {2.5, 0, 10} and
    ''' afIncParam {1, 0, 1}.
    ''' </summary>
    Friend Sub AddStop(ByVal oStop As CStopBase)
        Dim oItem As TypeStopInfo
        Dim n, nNumParam As Integer

        ' The object has to be disposed here, because the caller has handed it over and it will
        ' not be stored.
        If mcolStops.Contains(oStop.Name) Then
            'Stop has already been added
            oStop.Dispose()
            Exit Sub
        End If

        ' Any NextPivotPoint stop clears mbMechanicalExits. Nothing in this method sets it back to
        ' True.
        If TypeOf oStop Is VTStops80.CStops_NextPivotPoint Then
            mbMechanicalExits = False
        End If

        oItem = New TypeStopInfo(oStop)
        oItem.bEnabled = True
        oItem.bOptimize = False

        'Set up the parameters to be used when optimizing this stop
        nNumParam = oItem.oStop.NumParameters
        ' When NumParameters is 0, ReDim to -1 gives empty arrays and the loop below does not run.
        ReDim oItem.abOptimize(nNumParam - 1)
        ReDim oItem.afDefParam(nNumParam - 1)
        ReDim oItem.afOptParam(nNumParam - 1)
        ReDim oItem.afMinParam(nNumParam - 1)
        ReDim oItem.afMaxParam(nNumParam - 1)
        ReDim oItem.afIncParam(nNumParam - 1)

        For n = 0 To nNumParam - 1

            'Assume no parameters are to be optimized
            oItem.abOptimize(n) = False
            'Make sure that the default parameters values are not of
            'type parameter string.
            If oStop.ParameterType(n) <> enuParamType.ciParamTypeString And oStop.ParameterType(n) <> enuParamType.ciParamTypeBoolean Then
                ' String and Boolean parameters are left at the arrays' zero defaults. afOptParam
                ' is sized above but not filled in this loop.
                oItem.afDefParam(n) = oStop.ParameterValue(n)
                oItem.afMinParam(n) = oStop.ParameterValue(n)
                oItem.afMaxParam(n) = oStop.ParameterValue(n)
                oItem.afIncParam(n) = 1
            End If
        Next
        ' Stored under the same name the duplicate check used, so a later AddStop with this name
        ' is ignored.
        mcolStops.Add(oStop.Name, oItem)
    End Sub

    ''' <summary>
    ''' Adds a stop by name. Duplicate names and names missing from gcolAllStops return silently.
    ''' Checking for a duplicate first avoids creating an object only to dispose it in the other
    ''' overload.
    ''' </summary>
    Friend Sub AddStop(ByVal sStopName As String)
        Dim sStop As String
        Dim oStop As CStopBase
        If mcolStops.Contains(sStopName) Then
            'The stop is already in the collection
            Exit Sub
        End If

        If Not gcolAllStops.Contains(sStopName) Then
            'The stop is unknown
            Exit Sub
        End If

        ' gcolAllStops maps the stop name to the string that CreateStopObject uses to build the
        ' stop object.
        sStop = gcolAllStops.Item(sStopName)
        oStop = CVotingEngineLib.CreateStopObject(sStop)

        AddStop(oStop)
    End Sub
#End Region '  PUBLIC STOP AND STRATEGY BLOCK CONFIGURATION FUNCTIONS

#Region "PROTECTED AND FRIEND SUBS, FUNCTIONS, AND PROPERTIES"
    ''' <summary>
    ''' Runs one analysis pass for a period. It exits when there is no data or there are no stop
    ''' votes. It then merges the other child votes into one line, prepares stops, entry and
    ''' re-entry execution, applies the stops across the record window, and writes the vote line,
    ''' orders and tick count back to oSignals. When mechanical exits are reported, it clears the
    ''' vote line instead and returns early.
    ''' </summary>
    Private Sub AnalyzePC(ByVal oPeriod As CPeriod, _
    ByVal oDP As CNSDPBase, _
    ByVal nStartRec As Integer, _
    ByVal nNumRec As Integer, _
    ByVal oSymbol As INSSymbol, _
    ByVal oResult As CVotingResultBase, _
    ByVal oProfitData As IProfitData, _
    ByVal bOptimize As Boolean, ByRef tSettings As TypeAnalyzeSettings, ByVal oSignals As CVotingSignalsBase)

        Dim anVote() As Integer
        Dim anOneVote() As Short
        Dim anBarsSinceSignal() As Integer

        Dim anEnterVote() As Short
        Dim anOneEnterVote() As Short
        Dim anBarsSinceEnterSig() As Integer

        Dim oStrategies() As COrderStrategy
        Dim bChangedStops, bMechanicalExits As Boolean

        Dim bOptimizeStops As Boolean

        Dim nTickCount, nNumVotes As Integer
        Dim nOptStartRec, nOptHalfRec As Integer
        Dim nOptStartRecX, nOptHalfRecX As Integer

        Dim nChild As Integer

        Dim nNumValidChildVotes As Integer

        Dim oNewSignals As CVotingSignalsBase

        ' Cached stops belong to one symbol. A case-sensitive change of symbol resets them and
        ' records the new symbol, but only while caching is on.
        If (mbCacheExits = True) Then
            'If we have changed Symbols, iteratet he CachedStops routine
            'to get all the Stop Triggers setup
            If String.Compare(oDP.Symbol, msLastSymbol) <> 0 Then
                ResetCachedStops()
                msLastSymbol = oDP.Symbol
            End If
        End If

        ' VB's Or evaluates both sides. Exiting on nNumRec <= 0 prevents repeated analyses from
        ' running on a negative record count.
        If oDP.NumRec = 0 Or nNumRec <= 0 Then 'This is to ensure that multiple analysis will not result in negative nNumRec values
            Exit Sub
        End If

        ' When there are several children, child 0 holds the stops' own votes. Otherwise the
        ' block's signals are read directly. Either way the whole range from record 0 to NumRec is
        ' read.
        If oSignals.NumChildSignals > 1 Then
            nNumVotes = oSignals.ChildSignals(0).VotedSignalsRange(oPeriod.Periodicity, oPeriod.Compression, 0, oDP.NumRec, anBarsSinceEnterSig, anOneVote, anOneEnterVote)
        Else
            nNumVotes = oSignals.VotedSignalsRange(oPeriod.Periodicity, oPeriod.Compression, 0, oDP.NumRec, anBarsSinceEnterSig, anOneVote, anOneEnterVote)
        End If

        ' Without stop votes there is nothing to apply, so the method returns before any other
        ' signals are touched.
        If nNumVotes <= 0 Then
            Exit Sub
        End If

        oNewSignals = New CVotingSignals("", False, False, False, 0)

        ' Children with a vote are added as they are. Children with only tracks are analyzed first
        ' and then added. Children with neither are dropped. For example, [stops, A (vote), B
        ' (tracks), C (neither)] yields a new set holding A and B.
        For nChild = 1 To oSignals.NumChildSignals - 1 ' Skip first child: the stops (no need for an optimization loop here)
            If oSignals.ChildSignals(nChild).HasVote = True Then
                'Add Trade Block vote to oNewSignals
                oNewSignals.NumChildSignals = oNewSignals.NumChildSignals + 1
                oNewSignals.ChildSignals(oNewSignals.NumChildSignals - 1) = oSignals.ChildSignals(nChild)
            ElseIf oSignals.ChildSignals(nChild).HasTracks Then
                moVote.Analyze(oDP, oPeriod.Periodicity, oPeriod.Compression, nStartRec, nNumRec, bOptimize, tSettings, oSymbol, oResult, oSignals.ChildSignals(nChild))
                'Add Trade Block vote to oNewSignals
                oNewSignals.NumChildSignals = oNewSignals.NumChildSignals + 1
                oNewSignals.ChildSignals(oNewSignals.NumChildSignals - 1) = oSignals.ChildSignals(nChild)
            End If
        Next
        ' With two or more collected voters, moVote combines them and the combined line is read.
        ' With one voter, its line is read directly. With none, nNumValidChildVotes stays 0.
        ' anEnterVote is passed for both trailing outputs.
        If oNewSignals.NumChildSignals > 0 Then
            If oNewSignals.NumChildSignals > 1 Then
                'Do Voting itself
                moVote.Analyze(oDP, oPeriod.Periodicity, oPeriod.Compression, nStartRec, nNumRec, bOptimize, tSettings, oSymbol, oResult, oNewSignals)
                nNumValidChildVotes = oNewSignals.VotedSignalsRange(oPeriod.Periodicity, oPeriod.Compression, 0, oDP.NumRec, anVote, anEnterVote, anEnterVote)
            Else
                'Just one voter, no voting needed
                nNumValidChildVotes = oNewSignals.ChildSignals(0).VotedSignalsRange(oPeriod.Periodicity, oPeriod.Compression, 0, oDP.NumRec, anVote, anEnterVote, anEnterVote)
            End If
        End If

        ' When there are no valid child votes, anVote is cleared so that ApplyStops receives
        ' Nothing rather than an empty result.
        If nNumValidChildVotes = 0 Then
            anVote = Nothing
        End If

        'Check if we need to optimize stops internally
        bOptimizeStops = CStrategyBlockUtils.NeedToOptimize(tSettings, mdSettingsDate, tSettings.bForceFullOptimization)

        'Check optimization intervals
        CStrategyBlockUtils.GetOptimizationIntervals(oDP, tSettings, nOptStartRec, nOptHalfRec, nOptStartRecX, nOptHalfRecX)

        ' The stops' bars-since values are copied into a new array of nNumVotes entries. The later
        ' steps and SetVoteLineRange work on this copy.
        ReDim anBarsSinceSignal(nNumVotes - 1)
        anBarsSinceEnterSig.CopyTo(anBarsSinceSignal, 0)
        'Calculate Stops
        bChangedStops = PrepareStops(oDP, _
            oSymbol, _
            oResult, _
            tSettings, bOptimize Or bOptimizeStops, tSettings.nPass, _
            anBarsSinceSignal, anOneVote, anOneEnterVote, _
            nNumVotes, nOptStartRec, _
            nOptHalfRec, nOptStartRecX, _
            nOptHalfRecX, _
            bMechanicalExits)

        ' Each step is told to re-prepare if any earlier step changed something. For example, if
        ' PrepareStops returns True while bOptimize and bOptimizeStops are False, entry
        ' preparation still receives True, and any change in either step forces re-entry
        ' preparation.
        bChangedStops = bChangedStops Or PrepareEntryExecution(oDP, _
                                                               oSymbol, _
                                                               oResult, _
                                                               tSettings, _
                                                               oProfitData, _
                                                               bChangedStops Or bOptimize Or bOptimizeStops, _
                                                               tSettings.nPass, _
                                                               anBarsSinceSignal, _
                                                               anOneVote, _
                                                               anOneEnterVote, _
                                                               nNumVotes, _
                                                               nOptStartRec, _
                                                               nOptHalfRec, _
                                                               nOptStartRecX, _
                                                               nOptHalfRecX)

        bChangedStops = bChangedStops Or PrepareReEntryExecution(oDP, _
                                                               oSymbol, _
                                                               oResult, _
                                                               tSettings, _
                                                               oProfitData, _
                                                               bChangedStops Or bOptimize Or bOptimizeStops, _
                                                               tSettings.nPass, _
                                                               anBarsSinceSignal, _
                                                               anOneVote, _
                                                               anOneEnterVote, _
                                                               nNumVotes, _
                                                               nOptStartRec, _
                                                               nOptHalfRec, _
                                                               nOptStartRecX, _
                                                               nOptHalfRecX)

        ' This checks the local bMechanicalExits, which is separate from the mbMechanicalExits
        ' field passed to ApplyStops. When it is set, the vote line is cleared and the method
        ' returns before ApplyStops. No orders are written, and neither TickCount nor bOptimized
        ' is updated.
        If bMechanicalExits Then
            'Do not add Stops to the signal block
            oSignals.SetVoteLine(oPeriod.Periodicity, oPeriod.Compression, oDP.NumRec, 0, Nothing, Nothing, Nothing, Nothing)
            Exit Sub
        End If

        ' DirectCast requires oDP to actually be a COTDPBase, otherwise it throws. ApplyStops then
        ' processes records nStartRec through nStartRec + nNumRec - 1; for example, a start of 100
        ' with 50 records covers 100 to 149.
        Dim oOHLCDP As COTDPBase = DirectCast(oDP, COTDPBase)
        'Apply Stops to Vote Line
        nTickCount = ApplyStops(oDP, oOHLCDP.ArrTBO, oOHLCDP.ArrClose(), oOHLCDP.TradePeriodPC.NumBarsPerYear, tSettings.tCommissions, anOneVote, anOneEnterVote, anBarsSinceSignal, anVote, nNumVotes, oStrategies, nStartRec, nStartRec + nNumRec - 1, True, False, mbMechanicalExits, False)

        ' The whole vote line from 0 to nNumVotes is written back from the arrays that ApplyStops
        ' worked on, not just the analyzed window.
        oSignals.SetVoteLineRange(oPeriod.Periodicity, oPeriod.Compression, 0, nNumVotes, anBarsSinceSignal, anOneVote, anOneEnterVote)
        ' The orders built by ApplyStops are stored together with the tick count that ApplyStops
        ' returned.
        oSignals.SetOrders(oPeriod.Periodicity, oPeriod.Compression, nTickCount, oStrategies)

        'Set optimization state
        tSettings.bOptimized = tSettings.bOptimized Or bChangedStops Or bOptimizeStops

        ' bOptimized was only ORed in above, never cleared. TickCount advances once for each pass
        ' that gets this far.
        oSignals.TickCount(oPeriod.Periodicity, oPeriod.Compression) += 1

    End Sub

    ''' <summary>
    ''' Saves entry, exit and re-entry execution settings and the settings date. The exit OptimizeBy
    ''' value goes under "General", while the other execution values go under "Execution", so any
    ''' reader must use the same sections.
    ''' </summary>
    Friend Sub SaveINISettings(ByVal oIni As CIni)

        oIni.SaveData("Execution", "EntryExecution", mtEntryExecution.mnExecution)
        oIni.SaveData("Execution", "EnterTrades", mtEntryExecution.mnEnterTrades)
        oIni.SaveData("Execution", "OptimizeEntryBy", mtEntryExecution.mnOptimizeBy)


        oIni.SaveData("Execution", "ExitExecution", mtExitExecution.mnExecution)
        oIni.SaveData("General", "OptimizeBy", mtExitExecution.mnOptimizeBy)

        oIni.SaveData("Execution", "ReEntryExecution", mtReEntryExecution.mnExecution)
        oIni.SaveData("Execution", "OptimizeReEntryBy", mtReEntryExecution.mnOptimizeBy)

        oIni.SaveData("General", "SettingsDate", mdSettingsDate)

    End Sub

    ''' <summary>
    ''' Checks each of the four msUniqueID-prefixed tables for column types, primary key and field
    ''' count: 6 for Stops and 8 for each parameters table, matching the Create*Table definitions.
    ''' VB's And runs every check before the combined result is tested.
    ''' </summary>
    Private Sub ValidateTables(ByVal oConn As CADOConnection)
        Dim bStructureCheck As Boolean

        'Check Stops table
        With oConn
            bStructureCheck = .FieldTypeCheck(msUniqueID & "_Stops", "Stop", System.Data.OleDb.OleDbType.WChar, 255, True) And _
                              .FieldTypeCheck(msUniqueID & "_Stops", "Enabled", System.Data.OleDb.OleDbType.Boolean, 0, True) And _
                              .FieldTypeCheck(msUniqueID & "_Stops", "Optimize", System.Data.OleDb.OleDbType.Boolean, 0, True) And _
                              .FieldTypeCheck(msUniqueID & "_Stops", "Unit", System.Data.OleDb.OleDbType.Integer, 0, True) And _
                              .FieldTypeCheck(msUniqueID & "_Stops", "ClosePrices", System.Data.OleDb.OleDbType.Boolean, 0, True) And _
                              .FieldTypeCheck(msUniqueID & "_Stops", "EntryCalcOption", System.Data.OleDb.OleDbType.Integer, 0, True)
            ' A key on Stop alone allows only one row per stop name.
            bStructureCheck = bStructureCheck And .PrimaryKeyCheck(msUniqueID & "_Stops", New String() {"Stop"})
            bStructureCheck = bStructureCheck And .NumFieldCheck(msUniqueID & "_Stops", 6)
        End With

        'Check parameters table
        With oConn
            bStructureCheck = bStructureCheck And _
                              .FieldTypeCheck(msUniqueID & "_Parameters", "Stop", System.Data.OleDb.OleDbType.WChar, 255, True) And _
                              .FieldTypeCheck(msUniqueID & "_Parameters", "Parameter", System.Data.OleDb.OleDbType.Integer, 0, True) And _
                              .FieldTypeCheck(msUniqueID & "_Parameters", "ParameterName", System.Data.OleDb.OleDbType.WChar, 255, True) And _
                              .FieldTypeCheck(msUniqueID & "_Parameters", "Optimize", System.Data.OleDb.OleDbType.Boolean, 0, True) And _
                              .FieldTypeCheck(msUniqueID & "_Parameters", "MinValue", System.Data.OleDb.OleDbType.Single, 0, True) And _
                              .FieldTypeCheck(msUniqueID & "_Parameters", "MaxValue", System.Data.OleDb.OleDbType.Single, 0, True) And _
                              .FieldTypeCheck(msUniqueID & "_Parameters", "Increment", System.Data.OleDb.OleDbType.Single, 0, True) And _
                              .FieldTypeCheck(msUniqueID & "_Parameters", "DefaultValue", System.Data.OleDb.OleDbType.Single, 0, True)

            ' The composite key allows one row for each parameter index of each stop.
            bStructureCheck = bStructureCheck And .PrimaryKeyCheck(msUniqueID & "_Parameters", New String() {"Stop", "Parameter"})
            bStructureCheck = bStructureCheck And .NumFieldCheck(msUniqueID & "_Parameters", 8)
        End With

        'Check entry parameters table
        With oConn
            bStructureCheck = bStructureCheck And _
                          .FieldTypeCheck(msUniqueID & "_EntryParameters", "EntryRule", System.Data.OleDb.OleDbType.WChar, 255, True) And _
                          .FieldTypeCheck(msUniqueID & "_EntryParameters", "Parameter", System.Data.OleDb.OleDbType.Integer, 0, True) And _
                          .FieldTypeCheck(msUniqueID & "_EntryParameters", "ParameterName", System.Data.OleDb.OleDbType.WChar, 255, True) And _
                          .FieldTypeCheck(msUniqueID & "_EntryParameters", "Optimize", System.Data.OleDb.OleDbType.Boolean, 0, True) And _
                          .FieldTypeCheck(msUniqueID & "_EntryParameters", "MinValue", System.Data.OleDb.OleDbType.Single, 0, True) And _
                          .FieldTypeCheck(msUniqueID & "_EntryParameters", "MaxValue", System.Data.OleDb.OleDbType.Single, 0, True) And _
                          .FieldTypeCheck(msUniqueID & "_EntryParameters", "Increment", System.Data.OleDb.OleDbType.Single, 0, True) And _
                          .FieldTypeCheck(msUniqueID & "_EntryParameters", "DefaultValue", System.Data.OleDb.OleDbType.Single, 0, True)

            ' Entry parameters are keyed by rule name and parameter index, not by stop name.
            bStructureCheck = bStructureCheck And .PrimaryKeyCheck(msUniqueID & "_EntryParameters", New String() {"EntryRule", "Parameter"})
            bStructureCheck = bStructureCheck And .NumFieldCheck(msUniqueID & "_EntryParameters", 8)
        End With

        ' Check re-entry parameters table
        With oConn
            bStructureCheck = bStructureCheck And _
                          .FieldTypeCheck(msUniqueID & "_ReEntryParameters", "ReEntryRule", System.Data.OleDb.OleDbType.WChar, 255, True) And _
                          .FieldTypeCheck(msUniqueID & "_ReEntryParameters", "Parameter", System.Data.OleDb.OleDbType.Integer, 0, True) And _
                          .FieldTypeCheck(msUniqueID & "_ReEntryParameters", "ParameterName", System.Data.OleDb.OleDbType.WChar, 255, True) And _
                          .FieldTypeCheck(msUniqueID & "_ReEntryParameters", "Optimize", System.Data.OleDb.OleDbType.Boolean, 0, True) And _
                          .FieldTypeCheck(msUniqueID & "_ReEntryParameters", "MinValue", System.Data.OleDb.OleDbType.Single, 0, True) And _
                          .FieldTypeCheck(msUniqueID & "_ReEntryParameters", "MaxValue", System.Data.OleDb.OleDbType.Single, 0, True) And _
                          .FieldTypeCheck(msUniqueID & "_ReEntryParameters", "Increment", System.Data.OleDb.OleDbType.Single, 0, True) And _
                          .FieldTypeCheck(msUniqueID & "_ReEntryParameters", "DefaultValue", System.Data.OleDb.OleDbType.Single, 0, True)

            ' Re-entry parameters use the same layout as entry parameters, keyed by re-entry rule.
            bStructureCheck = bStructureCheck And .PrimaryKeyCheck(msUniqueID & "_ReEntryParameters", New String() {"ReEntryRule", "Parameter"})
            bStructureCheck = bStructureCheck And .NumFieldCheck(msUniqueID & "_ReEntryParameters", 8)
        End With

        ' Any single failed check makes the whole schema invalid and raises error -1, so the
        ' database is not loaded.
        If bStructureCheck = False Then
            Err.Raise(-1, "CSystemTestingBlock.ValidateTables", "The strategy database has an incorrect schema, and cannot be loaded!")
        End If
    End Sub

    ''' <summary>
    ''' Builds the Stops table with the same columns, types and key that ValidateTables expects. A
    ''' change to either method must be made in both.
    ''' </summary>
    Private Sub CreateStopsTable(ByVal oConn As CADOConnection)
        Dim sCmd As String

        sCmd = "CREATE TABLE [" & msUniqueID & "_Stops] " & _
                "([Stop]             TEXT(255) NOT NULL, " & _
                "[Enabled]           BIT NOT NULL, " & _
                "[Optimize]          BIT NOT NULL, " & _
                "[Unit]              INT NOT NULL, " & _
                "[ClosePrices]       BIT NOT NULL, " & _
                "[EntryCalcOption]   INT NOT NULL, " & _
                "Primary Key ([Stop]))"

        oConn.ExecuteNonQuery(sCmd)
    End Sub

    ''' <summary>
    ''' Creates the per-stop parameter table. MinValue, MaxValue, Increment and DefaultValue are
    ''' SINGLE, matching the Single checks in ValidateTables.
    ''' </summary>
    Private Sub CreateParametersTable(ByVal oConn As CADOConnection)
        Dim sCmd As String

        sCmd = "CREATE TABLE [" & msUniqueID & "_Parameters] " & _
                "([Stop]             TEXT(255) NOT NULL, " & _
                "[Parameter]         INT NOT NULL, " & _
                "[ParameterName]     TEXT(255) NOT NULL, " & _
                "[Optimize]          BIT NOT NULL, " & _
                "[MinValue]          SINGLE NOT NULL, " & _
                "[MaxValue]          SINGLE NOT NULL, " & _
                "[Increment]         SINGLE NOT NULL, " & _
                "[DefaultValue]      SINGLE NOT NULL, " & _
                "Primary Key ([Stop], [Parameter]))"

        oConn.ExecuteNonQuery(sCmd)
    End Sub

    ''' <summary>
    ''' Same layout as the parameter table, but keyed by EntryRule instead of Stop.
    ''' </summary>
    Private Sub CreateEntryParametersTable(ByVal oConn As CADOConnection)
        Dim sCmd As String

        sCmd = "CREATE TABLE [" & msUniqueID & "_EntryParameters] " & _
                "([EntryRule]        TEXT(255) NOT NULL, " & _
                "[Parameter]         INT NOT NULL, " & _
                "[ParameterName]     TEXT(255) NOT NULL, " & _
                "[Optimize]          BIT NOT NULL, " & _
                "[MinValue]          SINGLE NOT NULL, " & _
                "[MaxValue]          SINGLE NOT NULL, " & _
                "[Increment]         SINGLE NOT NULL, " & _
                "[DefaultValue]      SINGLE NOT NULL, " & _
                "Primary Key ([EntryRule], [Parameter]))"

        oConn.ExecuteNonQuery(sCmd)
    End Sub

    ''' <summary>
    ''' Same layout again, keyed by ReEntryRule. Its columns must stay in step with the re-entry
    ''' checks in ValidateTables.
    ''' </summary>
    Private Sub CreateReEntryParametersTable(ByVal oConn As CADOConnection)
        Dim sCmd As String

        sCmd = "CREATE TABLE [" & msUniqueID & "_ReEntryParameters] " & _
                "([ReEntryRule]      TEXT(255) NOT NULL, " & _
                "[Parameter]         INT NOT NULL, " & _
                "[ParameterName]     TEXT(255) NOT NULL, " & _
                "[Optimize]          BIT NOT NULL, " & _
                "[MinValue]          SINGLE NOT NULL, " & _
                "[MaxValue]          SINGLE NOT NULL, " & _
                "[Increment]         SINGLE NOT NULL, " & _
                "[DefaultValue]      SINGLE NOT NULL, " & _
                "Primary Key ([ReEntryRule], [Parameter]))"

        oConn.ExecuteNonQuery(sCmd)
    End Sub
#End Region '  PROTECTED AND FRIEND SUBS, FUNCTIONS, AND PROPERTIES

End Class
