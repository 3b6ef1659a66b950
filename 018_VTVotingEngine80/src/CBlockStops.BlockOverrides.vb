Imports System.Runtime.Serialization
Imports VTBase80

Imports VTIndicators80
Imports VTGraphs80
Imports VTUtility80
Imports dao

#Region "VT Change Log"
#Region "VT 8.0 Change Log"
'------------------------------------------
'VT - 050405
'SetTimeFrames - Replaced code that initializes the timeframes collection
'to use a period object as the key. Removed obsolete code that didn't set the Positions array.
'Corrected the setting of the Optimize and UseClosePrice flags and the Unit value.

'VT - 071205
'GetParameterList - replaced use of shared collection containing stop objects with code that
'instantiated objects for this specific case.  Removed place-holder code that was never executed.

'SetParameters - Corrected the retrieval of parameter values.
'Removed place-holder code that was never executed. Replaced obsolete parameter validation
'code with a function that validates the parameters.
'The Unit value wasn't getting validated against its data type,
'so I removed the step that retrieved the unit value from the data row and added code that
'converts the List value to a valid unit value.  I also extended the code that sets the unit
'so that it sets the value for every stop after it deletes and re-adds a stop.
'Replaced the code that determines if the passed collection contains only new stops with code
'that does a set comparison between the existing stops and the newly supplied stops.
'VT - 050713
'SaveSettings - Modified the code that saves the Stops tab items. It now saves each stop and the parameters
'under a node for that stop. This node is saved underneath a folder titled Stops. It must be saved as two-part
'names because that is the only way to have a stop number that isn't an integer. However for the top level of the 
'branch, with the nested folder maintained by an ID number, the branch can be saved with a one-part name,
'as the branch does not have a .

'VT - 120613
'Added support for the Orders object in the Analyze, Plot, and GetCurrentStops functions.

'VT - 022414
'Overrode MechanicalExits to check for the hold forever stop.

'VT - 090214
'Added support for the BlockType property.

#End Region  'VT 8.0 Change Log
#End Region  'VT Change Log

