Option Strict Off
Option Explicit On

Imports VTBase80
Imports VTUtility80
Imports VTPatternEngine80
Imports VTVotingEngine80
Imports VTWeb80
Imports VTRTManager80
Imports VTIndicators80
Imports VB = Microsoft.VisualBasic
Imports VTVBA80

Partial Public Class CRTData
	Implements VTBase80.IOTRTData, VTBase80.IOTDataNotify

#Region "Slow IOTRTData functions"

	Private Function IOTRTData_GetEODSingle(nFieldID As VTBase80.enuField, ByRef dTimeStamp As Date) As Single Implements VTBase80.IOTRTData.GetEODSingle

		Dim dTradeDate As Date, dLastBarCloseDate As Date, dNextBarDate As Date, oTradePeriod As VTBase80.INSTradePeriodPC,
		nDPIndex As Integer, oDP As VTBase80.CNSDPBase, fPrevClose As Single

		' This timestamp is returned when no daily data or trade period is available.
		dTimeStamp = #1/1/1970#

		' The daily DP needs at least two records, because previous close and change read
		' NumRec - 2.
		nDPIndex = PCRecord(VTBase80.enuPeriodicity.Daily, 1)
		oDP = maryPCS(nDPIndex).oDP
		If oDP Is Nothing Then Return 0
		If oDP.NumRec < 2 Then Return 0

		dLastBarCloseDate = oDP.Date(oDP.NumRec - 1)
		oTradePeriod = oDP.TradePeriod(VTBase80.enuPeriodicity.Daily, 1)
		If oTradePeriod Is Nothing Then Return 0

		dTradeDate = oTradePeriod.MakeTradeDate(modUtilityMain.goGlobals.OT_Now())

		dNextBarDate = oTradePeriod.MakeCloseDate(modUtilityMain.goGlobals.OT_Now())
		' If the last bar is today's trade date, it is stamped with the session close when
		' that is later, otherwise with now. If not, it is stamped with the close of the next
		' bar after the last one.
		If dTradeDate = dLastBarCloseDate Then
			If dNextBarDate > dTradeDate Then
				dTimeStamp = dNextBarDate
			Else
				dTimeStamp = modUtilityMain.goGlobals.OT_Now()
			End If
		Else
			dLastBarCloseDate = oTradePeriod.DateBarsAfter(dLastBarCloseDate, 1)
			dTimeStamp = oTradePeriod.MakeCloseDate(dLastBarCloseDate)
		End If

		Select Case nFieldID
			Case VTBase80.enuField.fldHigh : Return oDP.High(oDP.NumRec - 1)
			Case VTBase80.enuField.fldLow : Return oDP.Low(oDP.NumRec - 1)
			Case VTBase80.enuField.fldOpen : Return oDP.Open(oDP.NumRec - 1)
			Case VTBase80.enuField.fldClose : Return oDP.Close(oDP.NumRec - 1)
			Case VTBase80.enuField.fldRTClose : Return oDP.Close(oDP.NumRec - 1)
			Case VTBase80.enuField.fldPrevClose : Return oDP.Close(oDP.NumRec - 2)
			Case VTBase80.enuField.fldVolume : Return oDP.Volume(oDP.NumRec - 1)
			Case VTBase80.enuField.fldOpenInt : Return oDP.OpenInt(oDP.NumRec - 1)
			Case VTBase80.enuField.fldPriceChange : Return oDP.Close(oDP.NumRec - 1) - oDP.Close(oDP.NumRec - 2)
			Case VTBase80.enuField.fldPercChange
				fPrevClose = oDP.Close(oDP.NumRec - 2)
				' The result is a fraction, not a percent. Example: 50 to 51 gives 0.02. A
				' previous close of zero or less yields 0.
				If fPrevClose > 0 Then Return (oDP.Close(oDP.NumRec - 1) - fPrevClose) / fPrevClose
				Return 0
			Case VTBase80.enuField.fldAvgOpen : Return 0
			Case VTBase80.enuField.fldAvgHigh : Return 0
			Case VTBase80.enuField.fldAvgLow : Return 0
			Case VTBase80.enuField.fldAvgClose : Return 0
			Case VTBase80.enuField.fldAvgVolume : Return 0
			Case VTBase80.enuField.fldVWAP : Return 0
			Case VTBase80.enuField.fldADVP : Return 0
		End Select

		Return 0

	End Function
#End Region

#Region "Routines to Initialize DP"

