Option Strict Off
Option Explicit On

Imports VTBase80
Imports VTUtility80
Imports VTGeneticAlgorithmSolver80

''' <summary>
''' What the genetic algorithm block (CBlockGASignals) and its forms share: the genes (inputs) as
''' TypeInput read from and written to the block's _GAGenes and _SystemParams tables, the input
''' values computed on a data pack (UploadData), the stops that define the trades the GA learns
''' from (an N-Bar and a Next Pivot Point stop in a stops block), the targets of those trades, and
''' the strategy-file upgrades.
''' </summary>
Public Module modAIUtils

    Private Const msMODULE As String = "modAIUtils"

    ''' <summary>The solvers that read genes.</summary>
    Public Enum enuAIType
        aiBPNeuralNetwork = 0
        enuAutomatedStrategyFinder = 1
    End Enum

    ''' <summary>
    ''' One gene: number nNumber (1-based), the measurement (or indicator) sFormula computed with
    ''' the parameters afParams (named asParamNames), on sSymbol ("" for the data pack's own) in
    ''' timeframe nTimeframe (0 for the data pack's own), compared with sCondition when given
    ''' ("&gt; 50" gives 1 or 0); nSignal says which side uses it (None both), nType how it is cut
    ''' into bins; bDisabledLong/Short take it out of a side's rules.
    ''' </summary>
    Public Structure TypeInput
        Public nNumber As Integer
        Public sFormula As String
        Public sCondition As String
        Public sSymbol As String
        Public nTimeframe As Integer
        Public bDynamic As Boolean
        Public nTolerance As Integer
        Public nSignal As enuAISignalType
        Public nType As enuAIMeasurementType
        Public bDisabledLong As Boolean
        Public bDisabledShort As Boolean
        Public nIterationsLong As Integer
        Public nIterationsShort As Integer
        Public asParamNames() As String
        Public afParams() As Single
    End Structure

    ''' <summary>A periodicity and compression (a gene's timeframe).</summary>
    Public Structure TypeTimePeriod
        Public nPeriodicity As enuPeriodicity
        Public nCompression As Short
    End Structure

#Region "Genes"

    ''' <summary>The genes a side uses: those not marked for the other side only.</summary>
    Public Function CountInputs(ByVal colGenes As Collection, ByVal bLong As Boolean) As Integer
        Dim nCount As Integer
        If colGenes Is Nothing Then Return 0
        For Each tInput As TypeInput In colGenes
            If bLong And tInput.nSignal <> enuAISignalType.aiShort Then nCount += 1
            If Not bLong And tInput.nSignal <> enuAISignalType.aiLong Then nCount += 1
        Next tInput
        Return nCount
    End Function

    ''' <summary>
    ''' Each gene's side by gene number (index 1 on; 0 unused): 0 both sides, 1 long only, 2 short
    ''' only, as the GA solver reads them.
    ''' </summary>
    Public Function GetSignalTypes(ByVal colGenes As Collection) As Integer()
        Dim anTypes(If(colGenes Is Nothing, 0, colGenes.Count)) As Integer
        If colGenes Is Nothing Then Return anTypes
        For nGene As Integer = 1 To colGenes.Count
            anTypes(nGene) = CInt(CType(colGenes(nGene), TypeInput).nSignal)
        Next nGene
        Return anTypes
    End Function

    ''' <summary>The genes of the tables (rows in Number order), each with its parameters.</summary>
    Public Sub InitInputs(ByVal dtGenes As DataTable, ByVal dtParams As DataTable, ByVal nAIType As enuAIType, ByRef colGenes As Collection)
        Dim sStack As String = String.Empty
        Try
            colGenes = New Collection
            If dtGenes Is Nothing Then Exit Sub
            For Each oRow As DataRow In dtGenes.Select("", "Number ASC")
                Dim tInput As New TypeInput
                tInput.nNumber = CInt(oRow("Number"))
                tInput.sFormula = CStr(oRow("Measurement"))
                tInput.sSymbol = CStr(oRow("Symbol"))
                tInput.sCondition = ""
                tInput.nTimeframe = CInt(oRow("Timeframe"))
                tInput.bDynamic = CBool(oRow("Dynamic"))
                tInput.nTolerance = CInt(oRow("Tolerance"))
                tInput.nSignal = CType(CInt(oRow("Signal")), enuAISignalType)
                tInput.nType = CType(CInt(oRow("Type")), enuAIMeasurementType)
                If dtGenes.Columns.Contains("DisabledLong") Then
                    tInput.bDisabledLong = CBool(oRow("DisabledLong"))
                    tInput.bDisabledShort = CBool(oRow("DisabledShort"))
                    tInput.nIterationsLong = CInt(oRow("IterationsLong"))
                    tInput.nIterationsShort = CInt(oRow("IterationsShort"))
                End If
                Dim aoParams() As DataRow = Nothing
                If Not dtParams Is Nothing Then aoParams = dtParams.Select("Number = " & tInput.nNumber, "Parameter ASC")
                Dim nParams As Integer = If(aoParams Is Nothing, 0, aoParams.Length)
                ReDim tInput.asParamNames(nParams - 1)
                ReDim tInput.afParams(nParams - 1)
                For nParam As Integer = 0 To nParams - 1
                    tInput.asParamNames(nParam) = CStr(aoParams(nParam)("ParameterName"))
                    tInput.afParams(nParam) = CSng(aoParams(nParam)("Value"))
                Next nParam
                colGenes.Add(tInput)
            Next oRow
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sStack, False)
        End Try
    End Sub

    ''' <summary>
    ''' Writes the genes back into the tables: rows of genes no longer there are deleted, the
    ''' others updated or added, and each gene's parameter rows replaced.
    ''' </summary>
    Public Sub UpdateAIDataTables(ByVal colGenes As Collection, ByVal nAIType As enuAIType, ByVal dtGenes As DataTable, ByVal dtParams As DataTable)
        Dim sStack As String = String.Empty
        Try
            Dim colNumbers As New List(Of Integer)
            For Each tInput As TypeInput In colGenes
                colNumbers.Add(tInput.nNumber)
            Next tInput

            For Each oRow As DataRow In dtGenes.Select()
                If Not colNumbers.Contains(CInt(oRow("Number"))) Then oRow.Delete()
            Next oRow
            If Not dtParams Is Nothing Then
                For Each oRow As DataRow In dtParams.Select()
                    If Not colNumbers.Contains(CInt(oRow("Number"))) Then oRow.Delete()
                Next oRow
            End If

            For Each tInput As TypeInput In colGenes
                Dim aoRows() As DataRow = dtGenes.Select("Number = " & tInput.nNumber)
                Dim oRow As DataRow
                If aoRows.Length > 0 Then
                    oRow = aoRows(0)
                Else
                    oRow = dtGenes.NewRow
                    oRow("Number") = tInput.nNumber
                End If
                SetIfChanged(oRow, "Measurement", If(tInput.sFormula, ""))
                SetIfChanged(oRow, "Symbol", If(tInput.sSymbol, ""))
                SetIfChanged(oRow, "Timeframe", tInput.nTimeframe)
                SetIfChanged(oRow, "Dynamic", tInput.bDynamic)
                SetIfChanged(oRow, "Tolerance", tInput.nTolerance)
                SetIfChanged(oRow, "Signal", CInt(tInput.nSignal))
                SetIfChanged(oRow, "Type", CInt(tInput.nType))
                If dtGenes.Columns.Contains("DisabledLong") Then
                    SetIfChanged(oRow, "DisabledLong", tInput.bDisabledLong)
                    SetIfChanged(oRow, "DisabledShort", tInput.bDisabledShort)
                    SetIfChanged(oRow, "IterationsLong", tInput.nIterationsLong)
                    SetIfChanged(oRow, "IterationsShort", tInput.nIterationsShort)
                End If
                If oRow.RowState = DataRowState.Detached Then dtGenes.Rows.Add(oRow)

                If Not dtParams Is Nothing Then
                    Dim aoParams() As DataRow = dtParams.Select("Number = " & tInput.nNumber, "Parameter ASC")
                    Dim nParams As Integer = If(tInput.afParams Is Nothing, 0, tInput.afParams.Length)
                    For nParam As Integer = 0 To Math.Max(nParams, aoParams.Length) - 1
                        If nParam >= nParams Then
                            aoParams(nParam).Delete()
                        ElseIf nParam < aoParams.Length Then
                            SetIfChanged(aoParams(nParam), "ParameterName", ParamName(tInput, nParam))
                            SetIfChanged(aoParams(nParam), "Value", tInput.afParams(nParam))
                        Else
                            dtParams.Rows.Add(tInput.nNumber, nParam, ParamName(tInput, nParam), tInput.afParams(nParam))
                        End If
                    Next nParam
                End If
            Next tInput
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sStack, False)
        End Try
    End Sub

    Private Function ParamName(ByVal tInput As TypeInput, ByVal nParam As Integer) As String
        If tInput.asParamNames Is Nothing OrElse nParam >= tInput.asParamNames.Length Then Return "Parameter " & (nParam + 1)
        Return If(tInput.asParamNames(nParam), "")
    End Function

    ''' <summary>A value that did not change leaves the row unmodified.</summary>
    Private Sub SetIfChanged(ByVal oRow As DataRow, ByVal sColumn As String, ByVal oValue As Object)
        If oRow.RowState <> DataRowState.Detached AndAlso Not IsDBNull(oRow(sColumn)) AndAlso oRow(sColumn).Equals(Convert.ChangeType(oValue, oRow.Table.Columns(sColumn).DataType)) Then Exit Sub
        oRow(sColumn) = oValue
    End Sub

    ''' <summary>
    ''' Genes whose measurement has a different number of parameters than their rows (a
    ''' measurement changed or new rows) get the measurement's parameters at their defaults.
    ''' </summary>
    Public Sub UpdateMeasurements(ByVal oConn As CADOConnection, ByVal sUniqueID As String, ByVal nAIType As enuAIType)
        Dim sStack As String = String.Empty
        Try
            Dim dtGenes As DataTable = oConn.GetDataTable("SELECT * FROM [" & sUniqueID & "_GAGenes] ORDER BY Number ASC", sUniqueID & "_GAGenes")
            Dim dtParams As DataTable = oConn.GetDataTable("SELECT * FROM [" & sUniqueID & "_SystemParams] ORDER BY Number ASC, Parameter ASC", sUniqueID & "_SystemParams")
            If dtGenes Is Nothing Or dtParams Is Nothing Then Exit Sub
            For Each oRow As DataRow In dtGenes.Rows
                Dim oPlottable As CPlottableBase = CreateInputObject(CStr(oRow("Measurement")))
                If Not oPlottable Is Nothing Then
                    Dim nNumber As Integer = CInt(oRow("Number"))
                    If dtParams.Select("Number = " & nNumber).Length <> oPlottable.NumParameters Then
                        oConn.ExecuteNonQuery("PARAMETERS [parNumber] Long; DELETE FROM [" & sUniqueID & "_SystemParams] WHERE [Number] = [parNumber]", nNumber)
                        For nParam As Integer = 0 To oPlottable.NumParameters - 1
                            oConn.ExecuteNonQuery("PARAMETERS [parNumber] Long, [parParameter] Long, [parName] Text, [parValue] Double; INSERT INTO [" & sUniqueID & "_SystemParams] ([Number], [Parameter], [ParameterName], [Value]) VALUES ([parNumber], [parParameter], [parName], [parValue])", nNumber, nParam, oPlottable.ParameterName(nParam), oPlottable.ParameterValue(nParam))
                        Next nParam
                    End If
                    oPlottable.Dispose()
                End If
            Next oRow
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sStack, False)
        End Try
    End Sub

    ''' <summary>
    ''' Scripts for the genes. The genes are computed from the measurement and indicator plug-ins
    ''' by UploadData, so no gene script is needed and none is written; the call stays so the
    ''' block's load and edit keep their order.
    ''' </summary>
    Public Sub SaveInputScripts(ByVal dtGenes As DataTable, ByVal sTargetLong As String, ByVal sTargetShort As String, ByVal sVBARoot As String, _
                                ByVal sGeneRoot As String, ByVal sStrategy As String, ByVal nAIType As enuAIType)
    End Sub

