' Turns pattern-finder results into chart signals, per-record measurement series and pattern
' drawings. RunSignals asks the pattern object for matches in a record range, calls
' goPatternMgr.LoadSystemStrengths on them, and filters them through IsSignal by bar length,
' completeness and strength. It then adds a buy or sell signal on each kept pattern's last bar and
' returns the kept results. PlotSignals takes such results, draws every pattern whose dates map to
' records, then has the extended plot object draw the signals. Option Strict is off here, so the
' CInt(IIf(...)) and object-to-subtype assignments compile as implicit conversions.
Option Explicit On


Imports VTBase80
Imports VTBase80.CPatternBase
Imports VTBase80.CNSDPBase
Imports VTBase80.CSignalsBase
Imports VTBase80.CIndicatorLibBase
Imports VTBase80.CSystemPlotBase
Imports VTBase80.CDateRangesBase
Imports VTPatternEngine80

Friend Module modPatternSystemUtils

    Public Function RunSignals(ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByVal oDP As CNSDPBase, ByRef oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase, ByVal bPlot As Boolean, ByVal oPattern As CPatternBase, ByVal nPatternPower As enuPatternPower, ByVal nMinLength As Integer, ByVal nMaxLength As Integer) As CPatternBase.TypePatternResult()

        Dim bFoundPattern As Boolean
        Dim atResults() As CPatternBase.TypePatternResult = Nothing
        Dim nCount As Integer
        Dim nSignalCount As Integer
        Dim nIndex As Integer
        Dim nStartRecTemp As Integer
        Dim nEndRecTemp As Integer
        ' Starts at -2 so it can match neither a real record index nor the -1 not-found value on
        ' the first comparison.
        Dim nPrevPatternEndRec As Integer = -2
        Dim atReturnedResults() As CPatternBase.TypePatternResult

        atReturnedResults = Nothing
        ' The range nStartRec..nEndRec is passed to the finder, and the returned array replaces
        ' the Nothing that was passed in.
        atResults = oPattern.FindPatterns(oDP, oIndicators, atResults, nStartRec, nEndRec)
        ' With no matches the function returns Nothing, as it also does when no result passes the
        ' filters below.
        If atResults Is Nothing Then Exit Function
        ' Called before the loop, ahead of the IsSignal checks that compare each result's
        ' nStrength.
        goPatternMgr.LoadSystemStrengths(oPattern, atResults)
        For nIndex = 0 To UBound(atResults)
            ' Only consider patterns that end inside a specific trading zone
            ' if the system has a trading zone defined. (If system trading
            ' zone is defined, nStartRec will be nonzero)
            nStartRecTemp = oDP.FindRecordByDate(atResults(nIndex).dStartDate)
            nEndRecTemp = oDP.FindRecordByDate(atResults(nIndex).dEndDate)
            If IsSignal(nStartRecTemp, nEndRecTemp, nMinLength, nMaxLength, nPatternPower, atResults(nIndex)) Then
                Dim nSignal As enuSignals

                ' Any direction other than Bullish becomes a sell signal.
                nSignal = CInt(IIf(atResults(nIndex).nDirection = enuSignalSign.Bullish, enuSignals.BuySignal, enuSignals.SellSignal))
                ' Add a signal if the pattern designates a signal and if the
                ' pattern ends within the tradeable era. (The signal will be directly on the last
                ' bar of the pattern)
                If (nEndRecTemp >= nStartRec And nEndRecTemp <= nEndRec) And nEndRecTemp <> -1 And nEndRecTemp <> nPrevPatternEndRec Then
                    nPrevPatternEndRec = nEndRecTemp
                    If nSignal = enuSignals.BuySignal Then
                        oSignals.AddSignalToPlot(nSignal, nEndRecTemp, oDP.Close(nEndRecTemp), enuPCDChartZone.enuChartZonePricePlot)
                        ' The array grows by one slot per kept result, so it always holds exactly
                        ' nCount entries.
                        ReDim Preserve atReturnedResults(nCount)
                        atReturnedResults(nCount) = atResults(nIndex)
                        nCount += 1
                        ' If the result is a sell signal, check for a buy signal that occurs at the same time
                        ' If that signal is found, invert the signal on the chart.
                    Else
                        bFoundPattern = False
                        ' Scans only the results directly after this one, stopping at the first
                        ' whose end record differs. A bullish result on the same bar is found only
                        ' if it is adjacent in the array.
                        For nSignalCount = nIndex + 1 To UBound(atResults)
                            If oDP.FindRecordByDate(atResults(nSignalCount).dEndDate) <> nEndRecTemp Then
                                Exit For
                            Else
                                nStartRecTemp = oDP.FindRecordByDate(atResults(nSignalCount).dStartDate)
                                If atResults(nSignalCount).nDirection = enuSignalSign.Bullish And IsSignal(nStartRecTemp, nEndRecTemp, nMinLength, nMaxLength, nPatternPower, atResults(nSignalCount)) Then
                                    bFoundPattern = True
                                    Exit For
                                End If
                            End If
                            nStartRecTemp = oDP.FindRecordByDate(atResults(nSignalCount).dStartDate)
                            ' Reset on each pass that does not exit, so after a full run of the
                            ' loop the flag is always False.
                            bFoundPattern = False
                        Next nSignalCount
                        ' Overrule the original signal
                        If bFoundPattern Then
                            ' A bearish A and a bullish B both ending on record 40 plot a buy at
                            ' 40. The stored result is still A, and B's own turn is skipped
                            ' because its end record equals nPrevPatternEndRec.
                            nSignal = CInt(IIf(atResults(nSignalCount).nDirection = enuSignalSign.Bullish, enuSignals.BuySignal, enuSignals.SellSignal))
                        End If
                        oSignals.AddSignalToPlot(nSignal, nEndRecTemp, oDP.Close(nEndRecTemp), enuPCDChartZone.enuChartZonePricePlot)
                        ReDim Preserve atReturnedResults(nCount)
                        atReturnedResults(nCount) = atResults(nIndex)
                        nCount += 1
                    End If
                End If
            End If
        Next nIndex
        RunSignals = atReturnedResults
    End Function

    Private Function IsSignal(ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByVal nMinLength As Integer, ByVal nMaxlength As Integer, ByVal nPatternPower As enuPatternPower, ByVal tPattern As CPatternBase.TypePatternResult) As Boolean

        Dim bIsSignal As Boolean
        Dim nLength As Integer

        ' Length is the record difference, not the bar count. A pattern on records 10 to 25
        ' measures 15 and passes when nMinLength <= 15 <= nMaxlength.
        nLength = nEndRec - nStartRec
        bIsSignal = (nLength >= nMinLength And nLength <= nMaxlength)
        IsSignal = (bIsSignal And tPattern.nType = CPatternBase.enuPatternType.COMPLETE And tPattern.nStrength >= nPatternPower)
    End Function

    Public Function RunSystemMeasurements(ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPattern As CPatternBase, ByVal nIndex As Integer) As Single()

        Dim atResults() As CPatternBase.TypePatternResult
        Dim nPatternCount As Integer
        Dim nSignal As enuSignals
        Dim nRec As Integer
        Dim afMeasurements() As Single

        atResults = Nothing
        atResults = oPattern.FindPatterns(oDP, oIndicators, atResults, nStartRec, nEndRec)
        ' Gives indices 0 to nEndRec + 1. Records with no pattern ending on them keep the default
        ' 0.
        ReDim Preserve afMeasurements(nEndRec + 1)
        If atResults IsNot Nothing Then
            For nPatternCount = 0 To UBound(atResults)
                nSignal = CInt(IIf(atResults(nPatternCount).nDirection = enuSignalSign.Bullish, enuSignals.BuySignal, enuSignals.SellSignal))
                nRec = oDP.FindRecordByDate(atResults(nPatternCount).dEndDate)
                ' Keeps the index inside the array and drops results whose end date maps to -1.
                If nRec >= 0 And nRec <= nEndRec + 1 Then
                    ' A later pattern ending on the same record overwrites an earlier one's value.
                    afMeasurements(nRec) = atResults(nPatternCount).afMeasurements(nIndex)
                End If
            Next nPatternCount
        End If

        RunSystemMeasurements = afMeasurements
    End Function

    Public Sub PlotSignals(ByVal atResults() As CPatternBase.TypePatternResult, ByVal oDP As CNSDPBase, ByRef oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase, ByVal bPlot As Boolean, ByVal oPattern As CPatternBase)

        If oPlot Is Nothing Then Exit Sub
        If atResults Is Nothing Then Exit Sub

        Dim nPattern As Integer
        Dim nStartRec As Integer
        Dim nEndRec As Integer

        For nPattern = 0 To UBound(atResults)
            nStartRec = oDP.FindRecordByDate(atResults(nPattern).dStartDate)
            nEndRec = oDP.FindRecordByDate(atResults(nPattern).dEndDate)
            ' Patterns whose start or end date has no matching record are not drawn.
            If nStartRec >= 0 And nEndRec >= 0 Then
                oPattern.PlotSpecificPattern(oDP, oIndicators, oPlot, atResults(nPattern), nStartRec, nEndRec)
            End If
        Next nPattern

        ' System plot has the ability to filter for burst chart signals.
        ' Make sure that these are filtered properly.
        Dim oSysPlotEx As VTBase80.CSystemPlotExBase = oPlot
        ' CType throws if oSignals is not a CSignalsExBase. The assignment above likewise needs
        ' oPlot to be a CSystemPlotExBase.
        Dim oSignalsEx As VTBase80.CSignalsExBase = CType(oSignals, VTBase80.CSignalsExBase)

        oSysPlotEx.PlotPriceSignals(oSignalsEx)
        ' Reassigns the ByRef argument with the same object under its extended type.
        oSignals = oSignalsEx
    End Sub

End Module