#Region "TimeTillcloud"

	Private Function GetTimeTillBarComplete(oDP As VTBase80.IOTDP) As String
		' Two seconds are subtracted from now before computing the countdown.
		Dim dNow As Date = Now.AddMilliseconds(-2000)
		If (Not oDP Is Nothing) AndAlso (Not oDP.TradePeriodPC Is Nothing) Then
			' do time based in a minute for now, daily won't countdown
			If Not CType(oDP, VTVotingEngine80.CDP).Period.TimeBased Then Return ""

			Dim dBarClosePos As DateTime
			Dim dTradeClose As DateTime
			Dim oPeriodPC As VTBase80.INSTradePeriodPC
			Dim ts As TimeSpan

			Try

				oPeriodPC = oDP.TradePeriodPC()
				dBarClosePos = oPeriodPC.MakeBarCloseDate(dNow)
				dTradeClose = oPeriodPC.MakeCloseDate(dNow)
				' The bar close is capped at the session close. If that moment has already
				' passed, the countdown targets the bar close on the next trade date.
				If dBarClosePos > dTradeClose Then dBarClosePos = dTradeClose
				If dBarClosePos < dNow Then
					dBarClosePos = oPeriodPC.MakeBarCloseDate(oPeriodPC.NextTradeDate(dNow))
				End If

				ts = dBarClosePos - dNow
				' Only the hours, minutes and seconds of the span are kept, so whole days are
				' dropped. Any exception, including out-of-range parts, returns "".
				Dim dt As New DateTime(dNow.Year, dNow.Month, dNow.Day, ts.Hours, ts.Minutes, ts.Seconds)
				Return Format(dt, "HH:mm:ss")

			Catch ex As Exception
				Return ""
			End Try
		End If

		Return ""

	End Function

#End Region

#End Region

#Region "Overloaded methods to Reduce Data"

	Public Sub ResetCachedData(nPeriodicity As VTBase80.enuPeriodicity, nCompression As Short)

		Dim sErr As String = String.Empty

		Try

			Dim bTooMuchData As Boolean, nRDIndex As Integer, v As CRTData, bDataChanged As Boolean
			Dim oNotify As VTBase80.IOTDataNotify = Nothing

			nRDIndex = PCRecord(nPeriodicity, nCompression)

			' Reprocessing and change notices happen only when ReduceData reports too much
			' data.
			bTooMuchData = maryPCS(nRDIndex).oDP.ReduceData(0)    'not clearing out the dp data for rtdata, just gets set below

			If bTooMuchData Then
				maryPCS(nRDIndex).oDP.ProcessDP(False, False, 0, modMain.gbTraceData)
				bDataChanged = True

			End If

			If bDataChanged Then
				For Each oNotify In mcolNotify
					If Not oNotify Is Nothing Then
						oNotify.NotifyChange(Me, VTBase80.enuDataChangedType.ctDPChanged, maryPCS(nRDIndex).oPeriod.Periodicity, maryPCS(nRDIndex).oPeriod.Compression)
					End If
				Next
			End If

			' Composite and pair members are enabled before their own cached data is reset.
			If mnSymbolType = VTBase80.enuSymbolType.stComposite Or mbPairTrader Then
				For Each v In mcolRTData.Values
					v.Enabled = True
					v.ResetCachedData(nPeriodicity, nCompression)
				Next v
			End If

		Catch ex As Exception When FilterNativeException(IntPtr.Zero, sErr)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sErr, False)
		End Try

	End Sub

#End Region

