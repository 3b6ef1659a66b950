' Runs the voting engine over one period's price data and keeps the resulting signals, pattern
' info and statistics in the per-period array matPCS, indexed through PCRecord. It also builds the
' packed "setup" strings that record, for each setup column, which color rule fired on each
' timeframe. The setup code reads matPCS(...).oSignals, so RunSignalsPC must have stored a
' period's signals before a setup for that period can be chosen from a signal. Group trader
' statistics are computed per strategy through goOTProcessCallback and attached to the same
' signals object. Shared timing counters on goGlobals gather the debug and average-time figures.
Option Strict Off
Option Explicit On

Imports VTUtility80.modUtility
Imports VTUtility80.modUtilityMain
Imports VTUtility80.modUtilityFinancial
Imports VTUtility80.modCalendar
Imports VTUtility80.modDBUtils
Imports VTUtility80.modGlobals
Imports VTBase80.modTraderTypes
Imports VTBase80.modMain
Imports VCheck.modLocalize
Imports VTVotingEngine80
Imports VTPatternEngine80

Partial Public Class CAnalyze
	Implements VTBase80.IOTDataNotify, VTBase80.IAnalyze, IDisposable

#Region " Support the IAnalyze Interface "
	''' <summary>
	''' The caller's tSettings is changed in place: bOptimized, bFullRun, the stats fields and
	''' bForceFullOptimization are all set here before the engine call.
	''' </summary>
	Private Sub RunSignalsPC(ByVal oPeriod As VTUtility80.CPeriod, ByRef tSettings As VTBase80.TypeAnalyzeSettings, ByVal bOptimize As Boolean, ByVal bFullOptimize As Boolean, ByVal bCalcGroupStats As Boolean)
		Dim StartTime As Double
		Dim PatTime As Double
		Dim Timing As Double
		Dim bLocked As Boolean
		Dim bIsSymbolMember As Boolean
		Dim bAnalyzeStrategies As Boolean

		Dim nFinalPatternIndex As Integer
		Dim nPCI As Integer
		Dim nEnd As Integer
		Dim nStart As Integer
		Dim oDP As VTBase80.COTDPBase
		Dim oPeriodDP As VTBase80.COTDPBase
		Dim oAnalysisDP As VTBase80.COTDPBase
		Dim oSignalsIntPC As VTVotingEngine80.CDP
		Dim oCurrentPatternInfo As New VTPatternEngine80.CPatternInfo
		Dim oFinalPatternInfo As New VTPatternEngine80.CPatternInfo
		Dim oSignals As VTBase80.CVotingSignalsBase
		Dim oTP As VTBase80.INSTradePeriodPC
		Dim sDebugStats As String

		Try
			' Exits quietly with nothing stored when there is no data object, no data for this
			' periodicity and compression, no records, or no PC record index.
			If moData Is Nothing Then Exit Sub

			oSignalsIntPC = moData.DPObject(oPeriod.Periodicity, oPeriod.Compression)
			If oSignalsIntPC Is Nothing Then Exit Sub
			If oSignalsIntPC.NumRec = 0 Then Exit Sub

			nPCI = PCRecord(oPeriod.Periodicity, oPeriod.Compression, False)
			If nPCI < 0 Then Exit Sub

			' Analysis and RemoveCalculations act on the object returned by Copy, not on the
			' instance held by moData.
			oDP = oSignalsIntPC.Copy
			PatTime = Timer
			bIsSymbolMember = moData.IsGroupSymbol

			' bIsSymbolMember equals moData.IsGroupSymbol, so strategies run outside group trader
			' mode, for any non-group symbol, or for a group symbol when the profile's
			' RunStrategiesOnGroups answer for that case is True.
			bAnalyzeStrategies = (Not goGlobals.GroupTrader) Or (goProfile.RunStrategiesOnGroups(Not bIsSymbolMember)) Or (Not moData.IsGroupSymbol)

			' The caller's request for group statistics is honoured only in group trader mode and
			' only for a group symbol or a group symbol class.
			bCalcGroupStats = bCalcGroupStats And goGlobals.GroupTrader And (bIsSymbolMember Or moData.IsGroupSymbolClass)

			tSettings.bOptimized = False

			If bAnalyzeStrategies Then
				If tSettings.nPass = 0 Then
					goProcess.ProcessMajor = TL("%1: Analyzing %2...", msSymbol, oPeriod.DescriptionTL)
				Else
					goProcess.ProcessMajor = TL("%1: Collecting Samples...", msSymbol)
				End If
			End If

			oTP = moData.TP(oPeriod.Periodicity, oPeriod.Compression)

			' bLocked records that Busy was set here, so the Catch block clears Busy only while
			' this call still holds it.
			goAnalyzeServer.Busy = True
			bLocked = True
			nStart = 0
			' When strategies are not analyzed, nEnd is 0 instead of the record count, so Analyze
			' gets the range 0 to 0.
			nEnd = IIf(bAnalyzeStrategies, DirectCast(oDP, VTBase80.CNSDPBase).NumRec, 0)
			tSettings.bFullRun = mbFullRun
			tSettings.bStatsAtLastBar = goGlobals.UseLastBarOfData
			tSettings.dStatsDate = oTP.MakeTradeDate(goGlobals.OT_Now)

			StartTime = Timer
			tSettings.bForceFullOptimization = bFullOptimize
			' oSignals has no value before this call, and what is stored into matPCS later is what
			' this call leaves in it.
			goVote.Analyze(DirectCast(oDP, VTBase80.CNSDPBase), oPeriod.Periodicity, oPeriod.Compression, nStart, nEnd, bOptimize, tSettings, moSymbol, Nothing, oSignals)

			If bCalcGroupStats Then
				RunGroupSignalsPC(oPeriod, oSignals)
			End If
			' Either the memory-minimizing profile or the debug send mode drops the calculations
			' held on the analysed copy.
			If (goProfile.ProfileMode = VTBase80.enuProfileMode.MinimizeMemoryUsage) Or (goGlobals.Mode = VTBase80.enuMode.ProSendForDebug) Then
				oDP.RemoveCalculations(False)
			End If


			' Timer is in seconds; the debug figures below turn these totals into milliseconds per
			' run.
			goGlobals.TotalTimeSignals = goGlobals.TotalTimeSignals + (Timer - StartTime)
			goGlobals.NumRunsSignals = goGlobals.NumRunsSignals + 1

			goProcess.ProcessMajor = TL("%1: ", msSymbol)
			' Only pass 0 does pattern work, the FL and pattern strength updates and the NMF
			' margin step; later passes only store their signals.
			If tSettings.nPass = 0 Then
				oAnalysisDP = oDP

				If goGlobals.LabModeBegin Then
					' Lab mode analyzes patterns on a copy cut at the record for the lab end date
					' (index plus one), then takes final patterns from a copy cut at the record
					' for the current time.
					nFinalPatternIndex = DirectCast(oDP, VTBase80.CNSDPBase).FindRecordByDate(goGlobals.LabModeEndDataDate)
					oPeriodDP = oAnalysisDP.Copy(nFinalPatternIndex + 1)
					goPatternMgr.AnalyzePatterns(goProfile.Name, oPeriodDP, goIndiLib, oCurrentPatternInfo)
					oPeriodDP = oAnalysisDP.Copy(DirectCast(oDP, VTBase80.CNSDPBase).FindRecordByDate(goGlobals.OT_Now) + 1)
					goPatternMgr.GetFinalPatterns(oPeriodDP, oFinalPatternInfo, DirectCast(oPeriodDP, VTBase80.CNSDPBase).NumRec - 1)
				Else
					StartTime = Timer
					' Outside walk-forward mode, the pattern info for every record is stored, and
					' the last record's entry is replaced by the final pattern info from
					' AnalyzePatterns.
					If (goPatternMgr.PatternsEnabled And (Not (goGlobals.Mode = VTBase80.enuMode.WalkForward))) Then
						goPatternMgr.AnalyzePatterns(goProfile.Name, DirectCast(oDP, VTBase80.CNSDPBase), goIndiLib, oFinalPatternInfo)
						goPatternMgr.GetAllPatterns(DirectCast(oDP, VTBase80.CNSDPBase), matPCS(nPCI).aoPatternsInfo)
						matPCS(nPCI).aoPatternsInfo(DirectCast(oDP, VTBase80.CNSDPBase).NumRec - 1) = oFinalPatternInfo
						matPCS(nPCI).bPatternsInfoValid = True
					End If
					Timing = Timer - StartTime
					goGlobals.TotalTimePatterns = goGlobals.TotalTimePatterns + Timing
					goGlobals.NumRunsPatterns = goGlobals.NumRunsPatterns + 1
				End If
			End If

			' Busy is cleared before the moData check below, so an early exit there leaves the
			' server not busy.
			goAnalyzeServer.Busy = False
			bLocked = False

			' Must test for NULL here because Analyze can take a long time to run and in that
			' time the analysis could have been deselected by the user (moData = Nothing)
			If moData Is Nothing Then Exit Sub

			matPCS(nPCI).oSignals = oSignals
			' lOffset stores the analysed record count.
			matPCS(nPCI).lOffset = DirectCast(oDP, VTBase80.CNSDPBase).NumRec
			matPCS(nPCI).dForwardTestStart = tSettings.dFTStartDate
			matPCS(nPCI).dForwardTestEnd = tSettings.dFTEndDate

			If tSettings.nPass = 0 Then
				If goGlobals.LabModeBegin Then
					' Lab mode passes oCurrentPatternInfo, which holds the patterns found up to
					' the lab end date, not the final ones.
					UpdateFL(oSignals, oPeriod, oDP, oTP, tSettings, oCurrentPatternInfo, matPCS(nPCI).stats, matPCS(nPCI).colStats, bCalcGroupStats)

					' Update Lab Targets...
					If goPatternMgr.PatternsEnabled Then
						' A floating backtest takes its lab targets from its own backtest end
						' date; otherwise the fixed lab start date is used.
						If tSettings.bFloatingBacktest Then
							UpdatePSLab(oDP, tSettings.dBTEndDate, oTP)
							UpdatePatternsInfoInLabMode(oDP, oTP, tSettings.dBTEndDate)
						Else
							UpdatePSLab(oDP, goGlobals.LabModeStartDate, oTP)
							UpdatePatternsInfoInLabMode(oDP, oTP, goGlobals.LabModeStartDate)
						End If
					End If
				Else
					StartTime = Timer
					UpdateFL(oSignals, oPeriod, oDP, oTP, tSettings, oFinalPatternInfo, matPCS(nPCI).stats, matPCS(nPCI).colStats, bCalcGroupStats)
					Timing = Timer - StartTime
					goGlobals.TotalTimeUpdateFL = goGlobals.TotalTimeUpdateFL + Timing
					goGlobals.NumUpdatesFL = goGlobals.NumUpdatesFL + 1

					StartTime = Timer
					If (goPatternMgr.PatternsEnabled And (Not (goGlobals.Mode = VTBase80.enuMode.WalkForward))) Then
						' The stored pattern info is swapped for oFinalPatternInfo only when
						' UpdatePatternStrengh returns True.
						If UpdatePatternStrengh(oDP, oFinalPatternInfo, matPCS(nPCI).oPatternInfo) Then
							matPCS(nPCI).oPatternInfo = oFinalPatternInfo ' Does not make sense to copy to the final pattern info, object can be reused
						End If
					End If
					Timing = Timer - StartTime
					goGlobals.TotalTimeUpdatePS = goGlobals.TotalTimeUpdatePS + Timing
					goGlobals.NumUpdatesPS = goGlobals.NumUpdatesPS + 1
				End If

				CalculateIndicatorColumns(oDP, oPeriod, oTP, tSettings)

				' Applies only to NMF stocks in a stock profile and only on the profile's smallest
				' timeframe; margin is worked out at the last bar and its close if not yet valid,
				' then stored with that close as "Typical".
				If (goProfile.ProfileType = VTBase80.enuProfileType.Stock) And (mnSymbolType = VTBase80.enuSymbolType.NMFStock) And (oPeriod.Periodicity = goProfile.MinPeriodicity) And (oPeriod.Compression = goProfile.MinCompression) Then
					If Not DirectCast(oDP, VTBase80.CNSDPBase).ProfitData.IsMarginValid Then
						DirectCast(oDP, VTBase80.CNSDPBase).ProfitData.Calculate(DirectCast(oDP, VTBase80.CNSDPBase).NumRec - 1, DirectCast(oDP, VTBase80.CNSDPBase).Close(DirectCast(oDP, VTBase80.CNSDPBase).NumRec - 1), DirectCast(oDP, VTBase80.CNSDPBase).NumRec - 1, DirectCast(oDP, VTBase80.CNSDPBase).Close(DirectCast(oDP, VTBase80.CNSDPBase).NumRec - 1))
					End If

					moSymbol.SetDouble("Margin", DirectCast(oDP, VTBase80.CNSDPBase).ProfitData.Margin)
					moSymbol.SetDouble("Typical", DirectCast(oDP, VTBase80.CNSDPBase).Close(DirectCast(oDP, VTBase80.CNSDPBase).NumRec - 1))
				End If

				goProcess.ProcessMajor = TL("Done")

			End If

			' Each figure is average milliseconds per run, for example TotalTimeSignals 2.5 over
			' 10 runs gives "S=250.0,"; Left drops the final comma before sending.
			If goGlobals.DebugStats Then
				If goGlobals.NumRunsSignals > 0 Then
					sDebugStats = sDebugStats & "S=" & Format(goGlobals.TotalTimeSignals * 1000 / goGlobals.NumRunsSignals, "0.0") & ","
				End If
				If goGlobals.NumRunsPatterns > 0 Then
					sDebugStats = sDebugStats & "P=" & Format(goGlobals.TotalTimePatterns * 1000 / goGlobals.NumRunsPatterns, "0.0") & ","
				End If
				If goGlobals.NumUpdatesFL > 0 Then
					sDebugStats = sDebugStats & "FL=" & Format(goGlobals.TotalTimeUpdateFL * 1000 / goGlobals.NumUpdatesFL, "0.0") & ","
				End If
				If goGlobals.NumUpdatesFL > 0 Then
					sDebugStats = sDebugStats & "PS=" & Format(goGlobals.TotalTimeUpdatePS * 1000 / goGlobals.NumUpdatesPS, "0.0") & ","
				End If
				goProcess.DebugStats(Left(sDebugStats, Len(sDebugStats) - 1))
			End If

			If (Not goGlobals.LabModeBegin) Then
				Timing = Timer - PatTime
				goGlobals.TotalTimeAnalysis = goGlobals.TotalTimeAnalysis + Timing
				goGlobals.NumAnalysis = goGlobals.NumAnalysis + 1
				' The total is rounded to whole milliseconds before integer division, for example
				' 12.3456 s over 4 runs gives 12346 \ 4 = 3086.
				goProcess.AnalyzeTime(CInt(goGlobals.TotalTimeAnalysis * 1000) \ goGlobals.NumAnalysis)
			End If

		Catch ex As Exception
			If bLocked Then
				goAnalyzeServer.Busy = False
			End If

			' The original exception is kept as the inner exception of the CException that is
			' thrown.
			Throw New VTUtility80.CException(ex.Message, ex)
		End Try
	End Sub

	Private Sub CalculateIndicatorColumns(ByVal oDP As VTBase80.CNSDPBase, ByVal oPeriod As VTUtility80.CPeriod, ByVal oTP As VTBase80.INSTradePeriodPC, ByVal tSettings As VTBase80.TypeAnalyzeSettings)
	End Sub


	''' <summary>
	''' Writes one value into the named table and column for the row matching this data's symbol,
	''' country, exchange and symbol type.
	''' </summary>
	Private Sub UpdateIndicatorColumns(ByVal oDP As VTBase80.CNSDPBase, _
		ByVal sTable As String, ByVal sField As String, ByVal fValue As Single)

		Dim sSQL As String
		sSQL = "UPDATE [" & sTable & "] SET " & _
		"[" & sField & "] = "

		' A NaN value is written as SQL Null; any other value is written through NumericToUS.
		If Single.IsNaN(fValue) Then
			sSQL = sSQL & "Null"
		Else
			sSQL = sSQL & NumericToUS(fValue)
		End If

		' The text fields pass through SQLFixup before being quoted, and the type is written as a
		' bare integer.
		sSQL = sSQL & String.Format(" WHERE [Symbol]='{0}' AND [Country]='{1}' AND [ExchangeName]='{2}' AND [Type]={3}", _
			SQLFixup(oDP.Symbol), SQLFixup(oDP.Country), SQLFixup(oDP.Exchange), CInt(oDP.SymbolType))

		goGlobals.gdbProfile.Execute(sSQL)

	End Sub

	Private Function CalculateIndicatorColumn(ByVal oDP As VTBase80.CNSDPBase, ByVal sSettings As String, _
	    ByRef fValue As Single, ByVal sColNameWithNOPrefix As String, _
	    ByVal oTP As VTBase80.INSTradePeriodPC, ByVal tSettings As VTBase80.TypeAnalyzeSettings) As Boolean
		Return False
	End Function