#End Region

#Region "Input data"

    ''' <summary>
    ''' The measurement (or, failing that, the indicator) named sName with its default
    ''' parameters; Nothing when neither is loaded.
    ''' </summary>
    Public Function CreateInputObject(ByVal sName As String) As CPlottableBase
        If String.IsNullOrEmpty(sName) Then Return Nothing
        If Not gcolAllMeasurements Is Nothing AndAlso gcolAllMeasurements.ContainsKey(sName) Then
            Return CVotingEngineLib.CreatePlottableObject(CStr(gcolAllMeasurements(sName)))
        End If
        If Not gcolAllIndicators Is Nothing AndAlso gcolAllIndicators.ContainsKey(sName) Then
            Return CVotingEngineLib.CreatePlottableObject(CStr(gcolAllIndicators(sName)))
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Computes every gene on the records nStartRec to nStartRec + nNumRec - 1 of oDP:
    ''' afData(gene number, record) (row 0 is 0; records before nStartRec stay 0). A gene that
    ''' can't be computed here (unknown measurement, another symbol, another timeframe) is NaN,
    ''' which the GA treats as missing. The probes, when given, get each of their side's genes'
    ''' value at their record. False when no gene could be computed.
    ''' </summary>
    Public Function UploadData(ByVal colGenes As Collection, ByVal oDP As CNSDPBase, ByVal nStartRec As Integer, ByVal nNumRec As Integer, _
                               ByVal sGeneRoot As String, ByRef afData(,) As Single, ByRef asInfo(,) As String, ByVal nAIType As enuAIType, _
                               ByVal colTimeframes As SortedList, ByVal oProbeLong As CAIProbe, ByVal oProbeShort As CAIProbe) As Boolean
        Dim sStack As String = String.Empty
        Dim bAny As Boolean
        Try
            Dim nEnd As Integer = Math.Min(nStartRec + nNumRec, oDP.NumRec) - 1
            If colGenes Is Nothing OrElse colGenes.Count = 0 OrElse nEnd < nStartRec Then Return False
            ReDim afData(colGenes.Count, nEnd)
            Dim oIndicators As New VTIndi80.CIndicatorLib

            For nGene As Integer = 1 To colGenes.Count
                Dim tInput As TypeInput = CType(colGenes(nGene), TypeInput)
                Dim afValues() As Single = GeneValues(tInput, oDP, oIndicators)
                For nRec As Integer = nStartRec To nEnd
                    If afValues Is Nothing OrElse nRec >= afValues.Length Then
                        afData(nGene, nRec) = Single.NaN
                    Else
                        afData(nGene, nRec) = afValues(nRec)
                    End If
                Next nRec
                If Not afValues Is Nothing Then bAny = True

                AddProbeResult(oProbeLong, tInput, tInput.nSignal <> enuAISignalType.aiShort, afValues, nStartRec, nEnd)
                AddProbeResult(oProbeShort, tInput, tInput.nSignal <> enuAISignalType.aiLong, afValues, nStartRec, nEnd)
            Next nGene
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sStack, False)
            Return False
        End Try
        Return bAny
    End Function

    Private Sub AddProbeResult(ByVal oProbe As CAIProbe, ByVal tInput As TypeInput, ByVal bSide As Boolean, ByVal afValues() As Single, ByVal nStartRec As Integer, ByVal nEnd As Integer)
        If oProbe Is Nothing Or Not bSide Then Exit Sub
        Dim fValue As Single = Single.NaN
        If Not afValues Is Nothing AndAlso oProbe.Rec >= nStartRec AndAlso oProbe.Rec <= nEnd AndAlso oProbe.Rec < afValues.Length Then fValue = afValues(oProbe.Rec)
        oProbe.AIResults.Add(False, fValue, tInput.nType = enuAIMeasurementType.aiBoolean AndAlso fValue = 1)
    End Sub

    ''' <summary>One gene's series on oDP (Nothing when it can't be computed here).</summary>
    Friend Function GeneValues(ByVal tInput As TypeInput, ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase) As Single()
        If Not String.IsNullOrEmpty(tInput.sSymbol) AndAlso String.Compare(tInput.sSymbol.Trim, oDP.Symbol.Trim, True) <> 0 Then Return Nothing
        If tInput.nTimeframe <> 0 AndAlso tInput.nTimeframe <> CInt(oDP.Periodicity) Then Return Nothing

        Dim oPlottable As CPlottableBase = CreateInputObject(tInput.sFormula)
        If oPlottable Is Nothing Then Return Nothing
        Try
            If Not tInput.afParams Is Nothing Then
                For nParam As Integer = 0 To Math.Min(tInput.afParams.Length, oPlottable.NumParameters) - 1
                    oPlottable.ParameterValue(nParam) = tInput.afParams(nParam)
                Next nParam
            End If

            Dim afLong() As Single = Nothing, afShort() As Single = Nothing, bSeparate As Boolean
            Dim bDone As Boolean
            If TypeOf oPlottable Is CMeasurementBase Then
                bDone = CType(oPlottable, CMeasurementBase).GetEntryFilterData(oDP, oIndicators, afLong, afShort, bSeparate)
            ElseIf TypeOf oPlottable Is CIndicatorBase Then
                bDone = CType(oPlottable, CIndicatorBase).GetEntryFilterData(oDP, oIndicators, afLong, afShort, bSeparate)
            End If
            If Not bDone Or afLong Is Nothing Then Return Nothing
            If Not String.IsNullOrEmpty(tInput.sCondition) Then ApplyCondition(afLong, tInput.sCondition)
            Return afLong
        Finally
            oPlottable.Dispose()
        End Try
    End Function

    ''' <summary>"&gt; 50", "&lt;= 0", "= 1", "&lt;&gt; 0": each value becomes 1 where it holds, else 0.</summary>
    Private Sub ApplyCondition(ByVal afValues() As Single, ByVal sCondition As String)
        Dim oMatch As Text.RegularExpressions.Match = Text.RegularExpressions.Regex.Match(sCondition.Trim, "^(<=|>=|<>|<|>|=)\s*(-?[0-9.]+)$")
        If Not oMatch.Success Then Exit Sub
        Dim fLimit As Single = CSng(Val(oMatch.Groups(2).Value))
        For nRec As Integer = 0 To afValues.Length - 1
            Dim f As Single = afValues(nRec)
            If Single.IsNaN(f) Then Continue For
            Dim bHolds As Boolean
            Select Case oMatch.Groups(1).Value
                Case "<=" : bHolds = f <= fLimit
                Case ">=" : bHolds = f >= fLimit
                Case "<>" : bHolds = f <> fLimit
                Case "<" : bHolds = f < fLimit
                Case ">" : bHolds = f > fLimit
                Case Else : bHolds = f = fLimit
            End Select
            afValues(nRec) = If(bHolds, 1, 0)
        Next nRec
    End Sub

    ''' <summary>
    ''' The records the GA learns from: from the analysis start (or, with the GA's DataPeriod,
    ''' the BarsPriorTo bars up to its LastDate) to the end of the backtest, the last bar left
    ''' out because no trade can close on it. nSignalIndex is the first record, nNumSamples the
    ''' count, which is also the result.
    ''' </summary>
    Public Function GetTrainingPeriod(ByVal bLong As Boolean, ByVal oGA As CGeneticAlgorithm, ByVal oReserved1 As Object, ByVal oReserved2 As Object, _
                                      ByVal oDP As CNSDPBase, ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByRef tSettings As TypeAnalyzeSettings, _
                                      ByVal nOffset As Integer, ByRef nSignalIndex As Integer, ByRef nNumSamples As Integer) As Integer
        Dim nEnd As Integer = Math.Min(nStartRec + nNumRec, oDP.NumRec - 1) - 1
        If tSettings.dBTEndDate > Date.MinValue AndAlso oDP.NumRec > 0 AndAlso tSettings.dBTEndDate < oDP.Date(oDP.NumRec - 1) Then
            Dim nBTEnd As Integer = LastRecordOnOrBefore(oDP, tSettings.dBTEndDate)
            If nBTEnd >= 0 Then nEnd = Math.Min(nEnd, nBTEnd)
        End If
        nSignalIndex = Math.Max(0, nStartRec + nOffset)
        If Not oGA Is Nothing AndAlso oGA.DataPeriod Then
            Dim nLast As Integer = LastRecordOnOrBefore(oDP, oGA.LastDate)
            If nLast >= 0 Then nEnd = Math.Min(nEnd, nLast)
            If oGA.BarsPriorTo > 0 Then nSignalIndex = Math.Max(nSignalIndex, nEnd - oGA.BarsPriorTo + 1)
        End If
        nNumSamples = Math.Max(0, nEnd - nSignalIndex + 1)
        Return nNumSamples
    End Function

    Private Function LastRecordOnOrBefore(ByVal oDP As CNSDPBase, ByVal dDate As Date) As Integer
        Dim nRec As Integer = -1
        For nIndex As Integer = 0 To oDP.NumRec - 1
            If oDP.Date(nIndex) > dDate Then Exit For
            nRec = nIndex
        Next nIndex
        Return nRec
    End Function

#End Region

#Region "Signals"

    ''' <summary>True when the voted signals (anSig by anRec) have this side's vote at nRec.</summary>
    Public Function IsVotedRec(ByVal nRec As Integer, ByVal anSig() As Integer, ByVal anRec() As Integer, ByVal bLong As Boolean) As Boolean
        If anSig Is Nothing Or anRec Is Nothing Then Return False
        Dim nIndex As Integer = Array.IndexOf(anRec, nRec)
        If nIndex < 0 OrElse nIndex >= anSig.Length Then Return False
        Return (anSig(nIndex) And If(bLong, CInt(enuSignal.Long), CInt(enuSignal.Short))) <> 0
    End Function

    ''' <summary>Adds a long (1) or short (2) signal at nRec to the lists.</summary>
    Public Sub AddSignal(ByVal nRec As Integer, ByVal bLong As Boolean, ByRef anSig() As Integer, ByRef anRec() As Integer, ByRef nNumSig As Integer)
        ReDim Preserve anSig(nNumSig)
        ReDim Preserve anRec(nNumSig)
        anSig(nNumSig) = If(bLong, CInt(enuSignal.Long), CInt(enuSignal.Short))
        anRec(nNumSig) = nRec
        nNumSig += 1
    End Sub

#End Region

#Region "Stops and targets"

    ''' <summary>
    ''' The stops the GA's trades end with, from the block's settings: an N-Bar and a Next Pivot
    ''' Point stop (made anew with bInit or when missing) in a stops block of their own.
    ''' bTradePlan is the setting that asks for a trade plan instead; the trades are still ended
    ''' by these stops.
    ''' </summary>
    Public Sub InitStops(ByVal oIni As CIni, ByVal sPath As String, ByRef oTradePlans As CBlockTradePlans, ByRef oStops As CBlockStops, _
                         ByRef oStopNBar As CStopBase, ByRef oStopNPP As CStopBase, ByRef bTradePlan As Boolean, ByVal bInit As Boolean)
        Dim sStack As String = String.Empty
        Try
            bTradePlan = oIni.LoadData("Settings", "TradePlan", False)
            If bInit Or oStopNBar Is Nothing Then oStopNBar = LoadStop(oIni, "N-Bar")
            If bInit Or oStopNPP Is Nothing Then oStopNPP = LoadStop(oIni, "Next Pivot Point")
            oStops = New CBlockStops
            oStops.CacheExits = False
            If Not oStopNBar Is Nothing Then oStops.AddStop(oStopNBar)
            If Not oStopNPP Is Nothing Then oStops.AddStop(oStopNPP)
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sStack, False)
        End Try
    End Sub

    Private Function StopSection(ByVal sStop As String) As String
        Return "Stop_" & sStop
    End Function

    ''' <summary>The stop plug-in sStop with the parameters and measures the settings hold.</summary>
    Private Function LoadStop(ByVal oIni As CIni, ByVal sStop As String) As CStopBase
        If gcolAllStops Is Nothing OrElse Not gcolAllStops.Contains(sStop) Then Return Nothing
        Dim oStop As CStopBase = CVotingEngineLib.CreateStopObject(CStr(gcolAllStops(sStop)))
        If oStop Is Nothing Then Return Nothing
        Dim sSection As String = StopSection(oStop.Name)
        For nParam As Integer = 0 To oStop.NumParameters - 1
            oStop.ParameterValue(nParam) = oIni.LoadData(sSection, "Param" & nParam, oStop.ParameterValue(nParam))
        Next nParam
        oStop.Unit = CType(oIni.LoadData(sSection, "Unit", CInt(oStop.Unit)), enuPriceUnit)
        oStop.UseClosePrice = oIni.LoadData(sSection, "UseClosePrice", oStop.UseClosePrice)
        oStop.EntryCalcOption = CType(oIni.LoadData(sSection, "EntryCalcOption", CInt(oStop.EntryCalcOption)), INSStops.enuEntryCalcOptions)
        Return oStop
    End Function

    ''' <summary>Writes a stop's parameters and measures where LoadStop reads them.</summary>
    Public Sub SaveStop(ByVal oIni As CIni, ByVal oStop As CStopBase)
        If oStop Is Nothing Then Exit Sub
        Dim sSection As String = StopSection(oStop.Name)
        For nParam As Integer = 0 To oStop.NumParameters - 1
            oIni.SaveData(sSection, "Param" & nParam, oStop.ParameterValue(nParam))
        Next nParam
        oIni.SaveData(sSection, "Unit", CInt(oStop.Unit))
        oIni.SaveData(sSection, "UseClosePrice", oStop.UseClosePrice)
        oIni.SaveData(sSection, "EntryCalcOption", CInt(oStop.EntryCalcOption))
    End Sub

    ''' <summary>
    ''' The trade a long (or short) entry at the close of nRec makes when the stops block ends it:
    ''' oOrder with its entry, exit, gross profit and annual rate, nBarsInTrade the
    ''' bars held; the profit and rate are percents. False when the stops don't end it within the
    ''' data.
    ''' </summary>
    Public Function GetTargetOrders(ByVal bLong As Boolean, ByVal nRec As Integer, ByVal oDP As COTDPBase, ByVal oSymbol As INSSymbol, ByVal bTradePlan As Boolean, _
                                    ByVal oTradePlans As CBlockTradePlans, ByVal oStops As CBlockStops, ByRef tSettings As TypeAnalyzeSettings, ByVal oResult As CVotingResultBase, _
                                    ByVal anLongScore() As Short, ByVal anShortScore() As Short, ByVal sUniqueID As String, ByVal sStrategy As String, _
                                    ByRef nBarsInTrade As Integer, ByRef oOrder As COrderStrategy) As Boolean
        If oStops Is Nothing OrElse nRec < 0 OrElse nRec >= oDP.NumRec - 1 Then Return False
        Dim nEnd As Integer = oDP.NumRec - 1
        Dim anSig(nEnd) As Integer
        Dim anScore(nEnd) As Short
        anSig(nRec) = If(bLong, CInt(enuSignal.Long), CInt(enuSignal.Short))
        If Not oStops.ApplyStops(oDP, anSig, If(anLongScore, anScore), If(anShortScore, anScore), anSig.Length, nRec, nEnd, False, False) Then Return False

        Dim nExitMask As Integer = If(bLong, CInt(enuSignal.ExitLong), CInt(enuSignal.ExitShort))
        Dim nExit As Integer = -1
        For nIndex As Integer = nRec + 1 To nEnd
            If (anSig(nIndex) And nExitMask) <> 0 Then nExit = nIndex : Exit For
        Next nIndex
        If nExit < 0 Then Return False

        nBarsInTrade = nExit - nRec
        oOrder = New COrderStrategy
        oOrder.sSource = sUniqueID
        oOrder.bLong = bLong
        oOrder.nSigEntryRec = nRec
        oOrder.nEntryRec = nRec
        oOrder.nSigExitRec = nExit
        oOrder.nExitRec = nExit
        oOrder.fEntryValue = oDP.Close(nRec)
        oOrder.fExitValue = oDP.Close(nExit)
        oOrder.nExitMask = anSig(nExit)
        If oOrder.fEntryValue <> 0 Then
            oOrder.fProfitPctGross = CSng(If(bLong, 100, -100) * (oOrder.fExitValue - oOrder.fEntryValue) / oOrder.fEntryValue)
        End If
        oOrder.fProfitPctNet = oOrder.fProfitPctGross
        Dim dDays As Double = Math.Max(1, (oDP.Date(nExit) - oDP.Date(nRec)).TotalDays)
        oOrder.fAPR = CSng(oOrder.fProfitPctGross * 365.25 / dDays)
        Return True
    End Function

    ''' <summary>
    ''' How clean the trade's move was: the net move over the sum of the bar-to-bar moves (1 for a
    ''' straight move in the trade's direction, -1 against it).
    ''' </summary>
    Public Function SignalToNoiseRatio(ByVal bLong As Boolean, ByVal nRec As Integer, ByVal nBarsInTrade As Integer, ByVal oDP As COTDPBase) As Single
        Dim nEnd As Integer = Math.Min(nRec + nBarsInTrade, oDP.NumRec - 1)
        Dim dNoise As Double
        For nIndex As Integer = nRec + 1 To nEnd
            dNoise += Math.Abs(oDP.Close(nIndex) - oDP.Close(nIndex - 1))
        Next nIndex
        If dNoise = 0 Then Return 0
        Return CSng(If(bLong, 1, -1) * (oDP.Close(nEnd) - oDP.Close(nRec)) / dNoise)
    End Function

    ''' <summary>
    ''' The trade's profit against its worst excursion: fProfit (a percent) over the largest move
    ''' against the trade from the entry close (a percent of it); the profit itself when the
    ''' trade never went against.
    ''' </summary>
    Public Function Excursion(ByVal bLong As Boolean, ByVal nRec As Integer, ByVal nBarsInTrade As Integer, ByVal fProfit As Single, ByVal oDP As COTDPBase) As Single
        Dim fEntry As Single = oDP.Close(nRec)
        If fEntry = 0 Then Return 0
        Dim nEnd As Integer = Math.Min(nRec + nBarsInTrade, oDP.NumRec - 1)
        Dim dWorst As Double
        For nIndex As Integer = nRec + 1 To nEnd
            Dim dAgainst As Double = 100 * If(bLong, fEntry - oDP.Low(nIndex), oDP.High(nIndex) - fEntry) / fEntry
            If dAgainst > dWorst Then dWorst = dAgainst
        Next nIndex
        If dWorst <= 0 Then Return fProfit
        Return CSng(fProfit / dWorst)
    End Function

    ''' <summary>
    ''' The trade's move in units of Wilder's average true range (14 bars) at the entry.
    ''' </summary>
    Public Function WildersRisk(ByVal bLong As Boolean, ByVal nRec As Integer, ByVal nBarsInTrade As Integer, ByVal oDP As COTDPBase) As Single
        Const nPERIODS As Integer = 14
        Dim nEnd As Integer = Math.Min(nRec + nBarsInTrade, oDP.NumRec - 1)
        Dim dATR As Double
        Dim nCount As Integer
        For nIndex As Integer = 1 To nRec
            Dim dTR As Double = Math.Max(oDP.High(nIndex), oDP.Close(nIndex - 1)) - Math.Min(oDP.Low(nIndex), oDP.Close(nIndex - 1))
            nCount += 1
            If nCount <= nPERIODS Then
                dATR += (dTR - dATR) / nCount
            Else
                dATR = (dATR * (nPERIODS - 1) + dTR) / nPERIODS
            End If
        Next nIndex
        If dATR <= 0 Then Return 0
        Return CSng(If(bLong, 1, -1) * (oDP.Close(nEnd) - oDP.Close(nRec)) / dATR)
    End Function

    ''' <summary>
    ''' The target a script gives for the trade (the VBA-target fitness). The block's targets are
    ''' not scripts here, so it is 0: choose another fitness to train on a measured target.
    ''' </summary>
    Public Function VBATarget(ByVal bLong As Boolean, ByVal nRec As Integer, ByVal nBarsInTrade As Integer, ByVal oDP As COTDPBase, ByVal sVBARootName As String) As Single
        Return 0
    End Function

#End Region

#Region "Settings and files"

    ''' <summary>Reads one canned filter level where the block's SaveFilter writes it.</summary>
    Public Sub LoadFilter(ByRef tFilter As CGeneticAlgorithm.TypeGALookup, ByVal oIni As CIni, ByVal sSection As String)
        tFilter.SetLimit("Profit", oIni.LoadData(sSection, "EnableProfit", False), oIni.LoadData(sSection, "Profit", 0.0!))
        tFilter.SetLimit("APR", oIni.LoadData(sSection, "EnableAPR", False), oIni.LoadData(sSection, "APR", 0.0!))
        tFilter.SetLimit("Hits", oIni.LoadData(sSection, "EnableHits", False), oIni.LoadData(sSection, "Hits", 0))
        tFilter.SetLimit("HitRate", oIni.LoadData(sSection, "EnableHitRate", False), oIni.LoadData(sSection, "HitRate", 0.0!))
        tFilter.SetLimit("Deviation", oIni.LoadData(sSection, "EnableDeviation", False), oIni.LoadData(sSection, "Deviation", 0.0!))
        tFilter.SetLimit("MinSNR", oIni.LoadData(sSection, "EnableMinSNR", False), oIni.LoadData(sSection, "MinSNR", 0.0!))
        tFilter.SetLimit("MinWildersRisk", oIni.LoadData(sSection, "EnableMinWildersRisk", False), oIni.LoadData(sSection, "MinWildersRisk", 0.0!))
        tFilter.SetLimit("MinExcursion", oIni.LoadData(sSection, "EnableMinExcursion", False), oIni.LoadData(sSection, "MinExcursion", 0.0!))
        tFilter.SetLimit("MaxBarsInTrade", oIni.LoadData(sSection, "EnableMaxBarsInTrade", False), oIni.LoadData(sSection, "MaxBarsInTrade", 0.0!))
        tFilter.SetLimit("MinNumActiveGenes", oIni.LoadData(sSection, "EnableMinNumActiveGenes", False), oIni.LoadData(sSection, "MinNumActiveGenes", 0))
    End Sub

    ''' <summary>
    ''' Compacts the strategy file. The data store here is SQLite, which VACUUM compacts; a file
    ''' that can't be compacted (open elsewhere) is left as it is.
    ''' </summary>
    Public Sub DBCompact(ByVal sPath As String)
        Dim sStack As String = String.Empty
        Try
            If String.IsNullOrEmpty(sPath) OrElse Not IO.File.Exists(sPath) Then Exit Sub
            Dim oConn As New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Mode=Share Deny None;Data Source=" & sPath)
            oConn.Open()
            Try
                oConn.ExecuteNonQuery("VACUUM")
            Catch ex As Exception
                Log(msMODULE & ".DBCompact: " & sPath & " not compacted: " & ex.Message)
            End Try
            oConn.Close()
            oConn.Dispose()
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sStack, False)
        End Try
    End Sub

    ''' <summary>
    ''' The 2011 R3G genes table: each gene's timeframe (0, the data pack's own) and whether it is
    ''' dynamic (No), after the per-side flags and counts of 2006 R2E.
    ''' </summary>
    Public Sub ConvertTo2011R3G(ByVal oConn As CADOConnection, ByVal sTable As String)
        If Not oConn.TableExists(sTable) Then Exit Sub
        If Not oConn.FieldExists(sTable, "Timeframe") Then
            oConn.ExecuteNonQuery("ALTER TABLE [" & sTable & "] ADD [Timeframe] INT NOT NULL DEFAULT 0")
        End If
        If Not oConn.FieldExists(sTable, "Dynamic") Then
            oConn.ExecuteNonQuery("ALTER TABLE [" & sTable & "] ADD [Dynamic] BIT NOT NULL DEFAULT 0")
        End If
    End Sub

    ''' <summary>
    ''' The 2006 layout of a block's inputs. Files older than 2006 kept them in a form this
    ''' program does not read; their genes start empty (the tables exist) and this is logged.
    ''' </summary>
    Public Sub ConvertToOT2006(ByVal oConn As CADOConnection, ByVal sUniqueID As String, ByVal bGA As Boolean, ByVal sPath As String)
        If oConn.TableExists(sUniqueID & "_Inputs") Then
            Log(msMODULE & ".ConvertToOT2006: the pre-2006 inputs of " & sUniqueID & " in " & sPath & " are not converted; define the genes again.")
        End If
    End Sub

#End Region

End Module
