' Builds and maintains synthetic price series for composite symbols. The main job is the
' pair-trading spread: two member symbols' bars are aligned by date and combined, either as a
' price quotient or as a weighted sum with a fixed or per-bar ratio. The result is written into
' the period's reference data object (CDP) along with the ratios and leg data. The ratio
' preparation step must run first because it supplies the date range, the output size and the
' ratio array that the spread loop indexes. The rest handles supporting tasks: averaging member
' bars for non-pair composites, filling 52-week and shares-outstanding fields, trimming bar
' arrays, request timeouts, choosing a base compression, adjusting a start date against saved
' data, and rebuilding every session. Shared state lives in maryPCS (per-period configs),
' mcolRTData (members), mtRatioSettings and mafRatios.
Option Strict Off
Option Explicit On

Imports System.runtime.interopservices
Imports System.ComponentModel
Imports VTUtility80
Imports VTBase80
Imports VTVotingEngine80
Imports VTPatternEngine80
Imports VTIndi80

Partial Public Class CRTData
    Implements IOTRTData
    Implements IOTDataNotify

#Region " Class Level Declarations "

    '************************************************************************************
    'Purpose: This class implements IOTDataNotify.  Classes which implement IOTDataNotify
    '   can request notification of data related events from OTProcessData80.DLL
    '************************************************************************************

#End Region