#End Region

#Region "Setups"

#Region "Calculate Setups"

	''' <summary>
	''' Builds the setup string once for the empty strategy name, which stands for the overall
	''' signal, and then once for each strategy of goVote.
	''' </summary>
	Private Function CalculateSetupColumn(ByVal oData As CRTData, ByVal nPeriodicity As VTBase80.enuPeriodicity, ByVal nCompression As Short, ByVal bSaveInDatabase As Boolean) As Boolean

		If oData Is Nothing Then Return False

		Dim oDP As VTBase80.COTDPBase
		Dim oEndTime As DateTime

		oDP = oData.DPObject(nPeriodicity, nCompression)
		If oDP Is Nothing Then Return False
		If DirectCast(oDP, VTBase80.CNSDPBase).NumRec = 0 Then Return False

		' DateTime.MinValue equals Nothing for a Date, so without a transform offset
		' GetEasyColorPC reads the last record.
		oEndTime = TIIf(modMain.goTransform.OffsetEnabled, modMain.goTransform.OffsetDate, DateTime.MinValue)

		' Calculate last setup 
		CalculateSetupColumn(oDP, "", nPeriodicity, nCompression, bSaveInDatabase, oEndTime)


		For i As Integer = 0 To goVote.NumStrategies - 1
			CalculateSetupColumn(oDP, goVote.Strategy(i), nPeriodicity, nCompression, bSaveInDatabase, oEndTime)
		Next

		Return True
	End Function

	''' <summary>
	''' Picks the setup that matches this strategy's signal, builds its cell string at dDate, and
	''' hands it to UpdateSetupData.
	''' </summary>
	Private Function CalculateSetupColumn(ByVal oDP As VTBase80.COTDPBase, ByVal sStrategy As String, ByVal nPeriodicity As VTBase80.enuPeriodicity, ByVal nCompression As Short, ByVal bSaveInDatabase As Boolean, ByVal dDate As Date) As Boolean

		Dim sSetup As String = GetSetupForSignal(sStrategy, nPeriodicity, nCompression)
		Dim sSetupData As String = CalculateSetupColumn(oDP, dDate, sSetup)

		UpdateSetupData(sSetupData, sStrategy, nPeriodicity, nCompression, bSaveInDatabase)

		Return True
	End Function

	Private Sub UpdateSetupData(ByVal sSetupData As String, ByVal sStrategy As String, ByVal nPeriodicity As VTBase80.enuPeriodicity, ByVal nCompression As Short, ByVal bSaveInDatabase As Boolean)
		' Storage follows only when SetSetupData returns True; the empty strategy name is saved as
		' "All Strategies", and the best strategy's data is also saved under the empty name.
		If SetSetupData(sStrategy, nPeriodicity, nCompression, sSetupData) Then
			If bSaveInDatabase Then
				UpdateProfileSetupData(TIIf(sStrategy.Length > 0, sStrategy, "All Strategies"), nPeriodicity, nCompression, sSetupData)
				If String.Compare(sStrategy, goVote.BestStrategy, True) = 0 Then
					UpdateProfileSetupData("", nPeriodicity, nCompression, sSetupData)
				End If
			End If
		End If
	End Sub

	Private Sub UpdateProfileSetupData(ByVal sStrategy As String, ByVal nPeriodicity As VTBase80.enuPeriodicity, ByVal nCompression As Short, ByVal sSetupData As String)
	End Sub

	''' <summary>
	''' Result is sort key, ":", setup name, ":", then cells separated by ":", each
	''' "ordinal/timeframe code/dayOnly/lowlight/highlight"; an unknown or empty setup returns "".
	''' </summary>
	Private Function CalculateSetupColumn(ByVal oDP As VTBase80.COTDPBase, ByVal dDate As DateTime, ByVal sSetup As String) As String
		If sSetup = "" Then Return ""

		Dim oSetup As VTBase80.IEasySetup = Nothing
		If Not goEasySetupManager.TryGetSetup(sSetup, oSetup) Then Return ""

		Dim nCurrentTimeframeIndex As Integer
		Dim anPeriods() As VTUtility80.CPeriod
		Dim nCellTF As Integer
		Dim nCellColorSort As Integer
		Dim sHighLight As String
		Dim sLowLight As String
		Dim sSetupData As String = ""

		Dim anColorSorts As New System.Collections.Generic.List(Of Integer)(oSetup.Columns.Count)
		' anPeriods is the list of loaded periods, and a column's Timeframe is an index into it.
		goGlobals.Utility.LoadPCs(anPeriods)
		Dim sColorSort As String
		Dim sDayOnly As String

		For Each oColumn As VTBase80.IEasySetupColumn In oSetup.Columns
			If oColumn.Timeframe < anPeriods.Length Then
				' A negative Timeframe makes one multi-timeframe cell holding one entry for every
				' loaded period, joined by "|".
				If oColumn.Timeframe < 0 Then
					Dim sTFMarker As String = ""
					For nCurrentTimeframeIndex = 0 To anPeriods.Length - 1
						Dim oPeriod As VTUtility80.CPeriod = anPeriods(nCurrentTimeframeIndex)
						Dim oPeriodDP As VTBase80.COTDPBase
						If DirectCast(oDP, VTBase80.CNSDPBase).Periodicity = oPeriod.Periodicity And DirectCast(oDP, VTBase80.CNSDPBase).Compression = oPeriod.Compression Then
							oPeriodDP = oDP
						Else
							oPeriodDP = moData.DPObject(oPeriod.Periodicity, oPeriod.Compression)
						End If
						' dayOnly is 10 minus the color sort, so sort 3 gives "7"; when no color
						' is found it is "5" with blank lights and sort 5, matching 10 minus 5.
						If GetEasyColorPC(oPeriodDP, oColumn, dDate, nCellTF, nCellColorSort) Then
							sHighLight = nCellColorSort.ToString
							sLowLight = nCellTF.ToString
							sDayOnly = (10 - nCellColorSort).ToString
						Else
							sDayOnly = "5"
							sLowLight = ""
							sHighLight = ""
							nCellColorSort = 5
						End If

						sTFMarker += oColumn.Ordinal & "/" & goEasySetupManager.CodeTimeframe(oPeriod.Periodicity, oPeriod.Compression) & "/" & sDayOnly & "/" & sLowLight & "/" & sHighLight & "|"

						' In a multi-timeframe cell, only the main periodicity and compression
						' feed the sort key.
						If (oPeriod.Periodicity = goGlobals.MainPeriodicity) AndAlso (oPeriod.Compression = goGlobals.MainCompression) Then
							sColorSort &= sDayOnly
							anColorSorts.Add(nCellColorSort)
						End If

					Next nCurrentTimeframeIndex
					' The last "|" is removed and the cell is closed with ":".
					sSetupData = sSetupData & sTFMarker.Remove(sTFMarker.Length - 1) & ":"

				Else

					' ------------------------  Regular Cell ---------------------
					Dim oPeriod As VTUtility80.CPeriod = anPeriods(oColumn.Timeframe)
					Dim oPeriodDP As VTBase80.COTDPBase
					If DirectCast(oDP, VTBase80.CNSDPBase).Periodicity = oPeriod.Periodicity And DirectCast(oDP, VTBase80.CNSDPBase).Compression = oPeriod.Compression Then
						oPeriodDP = oDP
					Else
						oPeriodDP = moData.DPObject(oPeriod.Periodicity, oPeriod.Compression)
					End If
					If GetEasyColorPC(oPeriodDP, oColumn, dDate, nCellTF, nCellColorSort) Then
						sHighLight = nCellColorSort.ToString
						sLowLight = nCellTF.ToString
						sDayOnly = (10 - nCellColorSort).ToString
					Else
						sDayOnly = "5"
						sLowLight = ""
						sHighLight = ""
						nCellColorSort = 5
					End If

					' A regular cell always adds its dayOnly digit and color sort to the sort key.
					sSetupData = sSetupData & oColumn.Ordinal & "/" & goEasySetupManager.CodeTimeframe(oPeriod.Periodicity, oPeriod.Compression) & "/" & sDayOnly & "/" & sLowLight & "/" & sHighLight & ":"
					sColorSort = sColorSort & sDayOnly
					anColorSorts.Add(nCellColorSort)
				End If
			Else
				'oColumn.Timeframe is out of range. We have skipped timeframes.
				sSetupData = sSetupData & ":"
			End If
		Next

		' Columns with Timeframe at or beyond the period count add only an empty cell, so
		' positions stay aligned; with no columns the result stays "".
		If sSetupData.Length > 0 Then
			' This setup has data for this time frame.
			sColorSort = BuildSuperSortString(anColorSorts.ToArray) & sColorSort

			' Very important to set the sort value before the setup name is set.
			sSetupData = sColorSort & ":" & sSetup & ":" & sSetupData.Remove(sSetupData.Length - 1)
		End If

		Return sSetupData
	End Function

	''' <summary>
	''' Maps each sort below 5 to "3", exactly 5 to "2" and above 5 to "1"; every digit but the last
	''' is written twice, so [3,5,7] gives "33221" and an empty array gives "".
	''' </summary>
	Private Function BuildSuperSortString(ByVal anColors() As Integer) As String
		Dim sSort As String = ""

		If (anColors.Length = 0) Then Return ""

		Dim nPass As Integer
		For nPass = 0 To anColors.Length - 1
			sSort = sSort + TIIf(anColors(nPass) < 5, "3", TIIf(anColors(nPass) = 5, "2", "1"))
			If nPass + 1 < anColors.Length Then sSort = sSort + TIIf(anColors(nPass) < 5, "3", TIIf(anColors(nPass) = 5, "2", "1"))
		Next nPass

		Return sSort
	End Function

	Private Function GetEasyColorPC(ByVal oDP As VTBase80.COTDPBase, ByVal oColumn As VTBase80.IEasySetupColumn, ByVal dDate As Date, ByRef nRuleTriggered As Integer, ByRef nColorIndex As Integer) As Boolean

		If oDP Is Nothing Then Return False

		Dim nRecord As Integer
		Dim bReturn As Boolean

		' A Nothing date means the last record; otherwise a date whose record index falls outside
		' 0 to NumRec - 1 returns False.
		If dDate <> Nothing Then
			nRecord = DirectCast(oDP, VTBase80.CNSDPBase).FindRecordByDate(dDate)
			If nRecord < 0 OrElse nRecord > (DirectCast(oDP, VTBase80.CNSDPBase).NumRec - 1) Then Return False
		Else
			nRecord = DirectCast(oDP, VTBase80.CNSDPBase).NumRec - 1
		End If

		' nRuleTriggered and nColorIndex take whatever the column's GetColor returns, and the
		' result says whether a color was found.
		bReturn = oColumn.GetColor(oDP, nRecord, nRuleTriggered, nColorIndex)

		Return bReturn
	End Function

	''' <summary>
	''' Returns "" when there are no setups or the period is unknown; the fallback is the default
	''' setup if the manager is set to use it, else "".
	''' </summary>
	Private Function GetSetupForSignal(ByVal sStrategy As String, ByVal nPeriodicity As VTBase80.enuPeriodicity, ByVal nCompression As Short) As String

		If goEasySetupManager.Setups.Count = 0 Then Return ""

		Dim nRecord As Integer = PCRecord(nPeriodicity, nCompression, False)
		If nRecord < 0 Then Return ""

		Dim oSignals As VTBase80.CVotingSignalsBase
		Dim sReturnValue As String = TIIf(goEasySetupManager.UseDefaultSetupWhenNoSignal, goEasySetupManager.DefaultSetup, "")

		If matPCS(nRecord).oSignals Is Nothing Then Return sReturnValue

		' An empty strategy name uses the whole signals object; otherwise the named strategy's
		' signals, which may be Nothing.
		If sStrategy.Length = 0 Then
			oSignals = matPCS(nRecord).oSignals
		Else
			oSignals = matPCS(nRecord).oSignals.GetSignals(sStrategy)
		End If

		If oSignals Is Nothing Then Return sReturnValue

		Dim tStats As VTBase80.TSTATS
		' Determine which strategy has the best signal
		oSignals.VotedStatistics(nPeriodicity, nCompression, tStats)

		' No signal type or no strategy name leads to the fallback; with an empty input name, the
		' strategy named by VotedStatistics chooses the setup.
		If tStats.SigType = 0 Or tStats.sStrategy = "" Then Return sReturnValue

		Return GetSetupForStrategy(TIIf(sStrategy.Length <> 0, sStrategy, tStats.sStrategy))

	End Function

	''' <summary>
	''' An unknown strategy id, or a strategy whose Setup is "", gets the manager's default setup.
	''' </summary>
	Private Function GetSetupForStrategy(ByVal sStrategy As String) As String
		Dim oStrategy As VTBase80.CStrategyBlockBase = goVote.GetStrategyByUniqueId(sStrategy)

		If oStrategy Is Nothing Then Return goEasySetupManager.DefaultSetup

		If oStrategy.Setup <> "" Then
			Return oStrategy.Setup
		End If

		Return goEasySetupManager.DefaultSetup
	End Function

	Private Function GetColorSortValueEx(ByVal nColor As Integer) As Integer

		' Keeps the low 24 bits with red in the top byte, so &HFF0000 has red 255 and ranks 8, and
		' &H00FF00 ranks 9.
		nColor = nColor And 16777215
		Dim Red As Integer = ((nColor \ 65536) Mod 256)
		Dim Green As Integer = ((nColor \ 256) Mod 256)
		Dim Blue As Integer = ((nColor \ 1) Mod 256)

		' Equal-pair tests come before single-channel tests; a gray value with all channels equal
		' matches neither and stays 5.
		Dim nValue As Integer = 5
		If Blue = Red AndAlso Red > Green Then
			nValue = 2
		ElseIf Blue = Green AndAlso Green > Red Then
			nValue = 3
		ElseIf Green = Red AndAlso Red > Blue Then
			nValue = 4
		ElseIf Blue > Red AndAlso Blue > Green Then
			nValue = 1
		ElseIf Green > Blue AndAlso Green > Red Then
			nValue = 9
		ElseIf Red > Blue AndAlso Red > Green Then
			nValue = 8
		End If
		Return nValue
	End Function

#End Region

#End Region

#Region "Group Trader Signals"

	''' <summary>
	''' Computes group statistics for each strategy enabled on this period and then for "All
	''' Strategies", attaching each result to oSignals.
	''' </summary>
	Private Sub RunGroupSignalsPC(ByVal oPeriod As VTUtility80.CPeriod, ByVal oSignals As VTBase80.CVotingSignalsBase)
		If moData Is Nothing Then Exit Sub

		Dim oDP As VTBase80.COTDPBase
		Dim oStats As VTBase80.TSTATS
		Dim nPCI As Integer
		Dim i As Integer
		Dim oGroupSettings As VTBase80.TypeGroupTraderSettings

		oDP = moData.DPObject(oPeriod.Periodicity, oPeriod.Compression)
		If oDP Is Nothing Then Exit Sub
		' Uses the live data object only for its record count, which SetGroupSignalStats receives.
		If DirectCast(oDP, VTBase80.CNSDPBase).NumRec = 0 Then Exit Sub

		nPCI = PCRecord(oPeriod.Periodicity, oPeriod.Compression, False)
		If nPCI < 0 Then Exit Sub

		With moData

			' ETF symbols load the ETF group trader settings; all other symbols load the regular
			' ones.
			If moData.IsETFSymbol Then
				goProfile.LoadGroupTraderSettings(True, oGroupSettings)
			Else
				goProfile.LoadGroupTraderSettings(False, oGroupSettings)
			End If
			For i = 0 To goVote.NumStrategies - 1
				If goVote.IsTimeFrameEnabledForStrategy(goVote.Strategy(i), oPeriod.Periodicity, oPeriod.Compression) Then
					goProcess.ProcessMajor = TL("%1: Calculating %2 Group's Statistics for %3...", msSymbol, oPeriod.DescriptionTL, goVote.Strategy(i))
					goOTProcessCallback.CalculateGroupStatisticsPC(msSymbol, msCountry, msExchange, mnSymbolType, .SymbolClass, .RelativeSymbol, oPeriod.Periodicity, oPeriod.Compression, goVote.Strategy(i), False, oGroupSettings, oStats)
					' The last boolean is the inverse of the settings'
					' bRunStrategiesOnGroupSymbols; oStats is reused for each call.
					SetGroupSignalStats(oSignals, oPeriod, goVote.Strategy(i), DirectCast(oDP, VTBase80.CNSDPBase).NumRec, Not oGroupSettings.bRunStrategiesOnGroupSymbols, oStats)
					' Handles pending events between strategies during the loop.
					goProcess.DoEvents(True)
				End If
			Next i
			goProcess.ProcessMajor = TL("%1: Calculating %2 Group's Statistics for %3...", msSymbol, oPeriod.DescriptionTL, "All Strategies")
			goOTProcessCallback.CalculateGroupStatisticsPC(msSymbol, msCountry, msExchange, mnSymbolType, .SymbolClass, .RelativeSymbol, oPeriod.Periodicity, oPeriod.Compression, "All Strategies", False, oGroupSettings, oStats)
			SetGroupSignalStats(oSignals, oPeriod, "All Strategies", DirectCast(oDP, VTBase80.CNSDPBase).NumRec, Not oGroupSettings.bRunStrategiesOnGroupSymbols, oStats)
		End With
	End Sub
#End Region
End Class