#Region "Composite routines - in testing"

	Public Sub RecalculateGroupData()

		Dim sErr As String = String.Empty

		Try

			Dim nDPIndex As Integer

			If mnSymbolType = VTBase80.enuSymbolType.stComposite OrElse mbPairTrader Then
				For nDPIndex = 0 To maryPCS.Length - 1
					CompositeCreateDP(maryPCS(nDPIndex).oPeriod.Periodicity, maryPCS(nDPIndex).oPeriod.Compression)
				Next
			End If

		Catch ex As Exception When FilterNativeException(IntPtr.Zero, sErr)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sErr, False)
		End Try

	End Sub

	Private Sub CompositeCreateDP(nPeriodicity As VTBase80.enuPeriodicity, nCompression As Short)

		'this calculates the data internally, but doesn't download it.

		Dim bSaveData As Boolean, v As CRTData, nDPIndex As Integer

		' Nothing is built unless every member has initial data for this periodicity, so
		' partial averages are never produced.
		If mcolRTData.Count <= 0 Then Exit Sub

		'Test to see if we have data for all members:
		For Each v In mcolRTData.Values
			If Not v.InitialDataLoadedPC(nPeriodicity, nCompression) Then Exit Sub
		Next v

		nDPIndex = PCRecord(nPeriodicity, nCompression)
		' The DP is reinitialized and averaged from MinValue, so this is always a full
		' rebuild.
		InitializeDP(maryPCS(nDPIndex).oDP, maryPCS(nDPIndex).oPeriod)

		bSaveData = True
		CompositeAverageDPs(nDPIndex, DateTime.MinValue, "N/A")
		NotifyForHistoricalUpdates(nDPIndex, True, bSaveData)

	End Sub

	Private Sub CompositeAverageDPs(nIndex As Integer, dStartDate As Date, Optional sMemberSymbol As String = "N/A")

		Dim nCount As Integer = mcolRTData.Count, bErr As Boolean

		Dim karyDates() As Date
		Dim karyOpen() As Single
		Dim karyHigh() As Single
		Dim karyLow() As Single
		Dim karyClose() As Single
		Dim karyVolume() As Single
		Dim karyTBO() As Integer

		Dim ar() As Single, ah() As Single, al() As Single, ac() As Single, av() As Single
		Dim nRecordCount As Integer
		Dim i As Integer, nTradeBarOffset As Integer, nDPRecCount As Integer, v As CRTData
		Dim nStartIndex As Integer
		Dim oMemberDP As VTVotingEngine80.CDP
		Dim dMemberStartDate As Date, dDPLastDate As Date
		Dim nDPLastIndex As Integer, nCurrentBarIndex As Integer
		Dim nStartingDPRecCount As Integer
		Dim nStartingTradeBarOffsetOffset As Integer
		Dim nStartingDIndex As Integer

		If mbPairTrader Then
			UpdatePairTraderSpread(nIndex)
		Else

			'Composite:

			If Not maryPCS(nIndex).oPeriod.TimeBased Then Exit Sub
			' Composites are only built for time-based periods. A start date past the last
			' record exits without changes.
			nStartIndex = maryPCS(nIndex).oDP.FindRecordByDate(dStartDate)
			If nStartIndex >= maryPCS(nIndex).oDP.NumRec Then Exit Sub
			If nStartIndex < 0 Then nStartIndex = 0
			'need to calculate each member individually, and deal with mask 1 record.
			'Composite:  need to find date range of everything.

			'Get latest date available for any member:

			dDPLastDate = DateTime.MaxValue
			' After this loop, dMemberStartDate holds the latest last-bar date of any member,
			' and dDPLastDate holds the earliest first-bar date of any member.
			dMemberStartDate = DateTime.MinValue
			For Each v In mcolRTData.Values
				oMemberDP = v.DPObject(maryPCS(nIndex).oPeriod.Periodicity, maryPCS(nIndex).oPeriod.Compression)
				If oMemberDP.NumRec > 0 Then
					If oMemberDP.Date(oMemberDP.NumRec - 1) > dMemberStartDate Then dMemberStartDate = oMemberDP.Date(oMemberDP.NumRec - 1)
					If oMemberDP.Date(0) < dDPLastDate Then dDPLastDate = oMemberDP.Date(0)
				End If
			Next

			If dMemberStartDate = DateTime.MinValue Then Exit Sub
			If dDPLastDate = DateTime.MaxValue Then Exit Sub
			' A full rebuild, passed as MinValue, starts from the earliest member date.
			If dStartDate = DateTime.MinValue Then dStartDate = dDPLastDate

			nDPLastIndex = maryPCS(nIndex).oDP.NumRec - 1
			If nDPLastIndex >= 0 Then
				dDPLastDate = maryPCS(nIndex).oDP.Date(nDPLastIndex)
				nStartingTradeBarOffsetOffset = 0
			Else
				'Nothing in DP:
				dDPLastDate = dStartDate
				' An empty DP makes nDPLastIndex -1, so one extra bar is added. Example: if
				' NumTradeBarsBetween returns 5, nCurrentBarIndex = -1 + 5 + 1 = 5, and
				' SetNumRec makes 6 records.
				nStartingTradeBarOffsetOffset = 1
			End If

			If dMemberStartDate > dDPLastDate Then
				' oMemberDP is the last member visited in the loop above, so that member's
				' trade period sets the bar count.
				nCurrentBarIndex = nDPLastIndex + (oMemberDP.TradePeriodPC.NumTradeBarsBetween(dDPLastDate, dMemberStartDate) + nStartingTradeBarOffsetOffset)
			Else
				nCurrentBarIndex = nDPLastIndex
			End If

			'resize DP (using SetNumRec here), but only to the record where we are currently calculating.
			'That is, don't resize all the way out to all the data that HERE and HERE has....

			nStartingDPRecCount = maryPCS(nIndex).oDP.NumRec
			maryPCS(nIndex).oDP.SetNumRec(nCurrentBarIndex + 1)

			'Get intial Data Arrays:
			karyOpen = maryPCS(nIndex).oDP.ArrOpen
			' The arrays are read after SetNumRec so they reach nCurrentBarIndex.
			karyHigh = maryPCS(nIndex).oDP.ArrHigh
			karyLow = maryPCS(nIndex).oDP.ArrLow
			karyClose = maryPCS(nIndex).oDP.ArrClose
			karyVolume = maryPCS(nIndex).oDP.ArrVolume
			karyDates = maryPCS(nIndex).oDP.ArrDate
			karyTBO = maryPCS(nIndex).oDP.ArrTBO

			nTradeBarOffset = maryPCS(nIndex).oDP.TradePeriodPC.ConvertDateToTBO(dStartDate)

			'need to create TBO's as well here:
			For i = nStartIndex To nCurrentBarIndex

				karyOpen(i) = 0
				karyHigh(i) = 0
				karyLow(i) = 0
				karyClose(i) = 0
				karyVolume(i) = 0
				karyDates(i) = maryPCS(nIndex).oTradePeriodPC.ConvertTBOToDate(nTradeBarOffset)
				karyTBO(i) = nTradeBarOffset
				nTradeBarOffset += 1

			Next

			' This scans from record 0, not nStartIndex, so a zero TBO in earlier records also
			' aborts. Any zero TBO restores the original record count.
			For i = 0 To nCurrentBarIndex
				If karyTBO(i) = 0 Then
					Log("{0} - {1}, {2}/{3}: CompositeAverageDPs ended up with invalid TBOs", maryPCS(nIndex).oDP.Symbol, sMemberSymbol,
						maryPCS(nIndex).oPeriod.Periodicity, maryPCS(nIndex).oPeriod.Compression)
					bErr = True
					Exit For
				End If
			Next

			If bErr Then
				maryPCS(nIndex).oDP.SetNumRec(nStartingDPRecCount)
				Exit Sub
			End If

			mfFieldOpen = 0
			mfFieldPrevClose = 0

			For Each v In mcolRTData.Values
				oMemberDP = v.DPObject(maryPCS(nIndex).oPeriod.Periodicity, maryPCS(nIndex).oPeriod.Compression)
				If oMemberDP.NumRec > 0 Then
					nRecordCount += 1
					ar = oMemberDP.ArrOpen
					ah = oMemberDP.ArrHigh
					al = oMemberDP.ArrLow
					ac = oMemberDP.ArrClose
					av = oMemberDP.ArrVolume

					nStartingDIndex = 0
					For i = nStartIndex To nCurrentBarIndex

						nDPRecCount = oMemberDP.FindRecordByDate(karyDates(i))
						' When a member has no bar at this date, the last found index is
						' reused, so its earlier value carries forward. Before its first match
						' it uses record 0.
						If nDPRecCount >= 0 Then nStartingDIndex = nDPRecCount

						' divide values by current member count, not array size
						karyOpen(i) += ar(nStartingDIndex) / nCount
						karyHigh(i) += ah(nStartingDIndex) / nCount
						karyLow(i) += al(nStartingDIndex) / nCount
						karyClose(i) += ac(nStartingDIndex) / nCount
						' Volume is summed across members, not averaged.
						karyVolume(i) += av(nStartingDIndex)

					Next i
				End If


				' The real-time open and previous close are averaged over every member,
				' including members with no bars.
				mfFieldOpen = mfFieldOpen + v.GetRTFieldDouble(VTBase80.enuField.fldOpen) / nCount
				mfFieldPrevClose = mfFieldPrevClose + v.GetRTFieldDouble(VTBase80.enuField.fldPrevClose) / nCount

			Next v

			If nRecordCount > 0 Then

				maryPCS(nIndex).oDP.SetPriceArr(maryPCS(nIndex).oDP.NumRec, karyOpen, karyHigh, karyLow, karyClose, karyVolume, karyDates, maryPCS(nIndex).oDP.ArrOpenInt())
				maryPCS(nIndex).oDP.SetArrTBO(karyTBO)

			Else
				' No member had bars, so the record count set above is undone. ProcessDP still
				' runs below.
				maryPCS(nIndex).oDP.SetNumRec(nStartingDPRecCount)
			End If

			maryPCS(nIndex).oDP.ProcessDP(True, True, nStartIndex, modMain.gbTraceData)

		End If

	End Sub

