' Runs a fixed set of chart-pattern detectors over a price series, grades each hit against
' historical hit-count and average-profit tables, and stores and serves the results for charts and
' pattern lists. Initialize must run first: it registers the detectors in the shared
' modMain.gcolPatterns sorted list and opens the classification databases. LoadSettings then
' builds matPatternInfo, whose entries line up by index with that list's key order.
' AnalyzePatterns detects, grades, prices and saves results through the shared CPatternResults
' object, and GetFinalPatterns, GetAllPatterns and PlotPatterns read them back. The settings date
' written by EditSettings or ResetPatternAnalysis decides whether analysis resumes from the last
' analysed bar or starts over.
Imports System.IO
Imports System.Drawing
Imports System.Runtime.InteropServices
Imports dao
Imports VTPatterns80
Imports VTPatternsThree80
Imports VTUtility80
Imports VTBase80
Imports VTDataStoreAPI80
Imports VTStops80

''' <summary>
''' Exposed to COM with the given class and interface identifiers; Initialize publishes an instance
''' as modMain.goPatternMgr and Dispose clears it.
''' </summary>
<ComClass("F81A0D17-C76C-46A6-8C7F-5FFFBF2EC372", "19570BB5-2E47-4D1A-9BAD-4416DC900FDB")> _
Public Class CPatternManager

  ''' <summary>
  ''' Basic classification database, opened relative to the application folder; ClassificationsDB
  ''' searches it first for a detector's strength rows.
  ''' </summary>
  Private Const DB_BASIC As String = "Database\Assistants.otd"
  ''' <summary>
  ''' Second classification database, also relative to the application folder; detectors with a
  ''' library ID or the CPRM3 flag need it before SetupAnalysis lets them run, and its lookups also
  ''' filter on the CPRM3 column.
  ''' </summary>
  Private Const DB_PCRM As String = "Patterns.otd"

  Private Const PATTERNS_TABLE As String = "Classifications"
  ''' <summary>
  ''' Primary-key index that LoadSystemStrengths seeks on, keyed by pattern name and pattern key.
  ''' </summary>
  Private Const INDEX_PK As String = "PrimaryKey"
  ''' <summary>
  ''' Bar limit used when the settings file has no MaxBars entry; it caps how far back from the last
  ''' bar analysis and the final-pattern window reach.
  ''' </summary>
  Private Const MAXBARS As Integer = 250

  ''' <summary>
  ''' One classifications row for a pattern key: how many times the key was hit and its average
  ''' profit, which SetStrengths tests against five threshold pairs.
  ''' </summary>
  Private Class CPatternStrength
    Public nHits As Integer
    Public fAvgProfit As Single

    Public Sub New(ByVal nHits As Integer, ByVal fAvgProfit As Single)
      Me.nHits = nHits
      Me.fAvgProfit = fAvgProfit
    End Sub
  End Class

  ''' <summary>
  ''' Simulated trade for one pattern result: entry at the close of the pattern's last bar, exit
  ''' where a stop system fires or at the last bar, with net percent profit, annualised return,
  ''' worst drawdown and bar count.
  ''' </summary>
  Public Structure TypePatternExitData
    Public nEntryRec As Integer
    Public nExitRec As Integer
    Public fProfit As Single
    Public fAPR As Single
    Public fWDD As Single
    Public nBars As Integer

    ''' <summary>
    ''' The caller must set nEntryRec and nExitRec on the structure first, because the profit
    ''' calculation reads those fields and not the parameters of the same names. A direction of
    ''' enuNone returns at once and leaves fProfit, fAPR and fWDD as they were.
    ''' </summary>
    Public Sub CalculateProfitStats(ByVal fEntryPrice As Single, ByVal fExitPrice As Single, ByVal nEntryRec As Integer, ByVal nExitRec As Integer, ByVal oDP As CNSDPBase, ByVal nDirection As modSignals.enuSigSign)
      Dim nTestRec As Integer
      Dim nTBO() As Integer
      Dim fWDD As Single
      Dim nNumBarsPerYear As Integer
      Dim oProfitData As IProfitData
      Dim tProfit As modProfit.TypeProfit
      Dim sNative As String = System.String.Empty

      Try

        If nDirection = modSignals.enuSigSign.enuNone Then
          Return
        End If

        ' Bars per year and the TBO array come from the series' IOTDP side and feed the annualised
        ' return.
        nNumBarsPerYear = CType(oDP, IOTDP).TradePeriodPC.NumBarsPerYear
        nTBO = CType(oDP, IOTDP).ArrTBO
        oProfitData = oDP.ProfitData

        tProfit = New modProfit.TypeProfit
        tProfit.Calculate(nTBO, nNumBarsPerYear, oProfitData, 0, nDirection, Me.nEntryRec, fEntryPrice, Me.nExitRec, fExitPrice)

        ' Net percent profit and annualised net return are read back from TypeProfit after its
        ' calculation.
        fProfit = tProfit.fPctNet
        fAPR = tProfit.fAPRNet

        ' Worst drawdown scans each bar after entry up to and including the exit bar, measured
        ' against the entry close; if nExitRec is not above nEntryRec the loop does not run and
        ' fWDD keeps its prior value.
        For nTestRec = nEntryRec + 1 To nExitRec
          If nDirection = modSignals.enuSigSign.enuLong Then
            ' Long: how far the bar's low fell below the entry close, in percent, floored at 0;
            ' e.g. entry close 50 and low 45 give (50 - 45) / 50 * 100 = 10.
            fWDD = Math.Max((oDP.Close(nEntryRec) - oDP.Low(nTestRec)) / oDP.Close(nEntryRec) * 100.0!, 0.0!)
          Else
            ' Short: how far the bar's high rose above the entry close, in percent, floored at 0;
            ' e.g. entry close 50 and high 53 give 6.
            fWDD = Math.Max((oDP.High(nTestRec) - oDP.Close(nEntryRec)) / oDP.Close(nEntryRec) * 100.0!, 0.0!)
          End If

          ' Keeps the largest excursion seen; the local fWDD shadows the field, so Me is needed to
          ' reach the stored value.
          If fWDD > Me.fWDD Then
            Me.fWDD = fWDD
          End If
        Next
      Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNative)
        modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNative, False)
      End Try
    End Sub
  End Structure

