' Keeps each processing center in maryPCS (one per period) in step with live data. It pushes
' buffered ticks into the center's data series, patches the last daily or weekly bar from quote
' fields, and decides when to notify subscribers in mcolNotify about new, forming or nearly
' complete bars. UpdateDPAndNotifyClients drives this path by calling ProcessTicks and
' UpdateDailyBar, then the two Must... checks, then NotifyBarsByIndex. Those checks read the
' dLastTick, dLastTickNotified, fLastUpdated, dNextBar and dNextBarNotified fields, and recording
' a notification in them stops the same condition firing again. The same center array is rebuilt,
' reloaded, saved, reset and disposed by the methods further down.
Option Strict Off
Option Explicit On

Imports VTBase80
Imports VTBase80.CNSDPBase

Imports VTUtility80
Imports VTUtility80.CUtility
Imports VTUtility80.modStatusBar
Imports VTUtility80.modMathHelper
Imports VTUtility80.modUtilityMain
Imports VTUtility80.modUtility
Imports VTUtility80.modMath
Imports VTUtility80.modEnums
Imports VTUtility80.modConstants

Imports GalteRix

Imports VTIndi80
Imports VTIndi80.CProjectionBase
Imports VTIndi80.CIndicatorBase
Imports VTIndi80.CCalc_DPTrendLines

Imports VTVotingEngine80
Imports VTVotingEngine80.modTypes