#End Region

#Region "Pair Trading Stuff"

	Private Sub UpdatePairTraderLastBar(nIndex As Integer)

		Dim v() As Single = Nothing, nMinRecs As Integer, bReversed As Boolean
		Dim dLastDate As Date, dRatioStartDate As Date, fHigh As Single, fLow As Single, fOpen As Single, fClose As Single, fOI As Single
		Dim fWeight As Single = 0 'VBConversions: Initialize variable to remove runtime warning: Variable 'fWeight' is used before it has been assigned a value.
		Dim m() As Single = Nothing, fP1 As Single, fP2 As Single, nLastRec As Integer, fWt1 As Single = 0 'VBConversions: Initialize variable to remove runtime warning: Variable 'fWt1' is used before it has been assigned a value.
		Dim fWt2 As Single = 0 'VBConversions: Initialize variable to remove runtime warning: Variable 'fWt2' is used before it has been assigned a value.
		Dim fVolume As Single
		Dim nBarOffset As Integer = 0 'VBConversions: Initialize variable to remove runtime warning: Variable 'nBarOffset' is used before it has been assigned a value.
		Dim oRd1 As VTVotingEngine80.CDP, oRd2 As VTVotingEngine80.CDP, nDate1 As Integer, nDate2 As Integer
		Dim oPairDP As VTVotingEngine80.CDP, oRatioDP As VTVotingEngine80.CDP = Nothing, fDriver As Single = 0, bRatioChanged As Boolean

		If (mnSymbolType = VTBase80.enuSymbolType.stSpread) OrElse (mnSymbolType = VTBase80.enuSymbolType.stPairTrader) Then

			oPairDP = maryPCS(nIndex).oDP
			nMinRecs = maryPCS(nIndex).MinRecs
			oPairDP.IsPairTrader = True

			nLastRec = oPairDP.NumRec - 1
			' At least one bar is needed, because only the last bar is overwritten.
			If nLastRec < 0 Then Exit Sub

			' If the first member is sSym1, member 1 gets +fWt1 and member 2 gets -fWt2.
			' Otherwise member 1 gets -fWt2 and member 2 gets +fWt1. Either way the sSym1
			' member carries fWt1.
			If (StrComp(mcolRTData.Values(0).Symbol, mtRatioSettings.sSym1, CompareMethod.Text) = 0) Then
				fWt1 = mtRatioSettings.fWt1
				fWt2 = -mtRatioSettings.fWt2
				bReversed = True
			Else
				fWt1 = -mtRatioSettings.fWt2
				fWt2 = mtRatioSettings.fWt1
				bReversed = False
			End If

			'make these copies, so we can always detrend including this last date, whether or not the last bar is complete
			oRd1 = CType(mcolRTData.Values(0).DPObject(maryPCS(nIndex).oPeriod.Periodicity, maryPCS(nIndex).oPeriod.Compression).Copy, VTVotingEngine80.CDP)
			oRd2 = CType(mcolRTData.Values(1).DPObject(maryPCS(nIndex).oPeriod.Periodicity, maryPCS(nIndex).oPeriod.Compression).Copy, VTVotingEngine80.CDP)

			If mnSymbolType = VTBase80.enuSymbolType.stSpread Then
				' Price factors are applied only to spreads. Pair trader legs use 1.
				fP1 = oRd1.ProfitData.PriceFactor
				fP2 = oRd2.ProfitData.PriceFactor
			Else
				fP1 = 1
				fP2 = 1
			End If

			If mafRatios.Length < oPairDP.NumRec Then
				' Grows mafRatios to NumRec entries, since ReDim takes the upper bound
				' nLastRec.
				ReDim Preserve mafRatios(nLastRec)
			End If

			'this version doesn't fix the date stuff, just keeps it equal to what the last bar has in host
			If bReversed Then
				PraprePairTraderRatioCalculation(oRd1, oRd2, mtRatioSettings, v, oRatioDP, Math.Abs(fWt2), nBarOffset, dRatioStartDate, dLastDate, bRatioChanged)
			Else
				PraprePairTraderRatioCalculation(oRd2, oRd1, mtRatioSettings, v, oRatioDP, Math.Abs(fWt1), nBarOffset, dRatioStartDate, dLastDate, bRatioChanged)
			End If

			'get last date available for each member / same as ratio thing.
			nDate1 = oRd1.FindRecordByDate(dLastDate)		'for performance reasons, I no longer just subtract 1, as we will always get this date.
			nDate2 = oRd2.FindRecordByDate(dLastDate)
			dLastDate = oRd1.Date(nDate1)

			If mtRatioSettings.RatioMethod = enuSymPairRatioMethod.PromptCurrentStockPrice Then
				If bReversed Then
					fOpen = oRd1.Open(nDate1) * fP1 / (oRd2.Open(nDate2) * fP2)
					fClose = oRd1.Close(nDate1) * fP1 / (oRd2.Close(nDate2) * fP2)
				Else
					fOpen = oRd2.Open(nDate2) * fP2 / (oRd1.Open(nDate1) * fP1)
					fClose = oRd2.Close(nDate2) * fP2 / (oRd1.Close(nDate1) * fP1)
				End If
			Else
				If mtRatioSettings.UseDetrend OrElse (mtRatioSettings.RatioType = enuPairRatioDateType.SetDateManually) Then

					'old way - still uses this for manual date entry, and will need it for user defined.
					fOpen = oRd1.Open(nDate1) * modUtility.TIIf(bReversed, fWt1, -v(nBarOffset - 1)) * fP1 + oRd2.Open(nDate2) * modUtility.TIIf(Not bReversed, fWt2, -v(nBarOffset - 1)) * fP2
					' Here the member not carrying the fixed weight uses the last ratio,
					' -v(nBarOffset - 1). This needs nBarOffset >= 1 after the ratio
					' preparation.
					fClose = oRd1.Close(nDate1) * modUtility.TIIf(bReversed, fWt1, -v(nBarOffset - 1)) * fP1 + oRd2.Close(nDate2) * modUtility.TIIf(Not bReversed, fWt2, -v(nBarOffset - 1)) * fP2

				Else
					'new way
					fOpen = oRd1.Open(nDate1) * fWt1 * fP1 + oRd2.Open(nDate2) * fWt2 * fP2
					' Example: weights 1 and -0.5 with closes 100 and 80 give 100*1 +
					' 80*(-0.5) = 60.
					fClose = oRd1.Close(nDate1) * fWt1 * fP1 + oRd2.Close(nDate2) * fWt2 * fP2
				End If

			End If

			' Only open and close are computed, so high and low are just their max and min.
			fLow = Math.Min(fOpen, fClose)
			fHigh = Math.Max(fOpen, fClose)

			' Volume is the mean of the two legs' volumes.
			fVolume = (oRd1.Volume(nDate1) + oRd2.Volume(nDate2)) / 2
			fOI = 0

			'change from UpdateDP, so now we add extra functionality.....
			oPairDP.SetPrice(nLastRec, fOpen, fHigh, fLow, fClose, fVolume, fOI)

			If bReversed Then
				oPairDP.RightEdgePairWeight1 = fWt1
				If mtRatioSettings.UseDetrend OrElse (mtRatioSettings.RatioType = enuPairRatioDateType.SetDateManually) Then
					oPairDP.RightEdgePairWeight2 = v(nBarOffset - 1)
				Else
					oPairDP.RightEdgePairWeight2 = fWt2
				End If
			Else
				oPairDP.RightEdgePairWeight1 = fWt2
				If mtRatioSettings.UseDetrend OrElse (mtRatioSettings.RatioType = enuPairRatioDateType.SetDateManually) Then
					oPairDP.RightEdgePairWeight2 = v(nBarOffset - 1)
				Else
					oPairDP.RightEdgePairWeight2 = fWt1
				End If
			End If

			If mtRatioSettings.UseDetrend OrElse (mtRatioSettings.RatioType = enuPairRatioDateType.SetDateManually) Then
				'do nothing - arp is already what we want
			Else
				' Without detrend or a manual date, every bar gets the same absolute weight,
				' giving a ratio series the same length as the pair DP.
				ReDim v(oPairDP.NumRec - 1)
				For nBarOffset = 0 To v.Length - 1
					v(nBarOffset) = Math.Abs(modUtility.TIIf(bReversed, fWt2, fWt1))
				Next nBarOffset
			End If

			oPairDP.SetArrPairRatio(v)

		End If

	End Sub

	'Pair Weights:  RightEdgePairWeight1&2 now used instead of arp().  Arp is still used to
	'store the ratio from the beginning of the data, forward.  RightEdge is used for the current ratio.

#End Region

End Class