#Region "NOT 800"

  ''' <summary>
  ''' Nothing when the basic file is missing or lacks the Classifications table.
  ''' </summary>
  Private moBasicDB As Database
  ''' <summary>
  ''' Same Nothing rule for the second database; while it is Nothing, SetupAnalysis refuses library
  ''' and CPRM3 detectors.
  ''' </summary>
  Private moPRCMDB As Database
  ''' <summary>
  ''' Shared store of results and per-symbol analysis stats; the symbol selection, the final save
  ''' and the stats writes in AnalyzePatterns are made under a SyncLock on it.
  ''' </summary>
  Private moResults As CPatternResults
  ''' <summary>
  ''' Mirrored into moResults; DeletePatternResults skips deleting symbol stats while it is True,
  ''' and stat reads and writes receive it.
  ''' </summary>
  Private mbMemoryDatabase As Boolean

  ''' <summary>
  ''' Settings file path from LoadSettings; ResetPatternAnalysis does nothing while it is empty.
  ''' </summary>
  Private msSettingsPath As String
  Private moDisplaySettings As INSDisplaySettings
  ''' <summary>
  ''' One entry per registered detector in the key order of gcolPatterns, so index n here and
  ''' GetByIndex(n) there describe the same detector.
  ''' </summary>
  Private matPatternInfo() As CPatternSettings
  Private mnAssistantVisibility As CPatternPlotManager.enuPatternVisibility
  Private mnPatternVisibility As CPatternPlotManager.enuPatternVisibility
  ''' <summary>
  ''' Count of entries with bEnabled set; 0 makes AnalyzePatterns return at once and GetAllPatterns
  ''' return an empty array.
  ''' </summary>
  Private mnNumPatternsEnabled As Integer
  ''' <summary>
  ''' Number of bars at the right edge searched for final patterns when pattern visibility is
  ''' right-edge.
  ''' </summary>
  Private mnRightEdge As Integer
  Private mnPivotTerm As enuTerm
  Private mbDisplayForming As Boolean
  Private mnAssistantTextColor As Integer
  Private mbFibonacciST As Boolean
  Private mbFibonacciMT As Boolean
  Private mbFibonacciLT As Boolean
  ''' <summary>
  ''' Filter thresholds, from mnMinPatterns to mbFilterAll, are loaded from the settings file,
  ''' handed to the CPRM3 dialog, and saved only with the CPRM4 licence.
  ''' </summary>
  Private mnMinPatterns As Integer
  Private mfMinPPT As Single
  Private mfMinHR As Single
  Private mfMinAPR As Single
  Private mfMaxADD As Single
  Private mbFilterAll As Boolean
  ''' <summary>
  ''' Time of the last detection-settings change; SetupAnalysis only resumes from stats whose
  ''' analysis time is later than this.
  ''' </summary>
  Private mdSettingsDate As Date
  ''' <summary>
  ''' Bar limit from the settings file; it is also pushed to each detector as NumBarsToRun.
  ''' </summary>
  Private mnMaxBars As Integer

  ''' <summary>
  ''' Closes both databases, the results object and the display settings. The global manager
  ''' reference is cleared only when it still points at this instance, so disposing a stale manager
  ''' leaves a newer one registered.
  ''' </summary>
  Public Sub Dispose()
    Dim sNative As String = System.String.Empty

    Try

      If Me.moBasicDB IsNot Nothing Then
        Me.moBasicDB.Close()
        Me.moBasicDB = Nothing
      End If

      If Me.moPRCMDB IsNot Nothing Then
        Me.moPRCMDB.Close()
        Me.moPRCMDB = Nothing
      End If

      If Me.moResults IsNot Nothing Then
        Me.moResults.Dispose()
      End If

      If Me.moDisplaySettings IsNot Nothing Then
        CType(Me.moDisplaySettings, CNSDisplaySettings).Dispose()
        Me.moDisplaySettings = Nothing
      End If

      If modMain.goPatternMgr Is Me Then
        modMain.goPatternMgr = Nothing
      End If

    Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNative)
      modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNative, False)
    End Try
  End Sub

  ''' <summary>
  ''' Must run before LoadSettings and AnalyzePatterns: it publishes this instance, builds a new
  ''' detector list and results object, and opens the databases. Returns True on success; when a
  ''' filtered exception is logged, the function returns False.
  ''' </summary>
  Public Function Initialize() As Boolean
    Dim sNative As String = System.String.Empty

    Try

      modMain.goPatternMgr = Me

      ' The program's licence object is the one the brokerage engine made at the program's start.
      modMain.goSecurity = VTBrokerageEngine80.modBrokerageEngine.goSecurity
      modMain.goSecurity.Initialize()

      ' A fresh list replaces any earlier registration; SortedList orders entries by key, so
      ' indices follow the sorted order of these ProgID strings, not the order of the Add calls.
      modMain.gcolPatterns = New SortedList

      Me.moResults = New CPatternResults()
      Me.mbMemoryDatabase = False
      Me.moResults.MemoryDatabase = Me.mbMemoryDatabase

      ' Each key is the detector's ProgID; LoadPatternInfo later passes the key to CreateObject to
      ' build the instance its plot template holds.
      modMain.gcolPatterns.Add("VTPatterns80.CPatternCandle", New VTPatterns80.CPatternCandle())

      modMain.gcolPatterns.Add("VTPatternsThree80.CPatternCandle3", New VTPatternsThree80.CPatternCandle3())

      modMain.gcolPatterns.Add("VTPatterns80.CPatternFibonacci", New VTPatterns80.CPatternFibonacci())

      modMain.gcolPatterns.Add("VTPatternsThree80.CPatternFibonacci3", New VTPatternsThree80.CPatternFibonacci3())

      modMain.gcolPatterns.Add("VTPatterns80.CPatternGap", New VTPatterns80.CPatternGap())
      modMain.gcolPatterns.Add("VTPatternsThree80.CPatternGap3", New VTPatternsThree80.CPatternGap3())

      modMain.gcolPatterns.Add("VTPatterns80.CPatternSaucer", New VTPatterns80.CPatternSaucer())
      modMain.gcolPatterns.Add("VTPatternsThree80.CPatternSaucer3", New VTPatternsThree80.CPatternSaucer3())

      modMain.gcolPatterns.Add("VTPatterns80.CPatternVolume", New VTPatterns80.CPatternVolume())
      modMain.gcolPatterns.Add("VTPatternsThree80.CPatternVolume3", New VTPatternsThree80.CPatternVolume3())
      modMain.gcolPatterns.Add("VTPatterns80.CPatternSupportResistance", New VTPatterns80.CPatternSupportResistance())
      modMain.gcolPatterns.Add("VTPatternsThree80.CPatternSupportResistance3", New VTPatternsThree80.CPatternSupportResistance3())

      modMain.gcolPatterns.Add("VTPatterns80.CPatternConsolidations", New VTPatterns80.CPatternConsolidations())

      modMain.gcolPatterns.Add("VTPatternsThree80.CPatternConsolidations3", New VTPatternsThree80.CPatternConsolidations3())

      modMain.gcolPatterns.Add("VTPatterns80.CPatternTrendlines", New VTPatterns80.CPatternTrendlines())

      modMain.gcolPatterns.Add("VTPatternsThree80.CPatternTrendlines3", New VTPatternsThree80.CPatternTrendlines3())

      ' Six more detectors are registered only with the CPRM4 licence, which changes the list
      ' length and can shift the sorted indices of other entries.
      If modMain.goSecurity.AuthorizedCPRM4 Then

        modMain.gcolPatterns.Add("VTPatternsFour80.CPatternHeadShoulders", New VTPatternsFour80.CPatternHeadShoulders())

        modMain.gcolPatterns.Add("VTPatternsFour80.CPatternTopBottom", New VTPatternsFour80.CPatternTopBottom())

        modMain.gcolPatterns.Add("VTPatternsFour80.CPatternCupHandle", New VTPatternsFour80.CPatternCupHandle())

        modMain.gcolPatterns.Add("VTPatternsFour80.CPatternChannels", New VTPatternsFour80.CPatternChannels())

        modMain.gcolPatterns.Add("VTPatternsFour80.CPatternScallops", New VTPatternsFour80.CPatternScallops())

        modMain.gcolPatterns.Add("VTPatternsFour80.CPatternRanges", New VTPatternsFour80.CPatternRanges())

      End If

      ' Either database may stay Nothing; AnalyzePatterns needs at least one of them open.
      Me.OpenBasicDatabase()

      Me.OpenPCRMDatabase()

      Return True

    Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNative)
      modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNative, False)
    End Try
  End Function

  ''' <summary>
  ''' For each enabled and licensed detector, finds patterns on oDP (incrementally when
  ''' SetupAnalysis allows), grades and prices them, and collects them into one array saved for the
  ''' symbol; it then refreshes oPatternInfo with the final patterns at the last bar.
  ''' </summary>
  Public Sub AnalyzePatterns(ByVal sProfileName As String, ByVal oDP As CNSDPBase, ByVal oIndicatorLib As CIndicatorLibBase, ByVal oPatternInfo As CPatternInfo)
    Dim nStartRec As Integer
    Dim nPatternIdx As Integer
    Dim atResults() As CPatternBase.TypePatternResult
    Dim atFinalResults() As CPatternBase.TypePatternResult
    Dim atPrevResults() As CPatternBase.TypePatternResult
    Dim bChanged As Boolean
    Dim sNative As String = System.String.Empty
    Dim oPattern As CPatternBase
    Dim sSymbolDP As String
    Dim nMinDateIndex As Integer

    Try

      If Me.mnNumPatternsEnabled = 0 Then
        Return
      End If

      If (Me.moBasicDB Is Nothing) And _
         (Me.moPRCMDB Is Nothing) Then
        Return
      End If

      If (oDP Is Nothing) OrElse (oDP.NumRec <= 0) Then
        Return
      End If

      ' Oldest bar whose patterns survive the prior-results trim; e.g. 1000 bars with a 250-bar
      ' limit give index 999 - 250 = 749.
      nMinDateIndex = 0
      If oDP.NumRec - 1 > Me.mnMaxBars Then
        nMinDateIndex = oDP.NumRec - 1 - Me.mnMaxBars
      End If

      ' Selects the symbol and periodicity slot in the results store that the later loads, deletes
      ' and saves address.
      SyncLock moResults
        Me.moResults.SymbolIndex = Me.moResults.GetSymbolIndex(oDP.Symbol, oDP.Country, oDP.Exchange, oDP.SymbolType, oDP.Periodicity, oDP.Compression)
      End SyncLock

      sSymbolDP = oDP.Period.DescriptionTL

      ' The same index addresses both gcolPatterns and matPatternInfo.
      For nPatternIdx = 0 To gcolPatterns.Count - 1

        ' Yields to the host's event processing between detectors.
        VTBase80.goProcess.DoEvents(True)

        oPattern = CType(gcolPatterns.GetByIndex(nPatternIdx), CPatternBase)
        If Me.matPatternInfo(nPatternIdx).bEnabled Then
          ' Licence gate: a CPRM3 detector runs with the CPRM3 licence; a non-CPRM3 detector is
          ' skipped when the CPRM3 licence is held or its library is not authorised; any other
          ' case falls through and runs.
          If (oPattern.CPRM3 = True) AndAlso (goSecurity.AuthorizedCPRM3 = True) Then
          ElseIf (oPattern.CPRM3 = False) AndAlso ((goSecurity.AuthorizedCPRM3 = True) OrElse (Not goSecurity.AuthorizedSystem(oPattern.LibraryID))) Then
            Continue For
          End If

          ' Locking the detector keeps two concurrent analyses from driving the same instance at
          ' once.
          SyncLock oPattern
            ' SetupAnalysis picks the first bar to scan. False means there is nothing new to scan
            ' or a needed database is missing, so stored results are reused instead.
            If SetupAnalysis(oDP, oPattern, nStartRec) Then

              VTBase80.goProcess.ProcessMajor = TL("%1: Analyzing Patterns %2 (%3%)...", oDP.Symbol, sSymbolDP, CInt((100.0! * nPatternIdx / gcolPatterns.Count)))
              atPrevResults = Nothing
              If oPattern.UsesPriorResults Then
                ' Prior results must be read before the delete below removes them, because the
                ' detector receives them to continue from where it stopped.
                atPrevResults = moResults.LoadResults(oPattern.UniqueID, oDP)
              End If
              moResults.DeleteResultsByPattern(oPattern.UniqueID, oDP)

              atResults = oPattern.FindPatterns(oDP, oIndicatorLib, atPrevResults, nStartRec, oDP.NumRec - 1)

            Else
              ' Detectors that do not use prior results add nothing to this pass's final array.
              atResults = Nothing
              If oPattern.UsesPriorResults Then
                atResults = Me.moResults.LoadResults(oPattern.UniqueID, oDP)
              End If
            End If

            If (Not atResults Is Nothing) AndAlso (atResults.Length > 0) Then
              If oPattern.UsesPriorResults Then
                'Discard patterns which are previous to the last detection date
                DiscardOldPatterns(oDP.Date(nMinDateIndex), atResults)
              End If

              ' Strengths are set before pricing and merging so that the saved results carry their
              ' grades.
              Me.SetStrengths(nPatternIdx, atResults)

              ' Profit, APR, drawdown and bars in trade are filled into the results only with the
              ' CPRM4 licence; otherwise those fields keep what the detector set.
              If goSecurity.AuthorizedCPRM4 Then
                Me.CalculateProfitStats(oDP, oIndicatorLib, atResults)
              End If

              Me.AddToFinalResults(oPattern.UniqueID, atResults, atFinalResults)
              bChanged = True
            End If

            ' Recorded for each detector that passed the gates, even with no results, so the next
            ' SetupAnalysis can resume after this last bar.
            Me.SaveAnalysisStats(oPattern.UniqueID, oDP.Date(oDP.NumRec - 1), Now, oDP)

          End SyncLock

        End If

      Next nPatternIdx

      ' Results from all detectors are saved together once the loop ends; atFinalResults stays
      ' Nothing when none produced results.
      SyncLock moResults
        Me.moResults.SaveResults(atFinalResults, oDP.Symbol, oDP.Country, oDP.Exchange, oDP.SymbolType, oDP.Periodicity, oDP.Compression)
      End SyncLock
      Me.GetFinalPatterns(oDP, oPatternInfo)

    Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNative)
      modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNative, False)
    End Try
  End Sub

  ''' <summary>
  ''' Keeps only the results that come after the last one (counting from the end) whose formation
  ''' date is before dMinDate; with results in ascending formation-date order this drops the leading
  ''' old ones. Example: dates Jan 1, Jan 5 and Jan 10 with minimum Jan 4 stop the scan at index 0,
  ''' and the two later results are kept.
  ''' </summary>
  Private Sub DiscardOldPatterns(ByVal dMinDate As Date, ByRef atResults() As CPatternBase.TypePatternResult)
    Dim abResults() As CPatternBase.TypePatternResult
    Dim nYoungestPatternIdx As Integer

    abResults = New CPatternBase.TypePatternResult() {}

    'Exit if there is no results
    If atResults.Length <= 0 Then
      Return
    End If

    'Loop though elements until the youngest old pattern
    nYoungestPatternIdx = atResults.Length - 1
    ' The scan stops at index 0 at the latest, so the check below tells whether even the first
    ' result is recent.
    Do While nYoungestPatternIdx > 0 AndAlso atResults(nYoungestPatternIdx).dFormDate >= dMinDate
      nYoungestPatternIdx -= 1
    Loop

    If atResults(nYoungestPatternIdx).dFormDate >= dMinDate Then
      'No old pattern: keep all results
      Return
    End If

    ' The new length is Length - (index + 1); in the example, 3 - 1 = 2.
    ReDim abResults(atResults.Length - (nYoungestPatternIdx + 1) - 1)
    System.Array.Copy(atResults, nYoungestPatternIdx + 1, abResults, 0, atResults.Length - (nYoungestPatternIdx + 1))
    atResults = abResults
  End Sub

  ''' <summary>
  ''' A Nothing array against a non-Nothing one gives 1 whichever side is Nothing; otherwise the
  ''' shorter array sorts first, and equal lengths are compared element by element from the last
  ''' element back.
  ''' </summary>
  Private Function CompareResults(ByVal atResults1() As CPatternBase.TypePatternResult, ByVal atResults2() As CPatternBase.TypePatternResult) As Integer
    ' this function returns -1, 0, or 1 for atResults1 <, =, or > atResults2

    Dim nIdx As Integer
    Dim nDiff As Integer

    If (atResults1 Is Nothing) And (atResults2 Is Nothing) Then
      Return 0
    End If

    If (atResults1 Is Nothing) <> (atResults2 Is Nothing) Then
      Return 1
    End If

    nDiff = atResults1.Length.CompareTo(atResults2.Length)
    If nDiff <> 0 Then
      Return nDiff
    End If

    For nIdx = atResults1.Length - 1 To 0 Step -1
      nDiff = atResults1(nIdx).CompareTo(atResults2(nIdx))
      If nDiff <> 0 Then
        Return nDiff
      End If
    Next nIdx

    Return 0
  End Function

  ''' <summary>
  ''' Packages the current display settings, the per-pattern settings array and the results store
  ''' into a new plot manager, then adds it to the chart's price zone. The graph holds the
  ''' matPatternInfo array instance current at this call, and LoadSettings later builds a new array
  ''' that graphs already added do not see.
  ''' </summary>
  Public Sub PlotPatterns(ByVal sProfileName As String, ByVal oDP As CNSDPBase, ByVal oIndicatorLib As CIndicatorLibBase, ByVal oPlot As IOTSystemPlotEx, ByVal nStrength As enuPatternPower, ByVal dStartDate As Date, ByVal dEndDate As Date, ByVal sPatternName As String, ByVal sPatternKey As String)
    Dim oGraph As CPatternPlotManager
    Dim tPlotSettings As CPatternPlotManager.TypePatternPlotSettings
    Dim sNative As String = System.String.Empty

    Try

      ' An empty series adds no graph.
      If oDP.NumRec <= 0 Then
        Return
      End If

      tPlotSettings.sProfileName = sProfileName
      tPlotSettings.dStartDate = dStartDate

      tPlotSettings.dEndDate = dEndDate
      tPlotSettings.nStrength = nStrength

      tPlotSettings.sPatternName = sPatternName
      tPlotSettings.sPatternKey = sPatternKey

      tPlotSettings.oIndicatorLib = oIndicatorLib
      tPlotSettings.atPatternsToPlot = Me.matPatternInfo
      tPlotSettings.oDisplaySettings = Me.moDisplaySettings
      tPlotSettings.nAssistantVisibility = Me.mnAssistantVisibility

      tPlotSettings.nPatternVisibility = Me.mnPatternVisibility
      tPlotSettings.nRightEdge = Me.mnRightEdge
      tPlotSettings.nPivotTerm = Me.mnPivotTerm
      tPlotSettings.bDisplayForming = Me.mbDisplayForming
      tPlotSettings.nAssistantTextColor = Me.mnAssistantTextColor
      tPlotSettings.oResults = Me.moResults

      oGraph = New CPatternPlotManager
      oGraph.PatternPlotSettings = tPlotSettings

      oPlot.AddGraph(oGraph, enuPCDChartZone.enuChartZonePricePlot)

      Exit Sub

    Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNative)
      modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNative, False)
    End Try
  End Sub

  ''' <summary>
  ''' Builds a per-bar array in which each bar holds, for each strength level, the most recent
  ''' complete pattern that ends on or before that bar.
  ''' </summary>
  Public Sub GetAllPatterns(ByVal oDP As CNSDPBase, ByRef oPatternInfo() As CPatternInfo)
    Dim nStrength As enuPatternPower
    Dim atResults() As CPatternBase.TypePatternResult
    Dim nRecIdx As Integer
    Dim nResultIndex As Integer
    Dim nNumRec As Integer
    Dim sNative As String = System.String.Empty

    Try

      If (oDP Is Nothing) OrElse (oDP.NumRec <= 0) Then
        Return
      End If

      If Me.mnNumPatternsEnabled = 0 Then
        ' ReDim to -1 gives an empty array, not Nothing.
        ReDim oPatternInfo(-1)
        Return
      End If

      nNumRec = oDP.NumRec

      ReDim oPatternInfo(nNumRec - 1)

      'No limitations for "All patterns" here.
      'See GetFinalPatterns instead.
      For nStrength = enuPatternPower.enuPatternPower1 To enuPatternPower.enuPatternPower5
        VTBase80.goProcess.DoEvents(True)
        atResults = Me.moResults.LoadResults(oDP.Date(0), oDP.Date(nNumRec - 1), nStrength, oDP)

        ' Bars and results are walked together from the end: each result fills every remaining bar
        ' from nRecIdx down to its end date, then the walk moves to the next earlier result.
        ' Example: bars d0 to d9 with complete results ending at d3 and d7 give the d7 result to
        ' bars 9 to 7 and the d3 result to bars 6 to 3, and leave bars 2 to 0 empty. This relies
        ' on results arriving in end-date order.
        nRecIdx = nNumRec - 1

        If (Not atResults Is Nothing) AndAlso (atResults.Length > 0) Then
          For nResultIndex = atResults.Length - 1 To 0 Step -1
            Do While (nRecIdx >= 0 AndAlso oDP.Date(nRecIdx) >= atResults(nResultIndex).dEndDate) And _
                     (atResults(nResultIndex).nType = CPatternBase.enuPatternType.COMPLETE)
              If oPatternInfo(nRecIdx) Is Nothing Then
                oPatternInfo(nRecIdx) = New CPatternInfo
              End If
              oPatternInfo(nRecIdx).FinalPattern(nStrength) = atResults(nResultIndex).sDescription
              oPatternInfo(nRecIdx).FinalShortName(nStrength) = CPatternUtils.PatternShortName(CStr(atResults(nResultIndex).sPatternName))
              oPatternInfo(nRecIdx).FinalStrength(nStrength) = atResults(nResultIndex).nStrength
              oPatternInfo(nRecIdx).FinalDirection(nStrength) = CPatternUtils.DetermineDirection(atResults(nResultIndex).nDirection)
              oPatternInfo(nRecIdx).FinalDate(nStrength) = atResults(nResultIndex).dEndDate

              nRecIdx -= 1
            Loop
          Next nResultIndex
        End If

      Next nStrength

      Exit Sub

    Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNative)
      modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNative, False)
    End Try
  End Sub

  ''' <summary>
  ''' For each strength level 1 to 5, copies into oPatternInfo one complete result that passes
  ''' ValidFinalPattern and ends inside the visible window up to nEndRec. The window is the
  ''' right-edge range or the whole series, cut to mnMaxBars bars.
  ''' </summary>
  Public Sub GetFinalPatterns(ByVal oDP As CNSDPBase, ByVal oPatternInfo As CPatternInfo, ByVal nEndRec As Integer)
    Dim nStrength As enuPatternPower
    Dim atResults() As CPatternBase.TypePatternResult
    Dim nResultIdx As Integer
    Dim nStartRec As Integer
    Dim sNative As String = System.String.Empty

    Try

      ' Reset comes first so that every early return leaves an empty record rather than stale
      ' patterns.
      oPatternInfo.Reset()

      If (oDP Is Nothing) OrElse (oDP.NumRec <= 0) Then
        Return
      End If

      If Me.mnPatternVisibility = CPatternPlotManager.enuPatternVisibility.enuPatternVisibilityNone Then
        Return
      End If

      ' Clamps nEndRec so the date lookups below stay on existing bars.
      If nEndRec > oDP.NumRec - 1 Then
        nEndRec = oDP.NumRec - 1
      End If

      ' Right-edge mode: e.g. nEndRec 999 and RightEdge 20 give a start of 980; in other modes
      ' nStartRec stays 0.
      If Me.mnPatternVisibility = CPatternPlotManager.enuPatternVisibility.enuPatternVisibilityRightEdge Then
        If nEndRec - Me.mnRightEdge + 1 > 0 Then
          nStartRec = nEndRec - Me.mnRightEdge + 1
        Else
          nStartRec = 0
        End If
      End If

      ' Window cap: with start 0, end 999 and a 250-bar limit, the start becomes 750.
      If nEndRec - nStartRec + 1 > Me.mnMaxBars Then
        nStartRec = nEndRec - Me.mnMaxBars + 1
      End If

      ' One load at the lowest strength serves all five levels; ValidFinalPattern filters the
      ' higher levels by each result's strength.
      atResults = Me.moResults.LoadResults(oDP.Date(nStartRec), oDP.Date(nEndRec), enuPatternPower.enuPatternPower1, oDP)
      If (atResults Is Nothing) OrElse (atResults.Length = 0) Then
        Return
      End If

      ' A result of strength 4 qualifies for levels 1 to 4, so the same result can fill several
      ' levels.
      For nStrength = enuPatternPower.enuPatternPower1 To enuPatternPower.enuPatternPower5
        ' Scanning from the end and stopping at the first valid result picks the last qualifying
        ' element for each level.
        For nResultIdx = atResults.Length - 1 To 0 Step -1
          If Me.ValidFinalPattern(oDP, atResults(nResultIdx), nStrength, nStartRec, nEndRec) Then
            oPatternInfo.FinalPattern(nStrength) = atResults(nResultIdx).sDescription
            oPatternInfo.FinalShortName(nStrength) = CPatternUtils.PatternShortName(CStr(atResults(nResultIdx).sPatternName))
            oPatternInfo.FinalStrength(nStrength) = atResults(nResultIdx).nStrength
            oPatternInfo.FinalDirection(nStrength) = CPatternUtils.DetermineDirection(atResults(nResultIdx).nDirection)
            oPatternInfo.FinalDate(nStrength) = atResults(nResultIdx).dEndDate
            Exit For
          End If
        Next
      Next

    Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNative)
      modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNative, False)
    End Try
  End Sub

  ''' <summary>
  ''' Final patterns as of the last bar of the series.
  ''' </summary>
  Public Sub GetFinalPatterns(ByVal oDP As CNSDPBase, ByRef oPatternInfo As CPatternInfo)
    Dim sNative As String = System.String.Empty

    Try
      Me.GetFinalPatterns(oDP, oPatternInfo, oDP.NumRec - 1)
    Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNative)
      modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNative, False)
    End Try
  End Sub

  ''' <summary>
  ''' The detector must be enabled and pass its final-list and term settings, which are set per
  ''' sub-pattern for CPRM3 detectors and also need the CPRM3 licence. The result must be complete
  ''' and strong enough, its start must be found in the series, and its end must fall within
  ''' nStartRec..nEndRec.
  ''' </summary>
  Private Function ValidFinalPattern(ByVal oDP As CNSDPBase, ByVal tResult As CPatternBase.TypePatternResult, ByVal nStrength As enuPatternPower, ByVal nStartRec As Integer, ByVal nEndRec As Integer) As Boolean
    Dim nPatternIndex As Integer
    Dim nEndRecIndex As Integer
    Dim nStartRecIndex As Integer
    Dim bValid As Boolean

    ' all final pattern filters must be placed here
    ' not in the pattern plot manager which is no longer
    ' responsible for applying pattern filters

    bValid = True
    ' Maps the stored pattern name, the one AddToFinalResults stamps, to an index into
    ' matPatternInfo.
    nPatternIndex = CPatternUtils.PatternIndex(tResult.sPatternName)

    If Not matPatternInfo(nPatternIndex).bEnabled Then
      Return False
    End If

    ' Pattern length in bars comes from these record lookups; a negative start index fails a check
    ' further down.
    nStartRecIndex = oDP.FindRecordByDate(tResult.dStartDate)
    nEndRecIndex = oDP.FindRecordByDate(tResult.dEndDate)

    If matPatternInfo(nPatternIndex).Pattern.CPRM3 Then
      If goSecurity.AuthorizedCPRM3 Then
        Dim tSubPattern As CSubPatternSettings
        Dim sCode As String

        ' CPRM3 results carry a key from which the detector derives the sub-pattern code that
        ' selects its own settings; a code with no sub-pattern entry rejects the result.
        sCode = matPatternInfo(nPatternIndex).Pattern.GetPatternCodeFromKey(tResult.sPatternKey)

        If matPatternInfo(nPatternIndex).colSubPatterns.ContainsKey(sCode) Then
          tSubPattern = matPatternInfo(nPatternIndex).colSubPatterns.Item(sCode)
          ' Length in bars is end - start + 1, e.g. records 100 to 110 give 11, and it is tested
          ' against the sub-pattern's term.
          If bValid AndAlso tSubPattern.Enabled AndAlso tSubPattern.DisplayInFL AndAlso CPatternUtils.WithinTerm(nEndRecIndex - nStartRecIndex + 1, tSubPattern.PatternTerm) Then
            bValid = True
          Else
            bValid = False
          End If
        Else
          bValid = False
        End If
      Else
        bValid = False
      End If
    Else
      ' Non-CPRM3 detectors use the pattern-level final-list flag and term instead.
      bValid = bValid And matPatternInfo(nPatternIndex).bDisplayInFL
      bValid = bValid And CPatternUtils.WithinTerm(nEndRecIndex - nStartRecIndex + 1, matPatternInfo(nPatternIndex).nPatternTerm)
    End If

    bValid = bValid And (tResult.nType = CPatternBase.enuPatternType.COMPLETE)
    bValid = bValid And (tResult.nStrength >= nStrength)
    bValid = bValid And (nStartRecIndex >= 0)
    ' The end must fall inside the window GetFinalPatterns chose.
    bValid = bValid And (nEndRecIndex >= nStartRec)
    bValid = bValid And (nEndRecIndex <= nEndRec)

    Return bValid
  End Function

  ''' <summary>
  ''' Stamps the settings date with the current time, both in memory and in the settings file.
  ''' SetupAnalysis then no longer trusts earlier analysis stats, and the next run of each detector
  ''' starts from the beginning of its bar window.
  ''' </summary>
  Public Sub ResetPatternAnalysis()
    Dim oIni As CIni
    Dim sNative As String = System.String.Empty
    Try

      If (Me.msSettingsPath Is Nothing) OrElse (Me.msSettingsPath.Length = 0) Then
        Return
      End If

      oIni = New CIni(Me.msSettingsPath, "Ini")

      Me.mdSettingsDate = Now
      oIni.SaveData("Patterns", "SettingsDate", Me.mdSettingsDate)

      oIni.Dispose()
    Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNative)
      modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNative, False)
    End Try

  End Sub

  ''' <summary>
  ''' Deletes the symbol's stored analysis stats, which SetupAnalysis reads in order to resume;
  ''' stored results are left in place.
  ''' </summary>
  Public Sub ResetSymbolAnalysis(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType)
    Dim sNative As String = System.String.Empty

    Try
      Me.moResults.DeleteSymbolStat(sSymbol, sCountry, sExchange, nSymbolType)

    Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNative)
      modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNative, False)
    End Try

  End Sub

  ''' <summary>
  ''' Removes the symbol's stored results and, outside memory-database mode, its analysis stats as
  ''' well.
  ''' </summary>
  Public Sub DeletePatternResults(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType)
    Dim sNative As String = System.String.Empty

    Try

      Me.moResults.DeleteResultsBySymbol(sSymbol, sCountry, sExchange, nSymbolType)

      If Not Me.mbMemoryDatabase Then
        Me.moResults.DeleteSymbolStat(sSymbol, sCountry, sExchange, nSymbolType)
      End If

    Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNative)
      modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNative, False)
    End Try
  End Sub

  ''' <summary>
  ''' Reads display and filter settings from the file at sPath, rebuilds the display settings and
  ''' the per-pattern settings, then clears the results cache. It needs Initialize to have run,
  ''' because LoadPatternInfo walks gcolPatterns and updates moResults.
  ''' </summary>
  Public Sub LoadSettings(ByVal sPath As String)
    Dim oIni As CIni
    Dim sNative As String = System.String.Empty

    Try

      Me.msSettingsPath = sPath
      oIni = New CIni(Me.msSettingsPath, "Ini")
      oIni.SwitchToMemory()

      ' The previous display settings are disposed before they are replaced.
      If Me.moDisplaySettings IsNot Nothing Then
        CType(Me.moDisplaySettings, CNSDisplaySettings).Dispose()
      End If
      Me.moDisplaySettings = New CNSDisplaySettings(oIni)

      ' These LoadData defaults are the current field values, so a missing key keeps the value
      ' already in memory.
      Me.mnAssistantVisibility = CType(oIni.LoadData("Patterns", "AssistantVisibility", Me.mnAssistantVisibility), CPatternPlotManager.enuPatternVisibility)

      ' Without the patterns or CPRM3 licence, visibility is forced to right-edge and only the
      ' edge width is read.
      If goSecurity.AuthorizedPatterns Or goSecurity.AuthorizedCPRM3 Then
        Me.mnPatternVisibility = CType(oIni.LoadData("Patterns", "PatternVisibility", Me.mnPatternVisibility), CPatternPlotManager.enuPatternVisibility)
        Me.mnRightEdge = oIni.LoadData("Patterns", "RightEdge", Me.mnRightEdge)
      Else
        Me.mnPatternVisibility = CPatternPlotManager.enuPatternVisibility.enuPatternVisibilityRightEdge
        Me.mnRightEdge = oIni.LoadData("Patterns", "RightEdge", Me.mnRightEdge)
      End If

      Me.mnPivotTerm = CType(oIni.LoadData("Patterns", "PivotTerm", Me.mnPivotTerm), enuTerm)
      Me.mbDisplayForming = oIni.LoadData("Patterns", "DisplayForming", Me.mbDisplayForming)
      ' The default text colour is navy, in Win32 colour form.
      Me.mnAssistantTextColor = oIni.LoadData("Patterns", "AssistantTextColor", ColorTranslator.ToWin32(Color.Navy))
      Me.mbFibonacciST = oIni.LoadData("Patterns", "FibonacciST", False)
      Me.mbFibonacciMT = oIni.LoadData("Patterns", "FibonacciMT", False)
      Me.mbFibonacciLT = oIni.LoadData("Patterns", "FibonacciLT", False)
      Me.mnMinPatterns = oIni.LoadData("Patterns", "MinPatterns", 0)
      Me.mfMinPPT = CSng(oIni.LoadData("Patterns", "MinPPT", 0.0))
      Me.mfMinHR = CSng(oIni.LoadData("Patterns", "MinHR", 0.0))
      Me.mfMinAPR = CSng(oIni.LoadData("Patterns", "MinAPR", 0.0))
      ' The maximum drawdown threshold defaults to 10, and the other thresholds default to 0.
      Me.mfMaxADD = CSng(oIni.LoadData("Patterns", "MaxADD", 10.0))

      Me.mbFilterAll = oIni.LoadData("Patterns", "FilterAll", False)
      ' A 1970 default lets any recorded analysis time count as newer, so incremental analysis
      ' works until a reset or a settings change.
      Me.mdSettingsDate = oIni.LoadData("Patterns", "SettingsDate", #1/1/1970#)
      Me.mnMaxBars = oIni.LoadData("Patterns", "MaxBars", MAXBARS)

      ' Builds a new matPatternInfo array in place of the old one.
      Me.LoadPatternInfo(matPatternInfo)

      'Reset Cache
      Me.moResults.ResetCache()

    Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNative)
      modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNative, False)
    End Try

  End Sub

  ''' <summary>
  ''' Only drops the results cache; settings and databases stay loaded.
  ''' </summary>
  Public Sub CloseProfile()
    Dim sNative As String = System.String.Empty

    Try
      If Me.moResults IsNot Nothing Then
        Me.moResults.ResetCache()
      End If
    Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNative)
      modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNative, False)
    End Try

  End Sub

  ''' <summary>
  ''' Shows the settings dialog that matches the licence, writes the edited values to the settings
  ''' file and refreshes derived state. It reports through bChangedPatterns and bChangedDisplay
  ''' whether detection or display settings changed; a detection change stamps a new settings date,
  ''' which makes analysis start over.
  ''' </summary>
  Public Sub EditSettings(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef bChangedPatterns As Boolean, ByRef bChangedDisplay As Boolean)
    Dim colSettings As CPatternSettings()
    Dim bFibonacciLT As Boolean
    Dim bFibonacciMT As Boolean
    Dim bFibonacciST As Boolean
    Dim bDisplayForming As Boolean
    Dim nAssistantTextColor As Integer
    Dim nMaxBarsToRun As Integer
    Dim nIdx As Integer
    Dim nIdx2 As Integer
    Dim nRightEdge As Integer
    Dim nAssistantVisibility As CPatternPlotManager.enuPatternVisibility
    Dim nPatternVisibility As CPatternPlotManager.enuPatternVisibility
    Dim nPivotTerm As enuTerm
    Dim oIni As CIni
    Dim frmEdit As frmPatterns
    Dim frmEdit3 As frmPatternsCPRM3
    Dim frmEditNoPRCM As frmPatternsNoPRCM
    Dim sNative As String = System.String.Empty
    Dim sPatternCode As String
    Dim oPattern As CPatternBase

    Try

      oIni = New CIni(Me.msSettingsPath, "Ini")

      bChangedPatterns = False
      bChangedDisplay = False

      ' Cloning the array alone would share the settings objects with matPatternInfo, so each
      ' element is cloned too, which leaves a snapshot for the change check at the end.
      colSettings = CType(Me.matPatternInfo.Clone(), CPatternSettings())
      For nIdx = 0 To colSettings.Length - 1
        colSettings(nIdx) = CType(colSettings(nIdx).Clone(), CPatternSettings)
      Next nIdx

      ' Old display values, compared after the dialog to set bChangedDisplay.
      nAssistantVisibility = mnAssistantVisibility
      nPatternVisibility = mnPatternVisibility
      nRightEdge = mnRightEdge
      nPivotTerm = Me.mnPivotTerm
      bDisplayForming = Me.mbDisplayForming
      nAssistantTextColor = Me.mnAssistantTextColor
      bFibonacciST = Me.mbFibonacciST
      bFibonacciMT = Me.mbFibonacciMT
      bFibonacciLT = Me.mbFibonacciLT
      ' Old bar limit, used to decide whether detectors need a new NumBarsToRun.
      nMaxBarsToRun = Me.mnMaxBars

      ' Each dialog receives the fields and writes edits back through GetDisplaySettings. The
      ' CPRM3 dialog also covers the filter thresholds; the dialog for users without the patterns
      ' licence leaves pattern visibility and the bar limit alone.
      If goSecurity.AuthorizedCPRM3 Then
        frmEdit3 = New frmPatternsCPRM3
        frmEdit3.Initialize(Me.msSettingsPath, Me.matPatternInfo, mnAssistantVisibility, mnPatternVisibility, mnMaxBars, mnRightEdge, mnPivotTerm, mbDisplayForming, mnAssistantTextColor, mbFibonacciST, mbFibonacciMT, mbFibonacciLT, mnMinPatterns, mfMinPPT, mfMinHR, mfMinAPR, mfMaxADD, mbFilterAll, nPeriodicity, nCompression)
        frmEdit3.ShowDialog()
        frmEdit3.GetDisplaySettings(mnAssistantVisibility, mnPatternVisibility, mnMaxBars, mnRightEdge, mnPivotTerm, mbDisplayForming, mnAssistantTextColor, mbFibonacciST, mbFibonacciMT, mbFibonacciLT, mnMinPatterns, mfMinPPT, mfMinHR, mfMinAPR, mfMaxADD, mbFilterAll)
        frmEdit3.Dispose()

      ElseIf goSecurity.AuthorizedPatterns Then
        frmEdit = New frmPatterns
        frmEdit.Initialize(Me.msSettingsPath, Me.matPatternInfo, mnAssistantVisibility, mnPatternVisibility, mnMaxBars, mnRightEdge, mnPivotTerm, mbDisplayForming, mnAssistantTextColor, mbFibonacciST, mbFibonacciMT, mbFibonacciLT)
        frmEdit.ShowDialog()
        frmEdit.GetDisplaySettings(mnAssistantVisibility, mnPatternVisibility, mnMaxBars, mnRightEdge, mnPivotTerm, mbDisplayForming, mnAssistantTextColor, mbFibonacciST, mbFibonacciMT, mbFibonacciLT)
        frmEdit.Dispose()
      Else
        frmEditNoPRCM = New frmPatternsNoPRCM
        frmEditNoPRCM.Initialize(Me.msSettingsPath, Me.matPatternInfo, mnAssistantVisibility, mnPatternVisibility, mnRightEdge, mnPivotTerm, mbDisplayForming, mnAssistantTextColor, mbFibonacciST, mbFibonacciMT, mbFibonacciLT)
        frmEditNoPRCM.ShowDialog()
        frmEditNoPRCM.GetDisplaySettings(mnAssistantVisibility, mnRightEdge, mnPivotTerm, mbDisplayForming, mnAssistantTextColor, mbFibonacciST, mbFibonacciMT, mbFibonacciLT)
        frmEditNoPRCM.Dispose()
      End If

      goMouse.Busy()

      ' save the settings to the .ini file
      oIni.SaveData("Patterns", "MaxBars", Me.mnMaxBars)

      oIni.SaveData("Patterns", "AssistantVisibility", Me.mnAssistantVisibility)
      oIni.SaveData("Patterns", "PatternVisibility", Me.mnPatternVisibility)
      oIni.SaveData("Patterns", "RightEdge", Me.mnRightEdge)
      oIni.SaveData("Patterns", "PivotTerm", Me.mnPivotTerm)
      oIni.SaveData("Patterns", "DisplayForming", Me.mbDisplayForming)
      oIni.SaveData("Patterns", "AssistantTextColor", Me.mnAssistantTextColor)
      oIni.SaveData("Patterns", "FibonacciST", Me.mbFibonacciST)
      oIni.SaveData("Patterns", "FibonacciMT", Me.mbFibonacciMT)
      oIni.SaveData("Patterns", "FibonacciLT", Me.mbFibonacciLT)

      ' Filter thresholds are written only with the CPRM4 licence.
      If goSecurity.AuthorizedCPRM4 Then
        oIni.SaveData("Patterns", "MinPatterns", Me.mnMinPatterns)
        oIni.SaveData("Patterns", "MinPPT", Me.mfMinPPT)
        oIni.SaveData("Patterns", "MinHR", Me.mfMinHR)
        oIni.SaveData("Patterns", "MinAPR", Me.mfMinAPR)
        oIni.SaveData("Patterns", "MaxADD", Me.mfMaxADD)
        oIni.SaveData("Patterns", "FilterAll", Me.mbFilterAll)
      End If

      ' setting MaxBarsToRun on each pattern is a bit expensive
      ' so only do it if changed
      If Me.mnMaxBars <> nMaxBarsToRun Then
        For Each oPattern In gcolPatterns.Values
          oPattern.NumBarsToRun = Me.mnMaxBars
        Next
      End If

      ' The enabled count is recomputed from the edited settings and passed on to the results
      ' store.
      Me.mnNumPatternsEnabled = 0
      For nIdx = 0 To Me.matPatternInfo.Length - 1
        If Me.matPatternInfo(nIdx).bEnabled Then
          Me.mnNumPatternsEnabled += 1
        End If
      Next nIdx

      Me.moResults.NumPatterns = Me.mnNumPatternsEnabled

      ' Each detector's settings go to a section named from an optional CPRM3_ prefix, then
      ' Patterns_, then its UniqueID.
      For nIdx = 0 To Me.matPatternInfo.Length - 1
        oPattern = CType(Me.matPatternInfo(nIdx).oPlotInfo.Plottable, CPatternBase)

        Dim sSec As String
        sSec = ""
        If Me.matPatternInfo(nIdx).bCPRM3 Then
          sSec &= "CPRM3_"
        End If
        sSec &= "Patterns_"

        Call VTUtility80.CPlottableUtil.SavePlottable(oPattern, False, True, oIni, sSec & CType(oPattern, CPatternBase).UniqueID)

        ' For a CPRM3 detector without the CPRM3 licence, the jump skips only the Enabled write.
        If (CType(oPattern, CPatternBase).CPRM3 = True) AndAlso (goSecurity.AuthorizedCPRM3) Then
          'OK Indeed Do nothing
        ElseIf (CType(oPattern, CPatternBase).CPRM3 = True) Then

          GoTo FinishUp
        End If

        ' Enabled is keyed by the detector's Name under Patterns_, unlike the other keys, which
        ' matches where LoadPatternInfo reads it.
        oIni.SaveData("Patterns_" & oPattern.Name, "Enabled", Me.matPatternInfo(nIdx).bEnabled)