#Region " Private Subs "

    ''' <summary>
    ''' Fills the spread series for period config nIndex, but only for Future or CashIndex
    ''' composites. The first two entries of mcolRTData are the legs. Any failed step (empty leg,
    ''' failed ratio preparation, unmatched start or end dates, zero size) exits early and leaves
    ''' the reference DP without new prices.
    ''' </summary>
    Private Sub UpdatePairTraderSpread(ByVal nIndex As Integer)
        Dim lIndex1 As Integer, favgHLC() As Single, adPreCalElapsed() As Date, lCondition As Integer
        Dim bFound As Boolean, lDataIndex As Integer, bPreCalNormal As Boolean, dCalStartDate As Date
        Dim dCalEndDate As Date, bSyncDP1 As Boolean, lPreCalSize As Integer, adCalDate() As Date
        Dim oDPRef As CDP, lIndex2 As Integer, fLastPctChange As Single, nPreCalWhichDP As Integer
        Dim afTemp() As Single, dComputeRatio As Date, dStartCal1 As Date, dEndCal1 As Date
        Dim oDPCal As CDP, bEODFutures As Boolean
        Dim lNumRecNew As Integer, lStartRecord2 As Integer, lEndRecord2 As Integer
        Dim lStartRecord1 As Integer, lEndRecord1 As Integer, lCount As Integer, lCount1 As Integer
        Dim fClosePlusWt1 As Single, fClosePlusWt2 As Single, afMainClose() As Single
        Dim afMainOpen() As Single, afMainHigh() As Single, afMainLow() As Single
        Dim fAbsWt1 As Single, fAbsWt2 As Single, fPriceFactor1 As Single, fPriceFactor2 As Single
        Dim adMainDate() As Date, afRatio() As Single, afMainVolume() As Single, fMaxClose As Single
        Dim fMinClose As Single, alMainTBO() As Integer, bChangeDP1ToDP2 As Boolean
        Dim lCountCalForward As Integer

        fLastPctChange = 0
        afRatio = Nothing
        fMaxClose = 0
        afMainHigh = Nothing
        afMainLow = Nothing
        lCountCalForward = 0

        If mnSymbolType = enuSymbolType.Future OrElse mnSymbolType = enuSymbolType.CashIndex Then
            With maryPCS(nIndex)
                oDPRef = .oDP
                ' Flags the target DP as a pair-trader spread before any early exit, so the flags
                ' stay set even when no prices are written.
                oDPRef.IsPairTrader = True
                oDPRef.SpreadOperation = enuSpreadOperation.Spread
                lCondition = .MinRecs

                Dim oSymTrade1 As CRTData, oSymTrade2 As CRTData, oDP1 As CDP, oDP2 As CDP
                Dim oDPSrc1 As CDP, oDPSrc2 As CDP
                Dim fMult1 As Single, fMult2 As Single, lIndex As Integer, lDPNumRec As Integer
                Dim bIsSymTrade1 As Boolean

                oSymTrade1 = mcolRTData.Values(0)
                oSymTrade2 = mcolRTData.Values(1)

                ' The leg matching sSym1 (case-insensitive) gets +fWt1 and the other leg gets
                ' -fWt2. Example: fWt1=1, fWt2=2 with sSym1 equal to member 0 gives fAbsWt1=1,
                ' fAbsWt2=-2, so each spread value is price1*1 - price2*2.
                If StrComp(oSymTrade1.Symbol, mtRatioSettings.sSym1, vbTextCompare) = 0 Then
                    fAbsWt1 = mtRatioSettings.fWt1
                    fAbsWt2 = -mtRatioSettings.fWt2
                    bIsSymTrade1 = True
                Else
                    fAbsWt1 = -mtRatioSettings.fWt2
                    fAbsWt2 = mtRatioSettings.fWt1
                    bIsSymTrade1 = False
                End If

                ' Both legs are read at this config's periodicity and compression; an empty leg
                ' aborts.
                oDPSrc1 = oSymTrade1.DPObject(.oPeriod.Periodicity, .oPeriod.Compression)
                oDPSrc2 = oSymTrade2.DPObject(.oPeriod.Periodicity, .oPeriod.Compression)
                If oDPSrc1.NumRec = 0 Then Exit Sub
                If oDPSrc2.NumRec = 0 Then Exit Sub

                ' All later steps work on these copies, and the copies are what end up stored as
                ' PairDP1/PairDP2.
                oDP1 = oDPSrc1.Copy()
                oDP2 = oDPSrc2.Copy()

                ' ProfitData.PriceFactor scales prices only for futures; cash indexes use a factor
                ' of 1.
                If mnSymbolType = enuSymbolType.Future Then
                    fPriceFactor1 = oDP1.ProfitData.PriceFactor
                    fPriceFactor2 = oDP2.ProfitData.PriceFactor
                Else
                    fPriceFactor1 = 1
                    fPriceFactor2 = 1
                End If

                ' The trade leg is always passed first, with the magnitude of the other leg's
                ' weight as the fixed ratio. The call returns the start/end dates, the output size
                ' lDPNumRec, afRatio and whether bars match by calendar day (bEODFutures).
                If bIsSymTrade1 Then
                    If PraprePairTraderRatioCalculation(oDP1, oDP2, mtRatioSettings, afRatio, oDPCal, Math.Abs(fAbsWt2), lDPNumRec, dStartCal1, dEndCal1, bEODFutures) = False Then Exit Sub
                Else
                    If PraprePairTraderRatioCalculation(oDP2, oDP1, mtRatioSettings, afRatio, oDPCal, Math.Abs(fAbsWt1), lDPNumRec, dStartCal1, dEndCal1, bEODFutures) = False Then Exit Sub
                End If

                ' Both legs must hold a bar at the start date: the same calendar day for EOD
                ' futures, the same timestamp otherwise. If not, the spread is not built.
                lIndex1 = oDP1.FindRecordByDate(dStartCal1)
                lIndex2 = oDP2.FindRecordByDate(dStartCal1)
                If bEODFutures Then
                    If oDP1.Date(lIndex1).Date = oDP2.Date(lIndex2).Date Then
                        lStartRecord1 = lIndex1
                        lStartRecord2 = lIndex2
                    Else
                        Exit Sub
                    End If
                Else
                    If oDP1.Date(lIndex1) = oDP2.Date(lIndex2) Then
                        lStartRecord1 = lIndex1
                        lStartRecord2 = lIndex2
                    Else
                        Exit Sub
                    End If
                End If

                lIndex1 = oDP1.NumRec - 1
                lIndex2 = oDP2.NumRec - 1

                ' The end bar must match the same way and must not lie before the start record in
                ' either leg.
                lIndex1 = oDP1.FindRecordByDate(dEndCal1)
                lIndex2 = oDP2.FindRecordByDate(dEndCal1)

                If bEODFutures Then
                    If oDP1.Date(lIndex1).Date = oDP2.Date(lIndex2).Date AndAlso _
                        (lIndex1 >= lStartRecord1 AndAlso lIndex2 >= lStartRecord2) Then
                        lEndRecord1 = lIndex1
                        lEndRecord2 = lIndex2
                    Else
                        Exit Sub
                    End If
                Else
                    If oDP1.Date(lIndex1) = oDP2.Date(lIndex2) AndAlso _
                        (lIndex1 >= lStartRecord1 AndAlso lIndex2 >= lStartRecord2) Then
                        lEndRecord1 = lIndex1
                        lEndRecord2 = lIndex2
                    Else
                        Exit Sub
                    End If
                End If

                ' The reference DP is sized from the ratio preparation's bar count; a zero size
                ' aborts.
                oDPRef.SetNumRec(lDPNumRec)
                If oDPRef.NumRec = 0 Then Exit Sub
                lPreCalSize = oDPRef.NumRec

                ' The arrays are allocated at the maximum size and trimmed after the loop if fewer
                ' bars match.
                ReDim afMainOpen(lPreCalSize - 1), afMainClose(lPreCalSize - 1), afMainHigh(lPreCalSize - 1)
                ReDim afMainLow(lPreCalSize - 1), afMainVolume(lPreCalSize - 1), favgHLC(lPreCalSize - 1)
                ReDim adCalDate(lPreCalSize - 1), alMainTBO(lPreCalSize - 1)

                lDataIndex = 0
                lIndex1 = lStartRecord1
                lIndex2 = lStartRecord2

                ' Merge-join over both legs. When dates differ, the lagging leg advances until it
                ' is no longer behind. If it overshoots, Continue Do repeats the comparison from
                ' the other side. Example: leg1 dates 1,2,4 and leg2 dates 1,3,4: at (2,3) leg1
                ' moves to 4; at (4,3) leg2 moves to 4; then the pair matches.
                Do While lIndex1 <= lEndRecord1 AndAlso lIndex2 <= lEndRecord2
                    If bEODFutures Then
                        If oDP1.Date(lIndex1).Date <> oDP2.Date(lIndex2).Date Then
                            If oDP1.Date(lIndex1).Date < oDP2.Date(lIndex2).Date Then
                                While lIndex1 <= lEndRecord1 AndAlso oDP1.Date(lIndex1).Date < oDP2.Date(lIndex2).Date
                                    lIndex1 += 1
                                End While
                            Else
                                While lIndex2 <= lEndRecord2 AndAlso oDP1.Date(lIndex1).Date > oDP2.Date(lIndex2).Date
                                    lIndex2 += 1
                                End While
                            End If
                        End If
                    Else
                        If oDP1.Date(lIndex1) <> oDP2.Date(lIndex2) Then
                            If oDP1.Date(lIndex1) < oDP2.Date(lIndex2) Then
                                While lIndex1 <= lEndRecord1 AndAlso oDP1.Date(lIndex1) < oDP2.Date(lIndex2)
                                    lIndex1 += 1
                                End While
                            Else
                                While lIndex2 <= lEndRecord2 AndAlso oDP1.Date(lIndex1) > oDP2.Date(lIndex2)
                                    lIndex2 += 1
                                End While
                            End If
                        End If
                    End If

                    ' Stops as soon as either leg passes its end record.
                    If lIndex1 > lEndRecord1 OrElse lIndex2 > lEndRecord2 Then Exit Do
                    If bEODFutures Then
                        ' Continue Do skips both the index increments and lCountCalForward, so
                        ' only matched pairs are counted.
                        If oDP1.Date(lIndex1).Date <> oDP2.Date(lIndex2).Date Then Continue Do
                    ElseIf oDP1.Date(lIndex1) <> oDP2.Date(lIndex2) Then
                        Continue Do
                    End If

                    ' Bars beyond the preallocated size are dropped silently.
                    If lDataIndex < oDPRef.NumRec Then
                        ' HistoricalRatio bars are the trade leg's scaled price divided by the
                        ' other leg's. Example: trade close 100 with factor 50 and other close 20
                        ' with factor 25 gives 5000/500 = 10.
                        If mtRatioSettings.RatioMethod = enuSymPairRatioMethod.HistoricalRatio Then
                            adCalDate(lDataIndex) = oDP1.Date(lIndex1)

                            If bIsSymTrade1 Then
                                afMainOpen(lDataIndex) = oDP1.Open(lIndex1) * fPriceFactor1 / (oDP2.Open(lIndex2) * fPriceFactor2)
                                afMainClose(lDataIndex) = oDP1.Close(lIndex1) * fPriceFactor1 / (oDP2.Close(lIndex2) * fPriceFactor2)
                            Else
                                afMainOpen(lDataIndex) = oDP2.Open(lIndex2) * fPriceFactor2 / (oDP1.Open(lIndex1) * fPriceFactor1)
                                afMainClose(lDataIndex) = oDP2.Close(lIndex2) * fPriceFactor2 / (oDP1.Close(lIndex1) * fPriceFactor1)
                            End If
                            ' High and low come only from the computed open and close, not from
                            ' the legs' own highs and lows.
                            afMainHigh(lDataIndex) = Math.Max(afMainOpen(lDataIndex), afMainClose(lDataIndex))
                            afMainLow(lDataIndex) = Math.Min(afMainOpen(lDataIndex), afMainClose(lDataIndex))
                            ' Volume is the mean of both legs; TBO is always taken from member 0's
                            ' copy.
                            afMainVolume(lDataIndex) = (oDP1.Volume(lIndex1) + oDP2.Volume(lIndex2)) / 2
                            alMainTBO(lDataIndex) = oDP1.TBO(lIndex1)

                            lDataIndex += 1
                        ElseIf mtRatioSettings.RatioMethod <> enuSymPairRatioMethod.Correlation OrElse _
                            (mtRatioSettings.RatioMethod = enuSymPairRatioMethod.Correlation AndAlso lCountCalForward >= mtRatioSettings.DetrendPeriod) Then

                            adCalDate(lDataIndex) = oDP1.Date(lIndex1)

                            ' With detrend or a dynamic ratio, the trade leg keeps its fixed
                            ' weight and the other leg is weighted by -afRatio at the same output
                            ' index. Example: trade leg is leg 1, fAbsWt1=1, afRatio(i)=0.8 gives
                            ' Open = O1*pf1 - 0.8*O2*pf2.
                            If mtRatioSettings.UseDetrend = True OrElse mtRatioSettings.RatioType = enuPairRatioDateType.Dynamic Then
                                afMainOpen(lDataIndex) = oDP1.Open(lIndex1) * TIIf(bIsSymTrade1, fAbsWt1, -afRatio(lDataIndex)) * fPriceFactor1 + oDP2.Open(lIndex2) * TIIf(Not bIsSymTrade1, fAbsWt2, -afRatio(lDataIndex)) * fPriceFactor2
                                afMainClose(lDataIndex) = oDP1.Close(lIndex1) * TIIf(bIsSymTrade1, fAbsWt1, -afRatio(lDataIndex)) * fPriceFactor1 + oDP2.Close(lIndex2) * TIIf(Not bIsSymTrade1, fAbsWt2, -afRatio(lDataIndex)) * fPriceFactor2
                            Else
                                afMainOpen(lDataIndex) = oDP1.Open(lIndex1) * fAbsWt1 * fPriceFactor1 + oDP2.Open(lIndex2) * fAbsWt2 * fPriceFactor2
                                afMainClose(lDataIndex) = oDP1.Close(lIndex1) * fAbsWt1 * fPriceFactor1 + oDP2.Close(lIndex2) * fAbsWt2 * fPriceFactor2
                            End If

                            afMainHigh(lDataIndex) = Math.Max(afMainOpen(lDataIndex), afMainClose(lDataIndex))
                            afMainLow(lDataIndex) = Math.Min(afMainOpen(lDataIndex), afMainClose(lDataIndex))
                            afMainVolume(lDataIndex) = (oDP1.Volume(lIndex1) + oDP2.Volume(lIndex2)) / 2
                            alMainTBO(lDataIndex) = oDP1.TBO(lIndex1)
                            lDataIndex += 1
                        End If
                    End If
                    ' Counts every matched pair, including those skipped for Correlation warm-up.
                    lCountCalForward += 1

                    lIndex1 += 1
                    lIndex2 += 1
                Loop

                ' PairDP1 and RightEdgePairWeight1 always describe the trade leg. Weight 2 is the
                ' negated last ratio when ratios vary, or the other leg's fixed signed weight
                ' otherwise.
                If bIsSymTrade1 Then
                    oDPRef.RightEdgePairWeight1 = fAbsWt1
                    If mtRatioSettings.UseDetrend = True OrElse mtRatioSettings.RatioType = enuPairRatioDateType.Dynamic Then
                        oDPRef.RightEdgePairWeight2 = -afRatio(afRatio.Length - 1)
                    Else
                        oDPRef.RightEdgePairWeight2 = fAbsWt2
                    End If
                    oDPRef.PairDP1 = oDP1
                    oDPRef.PairDP2 = oDP2
                Else
                    oDPRef.RightEdgePairWeight1 = fAbsWt2
                    If mtRatioSettings.UseDetrend = True OrElse mtRatioSettings.RatioType = enuPairRatioDateType.Dynamic Then
                        oDPRef.RightEdgePairWeight2 = -afRatio(afRatio.Length - 1)
                    Else
                        oDPRef.RightEdgePairWeight2 = fAbsWt1
                    End If
                    oDPRef.PairDP1 = oDP2
                    oDPRef.PairDP2 = oDP1
                End If

                ' Trims every array to the number of bars written. For Correlation, afRatio is
                ' shifted left by DetrendPeriod so its entries line up with the written bars,
                ' since the warm-up bars were skipped.
                If lDataIndex < oDPRef.NumRec Then
                    ReDim Preserve adCalDate(lDataIndex - 1), afMainOpen(lDataIndex - 1), afMainHigh(lDataIndex - 1)
                    ReDim Preserve afMainLow(lDataIndex - 1), afMainClose(lDataIndex - 1), afMainVolume(lDataIndex - 1)
                    ReDim Preserve alMainTBO(lDataIndex - 1), favgHLC(lDataIndex - 1)

                    If mtRatioSettings.RatioMethod = enuSymPairRatioMethod.Correlation AndAlso Not afRatio Is Nothing Then
                        Array.Copy(afRatio, mtRatioSettings.DetrendPeriod, afRatio, 0, lDataIndex)
                        ReDim Preserve afRatio(lDataIndex - 1)
                    End If

                    oDPRef.SetNumRec(lDataIndex)
                End If

                ' A fixed ratio is expanded into one constant entry per bar: the magnitude of the
                ' other leg's weight. Example: fWt2=2 gives afRatio = 2 for every output bar.
                If mtRatioSettings.UseDetrend = False AndAlso mtRatioSettings.RatioType = enuPairRatioDateType.Dynamic = False Then
                    ReDim Preserve afRatio(lDataIndex - 1)
                    Dim fPreCalRatio As Single
                    fPreCalRatio = Math.Abs(TIIf(bIsSymTrade1 = True, fAbsWt2, fAbsWt1))
                    For lCount1 = 0 To lDataIndex - 1
                        afRatio(lCount1) = fPreCalRatio
                    Next lCount1
                End If

                ' The ratios are kept on the instance and the DP, the price arrays and TBO are
                ' pushed in, and ProcessDP recomputes the DP from them.
                mafRatios = afRatio
                oDPRef.SetArrPairRatio(afRatio)
                oDPRef.SetPriceArr(adCalDate.Length, afMainOpen, afMainHigh, afMainLow, afMainClose, afMainVolume, adCalDate, favgHLC)
                oDPRef.SetArrTBO(alMainTBO)
                oDPRef.ProcessDP(True, True, 0, gbTraceData)
            End With
        End If
    End Sub

    ''' <summary>
    ''' Prepares the date range, output size and ratio array for a pair spread. For Correlation, a
    ''' beta reference symbol's data at the leg's period becomes oDpRef and joins the range and
    ''' start-date alignment. Other non-Manual methods align only the two legs and allocate afRatio.
    ''' Manual runs neither branch, so the dates and nDpSize keep the caller's values. Per-bar
    ''' ratios are computed only for a dynamic ratio type or when detrend is on. Returns True on
    ''' success, and False on an early exit or on a caught exception.
    ''' </summary>
    Public Shared Function PraprePairTraderRatioCalculation(ByRef oDp1 As CDP, ByRef oDP2 As CDP, ByVal tRatioSettings As t_RatioSettings, _
            ByRef afRatio() As Single, ByRef oDpRef As CDP, ByVal fRatio As Single, ByRef nDpSize As Integer, _
            ByRef dStartDate As Date, ByRef dEndDate As Date, ByRef bEODFutures As Boolean) As Boolean
        Dim tSym As tSymbol, tSymResolved As tSymbol
        Dim sNativeInfo As String = String.Empty

        Try
            ' Non-intraday, non-tick commodity data counts as end-of-day futures, so callers match
            ' bars by calendar day instead of by full timestamp.
            bEODFutures = (oDp1.SymbolType = enuSymbolType.Commodity AndAlso oDp1.Periodicity <> enuPeriodicity.Intraday AndAlso oDp1.Periodicity <> enuPeriodicity.Tick)

            If tRatioSettings.RatioMethod = enuSymPairRatioMethod.Correlation Then
                tSym.sSymbol = tRatioSettings.sBetaRefSymbol
                ' If the beta reference symbol cannot be resolved, the function returns False
                ' without touching the dates or the size.
                If Not goOTProcessCallback.ResolveSymbolEx(tRatioSettings.sBetaRefSymbol, "US", "", enuSymbolType.Unknown, tSym, tSymResolved) Then
                    PraprePairTraderRatioCalculation = False
                    Exit Function
                End If

                Dim oDPBeta As CDP
                Dim oBetaRef As CRTData = goDataServer.GetReferenceEx(tRatioSettings.sBetaRefSymbol, tSymResolved.sCountry, tSymResolved.sExchange, tSymResolved.nSymbolType, Nothing, Nothing)
                ' Intraday data is requested at the leg's periodicity and compression before the
                ' DP is read; a missing or empty DP returns False.
                oBetaRef.RequestIntradayDataPCSpecific(oDp1.Periodicity, oDp1.Compression)
                oDPBeta = oBetaRef.DPObject(oDp1.Periodicity, oDp1.Compression)
                If oDPBeta Is Nothing OrElse oDPBeta.NumRec = 0 Then
                    PraprePairTraderRatioCalculation = False
                    Exit Function
                End If

                ' The beta history is cut to at most the length of the longer leg.
                If oDPBeta.NumRec > Math.Max(oDp1.NumRec, oDP2.NumRec) Then
                    oDPBeta = oDPBeta.CopyLastNumRec(Math.Max(oDp1.NumRec, oDP2.NumRec))
                End If
                oDpRef = oDPBeta.Copy()
                FindTheDateRangeToCoverAllDPs(oDp1, oDP2, oDpRef, dStartDate, dEndDate, bEODFutures)
                MakeDpsWithSameStartDate(oDp1, oDP2, oDpRef, dStartDate, dEndDate)
                ' The output size is one more than the trading-bar count NumTradeBarsBetween
                ' reports for the aligned range.
                nDpSize = oDp1.TradePeriodPC.NumTradeBarsBetween(dStartDate, dEndDate) + 1
            ElseIf tRatioSettings.RatioMethod <> enuSymPairRatioMethod.Manual Then
                FindTheDateRangeToCoverAllDPs(oDp1, oDP2, Nothing, dStartDate, dEndDate, bEODFutures)
                MakeDpsWithSameStartDate(oDp1, oDP2, Nothing, dStartDate, dEndDate)
                nDpSize = oDp1.TradePeriodPC.NumTradeBarsBetween(dStartDate, dEndDate) + 1
                ReDim afRatio(nDpSize - 1)
            End If

            ' The detrend and dynamic ratio calculation runs for the dynamic ratio type or when
            ' detrend is on.
            If tRatioSettings.RatioType = enuPairRatioDateType.Dynamic OrElse tRatioSettings.UseDetrend = True Then
                DetrendOrDynamicCalculation(oDp1, oDP2, oDpRef, dStartDate, dEndDate, tRatioSettings.RatioLookbackPeriod, tRatioSettings.DetrendPeriod, _
                    tRatioSettings.RatioMethod, tRatioSettings.RatioType, fRatio, tRatioSettings.UseDetrend, afRatio)
            End If

            PraprePairTraderRatioCalculation = True
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' Gives the high and low of a weighted two-leg bar by evaluating all four extreme
    ''' combinations. Example: H1=10, L1=8, H2=5, L2=4 with weights 1 and -1 give 5, 6, 3, 4, so the
    ''' high is 6 and the low is 3. A negative weight makes the other leg's low raise the result.
    ''' </summary>
    Private Sub CalculatePairHLPrices(ByVal fHigh1 As Single, ByVal fHigh2 As Single, ByVal fLow1 As Single, ByVal fLow2 As Single, _
            ByVal fWt1 As Single, ByVal fWt2 As Single, ByRef fHigh As Single, ByRef fLow As Single)
        Dim fHighHigh As Single = fHigh1 * fWt1 + fHigh2 * fWt2
        Dim fHighLow As Single = fHigh1 * fWt1 + fLow2 * fWt2
        Dim fLowHigh As Single = fLow1 * fWt1 + fHigh2 * fWt2
        Dim fLowLow As Single = fLow1 * fWt1 + fLow2 * fWt2

        fHigh = Math.Max(fHighHigh, fHighLow)
        fHigh = Math.Max(fHigh, fLowHigh)
        fHigh = Math.Max(fHigh, fLowLow)
        fLow = Math.Min(fHighHigh, fHighLow)
        fLow = Math.Min(fLow, fLowHigh)
        fLow = Math.Min(fLow, fLowLow)
    End Sub

    ''' <summary>
    ''' Rebuilds the last bar of every period config. Pair traders go through
    ''' UpdatePairTraderLastBar. Other composites reset the bar to zero and rebuild it as the sum of
    ''' each member's last bar divided by the total member count. The composite's real-time fields
    ''' are averaged the same way.
    ''' </summary>
    Private Sub CompositeUpdateLastBar()
        Dim CheckFieldHigh As Single, CheckFieldLow As Single, CheckFieldOpen As Single
        Dim CheckFieldClose As Single, CheckFieldVol As Single
        Dim lPCIndex As Integer, lLastBarIndexMaster As Integer, lTradeBarIndex As Integer
        Dim lSymbolsInComposite As Integer, lLastBarIndex As Integer, lCCIndex As Integer
        Dim oTB As IOTDP, oTBTmp As IOTDP, oSymbol As CRTData
        Dim lCCUB As Integer
        lSymbolsInComposite = mcolRTData.Count

        For lCCIndex = 0 To mnPCCount - 1
            If mbPairTrader Then
                UpdatePairTraderLastBar(lCCIndex)
            Else
                oTB = DPObject(maryPCS(lCCIndex).oPeriod.Periodicity, maryPCS(lCCIndex).oPeriod.Compression)
                lLastBarIndexMaster = oTB.NumRec - 1
                If lLastBarIndexMaster >= 0 Then
                    With oTB
                        ' Zeroing first lets the loop below accumulate member contributions. Open
                        ' interest stays at this zero, because each later SetPrice writes back the
                        ' current open interest.
                        .SetPrice(lLastBarIndexMaster, 0, 0, 0, 0, 0, 0)
                    End With
                    mfFieldLast = 0
                    mfFieldClose = 0

                    mfFieldHigh = 0
                    mfFieldLow = 0
                    mfFieldClose = 0
                    mfFieldVolume = 0
                    mfFieldBid = 0
                    mfFieldAsk = 0
                    mfFieldNet = 0
                    mfFieldNetPct = 0

                    For Each oSymbol In mcolRTData.Values
                        oTBTmp = oSymbol.DPObject(maryPCS(lCCIndex).oPeriod.Periodicity, maryPCS(lCCIndex).oPeriod.Compression)
                        lLastBarIndex = oTBTmp.NumRec - 1
                        If lLastBarIndex >= 0 Then
                            ' Each member adds its value divided by the total member count.
                            ' Example: two members with closes 10 and 20 give 0+5, then 5+10 = 15.
                            CheckFieldOpen = oTB.Open(lLastBarIndexMaster) + oTBTmp.Open(lLastBarIndex) / lSymbolsInComposite
                            CheckFieldHigh = oTB.High(lLastBarIndexMaster) + oTBTmp.High(lLastBarIndex) / lSymbolsInComposite
                            CheckFieldLow = oTB.Low(lLastBarIndexMaster) + oTBTmp.Low(lLastBarIndex) / lSymbolsInComposite
                            CheckFieldClose = oTB.Close(lLastBarIndexMaster) + oTBTmp.Close(lLastBarIndex) / lSymbolsInComposite
                            CheckFieldVol = oTB.Volume(lLastBarIndexMaster) + oTBTmp.Volume(lLastBarIndex) / lSymbolsInComposite

                            oTB.SetPrice(lLastBarIndexMaster, CheckFieldOpen, CheckFieldHigh, CheckFieldLow, CheckFieldClose, CheckFieldVol, oTB.OpenInt(lLastBarIndexMaster))

                            mfFieldHigh = mfFieldHigh + oSymbol.GetRTFieldDouble(enuField.HIGH) / lSymbolsInComposite
                            mfFieldLow = mfFieldLow + oSymbol.GetRTFieldDouble(enuField.low) / lSymbolsInComposite
                            mfFieldLast = mfFieldLast + oSymbol.GetRTFieldDouble(enuField.LAST) / lSymbolsInComposite
                            ' The composite close always mirrors the averaged last price.
                            mfFieldClose = mfFieldLast
                            mfFieldVolume = mfFieldVolume + oSymbol.GetRTFieldDouble(enuField.VOLUME) / lSymbolsInComposite
                            mfFieldBid = mfFieldBid + oSymbol.GetRTFieldDouble(enuField.Bid) / lSymbolsInComposite
                            mfFieldAsk = mfFieldAsk + oSymbol.GetRTFieldDouble(enuField.ask) / lSymbolsInComposite
                            mfFieldNet = mfFieldNet + oSymbol.GetRTFieldDouble(enuField.NET) / lSymbolsInComposite
                            mfFieldNetPct = mfFieldNetPct + oSymbol.GetRTFieldDouble(enuField.NetPct) / lSymbolsInComposite
                            ' The trade time keeps the latest member trade time. It is not reset
                            ' above, so it never moves backward.
                            If oSymbol.GetRTFieldDate(enuField.tradetime) > Me.mdFieldTradeTime Then
                                Me.mdFieldTradeTime = oSymbol.GetRTFieldDate(enuField.tradetime)
                            End If
                        End If
                    Next
                End If
            End If
        Next lCCIndex
    End Sub

    ''' <summary>
    ''' Sets shares outstanding, then the 52-week high and low as the last value of a 250-bar
    ''' highest-high and lowest-low over daily bars. If there is no daily bar, only shares
    ''' outstanding is updated.
    ''' </summary>
    Private Sub LoadDataFields()
        Dim af52WeekHigh() As Single, af52WeekLow() As Single, oDP As IOTDP
        Dim oIndi As VTIndi80.CIndicatorLib

        oIndi = New VTIndi80.CIndicatorLib
        mdFieldSharesOutstanding = GetSharesOutstanding()

        '' Update 52 week Highs and Lows
        oDP = Me.DPObject(enuPeriodicity.Daily, 1)
        If Not oDP Is Nothing Then
            If oDP.NumRec < 1 Then Exit Sub
            If oIndi.indHighestHigh(0, oDP.NumRec, oDP.ArrHigh, 250, af52WeekHigh) Then
                mfField52WeekHigh = af52WeekHigh(oDP.NumRec - 1)
            End If
            If oIndi.indLowestLow(0, oDP.NumRec, oDP.ArrLow, 250, af52WeekLow) Then
                mfField52WeekLow = af52WeekLow(oDP.NumRec - 1)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Non-equities return 0. With OmniScans, the "SHRS" field is tried first. Otherwise, or when
    ''' that lookup fails, the symbol database's "SharesOut" field is used, and 0 is returned when
    ''' the symbol is not in the database.
    ''' </summary>
    Private Function GetSharesOutstanding() As Double
        Dim dShrsOut As Double
        Dim oSym As CSymbol
        Dim tSym As tSymbol

        If Me.mnSymbolType <> enuSymbolType.Equity Then Exit Function

        If goGlobals.OmniScans Then
            tSym.sSymbol = msSymbol
            tSym.sCountry = msCountry
            tSym.sExchange = msExchange
            tSym.nSymbolType = mnSymbolType

            If goOmniScans.GetFieldDouble(tSym, "SHRS", dShrsOut) Then
                GetSharesOutstanding = dShrsOut
                Exit Function
            End If
        End If
        Try
            oSym = New CSymbol
            oSym.SymType = mnSymbolType
            oSym.Symbol = msSymbol
            If oSym.InDatabase Then
                GetSharesOutstanding = oSym.GetDBFieldDouble("SharesOut")
            Else
                GetSharesOutstanding = 0
            End If
        Finally
            oSym.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Compacts the parallel bar arrays in place, which must be in ascending date order. The window
    ''' ends at the last bar dated on or before dEndDate and holds at most nMaxNumRec bars ending
    ''' there; only bars on or after dStartDate are kept. Example: 10 bars, last qualifying index 7,
    ''' nMaxNumRec 5 scans indexes 3 to 7. If nothing is kept, every array is set to Nothing.
    ''' Returns the kept count.
    ''' </summary>
    Private Function ReduceBarsVB(ByVal lNumRec As Integer, ByRef adDate() As Date, ByRef afOpen() As Single, ByRef afHigh() As Single, _
            ByRef afLow() As Single, ByRef afClose() As Single, ByRef afVolume() As Single, _
            ByRef afOpenInt() As Single, ByVal dStartDate As Date, ByVal dEndDate As Date, ByVal nMaxNumRec As Integer) As Integer
        Dim lNumRecNew As Integer, lOldEndRecord As Integer, lStartOfRecs As Integer, I As Integer

        For I = lNumRec - 1 To 0 Step -1
            If adDate(I) <= dEndDate Then
                lOldEndRecord = I
                Exit For
            End If
        Next I

        lStartOfRecs = lOldEndRecord - nMaxNumRec + 1
        If lStartOfRecs < 0 Then lStartOfRecs = 0

        For I = lStartOfRecs To lOldEndRecord
            If adDate(I) >= dStartDate Then
                adDate(lNumRecNew) = adDate(I)
                afOpen(lNumRecNew) = afOpen(I)
                afHigh(lNumRecNew) = afHigh(I)
                afLow(lNumRecNew) = afLow(I)
                afClose(lNumRecNew) = afClose(I)
                afVolume(lNumRecNew) = afVolume(I)
                afOpenInt(lNumRecNew) = afOpenInt(I)
                lNumRecNew = lNumRecNew + 1
            End If
        Next I

        If lNumRecNew = 0 Then
            adDate = Nothing
            afOpen = Nothing
            afHigh = Nothing
            afLow = Nothing
            afClose = Nothing
            afVolume = Nothing
            afOpenInt = Nothing

        ElseIf lNumRecNew <> lNumRec Then
            ReDim Preserve adDate(lNumRecNew - 1)
            ReDim Preserve afOpen(lNumRecNew - 1)
            ReDim Preserve afHigh(lNumRecNew - 1)
            ReDim Preserve afLow(lNumRecNew - 1)
            ReDim Preserve afClose(lNumRecNew - 1)
            ReDim Preserve afVolume(lNumRecNew - 1)
            ReDim Preserve afOpenInt(lNumRecNew - 1)
        End If

        ReduceBarsVB = lNumRecNew

    End Function

    ''' <summary>
    ''' Returns wall-clock time when LabModeBegin is set, otherwise the application clock
    ''' goGlobals.OT_Now.
    ''' </summary>
    Private Function DataNow() As Date
        If goGlobals.LabModeBegin Then
            DataNow = Now
        Else
            DataNow = goGlobals.OT_Now
        End If
    End Function

    ''' <summary>
    ''' Requests under 1000 records get TIMEOUTPERIOD; larger ones get 60 per 1000 records. Example:
    ''' 5000 records give 300.
    ''' </summary>
    Private Function GetRequestTimeout(ByVal nIndex As Integer) As Integer
        If maryPCS(nIndex).lNumRecsRequested < 1000 Then
            GetRequestTimeout = TIMEOUTPERIOD
        Else
            GetRequestTimeout = maryPCS(nIndex).lNumRecsRequested / 1000 * 60
        End If
    End Function

    ' It doesn't make sense to have a 4 minute barbuilder if we have a 2 minute 
    '  barbuilder running.  The 4 minute bars can easily be built from 2 minute
    '  bars.  The new subroutine figures out in advance what the optimal barbuilder 
    '  is.
    Private Function CalcLowerCompression(ByVal nCompression As Int16) As Int16
        Dim nCount As Int16

        ' We can't go lower than 1
        CalcLowerCompression = 1
        For nCount = nCompression - 1 To 1 Step -1
            If nCompression Mod nCount = 0 Then
                CalcLowerCompression = nCount
                Exit For
            End If
        Next nCount
    End Function

    ''' <summary>
    ''' Keeps dStartDate unless dLastSaved reaches past one bar after it. For intraday data that bar
    ''' ends at start plus the compression in minutes; otherwise it ends 30 minutes after the start
    ''' date's session close. Past that point, the start moves to the next trade date. Example:
    ''' 5-minute bars starting 9:30 keep the start if the last save was 9:33 and move it if it was
    ''' 9:40.
    ''' </summary>
    Private Function AdjustStartDate(ByVal dStartDate As Date, ByVal dLastSaved As Date, ByVal oTP As INSTradePeriodPC) As Date
        Dim dTempDate As Date, nCompression As Int16, bCloseDate As Boolean

        If dLastSaved < dStartDate Then
            AdjustStartDate = dStartDate
            Exit Function
        End If

        If oTP.Periodicity = enuPeriodicity.Intraday Then
            dTempDate = dStartDate.AddMinutes(oTP.Compression)
        Else
            dTempDate = oTP.MakeCloseDate(dStartDate).AddMinutes(30)
        End If

        If dLastSaved < dTempDate Then
            AdjustStartDate = dStartDate
            Exit Function
        End If

        AdjustStartDate = oTP.NextTradeDate(dStartDate)
    End Function

    ' This is the real function which does all the work of updating everything if the data
    '  should change for the entire session.  
    Private Sub UpdateAllSessions()
        Dim lIndex As Integer, oAnalyze As CAnalyze, nBasePeriodicity As enuPeriodicity, nBaseCompression As Int16

        oAnalyze = Nothing
        If mnPCCount <= 0 Then Exit Sub

        ' Tears down current data and the data-server handle before the trade periods are rebuilt.
        Destroy()
        goDataServer.CloseHandle(Me, True)

        For lIndex = 0 To mnPCCount - 1
            ' If have a 1-minute bar builder we always base other bar builders
            '  off it. They can figure out how to create timeshift bars and
            '  such.
            If maryPCS(lIndex).oPeriod.BasePeriodicity = enuPeriodicity.Tick Then
                nBasePeriodicity = enuPeriodicity.Intraday
                nBaseCompression = 1
            Else
                nBasePeriodicity = maryPCS(lIndex).oPeriod.BasePeriodicity
                nBaseCompression = maryPCS(lIndex).oPeriod.BaseCompression
            End If

            With maryPCS(lIndex)
                ' The all-sessions exchange is used only when all sessions are on and the
                ' periodicity ranks below Daily. A new DP is marked pending, not loaded and
                ' outdated; an existing DP just receives the new trade-period reference.
                .oTradePeriodPC = goTradePeriodMgr.GetReferenceEx(msSymbol, msCountry, TIIf(mbAllSessions AndAlso .oPeriod.Periodicity < enuPeriodicity.Daily, msExchangeAll, msExchange), _
                    .oPeriod.Periodicity, .oPeriod.Compression, nBasePeriodicity, nBaseCompression, enuNSTimeZone.Exchange, 0, enuPeriodicity.Undefined, False, Nothing)
                If maryPCS(lIndex).oDP Is Nothing Then
                    maryPCS(lIndex).oDP = New CDP
                    maryPCS(lIndex).DataLoadIsPending = True
                    maryPCS(lIndex).InitialDataLoaded = False
                    maryPCS(lIndex).DataOutdated = True
                    Call InitializeDP(maryPCS(lIndex).oDP, maryPCS(lIndex).oPeriod)
                Else
                    maryPCS(lIndex).oDP.UpdateTradePeriodPC(goTradePeriodMgr.GetReferenceEx(msSymbol, msCountry, _
                        TIIf(mbAllSessions AndAlso .oPeriod.Periodicity < enuPeriodicity.Daily, msExchangeAll, msExchange), _
                        .oPeriod.Periodicity, .oPeriod.Compression, nBasePeriodicity, nBaseCompression, enuNSTimeZone.Exchange, 0, enuPeriodicity.Undefined, False, Nothing))
                End If
            End With
        Next

        ' We must open a handle first or OpenHandle will complain.
        If mbEnabled And mbNativeDataSource Then
            goDataServer.OpenHandle(Me, msSymbol, msCountry, msExchange, mnSymbolType)
        End If

        ' Any analysis object for this symbol is revoted and then released, because the data under
        ' it has been rebuilt.
        oAnalyze = goAnalyzeServer.GetReference(msSymbol, msCountry, msExchange, mnSymbolType, Nothing)
        If Not oAnalyze Is Nothing Then
            oAnalyze.Revote()
            goAnalyzeServer.FreeReference(oAnalyze, Nothing)
        End If

        ' Reloads from the saved path and source, then requests any data that is still missing.
        LoadData(msPath, mnSourceIndex)
        RequestMissingData(True)
    End Sub

#End Region

End Class
