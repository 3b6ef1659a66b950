''' <summary>
''' The chart and its template's Targets tab: the cycles between the pivots (the bars where the
''' price turned by the pivot sensitivity, in average true ranges of the ATR periods), their
''' projection and the rule of eighths levels over them; and with the dynamic target (licence
''' DynamicTarget) the target levels, their stop levels and the time projection.
''' </summary>
Partial Public Class CChart

    ' The colours of the Targets tab's drawings (&HBBGGRR).
    Private Const CYCLE_COLOR As Integer = &HFF00FF
    Private Const CYCLE_PROJECTION_COLOR As Integer = &HC000C0
    Private Const EIGHTHS_COLOR As Integer = &HC0C0&
    Private Const TARGET_COLOR As Integer = &HFF8000
    Private Const STOP_LEVEL_COLOR As Integer = &H80FF&
    Private Const TIME_PROJECTION_COLOR As Integer = &H808000

    ' The targets' buffer, of the picture it was made on.
    Private mlTargetsBuffer As Integer
    Private moTargetsPicture As IOTPicture
    Private moChevronFont As Font

    ''' <summary>
    ''' A turn of the price: its record and whether it is a high.
    ''' </summary>
    Private Structure TypePivot
        Dim nRec As Integer
        Dim bHigh As Boolean
    End Structure

    ''' <summary>
    ''' The Targets tab's drawings of the template into the targets' buffer; the dynamic target's
    ''' only while it is on and licensed.
    ''' </summary>
    Private Sub DrawTargets()
        If moTargetsPicture IsNot moPicture Then
            mlTargetsBuffer = moPicture.CreateBuffer(Me, enuZOrder.enuZOrderMiddle, "Chart targets")
            moTargetsPicture = moPicture
        End If
        moPicture.ClearBuffer(mlTargetsBuffer)
        If moTemplate Is Nothing OrElse moDP Is Nothing OrElse moDP.NumRec < 2 Then Exit Sub
        moPicture.EnableBuffer(mlTargetsBuffer, True, 0)
        Dim colCycles As List(Of TypePivot) = AnalysedCycles()
        If colCycles.Count >= 2 Then
            If moTemplate.PlotCycles Then
                For i As Integer = 1 To colCycles.Count - 1
                    If moTemplate.AllCycles OrElse colCycles(i).bHigh = colCycles(colCycles.Count - 1).bHigh Then TargetLine(colCycles(i - 1), colCycles(i), CYCLE_COLOR)
                Next
            End If
            If moTemplate.PlotCycleProjection Then DrawCycleProjection(colCycles)
            If moTemplate.PlotRuleOfEights Then
                Dim fLow As Single = colCycles.Min(Function(o) PivotPrice(o))
                Dim fHigh As Single = colCycles.Max(Function(o) PivotPrice(o))
                For nEighth As Integer = 0 To 8
                    TargetLevel(fLow + (fHigh - fLow) * nEighth / 8, EIGHTHS_COLOR, False)
                Next
            End If
        End If
        If moTemplate.TargetMode <> enuTargetMode.enuNone AndAlso goSecurity.AuthorizedDynamicTarget() Then DrawDynamicTarget()
    End Sub

    ''' <summary>
    ''' The pivots of the data: where the price turned from its highest high (or lowest low) since
    ''' the last pivot by the pivot sensitivity times the average true range; highs and lows take
    ''' turns.
    ''' </summary>
    Private Function Pivots() As List(Of TypePivot)
        Dim colPivots As New List(Of TypePivot)
        Dim afHigh() As Single = moDP.ArrHigh(), afLow() As Single = moDP.ArrLow()
        Dim afATR() As Single = Nothing
        If Not New VTIndi80.CIndicatorLib().indWildersVolatility(0, moDP.NumRec, afHigh, afLow, moDP.ArrClose(), moTemplate.ATRPeriods, afATR) Then Return colPivots
        Dim nHigh, nLow, nDirection As Integer
        For nRec As Integer = 1 To moDP.NumRec - 1
            Dim fTurn As Single = moTemplate.PivotSensitivity * afATR(nRec)
            If afHigh(nRec) > afHigh(nHigh) Then nHigh = nRec
            If afLow(nRec) < afLow(nLow) Then nLow = nRec
            If fTurn <= 0 Then Continue For
            If nDirection >= 0 AndAlso nHigh < nRec AndAlso afHigh(nHigh) - afLow(nRec) >= fTurn Then
                colPivots.Add(New TypePivot With {.nRec = nHigh, .bHigh = True})
                nDirection = -1
                nLow = nRec
            ElseIf nDirection <= 0 AndAlso nLow < nRec AndAlso afHigh(nRec) - afLow(nLow) >= fTurn Then
                colPivots.Add(New TypePivot With {.nRec = nLow, .bHigh = False})
                nDirection = 1
                nHigh = nRec
            End If
        Next
        Return colPivots
    End Function

    ''' <summary>
    ''' The pivots of the last cycles (pivot to pivot) as many as the template analyses.
    ''' </summary>
    Private Function AnalysedCycles() As List(Of TypePivot)
        Dim colPivots As List(Of TypePivot) = Pivots()
        Return colPivots.Skip(Math.Max(0, colPivots.Count - moTemplate.Cycles - 1)).ToList()
    End Function

    Private Function PivotPrice(ByVal tPivot As TypePivot) As Single
        Return CSng(IIf(tPivot.bHigh, moDP.High(tPivot.nRec), moDP.Low(tPivot.nRec)))
    End Function

    ''' <summary>
    ''' The average length (bars) and size (price) of the analysed cycles, all or the directional
    ''' ones (those in the direction of the last).
    ''' </summary>
    Private Sub AverageCycle(ByVal colCycles As List(Of TypePivot), ByRef fBars As Single, ByRef fSize As Single)
        Dim nCount As Integer
        fBars = 0 : fSize = 0
        For i As Integer = 1 To colCycles.Count - 1
            If Not moTemplate.AllCycles AndAlso colCycles(i).bHigh <> colCycles(colCycles.Count - 1).bHigh Then Continue For
            fBars += colCycles(i).nRec - colCycles(i - 1).nRec
            fSize += Math.Abs(PivotPrice(colCycles(i)) - PivotPrice(colCycles(i - 1)))
            nCount += 1
        Next
        fBars /= nCount
        fSize /= nCount
    End Sub

    ''' <summary>
    ''' The next cycle as the analysed ones go: from the last pivot, the other way, their average
    ''' length and size (dashed).
    ''' </summary>
    Private Sub DrawCycleProjection(ByVal colCycles As List(Of TypePivot))
        Dim fBars, fSize As Single
        AverageCycle(colCycles, fBars, fSize)
        Dim tLast As TypePivot = colCycles(colCycles.Count - 1)
        moPicture.LineStyle = enuLineStyle.enuLineStyleDash
        TargetLineAt(moDP.TBO(tLast.nRec), PivotPrice(tLast), moDP.TBO(tLast.nRec) + fBars * BarTBO(), PivotPrice(tLast) + CSng(IIf(tLast.bHigh, -fSize, fSize)), CYCLE_PROJECTION_COLOR)
        moPicture.LineStyle = enuLineStyle.eSolid
    End Sub

    ''' <summary>
    ''' The dynamic target from the last close, up (long, or automatic after a low) or down: each
    ''' target shown at its percent of the move of the target method (the average true range, the
    ''' last cycle or the average cycle), with its stop level at the stop loss ratio of its
    ''' distance, and the time projection where the next pivot is due.
    ''' </summary>
    Private Sub DrawDynamicTarget()
        moPicture.EnableBuffer(mlTargetsBuffer, True, 0)
        Dim colCycles As List(Of TypePivot) = AnalysedCycles()
        Dim nLast As Integer = moDP.NumRec - 1
        Dim fBars, fSize, fMove As Single
        If colCycles.Count >= 2 Then AverageCycle(colCycles, fBars, fSize)
        Select Case moTemplate.TargetMethod
            Case 1
                If colCycles.Count >= 2 Then fMove = Math.Abs(PivotPrice(colCycles(colCycles.Count - 1)) - PivotPrice(colCycles(colCycles.Count - 2)))
            Case 2
                fMove = fSize
            Case Else
                Dim afATR() As Single = Nothing
                If New VTIndi80.CIndicatorLib().indWildersVolatility(0, moDP.NumRec, moDP.ArrHigh(), moDP.ArrLow(), moDP.ArrClose(), moTemplate.ATRPeriods, afATR) Then fMove = afATR(nLast)
        End Select
        Dim nDirection As Integer = 1
        If moTemplate.TargetMode = enuTargetMode.enuShort OrElse (moTemplate.TargetMode = enuTargetMode.enuAuto AndAlso colCycles.Count > 0 AndAlso colCycles(colCycles.Count - 1).bHigh) Then nDirection = -1
        If moChevronFont IsNot Nothing Then moChevronFont.Dispose()
        moChevronFont = moTemplate.ChevronFont
        For nTarget As Integer = 1 To CChartTemplate.NUM_TARGETS
            If Not moTemplate.Target(nTarget) Then Continue For
            Dim fDistance As Single = fMove * moTemplate.TargetPercent(nTarget) / 100
            TargetLevel(moDP.Close(nLast) + nDirection * fDistance, TARGET_COLOR, True)
            If moTemplate.PlotWithStopLevels Then TargetLevel(moDP.Close(nLast) - nDirection * fDistance * moTemplate.LossNumerator / moTemplate.LossDenominator, STOP_LEVEL_COLOR, True)
        Next
        If moTemplate.ShowTimeProjection AndAlso colCycles.Count >= 2 Then
            Dim fLeft, fTop, fRight, fBottom, fDevX, fDevY As Single
            GetAreaCoordinates(enuChartArea.enuChartAreaPrice, fLeft, fTop, fRight, fBottom)
            ConvertCoordinates(enuChartArea.enuChartAreaPrice, True, moDP.TBO(colCycles(colCycles.Count - 1).nRec) + fBars * BarTBO(), 0, fDevX, fDevY)
            If fDevX >= fLeft And fDevX <= fRight Then moPicture.Line(enuBoxType.enuBoxLine, fDevX, fTop, fDevX, fBottom, TIME_PROJECTION_COLOR)
        End If
    End Sub

    ''' <summary>
    ''' The time of one bar (the last two bars apart).
    ''' </summary>
    Private Function BarTBO() As Single
        Return moDP.TBO(moDP.NumRec - 1) - moDP.TBO(moDP.NumRec - 2)
    End Function

    ''' <summary>
    ''' A level across the price area, with bLabel its price at the right in the chevron font.
    ''' </summary>
    Private Sub TargetLevel(ByVal fPrice As Single, ByVal lColor As Integer, ByVal bLabel As Boolean)
        Dim fLeft, fTop, fRight, fBottom, fDevX, fDevY As Single
        GetAreaCoordinates(enuChartArea.enuChartAreaPrice, fLeft, fTop, fRight, fBottom)
        ConvertCoordinates(enuChartArea.enuChartAreaPrice, True, 0, fPrice, fDevX, fDevY)
        If fDevY < Math.Min(fTop, fBottom) OrElse fDevY > Math.Max(fTop, fBottom) Then Exit Sub
        moPicture.Line(enuBoxType.enuBoxLine, fLeft, fDevY, fRight, fDevY, lColor)
        If bLabel Then
            Dim sText As String = CUtility.FormatPrice(fPrice)
            moPicture.Text(sText, fRight - moPicture.TextWidthEx(sText, moChevronFont) - 2, fDevY - moPicture.TextHeightEx(sText, moChevronFont), 0, 0, lColor, moChevronFont, enuTextFormat.enuTextFormatLeftTop)
        End If
    End Sub

    Private Sub TargetLine(ByVal tFrom As TypePivot, ByVal tTo As TypePivot, ByVal lColor As Integer)
        TargetLineAt(moDP.TBO(tFrom.nRec), PivotPrice(tFrom), moDP.TBO(tTo.nRec), PivotPrice(tTo), lColor)
    End Sub

    ''' <summary>
    ''' A line between two points (time, price) of the price area, cut at its right edge.
    ''' </summary>
    Private Sub TargetLineAt(ByVal fTBO1 As Single, ByVal fPrice1 As Single, ByVal fTBO2 As Single, ByVal fPrice2 As Single, ByVal lColor As Integer)
        Dim fLeft, fTop, fRight, fBottom, fX1, fY1, fX2, fY2 As Single
        GetAreaCoordinates(enuChartArea.enuChartAreaPrice, fLeft, fTop, fRight, fBottom)
        ConvertCoordinates(enuChartArea.enuChartAreaPrice, True, fTBO1, fPrice1, fX1, fY1)
        ConvertCoordinates(enuChartArea.enuChartAreaPrice, True, fTBO2, fPrice2, fX2, fY2)
        If fX1 > fRight OrElse fX2 < fLeft Then Exit Sub
        If fX2 > fRight Then
            fY2 = fY1 + (fY2 - fY1) * (fRight - fX1) / (fX2 - fX1)
            fX2 = fRight
        End If
        moPicture.Line(enuBoxType.enuBoxLine, fX1, fY1, fX2, fY2, lColor)
    End Sub

    ''' <summary>
    ''' The targets' buffer among the chart's buffers drawn.
    ''' </summary>
    Private Sub DrawTargetsBuffer()
        If moTargetsPicture Is moPicture AndAlso moPicture IsNot Nothing Then moPicture.DrawBuffer(mlTargetsBuffer)
    End Sub

End Class