FinishUp:

        oIni.SaveData(sSec & CType(oPattern, CPatternBase).UniqueID, "DisplayInFL", Me.matPatternInfo(nIdx).bDisplayInFL)
        oIni.SaveData(sSec & CType(oPattern, CPatternBase).UniqueID, "Term", Me.matPatternInfo(nIdx).nPatternTerm)
        oIni.SaveData(sSec & CType(oPattern, CPatternBase).UniqueID, "CPRM3", Me.matPatternInfo(nIdx).bCPRM3)

        If goSecurity.AuthorizedPatterns Or goSecurity.AuthorizedCPRM3 Then
          'this code contains a "TRIAL EXPIRED" test.  only execute if authorized
          oIni.SaveData(sSec & CType(oPattern, CPatternBase).UniqueID, "CustomStrength", Me.matPatternInfo(nIdx).bCustomStrength)

          ' Keys numbered 1 to 5 hold threshold array slots 0 to 4.
          For nIdx2 = 1 To 5
            oIni.SaveData(sSec & CType(oPattern, CPatternBase).UniqueID, "MinHits" & nIdx2, Me.matPatternInfo(nIdx).anMinHits(nIdx2 - 1))
            oIni.SaveData(sSec & CType(oPattern, CPatternBase).UniqueID, "MinProfit" & nIdx2, Me.matPatternInfo(nIdx).afMinProfit(nIdx2 - 1))
          Next
        End If
        ' save all subPattern settings if authorized...same as above
        If goSecurity.AuthorizedCPRM3 Then
          For Each subPattern As CSubPatternSettings In matPatternInfo(nIdx).colSubPatterns.Values
            sPatternCode = sSec & CType(oPattern, CPatternBase).UniqueID & "_" & subPattern.PatternCode
            oIni.SaveData(sPatternCode, "Enabled", subPattern.Enabled)
            oIni.SaveData(sPatternCode, "DisplayInFL", subPattern.DisplayInFL)
            oIni.SaveData(sPatternCode, "Term", CInt(subPattern.PatternTerm))
          Next
        End If
      Next nIdx

      ' For CPRM3 detectors without the CPRM3 licence, the in-memory Enabled flag is read back
      ' from the file, so any edit made in the dialog is discarded.
      For nIdx = 0 To Me.matPatternInfo.Length - 1
        oPattern = CType(Me.matPatternInfo(nIdx).oPlotInfo.Plottable, CPatternBase)

        If (CType(oPattern, CPatternBase).CPRM3 = True) And (goSecurity.AuthorizedCPRM3 = False) Then
          Me.matPatternInfo(nIdx).bEnabled = oIni.LoadData("Patterns_" & oPattern.Name, "Enabled", False)
        End If
      Next nIdx
      ' Check if changed and save settings date
      For nIdx = 0 To Me.matPatternInfo.Length - 1
        ' Each settings entry is compared with its snapshot, and the first difference ends the
        ' loop.
        bChangedPatterns = (Me.matPatternInfo(nIdx).CompareTo(colSettings(nIdx)) <> 0)
        If bChangedPatterns Then
          Exit For
        End If
      Next nIdx

      ' A new bar limit also counts as a detection change.
      bChangedPatterns = bChangedPatterns OrElse (Me.mnMaxBars <> nMaxBarsToRun)

      ' A new settings date makes SetupAnalysis ignore earlier stats, so detectors rescan from the
      ' start of their bar window.
      If bChangedPatterns Then
        Me.mdSettingsDate = Now
        oIni.SaveData("Patterns", "SettingsDate", Me.mdSettingsDate)
      End If

      oIni.SwitchToMemory()

      If Me.moDisplaySettings IsNot Nothing Then
        CType(Me.moDisplaySettings, CNSDisplaySettings).Dispose()
      End If
      Me.moDisplaySettings = New CNSDisplaySettings(oIni)

      ' A right-edge change is reported as a detection change too, but it is ORed in after the
      ' settings date is saved, so it does not force re-analysis.
      bChangedPatterns = bChangedPatterns Or (Me.mnRightEdge <> nRightEdge)
      bChangedDisplay = (Me.mnRightEdge <> nRightEdge) OrElse _
                        (Me.mnAssistantVisibility <> nAssistantVisibility) OrElse _
                        (Me.mnPatternVisibility <> nPatternVisibility) OrElse _
                        (Me.mnPivotTerm <> nPivotTerm) OrElse _
                        (Me.mbDisplayForming <> bDisplayForming) OrElse _
                        (Me.mnAssistantTextColor <> nAssistantTextColor) OrElse _
                        (Me.mbFibonacciST <> bFibonacciST) OrElse _
                        (Me.mbFibonacciMT <> bFibonacciMT) OrElse _
                        (Me.mbFibonacciLT <> bFibonacciLT)

      goMouse.Done()
      Exit Sub

    Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNative)
      modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNative, False)
    End Try
  End Sub

  ''' <summary>
  ''' The output arrays are emptied first, so callers get empty arrays and a return of 0 when there
  ''' is no results store; otherwise the store's query fills the ByRef arrays and supplies the
  ''' return value.
  ''' </summary>
  Public Function GetPatternExamples(ByVal sPatternDesc As String, ByVal nStrength As enuPatternPower, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef asSymbol() As String, ByRef asCountry() As String, ByRef asExchange() As String, ByRef anSymbolType() As enuSymbolType, ByRef adStartDate() As Date, ByRef adEndDate() As Date, ByRef asKeys() As String) As Integer
    Dim rLastAnalysis As ArrayList
    Dim sNative As String = System.String.Empty

    Try

      asSymbol = New String() {}
      asCountry = New String() {}
      asExchange = New String() {}
      anSymbolType = New enuSymbolType() {}

      adStartDate = New Date() {}
      adEndDate = New Date() {}

      If (Me.moResults Is Nothing) Then
        Exit Function
      End If

      GetPatternExamples = Me.moResults.LoadResults(sPatternDesc, nStrength, CPatternBase.enuPatternType.COMPLETE, nPeriodicity, nCompression, asSymbol, asCountry, asExchange, anSymbolType, adStartDate, adEndDate, asKeys, rLastAnalysis)

      Exit Function
    Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNative)
      modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNative, False)
    End Try
  End Function

  ''' <summary>
  ''' Runs the same results query with an empty description, strength level 1 and no output arrays,
  ''' and returns only the list the store fills in its last argument.
  ''' </summary>
  Public Function GetPatternsForStats(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As System.Collections.ArrayList
    Dim rLastAnalysis As ArrayList
    Dim sNative As String = System.String.Empty

    Try

      Me.moResults.LoadResults("", enuPatternPower.enuPatternPower1, CPatternBase.enuPatternType.COMPLETE, nPeriodicity, nCompression, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, rLastAnalysis)

      Return rLastAnalysis

    Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNative)
      modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNative, False)
    End Try
  End Function

  ''' <summary>
  ''' Returns a deep copy of the per-pattern settings, so callers can change it without touching the
  ''' live settings.
  ''' </summary>
  Public Function GetPatternInfo() As CPatternSettings()
    Dim tPatternInfo() As CPatternSettings
    Dim nPattern As Integer
    Dim sNative As String = System.String.Empty

    Try

      ReDim tPatternInfo(gcolPatterns.Count - 1)

      tPatternInfo = CType(Me.matPatternInfo.Clone(), CPatternSettings())
      For nPattern = 0 To tPatternInfo.Length - 1
        tPatternInfo(nPattern) = CType(tPatternInfo(nPattern).Clone(), CPatternSettings)
      Next nPattern

      GetPatternInfo = tPatternInfo

      Exit Function

    Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNative)
      modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNative, False)
    End Try
  End Function

  ''' <summary>
  ''' Rebuilds the per-pattern settings in gcolPatterns key order. For each detector it reads
  ''' settings and sub-pattern settings from the file, creates the detector instance its plot
  ''' template holds, and loads the detector's strength table; it also recounts the enabled
  ''' detectors. Exceptions are not caught here and reach the handler in LoadSettings.
  ''' </summary>
  Private Sub LoadPatternInfo(ByRef atPatternInfo() As CPatternSettings)
    Dim oIni As CIni
    Dim nIdx As Integer
    Dim oDB As Database
    Dim oRecordset As Recordset
    Dim bBasic As Boolean
    Dim sSQL As String
    Dim sKey As String
    Dim sSection As String
    Dim sCodes() As String
    Dim nIdx2 As Integer
    Dim oPattern As CPatternBase
    Dim oSubPattern As CSubPatternSettings

    oIni = New CIni(Me.msSettingsPath, "Ini")

    ' nIdx starts at 0 and advances once per detector, so the entries follow the list's key order.
    ReDim atPatternInfo(gcolPatterns.Count - 1)

    Me.mnNumPatternsEnabled = 0

    For Each oPattern In gcolPatterns.Values
      ' The registered instance gets the current bar limit.
      oPattern.NumBarsToRun = Me.mnMaxBars

      atPatternInfo(nIdx) = New CPatternSettings
      With atPatternInfo(nIdx)
        .oPlotInfo = New CPlotTemplate(enuPlotType.enuPlotTypePatterns)
        .oPlotInfo.ProgID = CStr(gcolPatterns.GetKey(nIdx))
        ' CreateObject builds a new instance from the ProgID key, separate from the one in
        ' gcolPatterns; from here on oPattern refers to that new instance.
        oPattern = CType(CreateObject(.oPlotInfo.ProgID), VTBase80.CPatternBase)
        .oPlotInfo.Plottable = oPattern

        sSection = ""
        If oPattern.CPRM3 Then
          sSection &= "CPRM3_"
        End If
        sSection &= "Patterns_"

        ' create subPattern settings for each structure
        sCodes = oPattern.GetAllPatternCodes
        ' Each sub-pattern defaults to enabled, shown in the final list, with term None.
        For nIdx2 = 0 To sCodes.Length - 1
          oSubPattern = New CSubPatternSettings
          oSubPattern.PatternCode = sCodes(nIdx2)

          sKey = sSection & oPattern.UniqueID & "_" & oSubPattern.PatternCode
          oSubPattern.Name = oPattern.PatternDescriptionFromCode(sCodes(nIdx2))
          oSubPattern.UniqueID = oPattern.UniqueID
          oSubPattern.Enabled = oIni.LoadData(sKey, "Enabled", True)
          oSubPattern.DisplayInFL = oIni.LoadData(sKey, "DisplayInFL", True)
          oSubPattern.PatternTerm = CType(oIni.LoadData(sKey, "Term", enuTerm.enuTermNone), CPatternPlotManager.enuPatternTerm)
          .colSubPatterns.Add(oSubPattern.PatternCode, oSubPattern)
        Next

        ' A detector defaults to disabled when the file has no entry for it.
        .bEnabled = oIni.LoadData("Patterns_" & oPattern.Name, "Enabled", False)
        .nPatternTerm = CType(oIni.LoadData(sSection & oPattern.UniqueID, "Term", enuTerm.enuTermNone), CPatternPlotManager.enuPatternTerm)
        .bDisplayInFL = oIni.LoadData(sSection & oPattern.UniqueID, "DisplayInFL", True)
        .bCPRM3 = oPattern.CPRM3
        .bCustomStrength = oIni.LoadData(sSection & oPattern.UniqueID, "CustomStrength", False)
        .anMinHits = New Integer(4) {}
        .afMinProfit = New Single(4) {}
        .anMinHitsAuto = New Integer(4) {}
        .afMinProfitAuto = New Single(4) {}

        ' Default custom thresholds are 5 hits at every level and minimum profits of 0, 2, 4, 6
        ' and 8 for levels 1 to 5; the automatic set comes from the detector's own defaults.
        For nIdx2 = 1 To 5
          .anMinHits(nIdx2 - 1) = oIni.LoadData(sSection & oPattern.UniqueID, "MinHits" & nIdx2, 5)
          .afMinProfit(nIdx2 - 1) = oIni.LoadData(sSection & oPattern.UniqueID, "MinProfit" & nIdx2, CSng(2 * (nIdx2 - 1)))
          .anMinHitsAuto(nIdx2 - 1) = oPattern.MinHitsDefault(nIdx2 - 1)
          .afMinProfitAuto(nIdx2 - 1) = oPattern.MinProfitDefault(nIdx2 - 1)
        Next nIdx2

        ' Plot settings for the template's detector are read from the same section.
        CPlottableUtil.LoadPlottable(CType(atPatternInfo(nIdx).oPlotInfo.Plottable, CPlottableBase), True, True, oIni, sSection & atPatternInfo(nIdx).Pattern.UniqueID)

        ' bBasic reports which database answered, and it decides below whether the query also
        ' filters on CPRM3.
        oDB = ClassificationsDB(oPattern.UniqueID, oPattern.CPRM3, bBasic)
        ' The table maps each pattern key to its hits and average profit. It stays empty when no
        ' database has rows for this detector, and SetStrengths then leaves grades untouched.
        .colStrength = New SortedList(500)

        If Not (oDB Is Nothing) Then
          ' SQLFixup is applied to the name before it is quoted into the statement.
          sSQL = String.Format("SELECT [PatternKey], [Hits], [AvgProfit] FROM [{0}] WHERE [PatternName]='{1}'", PATTERNS_TABLE, modDBUtils.SQLFixup(oPattern.UniqueID))
          If bBasic = False Then
            sSQL &= String.Format(" And [CPRM3] = {0}", .bCPRM3)
          End If

          oRecordset = oDB.OpenRecordset(sSQL, RecordsetTypeEnum.dbOpenForwardOnly, RecordsetOptionEnum.dbReadOnly)
          Do While Not oRecordset.EOF
            ' SortedList.Add throws on a repeated pattern key.
            .colStrength.Add(CStr(oRecordset.Fields("PatternKey").Value), New CPatternStrength(CInt(oRecordset.Fields("Hits").Value), CSng(oRecordset.Fields("AvgProfit").Value)))
            oRecordset.MoveNext()
          Loop
          oRecordset.Close()
        End If

        If .bEnabled Then
          Me.mnNumPatternsEnabled += 1
        End If
      End With
      nIdx += 1
    Next oPattern

    Me.moResults.NumPatterns = Me.mnNumPatternsEnabled

    oIni.Dispose()

  End Sub

  ''' <summary>
  ''' Maps a term to its Fibonacci flag; any other term gives False.
  ''' </summary>
  Public Function FibonacciEnabled(ByVal nTerm As enuTerm) As Boolean
    Dim sNative As String = System.String.Empty

    Try

      Select Case nTerm
        Case enuTerm.enuTermShort
          Return Me.mbFibonacciST
        Case enuTerm.enuTermMedium
          Return Me.mbFibonacciMT
        Case enuTerm.enuTermLong
          Return Me.mbFibonacciLT
        Case Else
          Return False
      End Select
    Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNative)
      modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNative, False)
    End Try
  End Function

  ''' <summary>
  ''' Chooses the first bar a detector should scan, and returns False when there is nothing to scan
  ''' or a needed database is missing. An incremental start needs valid stats, a detector that uses
  ''' prior results, a last analysed bar inside the series after its first bar, and an analysis time
  ''' later than the settings date; e.g. a last analysed bar at record 990 gives a start of 991.
  ''' Otherwise the start is 0, and in every case it is pulled forward to at most mnMaxBars bars
  ''' before the last.
  ''' </summary>
  Private Function SetupAnalysis(ByVal oDP As CNSDPBase, ByVal oPattern As CPatternBase, ByRef nStartRec As Integer) As Boolean
    Dim dLastBarDate As Date
    Dim dAnalysisDate As Date
    Dim bValidStats As Boolean
    Dim sDPKey As String

    nStartRec = 0

    ' Library and CPRM3 detectors cannot run without the second database.
    If (CType(oPattern, CPlottableBase).LibraryID > 0) OrElse (oPattern.CPRM3) Then
      If moPRCMDB Is Nothing Then
        Return False
      End If
    End If

    sDPKey = CResultSymbolMgr.MakeKey(oDP.Symbol, oDP.Country, oDP.Exchange, oDP.SymbolType, oDP.Periodicity, oDP.Compression)
    ' Selects the symbol slot in the results store before its stats are read.
    Me.moResults.SymbolIndex = Me.moResults.GetSymbolIndex(oDP.Symbol, oDP.Country, oDP.Exchange, oDP.SymbolType, oDP.Periodicity, oDP.Compression)

    bValidStats = moResults.GetStatInfo(oPattern.UniqueID, dLastBarDate, dAnalysisDate, Me.mbMemoryDatabase, sDPKey)
    If bValidStats AndAlso oPattern.UsesPriorResults Then
      If dLastBarDate > oDP.Date(0) And _
        dLastBarDate <= oDP.Date(oDP.NumRec - 1) And _
        dAnalysisDate > Me.mdSettingsDate Then
        nStartRec = oDP.FindRecordByDate(dLastBarDate) + 1
      Else
        nStartRec = 0
      End If
    End If

    ' E.g. 1000 bars, start 0 and a limit of 250: 999 - 0 > 250, so the start becomes 749.
    If oDP.NumRec - 1 - nStartRec > Me.mnMaxBars Then
      nStartRec = oDP.NumRec - 1 - Me.mnMaxBars
    End If

    ' When the last analysed bar is the final bar, the start equals NumRec and the detector is not
    ' rescanned; AnalyzePatterns then reuses stored results.
    If nStartRec >= oDP.NumRec OrElse nStartRec < 0 Then
      Return False
    End If

    Return True
  End Function

  ''' <summary>
  ''' Records the last bar and the analysis time for a detector and series under the results lock;
  ''' SetupAnalysis reads these back.
  ''' </summary>
  Private Sub SaveAnalysisStats(ByVal sPatternName As String, ByVal dLastBarDate As Date, ByVal dAnalysisDate As Date, ByVal oDP As CNSDPBase)
    SyncLock moResults
      Me.moResults.SaveAnalysisStats(sPatternName, dLastBarDate, dAnalysisDate, Me.mbMemoryDatabase, oDP)
    End SyncLock
  End Sub

  ''' <summary>
  ''' Opens the basic database from the application folder when the file exists. If it has no
  ''' Classifications table, the database is closed again and moBasicDB is left as Nothing.
  ''' </summary>
  Private Sub OpenBasicDatabase()
    Dim sFile As String
    Dim fileInfo As System.IO.FileInfo

    sFile = AppPath() & "\" & DB_BASIC
    fileInfo = New FileInfo(sFile)

    If Not fileInfo.Exists Then
      Exit Sub
    End If

    Me.moBasicDB = goDBEngine.OpenDatabase(sFile, False, False)

    If Not TableExists(Me.moBasicDB, PATTERNS_TABLE) Then
      Me.moBasicDB.Close()
      Me.moBasicDB = Nothing
    End If

  End Sub

  ''' <summary>
  ''' Applies the same rules to the second database.
  ''' </summary>
  Private Sub OpenPCRMDatabase()
    Dim sFile As String
    Dim fileInfo As System.IO.FileInfo

    sFile = AppPath() & "\" & DB_PCRM
    fileInfo = New FileInfo(sFile)

    If Not fileInfo.Exists Then
      Exit Sub
    End If

    Me.moPRCMDB = goDBEngine.OpenDatabase(sFile, False, False)

    If Not TableExists(Me.moPRCMDB, PATTERNS_TABLE) Then
      Me.moPRCMDB.Close()
      Me.moPRCMDB = Nothing
    End If

  End Sub

  ''' <summary>
  ''' Grades each result from 1 to 5 by looking up its pattern key in the detector's strength table
  ''' and testing the hits and average profit against five threshold pairs, custom or automatic.
  ''' Example with 5 hits and profits of 0, 2, 4, 6 and 8: 12 hits and a 5.0 average meet levels 1
  ''' to 3, giving 3. Unknown keys stay at 1, and an empty table leaves all strengths as they were.
  ''' </summary>
  Private Sub SetStrengths(ByVal nPatternIndex As Integer, ByRef atResults() As CPatternBase.TypePatternResult)
    Dim oStrength As CPatternStrength
    Dim nResultIndex As Integer
    Dim nCriteriaIndex As Integer
    Dim anCriteriaMinHits() As Integer
    Dim afCriteriaMinProfit() As Single

    If Me.matPatternInfo(nPatternIndex).colStrength.Count = 0 Then
      Exit Sub
    End If

    With Me.matPatternInfo(nPatternIndex)
      If .bCustomStrength Then
        anCriteriaMinHits = .anMinHits
        afCriteriaMinProfit = .afMinProfit
      Else
        anCriteriaMinHits = .anMinHitsAuto
        afCriteriaMinProfit = .afMinProfitAuto
      End If
    End With

    For nResultIndex = 0 To atResults.Length - 1
      atResults(nResultIndex).nStrength = enuPatternPower.enuPatternPower1

      ' The non-generic SortedList returns Nothing for a missing key instead of throwing.
      oStrength = CType(Me.matPatternInfo(nPatternIndex).colStrength.Item(atResults(nResultIndex).sPatternKey), CPatternStrength)
      If oStrength IsNot Nothing Then
        oStrength = CType(Me.matPatternInfo(nPatternIndex).colStrength.Item(atResults(nResultIndex).sPatternKey), CPatternStrength)
        ' Each passing level overwrites the previous grade, so the highest passing level wins even
        ' if a lower one fails.
        For nCriteriaIndex = 0 To anCriteriaMinHits.Length - 1
          If oStrength.nHits >= anCriteriaMinHits(nCriteriaIndex) And _
             oStrength.fAvgProfit >= afCriteriaMinProfit(nCriteriaIndex) Then
            atResults(nResultIndex).nStrength = CType(nCriteriaIndex + 1, enuPatternPower)
          End If
        Next nCriteriaIndex
      End If
    Next nResultIndex
  End Sub

  ''' <summary>
  ''' Simulates a trade for each result with a next-pivot-point stop chosen by pattern length. It
  ''' writes profit, bars in trade, APR and worst drawdown back into the results and returns the
  ''' per-result trade data; exceptions are rethrown to the caller.
  ''' </summary>
  Private Function CalculateProfitStats(ByVal oDP As CNSDPBase, ByVal oIndicatorLib As CIndicatorLibBase, ByRef atPatternResult() As CPatternBase.TypePatternResult) As TypePatternExitData()
    Dim oShortTermSystem As CStopBase
    Dim oMidTermSystem As CStopBase
    Dim oLongTermSystem As CStopBase
    Dim tExitInfo As INSStops.TypeExitInfo
    Dim atPatternExit(atPatternResult.Length - 1) As TypePatternExitData
    Dim nResult As Integer
    Dim fEntryPrice As Single
    Dim fExitPrice As Single
    Dim nPatternLength As Integer

    oShortTermSystem = New CStops_NextPivotPoint
    oMidTermSystem = New CStops_NextPivotPoint
    oLongTermSystem = New CStops_NextPivotPoint

    oShortTermSystem.Term = enuTerm.enuTermShort
    oMidTermSystem.Term = enuTerm.enuTermMedium
    oLongTermSystem.Term = enuTerm.enuTermLong

    Try
      For nResult = 0 To atPatternResult.Length - 1
        ' use short-term processing for "short" formations (2 weeks or less)
        ' mid-term for formations up to 8 months and long-term for everything else
        nPatternLength = oDP.FindRecordByDate(atPatternResult(nResult).dEndDate) - oDP.FindRecordByDate(atPatternResult(nResult).dStartDate) + 1
        With atPatternExit(nResult)

          ' Entry is the close of the pattern's end bar, and the exit starts as the last bar of
          ' the series.
          .nEntryRec = oDP.FindRecordByDate(atPatternResult(nResult).dEndDate)
          .nExitRec = oDP.NumRec - 1
          fEntryPrice = CSng(oDP.Close(.nEntryRec))

          ' The stop system starts from the last bar as its exit and may move it; the first
          ' argument is True for a bullish result.
          tExitInfo.nExitBar = .nExitRec
          ' Up to 16 bars uses the short-term stop, 33 or more the long-term stop, and 17 to 32
          ' the medium one; e.g. records 100 to 110 span 11 bars and take the short-term stop.
          If nPatternLength <= 16 Then
            oShortTermSystem.CalculateExit(atPatternResult(nResult).nDirection = CPatternBase.enuSignalSign.Bullish, oDP, oIndicatorLib, .nEntryRec, oDP.Close(.nEntryRec), False, Nothing, Nothing, tExitInfo)
          ElseIf nPatternLength >= 33 Then
            oLongTermSystem.CalculateExit(atPatternResult(nResult).nDirection = CPatternBase.enuSignalSign.Bullish, oDP, oIndicatorLib, .nEntryRec, oDP.Close(.nEntryRec), False, Nothing, Nothing, tExitInfo)
          Else
            oMidTermSystem.CalculateExit(atPatternResult(nResult).nDirection = CPatternBase.enuSignalSign.Bullish, oDP, oIndicatorLib, .nEntryRec, oDP.Close(.nEntryRec), False, Nothing, Nothing, tExitInfo)
          End If

          .nExitRec = tExitInfo.nExitBar
          ' A zero exit signal means no stop fired, so the trade is valued at the last bar's
          ' close.
          If Not tExitInfo.nSigExit = 0 Then
            fExitPrice = CSng(oDP.Close(.nExitRec))
          Else
            .nExitRec = oDP.NumRec - 1
            fExitPrice = CSng(oDP.Close(.nExitRec))
          End If

          ' The direction is cast to the signal enum; if the cast gives enuNone, the profit fields
          ' stay at 0.
          .CalculateProfitStats(fEntryPrice, fExitPrice, .nEntryRec, .nExitRec, oDP, CType(atPatternResult(nResult).nDirection, modSignals.enuSigSign))
          .nBars = .nExitRec - .nEntryRec

          ' Cleared so the next result does not inherit this exit signal.
          tExitInfo.nSigExit = 0

          atPatternResult(nResult).fProfit = .fProfit
          atPatternResult(nResult).nBarsInTrade = .nBars
          atPatternResult(nResult).fAPR = .fAPR
          atPatternResult(nResult).fWDD = .fWDD
        End With
      Next
    Catch ex As Exception
      Throw ex
    Finally
    End Try

    Return atPatternExit
  End Function

  ''' <summary>
  ''' Grades results like SetStrengths does, but against the detector's built-in default thresholds
  ''' and by seeking each key in the primary-key index. Results start at 1 and stay there when no
  ''' row matches; when no database holds the detector, they are left untouched.
  ''' </summary>
  Public Sub LoadSystemStrengths(ByVal oPattern As CPatternBase, ByRef atResults() As CPatternBase.TypePatternResult)
    Dim oRecordset As Recordset
    Dim nStrength As enuPatternPower
    Dim nResultIdx As Integer
    Dim oDB As Database
    Dim sNative As String = System.String.Empty

    Try

      Dim bBasic As Boolean
      oDB = ClassificationsDB(oPattern.UniqueID, oPattern.CPRM3, bBasic)
      If (oDB Is Nothing) Then
        Exit Sub
      End If

      oRecordset = oDB.OpenRecordset(PATTERNS_TABLE, RecordsetTypeEnum.dbOpenTable)
      oRecordset.Index = INDEX_PK

      For nResultIdx = 0 To atResults.Length - 1
        atResults(nResultIdx).nStrength = enuPatternPower.enuPatternPower1

        ' Seeks on the composite key of pattern name and pattern key.
        oRecordset.Seek("=", modDBUtils.SQLFixup(oPattern.UniqueID), modDBUtils.SQLFixup(atResults(nResultIdx).sPatternKey))
        If Not oRecordset.NoMatch Then
          For nStrength = enuPatternPower.enuPatternPower1 To enuPatternPower.enuPatternPower5
            If CInt(oRecordset.Fields("Hits").Value) >= oPattern.MinHitsDefault(nStrength - 1) And _
               CSng(oRecordset.Fields("AvgProfit").Value) >= oPattern.MinProfitDefault(nStrength - 1) Then
              atResults(nResultIdx).nStrength = nStrength
            End If
          Next nStrength
        End If
      Next

      oRecordset.Close()

    Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNative)
      modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNative, False)
    End Try
  End Sub

  ''' <summary>
  ''' Appends results to the combined array, creating it on first use, and stamps each appended
  ''' entry with sPatternName. Example: 3 existing and 2 new entries resize the array to 5 and fill
  ''' slots 3 and 4.
  ''' </summary>
  Private Sub AddToFinalResults(ByVal sPatternName As String, ByRef atResults() As CPatternBase.TypePatternResult, ByRef atFinalResults() As CPatternBase.TypePatternResult)
    Dim nResultIndex As Integer
    Dim nFinalResultIndex As Integer

    If atResults Is Nothing OrElse atResults.Length <= 0 Then
      Exit Sub
    End If

    If (atFinalResults Is Nothing) Then
      ReDim atFinalResults(atResults.Length - 1)
      nFinalResultIndex = 0
    Else
      nFinalResultIndex = atFinalResults.Length
      ReDim Preserve atFinalResults(nFinalResultIndex + atResults.Length - 1)
    End If

    For nResultIndex = 0 To atResults.Length - 1
      atFinalResults(nFinalResultIndex + nResultIndex) = atResults(nResultIndex)
      atFinalResults(nFinalResultIndex + nResultIndex).sPatternName = sPatternName
    Next nResultIndex
  End Sub

  ''' <summary>
  ''' Finds which database holds a detector's classification rows. The basic database is tried
  ''' first, by name only. The second is tried, filtered on CPRM3, when the basic one has no rows or
  ''' the detector is CPRM3, and it wins when it has rows. bBasic is set True when the basic
  ''' database is open and False only when the second is chosen; otherwise it keeps the caller's
  ''' value. Nothing is returned when neither database matches.
  ''' </summary>
  Private Function ClassificationsDB(ByVal sPatternName As String, ByVal bCPRM3 As Boolean, ByRef bBasic As Boolean) As Database
    Dim oDB As Database
    Dim oRecordset As Recordset
    Dim sSQL As String

    sSQL = "Select Top 1 [PatternName] From Classifications Where [PatternName] = '" & modDBUtils.SQLFixup(sPatternName) & "'"

    If Not Me.moBasicDB Is Nothing Then
      oRecordset = Me.moBasicDB.OpenRecordset(sSQL, RecordsetTypeEnum.dbOpenForwardOnly, RecordsetOptionEnum.dbReadOnly)
      bBasic = True
      If Not oRecordset.EOF Then
        oDB = Me.moBasicDB
      End If
      oRecordset.Close()
    End If

    ' The CPRM3 filter applies only to the query on the second database.
    sSQL &= " And [CPRM3] = " & bCPRM3

    If (oDB Is Nothing) OrElse (bCPRM3 = True) Then
      If Not Me.moPRCMDB Is Nothing Then
        oRecordset = Me.moPRCMDB.OpenRecordset(sSQL, RecordsetTypeEnum.dbOpenForwardOnly, RecordsetOptionEnum.dbReadOnly)
        If Not oRecordset.EOF Then
          oDB = Me.moPRCMDB
          bBasic = False
        End If
        oRecordset.Close()
      End If
    End If

    Return oDB
  End Function

  ''' <summary>
  ''' Scans the table names case-insensitively and falls through to the default False when none
  ''' match.
  ''' </summary>
  Private Function TableExists(ByVal oDB As Database, ByVal sTableName As String) As Boolean
    Dim nIndex As Integer
    For nIndex = 0 To oDB.TableDefs.Count - 1
      If StrComp(oDB.TableDefs(nIndex).Name, sTableName, CompareMethod.Text) = 0 Then
        Return True
      End If
    Next nIndex
  End Function

  ''' <summary>
  ''' The setter mirrors the flag into the results store, so Initialize must have created that store
  ''' first.
  ''' </summary>
  Public Property MemoryDatabase() As Boolean
    Get
      Dim sNative As String = System.String.Empty

      Try
        Return Me.mbMemoryDatabase
      Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNative)
        modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNative, False)
      End Try
    End Get
    Set(ByVal Value As Boolean)
      Me.mbMemoryDatabase = Value
      Me.moResults.MemoryDatabase = Me.mbMemoryDatabase
    End Set
  End Property

  ''' <summary>
  ''' Count of registered detectors, enabled or not; 0 before Initialize.
  ''' </summary>
  Public ReadOnly Property NumPatterns() As Integer
    Get
      Dim sNative As String = System.String.Empty

      Try

        If gcolPatterns IsNot Nothing Then
          Return gcolPatterns.Count
        End If
      Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNative)
        modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNative, False)
      End Try
    End Get
  End Property

  ''' <summary>
  ''' True when at least one detector is enabled, as counted by LoadPatternInfo or EditSettings.
  ''' </summary>
  Public ReadOnly Property PatternsEnabled() As Boolean
    Get
      Dim sNative As String = System.String.Empty

      Try
        Return Me.mnNumPatternsEnabled > 0

      Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNative)
        modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNative, False)
      End Try
    End Get
  End Property

  ''' <summary>
  ''' UniqueID of the detector at a position in gcolPatterns key order; an index past the end gives
  ''' an empty string.
  ''' </summary>
  Public ReadOnly Property PatternID(ByVal nIndex As Integer) As String
    Get
      Dim sNative As String = System.String.Empty

      Try

        If (Not gcolPatterns Is Nothing) AndAlso (nIndex <= gcolPatterns.Count - 1) Then
          Return (CType(gcolPatterns.GetByIndex(nIndex), CPatternBase)).UniqueID
        Else
          Return ""
        End If
      Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNative)
        modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNative, False)
      End Try
    End Get
  End Property

  Public ReadOnly Property RightEdge() As Integer
    Get
      Dim sNative As String = System.String.Empty

      Try

        Return Me.mnRightEdge

      Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNative)
        modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNative, False)
      End Try
    End Get
  End Property

  Public ReadOnly Property PatternVisibility() As CPatternPlotManager.enuPatternVisibility
    Get
      Dim sNative As String = System.String.Empty

      Try
        Return mnPatternVisibility
      Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNative)
        modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNative, False)
      End Try

    End Get
  End Property

  Public ReadOnly Property SettingsDate() As Date
    Get
      Dim sNative As String = System.String.Empty

      Try
        Return Me.mdSettingsDate

      Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNative)
        modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNative, False)
      End Try
    End Get
  End Property

  Public ReadOnly Property MaxBarsToRun() As Integer
    Get
      Dim sNative As String = System.String.Empty

      Try
        Return Me.mnMaxBars
      Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNative)
        modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNative, False)
      End Try

    End Get
  End Property

  ''' <summary>
  ''' Builds a new list that maps each detector's UniqueID to its ProgID key; Add rejects a repeated
  ''' UniqueID with an exception.
  ''' </summary>
  Public Sub GetSDKCollections(ByRef colAllPatterns As SortedList)
    Dim nIndex As Integer
    Dim oPattern As CPatternBase
    Dim sNative As String = System.String.Empty

    Try

      colAllPatterns = New SortedList

      For nIndex = 0 To gcolPatterns.Count - 1
        oPattern = CType(gcolPatterns.GetByIndex(nIndex), CPatternBase)
        colAllPatterns.Add(oPattern.UniqueID, gcolPatterns.GetKey(nIndex))
      Next nIndex

    Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNative)
      modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNative, False)
    End Try
  End Sub

#End Region
End Class
