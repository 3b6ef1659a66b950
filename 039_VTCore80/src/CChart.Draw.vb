''' <summary>
''' The chart's drawing: the layout of its areas (SetChartScale, ConvertCoordinates), the frame,
''' title, scales and grid, the bars and volume, the test marks, the plots and graphs, and the
''' cross-hairs. Device areas are kept by their bottom edge and a negative height; user scales
''' run from their origin upward (prices, volume) and across by time bar ordinal (TBO).
''' </summary>
Partial Public Class CChart

    ' The part of a bar slot a bar or volume bar covers on each side of its TBO.
    Private Const BAR_HALF_WIDTH As Single = 0.35F

#Region "Areas and coordinates"

    ''' <summary>
    ''' Sets an area's device place (bUserScale False) or its user scale (True, with bLog for a log
    ''' price scale). A new place or scale drops the picture's scale made from the old one.
    ''' </summary>
    Private Sub SetChartScale(ByVal nArea As Integer, ByVal bUserScale As Boolean, ByVal bLog As Boolean, ByVal fX As Single, ByVal fY As Single, ByVal fWidth As Single, ByVal fHeight As Single)
        If nArea < 0 OrElse nArea >= matScales.Length Then Exit Sub
        With matScales(nArea)
            If bUserScale Then
                .tUserScale.fOriginX = fX
                .tUserScale.fOriginY = fY
                .tUserScale.fWidth = fWidth
                .tUserScale.fHeight = fHeight
                .bLogScale = bLog
            Else
                .tDevScale.fOriginX = fX
                .tDevScale.fOriginY = fY
                .tDevScale.fWidth = fWidth
                .tDevScale.fHeight = fHeight
            End If
            .bUsed = True
        End With
        If manAreaScales IsNot Nothing AndAlso manAreaScales(nArea) <> 0 AndAlso moPicture IsNot Nothing Then
            moPicture.DestroyScale(manAreaScales(nArea))
            manAreaScales(nArea) = 0
        End If
    End Sub

    ''' <summary>
    ''' Converts a point of an area between its user scale and the device (bToDevice True: user to
    ''' device).
    ''' </summary>
    Friend Sub ConvertCoordinates(ByVal nArea As enuChartArea, ByVal bToDevice As Boolean, ByVal fX As Single, ByVal fY As Single, ByRef fOutX As Single, ByRef fOutY As Single)
        CScaling.ConvertCoordinates(matScales(nArea), bToDevice, fX, fY, fOutX, fOutY)
    End Sub

    ''' <summary>
    ''' The device rectangle of an area.
    ''' </summary>
    Private Sub GetAreaCoordinates(ByVal nArea As enuChartArea, ByRef fLeft As Single, ByRef fTop As Single, ByRef fRight As Single, ByRef fBottom As Single)
        With matScales(nArea).tDevScale
            fLeft = Math.Min(.fOriginX, .fOriginX + .fWidth)
            fRight = Math.Max(.fOriginX, .fOriginX + .fWidth)
            fTop = Math.Min(.fOriginY, .fOriginY + .fHeight)
            fBottom = Math.Max(.fOriginY, .fOriginY + .fHeight)
        End With
    End Sub

    ''' <summary>
    ''' Turns a device area kept by its bottom edge into one kept by its top edge, as the graphs
    ''' draw in it.
    ''' </summary>
    Private Sub MakeScreenScale(ByRef tDevScale As tScale)
        If tDevScale.fHeight < 0 Then
            tDevScale.fOriginY = tDevScale.fOriginY + tDevScale.fHeight
            tDevScale.fHeight = -tDevScale.fHeight
        End If
        If tDevScale.fWidth < 0 Then
            tDevScale.fOriginX = tDevScale.fOriginX + tDevScale.fWidth
            tDevScale.fWidth = -tDevScale.fWidth
        End If
    End Sub

    Private Function IsValidGraph(ByVal oGraph As IOTGraph) As Boolean
        Return oGraph IsNot Nothing AndAlso oGraph.GraphScale >= 0 AndAlso oGraph.GraphScale < matScales.Length
    End Function

    ''' <summary>
    ''' The width of one bar slot in pixels.
    ''' </summary>
    Private Function CalculateBarWidth() As Single
        With matScales(enuChartArea.enuChartAreaPrice)
            If .tUserScale.fWidth = 0 Then Return 0
            Return Math.Abs(.tDevScale.fWidth / .tUserScale.fWidth)
        End With
    End Function

    ''' <summary>
    ''' The custom margin of the template (pixels left empty right of the last bar) in bars, with
    ''' its horizontal projection (bars) while the target mode is not None, as the distance the
    ''' right edge lies past the right date (so it is negative).
    ''' </summary>
    Private Function DateOffsetPixelToTBO() As Integer
        Dim fWidth As Single = Math.Abs(matScales(enuChartArea.enuChartAreaZMin).tDevScale.fWidth)
        If moTemplate Is Nothing OrElse fWidth <= 0 OrElse mlNumRec <= 0 Then Return 0
        Return -CInt(moTemplate.DateScaleOffset * mlNumRec / fWidth) - CInt(IIf(moTemplate.TargetMode <> enuTargetMode.enuNone, moTemplate.HorizontalProjection, 0))
    End Function

    ''' <summary>
    ''' The bars of the higher time frame behind multi time frame candles (nMultiTimeframe times
    ''' the chart's compression); Nothing while they are off.
    ''' </summary>
    Private Function GetMultiTimeframeDP(ByVal oDP As COTDPBase, ByVal bLoaded As Boolean, ByVal nMultiTimeframe As Integer) As COTDPBase
        If nMultiTimeframe <= 1 OrElse moRTData Is Nothing OrElse oDP Is Nothing Then Return Nothing
        Return TryCast(moRTData.DPObject(oDP.Periodicity, CShort(oDP.Compression * nMultiTimeframe)), COTDPBase)
    End Function

    ''' <summary>
    ''' The highest of the values of the records whose TBO lies from lTBOLeft to lTBORight.
    ''' </summary>
    Private Function Max(ByVal lTBOLeft As Integer, ByVal lTBORight As Integer, ByVal lNumRec As Integer, ByRef afValues() As Single) As Single
        Dim fMax As Single = Single.MinValue
        For nRec As Integer = 0 To Math.Min(lNumRec, afValues.Length) - 1
            If moDP.TBO(nRec) >= lTBOLeft AndAlso moDP.TBO(nRec) <= lTBORight Then fMax = Math.Max(fMax, afValues(nRec))
        Next
        Return CSng(IIf(fMax = Single.MinValue, 0, fMax))
    End Function

    ''' <summary>
    ''' The lowest of the values of the records whose TBO lies from lTBOLeft to lTBORight.
    ''' </summary>
    Private Function Min(ByVal lTBOLeft As Integer, ByVal lTBORight As Integer, ByVal lNumRec As Integer, ByRef afValues() As Single) As Single
        Dim fMin As Single = Single.MaxValue
        For nRec As Integer = 0 To Math.Min(lNumRec, afValues.Length) - 1
            If moDP.TBO(nRec) >= lTBOLeft AndAlso moDP.TBO(nRec) <= lTBORight Then fMin = Math.Min(fMin, afValues(nRec))
        Next
        Return CSng(IIf(fMin = Single.MaxValue, 0, fMin))
    End Function

#End Region

#Region "Frame, title and buttons"

    ''' <summary>
    ''' The back buffer: the background, the frames of the areas and the lines between them.
    ''' </summary>
    Private Sub DrawDividers(ByVal fX As Single, ByVal fY As Single, ByVal fWidth As Single, ByVal fHeight As Single, ByVal lTBORightDate As Integer, ByVal lNumRec As Integer, ByVal bFrameOnly As Boolean, ByRef alTBO() As Integer)
        Dim fLeft, fTop, fRight, fBottom As Single

        moPicture.Line(enuBoxType.enuBoxSolidBox, fX, fY, fX + fWidth, fY + fHeight, mlColorBackground)

        ' The title row.
        If mbTitlebarVisible Then
            GetAreaCoordinates(enuChartArea.enuChartAreaTitle, fLeft, fTop, fRight, fBottom)
            moPicture.Line(enuBoxType.enuBoxSolidBox, fLeft, fTop, fRight, fBottom, mlColorRTStatsBackground)
            moPicture.Line(enuBoxType.enuBoxLine, fLeft, fBottom, fRight, fBottom, mlColorDivider)
        End If

        ' Price, volume and the full plot panes each get a frame.
        For Each nArea As enuChartArea In New enuChartArea() {enuChartArea.enuChartAreaPrice, enuChartArea.enuChartAreaVolume}
            If nArea = enuChartArea.enuChartAreaVolume AndAlso Not (mbVolumeVisible And mbShowVolumeData) Then Continue For
            GetAreaCoordinates(nArea, fLeft, fTop, fRight, fBottom)
            If fBottom > fTop Then moPicture.Line(enuBoxType.enuBoxBox, fLeft, fTop, fRight, fBottom, mlColorDivider)
        Next
        For i As Integer = enuChartArea.enuChartAreaFullPlot1 To enuChartArea.enuChartAreaFullPlot16
            If matPlotInfo(i).bVisible Then
                GetAreaCoordinates(CType(i, enuChartArea), fLeft, fTop, fRight, fBottom)
                If fBottom > fTop Then moPicture.Line(enuBoxType.enuBoxBox, fLeft, fTop, fRight, fBottom, mlColorDivider)
            End If
        Next

        ' The scale column.
        GetAreaCoordinates(enuChartArea.enuChartAreaPriceScale, fLeft, fTop, fRight, fBottom)
        moPicture.Line(enuBoxType.enuBoxLine, CSng(IIf(mbScaleAtLeft, fRight, fLeft)), fY, CSng(IIf(mbScaleAtLeft, fRight, fLeft)), fY + fHeight, mlColorDivider)
    End Sub

    ''' <summary>
    ''' The title: symbol, time frame and name. Returns its height (measuring only when bDraw is
    ''' False).
    ''' </summary>
    Private Function DrawTitle(ByVal bDraw As Boolean) As Single
        Dim sTitle As String = TitleText()
        Dim fHeight As Single = moPicture.TextHeight(sTitle) + 2 * mfOnePixelSizeY
        If bDraw AndAlso mbTitlebarVisible Then
            Dim fLeft, fTop, fRight, fBottom As Single
            GetAreaCoordinates(enuChartArea.enuChartAreaTitlePure, fLeft, fTop, fRight, fBottom)
            moPicture.Text(sTitle, fLeft + 4 * mfOnePixelSizeX, fTop + mfOnePixelSizeY, 0, 0, mlColorTitle, moFont, enuTextFormat.enuTextFormatLeftTop)
        End If
        Return fHeight
    End Function

    ''' <summary>
    ''' Symbol, time frame and name of the chart's data ("No Data" without).
    ''' </summary>
    Public Function TitleText() As String
        If moDP Is Nothing Then Return TL("No Data")
        Dim sTitle As String = moDP.Symbol & " - " & CPeriod.GetDescription(moDP.Periodicity, moDP.Compression, CPeriod.enuCPeriodDescription.enuNiceCaseTL)
        If moRTData IsNot Nothing AndAlso Not String.IsNullOrEmpty(moRTData.Name) Then sTitle &= " - " & moRTData.Name
        Return sTitle
    End Function

    ''' <summary>
    ''' The window buttons in the title row: minimize, restore or maximize, and close.
    ''' </summary>
    Private Sub DrawControls()
        If Not mbTitlebarVisible Then Exit Sub
        Dim fLeft, fTop, fRight, fBottom As Single
        For Each nArea As enuChartArea In New enuChartArea() {enuChartArea.enuChartAreaControlsMinimize, enuChartArea.enuChartAreaControlsRestore, enuChartArea.enuChartAreaControlsMaximize, enuChartArea.enuChartAreaControlsClose}
            GetAreaCoordinates(nArea, fLeft, fTop, fRight, fBottom)
            If fRight - fLeft <= 2 Then Continue For
            moPicture.Line(enuBoxType.enuBoxBox, fLeft, fTop + 2, fRight, fBottom - 2, mlColorDivider)
            Select Case nArea
                Case enuChartArea.enuChartAreaControlsMinimize
                    moPicture.Line(enuBoxType.enuBoxLine, fLeft + 3, fBottom - 5, fRight - 3, fBottom - 5, mlColorText)
                Case enuChartArea.enuChartAreaControlsMaximize, enuChartArea.enuChartAreaControlsRestore
                    moPicture.Line(enuBoxType.enuBoxBox, fLeft + 3, fTop + 5, fRight - 3, fBottom - 5, mlColorText)
                Case enuChartArea.enuChartAreaControlsClose
                    moPicture.Line(enuBoxType.enuBoxLine, fLeft + 3, fTop + 5, fRight - 3, fBottom - 5, mlColorText)
                    moPicture.Line(enuBoxType.enuBoxLine, fLeft + 3, fBottom - 5, fRight - 3, fTop + 5, mlColorText)
            End Select
        Next
    End Sub

    ''' <summary>
    ''' Draws a text at a user point of an area: moved by fOffsetX pixels, or right-aligned or
    ''' centred on the point.
    ''' </summary>
    Private Sub RenderText(ByVal nArea As enuChartArea, ByVal sText As String, ByVal fX As Single, ByVal fY As Single, ByVal lColor As Integer, ByVal fOffsetX As Single, ByVal nJustify As enuHorizontalJustifyConstants, ByVal nFormat As enuTextFormat)
        Dim fDevX, fDevY As Single
        ConvertCoordinates(nArea, True, fX, fY, fDevX, fDevY)
        Select Case nJustify
            Case enuHorizontalJustifyConstants.enuHorizontal_Justify_Right
                fDevX -= moPicture.TextWidth(sText)
            Case enuHorizontalJustifyConstants.enuHorizontal_Justify_Center
                fDevX -= moPicture.TextWidth(sText) / 2
        End Select
        ' A text kept by its bottom (or centre) is lifted by its height (or half of it).
        If (nFormat And enuTextFormat.enuTextFormatBottom) = enuTextFormat.enuTextFormatBottom Then
            fDevY -= moPicture.TextHeight(sText)
        ElseIf (nFormat And enuTextFormat.enuTextFormatVCenter) = enuTextFormat.enuTextFormatVCenter Then
            fDevY -= moPicture.TextHeight(sText) / 2
        End If
        moPicture.Text(sText, fDevX + fOffsetX, fDevY, 0, 0, lColor, moFont, enuTextFormat.enuTextFormatLeftTop)
    End Sub

#End Region

#Region "Scales and grid"

    ''' <summary>
    ''' A step between scale labels: 1, 2 or 5 times a power of ten, so that about fRange / fStep
    ''' labels fit in nMaxLabels.
    ''' </summary>
    Friend Shared Function ScaleStep(ByVal fRange As Double, ByVal nMaxLabels As Integer) As Double
        If fRange <= 0 OrElse nMaxLabels < 1 Then Return 1
        Dim dRaw As Double = fRange / nMaxLabels
        Dim dPower As Double = Math.Pow(10, Math.Floor(Math.Log10(dRaw)))
        For Each dFactor As Double In New Double() {1, 2, 5, 10}
            If dFactor * dPower >= dRaw Then Return dFactor * dPower
        Next
        Return 10 * dPower
    End Function

    ''' <summary>
    ''' The price scale: labels at round prices with ticks (and the grid when it shows), or with
    ''' bLastPriceOnly the box with the last price. Returns the width the labels need; with bDraw
    ''' False it only measures.
    ''' </summary>
    Private Function DrawPriceScale(ByVal bDraw As Boolean, ByVal bLastPriceOnly As Boolean, ByVal fHeight As Single, ByVal fMin As Single, ByVal fMax As Single, ByVal fClose As Single, ByVal bChartIsCurrent As Boolean) As Integer
        Dim fTextHeight As Single = moPicture.TextHeight("0")
        Dim nMaxLabels As Integer = Math.Max(2, CInt(Math.Abs(fHeight) / Math.Max(1, fTextHeight * 2.5)))
        Dim dStep As Double = ScaleStep(fMax - fMin, nMaxLabels)
        Dim fWidest As Single = moPicture.TextWidth(CUtility.FormatPrice(fClose))
        Dim fLeft, fTop, fRight, fBottom As Single
        Dim fDevX, fDevY As Single

        For dValue As Double = Math.Ceiling(fMin / dStep) * dStep To fMax Step dStep
            fWidest = Math.Max(fWidest, moPicture.TextWidth(CUtility.FormatPrice(CSng(dValue))))
        Next
        If Not bDraw Then Return CInt(fWidest + 12 * mfOnePixelSizeX)

        GetAreaCoordinates(enuChartArea.enuChartAreaPriceScale, fLeft, fTop, fRight, fBottom)
        If bLastPriceOnly Then
            moPicture.ClearBuffer(mlPriceScaleBuffer2)
            moPicture.EnableBuffer(mlPriceScaleBuffer2, True, 0)
            If fClose < fMin Or fClose > fMax Then Return CInt(fWidest)
            ConvertCoordinates(enuChartArea.enuChartAreaPriceScale, True, 0, fClose, fDevX, fDevY)
            Dim lColor As Integer = CInt(IIf(bChartIsCurrent, mlColorPriceUpBar, mlColorDivider))
            moPicture.Line(enuBoxType.enuBoxSolidBox, fLeft + 2, fDevY - fTextHeight / 2, fRight - 1, fDevY + fTextHeight / 2, lColor)
            moPicture.Text(CUtility.FormatPrice(fClose), fLeft + 5 * mfOnePixelSizeX, fDevY - fTextHeight / 2, 0, 0, mlColorBackground, moFont, enuTextFormat.enuTextFormatLeftTop)
            Return CInt(fWidest)
        End If

        moPicture.ClearBuffer(mlPriceScaleBuffer)
        moPicture.ClearBuffer(mlPriceGridBuffer)
        For dValue As Double = Math.Ceiling(fMin / dStep) * dStep To fMax Step dStep
            ConvertCoordinates(enuChartArea.enuChartAreaPriceScale, True, 0, CSng(dValue), fDevX, fDevY)
            If fDevY < fTop Or fDevY > fBottom Then Continue For
            moPicture.EnableBuffer(mlPriceScaleBuffer, True, 0)
            moPicture.Line(enuBoxType.enuBoxLine, CSng(IIf(mbScaleAtLeft, fRight - 4, fLeft)), fDevY, CSng(IIf(mbScaleAtLeft, fRight, fLeft + 4)), fDevY, mlColorText)
            moPicture.Text(CUtility.FormatPrice(CSng(dValue)), fLeft + 6 * mfOnePixelSizeX, fDevY - fTextHeight / 2, 0, 0, mlColorText, moFont, enuTextFormat.enuTextFormatLeftTop)
            If mbDisplayGrid Then
                Dim fPLeft, fPTop, fPRight, fPBottom As Single
                GetAreaCoordinates(enuChartArea.enuChartAreaPrice, fPLeft, fPTop, fPRight, fPBottom)
                moPicture.EnableBuffer(mlPriceGridBuffer, True, 0)
                moPicture.Line(enuBoxType.enuBoxLine, fPLeft + 1, fDevY, fPRight - 1, fDevY, mlColorGrid)
            End If
        Next
        Return CInt(fWidest)
    End Function

    ''' <summary>
    ''' The volume scale: labels at the top volume and its half. Returns the width they need.
    ''' </summary>
    Private Function DrawVolumeScale(ByVal bDraw As Boolean, ByVal fMaxVolume As Single) As Single
        Dim sMaxLabel As String = CUtility.FormatVolume(fMaxVolume)
        Dim fWidth As Single = moPicture.TextWidth(sMaxLabel) + 12 * mfOnePixelSizeX
        If Not bDraw OrElse Not (mbVolumeVisible And mbShowVolumeData) Then Return fWidth

        Dim fLeft, fTop, fRight, fBottom, fDevX, fDevY As Single
        Dim fTextHeight As Single = moPicture.TextHeight(sMaxLabel)
        GetAreaCoordinates(enuChartArea.enuChartAreaVolumeScale, fLeft, fTop, fRight, fBottom)
        If fBottom - fTop < fTextHeight Then Return fWidth
        moPicture.EnableBuffer(mlPriceScaleBuffer, True, 0)
        For Each fValue As Single In New Single() {fMaxVolume, fMaxVolume / 2}
            ConvertCoordinates(enuChartArea.enuChartAreaVolumeScale, True, 0, fValue, fDevX, fDevY)
            moPicture.Text(CUtility.FormatVolume(fValue), fLeft + 6 * mfOnePixelSizeX, Math.Max(fTop, fDevY - fTextHeight / 2), 0, 0, mlColorText, moFont, enuTextFormat.enuTextFormatLeftTop)
        Next
        Return fWidth
    End Function

    ''' <summary>
    ''' The date scale: the lower row labels bars (and draws the grid's vertical lines), the upper
    ''' row marks where a new month (intraday: a new day) begins. Returns the height of both rows.
    ''' </summary>
    Private Function DrawDateScale(ByVal lStartTBO As Integer, ByVal lEndTBO As Integer, ByVal bDraw As Boolean, ByVal bUpperRow As Boolean, ByVal fWidth As Single) As Single
        Dim fTextHeight As Single = moPicture.TextHeight("0")
        Dim fRowsHeight As Single = 2 * fTextHeight + 4 * mfOnePixelSizeY
        If Not bDraw OrElse moDP Is Nothing OrElse moDP.NumRec = 0 Then Return fRowsHeight

        Dim fLeft, fTop, fRight, fBottom, fDevX, fDevY As Single
        Dim bIntraday As Boolean = moDP.Period.Intraday
        Dim nFirst As Integer = moDP.FindRecordByTBO(lStartTBO)
        If nFirst < 0 Then nFirst = 0
        Dim fLastLabelRight As Single = Single.MinValue
        Dim dPrevious As Date = Date.MinValue

        GetAreaCoordinates(enuChartArea.enuChartAreaDates, fLeft, fTop, fRight, fBottom)
        moPicture.EnableBuffer(mlBackBuffer, True, 0)
        For nRec As Integer = nFirst To moDP.NumRec - 1
            Dim lTBO As Integer = moDP.TBO(nRec)
            If lTBO < lStartTBO Then Continue For
            If lTBO > lEndTBO Then Exit For
            Dim dDate As Date = moDP.Date(nRec)
            ConvertCoordinates(enuChartArea.enuChartAreaDates, True, lTBO, 0, fDevX, fDevY)
            If bUpperRow Then
                ' A new month, or a new day in an intraday chart.
                Dim bNew As Boolean = (dPrevious <> Date.MinValue) AndAlso CBool(IIf(bIntraday, dDate.Date <> dPrevious.Date, dDate.Month <> dPrevious.Month))
                If bNew Then
                    Dim sLabel As String = CStr(IIf(bIntraday, Format(dDate, "MMM dd"), Format(dDate, "MMM yyyy")))
                    If fDevX > fLastLabelRight Then
                        moPicture.Text(sLabel, fDevX, fTop + mfOnePixelSizeY, 0, 0, mlColorText, moFont, enuTextFormat.enuTextFormatLeftTop)
                        fLastLabelRight = fDevX + moPicture.TextWidth(sLabel) + 4 * mfOnePixelSizeX
                    End If
                End If
            Else
                Dim sLabel As String = CStr(IIf(bIntraday, Format(dDate, "HH:mm"), Format(dDate, "dd")))
                Dim fLabelWidth As Single = moPicture.TextWidth(sLabel)
                If fDevX - fLabelWidth / 2 > fLastLabelRight + 6 * mfOnePixelSizeX AndAlso fDevX + fLabelWidth / 2 < fRight Then
                    moPicture.EnableBuffer(mlBackBuffer, True, 0)
                    moPicture.Text(sLabel, fDevX - fLabelWidth / 2, fTop + fTextHeight + 2 * mfOnePixelSizeY, 0, 0, mlColorText, moFont, enuTextFormat.enuTextFormatLeftTop)
                    fLastLabelRight = fDevX + fLabelWidth / 2
                    If mbDisplayGrid Then
                        Dim fPLeft, fPTop, fPRight, fPBottom As Single
                        GetAreaCoordinates(enuChartArea.enuChartAreaPrice, fPLeft, fPTop, fPRight, fPBottom)
                        moPicture.EnableBuffer(mlPriceGridBuffer, True, 0)
                        moPicture.Line(enuBoxType.enuBoxLine, fDevX, fPTop + 1, fDevX, fPBottom - 1, mlColorGrid)
                    End If
                End If
            End If
            dPrevious = dDate
        Next
        moPicture.EnableBuffer(mlBackBuffer, True, 0)
        Return fRowsHeight
    End Function

#End Region

#Region "Bars and volume"

    ''' <summary>
    ''' The bars in the bar buffer (all records, with the running counts of vertices, lines and
    ''' arcs before each record so a range of records can be drawn), or with bLastBar only the bar
    ''' at the right edge in the last bar buffer. Bars are OHLC bars, candles, or a line of closes.
    ''' </summary>
    Private Sub DrawBars(ByVal lTBORightDate As Integer, ByVal lNumRec As Integer, ByVal bLastBar As Boolean, ByVal bAPI As Boolean, ByRef anNumVertices() As Integer, ByRef anNumLines() As Integer, ByRef anNumArcs() As Integer, ByRef afOpen() As Single, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByRef afVolume() As Single, ByRef afOpenInt() As Single, ByRef adDate() As Date, ByRef alTBO() As Integer, ByVal fBarWidth As Single, ByVal oMultiTimeframeDP As COTDPBase)
        If bLastBar Then
            moPicture.ClearBuffer(mlBarBuffer2)
            moPicture.EnableBuffer(mlBarBuffer2, True, mlBarScale)
            Dim nRec As Integer = moDP.FindRecordByTBO(lTBORightDate)
            If nRec >= 0 And nRec < lNumRec Then DrawBar(nRec, afOpen, afHigh, afLow, afClose, alTBO)
            Exit Sub
        End If

        moPicture.EnableBuffer(mlBarBuffer, True, mlBarScale)
        ApplyColorChart()
        Dim nLines As Integer
        For nRec As Integer = 0 To lNumRec - 1
            anNumLines(nRec) = nLines
            anNumVertices(nRec) = 2 * nLines
            anNumArcs(nRec) = 0
            nLines += DrawBar(nRec, afOpen, afHigh, afLow, afClose, alTBO)
        Next
        anNumLines(lNumRec) = nLines
        anNumVertices(lNumRec) = 2 * nLines
        anNumArcs(lNumRec) = 0
        mfLastBarWidth = fBarWidth
    End Sub

    ''' <summary>
    ''' One bar in the active buffer; returns the number of lines it took.
    ''' </summary>
    Private Function DrawBar(ByVal nRec As Integer, ByRef afOpen() As Single, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByRef alTBO() As Integer) As Integer
        Dim fX As Single = alTBO(nRec)
        Dim bUp As Boolean = afClose(nRec) >= afOpen(nRec)
        Select Case mnChartType
            Case enuChartType.eCandleStick
                moPicture.Line(enuBoxType.enuBoxLine, fX, afLow(nRec), fX, afHigh(nRec), CInt(IIf(bUp, mlColorBarEdgeUp, mlColorBarEdgeDown)))
                moPicture.Line(enuBoxType.enuBoxSolidBox, fX - BAR_HALF_WIDTH, afOpen(nRec), fX + BAR_HALF_WIDTH, afClose(nRec), RuleColor(manRuleBarColors, nRec, CInt(IIf(bUp, mlColorPriceUpBar, mlColorPriceDownBar))))
                moPicture.Line(enuBoxType.enuBoxBox, fX - BAR_HALF_WIDTH, afOpen(nRec), fX + BAR_HALF_WIDTH, afClose(nRec), CInt(IIf(bUp, mlColorBarEdgeUp, mlColorBarEdgeDown)))
                Return 3
            Case enuChartType.ePoint_End
                If nRec = 0 Then Return 0
                moPicture.Line(enuBoxType.enuBoxLine, alTBO(nRec - 1), afClose(nRec - 1), fX, afClose(nRec), mlColorPriceUpBar)
                Return 1
            Case Else
                Dim lColor As Integer = RuleColor(manRuleBarColors, nRec, CInt(IIf(bUp, mlColorPriceUpBar, mlColorPriceDownBar)))
                moPicture.Line(enuBoxType.enuBoxLine, fX, afLow(nRec), fX, afHigh(nRec), lColor)
                moPicture.Line(enuBoxType.enuBoxLine, fX - BAR_HALF_WIDTH, afOpen(nRec), fX, afOpen(nRec), lColor)
                moPicture.Line(enuBoxType.enuBoxLine, fX, afClose(nRec), fX + BAR_HALF_WIDTH, afClose(nRec), lColor)
                Return 3
        End Select
    End Function

    ''' <summary>
    ''' The volume: one filled bar a record in the volume buffer (so record n is line n), or with
    ''' bLastBar only the record at the right edge in the last volume buffer.
    ''' </summary>
    Private Sub DrawVolume(ByVal lTBORightDate As Integer, ByVal lNumRec As Integer, ByVal bLastBar As Boolean, ByRef alTBO() As Integer, ByRef afVolume() As Single, ByRef afOpen() As Single, ByRef afClose() As Single)
        If bLastBar Then
            moPicture.ClearBuffer(mlVolumeBuffer2)
            If Not (mbVolumeVisible And mbShowVolumeData) Then Exit Sub
            moPicture.EnableBuffer(mlVolumeBuffer2, True, mlVolumeScale)
            Dim nRec As Integer = moDP.FindRecordByTBO(lTBORightDate)
            If nRec >= 0 And nRec < lNumRec Then DrawVolumeBar(nRec, alTBO, afVolume, afOpen, afClose)
            Exit Sub
        End If
        moPicture.EnableBuffer(mlVolumeBuffer, True, mlVolumeScale)
        For nRec As Integer = 0 To lNumRec - 1
            DrawVolumeBar(nRec, alTBO, afVolume, afOpen, afClose)
        Next
    End Sub

    Private Sub DrawVolumeBar(ByVal nRec As Integer, ByRef alTBO() As Integer, ByRef afVolume() As Single, ByRef afOpen() As Single, ByRef afClose() As Single)
        Dim lColor As Integer = RuleColor(manRuleVolumeColors, nRec, CInt(IIf(afClose(nRec) >= afOpen(nRec), mlColorVolumeUp, mlColorVolumeDown)))
        moPicture.Line(enuBoxType.enuBoxSolidBox, alTBO(nRec) - BAR_HALF_WIDTH, 0, alTBO(nRec) + BAR_HALF_WIDTH, afVolume(nRec), lColor)
    End Sub

#End Region

#Region "Marks, signals and overlays"

    ''' <summary>
    ''' Dashed lines across the price area at the first and last bar of a test period.
    ''' </summary>
    Private Sub DrawTestIntervalMarks(ByVal dStart As Date, ByVal dEnd As Date, ByVal lTBORightDate As Integer, ByRef alTBO() As Integer, ByVal fBarWidth As Single)
        If moDP Is Nothing OrElse dStart = Date.MinValue Then Exit Sub
        Dim fLeft, fTop, fRight, fBottom, fDevX, fDevY As Single
        GetAreaCoordinates(enuChartArea.enuChartAreaPrice, fLeft, fTop, fRight, fBottom)
        moPicture.LineStyle = enuLineStyle.enuLineStyleDash
        For Each dDate As Date In New Date() {dStart, dEnd}
            If dDate = Date.MinValue Then Continue For
            Dim nRec As Integer = moDP.FindRecordByDate(dDate)
            If nRec < 0 Then Continue For
            ConvertCoordinates(enuChartArea.enuChartAreaPrice, True, moDP.TBO(nRec), 0, fDevX, fDevY)
            If fDevX >= fLeft And fDevX <= fRight Then moPicture.Line(enuBoxType.enuBoxLine, fDevX, fTop, fDevX, fBottom, mlColorBTMarks)
        Next
        moPicture.LineStyle = enuLineStyle.eSolid
    End Sub

    ''' <summary>
    ''' The Fibonacci columns: for each term that the pattern manager shows, its retracement levels
    ''' of the bars on screen.
    ''' </summary>
    Private Sub DrawFibonacciLevels()
        moPicture.ClearBuffer(mlFibonacciBuffer)
        If moDP Is Nothing OrElse moDP.NumRec = 0 Then Exit Sub
        Dim fHigh As Single = mfClosingPrice
        Dim fLow As Single = mfLowPrice
        Dim nFirst As Integer = Math.Max(0, moDP.FindRecordByTBO(mlTBOLeftDate))
        Dim nLast As Integer = moDP.FindRecordByTBO(mlTBORightDate)
        If nLast < 0 Then nLast = moDP.NumRec - 1
        fHigh = Single.MinValue : fLow = Single.MaxValue
        For nRec As Integer = nFirst To nLast
            fHigh = Math.Max(fHigh, moDP.High(nRec))
            fLow = Math.Min(fLow, moDP.Low(nRec))
        Next
        For Each nTerm As enuTerm In New enuTerm() {enuTerm.enuTermShort, enuTerm.enuTermMedium, enuTerm.enuTermLong}
            If Not goPatternMgr.FibonacciEnabled(nTerm) Then Continue For
            Dim nArea As enuChartArea = CType(IIf(nTerm = enuTerm.enuTermShort, enuChartArea.enuChartAreaFibST, IIf(nTerm = enuTerm.enuTermMedium, enuChartArea.enuChartAreaFibMT, enuChartArea.enuChartAreaFibLT)), enuChartArea)
            Dim fLeft, fTop, fRight, fBottom, fDevX, fDevY As Single
            GetAreaCoordinates(nArea, fLeft, fTop, fRight, fBottom)
            moPicture.EnableBuffer(mlFibonacciBuffer, True, 0)
            For Each fRatio As Single In New Single() {0, 0.236F, 0.382F, 0.5F, 0.618F, 1}
                ConvertCoordinates(nArea, True, 0, fLow + (fHigh - fLow) * fRatio, fDevX, fDevY)
                moPicture.Line(enuBoxType.enuBoxLine, fLeft, fDevY, fRight, fDevY, mlColorDivider)
            Next
        Next
    End Sub

    ''' <summary>
    ''' The trade scope: bands of the price area coloured low, middle and high around the last
    ''' close, each band the given percent of the close wide. Off, it only clears its buffer.
    ''' </summary>
    Private Sub DrawTradeScope(ByVal bTradeScope As Boolean, ByVal bSymbolTradeScope As Boolean, ByVal lLowColor As Integer, ByVal lMiddleColor As Integer, ByVal lHighColor As Integer, ByVal fLowValue As Single, ByVal fMiddleValue As Single, ByVal fHighValue As Single)
        moPicture.ClearBuffer(mlTradeScopeBuffer)
        If Not (bTradeScope Or bSymbolTradeScope) OrElse moDP Is Nothing OrElse moDP.NumRec = 0 Then Exit Sub
        Dim fClose As Single = moDP.Close(moDP.NumRec - 1)
        Dim fLeft, fTop, fRight, fBottom, fDevX, fDevY1, fDevY2 As Single
        GetAreaCoordinates(enuChartArea.enuChartAreaPrice, fLeft, fTop, fRight, fBottom)
        moPicture.EnableBuffer(mlTradeScopeBuffer, True, 0)
        Dim afEdge() As Single = {fClose * (1 - (fLowValue + fMiddleValue / 2) / 100), fClose * (1 - fMiddleValue / 200), fClose * (1 + fMiddleValue / 200), fClose * (1 + (fHighValue + fMiddleValue / 2) / 100)}
        Dim alColor() As Integer = {lLowColor, lMiddleColor, lHighColor}
        For i As Integer = 0 To 2
            ConvertCoordinates(enuChartArea.enuChartAreaPrice, True, 0, afEdge(i), fDevX, fDevY1)
            ConvertCoordinates(enuChartArea.enuChartAreaPrice, True, 0, afEdge(i + 1), fDevX, fDevY2)
            moPicture.Line(enuBoxType.enuBoxSolidBox, fLeft + 1, Math.Max(fTop, Math.Min(fDevY1, fDevY2)), fRight - 1, Math.Min(fBottom, Math.Max(fDevY1, fDevY2)), alColor(i))
        Next
    End Sub

    ''' <summary>
    ''' The signals of the chart's analysis under the bars: the current signal at the last bar and
    ''' the previous one at the bar before it, with the running counts a range of records draws.
    ''' </summary>
    Private Sub DrawSID(ByVal lTBORightDate As Integer, ByVal lNumRec As Integer)
        moPicture.ClearBuffer(mlSignalsBuffer)
        malSignalVertices = Nothing
        malSignalLines = Nothing
        If Not mbSignalsVisible OrElse moAnalyze Is Nothing OrElse lNumRec = 0 Then Exit Sub

        Dim lSignalCurrent, lBarsInTrade, lSignalPreviousBar, nSignalCurrentUnMasked, nSignalPreviousUnMasked As Integer
        Dim nCurrentAdv, nPreviousAdv As Short
        Dim sStrategy As String = String.Empty
        Dim nEnumCurrent, nEnumPrevious As enuSignals
        moAnalyze.GetSignalInfo(mnPeriodicity, mnCompression, lSignalCurrent, nCurrentAdv, lBarsInTrade, lSignalPreviousBar, nPreviousAdv, nSignalCurrentUnMasked, nSignalPreviousUnMasked, sStrategy, nEnumCurrent, nEnumPrevious)

        ReDim malSignalVertices(lNumRec + 1)
        ReDim malSignalLines(lNumRec + 1)
        moPicture.EnableBuffer(mlSignalsBuffer, True, mlSignalsScale)
        Dim nLines, nVertices As Integer
        For nRec As Integer = 0 To lNumRec - 1
            malSignalLines(nRec) = nLines
            malSignalVertices(nRec) = nVertices
            Dim lSig As Integer = 0
            If nRec = lNumRec - 1 Then lSig = nSignalCurrentUnMasked
            If nRec = lNumRec - 2 Then lSig = nSignalPreviousUnMasked
            If lSig <> 0 Then
                Dim fX As Single = moDP.TBO(nRec)
                Dim fY As Single = 0
                Dim nAddLines, nAddVertices As Integer
                DrawSig(lSig, True, fX, fY, mbShowEntryDelays, nAddLines, nAddVertices)
                nLines += nAddLines
                nVertices += nAddVertices
            End If
        Next
        malSignalLines(lNumRec) = nLines
        malSignalVertices(lNumRec) = nVertices
        malSignalLines(lNumRec + 1) = nLines
        malSignalVertices(lNumRec + 1) = nVertices
    End Sub

    ''' <summary>
    ''' The pending type of a signal: +1 for a pending long, -1 for a pending short, else none.
    ''' </summary>
    Private Function GetThePendingSignalType(ByVal lSig As Integer) As Integer
        If (lSig And enuSignals.enuSignalsPendingLong) <> 0 Then Return 1
        If (lSig And enuSignals.enuSignalsPendingShort) <> 0 Then Return -1
        Return PENDING_SIGNAL_TYPE_NULL
    End Function

    ''' <summary>
    ''' The history bar of a playback: a line across price and volume at the last bar played (the
    ''' right date while the chart plays back).
    ''' </summary>
    Private Sub DrawHistoryBar(ByVal lTBOLeftDate As Integer, ByVal lTBORightDate As Integer, ByVal fMaxVolume As Single)
        If Not mbPlayback OrElse moDP Is Nothing Then Exit Sub
        Dim fLeft, fTop, fRight, fBottom, fDevX, fDevY As Single
        Dim nRec As Integer = moDP.FindRecordByDate(mdRightDate)
        If nRec < 0 Then Exit Sub
        GetAreaCoordinates(enuChartArea.enuChartAreaPrice, fLeft, fTop, fRight, fBottom)
        ConvertCoordinates(enuChartArea.enuChartAreaPrice, True, moDP.TBO(nRec), 0, fDevX, fDevY)
        moPicture.EnableBuffer(mlFrontBuffer, True, 0)
        moPicture.Line(enuBoxType.enuBoxLine, fDevX, fTop, fDevX, fBottom, mlColorBTMarks)
    End Sub

    ''' <summary>
    ''' While True the chart is played back bar by bar and shows the history bar.
    ''' </summary>
    Private mbPlayback As Boolean

#End Region

#Region "Plots and graphs"

    ''' <summary>
    ''' The plots (indicators, systems) are computed and drawn again when something changed, then
    ''' every graph draws itself; their buffers are painted with the chart's.
    ''' </summary>
    Private Sub DrawGraphs()
        If mbDirtyGraphs Then
            RefreshGraphs()
            For Each oPlot As IOTSystemPlotEx In mcolPlots
                PlotPlotObject(oPlot)
            Next
            DrawTradePlans()
            mbDirtyGraphs = False
        End If
        For Each oPlot As IOTSystemPlotEx In mcolPlots
            CType(oPlot, CSystemPlot).DrawBuffers()
        Next
        With matScales(enuChartArea.enuChartAreaZMin).tDevScale
            For Each oGraph As IOTGraph In New List(Of IOTGraph)(mcolGraphs)
                oGraph.Draw(.fOriginX, .fOriginY, .fWidth, .fHeight, -1, -1)
            Next
        End With
    End Sub

    ''' <summary>
    ''' The trade plans applied to the positions in the chart's symbol: the brokerage's trade plan
    ''' manager draws them into the chart's plan plot (over the prices), which is drawn with the
    ''' manager's buffers.
    ''' </summary>
    Private Sub DrawTradePlans()
        If moDP Is Nothing OrElse goBrokerManager Is Nothing Then Exit Sub
        If moTradePlanPlot Is Nothing Then
            moTradePlanPlot = New CSystemPlot
            moTradePlanPlot.Initialize(Me, moDP, mnPeriodicity, mnCompression, TL("Trade Plans"), enuPlotType.eTracePlot, enuPCDChartZone.enuChartZonePricePlot)
        End If
        moTradePlanPlot.DP = moDP
        moTradePlanPlot.Terminate(True)
        goBrokerManager.DrawIntoBuffers(moDP, moTradePlanPlot, msChartID)
    End Sub

    ''' <summary>The brokerage's buffers (its trade plans) over the chart's.</summary>
    Private Sub DrawBrokerBuffers()
        goBrokerManager.DrawBuffers(msChartID)
        If moTradePlanPlot IsNot Nothing Then moTradePlanPlot.DrawBuffers()
    End Sub

    ''' <summary>
    ''' A plot computes its plottable on the chart's bars and draws it in its area.
    ''' </summary>
    Private Sub PlotPlotObject(ByVal oPlot As IOTSystemPlotEx)
        Dim oSystemPlot As CSystemPlot = TryCast(oPlot, CSystemPlot)
        If oSystemPlot IsNot Nothing Then oSystemPlot.Plot()
    End Sub

    ''' <summary>
    ''' True when a plottable's values lie (four in five of them) within the range of the prices,
    ''' so it is drawn over the bars rather than in a pane of its own.
    ''' </summary>
    Private Function IsPriceOverlay(ByVal oChild As Object) As Boolean
        Dim oIndicator As CIndicatorBase = TryCast(oChild, CIndicatorBase)
        If oIndicator Is Nothing OrElse moDP Is Nothing OrElse moDP.NumRec = 0 Then Return False
        Dim afLong() As Single = Nothing, afShort() As Single = Nothing
        Dim bSeparate As Boolean
        If Not oIndicator.GetEntryFilterData(moDP, New VTIndi80.CIndicatorLib, afLong, afShort, bSeparate) OrElse afLong Is Nothing Then Return False
        Dim fLow As Single = Single.MaxValue, fHigh As Single = Single.MinValue
        For nRec As Integer = 0 To moDP.NumRec - 1
            fLow = Math.Min(fLow, moDP.Low(nRec))
            fHigh = Math.Max(fHigh, moDP.High(nRec))
        Next
        Dim nValues, nInside As Integer
        For Each fValue As Single In afLong
            If fValue = 0 Then Continue For
            nValues += 1
            If fValue >= fLow And fValue <= fHigh Then nInside += 1
        Next
        Return nValues > 0 AndAlso nInside * 5 >= nValues * 4
    End Function

    ''' <summary>
    ''' A graph's settings changed: it is drawn again.
    ''' </summary>
    Private Sub GraphChanged(ByVal oGraph As IOTGraph)
        mbDirtyGraphs = True
        mbRender = True
    End Sub

    Private Sub GraphActivate(ByVal oGraph As IOTGraph)
        moActiveGraph = oGraph
        If oGraph IsNot Nothing Then oGraph.Selected = True
    End Sub

    Private Sub GraphDeActivate()
        If moActiveGraph IsNot Nothing Then moActiveGraph.Selected = False
        moActiveGraph = Nothing
        For Each oPlot As IOTSystemPlotEx In mcolPlots
            oPlot.Selected = False
        Next
    End Sub

    Private Sub DeleteGraphObj(ByVal oGraph As IOTGraph)
        If oGraph Is Nothing OrElse Not mcolGraphs.Contains(oGraph) Then Exit Sub
        If oGraph Is moActiveGraph Then moActiveGraph = Nothing
        oGraph.Terminate()
        mcolGraphs.Remove(oGraph)
        IOTGraphNotify_NotifyGraphDeleted(oGraph)
    End Sub

    ''' <summary>
    ''' Deletes every graph drawn in a zone's area.
    ''' </summary>
    Private Sub DeleteAllGraphsInArea(ByVal nZone As enuPCDChartZone)
        Dim nScale As Integer = IOTPicture_GetScale(nZone)
        For Each oGraph As IOTGraph In New List(Of IOTGraph)(mcolGraphs)
            If oGraph.GraphScale = nScale Then DeleteGraphObj(oGraph)
        Next
    End Sub

    ''' <summary>
    ''' The plot the user selected, if any.
    ''' </summary>
    Private ReadOnly Property SelectedPlot() As IOTSystemPlotEx
        Get
            For Each oPlot As IOTSystemPlotEx In mcolPlots
                If oPlot.Selected Then Return oPlot
            Next
            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' The date of the chart's first bar (the earliest date when it has none).
    ''' </summary>
    Private ReadOnly Property FirstBarDate() As Date
        Get
            If moDP Is Nothing OrElse moDP.NumRec = 0 Then Return Date.MinValue
            Return moDP.Date(0)
        End Get
    End Property

    ''' <summary>
    ''' The symbol the chart shows.
    ''' </summary>
    Public ReadOnly Property SymbolInfo() As TypeSymbolInfo
        Get
            Return mtSymbolInfo
        End Get
    End Property

    Public ReadOnly Property hWnd() As Integer
        Get
            Return IOTPicture_hWnd
        End Get
    End Property

#End Region

#Region "Cross-hairs"

    ''' <summary>
    ''' The cross-hairs snap to the centre of the bar slot under them.
    ''' </summary>
    Private Function GetPriceCrosshairsX(ByVal fX As Single) As Single
        Dim fUserX, fUserY, fDevY As Single
        ConvertCoordinates(enuChartArea.enuChartAreaPrice, False, fX, 0, fUserX, fUserY)
        ConvertCoordinates(enuChartArea.enuChartAreaPrice, True, CSng(Math.Round(fUserX)), 0, fX, fDevY)
        Return fX
    End Function

    ''' <summary>
    ''' The record under the cross-hairs (lCurrentRec, -1 outside the bars) and the value at their
    ''' height (fValue) in the price area.
    ''' </summary>
    Private Sub GetCurrentRecordHighlightedTBO(ByVal bLogScale As Boolean, ByVal fX As Single, ByVal fY As Single, ByRef lCurrentRec As Integer, ByRef fTBO As Single, ByRef fValue As Single)
        Dim fUserX As Single
        ConvertCoordinates(enuChartArea.enuChartAreaPrice, False, fX, fY, fUserX, fValue)
        fTBO = CSng(Math.Round(fUserX))
        lCurrentRec = -1
        If moDP IsNot Nothing Then lCurrentRec = moDP.FindRecordByTBO(CInt(fTBO))
    End Sub

    ''' <summary>
    ''' Draws the cross-hairs in the data values buffer unless the data window lies under them;
    ''' gives back the record and TBO under them and the value at their height in the area they
    ''' are in (price, volume or a pane). False when they are not over the bars or under the
    ''' window.
    ''' </summary>
    Private Function DrawCrossHairsEx(ByVal fXTopLeft As Single, ByVal fYTopLeft As Single, ByVal fXBottomRight As Single, ByVal fYBottomRight As Single, ByVal lNumRec As Integer, ByRef lCurrentTBO As Integer, ByRef lCurrentRec As Integer, ByRef bUsePrice As Boolean, ByRef bUseVolume As Boolean, ByRef fUseValue As Single, ByRef bRefresh As Boolean) As Boolean
        Dim fTBO, fUserX As Single
        Dim fLeft, fTop, fRight, fBottom As Single

        If mfCrosshairsX >= fXTopLeft And mfCrosshairsX <= fXBottomRight And mfCrosshairsY >= fYTopLeft And mfCrosshairsY <= fYBottomRight Then Return False

        GetCurrentRecordHighlightedTBO(mbLogScale, mfCrosshairsX, mfCrosshairsY, lCurrentRec, fTBO, fUseValue)
        lCurrentTBO = CInt(fTBO)
        If lCurrentRec < 0 Or lCurrentRec >= lNumRec Then Return False

        bUsePrice = WithinArea(enuChartArea.enuChartAreaPrice, mfCrosshairsX, mfCrosshairsY, True)
        bUseVolume = WithinArea(enuChartArea.enuChartAreaVolume, mfCrosshairsX, mfCrosshairsY, True)
        If bUseVolume Then ConvertCoordinates(enuChartArea.enuChartAreaVolume, False, mfCrosshairsX, mfCrosshairsY, fUserX, fUseValue)
        If Not bUsePrice And Not bUseVolume AndAlso WithinArea(enuChartArea.enuChartAreaFullPlot, mfCrosshairsX, mfCrosshairsY, True) Then
            ConvertCoordinates(enuChartArea.enuChartAreaFullPlot, False, mfCrosshairsX, mfCrosshairsY, fUserX, fUseValue)
        End If

        GetAreaCoordinates(enuChartArea.enuChartAreaZMin, fLeft, fTop, fRight, fBottom)
        moPicture.Line(enuBoxType.enuBoxLine, mfCrosshairsX, fTop, mfCrosshairsX, fBottom, mlColorText)
        moPicture.Line(enuBoxType.enuBoxLine, fLeft, mfCrosshairsY, fRight, mfCrosshairsY, mlColorText)
        bRefresh = True
        Return True
    End Function

    ''' <summary>
    ''' Shows or hides the cross-hairs (and the data values window beside them).
    ''' </summary>
    Public Property Crosshairs() As Boolean
        Get
            Return mbCrosshairs
        End Get
        Set(ByVal Value As Boolean)
            mbCrosshairs = Value
            If Not Value AndAlso moPicture IsNot Nothing Then moPicture.ClearBuffer(mlDataValuesBuffer)
            mbRender = True
        End Set
    End Property

#End Region

End Class
