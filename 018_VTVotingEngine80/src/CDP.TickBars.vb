Option Strict Off
Option Explicit On

Imports VTBase80

Partial Public Class CDP
	Inherits VTBase80.COTDPBase

#Region "---[ DECLARATIONS ]---"

#End Region

	''' <summary>
	''' Volume bars: a bar closes once its volume reaches the size. Volume over the size is split
	''' into further bars one millisecond apart.
	''' </summary>
	Private Sub ProcessTickVolume(ByVal dTime As System.DateTime, ByVal fPrice As Single, ByVal fVolume As Single, ByVal bProcessDP As Boolean, ByRef nNumBarsAdded As Integer)
		Dim fATR As Single
		Dim fCalcParam As Single
		Dim lDPIndex As Integer

		'-- Determine volume parameter (may be absolute or ATR based)
		If mnCalcParamUnit = enuPriceUnit.puATR Then
			Dim oSourceDP As VTBase80.CNSDPBase
			' Tick series have no bars to average, so ATR is taken from the 1-minute series.
			If moPeriod.BasePeriodicity = enuPeriodicity.pdtyTick Then
				oSourceDP = Me.GetDP(enuDPConfirmation.dfcNone, enuPeriodicity.pdtyMinute, 1)
			Else
				oSourceDP = Me.GetDP(enuDPConfirmation.dfcNone, moPeriod.BasePeriodicity, moPeriod.BaseCompression)
			End If
			If (oSourceDP Is Nothing) Then Exit Sub

			lDPIndex = oSourceDP.FindRecordByDate(dTime)
			' Index 0 is rejected as well as not found, so a tick matching the first source record
			' makes no bars.
			If (lDPIndex <= 0) Then Exit Sub
			If (lDPIndex >= oSourceDP.NumRec) Then Exit Sub

			'-- Calc ATR
			With DirectCast(oSourceDP, VTBase80.COTDPBase)
				fATR = .GetDPCalculation(enuDPCalculationType.ATR, enuTerm.None, New Single() {mnCalcATRPeriods, 5}).SingleData(0, lDPIndex)
			End With

			'-- Don't process DP if ATR is 0 (TERIndicatorsBase returns 0 if the ATR 
			'   is not yet calculated) or if the ATR is empty (TERIndicatorsBase returns EMPTY
			'   if the ATR is empty body has missing data)
			If (fATR <= 0) Then Exit Sub
			If (fATR = Single.MinValue) Then Exit Sub

			' Floor the size at 1 so the split loop always makes progress. Example: 0.5 x ATR 1.2
			' = 0.6, which becomes 1.
			If (mfCalcParam * fATR <= 1) Then
				fCalcParam = 1
			Else
				fCalcParam = mfCalcParam * fATR
			End If
		Else
			fCalcParam = mfCalcParam
		End If

		'-- Create volume bars if necessary
		Dim nNumBarsBeforeUpdate As Integer = mlNumRec
		' Keep adding to the last bar until its volume reaches the size; at or over it, a new bar
		' is started.
		If mlNumRec > 0 AndAlso mafVolume(mlNumRec - 1) < fCalcParam Then
			Call UpdateExistingBar(dTime, fPrice, fVolume)
		Else
			CreateNewBar(fPrice, fVolume, dTime, bProcessDP, nNumBarsAdded)
			dTime = dTime.AddMilliseconds(1)
		End If
		' Example: size 100 and a bar of volume 250 gives bars of 100, 100 and 50.
		While (mafVolume(mlNumRec - 1) > fCalcParam)
			fVolume = mafVolume(mlNumRec - 1) - fCalcParam
			mafVolume(mlNumRec - 1) = fCalcParam
			' Split bars are created with bProcessDP False; they are processed together by the
			' ProcessDP call below.
			CreateNewBar(fPrice, fVolume, dTime, False, nNumBarsAdded)
			dTime = dTime.AddMilliseconds(1)
		End While
		If (bProcessDP) Then
			' nNumBarsBeforeUpdate is the first index to recalculate, so only new bars and the one
			' before them are processed.
			If (nNumBarsBeforeUpdate < mlNumRec) Then
				ProcessDP(True, True, nNumBarsBeforeUpdate, False)
			End If
		End If
	End Sub

	Private Sub ProcessTickRange(ByVal dTime As System.DateTime, ByVal fLast As Single, ByVal fVolume As Single, ByVal bProcessDP As Boolean, ByRef nNumBarsAdded As Integer)
		Dim fRange As Single
		Dim nNumBarsBeforeUpdate As Integer

		'-- Determine range to use for the current bar
		Select Case mnCalcParamUnit
		Case enuPriceUnit.puPoints
			fRange = mfCalcParam

		Case enuPriceUnit.puPercent
			' The percent base follows the breakout side: a move above the high uses the low, a
			' move below the low uses the high. Example: low 50, 2% gives a range of 1.
			If mlNumRec > 0 Then
				If fLast >= mafHigh(mlNumRec - 1) Then
					fRange = mafLow(mlNumRec - 1) * mfCalcParam / 100
				ElseIf fLast <= mafLow(mlNumRec - 1) Then
					fRange = mafHigh(mlNumRec - 1) * mfCalcParam / 100
				Else
					fRange = mafClose(mlNumRec - 1) * mfCalcParam / 100
				End If
			End If

		Case enuPriceUnit.puATR
			'-- Get DP of source period (for ATR Calcs)
			Dim oSourceDP As VTBase80.CNSDPBase
			If moPeriod.BasePeriodicity = enuPeriodicity.pdtyTick Then
				oSourceDP = Me.GetDP(enuDPConfirmation.dfcNone, enuPeriodicity.pdtyMinute, 1)
			Else
				oSourceDP = Me.GetDP(enuDPConfirmation.dfcNone, moPeriod.BasePeriodicity, moPeriod.BaseCompression)
			End If
			If (oSourceDP Is Nothing) Then Exit Sub

			'-- Get ATR
			Dim lDPIndex As Integer = oSourceDP.FindRecordByDate(dTime)
			If (lDPIndex <= 0) Then Exit Sub
			If (lDPIndex >= oSourceDP.NumRec) Then Exit Sub

			Dim fATR As Single = oSourceDP.ATREx(lDPIndex, mnCalcATRPeriods)
			If (fATR <= 0) Then Exit Sub
			If (fATR = Single.MinValue) Then Exit Sub
			fRange = mfCalcParam * fATR
		End Select

		'-- Create Range bars if necessary
		nNumBarsBeforeUpdate = mlNumRec
		' No range is needed for the first bar; fRange is still 0 in percent mode here.
		If mlNumRec = 0 Then
			CreateNewBar(fLast, fVolume, dTime, bProcessDP, nNumBarsAdded)
		ElseIf (fLast <= mafLow(mlNumRec - 1)) AndAlso ((mafHigh(mlNumRec - 1) - fLast) >= fRange) Then
			' Each pass closes the current bar exactly one range below its high, then opens the
			' next bar one cent under that close. Example: high 10.00, range 0.50, last 9.20
			' closes at 9.50 and opens 9.49; 9.49 - 9.20 is under 0.50, so the loop stops.
			Do While (fLast <= mafLow(mlNumRec - 1)) AndAlso ((mafHigh(mlNumRec - 1) - fLast) >= fRange)
				Call UpdateExistingBar(dTime, mafHigh(mlNumRec - 1) - fRange, 0)
				Call CreateNewBar(mafClose(mlNumRec - 1) - 0.01F, fVolume, dTime, bProcessDP, nNumBarsAdded)
				dTime = dTime.AddMilliseconds(1)
			Loop
		ElseIf (fLast >= mafHigh(mlNumRec - 1)) AndAlso ((fLast - mafLow(mlNumRec - 1)) >= fRange) Then
			Do While (fLast >= mafHigh(mlNumRec - 1)) AndAlso ((fLast - mafLow(mlNumRec - 1)) >= fRange)
				' Mirror of the downward case: close at low + range, next bar opens one cent
				' above.
				Call UpdateExistingBar(dTime, mafLow(mlNumRec - 1) + fRange, 0)
				Call CreateNewBar(mafClose(mlNumRec - 1) + 0.01F, fVolume, dTime, bProcessDP, nNumBarsAdded)
				dTime = dTime.AddMilliseconds(1)
			Loop
		Else
			' Inside the range, the tick only extends the current bar and adds volume.
			Call UpdateExistingBar(dTime, fLast, fVolume)
		End If
		If (bProcessDP) Then
			If (nNumBarsBeforeUpdate < mlNumRec) Then
				ProcessDP(True, True, nNumBarsBeforeUpdate, False)
			End If
		End If
	End Sub

	''' <summary>
	''' Builds whole range bars from fFirst toward fSecond, each spanning exactly fRange. The start
	''' shifts one cent with the direction of the last bar.
	''' </summary>
	Private Sub CreateRangeBars(ByVal dTime As Date, ByVal fFirst As Single, ByVal fSecond As Single, ByVal fVolume As Single, ByVal fRange As Single, ByRef nNumBarsAdded As Integer)
		Dim i As Single
		Dim nBarsAdded As Integer

		i = fFirst

		If (fSecond > fFirst) Then
			'.. Price moved up
			Do While ((i + fRange) <= fSecond)
				If (mafClose(mlNumRec - 1) > mafOpen(mlNumRec - 1)) Then
					i = i + 0.01F
				Else
					i = i - 0.01F
				End If
				Call CreateNewBar(i, i + fRange, i, i + fRange, fVolume, dTime, False, nBarsAdded)
				nNumBarsAdded = nNumBarsAdded + nBarsAdded
				i = i + fRange
				dTime = dTime.AddMilliseconds(1)
			Loop
		Else
			'.. Price moved down
			Do While ((i - fRange) >= fSecond)
				If (mafClose(mlNumRec - 1) > mafOpen(mlNumRec - 1)) Then
					i = i + 0.01F
				Else
					i = i - 0.01F
				End If
				Call CreateNewBar(i, i - fRange, i, i - fRange, fVolume, dTime, False, nBarsAdded)
				nNumBarsAdded = nNumBarsAdded + nBarsAdded
				i = i - fRange
				dTime = dTime.AddMilliseconds(1)
			Loop
		End If
	End Sub

	''' <summary>
	''' Three-line break: a new line needs a close beyond the high or low of the last three lines.
	''' With fewer lines, only the lines present are checked.
	''' </summary>
	Private Sub ProcessTickThreeLineBreak(ByVal dTime As System.DateTime, ByVal fPrice As Single, ByVal fVolume As Single, ByVal bProcessDP As Boolean, ByRef nNumBarsAdded As Integer)
		'.. Update high and low values
		If (mlNumRec >= 3) Then
			' A price inside every prior range only updates the current line, and starts the
			' pending date if none is set.
			If fPrice >= mafLow(mlNumRec - 1) AndAlso _
			   fPrice <= mafHigh(mlNumRec - 1) AndAlso _
			   fPrice >= mafLow(mlNumRec - 2) AndAlso _
			   fPrice <= mafHigh(mlNumRec - 2) AndAlso _
			   fPrice >= mafLow(mlNumRec - 3) AndAlso _
			   fPrice <= mafHigh(mlNumRec - 3) Then 'UPDATE: Update price within 3 day reversal

				Call UpdateExistingBar(dTime, fPrice, fVolume)
				If mdOpenCalcDate = Nothing Then mdOpenCalcDate = dTime

			ElseIf fPrice > mafHigh(mlNumRec - 1) AndAlso _
				   fPrice > mafHigh(mlNumRec - 2) AndAlso _
				   fPrice > mafHigh(mlNumRec - 3) Then 'REVERSE: Price above 2nd highest high
				'.. Only put in the date if on next day
				If mdOpenCalcDate <> Nothing Then dTime = mdOpenCalcDate

				Call CreateNewBar(fPrice, fVolume, dTime, bProcessDP, nNumBarsAdded)
				' CreateNewBar has already incremented mlNumRec, so mlNumRec - 2 is now the line
				' that was broken. The new line opens at its high.
				mafLow(mlNumRec - 1) = mafHigh(mlNumRec - 2)
				mafOpen(mlNumRec - 1) = mafHigh(mlNumRec - 2)
				mafHigh(mlNumRec - 1) = fPrice
				mafClose(mlNumRec - 1) = fPrice
				mafVolume(mlNumRec - 1) = fVolume
				mdOpenCalcDate = Nothing
			ElseIf fPrice < mafLow(mlNumRec - 1) AndAlso _
				   fPrice < mafLow(mlNumRec - 2) AndAlso _
				   fPrice < mafLow(mlNumRec - 3) Then 'REVERSE: Price below 2nd lowest low
				'.. Only put in the date if on next day
				If mdOpenCalcDate <> Nothing Then dTime = mdOpenCalcDate

				Call CreateNewBar(fPrice, fVolume, dTime, bProcessDP, nNumBarsAdded)
				mafHigh(mlNumRec - 1) = mafLow(mlNumRec - 2)
				mafOpen(mlNumRec - 1) = mafLow(mlNumRec - 2)
				mafLow(mlNumRec - 1) = fPrice
				mafClose(mlNumRec - 1) = fPrice
				mafVolume(mlNumRec - 1) = fVolume
				mdOpenCalcDate = Nothing
			ElseIf mdOpenCalcDate = Nothing Then
				' A price outside some ranges but not beyond all of them adds no line. The date is
				' kept for the next line.
				mdOpenCalcDate = dTime
			End If
		ElseIf mlNumRec >= 2 Then
			If fPrice >= mafLow(mlNumRec - 1) AndAlso _
			   fPrice <= mafHigh(mlNumRec - 1) AndAlso _
			   fPrice >= mafLow(mlNumRec - 2) AndAlso _
			   fPrice <= mafHigh(mlNumRec - 2) Then 'UPDATE: Update price within 2 day reversal

				Call UpdateExistingBar(dTime, fPrice, fVolume)
				If mdOpenCalcDate = Nothing Then mdOpenCalcDate = dTime

			ElseIf fPrice > mafHigh(mlNumRec - 1) AndAlso _
				   fPrice > mafHigh(mlNumRec - 2) Then 'REVERSE: Price above highest high
				'.. Only put in the date if on next day
				If mdOpenCalcDate <> Nothing Then dTime = mdOpenCalcDate

				Call CreateNewBar(fPrice, fVolume, dTime, bProcessDP, nNumBarsAdded)
				mafLow(mlNumRec - 1) = mafHigh(mlNumRec - 2)
				mafOpen(mlNumRec - 1) = mafHigh(mlNumRec - 2)
				mafHigh(mlNumRec - 1) = fPrice
				mafClose(mlNumRec - 1) = fPrice
				mafVolume(mlNumRec - 1) = fVolume
				mdOpenCalcDate = Nothing
			ElseIf fPrice < mafLow(mlNumRec - 1) AndAlso _
				   fPrice < mafLow(mlNumRec - 2) Then 'REVERSE: Price below lowest low
				'.. Only put in the date if on next day
				If mdOpenCalcDate <> Nothing Then dTime = mdOpenCalcDate

				Call CreateNewBar(fPrice, fVolume, dTime, bProcessDP, nNumBarsAdded)
				mafHigh(mlNumRec - 1) = mafLow(mlNumRec - 2)
				mafOpen(mlNumRec - 1) = mafLow(mlNumRec - 2)
				mafLow(mlNumRec - 1) = fPrice
				mafClose(mlNumRec - 1) = fPrice
				mafVolume(mlNumRec - 1) = fVolume
				mdOpenCalcDate = Nothing
			ElseIf mdOpenCalcDate = Nothing Then
				mdOpenCalcDate = dTime
			End If
		Else
			If mlNumRec >= 1 Then
				If fPrice >= mafLow(mlNumRec - 1) AndAlso _
				   fPrice <= mafHigh(mlNumRec - 1) Then 'UPDATE: Update price within 2 day reversal

					Call UpdateExistingBar(dTime, fPrice, fVolume)
					If mdOpenCalcDate = Nothing Then mdOpenCalcDate = dTime

				ElseIf fPrice > mafHigh(mlNumRec - 1) Then 'REVERSE: Price above highest high
					'.. Only put in the date if on next day
					If mdOpenCalcDate <> Nothing Then dTime = mdOpenCalcDate

					Call CreateNewBar(fPrice, fVolume, dTime, bProcessDP, nNumBarsAdded)
					' With one line, mlNumRec - 2 after CreateNewBar is index 0, the first line.
					mafLow(mlNumRec - 1) = mafHigh(mlNumRec - 2)
					mafOpen(mlNumRec - 1) = mafHigh(mlNumRec - 2)
					mafHigh(mlNumRec - 1) = fPrice
					mafClose(mlNumRec - 1) = fPrice
					mafVolume(mlNumRec - 1) = fVolume
					mdOpenCalcDate = Nothing
				ElseIf fPrice < mafLow(mlNumRec - 1) Then 'REVERSE: Price below lowest low
					'.. Only put in the date if on next day
					If mdOpenCalcDate <> Nothing Then dTime = mdOpenCalcDate

					Call CreateNewBar(fPrice, fVolume, dTime, bProcessDP, nNumBarsAdded)
					mafHigh(mlNumRec - 1) = mafLow(mlNumRec - 2)
					mafOpen(mlNumRec - 1) = mafLow(mlNumRec - 2)
					mafLow(mlNumRec - 1) = fPrice
					mafClose(mlNumRec - 1) = fPrice
					mafVolume(mlNumRec - 1) = fVolume
					mdOpenCalcDate = Nothing
				ElseIf mdOpenCalcDate = Nothing Then
					mdOpenCalcDate = dTime
				End If
			Else
				' The first line uses any pending date, then clears it.
				If mdOpenCalcDate <> Nothing Then dTime = mdOpenCalcDate
				Call CreateNewBar(fPrice, fVolume, dTime, bProcessDP, nNumBarsAdded)

				mdOpenCalcDate = Nothing
			End If
		End If
	End Sub

	Private Sub ProcessTickRenko(ByVal dTime As System.DateTime, ByVal fLast As Single, ByVal fVolume As Single, ByVal bProcessDP As Boolean, ByRef nNumBarsAdded As Integer)
		Select Case mnCalcParamUnit
		Case enuPriceUnit.puPoints
			Call ProcessTickRenkoPoints(dTime, fLast, fVolume, bProcessDP, nNumBarsAdded)
		Case enuPriceUnit.puPercent
			Call ProcessTickRenkoPercent(dTime, fLast, fVolume, bProcessDP, nNumBarsAdded)
		Case enuPriceUnit.puATR
			Call ProcessTickRenkoATR(dTime, fLast, fVolume, bProcessDP, nNumBarsAdded)
		Case Else
			Throw New System.ApplicationException("Invalid period parameter: Unit=" & mnCalcParamUnit.ToString)
		End Select

	End Sub

	''' <summary>
	''' Renko by points: bricks are built from the last high (up) or low (down), one fixed size
	''' each. Bricks stamped in the same call are one millisecond apart.
	''' </summary>
	Private Sub ProcessTickRenkoPoints(ByVal dTime As System.DateTime, ByVal fLast As Single, ByVal fVolume As Single, ByVal bProcessDP As Boolean, ByRef nNumBarsAdded As Integer)
		Dim fBarSize As Single = mfCalcParam	'Use points as size
		Dim nNumBarsBeforeUpdate As Integer = mlNumRec

		If mlNumRec = 0 Then

			'.. if no data
			Dim fPrice As Single = (CInt(fLast / fBarSize) * fBarSize)
			Call CreateNewBar(fPrice, fVolume, dTime, bProcessDP, nNumBarsAdded)

		ElseIf fLast >= mafHigh(mlNumRec - 1) + fBarSize Then
			'.. For each barsize, create new bar
			Dim fPrice As Single = mafHigh(mlNumRec - 1)
			If mdOpenCalcDate <> Nothing Then dTime = mdOpenCalcDate

			' Only whole bricks are drawn. Example: high 100, size 5, last 112 gives bricks
			' 100-105 and 105-110.
			Do While fPrice + fBarSize <= fLast
				Call CreateNewBar(fPrice, fPrice + fBarSize, fPrice, fPrice + fBarSize, fVolume, dTime, bProcessDP, nNumBarsAdded)
				dTime = dTime.AddMilliseconds(1)
				fPrice = fPrice + fBarSize
			Loop

			'.. Clear Open Calc Date
			mdOpenCalcDate = Nothing

		ElseIf fLast <= mafLow(mlNumRec - 1) - fBarSize Then
			'.. For each barsize, create new bar
			Dim fPrice As Single = mafLow(mlNumRec - 1)
			If mdOpenCalcDate <> Nothing Then dTime = mdOpenCalcDate

			Do While fPrice - fBarSize >= fLast
				Call CreateNewBar(fPrice, fPrice, fPrice - fBarSize, fPrice - fBarSize, fVolume, dTime, bProcessDP, nNumBarsAdded)
				dTime = dTime.AddMilliseconds(1)
				fPrice = fPrice - fBarSize
			Loop

			'.. Clear Open Calc Date
			mdOpenCalcDate = Nothing
		Else

			'.. if day is already included, then set date so that it will be used to
			'   at the close of reversal
			If mdOpenCalcDate = Nothing Then mdOpenCalcDate = dTime
		End If

		'-- Process DP if new bars were added
		If (bProcessDP) Then
			If (nNumBarsBeforeUpdate < mlNumRec) Then
				ProcessDP(True, True, nNumBarsBeforeUpdate, False)
			End If
		End If

	End Sub

	''' <summary>
	''' Renko by percent: the size is fixed per call from the last high or low. Example: high 200 at
	''' 1% gives size 2, so 205 adds 200-202 and 202-204.
	''' </summary>
	Private Sub ProcessTickRenkoPercent(ByVal dTime As System.DateTime, ByVal fLast As Single, ByVal fVolume As Single, ByVal bProcessDP As Boolean, ByRef nNumBarsAdded As Integer)
		Dim fBarSize As Single
		Dim nNumBarsBeforeUpdate As Integer = mlNumRec

		If mlNumRec = 0 Then
			' The first brick starts at the raw price; there is no rounding to a brick size here,
			' unlike the points and ATR modes.
			Call CreateNewBar(fLast, fVolume, dTime, bProcessDP, nNumBarsAdded)

		ElseIf fLast >= mafHigh(mlNumRec - 1) + (mafHigh(mlNumRec - 1) * mfCalcParam / 100) Then

			'.. For each barsize, create new bar
			fBarSize = mafHigh(mlNumRec - 1) * mfCalcParam / 100
			Dim fPrice As Single = mafHigh(mlNumRec - 1)
			If mdOpenCalcDate <> Nothing Then dTime = mdOpenCalcDate
			Do While fPrice + fBarSize <= fLast
				Call CreateNewBar(fPrice, fPrice + fBarSize, fPrice, fPrice + fBarSize, fVolume, dTime, bProcessDP, nNumBarsAdded)
				dTime = dTime.AddMilliseconds(1)
				fPrice = fPrice + fBarSize
			Loop

			'.. Clear Open Calc Date
			mdOpenCalcDate = Nothing

		ElseIf fLast <= mafLow(mlNumRec - 1) - mafLow(mlNumRec - 1) * mfCalcParam / 100 Then
			'.. For each barsize, create new bar
			fBarSize = mafLow(mlNumRec - 1) * mfCalcParam / 100
			Dim fPrice As Single = mafLow(mlNumRec - 1)
			If mdOpenCalcDate <> Nothing Then dTime = mdOpenCalcDate
			Do While fPrice - fBarSize >= fLast
				Call CreateNewBar(fPrice, fPrice, fPrice - fBarSize, fPrice - fBarSize, fVolume, dTime, bProcessDP, nNumBarsAdded)
				dTime = dTime.AddMilliseconds(1)
				fPrice = fPrice - fBarSize
			Loop
			'.. Clear Open Calc Date
			mdOpenCalcDate = Nothing
		Else

			'.. if day is already included, then set date so that it will be used to
			'   at the close of reversal
			If mdOpenCalcDate = Nothing Then mdOpenCalcDate = dTime
		End If

		'-- Process DP if new bars were added
		If (bProcessDP) Then
			If (nNumBarsBeforeUpdate < mlNumRec) Then
				ProcessDP(True, True, nNumBarsBeforeUpdate, False)
			End If
		End If

	End Sub

	''' <summary>
	''' Renko by ATR: the brick size is mfCalcParam x ATR of the source series at this tick's time.
	''' Ticks with no usable ATR are dropped.
	''' </summary>
	Private Sub ProcessTickRenkoATR(ByVal dTime As System.DateTime, ByVal fLast As Single, ByVal fVolume As Single, ByVal bProcessDP As Boolean, ByRef nNumBarsAdded As Integer)
		Dim fATR As Single
		Dim fBarSize As Single
		Dim lDPIndex As Integer
		Dim nNumBarsBeforeUpdate As Integer

		'.. Get DP of source period
		Dim oSourceDP As VTBase80.CNSDPBase
		If moPeriod.BasePeriodicity = enuPeriodicity.pdtyTick Then
			oSourceDP = Me.GetDP(enuDPConfirmation.dfcNone, enuPeriodicity.pdtyMinute, 1)
		Else
			oSourceDP = Me.GetDP(enuDPConfirmation.dfcNone, moPeriod.BasePeriodicity, moPeriod.BaseCompression)
		End If
		If (oSourceDP Is Nothing) Then Exit Sub

		'.. Calc ATR
		lDPIndex = oSourceDP.FindRecordByDate(dTime)
		If (lDPIndex <= 0) Then Exit Sub
		If (lDPIndex >= oSourceDP.NumRec) Then Exit Sub

		fATR = oSourceDP.ATREx(lDPIndex, mnCalcATRPeriods)

		'.. Don't process DP if ATR is 0 (TERIndicatorsBase returns 0 if the ATR 
		'   is not yet calculated) or if the ATR is empty (TERIndicatorsBase returns EMPTY
		'   if the ATR is empty body has missing data)
		If (fATR <= 0) Then Exit Sub
		If (fATR = Single.MinValue) Then Exit Sub

		fBarSize = mfCalcParam * fATR
		nNumBarsBeforeUpdate = mlNumRec
		If mlNumRec <= 0 Then
			' Round the first brick to a whole multiple of the ATR-based size, as in points mode.
			Dim fPrice As Single = CInt(fLast / fBarSize) * fBarSize
			Call CreateNewBar(fPrice, fVolume, dTime, bProcessDP, nNumBarsAdded)

		ElseIf fLast >= mafHigh(mlNumRec - 1) + fBarSize Then
			'.. For each barsize, create new bar
			Dim fPrice As Single = mafHigh(mlNumRec - 1)
			If mdOpenCalcDate <> Nothing Then dTime = mdOpenCalcDate
			Do While fPrice + fBarSize <= fLast
				Call CreateNewBar(fPrice, fPrice + fBarSize, fPrice, fPrice + fBarSize, fVolume, dTime, bProcessDP, nNumBarsAdded)
				dTime = dTime.AddMilliseconds(1)
				fPrice = fPrice + fBarSize
			Loop

			'.. Clear Open Calc Date
			mdOpenCalcDate = Nothing

		ElseIf fLast <= mafLow(mlNumRec - 1) - fBarSize Then
			'.. For each barsize, create new bar
			Dim fPrice As Single = mafLow(mlNumRec - 1)
			If mdOpenCalcDate <> Nothing Then dTime = mdOpenCalcDate
			Do While fPrice - fBarSize >= fLast
				Call CreateNewBar(fPrice, fPrice, fPrice - fBarSize, fPrice - fBarSize, fVolume, dTime, bProcessDP, nNumBarsAdded)
				dTime = dTime.AddMilliseconds(1)
				fPrice = fPrice - fBarSize
			Loop

			'.. Clear Open Calc Date
			mdOpenCalcDate = Nothing
		Else

			'.. if day is already included, then set date so that it will be used to
			'   at the close of reversal
			If mdOpenCalcDate = Nothing Then mdOpenCalcDate = dTime
		End If

		'-- Process DP if new bars were added
		If (bProcessDP) Then
			If (nNumBarsBeforeUpdate < mlNumRec) Then
				ProcessDP(True, True, nNumBarsBeforeUpdate, False)
			End If
		End If

	End Sub

	''' <summary>
	''' Point and figure: each bar is a column. A rising close over open is an X column; anything
	''' else, including a single-price first bar, counts as down. mafOpenInt keeps each column's box
	''' size.
	''' </summary>
	Private Sub ProcessTickPointAndFigure(ByVal dTime As System.DateTime, ByVal fPrice As Single, ByVal fVolume As Single, ByVal bProcessDP As Boolean, ByRef nNumBarsAdded As Integer)
		Dim fBoxSize As Single
		Dim fNewPrice As Single
		Dim nNumBoxes As Integer

		If mlNumRec = 0 Then

			If mnCalcParamUnit = enuPriceUnit.puPoints Then
				'-- In Point and Figure by Points charts, we use mfUserParam1 (max brick size) 
				'   for now as a temporary holder of the last point and figure box size for the 
				'   last reversal. That value will be stored in the Open Interest array and used
				'   in subsequent bars to calculate the number of boxes.

				Call CreateNewBar(Math.Max(Math.Floor(fPrice / mfUserParam1) * mfUserParam1, 0.01), fVolume, dTime, bProcessDP, nNumBarsAdded)
				' The first column's box size comes from mfUserParam1. In other modes it stays 0
				' from CreateNewBar, so the first column can only be left by the reversing path.
				mafOpenInt(0) = mfUserParam1
				Exit Sub
			Else
				Call CreateNewBar(fPrice, fVolume, dTime, bProcessDP, nNumBarsAdded)
				Exit Sub
			End If

		Else
			Dim fLastPrice As Single

			'.. Save last value to use to determine base bar size and when a new reversal occurs.
			fLastPrice = mafClose(mlNumRec - 1)
			If mafClose(mlNumRec - 1) > mafOpen(mlNumRec - 1) Then 'current is UP

				'.. Check if price increases to add a new point or by the number of infinite boxes if an infinite box
				If fPrice > fLastPrice Then 'UP TREND: New price above last close

					'.. Get number of point and figure boxes
					If Not GetNumPointAndFigureBoxes(dTime, fPrice, fLastPrice, False, fBoxSize, nNumBoxes) Then
						If mdOpenCalcDate = Nothing Then
							mdOpenCalcDate = dTime
						End If
						Exit Sub
					End If
					'.. Then update current bar
					Call UpdateExistingBar(dTime, mafClose(mlNumRec - 1) + (nNumBoxes * fBoxSize), fVolume)

					'.. Clear Open Calc Date
					mdOpenCalcDate = Nothing
				ElseIf fPrice < fLastPrice Then

					'.. Make sure box is in opposite direction and draw next box
					If Not GetNumPointAndFigureBoxes(dTime, fPrice, fLastPrice, True, fBoxSize, nNumBoxes) Then
						If mdOpenCalcDate = Nothing Then
							mdOpenCalcDate = dTime
						End If
						Exit Sub

					ElseIf nNumBoxes < mfUserParam1 Then
						If mdOpenCalcDate = Nothing Then
							mdOpenCalcDate = dTime
						End If
						Exit Sub
					Else
						' The new column starts one box beyond the old close and spans nNumBoxes
						' boxes. Example: close 50, box 1, 3 boxes down gives 49 to 46.
						fNewPrice = mafClose(mlNumRec - 1) - fBoxSize
						If mdOpenCalcDate <> Nothing Then dTime = mdOpenCalcDate
						Call CreateNewBar(fNewPrice, fNewPrice, fNewPrice - (nNumBoxes * fBoxSize), fNewPrice - (nNumBoxes * fBoxSize), fVolume, dTime, bProcessDP, nNumBarsAdded)

						'.. Clear Open Calc Date
						mdOpenCalcDate = Nothing
					End If
				Else

					'If the price did not move and the creating boxes in the same direction did not work
					'then save the date until the next box is created
					If mdOpenCalcDate = Nothing Then
						mdOpenCalcDate = dTime
					End If
					Exit Sub
				End If
			Else 'current is DOWN

				'.. Check if price decreases to add a new point, or by the number of infinite boxes if an infinite box
				'   can be added to get through "still zones"

				If fPrice < fLastPrice Then 'DOWN TREND: Price is below last close

					If Not GetNumPointAndFigureBoxes(dTime, fPrice, fLastPrice, False, fBoxSize, nNumBoxes) Then
						If mdOpenCalcDate = Nothing Then
							mdOpenCalcDate = dTime
						End If
						Exit Sub
					End If

					'.. Then update current bar
					Call UpdateExistingBar(dTime, mafClose(mlNumRec - 1) - (nNumBoxes * fBoxSize), fVolume)

					'.. Clear Open Calc Date
					mdOpenCalcDate = Nothing
				ElseIf fPrice > fLastPrice Then
					'.. Make sure box is in opposite direction and draw next box
					If Not GetNumPointAndFigureBoxes(dTime, fPrice, fLastPrice, True, fBoxSize, nNumBoxes) Then
						If mdOpenCalcDate = Nothing Then
							mdOpenCalcDate = dTime
						End If
						Exit Sub
					ElseIf nNumBoxes < mfUserParam1 Then
						If mdOpenCalcDate = Nothing Then
							mdOpenCalcDate = dTime
						End If
						Exit Sub
					Else
						fNewPrice = mafClose(mlNumRec - 1) + fBoxSize
						If mdOpenCalcDate <> Nothing Then dTime = mdOpenCalcDate
						Call CreateNewBar(fNewPrice, fNewPrice + (nNumBoxes * fBoxSize), fNewPrice, fNewPrice + (nNumBoxes * fBoxSize), fVolume, dTime, bProcessDP, nNumBarsAdded)

						'.. Clear Open Calc Date
						mdOpenCalcDate = Nothing
					End If
				Else

					'.. If the price did not move and the creating boxes in the same direction did not work
					'then save the date until the next box is created
					If mdOpenCalcDate = Nothing Then
						mdOpenCalcDate = dTime
					End If
					Exit Sub
				End If
			End If
		End If

		'.. Save last box size
		mafOpenInt(mlNumRec - 1) = fBoxSize
	End Sub

	''' <summary>
	''' Returns False when no box size is available or fewer than one whole box was crossed.
	''' Reversals size a fresh box; extensions reuse the column's stored size.
	''' </summary>
	Private Function GetNumPointAndFigureBoxes(ByVal dTime As Date, ByVal fClose As Single, ByVal fPrevClose As Single, ByVal bReversing As Boolean, ByRef fBoxSize As Single, ByRef nNumBoxes As Integer) As Boolean
		Dim fATR As Single
		Dim lDPIndex As Integer

		If bReversing Then
			Select Case mnCalcParamUnit
			Case enuPriceUnit.puPoints
				fBoxSize = mfCalcParam
			Case enuPriceUnit.puPercent
				' The percent box is based on the current column's close.
				fBoxSize = mafClose(mlNumRec - 1) * mfCalcParam / 100
			Case enuPriceUnit.puATR
				'.. Get DP of source period (for ATR Calcs)
				Dim oSourceDP As VTBase80.CNSDPBase
				If moPeriod.BasePeriodicity = enuPeriodicity.pdtyTick Then
					oSourceDP = Me.GetDP(enuDPConfirmation.dfcNone, enuPeriodicity.pdtyMinute, 1)
				Else
					oSourceDP = Me.GetDP(enuDPConfirmation.dfcNone, moPeriod.BasePeriodicity, moPeriod.BaseCompression)
				End If
				If (oSourceDP Is Nothing) Then Return False

				'.. Calc ATR
				lDPIndex = oSourceDP.FindRecordByDate(dTime)
				If (lDPIndex <= 0) Then Return False
				If (lDPIndex >= oSourceDP.NumRec) Then Return False

				fATR = oSourceDP.ATREx(lDPIndex, mnCalcATRPeriods)

				'.. Don't process DP if ATR is 0 (TERIndicatorsBase returns 0 if the ATR 
				'   is not yet calculated) or if the ATR is empty (TERIndicatorsBase returns EMPTY
				'   if the ATR is empty body has missing data)
				If (fATR <= 0) Then Return False
				If (fATR = Single.MinValue) Then Return False


				fBoxSize = mfCalcParam * fATR
			Case Else
				Throw New System.ApplicationException("Invalid period parameter: Unit=" & mnCalcParamUnit.ToString)
			End Select
		Else
			'-- Use the last box size for the current iteration
			fBoxSize = mafOpenInt(mlNumRec - 1)
		End If

		' A stored size of 0, as in a non-points first column, blocks extension.
		If fBoxSize <= 0 Then Return False

		'.. Calculate how many boxes have been passed
		nNumBoxes = CInt(Math.Floor(Math.Abs(fClose - fPrevClose) / fBoxSize))

		Return (nNumBoxes > 0)
	End Function

	Private Sub CreateNewBar(ByVal fPrice As Single, ByVal fVolume As Single, ByVal dTime As Date, ByVal bProcessDP As Boolean, ByRef nNumBarsAdded As Integer)
		' Bars that would share the previous bar's time are moved 1 ms later. Only the previous
		' bar is compared.
		If mlNumRec > 0 AndAlso madDate(mlNumRec - 1) = dTime Then
			dTime = dTime.AddMilliseconds(1)
		End If

		' The arrays grow in blocks of 1000. The first bar always triggers a resize so the arrays
		' exist before use.
		If (mlNumRec <= 0) OrElse (((mlNumRec + 1) >= mafOpen.Length)) Then
			Call ResizeArrays(True, (mlNumRec + 1000))
		End If

		mlNumRec = mlNumRec + 1
		nNumBarsAdded = nNumBarsAdded + 1
		mafOpen(mlNumRec - 1) = fPrice
		mafHigh(mlNumRec - 1) = fPrice
		mafLow(mlNumRec - 1) = fPrice
		mafClose(mlNumRec - 1) = fPrice
		mafVolume(mlNumRec - 1) = fVolume
		madDate(mlNumRec - 1) = dTime
		' Time-based periods leave the close date to other code. Here it matches the bar date.
		If (moPeriod.TimeBased = False) Then
			madCloseDate(mlNumRec - 1) = dTime
		End If
		mafOpenInt(mlNumRec - 1) = 0

		If (bProcessDP) Then
			' Start from the previous bar as well, since its values may have changed as this bar
			' opened.
			ProcessDP(True, True, Math.Max(0, (mlNumRec - 2)), False)
		End If
	End Sub

End Class