Partial Public Class CBlockStops
    Inherits CStrategyBlockBase
    Implements ISerializable
    Implements IDisposable

    'VT - 04.05.2005 Replaced use of stop definitions with stop objects.


    Public Overrides Sub SetTimeFrames(ByVal nNumPCs As Short, _
                                      ByRef anPeriodicity() As enuPeriodicity, _
                                      ByRef anCompression() As Short)
        '*****************************************************************************************************************
        'PURPOSE: Only one timeframe is really necessary for this block. 
        '         That is why in the Analyze function only the first element is used
        'PARAMETERS: nNumPCs - number of periodicity/compression pairs to add
        '            anPeriodicity() - array containing the periodicities added
        '            anCompression() - array containing the compressions added
        'RETURNS:    Nothing
        'MODIFIED:  VT - 06/29/03
        '***************************************************************************************************************
        Dim nIndex As Integer
        Dim oPeriod As CPeriod
        Dim sMsg As String = String.Empty

        Try

            ' The collection is rebuilt on every call and keyed and ordered by CPeriod through its
            ' comparer; nNumPCs = 0 leaves it empty.
            mcolTimeframes = New SortedList(New CPeriod, nNumPCs)

            'Set up a timeframe for each of the Trade Periods.
            For nIndex = 0 To nNumPCs - 1
                ' Both arrays must have at least nNumPCs elements. A repeated
                ' periodicity/compression pair makes SortedList.Add throw.
                oPeriod = New CPeriod(CType(anPeriodicity.GetValue(nIndex), enuPeriodicity), CShort(anCompression.GetValue(nIndex)))
                mcolTimeframes.Add(oPeriod, oPeriod)
            Next

        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sMsg)
            ' The When filter decides whether this handler runs; if it returns False the exception
            ' goes on to the caller. sMsg is appended to the log as the native stack text.
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sMsg, False)
        End Try

    End Sub

    Public Overrides Sub GetParameterList(ByVal colList As SortedList)
        '***************************************************************************
        'PURPOSE: Return a collection of the stops this block uses, and for each one a collection of
        '           the parameters and the corresponding price unit. The collection is accessed 
        '           by the parameter name and has a collection of the parameter type values.
        'PARAMETERS: colList - collection of parameter names
        'RETURNS:   Collection is passed byRef
        'MODIFIED: VT - 04.05.2005 Replaced use of stop definitions with stop objects.
        '               VT - 04/20/2005 Correctly adds the optimized parameters to the collection.
        '***************************************************************************
        Dim colParams As SortedList
        Dim colParam As SortedList
        Dim nIndex As Integer
        Dim nRow As Integer
        Dim drFields() As DataRow
        Dim sKey As String
        Dim sMsg As String = String.Empty

        Try

            'Loop through each of the stop parameters and build a parameter list for that stop. (a sorted list)
            'Add the paramter list to a master list under the key of the parameter name, for this parameter. (a sorted list)
            'Add the master list(colParam, containing the name and value lists, for each parameter) to the 
            'collection passed back to the dialog and keyed by the stop name.
            For nRow = 0 To mdtStops.Rows.Count - 1
                ' The "Stop" column is the key into gcolAllStops; rows whose key is not there are
                ' left out of the list.
                sKey = CStr(mdtStops.Rows(nRow).Item("Stop"))
                'VT - 071225 - Changed code to use the stops collection definition
                'instead of the array of stops
                If gcolAllStops.Contains(sKey) Then
                    'create a new parameter collection for this stop
                    colParam = New SortedList
                    'initialize the parameters collection to contain the enabled,
                    'optimized, UseClosePrice, and Unit parameters
                    colParam.Add("Enabled", enuFieldType.enuBoolean)
                    colParam.Add("Optimize", enuFieldType.enuBoolean)
                    colParam.Add("UseClosePrice", enuFieldType.enuBoolean)
                    ' Unit is offered as a long and converted back to a price unit in
                    ' SetParameters.
                    colParam.Add("Unit", enuFieldType.enuLong)
                    'Find all the parameters data row objects for this stop
                    drFields = mdtStops.Rows(nRow).GetChildRows("Parameters")
                    'Now for each parameter row in the parameter table get the name of the parameter,
                    'and add that name to the parameter list.
                    'The parameter list just contains the name and a collection of the parameter properties
                    'The collection has the parameter name as its key, and the parameter properties handle
                    'is the value
                    For nIndex = 0 To drFields.Length - 1
                        ' A new list is made for each parameter so that no two parameters share
                        ' one properties list.
                        colParams = New SortedList
                        colParams.Add("Default", enuFieldType.enuDouble)
                        colParams.Add("Min", enuFieldType.enuDouble)
                        colParams.Add("Max", enuFieldType.enuDouble)
                        colParams.Add("Increment", enuFieldType.enuDouble)
                        colParams.Add("Optimized", enuFieldType.enuBoolean)
                        'Add colParams to colParam
                        If colParam.Contains(CStr(drFields(nIndex).Item("ParameterName"))) = False Then
                            colParam.Add(CStr(drFields(nIndex).Item("ParameterName")), colParams)
                        End If
                    Next nIndex
                    'Add colParam to colList
                    colList.Add(sKey, colParam)
                End If
            Next nRow


        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sMsg)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sMsg, False)
        End Try
    End Sub

    Public Overrides Sub SetParameters(ByVal colList As SortedList)
        '****************************************************************************************************************
        'PURPOSE: Set the parameter values according to the value passed in and updates the data table with the latest values
        'PARAMETER:  colList - collection of parameters
        'RETURNS:   Nothing
        'MODIFIED: VT - 04.05.2005 Replaced use of stop definitions with stop objects.
        '               VT - 04.27.2005 Added setting optimize flag
        '               VT - 02162012 Modified to compare SortedLists instead of arrays
        '***************************************************************************************************************
        Dim dtData As DataTable
        Dim drFields() As DataRow
        Dim bEnabled As Boolean
        Dim bOldEnabled As Boolean
        Dim colParams As SortedList
        Dim colParam As SortedList
        Dim nIndex As Integer
        Dim nRow As Integer
        Dim sKey As String
        Dim oStop As CStopBase
        Dim tStop As TypeStopInfo
        Dim sStopName As String = String.Empty
        Dim sMsg As String = String.Empty


        dtData = mdtStops
        ' Without a stops table there is nothing to update, and the settings date and cache are
        ' left unchanged.
        If dtData Is Nothing Then Exit Sub

        Try


            'For each stop check if the Enabled flag was swithced, and if so,
            'add or remove the stop to colStops
            'Create a stop and add it to the collection of stops.  
            'Put all the parameters generated above into the collection of stops. (colstops)
            For nRow = 0 To dtData.Rows.Count - 1
                sKey = CStr(dtData.Rows(nRow).Item("Stop"))
                'VT - 071225 - Changed code to use the stops collection definition
                'instead of the array of stops
                If gcolAllStops.Contains(sKey) And colList.Contains(sKey) Then
                    colParams = colList.Item(sKey)
                    If colParams.Contains("Enabled") Then
                        bEnabled = CBool(colParams.Item("Enabled"))
                        ' The row's Enabled flag is written even when it did not change.
                        dtData.Rows(nRow).Item("Enabled") = bEnabled
                        'VT - 04.05.2005
                        If bEnabled And Not mcolStops.Contains(sKey) Then
                            ' gcolAllStops maps the key to the stop name passed to InitStop.
                            sStopName = CStr(gcolAllStops.Item(sKey))
                            InitStop(dtData.Rows(nRow), sStopName, oStop, tStop)
                            tStop.bEnabled = True
                            'VT - 04.05.05 Replaced StopType with Stop object.
                            mcolStops.Add(sKey, tStop)

                        ElseIf Not bEnabled And mcolStops.Contains(sKey) Then
                            ' A stop disabled here is removed before the parameter step, so its
                            ' other values in colList are not applied.
                            mcolStops.Remove(sKey)
                        End If
                    End If

                    If mcolStops.Contains(sKey) Then
                        'VT - 04.05.05 Replaced StopType with Stop object.
                        tStop = mcolStops.Item(sKey)
                        oStop = tStop.oStop
                        ' The child rows are indexed by the stop's own parameter index, so the
                        ' "Parameters" rows must be in the same order as the stop's parameters and
                        ' number at least NumParameters; otherwise the wrong row is written or the
                        ' index throws.
                        drFields = dtData.Rows(nRow).GetChildRows("Parameters")
                        For nIndex = 0 To oStop.NumParameters - 1
                            'VT - 071127
                            If oStop.ParameterType(nIndex) <> enuParamType.enuBoolean And _
                                oStop.ParameterType(nIndex) <> enuParamType.enuEnum Then
                                If colParams.Contains(oStop.ParameterName(nIndex)) Then
                                    colParam = colParams.Item(oStop.ParameterName(nIndex))
                                    ' Each field is optional; a missing key leaves both the stop
                                    ' value and the table value unchanged.
                                    If colParam.Contains("Default") Then
                                        tStop.afDefParam(nIndex) = CSng(colParam.Item("Default"))
                                        drFields(nIndex).Item("DefaultValue") = tStop.afDefParam(nIndex)
                                    End If
                                    If colParam.Contains("Min") Then
                                        tStop.afMinParam(nIndex) = CSng(colParam.Item("Min"))
                                        drFields(nIndex).Item("MinValue") = tStop.afMinParam(nIndex)
                                    End If
                                    If colParam.Contains("Max") Then
                                        tStop.afMaxParam(nIndex) = CSng(colParam.Item("Max"))
                                        drFields(nIndex).Item("MaxValue") = tStop.afMaxParam(nIndex)
                                    End If
                                    If colParam.Contains("Increment") Then
                                        tStop.afIncParam(nIndex) = CSng(colParam.Item("Increment"))
                                        drFields(nIndex).Item("Increment") = tStop.afIncParam(nIndex)
                                    End If
                                    If colParam.Contains("Optimized") Then
                                        tStop.abOptimize(nIndex) = CBool(colParam.Item("Optimized"))
                                        drFields(nIndex).Item("Optimize") = tStop.abOptimize(nIndex)
                                    End If
                                End If
                            End If
                        Next nIndex

                        'VT - 04.27.2005
                        If colParams.Contains("Optimize") Then
                            tStop.bOptimize = CBool(colParams.Item("Optimize"))
                            dtData.Rows(nRow).Item("Optimize") = CBool(colParams.Item("Optimize"))
                            ' Removing and re-adding under the same key stores the updated tStop,
                            ' including the new bOptimize, back into mcolStops.
                            mcolStops.Remove(sKey)
                            mcolStops.Add(sKey, tStop)
                        End If
                        If colParams.Contains("UseClosePrice") Then
                            ' The table column for this flag is named ClosePrices, not
                            ' UseClosePrice.
                            tStop.oStop.UseClosePrice = CBool(colParams.Item("UseClosePrice"))
                            dtData.Rows(nRow).Item("ClosePrices") = CBool(colParams.Item("UseClosePrice"))
                        End If
                        If colParams.Contains("Unit") Then
                            ' The stop takes the value as a price unit, while the table stores it
                            ' as an Integer.
                            tStop.oStop.Unit = CType(colParams.Item("Unit"), enuPriceUnit)
                            dtData.Rows(nRow).Item("Unit") = CInt(colParams.Item("Unit"))
                        End If
                    End If
                End If
            Next nRow

            ' Runs after every successful pass, even when no value changed, so cached stop results
            ' are always thrown away.
            mdSettingsDate = Now
            ResetCachedStops()


        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sMsg)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sMsg, False)
        End Try

    End Sub

    Public Overrides Sub SetBlocks(ByVal sBaseStrategy As String, ByVal asBaseUniqueID() As String, ByVal asStrategy() As String, ByVal asUniqueID() As String, ByVal nIndex As Integer, ByVal bSaveSettings As Boolean)
        '******************************************************************************
        'PURPOSE:   Set the color-coding indicator settings using the strategy file passed in and
        '           then save the settings to the strategy opened by the user
        '           The option to save the settings is passed in this function.
        'PARAMS:    sBaseStrategy - name of the strategy to save-to at the end
        '               asBaseUniqueID - list of the block uniqueIDs within the above strategy
        '               asStrategy - list of strategies to read from
        '               asUniqueID - list of block uniqueIDs within the above strategies
        'RETURNS:   strategy file saved
        'MODIFIED: VT - 04.05.2005 Replaced use of stop definitions with stop objects.
        '           VT - 04.27.2005 Added loading the optimize flag.
        '******************************************************************************
        Dim oDB As CADOConnection
        Dim oIni As CIni
        Dim sStrategyPath As String
        Dim sSourceStrategy As String
        Dim sUniqueID As String
        Dim sSection As String
        Dim sMsg As String = String.Empty


        Try

            ' With no source list, settings are copied from the base strategy using the base block
            ' IDs at nIndex.
            If asStrategy Is Nothing Then
                sSourceStrategy = sBaseStrategy
                sUniqueID = asBaseUniqueID(nIndex)
            Else
                sSourceStrategy = asStrategy(nIndex)
                sUniqueID = asUniqueID(nIndex)
            End If

            'Open the database and print error message if it can't be opened
            sStrategyPath = AppPath() & "\Strategies\" & sSourceStrategy & ".ots"

            'open database
            oDB = New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";" & _
                                    "Jet OLEDB:Engine Type=5;" & _
                                    "Jet OLEDB:Compact Without Replica Repair=False;" & _
                                    "Jet OLEDB:Create System Database=False;" & _
                                    "Jet OLEDB:Database Locking Mode=1;" & _
                                    "Jet OLEDB:Don't Copy Locale on Compact=False;" & _
                                    "Jet OLEDB:Encrypt Database=False;" & _
                                    "Jet OLEDB:Global Bulk Transactions=1;" & _
                                    "Jet OLEDB:Global Partial Bulk Ops=2;" & _
                                    "Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;" & _
                                    "Jet OLEDB:System database=;Extended Properties=;" & _
                                    "Mode=Share Deny None;" & _
                                    "Persist Security Info=False;" & _
                                    "Data Source=" & sStrategyPath, _
                                    "")
            'Load the source code into the existing group of code items from the existing strategy
            'intialize the strategy id and pass that id to the code group
            Dim StrategyID As String = msUniqueID
            ' msUniqueID is switched to the source block's ID so LoadStops and the CIni section
            ' below read the source block, then set back before saving so the settings land under
            ' this block's own ID.
            msUniqueID = sUniqueID
            LoadStops(oDB)
            ' The connection is closed before the same file is opened again through CIni.
            oDB.Close()
            oDB.Dispose()
            'Load the source code info from the base strategy file
            oIni = New CIni(sStrategyPath, msUniqueID, "", Nothing)
            ApplySettings(oIni)
            oIni.Dispose()
            msUniqueID = StrategyID
            'Save the results of this loading process back to the base strategy file
            If bSaveSettings Then
                'Delete the settings only after all of the source code has been processed. 
                'Otherwise a unique code block could get deleted from one component and then applied on another component
                sStrategyPath = AppPath() & "\Strategies\" & sBaseStrategy & ".ots"

                ' Existing settings are deleted before saving so stop entries no longer in
                ' mcolStops do not stay in the base strategy file.
                DeleteSettings(sStrategyPath)
                SaveSettings(sStrategyPath, True)
            End If


        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sMsg)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sMsg, False)
        End Try

    End Sub

    Public Overrides Sub Analyze(ByVal oDP As CNSDPBase, _
                                  ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, _
                                  ByVal lStartRec As Integer, ByVal lNumRec As Integer, _
                                  ByVal bOptimize As Boolean, _
                                  ByRef tSettings As TypeAnalyzeSettings, _
                                  ByVal oSymbol As INSSymbol, _
                                  ByVal oResult As CVotingResultBase, _
                                  ByRef oSignals As CVotingSignalsBase)
        '*****************************************************************************************************************
        'PURPOSE:   Analyzes the stops according to the strategy passed in
        'PARAMS:    oDP - The historical data to plot.
        '           nPeriodicity - the Periodicity of the data object
        '           lStartRec - The record to start with in the arrays. This is always zero here.
        '           lNumRecs - The total number of records to cover.
        '           gtAnalyzeSettngs - The collection of optimization settings in the Analysis Options Dialog. 
        '           oSignals - A collection of Signal elements, accessed by Price Object ID.
        'RETURNS:   Number of signals
        'NOTES:     This code simply tracks the best combinations 
        'MODIFIED:  VT - 06/29/03 Removed code to support multiple Timeframes
        '           VT - 06/17/2003 Modified plot name to contain parameters and to contain up to 1 decimal place
        '           VT - 04/27/2005 Added code to look for optimize=false on the stop. The optimized values
        '                    are in the voting results. In this case this object should use the passed
        '                    values as is, no need to calculate new ones.
        '           VT - 12/06/2013 Added support for the Orders object.
        '**************************************************************************************************
        Dim oPeriod As CPeriod
        Dim sMsg As String = String.Empty

        Try

            'Get the signals for the strategy of the first timeframe
            'VT - 06/29/03 Removed code to support multiple Timeframes

            oPeriod = New CPeriod(nPeriodicity, nCompression)
            ' Only the timeframe passed in is analyzed; the timeframes set up by SetTimeFrames are
            ' not read here.
            AnalyzePC(oPeriod, oDP, lStartRec, lNumRec, oSymbol, oResult, oDP.ProfitData, bOptimize, tSettings, oSignals)

        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sMsg)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sMsg, False)
        End Try
    End Sub

    Public Overrides Sub Plot(ByVal sUniqueID As String, _
                                 ByVal sName As String, _
                                 ByVal oDP As CNSDPBase, _
                                 ByVal nPeriodicity As enuPeriodicity, _
                                 ByVal nCompression As Short, _
                                 ByVal nStartRec As Integer, _
                                 ByVal nNumRec As Integer, _
                                 ByVal oSymbol As INSSymbol, _
                                 ByVal oResult As CVotingResultBase, _
                                 ByVal oSignals As CVotingSignalsBase, _
                                 ByVal oPlot As CSystemPlotExBase, _
                                 ByVal oDisplaySettings As INSDisplaySettings, _
                                 ByRef tSettings As TypeAnalyzeSettings)
        '********************************************************************************************
        'PURPOSE:   Plot the stops
        'PARAMS:    oDP - NSDataProvider object containing the historical data
        '               nPeriodicity, nCompression - the timeframe
        '               nStartRec, nNumRecs - The range of records to display.
        '               oPlot - Voting Engine plot object where signals will be stored.
        '               oDisplaySettings - Interface for storing line color, style and thickness.
        'RETURNS:   nothing
        'MODIFIED:  VT - 12/06/2013 Added support for the Orders object.
        '*********************************************************************************************
        Dim dtStart As Date
        Dim anSignals() As Short
        Dim anRecordOffset() As Integer
        Dim anRecordNumber() As Integer
        Dim anSignalValue() As Short
        Dim nNumSignals As Integer
        Dim nIndex As Integer
        Dim nRec As Integer
        Dim nNumColors As Integer
        Dim nColorIndex As Integer
        Dim tVoteSignal As CSignalsBase
        Dim nCount As Integer
        Dim nSignal As Integer
        Dim oOrder As COrderStrategy
        Dim lEndRec As Integer
        Dim oSignal As CSignalsExBase
        Dim lRecordNumber As Integer
        Dim nNumOrders As Integer
        Dim anOrders() As COrderStrategy
        Dim anOrderSignals() As enuSignals

        Dim lStartArrayIndex As Integer
        Dim lEndArrayIndex As Integer
        Dim tStop As TypeStopInfo
        Dim afParam() As Single
        Dim sParams As String
        Dim nValue As Integer
        Dim tStartDate As Date
        Dim oKey As Object
        Dim oDic As SortedList
        Dim sMsg As String = String.Empty

        Try

            ' Stops are drawn only on line charts.
            If oPlot.PlotType <> enuPlotType.enuLineChart Then Exit Sub
            nNumSignals = oSignals.VotedSignals(nPeriodicity, nCompression, anRecordOffset, anRecordNumber, anSignals, anSignalValue)
            ' Without voted signals there is nothing to convert.
            If nNumSignals = 0 Then Exit Sub

            'VT - 12/04/2013
            'Create a signals object that contains the converted signals.
            oSignal = New CSignals
            nNumOrders = oSignals.GetOrders(nPeriodicity, nCompression, anOrders)
            ' Entry prices come from the orders, so without orders nothing can be plotted.
            If nNumOrders = 0 Then Exit Sub

            'Setup the start Array Index
            lStartArrayIndex = modSignals.BinarySearchShort(anRecordNumber, _
                nStartRec, 0, anRecordNumber.Length - 1, exactmatch:=False)
            If lStartArrayIndex < 0 Then
                lStartArrayIndex = 0
            End If

            'Setup the End Array Index
            lEndRec = nStartRec + nNumRec - 1
            lEndArrayIndex = modSignals.BinarySearchShort(anRecordNumber, _
                lEndRec, 0, anRecordNumber.Length - 1, exactmatch:=False)
            ' When no signal index is found for lEndRec, the range runs to the last signal.
            If lEndArrayIndex < 0 Then
                lEndArrayIndex = nNumSignals - 1
            End If

            For nIndex = lStartArrayIndex To lEndArrayIndex
                ' anRecordOffset is read here as the signal flag bits for each record.
                nSignal = anRecordOffset.GetValue(nIndex)
                nRec = anRecordNumber.GetValue(nIndex)
                ' Signals flagged Ignore add no entry, but their exit flags are still checked
                ' below.
                If (nSignal And CInt(enuVoteSignals.enuIgnore)) = 0 Then
                    nValue = modSignals.OrderSignal(nSignal)
                    ' A zero order signal means this record carries no entry.
                    If nValue Then
                        ' Records without a matching order add no entry.
                        oOrder = FindOrder(anOrders, nRec)
                        If oOrder IsNot Nothing Then
                            ' The entry price is the order's fEntryValue at this record, not a bar
                            ' price.
                            oSignal.AddSignal(nValue, oOrder.fEntryValue, nRec)
                            nCount += 1
                        End If
                    End If
                End If

                ' Any one of the four exit flags marks this record as an exit, whether or not an
                ' entry was added for it.
                If nSignal And (CShort(enuVoteSignals.enuBuyExit) Or _
                                CShort(enuVoteSignals.enuMaxBuy) Or _
                                CShort(enuVoteSignals.enuSellExit) Or _
                                CShort(enuVoteSignals.enuMaxSell)) Then
                    oSignal.AddSignal(enuSignals.enuExitRecord, nRec)
                End If

            Next nIndex

            ' Nothing to plot when no entries or exits were converted.
            If oSignal.NumberOfSignals = 0 Then Exit Sub

            'VT - 04.27.2005
            'If optimize = False then use the params passed for the stops that have optimize = false.
            For Each tStop In mcolStops.Values
                ' One LoadResults call serves every stop, because the dictionary is looked up by
                ' stop name; it is made only when at least one enabled stop has bOptimize set, and
                ' only such stops read oDic below.
                If tStop.bEnabled And tStop.bOptimize = True Then
                    ' The results date is worked out from the date of the first converted signal's
                    ' record, in the profile's smallest timeframe.
                    tStartDate = goProfile.CalculateBTEndDate(oDP.TradePeriod(goProfile.MinPeriodicity, goProfile.MinCompression), oDP.Date(oSignal.ArrRecordNumbers(0)), tSettings.nUpdatePeriodicity, tSettings.nUpdateCompression, 0)
                    'VT - 04.27.2005
                    CStrategyBlockUtils.LoadResults(oResult, oDP.Periodicity, oDP.Compression, tStartDate, "Stops", tSettings, oDic)
                    Exit For
                End If
            Next tStop

            'Loop through each stop and get the indicator levels.
            For Each tStop In mcolStops.Values
                If tStop.bEnabled Then
                    'VT - 04.27.2005
                    If tStop.oStop.NumParameters > 0 Then
                        ' Default parameters apply when the stop is not optimized or the results
                        ' hold no entry under its name.
                        afParam = tStop.afDefParam
                        If tStop.bOptimize Then
                            If oDic.Contains(tStop.oStop.Name) Then
                                afParam = oDic(tStop.oStop.Name)
                            End If
                        End If
                        SetStopParams(tStop.oStop, afParam)
                    End If

                    For nIndex = 0 To tStop.oStop.NumLines - 1
                        ' Colors are kept in the display settings in Win32 form under the key
                        ' "Stop_<name>_0", with the stop's default color as the fallback.
                        tStop.oStop.LineColor(nIndex) = System.Drawing.ColorTranslator.FromWin32(oDisplaySettings.LineColor("Stop_" & tStop.oStop.Name & "_0", "LineColor_" & CStr(nIndex), System.Drawing.ColorTranslator.ToWin32(tStop.oStop.LineColorDefault(nIndex))))
                        tStop.oStop.LineStyle(nIndex) = oDisplaySettings.LineStyle("Stop_" & tStop.oStop.Name & "_0", "LineStyle_" & CStr(nIndex), tStop.oStop.LineStyleDefault(nIndex))
                        ' Line width falls back to 1 when no setting is stored.
                        tStop.oStop.LineWidth(nIndex) = oDisplaySettings.LineWidth("Stop_" & tStop.oStop.Name & "_0", "LineWidth_" & CStr(nIndex), 1)
                    Next nIndex
                    ' The parameter values are part of the plot name, so each tuning gets its own
                    ' label.
                    oPlot.Name = tStop.oStop.Name & "(" & Parameters2String(tStop.oStop) & ")"
                    ' The stop gets both the converted entry/exit signals and the raw voted
                    ' arrays.
                    tStop.oStop.Plot(oDP, oSignal, goIndiLib, oPlot, anSignals, anSignalValue)
                End If
            Next tStop


        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sMsg)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sMsg, False)
        End Try
    End Sub

    Public Overrides Sub GetCurrentStops(ByVal sUniqueId As String, _
                                         ByVal oDP As CNSDPBase, _
                                         ByVal oSignals As CVotingSignalsBase, _
                                         ByVal oResult As CVotingResultBase, _
                                         ByRef tSettings As TypeAnalyzeSettings, _
                                         ByVal oStopInfo As CStopInfoBase)
        '*********************************************************************************
        'PURPOSE: Get the current stop levels in the current strategy settings(immedietly after a rebalance analysis)
        'PARAMS: oSignals - The calculated signals for the current strategy settings
        '            tSettings - One of the code blocks contain the Trade Period and recalc date
        '            oStops - The collection to put the results in
        'RETURNS: The stops are returned as a collection of strategy blocks
        '**********************************************************************************
        '*********************************************************************************************************
        'REVISIONS:
        '   VT - 10/22/02 Here the updateperiod is now a periodicity compression pair
        '   VT - 06/17/2003 Reinstated code to support optimized stops

        'See Note on this code in the function AnalyzePC
        'Also the NumStops array was changed to start at 0 to make it compatible with other code.

        'NOTE: afMinParam() isn't used here, since for the Benchplot, the afParam() has a length
        '      which is the same as the length of afMaxParam()
        '      But afIncParam() and afDefParam() are used.
        '      And once afParam() is set, it is used to calculate the stopvalues, which are then plotted.
        '      There are no calls to ChangeParam for these StopTypes, as is usually the case in other SetupPlot functions.

        Dim oVoteSignals As CVotingSignalsBase
        Dim anSignals() As Short
        Dim anRecordNumber() As Integer
        Dim anSignalValue() As Short
        Dim nNumSignals As Integer
        Dim nSignalTotal As Integer
        Dim tStop As TypeStopInfo
        Dim afParam As Single()
        Dim oOrder As COrderStrategy
        Dim anOrders As COrderStrategy()
        Dim nNumOrders As Integer
        Dim sMsg As String = String.Empty
        Dim varKey As Object
        Dim oDic As SortedList
        Dim oStops As CStopBase

        Try

            'Only the timeframe in position 0 of this block is plotted.
            oVoteSignals = oSignals.GetSignals(sUniqueId)
            ' A block with no signals of its own reports no stops.
            If oVoteSignals Is Nothing Then Exit Sub

            'See if there is a signal on the last bar
            nNumOrders = oVoteSignals.GetOrders(oDP.Periodicity, oDP.Compression, anOrders)
            If nNumOrders <= 0 Then Exit Sub
            ' Only the last order is checked.
            oOrder = anOrders(anOrders.Length - 1)
            ' Stops are reported only when the last order exits on the last bar; with NumRec = 500
            ' the last order's nExitRec must be 499.
            If oOrder.nExitRec <> oDP.NumRec - 1 Then Exit Sub

            For Each tStop In mcolStops.Values
                ' Same rule as in Plot: load the optimized results once, and only when some
                ' enabled stop is optimized, here at the backtest end date from tSettings rather
                ' than a date taken from the signals.
                If tStop.bEnabled And tStop.bOptimize Then
                    'VT - 04.27.2005
                    CStrategyBlockUtils.LoadResults(oResult, oDP.Periodicity, oDP.Compression, tSettings.dBTEndDate, "Stops", tSettings, oDic)
                    Exit For
                End If
            Next tStop


            'Calculate the Stop Values 

            For Each tStop In mcolStops.Values
                If tStop.bEnabled Then
                    'VT - 04.27.2005
                    'APPLY OPTIMIZED TUNING TO PLOT - the parameters that have been optimized, 
                    ' used the ones calculated for the optimized tuning.
                    If tStop.oStop.NumParameters > 0 Then
                        afParam = tStop.afDefParam
                        If tStop.bOptimize Then
                            If oDic.Contains(tStop.oStop.Name) Then
                                afParam = oDic(tStop.oStop.Name)
                            End If
                        End If
                        SetStopParams(tStop.oStop, afParam)
                    End If
                    ' Each enabled stop is added after its default or optimized parameters have
                    ' been applied.
                    oStopInfo.AddStop(tStop.oStop)
                End If
            Next tStop
        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sMsg)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sMsg, False)
        End Try
    End Sub

    Public Overrides Sub ClickTrack(ByVal nButton As Short, _
                            ByVal nShift As Short, _
                            ByVal sUniqueID As String, _
                            ByVal oDP As CNSDPBase, _
                            ByVal oResult As CVotingResultBase, _
                            ByVal oSignals As CVotingSignalsBase, _
                            ByVal nPeriodicity As enuPeriodicity, _
                            ByVal nCompression As Short, _
                            ByRef tSettings As TypeAnalyzeSettings, _
                            ByVal sName As String, _
                            ByVal nType As enuTrackType)
        '********************************************************************************
        'PURPOSE:  Do track explain for the strategy block for the application    
        'PARAMS:    nButton, nShift - The info that is passed from the chart to this function through the click function
        '           sPriceObjectID - Identifies the "point" clicked to the login function
        '           sUniqueID - uniquely identifies this block, (not the strategy)
        '           oSignals - collection of all signals, (sorted by strategy id and price object id) 
        '           oDP - collection of arrays containing all data for this point(bar or candlestick)
        '           nPeriodicity - the Periodicity of the data object
        '           tSettings - data that best explained the currently selected signal
        'RETURNS:    Nothing
        '***********************************************************************************
        '************************************************************************************
        ' ----------------- DATA PROVIDER OBJECT ----------------------------------------
        ' NOTE-----************************************************
        '  oDP is a disconnected data provider. 
        '  It contains one Timeframe of data, and all the DCO data is read in for all records in this timeframe.
        '  Strategies within this DP can use multiple timeframes, but one timeframe of disconnected data can't find
        '  the corresponding baseTF records to a higher periodicity.  So the connected data provider must be used.
        '  If you need a BarDataEx, CandleDataEx, PointDataEx, IndicatorDataEx, or IndicatorDataEx object from this 
        '  disconnected data provider, use the symbol, the desired periodicity, the desired compression, 
        '  and do a LoadPriceData() or LoadIndicatorData() method on it.
        ' *************************************************************************************
        Dim sMsg As String = String.Empty

        Try


        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sMsg)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sMsg, False)
        End Try

    End Sub

	Public Overrides Sub ClickVote(ByVal nButton As Short, _
							ByVal nShift As Short, _
							ByVal sStrategyID As String, _
							ByVal sBlockID As String, _
							ByVal oDP As CNSDPBase, _
							ByVal oResult As CVotingResultBase, _
							ByVal oSignals As CVotingSignalsBase, _
							ByRef tSettings As TypeAnalyzeSettings, _
							ByVal oSymbol As INSSymbol, _
							ByVal nPeriodicity As enuPeriodicity, _
							ByVal nCompression As Short, _
							ByVal lRec As Integer, _
							ByVal sStrategyPath As String)
		'************************************************************************************
		'PURPOSE: Vote Explain for the class  
		'PARAMS:  nButton - The info that is passed from the chart to this function through the click function
		'         nShift - The info that is passed from the chart to this function through the click function
		'         nPeriodicity - The periodicity of the dataprovider and of the chartlite containing the signal.
		'         lRec - the selected record (the record that was clicked on)
		'         oSignals - collection of all signals, (sorted by strategy id and price object id) 
		'         oDP - collection of arrays containing all data for this point(bar or candlestick)
		'         tSettings - data that best explained the currently selected signal
		'         oResult - provides acces to all features of the strategy
        'RETURNS: nothing
		'************************************************************************************
		Dim sMsg As String = String.Empty

		Try

			' Any other button or shift combination does nothing.
			If nButton = 1 And nShift = 0 Then ' Single left click; Do Assistant

				DoAssistant(oDP, oResult, tSettings)

			ElseIf nButton = 1 And nShift = 1 Then ' CTRL single left click; Show vote details.

				DoVoteProbe(oDP, oSignals, lRec)

			End If


		Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sMsg)
			modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sMsg, False)
		End Try

	End Sub

	Public Overrides Function MechanicalExits() As Boolean
		'***************************************************************************
		'PURPOSE: Check if the mechanical Exits on a signal are still present if the signal repeats.
		'PARAMETERS: NONE
		'RETURNS: Returns TRUE if the Mechanical Exits do not change if the signal repeats. 
		'           Returns FALSE if the Exits need to be updated if the signal repeats. (i.e. Stops and PT stops).
        '         Returns FALSE if there are no Stops present (not an instrinsic stop strategy)
		'MODIFIED: VT - 04.05.2005 Replaced use of stop definitions with stop objects.
        '           VT - 02/24/2014 Modified to return false if the Markset type is set for market reversals

        'Loop through the Stops collection 
        'Check if any of the stops are next pivot exit type or stops
        'if so return false
        'otherwise return true.
        '***************************************************************************
        Dim oStop As VTBase80.CStopBase
        Dim sMsg As String = String.Empty

        Try
            ' Without a stops table there are no intrinsic stops, so the exits are treated as
            ' changing.
            If mdtStops Is Nothing Then Return False
            ' Market reversal exits give False whatever stops are enabled.
            If Me.mtExitExecution.mnExecution = enumExitExecution.enuMarketReversal Then Return False
            'VT - 04.05.2005 Replaced use of stop definitions with stop objects.
            For Each oRow As DataRow In mdtStops.Rows
                ' Fields of a deleted DataRow cannot be read, so deleted rows must be skipped
                ' first.
                If oRow.RowState = DataRowState.Deleted Then Continue For
                If CBool(oRow("Enabled")) = True Then
                    Dim sStop As String = CStr(oRow("Stop"))
                    ' The "Stop" value is the key into gcolAllStopObjects.
                    oStop = CType(modSDK.gcolAllStopObjects(sStop), CStopBase)
                    ' Only a next pivot point stop forces False; any other enabled stop leaves the
                    ' result True.
                    If TypeOf oStop Is VTStops80.CStops_NextPivotPoint Then Return False
                End If
            Next
            Return True
        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sMsg)
            ' When the exception is handled here, the function ends without a Return and so yields
            ' False.
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sMsg, False)
        End Try

    End Function
End Class