Partial Public Class CRTData
	Implements IOTRTData, IOTDataNotify



	'*****************************************************************************
	'Now update all processing centers based on period
	'*****************************************************************************
	Private Function UpdateDPAndNotifyClients(ByVal bLastTick As Boolean, _
											  ByVal nDailyFields As Integer, _
											  ByVal bUpdateDaily As Boolean) As Boolean
		Dim i As Integer
		Dim bLoadPending As Boolean
		Dim bNotifyForming As Boolean
		Dim bNotifyForming2 As Boolean
		Dim bDataSaved As Boolean = True
		Dim j As Integer
		Dim lNumRecOrig As Integer

		' A non-time-based center built on a base periodicity counts as pending if either it or
		' its base center (found with PCRecord) is still loading, so a derived center waits for
		' its base data.
		For i = 0 To mnPCCount - 1
			If (Not maryPCS(i).oPeriod.TimeBased) AndAlso _
			   (maryPCS(i).oPeriod.BasePeriodicity <> enuPeriodicity.None) Then
				bLoadPending = maryPCS(i).DataLoadIsPending OrElse _
								maryPCS(PCRecord(maryPCS(i).oPeriod.BasePeriodicity, _
												 maryPCS(i).oPeriod.BaseCompression)).DataLoadIsPending
			Else
				bLoadPending = maryPCS(i).DataLoadIsPending
			End If
			' A center is processed only if it has a series, is not pending, and has buffered
			' ticks or a daily update request. lNumRecOrig lets the notify test see whether bars
			' were added, and j = -1 means nothing changed.
			If Not (maryPCS(i).oDP Is Nothing) And _
					((maryPCS(i).nTicks > 0) Or bUpdateDaily) And _
					(Not bLoadPending) Then
				lNumRecOrig = maryPCS(i).oDP.NumRec
				j = -1
				bNotifyForming = False
				bNotifyForming2 = False

				'*****************************************************************************
				'Write any new ticks to data array
				'*****************************************************************************
				If maryPCS(i).nTicks > 0 Then
					' A negative result counts as no change, and zero leads to the forming-bar
					' checks below. A positive result with a changed record count triggers
					' notification, and the value is passed on as the bar count.
					j = maryPCS(i).oDP.ProcessTicks(maryPCS(i).adTimes, maryPCS(i).afPrices, maryPCS(i).afVolume, maryPCS(i).nTicks)

					'*****************************************************************************
					'Send new data to clients
					'*****************************************************************************
					If j >= 0 Then
						' Shrinks tick buffers that had grown large once traffic drops. For
						' example, with nMaxTicks 200 and only 4 ticks this pass, the arrays
						' become 26 elements (indexes 0 to 25) and ReDim Preserve keeps the
						' leading entries.
						If (maryPCS(i).nTicks < 10) And (maryPCS(i).nMaxTicks >= 100) Then
							maryPCS(i).nMaxTicks = 25
							ReDim Preserve maryPCS(i).adTimes(maryPCS(i).nMaxTicks)
							ReDim Preserve maryPCS(i).afPrices(maryPCS(i).nMaxTicks)
							ReDim Preserve maryPCS(i).afVolume(maryPCS(i).nMaxTicks)
						End If
					End If
				End If

				' Daily and weekly bars may be patched from quote fields. A successful patch
				' raises j from -1 to 0, so the series counts as changed without claiming new
				' bars.
				If bUpdateDaily And ((maryPCS(i).oPeriod.Periodicity = enuPeriodicity.Day) Or (maryPCS(i).oPeriod.Periodicity = enuPeriodicity.Week)) Then
					If UpdateDailyBar(i, nDailyFields) Then
						If j < 0 Then j = 0
					End If
				End If
				' A center is marked unsaved whenever this pass changed its series (j >= 0). The
				' function returns True if any processed center has unsaved changes.
				maryPCS(i).bDataSavedUpToDate = (j < 0)
				bDataSaved = bDataSaved And maryPCS(i).bDataSavedUpToDate

				If maryPCS(i).oDP.NumRec > 0 Then
					If bLastTick Then
						If maryPCS(i).nTicks > 0 Then
							' The first time through, dLastTickNotified is seeded with the current
							' tick, because both Must... checks exit while it is still
							' Date.MinValue.
							maryPCS(i).dLastTick = maryPCS(i).adTimes(maryPCS(i).nTicks - 1)
							If maryPCS(i).dLastTickNotified = Date.MinValue Then maryPCS(i).dLastTickNotified = maryPCS(i).dLastTick
							maryPCS(i).dNextBar = maryPCS(i).oTradePeriodPC.NextTradeDate(maryPCS(i).oDP.Date(maryPCS(i).oDP.NumRec - 1))

							' Forming and prior-completion checks run only when the last bar was
							' updated without new bars being reported.
							If j = 0 Then
								bNotifyForming = MustNotifyFormingBars(i, maryPCS(i).oPeriod.Periodicity, maryPCS(i).oPeriod.Compression)
								bNotifyForming2 = MustNotifyPriorBarCompletion(i, maryPCS(i).oPeriod.Periodicity, maryPCS(i).oPeriod.Compression)
							End If
						End If
					End If
				End If

				' And binds tighter than Or, so this notifies when new bars arrived with a changed
				' record count, or when either check fired. For example, j = 2 with NumRec going
				' from 100 to 102 notifies 2 bars, while j = 0 with bNotifyForming true notifies
				' 0.
				If (j > 0) And (lNumRecOrig <> maryPCS(i).oDP.NumRec) Or bNotifyForming Or bNotifyForming2 Then
					SetDataStatus()
					NotifyBarsByIndex(i, j)
					' Matching dLastTickNotified to dLastTick makes both Must... checks exit until
					' a newer tick arrives.
					maryPCS(i).dLastTickNotified = maryPCS(i).dLastTick
					maryPCS(i).fLastUpdated = Timer
					If (bNotifyForming2) Then SetPriorBarCompletionStats(i, maryPCS(i).oPeriod.Periodicity, maryPCS(i).oPeriod.Compression)
				End If
			End If

			' Cleared for every center, including skipped pending ones, so ticks buffered during a
			' load are dropped.
			maryPCS(i).nTicks = 0
		Next

		Return Not bDataSaved
	End Function


	''' <summary>
	''' Picks the first non-null center with daily periodicity. If there is none, it falls back to
	''' center 0's series, which may be Nothing, and it returns Nothing when there are no centers.
	''' </summary>
	Private Function GetNetChangeDP() As VTBase80.CNSDPBase
		If mnPCCount = 0 Then Return Nothing
		Dim i As Integer

		GetNetChangeDP = maryPCS(0).oDP

		For i = 0 To mnPCCount - 1
			If (Not maryPCS(i).oDP Is Nothing) Then
				If maryPCS(i).oPeriod.Periodicity = enuPeriodicity.Day Then
					GetNetChangeDP = maryPCS(i).oDP
					Exit For
				End If
			End If
		Next
	End Function

	''' <summary>
	''' Do While True serves as a breakable block, and every early Exit Do leaves the result False.
	''' Minute periods wait a third of the bar length in seconds since fLastUpdated, and other
	''' periods wait 1800 s. For example, 15-minute bars need 15*60/3 = 300 s.
	''' </summary>
	Public Function MustNotifyFormingBars(ByVal nIndex As Integer, _
										  ByVal nPeriodicity As enuPeriodicity, _
										  ByVal nCompression As Int16) As Boolean
		Dim sNativeErrorInfo As String = String.Empty

		Try
			Do While True
				If (goProfile Is Nothing) OrElse (Not goProfile.AnalyzeFormingBars) Then Exit Do
				If nIndex < 0 Then nIndex = PCRecord(nPeriodicity, nCompression)
				If (maryPCS(nIndex).oDP Is Nothing) Or maryPCS(nIndex).DataLoadIsPending Then Exit Do

				Dim fSecondsPassed As Single
				Dim lNumRec As Integer = maryPCS(nIndex).oDP.NumRec
				If lNumRec = 0 Then Exit Do

				If maryPCS(nIndex).dLastTickNotified = maryPCS(nIndex).dLastTick Then Exit Do
				If maryPCS(nIndex).dLastTickNotified = Date.MinValue Then Exit Do

				' IIf evaluates both branches before choosing, and CSng turns the resulting Object
				' into the threshold.
				fSecondsPassed = CSng(IIf((maryPCS(nIndex).oPeriod.Periodicity = enuPeriodicity.Minute), (maryPCS(nIndex).oPeriod.Compression * 60) / 3, 1800))

				MustNotifyFormingBars = (Timer - maryPCS(nIndex).fLastUpdated) >= fSecondsPassed
				Exit Do
			Loop
		Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeErrorInfo)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & _
					"NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeErrorInfo, False)
		End Try
	End Function


	''' <summary>
	''' Records that forming bars were reported for a center, with the same two assignments the main
	''' loop makes after notifying. A negative nIndex is resolved through PCRecord.
	''' </summary>
	Public Sub SetFormingBarsStats(ByVal nIndex As Integer, _
								   ByVal nPeriodicity As enuPeriodicity, _
								   ByVal nCompression As Int16)
		Dim sNativeErrorInfo As String = String.Empty

		Try
			If nIndex < 0 Then nIndex = PCRecord(nPeriodicity, nCompression)
			maryPCS(nIndex).dLastTickNotified = maryPCS(nIndex).dLastTick
			maryPCS(nIndex).fLastUpdated = Timer
		Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeErrorInfo)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & _
					"NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeErrorInfo, False)
		End Try
	End Sub

	''' <summary>
	''' Shares the preconditions of MustNotifyFormingBars, and also needs dNextBar to differ from
	''' dNextBarNotified so each upcoming bar boundary is reported once. Different days of the month
	''' return True straight away. Otherwise the result is True within SecondsPriorBarCompletion of
	''' the next bar; for example, a last tick at 10:29:50, a next bar at 10:30:00 and a setting of
	''' 15 give 10 &lt;= 15.
	''' </summary>
	Public Function MustNotifyPriorBarCompletion(ByVal nIndex As Integer, _
										   ByVal nPeriodicity As enuPeriodicity, _
										   ByVal nCompression As Int16) As Boolean
		Dim sNativeErrorInfo As String = String.Empty

		Try
			Do While True
				If (goProfile Is Nothing) OrElse (Not goProfile.AnalyzePriorBarCompletion) Then Exit Do
				If nIndex < 0 Then nIndex = PCRecord(nPeriodicity, nCompression)
				If (maryPCS(nIndex).oDP Is Nothing) Or maryPCS(nIndex).DataLoadIsPending Then Exit Do

				Dim lNumRec As Integer = maryPCS(nIndex).oDP.NumRec
				If lNumRec = 0 Then Exit Do

				If maryPCS(nIndex).dLastTickNotified = maryPCS(nIndex).dLastTick Then Exit Do
				If maryPCS(nIndex).dLastTickNotified = Date.MinValue Then Exit Do

				If (maryPCS(nIndex).dNextBar = maryPCS(nIndex).dNextBarNotified) Then Exit Do
				' Day compares only the day-of-month numbers of the two dates.
				If Day(maryPCS(nIndex).dLastTick) <> Day(maryPCS(nIndex).dNextBar) Then
					MustNotifyPriorBarCompletion = True
				Else
					MustNotifyPriorBarCompletion = DateDiff("s", maryPCS(nIndex).dLastTick, maryPCS(nIndex).dNextBar) <= goProfile.SecondsPriorBarCompletion
				End If
				Exit Do
			Loop
		Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeErrorInfo)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & _
					"NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeErrorInfo, False)
		End Try
	End Function
	''' <summary>
	''' Also stores dNextBarNotified, which suppresses further prior-completion notices until
	''' dNextBar moves to a later bar.
	''' </summary>
	Public Sub SetPriorBarCompletionStats(ByVal nIndex As Integer, _
										  ByVal nPeriodicity As enuPeriodicity, _
										  ByVal nCompression As Int16)
		Dim sNativeErrorInfo As String = String.Empty

		Try
			If nIndex < 0 Then nIndex = PCRecord(nPeriodicity, nCompression)
			maryPCS(nIndex).dLastTickNotified = maryPCS(nIndex).dLastTick
			maryPCS(nIndex).fLastUpdated = Timer
			maryPCS(nIndex).dNextBarNotified = maryPCS(nIndex).dNextBar
		Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeErrorInfo)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & _
					"NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeErrorInfo, False)
		End Try
	End Sub

	''' <summary>
	''' Sends the center's periodicity, compression and bar count to every non-null subscriber.
	''' </summary>
	Private Sub NotifyBarsByIndex(ByVal nIndex As Integer, ByVal nNumBars As Integer)
		Dim oData As IOTDataNotify
		Dim i As Integer

		i = nIndex
		For Each oData In mcolNotify
			If Not (oData Is Nothing) Then oData.NotifyBars(Me, maryPCS(i).oPeriod.Periodicity, maryPCS(i).oPeriod.Compression, nNumBars)
		Next

	End Sub

	''' <summary>
	''' Does nothing for an empty series. For GaAInternal symbols the price modifier comes from
	''' CalculatePriceAdjustment on the typical price and the last close, and for other symbol types
	''' it comes from the trade period. A modifier of 0 or 1 leaves prices untouched, and the profit
	''' data is attached before the symbol object is disposed.
	''' </summary>
	Private Sub SetDPWithProfitDataNET(ByVal bSetTrendlines As Boolean, _
									   ByRef oDP As VTVotingEngine80.CDP, _
									   ByVal nSymbolType As enuSymbolType, _
									   ByVal oTP As VTBase80.INSTradePeriodPC, _
									   ByVal oDPMgr As VTBase80.IOTDPMgr)
		Dim fPriceModifier As Single
		Dim oCP As VTUtility80.CProfitData
		Dim oSymbol As VTBase80.INSSymbol

		If oDP.NumRec = 0 Then Exit Sub
		If bSetTrendlines Then AttachTrendLineToDP(oDP)

		oSymbol = oDPMgr.GetSymbolObject(oDP)
		oCP = New CProfitData
		If nSymbolType = enuSymbolType.GaAInternal Then
			If oDP.NumRec > 0 Then
				fPriceModifier = oCP.CalculatePriceAdjustment(oSymbol.TypicalPrice, oDP.Close(oDP.NumRec - 1))
			Else
				fPriceModifier = 0
			End If
		Else
			fPriceModifier = oTP.PriceModifier
		End If
		If (fPriceModifier <> 0) And (fPriceModifier <> 1) Then
			oDP.AdjustDPDataWithPriceModifier(fPriceModifier)
		End If

		oCP.SetProfitData(oSymbol, oDP)
		oDP.ProfitData = oCP
		oSymbol.Dispose()
	End Sub

	''' <summary>
	''' Adds one trend-line calculation per term from ShortTerm through LongTerm. Terms whose
	''' UniqueID already exists are skipped, so repeat calls add no duplicates, and
	''' UpdateCalculations(0) runs afterwards.
	''' </summary>
	Public Sub AttachTrendLineToDP(ByVal oDP As VTVotingEngine80.CDP)
		Dim sNativeErrorInfo As String = String.Empty

		Try
			If oDP Is Nothing Then Exit Sub

			Dim oCalc As CCalc_DPTrendLines
			Dim nTerm As Int16

			For nTerm = enuTerm.ShortTerm To enuTerm.LongTerm
				oCalc = New CCalc_DPTrendLines
				oCalc.Term = CType(nTerm, enuTerm)
				If Not oDP.CalculationExist(oCalc.UniqueID) Then
					oDP.AddCalculation(oCalc)
				End If
			Next nTerm

			oDP.UpdateCalculations(0)
		Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeErrorInfo)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & _
					"NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeErrorInfo, False)
		End Try
	End Sub

	''' <summary>
	''' Marks every center pending and outdated, clears its request flag and drops buffered ticks.
	''' UpdateDPAndNotifyClients then skips these centers until they are loaded again.
	''' </summary>
	Public Sub Reset()
		Dim sNativeErrorInfo As String = String.Empty

		Try
			Dim i As Integer

			For i = 0 To mnPCCount - 1
				With maryPCS(i)
					.DataLoadIsPending = True
					.DataOutdated = True
					.bDataRequested = False
					.nTicks = 0
				End With
			Next
		Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeErrorInfo)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & _
					"NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeErrorInfo, False)
		End Try
	End Sub

	''' <summary>
	''' Expects adVals sorted ascending with at least one value, and targets at or beyond either end
	''' clamp to index 0 or the last index. A match within one second returns at once. Otherwise h
	''' ends on the last value below the target and bDefaultLow chooses h or h + 1. For example, in
	''' {9:00, 9:05, 9:10}, searching 9:07 ends with h = 1, giving 1 when low and 2 when not.
	''' </summary>
	Private Function BinarySearchDate(ByRef adVals() As Date, _
									  ByVal lNumVals As Integer, _
									  ByVal dSearchVal As Date, _
									  ByVal bDefaultLow As Boolean) As Integer
		Dim l As Integer
		Dim h As Integer
		Dim m As Integer

		Dim tsTolerance As TimeSpan = New TimeSpan(0, 0, 1)

		l = 0
		h = lNumVals - 1

		If dSearchVal <= adVals(0) Then Return 0
		If dSearchVal >= adVals(h) Then Return h

		Do While (l <= h)
			m = (l + h) \ 2
			If ((dSearchVal - adVals(m)) < tsTolerance) AndAlso ((adVals(m) - dSearchVal) < tsTolerance) Then
				Return m
			ElseIf adVals(m) > dSearchVal Then
				h = m - 1
			Else
				l = m + 1
			End If
		Loop
		If h >= lNumVals Then
			Return (lNumVals - 1)
		ElseIf h < 0 Then
			Return 0
		ElseIf bDefaultLow Then
			Return h
		Else
			Return IIf(h + 1 < lNumVals, h + 1, h)
		End If
	End Function

	''' <summary>
	''' Returns True only when it rewrites the last bar. That needs a quote trade time, nonzero
	''' open, high, low and close, and volume for cash indexes. The quote's trade date from
	''' MakeTradeDate must also equal the last bar's date.
	''' </summary>
	Private Function UpdateDailyBar(ByVal nIndex As Integer, ByVal nFieldsMask As Integer) As Boolean
		Dim dDate As Date
		Dim dFieldDate As Date

		Dim fOpen As Single
		Dim fHigh As Single
		Dim fLow As Single
		Dim fClose As Single
		Dim fVolume As Single

		Dim lNumRec As Integer
		Dim oDP As VTVotingEngine80.CDP

		If maryPCS(nIndex).oDP Is Nothing Then Exit Function

		If (mdFieldTradeTime = Date.MinValue) Or (mfFieldOpen = 0) Or (mfFieldHigh = 0) Or (mfFieldLow = 0) Or (mfFieldClose = 0) Then Exit Function
		If (mnSymbolType = enuSymbolType.CashIndex) And (mfFieldVolume = 0) Then Exit Function

		oDP = maryPCS(nIndex).oDP
		lNumRec = oDP.NumRec
		If lNumRec > 0 Then
			dDate = oDP.Date(lNumRec - 1)
			fOpen = oDP.Open(lNumRec - 1)
			fHigh = oDP.High(lNumRec - 1)
			fLow = oDP.Low(lNumRec - 1)
			fClose = oDP.Close(lNumRec - 1)
			fVolume = oDP.Volume(lNumRec - 1)
		Else
			Exit Function
		End If
		oDP = Nothing

		With maryPCS(nIndex)
			dFieldDate = .oTradePeriodPC.MakeTradeDate(mdFieldTradeTime)

			If dFieldDate <> dDate Then Exit Function

			' Skips the rewrite when high and low already match. Daily bars must also match open,
			' volume, and the last price mfFieldLast against the close.
			If (fHigh = CSng(mfFieldHigh)) And (fLow = CSng(mfFieldLow)) And ((maryPCS(nIndex).oPeriod.Periodicity <> enuPeriodicity.Day) Or ((fOpen = CSng(mfFieldOpen)) And (fClose = CSng(mfFieldLast)) And mfFieldVolume = fVolume)) Then
				Exit Function
			End If

			' Each mask bit picks a field copied from the quote for daily bars: 1 open, 2 high, 4
			' low, 4194304 close and 128 volume.
			If maryPCS(nIndex).oPeriod.Periodicity = enuPeriodicity.Day Then
				If (nFieldsMask And 1) <> 0 Then
					fOpen = CSng(mfFieldOpen)
				End If
				If (nFieldsMask And 2) <> 0 Then
					fHigh = CSng(mfFieldHigh)
				End If
				If (nFieldsMask And 4) <> 0 Then
					fLow = CSng(mfFieldLow)
				End If
				If (nFieldsMask And 4194304) <> 0 Then
					fClose = CSng(mfFieldClose)
				End If
				If (nFieldsMask And 128) <> 0 Then
					fVolume = CSng(mfFieldVolume)
				End If
			Else
				' Weekly bars need bit 2 or 4 and only widen the range. For example, with bit 2, a
				' quote high of 52 raises a week high of 50, while 48 leaves it unchanged.
				If (nFieldsMask And 6) = 0 Then Exit Function

				If (nFieldsMask And 2) <> 0 Then
					If mfFieldHigh > fHigh Then fHigh = CSng(mfFieldHigh)
				Else
					If mfFieldLow < fLow Then fLow = CSng(mfFieldLow)
				End If
			End If

			' Keeps the bar consistent by widening low and high to enclose open and close. For
			' example, with open 10, high 11, low 9.5 and close 11.4, high becomes Max(11, 10,
			' 9.5, 11.4) = 11.4.
			If (nFieldsMask And OHLC_MASK) <> 0 Then
				If (fLow > fOpen) OrElse _
					(fLow > fHigh) OrElse _
					(fLow > fClose) Then
					fLow = Math.Min(fLow, Math.Min(fOpen, Math.Min(fHigh, fClose)))
				End If
				If (fHigh < fOpen) OrElse _
					(fHigh < fLow) OrElse _
					(fHigh < fClose) Then
					fHigh = Math.Max(fHigh, Math.Max(fOpen, Math.Max(fLow, fClose)))
				End If
			End If

			' The date is written back unchanged, and the new prices go to the last record.
			With maryPCS(nIndex).oDP
				.SetDate(lNumRec - 1, dDate)
				.SetPrice(lNumRec - 1, fOpen, fHigh, fLow, fClose, fVolume, 0)
			End With

			UpdateDailyBar = True
		End With
	End Function

	''' <summary>
	''' The static bLoading flag ignores re-entrant calls, and Finally always clears it.
	''' </summary>
	Private Sub IOTRTData_LoadData(ByVal sPath As String, ByVal nSourceIndex As Int16)
		Static bLoading As Boolean
		Dim i As Integer
		Dim bPendingLoad As Boolean
		Dim oData As CRTData
		Dim oNotify As IOTDataNotify
		Dim oSymbol As CSymbol

		If bLoading Then Exit Sub

		Try
			bLoading = True
			msPath = sPath
			mnSourceIndex = nSourceIndex

			' Composite symbols load each component CRTData with progress text. If any component
			' reports DataLoadDone, a composite series is then built for every center.
			If mnSymbolType = enuSymbolType.TransIndex OrElse mbPairTrader Then
				goProcess.ProcessIsDone = False
				oSymbol = New CSymbol
				For Each oData In mcolRTData.Values()
					oSymbol.SymType = oData.SymbolType
					oSymbol.Symbol = oData.Symbol
					goProcess.ProcessMajor = TL("%1: Loading data", oData.Symbol)
					oData.LoadData(oSymbol.PathName, oSymbol.PathIndex)
					bPendingLoad = bPendingLoad Or oData.DataLoadDone
				Next
				goProcess.ProcessMajor = ""
				goProcess.ProcessIsDone = True
				oSymbol.Dispose()
				If bPendingLoad Then
					For i = 0 To mnPCCount - 1
						CompositeCreateDP(maryPCS(i).oPeriod.Periodicity, maryPCS(i).oPeriod.Compression)
					Next
				End If
			Else
				' Plain symbols load every center. Daily profile mode then trims the bars, after
				' which quote fields are read and net change is computed on the daily series
				' before clients get a total-change notice.
				For i = 0 To mnPCCount - 1
					LoadDataByIndex(i)
				Next i
				If Not (goWorld Is Nothing) Then
					If goWorld.ProfileMode = enuProfileMode.Daily Then
						'This trucates the n-Live db to one day of data
						ReduceBars()
					End If
				End If
				LoadDataFields()
				CalculateNetChange(GetNetChangeDP, -1, mfFieldNet, mfFieldNetPct)

				'Notify client of complete change of data
				For Each oNotify In mcolNotify
					If Not (oNotify Is Nothing) Then
						oNotify.NotifyChange(Me, enuDataChangedType.dtTotalChange, 0, 0)
					End If
				Next
			End If
		Finally
			bLoading = False
		End Try
	End Sub

	''' <summary>
	''' Order matters here: the object is destroyed and the data-server handle closed before the
	''' optional compaction. Each center then gets a fresh trade-period reference and an empty CDP.
	''' The handle is reopened for enabled native sources, the analysis is revoted, data is loaded,
	''' and missing data is optionally requested.
	''' </summary>
	Public Sub ReloadData(ByVal bDelete As Boolean, ByVal bDownload As Boolean) Implements IOTRTData.ReLoadData
		Dim sNativeErrorInfo As String = String.Empty

		Try
			Dim i As Integer
			Dim oAnalyze As CAnalyze = Nothing

			Destroy()
			goDataServer.CloseHandle(Me, True)
			If bDelete Then CompactData(True)
			For i = 0 To mnPCCount - 1
				If maryPCS(i).oPeriod.BasePeriodicity = enuPeriodicity.None Then
					' Centers with no base periodicity use minute-1 as the base. Sub-daily periods
					' use msExchangeAll when all sessions are enabled.
					maryPCS(i).oTradePeriodPC = goTradePeriodMgr.GetReferenceEx(msSymbol, msCountry, TIIf(mbAllSessions AndAlso maryPCS(i).oPeriod.Periodicity < enuPeriodicity.Day, msExchangeAll, msExchange), maryPCS(i).oPeriod.Periodicity, maryPCS(i).oPeriod.Compression, enuPeriodicity.Minute, 1, enuNSTimeZone.None, 0, enuPeriodicity.Unknown, False, Nothing)
				Else
					maryPCS(i).oTradePeriodPC = goTradePeriodMgr.GetReferenceEx(msSymbol, msCountry, TIIf(mbAllSessions AndAlso maryPCS(i).oPeriod.Periodicity < enuPeriodicity.Day, msExchangeAll, msExchange), maryPCS(i).oPeriod.Periodicity, maryPCS(i).oPeriod.Compression, maryPCS(i).oPeriod.BasePeriodicity, maryPCS(i).oPeriod.BaseCompression, enuNSTimeZone.None, 0, enuPeriodicity.Unknown, False, Nothing)
				End If
				maryPCS(i).oDP = New VTVotingEngine80.CDP
				InitializeDP(maryPCS(i).oDP, maryPCS(i).oPeriod)
			Next

			If mbEnabled And mbNativeDataSource Then
				goDataServer.OpenHandle(Me, msSymbol, msCountry, msExchange, mnSymbolType)
			End If

			oAnalyze = goAnalyzeServer.GetReference(msSymbol, msCountry, msExchange, mnSymbolType, Nothing)
			If (oAnalyze IsNot Nothing) Then
				oAnalyze.Revote()
				goAnalyzeServer.FreeReference(oAnalyze, Nothing)
			End If

			LoadData(msPath, mnSourceIndex)

			If bDownload Then RequestMissingData(True)
		Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeErrorInfo)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & _
					"NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeErrorInfo, False)
		End Try
	End Sub

	''' <summary>
	''' Skipped for TransIndex symbols and when the data server reports EOD. Only loaded, time-based
	''' centers with unsaved changes are written, and their buffered ticks are flushed into the
	''' series first so the saved data includes them.
	''' </summary>
	Private Sub IOTRTData_SaveData()
		Dim i As Integer
		Dim lReturn As Integer
		Dim bSaved As Boolean = False

		If mnSymbolType = enuSymbolType.TransIndex Then Exit Sub

		If goDataServer.EOD Then Exit Sub

		For i = 0 To mnPCCount - 1
			If maryPCS(i).DataLoadIsPending = False Then
				If maryPCS(i).oPeriod.TimeBased Then
					If maryPCS(i).bDataSavedUpToDate = False Then
						If maryPCS(i).nTicks > 0 Then
							lReturn = maryPCS(i).oDP.ProcessTicks(maryPCS(i).adTimes, maryPCS(i).afPrices, maryPCS(i).afVolume, maryPCS(i).nTicks)
							maryPCS(i).nTicks = 0
						End If

						If maryPCS(i).oDP.NumRec > 0 Then
							SaveDP(maryPCS(i).oDP, maryPCS(i).oPeriod.Periodicity, maryPCS(i).oPeriod.Compression, maryPCS(i).MinRecs)
						End If
						maryPCS(i).bDataSavedUpToDate = True
					End If
				End If
			End If
		Next i
	End Sub

	''' <summary>
	''' Subscribers receive dtDestroy before any series is disposed. Every center is then marked
	''' pending and not loaded, and the start date and price-modifier state are cleared.
	''' </summary>
	Private Sub IOTRTData_Dispose() Implements IOTRTData.Dispose
		Dim i As Integer
		Dim oData As IOTDataNotify

		For Each oData In mcolNotify
			If Not (oData Is Nothing) Then
				'Notify any clients that at RTData object is being destroyed.
				oData.NotifyChange(Me, enuDataChangedType.dtDestroy, 0, 0)
			End If
		Next

		For i = 0 To mnPCCount - 1
			If Not maryPCS(i).oDP Is Nothing Then
				maryPCS(i).oDP.Dispose()
			End If
			maryPCS(i).DataLoadIsPending = True
			maryPCS(i).InitialDataLoaded = False
		Next

		mbCallLoadOTData = False
		mdStartDate = Date.MinValue
		mbAdjustNumRec = False
		mfSavedPriceModifier = 0
		mfPriceModifier = 0

	End Sub

End Class
