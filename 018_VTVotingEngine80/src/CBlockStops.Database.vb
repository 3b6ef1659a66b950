Option Strict Off
Option Explicit On

Imports VTBase80
Imports VTGraphs80
Imports VTLanguage80
Imports VTStops80
Imports VTSystems80
Imports VTUtility80
Imports VTEditor80

Partial Public Class CBlockStops
    Inherits CStrategyBlockBase
    Implements IDisposable
    Implements Runtime.Serialization.ISerializable

#Region "Event Support"

#End Region

#Region " VotingEngine "
    '********************************************************************************
    'Handles all the information relevant to the StopBlock
    '
    '
    '********************************************************************************

#End Region

#Region " Public enumerations & Structures "


#End Region

#Region " Private Member Variables "

    'NOTE: Any changes made to the database structure of the following variables may require
    'changes in the UpdateStops function to update the current database without disturbing
    'user information.
    '****************************************************************************************
    'Variables updated in 8.0.0.130
    '****************************************************************************************

#End Region

#Region " Public Member Variables "

#End Region

#Region "Methods for Database Calls"

    ''' <summary>
    ''' Returns True when an enabled stop was deleted, when orphan parameter rows were removed, or
    ''' when a stop's parameters had to be re-added. When bNewlyCreating is True, the entry and
    ''' re-entry tables are rebuilt and every stop is added from scratch.
    ''' </summary>
    Private Function UpdateStops(ByVal oConnection As CADOConnection, ByVal bNewlyCreating As Boolean) As Boolean
        '***************************************************************************************
        'Set the stop information in the database based on the AllStops collection
        '***************************************************************************************
        Dim sCmd As String
        Dim sStop As String
        Dim sStopType As String
        Dim bHasToReturn As Boolean
        Dim oReader As System.Data.Common.DbDataReader
        Dim oStopsTable As DataTable
        Dim oDataView As DataView
        Dim dvParameters As DataView
        Dim i As Int32
        Dim iIndex As Int32
        Dim oStop As CStopBase
        Dim sName As String
        Dim sMsg As String

        '*** Delete all stops not in the allstops collection
        If (bNewlyCreating = False) Then
            'NOTE: Changed back to a more performance intensive loop (8.0.0.92)
            oReader = oConnection.GetDataReader("SELECT [Stop], Enabled FROM [" & msUniqueID & "_Stops] ORDER BY Stop ASC")
            Do While oReader.Read
                sStop = oReader.GetString(0)
                If gcolAllStops.ContainsKey(sStop) Then
                    'Still exists - do nothing
                Else
                    ' The caller is told only when a deleted stop was enabled; disabled stops are
                    ' dropped without raising bHasToReturn.
                    If oReader.GetBoolean(1) = True Then
                        bHasToReturn = True
                    End If
                    'Remove From the database
                    modOTError.Log("Deleting stop: '" & sStop & "'")
                    sCmd = "DELETE * " _
                           & "FROM [" & msUniqueID & "_Stops] " _
                           & "WHERE [Stop]='" & VTUtility80.modDBUtils.SQLFixup(sStop) & "'"
                    oConnection.ExecuteNonQuery(sCmd)

                    sCmd = "DELETE * " _
                           & "FROM [" & msUniqueID & "_Parameters] " _
                           & "WHERE [Stop]='" & VTUtility80.modDBUtils.SQLFixup(sStop) & "'"
                    oConnection.ExecuteNonQuery(sCmd)
                End If
            Loop
            oReader.Close()
            oReader = Nothing
            ' This also removes parameter rows whose stop has no row in _Stops at all, not just
            ' those deleted above. Any rows removed here raise bHasToReturn.
            sCmd = "DELETE " _
                   & "FROM [" & msUniqueID & "_Parameters] " _
                   & "WHERE [Stop] NOT IN (SELECT [Stop] FROM [" & msUniqueID & "_Stops])"
            If oConnection.ExecuteNonQuery(sCmd) > 0 Then
                bHasToReturn = True
            End If
        Else
            AddRulesToTables(oConnection)
        End If

        'Now we need to insert new stops into the VT_Stops table so that they will be loaded into
        'the stopblock for plotting, etc.
        'First we need to update the stops in the objects that are already in the table
        'and load them into an SortedList so that we don't try to re-add them
        'Get a list of all the stop names from the database
        oStopsTable = oConnection.GetDataTable("SELECT * " _
                             & "FROM [" & msUniqueID & "_Stops] " _
                             & "ORDER BY Stop ASC", _
                             msUniqueID & "_Stops")
        oDataView = New DataView(oStopsTable)
        ' DataView.Find searches the Sort column, so this Sort must stay on "Stop" for the lookup
        ' below to work.
        oDataView.Sort = "Stop"
        oDataView.RowStateFilter = DataViewRowState.CurrentRows
        dvParameters = oConnection.GetDataView("SELECT * " _
                                               & "FROM [" & msUniqueID & "_Parameters] " _
                                               & "ORDER BY Stop ASC", _
                                               msUniqueID & "_Parameters")

        'Update each one of the available stops in the database
        'Scroll through the list of objects that are in the database
        If bNewlyCreating = False Then
            For i = 0 To oStopsTable.Rows.Count - 1
                sName = oStopsTable.Rows(i).Item("Stop")

                ' The deletion pass above removed every row whose name is not in gcolAllStops, so
                ' this lookup finds a type for every remaining row.
                sStopType = gcolAllStops(sName)

                oStop = CreateStopObject(sStopType)

                dvParameters.RowFilter = "Stop='" & VTUtility80.modDBUtils.SQLFixup(sName) & "'"
                ' Only compiled stops are checked. A count mismatch rewrites every parameter row
                ' for the stop from the stop object's own values, so any ranges the user edited
                ' for that stop are lost. For example, 2 rows in the table against 3 declared
                ' means 2 rows are deleted and 3 inserted.
                If (dvParameters.Count <> oStop.NumParameters) AndAlso oStop.Compiled = True Then
                    bHasToReturn = True
                    sMsg = TL("Mismatch between number of parameters (%1) in table, and in the stop (%2). Re-adding parameters for: %3", dvParameters.Count, oStop.NumParameters, sName)
                    modOTError.Log(sMsg)

                    AddStopParametersToTable(oConnection, oStop, sName)
                End If

                oStop.Dispose()
            Next
        End If

        'Scroll through the list of all stops not listed in the database and add them
        For i = 0 To gcolAllStops.Count - 1
            'Now get the next available stop to be added
            sName = gcolAllStops.GetKey(i)
            sStopType = gcolAllStops.GetByIndex(i)

            oStop = CreateStopObject(sStopType)

            If (bNewlyCreating) Then
                ' On creation only "Fixed Loss Stop" and "Eights Stop" start enabled, matched
                ' without regard to case. Every other stop starts disabled.
                Dim bEnable As Boolean = bNewlyCreating And _
                    (StrComp(oStop.Name, "Fixed Loss Stop", CompareMethod.Text) = 0 Or StrComp(oStop.Name, "Eights Stop", CompareMethod.Text) = 0)

                AddStopToTable(oConnection, oStop, bEnable)
                AddStopParametersToTable(oConnection, oStop, oStop.Name)

            Else
                iIndex = oDataView.Find(sName)
                If iIndex < 0 Then
                    'It is not in the list so this must be a new stop
                    AddStopToTable(oConnection, oStop, bNewlyCreating)
                    AddStopParametersToTable(oConnection, oStop, oStop.Name)

                    'Don't need to do anything with this stop since it is disabled by default

                End If
            End If

            oStop.Dispose()
        Next i

        oStopsTable.Clear()
        oStopsTable.Dispose()
        oStopsTable = Nothing

        oDataView.Dispose()
        oDataView = Nothing

        dvParameters.Dispose()
        dvParameters = Nothing

        Return bHasToReturn

    End Function

    ''' <summary>
    ''' Deleting first keeps one row per stop name, so calling this twice for the same stop replaces
    ''' the row. Optimize always starts at 0, and Unit and EntryCalcOption are stored as their
    ''' integer enum values.
    ''' </summary>
    Private Sub AddStopToTable(ByVal oConnection As CADOConnection, ByVal oStop As CStopBase, ByVal bEnable As Boolean)
        '*******************************************************************************************
        'For a newly added stop, add the information into the table
        '*******************************************************************************************
        Dim sCmd As String

        sCmd = "DELETE FROM [" & msUniqueID & "_Stops] WHERE [Stop]='" & VTUtility80.modDBUtils.SQLFixup(oStop.Name) & "'"
        oConnection.ExecuteNonQuery(sCmd)

        sCmd = "INSERT INTO [" & msUniqueID & "_Stops] ([Stop], [Enabled], [Optimize], [Unit], [EntryCalcOption]) " & _
                "VALUES ('" & VTUtility80.modDBUtils.SQLFixup(oStop.Name) & "', " & CStr(IIf(bEnable, "1", "0")) & ", 0, " & CInt(oStop.Unit).ToString & ", " & CInt(oStop.EntryCalcOption).ToString & ")"

        oConnection.ExecuteNonQuery(sCmd)
    End Sub

    ''' <summary>
    ''' Runs only when the strategy is first created, and each call clears its table before
    ''' inserting.
    ''' </summary>
    Private Sub AddRulesToTables(ByVal oConnection As CADOConnection)
        AddEntryRulesToTables(oConnection)
        AddReEntryRulesToTables(oConnection)
    End Sub

    Private Sub AddEntryRulesToTables(ByVal oConnection As CADOConnection)
        'This procedure will add the rules to the VT_EntryParameters table
        Dim i As Int32
        Dim sCmd As String
        Dim oRule As CIndicatorBase
        Dim sIndicator As String

        ' The entry rule is always the "Highest High Price" indicator, so gcolAllIndicators must
        ' hold that key. Parameters are numbered 0 and 1 for the time boundary, then 2 to N+1 for
        ' the rule's own, then N+2 for Time Limit. A rule with 2 parameters gives rows 0 to 4.
        sIndicator = gcolAllIndicators("Highest High Price")
        oRule = CreateIndicatorObject(sIndicator)

        'Entry Rule (Time Boundary)
        'Delete a few records just in case they are there
        sCmd = "DELETE * FROM [" & msUniqueID & "_EntryParameters]"
        ' This clears every row in the table, not just a few, so the entry rule is rebuilt rather
        ' than merged.
        oConnection.ExecuteNonQuery(sCmd)

        'First Parameter (Minutes After Open)
        sCmd = "INSERT INTO [" & msUniqueID & "_EntryParameters] ([EntryRule], [Parameter], [ParameterName], " & _
                    "[Optimize], [MinValue], [MaxValue], [Increment], [DefaultValue]) " & _
                "VALUES ('" & VTUtility80.modDBUtils.SQLFixup("TimeBoundary") & "', " & CStr(0) & ", '" & VTUtility80.modDBUtils.SQLFixup("Minutes After Open") & "', " & CStr(False) & ", " & VTUtility80.modDBUtils.NumericToUS(0) & ", " & VTUtility80.modDBUtils.NumericToUS(90) & ", " & VTUtility80.modDBUtils.NumericToUS(10) & ", " & VTUtility80.modDBUtils.NumericToUS(0) & ")"
        oConnection.ExecuteNonQuery(sCmd)


        'Second Parameter (Minutes Before Close)
        sCmd = "INSERT INTO [" & msUniqueID & "_EntryParameters] ([EntryRule], [Parameter], [ParameterName], " & _
                        "[Optimize], [MinValue], [MaxValue], [Increment], [DefaultValue]) " & _
                    "VALUES ('" & VTUtility80.modDBUtils.SQLFixup("TimeBoundary") & "', " & CStr(1) & ", '" & VTUtility80.modDBUtils.SQLFixup("Minutes Before Close") & "', " & CStr(False) & ", " & VTUtility80.modDBUtils.NumericToUS(0) & ", " & VTUtility80.modDBUtils.NumericToUS(90) & ", " & VTUtility80.modDBUtils.NumericToUS(10) & ", " & VTUtility80.modDBUtils.NumericToUS(0) & ")"
        oConnection.ExecuteNonQuery(sCmd)

        'The rule's own parameters start after the two time boundary parameters
        For i = 0 To oRule.NumParameters - 1
            'This adds the parameters for the rules into the data store without locking up the
            'the user interface.
            sCmd = "INSERT INTO [" & msUniqueID & "_EntryParameters] ([EntryRule], [Parameter], [ParameterName], " & _
                        "[Optimize], [MinValue], [MaxValue], [Increment], [DefaultValue]) " & _
                    "VALUES ('" & VTUtility80.modDBUtils.SQLFixup(oRule.Name) & "', " & CStr(i + 2) & ", '" & VTUtility80.modDBUtils.SQLFixup(oRule.ParameterName(i)) & "', " & CStr(oRule.ParameterOptimized(i)) & ", " & VTUtility80.modDBUtils.NumericToUS(oRule.ParameterMinValue(i)) & ", " & VTUtility80.modDBUtils.NumericToUS(oRule.ParameterMaxValue(i)) & ", " & VTUtility80.modDBUtils.NumericToUS(oRule.ParameterIncrementValue(i)) & ", " & VTUtility80.modDBUtils.NumericToUS(oRule.ParameterFixedValue(i)) & ")"
            oConnection.ExecuteNonQuery(sCmd)
        Next i

        'Now add the next parameter which is time limit parameter
        sCmd = "INSERT INTO [" & msUniqueID & "_EntryParameters] ([EntryRule], [Parameter], [ParameterName], " & _
                   "[Optimize], [MinValue], [MaxValue], [Increment], [DefaultValue]) " & _
                "VALUES ('" & VTUtility80.modDBUtils.SQLFixup(oRule.Name) & "', " & CStr(i + 2) & ", '" & VTUtility80.modDBUtils.SQLFixup("Time Limit") & "', " & CStr(False) & ", " & VTUtility80.modDBUtils.NumericToUS(0) & ", " & VTUtility80.modDBUtils.NumericToUS(5) & ", " & VTUtility80.modDBUtils.NumericToUS(1) & ", " & VTUtility80.modDBUtils.NumericToUS(5) & ")"
        oConnection.ExecuteNonQuery(sCmd)

    End Sub

    Private Sub AddReEntryRulesToTables(ByVal oConnection As CADOConnection)
        Dim sCmd As String
        'RE-ENTRY RULE
        sCmd = "DELETE * FROM [" & msUniqueID & "_ReEntryParameters]"
        ' Clears the whole re-entry table before the three fixed parameters are inserted.
        oConnection.ExecuteNonQuery(sCmd)

        'This inserts the entry execution parameters
        'First Parameter (N-TIMES)
        sCmd = "INSERT INTO [" & msUniqueID & "_ReEntryParameters] ([ReEntryRule], [Parameter], [ParameterName], " & _
                     "[Optimize], [MinValue], [MaxValue], [Increment], [DefaultValue]) " & _
                 "VALUES ('" & VTUtility80.modDBUtils.SQLFixup("ReEntry") & "', " & CStr(0) & ", '" & VTUtility80.modDBUtils.SQLFixup("N-Times") & "', " & CStr(False) & ", " & VTUtility80.modDBUtils.NumericToUS(0) & ", " & VTUtility80.modDBUtils.NumericToUS(3) & ", " & VTUtility80.modDBUtils.NumericToUS(1) & ", " & VTUtility80.modDBUtils.NumericToUS(1) & ")"
        oConnection.ExecuteNonQuery(sCmd)

        'Second Parameter (Max Losses)
        sCmd = "INSERT INTO [" & msUniqueID & "_ReEntryParameters] ([ReEntryRule], [Parameter], [ParameterName], " & _
                       "[Optimize], [MinValue], [MaxValue], [Increment], [DefaultValue]) " & _
                   "VALUES ('" & VTUtility80.modDBUtils.SQLFixup("ReEntry") & "', " & CStr(1) & ", '" & VTUtility80.modDBUtils.SQLFixup("Max Loss") & "', " & CStr(False) & ", " & VTUtility80.modDBUtils.NumericToUS(1) & ", " & VTUtility80.modDBUtils.NumericToUS(5) & ", " & VTUtility80.modDBUtils.NumericToUS(1) & ", " & VTUtility80.modDBUtils.NumericToUS(1) & ")"
        oConnection.ExecuteNonQuery(sCmd)

        'Third Parameter (Time Limit)
        sCmd = "INSERT INTO [" & msUniqueID & "_ReEntryParameters] ([ReEntryRule], [Parameter], [ParameterName], " & _
                     "[Optimize], [MinValue], [MaxValue], [Increment], [DefaultValue]) " & _
                 "VALUES ('" & VTUtility80.modDBUtils.SQLFixup("ReEntry") & "', " & CStr(2) & ", '" & VTUtility80.modDBUtils.SQLFixup("Time Limit") & "', " & CStr(False) & ", " & VTUtility80.modDBUtils.NumericToUS(0) & ", " & VTUtility80.modDBUtils.NumericToUS(5) & ", " & VTUtility80.modDBUtils.NumericToUS(1) & ", " & VTUtility80.modDBUtils.NumericToUS(0) & ")"
        oConnection.ExecuteNonQuery(sCmd)

    End Sub

    ''' <summary>
    ''' Existing rows for sName are removed first, so the stop's parameters are replaced rather than
    ''' appended. Parameters are numbered from 0 in the order the stop declares them.
    ''' </summary>
    Private Sub AddStopParametersToTable(ByVal oConnection As CADOConnection, ByVal oStop As CStopBase, ByVal sName As String)
        '*******************************************************************************************
        'For a newly added stop, add the parameters into the table
        '*******************************************************************************************
        Dim sCmd As String
        Dim i As Int32

        sCmd = "DELETE FROM [" & msUniqueID & "_Parameters] WHERE [Stop]='" & VTUtility80.modDBUtils.SQLFixup(sName) & "'"
        oConnection.ExecuteNonQuery(sCmd)


        For i = 0 To oStop.NumParameters - 1
            sCmd = "INSERT INTO [" & msUniqueID & "_Parameters] ([Stop], [Parameter], [ParameterName], " & _
                        "[Optimize], [MinValue], [MaxValue], [Increment], [DefaultValue]) " & _
                    "VALUES ('" & VTUtility80.modDBUtils.SQLFixup(sName) & "', " & CStr(i) & ", '" & VTUtility80.modDBUtils.SQLFixup(oStop.ParameterName(i)) & "', " & CStr(oStop.ParameterOptimized(i)) & ", " & VTUtility80.modDBUtils.NumericToUS(oStop.ParameterMinValue(i)) & ", " & VTUtility80.modDBUtils.NumericToUS(oStop.ParameterMaxValue(i)) & ", " & VTUtility80.modDBUtils.NumericToUS(oStop.ParameterIncrementValue(i)) & ", " & VTUtility80.modDBUtils.NumericToUS(oStop.ParameterFixedValue(i)) & ")"
            oConnection.ExecuteNonQuery(sCmd)
        Next i
    End Sub

    Private Sub LoadStops(ByVal oConnection As CADOConnection)
        '8.0.0.121=Use new filter when populating rules.Rows 
        mdtStops = oConnection.GetDataTable("SELECT * " _
                                            & "FROM [" & msUniqueID & "_Stops] " _
                                            & "ORDER BY Stop ASC", _
                                             msUniqueID & "_Stops")

        ' Rows are ordered by Stop and then Parameter because InitStopParameters maps row j to
        ' parameter j by position. Without this order, values land on the wrong parameter.
        mdtParameters = oConnection.GetDataTable("SELECT * " _
                                                 & "FROM [" & msUniqueID & "_Parameters] " _
                                                 & "ORDER BY Stop ASC, Parameter ASC", _
                                                 msUniqueID & "_Parameters")

        mdsData = VTUtility80.CADOConnection.ConnectTables("Parameters", mdtStops, "Stop", mdtParameters, "Stop")

        '8.0.0.121=Use new filter when populating rules.Rows 
        mdtEntryParameters = oConnection.GetDataTable("SELECT * " _
                                                      & "FROM [" & msUniqueID & "_EntryParameters] " _
                                                      & "ORDER BY Parameter ASC", _
                                                      msUniqueID & "_EntryParameters")

        '8.0.0.121=Use new filter when populating rules.Rows 
        mdtReEntryParameters = oConnection.GetDataTable("SELECT * " & _
                                                        "FROM [" & msUniqueID & "_ReEntryParameters] " & _
                                                        "ORDER BY ReEntryRule ASC, Parameter ASC", _
                                                        msUniqueID & "_ReEntryParameters")

    End Sub

    ''' <summary>
    ''' Stop objects from a previous call are disposed before the list is rebuilt. The branch taken
    ''' depends on mtExitExecution, so exit execution must already be loaded.
    ''' </summary>
    Private Sub InitStops()
        '*************************************************************************************************
        'This routine stores the information from the Stops table into the array of
        'parameters for the voting engine (stored in mcolStops SortedList).
        '*************************************************************************************************
        Dim i As Int32
        Dim oStop As CStopBase
        Dim tStopInfo As TypeStopInfo
        Dim sStopType As String
        Dim sStop As String

        'Cleanup previously existing entries first if any
        If Not (mcolStops Is Nothing) Then
            For Each tStopInfo In mcolStops.Values
                tStopInfo.oStop.Dispose()
            Next
        End If

        mbMechanicalExits = True

        If mtExitExecution.mnExecution <> enumExitExecution.enuMarketReversal Then
            'Loop through each stops in the table.
            mcolStops = New SortedList(mdtStops.Rows.Count + 2)
            For i = 0 To mdtStops.Rows.Count - 1
                If CBool(mdtStops.Rows(i).Item("Enabled")) Then

                    sStop = CStr(mdtStops.Rows(i).Item("Stop"))

                    ' Rows in the table whose stop is not in gcolAllStops are skipped instead of
                    ' failing.
                    If gcolAllStops.Contains(sStop) Then    '7.0.1.1=Don't load stops that are not in allstops
                        sStopType = CStr(gcolAllStops.Item(sStop))
                        InitStop(mdtStops.Rows(i), sStopType, oStop, tStopInfo)
                        ' SortedList.Add throws ArgumentException on a duplicate key, so two rows
                        ' whose stops share a Name fail here.
                        mcolStops.Add(oStop.Name, tStopInfo)
                        If TypeOf oStop Is CStops_NextPivotPoint Then mbMechanicalExits = False
                    End If
                End If
            Next i
            ' Only enabled rows reach mcolStops, so this key is present only when the Reversing
            ' Signals row is enabled.
            mbReversingSignals = CType(mcolStops.Item("Reversing Signals"), TypeStopInfo).bEnabled
        Else
            ' In market reversal mode the table is ignored and only Next Pivot Point is loaded, in
            ' price units, exiting at the next open on the close price.
            mcolStops = New SortedList(2)
            sStop = "Next Pivot Point"
            If gcolAllStops.Contains(sStop) Then    '7.0.1.1=Don't load stops that are not in allstops
                sStopType = CStr(gcolAllStops.Item(sStop))
                oStop = CreateStopObject(sStopType)
                oStop.Unit = enuPriceUnit.ptPriceUnits
                oStop.EntryCalcOption = INSStops.enuEntryCalcOptions.ptCalcExitNextOpen
                oStop.UseClosePrice = True
                tStopInfo = New TypeStopInfo(oStop)
                tStopInfo.bEnabled = True
                tStopInfo.bOptimize = False
                mcolStops.Add(oStop.Name, tStopInfo)
                mbMechanicalExits = False
            End If
            ' Market reversal always exits on reversal, whatever the table holds.
            mbReversingSignals = True
        End If


    End Sub

    ''' <summary>
    ''' oRows must hold at least NumParameters rows in Parameter order. Extra rows are ignored, and
    ''' fewer rows throw IndexOutOfRangeException. With zero parameters the arrays are empty and
    ''' nothing is read. afOptParam is sized here but not filled.
    ''' </summary>
    Private Sub InitStopParameters(ByRef oStopInfo As TypeStopInfo, ByVal oRows() As DataRow)
        '*****************************************************************************************
        'Load the parameter ranges into the binary parameter structure for each stop.
        '*****************************************************************************************
        Dim j As Int32
        Dim iNumParam As Int32

        iNumParam = oStopInfo.oStop.NumParameters

        ReDim oStopInfo.abOptimize(iNumParam - 1)
        ReDim oStopInfo.afDefParam(iNumParam - 1)
        ReDim oStopInfo.afOptParam(iNumParam - 1)
        ReDim oStopInfo.afMinParam(iNumParam - 1)
        ReDim oStopInfo.afMaxParam(iNumParam - 1)
        ReDim oStopInfo.afIncParam(iNumParam - 1)


        For j = 0 To iNumParam - 1

            oStopInfo.abOptimize(j) = CBool(oRows(j).Item("Optimize"))
            oStopInfo.afDefParam(j) = CSng(oRows(j).Item("DefaultValue"))
            oStopInfo.afMinParam(j) = CSng(oRows(j).Item("MinValue"))
            oStopInfo.afMaxParam(j) = CSng(oRows(j).Item("MaxValue"))
            oStopInfo.afIncParam(j) = CSng(oRows(j).Item("Increment"))

        Next j

    End Sub

    Private Sub InitEntryExecution(ByVal oIni As CIni)
        '*********************************************************************************************
        'Set the parameters for the rule based on the parameter table and the current settings.
        'NOTE: The optimization information is updated in the procedure UpdateStopParameters()
        '*********************************************************************************************
        Dim j As Int32
        Dim iOptimizeBy As enuCalculationType

        iOptimizeBy = CType(oIni.LoadData("General", "OptimizeBy", CInt(enuCalculationType.ptMaxProfit)), enuCalculationType)
        mtEntryExecution.mnExecution = CType(oIni.LoadData("Execution", "EntryExecution", CInt(enumEntryExecution.enuStopMarketDisabled)), enumEntryExecution)
        'For backwards compatibility
        If mtEntryExecution.mnExecution = enumEntryExecution.enuStopMarketDisabled Then mtEntryExecution.mnExecution = enumEntryExecution.enuMarketOnClose
        ' Falls back to the General OptimizeBy setting, which itself defaults to max profit.
        mtEntryExecution.mnOptimizeBy = CType(oIni.LoadData("Execution", "OptimizeEntryBy", CInt(iOptimizeBy)), enuCalculationType)
        mtEntryExecution.mnEnterTrades = CType(oIni.LoadData("Execution", "EnterTrades", CInt(enumEnterTrades.enuBoth)), enumEnterTrades)
        mtEntryExecution.msName = "Entry_" & mtEntryExecution.mnExecution.ToString & "_" & mtEntryExecution.mnEnterTrades.ToString

        mtEntryExecution.mnNumParam = mdtEntryParameters.Rows.Count
        ' The count drops by two, but the loop below still reads from row 0 in Parameter order.
        ' With 5 rows, only rows 0 to 2 are loaded and the last two rows are left out.
        If mtEntryExecution.mnExecution = enumEntryExecution.enuMarketOnOpen Or _
           mtEntryExecution.mnExecution = enumEntryExecution.enuMarketOnClose Then
            mtEntryExecution.mnNumParam = mtEntryExecution.mnNumParam - 2
        End If
        mtEntryExecution.bOptimize = False
        mtEntryExecution.bEnabled = True

        ReDim mtEntryExecution.abOptimize(mtEntryExecution.mnNumParam - 1)
        ReDim mtEntryExecution.afDefParam(mtEntryExecution.mnNumParam - 1)
        ReDim mtEntryExecution.afOptParam(mtEntryExecution.mnNumParam - 1)
        ReDim mtEntryExecution.afMinParam(mtEntryExecution.mnNumParam - 1)
        ReDim mtEntryExecution.afMaxParam(mtEntryExecution.mnNumParam - 1)
        ReDim mtEntryExecution.afIncParam(mtEntryExecution.mnNumParam - 1)

        For j = 0 To mtEntryExecution.mnNumParam - 1
            mtEntryExecution.abOptimize(j) = CBool(mdtEntryParameters.Rows(j).Item("Optimize"))
            ' The rule counts as optimized if any one of its parameters is.
            mtEntryExecution.bOptimize = mtEntryExecution.bOptimize OrElse mtEntryExecution.abOptimize(j)
            mtEntryExecution.afDefParam(j) = CSng(mdtEntryParameters.Rows(j).Item("DefaultValue"))
            mtEntryExecution.afMinParam(j) = CSng(mdtEntryParameters.Rows(j).Item("MinValue"))
            mtEntryExecution.afMaxParam(j) = CSng(mdtEntryParameters.Rows(j).Item("MaxValue"))
            mtEntryExecution.afIncParam(j) = CSng(mdtEntryParameters.Rows(j).Item("Increment"))
            ' Each optimized value starts at its default.
            mtEntryExecution.afOptParam(j) = mtEntryExecution.afDefParam(j)
        Next
    End Sub

    ''' <summary>
    ''' With no stored setting, exit execution defaults to market reversal, which makes InitStops
    ''' load only Next Pivot Point.
    ''' </summary>
    Private Sub InitExitExecution(ByVal oIni As CIni)
        '*********************************************************************************************
        'Set the parameters for the rule based on the parameter table and the current settings.
        'NOTE: The optimization information is updated in the procedure UpdateStopParameters()
        '*********************************************************************************************
        mtExitExecution.mnExecution = CType(oIni.LoadData("Execution", "ExitExecution", CInt(enumExitExecution.enuMarketReversal)), enumExitExecution)
        mtExitExecution.mnOptimizeBy = CType(oIni.LoadData("General", "OptimizeBy", CInt(enuCalculationType.ptMaxProfit)), enuCalculationType)
        mtExitExecution.msName = "Exit_" & mtExitExecution.mnExecution.ToString
    End Sub

#End Region

End Class
