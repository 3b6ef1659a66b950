' Lays out every region of a chart picture. CalculateAreas measures the title, scales, date strip
' and Fibonacci columns, places the title-bar buttons, then sets each region's device rectangle
' and afterwards its logical data range through SetChartScale. FixFullPlotSize is called from
' inside CalculateAreas once the usable height is known, and it rewrites the height shares in
' matPlotInfo so price, volume and the visible sub-plots split that height. CalculateControlArea
' places the window buttons at the right end of the title strip. CreatePictureScales reads the
' rectangles and ranges stored in matScales, so CalculateAreas must have run before it.
Option Strict Off
Option Explicit On

Imports VTBase80
Imports VTBase80.modEnumerations
Imports VCheck.modConstants
Imports VTProcess80
Imports VTUtility80.modUtility
Imports VTUtility80.modUtilityMain
Imports System.Windows.Forms

Partial Public Class CChart
    Implements VTBase80.INSChart, VTBase80.IOTGraph, VTBase80.IOTDataNotify, VTBase80.IOTAnalyzeNotify, VTBase80.IOTPicture, VTBase80.IOTGraphManager, VTBase80.IOTGraphNotify, System.IDisposable

#Region "Chart Dimensions"

    ' *** Setup Drawing Areas *********************************************************************
    Private Sub FixFullPlotSize(ByVal fTotalUsableHeight As Single)
        ' Scales the stored height shares of price, volume and the visible full plots so they sum
        ' to 1, then turns them into pixel heights of fTotalUsableHeight. Any pixels added to meet
        ' a minimum height are collected in fExtract, which starts at 0 as a local Single does,
        ' and are taken back from the price area at the end. The shares in matPlotInfo are
        ' rewritten in place, so a second call with volume shown finds them already summing to 1
        ' and leaves them unchanged.
        Dim fExtract As Single
        Dim fSum As Single
        Dim fScaleFactor As Single
        Dim i As Integer


        ' Count full plots and sum height percents
        mnNumFullPlots = 0
        ' mnNumFullPlots is a field that CalculateAreas and CreatePictureScales read to decide
        ' whether any full-plot layout or scale is built.
        fSum = 0

        For i = CChart.enuChartArea.enuChartAreaFullPlot1 To CChart.enuChartArea.enuChartAreaFullPlot16
            If matPlotInfo(i).bVisible = True Then
                mnNumFullPlots = mnNumFullPlots + 1
                fSum = fSum + matPlotInfo(i).fHeightPercent
            End If
        Next i
        ' The aggregate FullPlot entry holds the combined share of all visible sub-plots; its
        ' rectangle is the band they are stacked into.
        matPlotInfo(CChart.enuChartArea.enuChartAreaFullPlot).fHeightPercent = fSum

        ' Worked example: price 0.6, volume 0.2 and two visible plots of 0.2 each give fSum 1.2,
        ' so the scale factor below is 1/1.2, about 0.833.
        fSum = fSum + matPlotInfo(CChart.enuChartArea.enuChartAreaPrice).fHeightPercent + matPlotInfo(CChart.enuChartArea.enuChartAreaVolume).fHeightPercent

        ' Take out requested bottom area
        If (Not mbVolumeVisible) Or (Not mbShowVolumeData) Then matPlotInfo(CChart.enuChartArea.enuChartAreaVolume).fHeightPercent = 0

        ' Change the height percents back so that their sum is 1
        fScaleFactor = 1 / fSum

        ' Continuing the example with 600 usable pixels, each plot's 0.2 becomes about 0.167,
        ' which gives 100 pixels.
        For i = CChart.enuChartArea.enuChartAreaFullPlot1 To CChart.enuChartArea.enuChartAreaFullPlot16
            If matPlotInfo(i).bVisible = True Then
                matPlotInfo(i).fHeightPercent = matPlotInfo(i).fHeightPercent * fScaleFactor
                matPlotInfo(i).nHeight = CInt((fTotalUsableHeight * matPlotInfo(i).fHeightPercent))
                ' A plot is held to at least 10 pixels and the shortfall is recorded. At 600
                ' pixels a share of 0.01 gives 6 pixels, so it is raised to 10 and 4 pixels go
                ' into fExtract.
                If matPlotInfo(i).nHeight < 10 Then
                    fExtract = fExtract + (10 - matPlotInfo(i).nHeight)
                    matPlotInfo(i).nHeight = 10
                End If
            End If
        Next i
        ' We need to rescale the main plot areas also so they are not shoved up toward the
        ' title bar when not all areas are shown.
        matPlotInfo(CChart.enuChartArea.enuChartAreaVolume).fHeightPercent = matPlotInfo(CChart.enuChartArea.enuChartAreaVolume).fHeightPercent * fScaleFactor
        ' Price, volume and the aggregate use the same factor, so the main areas grow into height
        ' left by hidden plots. In the example, price becomes 0.5 (300 pixels), volume about 0.167
        ' (100) and the aggregate about 0.333 (200), which adds up to 600.
        matPlotInfo(CChart.enuChartArea.enuChartAreaPrice).fHeightPercent = matPlotInfo(CChart.enuChartArea.enuChartAreaPrice).fHeightPercent * fScaleFactor
        matPlotInfo(CChart.enuChartArea.enuChartAreaFullPlot).fHeightPercent = matPlotInfo(CChart.enuChartArea.enuChartAreaFullPlot).fHeightPercent * fScaleFactor
        ' CInt rounds to the nearest integer with halves going to even, so the rounded heights
        ' need not add up exactly to the usable height.
        matPlotInfo(CChart.enuChartArea.enuChartAreaPrice).nHeight = CInt((fTotalUsableHeight * matPlotInfo(CChart.enuChartArea.enuChartAreaPrice).fHeightPercent))
        matPlotInfo(CChart.enuChartArea.enuChartAreaVolume).nHeight = CInt((fTotalUsableHeight * matPlotInfo(CChart.enuChartArea.enuChartAreaVolume).fHeightPercent))
        matPlotInfo(CChart.enuChartArea.enuChartAreaFullPlot).nHeight = CInt((fTotalUsableHeight * matPlotInfo(CChart.enuChartArea.enuChartAreaFullPlot).fHeightPercent))

        ' A shown volume area gets at least mnMINVOLUMEPIXELS, and the pixels added are charged to
        ' fExtract in the same way as the plot minimums.
        If (mbVolumeVisible And mbShowVolumeData) AndAlso (matPlotInfo(CChart.enuChartArea.enuChartAreaVolume).nHeight < mnMINVOLUMEPIXELS) Then
            fExtract = fExtract + (mnMINVOLUMEPIXELS - matPlotInfo(CChart.enuChartArea.enuChartAreaVolume).nHeight)
            matPlotInfo(CChart.enuChartArea.enuChartAreaVolume).nHeight = mnMINVOLUMEPIXELS
        End If

        ' Need to shorten the price area by size of the volume area to compensate.
        matPlotInfo(CChart.enuChartArea.enuChartAreaPrice).nHeight = CInt((matPlotInfo(CChart.enuChartArea.enuChartAreaPrice).nHeight - fExtract))

    End Sub

    ' Changes in X and Y are linear.  lStartTBX/lEndTBO applies to X only.  Volume plots are done the same as the price plot
    ' (i.e., non-log) even when the user selects 'log' scale.

    Private Sub CalculateAreas(ByVal fX As Single, ByVal fY As Single, ByVal fWidth As Single, ByVal fHeight As Single, ByVal fMinPrice As Single, ByVal fMaxPrice As Single, ByVal fClosePrice As Single, ByVal fMaxVolume As Single, ByVal lStartTBO As Integer, ByVal lEndTBO As Integer, ByVal bForceLongButtons As Boolean)
        ' Works in three stages. First it takes sizes returned by the draw routines called with
        ' False. Then it places the title-bar buttons, template and bid/ask strip from right to
        ' left. Last it sets the vertical bands from mfTotalUsableHeight after FixFullPlotSize has
        ' run. Each region gets a device rectangle through SetChartScale with False as its second
        ' argument, then a logical range with True. The method exits at once when moPicture is
        ' Nothing, since text widths come from it.
        Dim nLockAreaWidth As Integer
        Dim i As Integer
        ' if no piture, get out
        If moPicture Is Nothing Then Exit Sub

        ' SETUP HORIZONTAL REGIONS -----------------------------------------------
        ' Layout : <FIB ST><FIB MT><FIB LT><Right Scale if it exists>
        Dim nPriceScaleWidth As Integer ' width of right scale in pixels
        Dim nChevronWidth As Integer 'width of right Chevron view in picture points
        Dim lSTWidth As Integer 'Fibonacci areas in pixels
        Dim lMTWidth As Integer
        Dim lLTWidth As Integer
        Dim nPixelHeightTitleOnly As Integer
        Dim nPixelHeightDateArea As Integer

        ' Calculate the right scale width, but don't assign it.  That will be done in the SetChartScale section
        ' *** fix to calculate max scale width for all areas
        nPriceScaleWidth = DrawPriceScale(False, True, _
                       (fHeight - nPixelHeightTitleOnly - nPixelHeightDateArea - (fHeight * matPlotInfo(CChart.enuChartArea.enuChartAreaVolume).fHeightPercent)), _
                       fMinPrice, fMaxPrice, fClosePrice, True)

        ' The scale column is shared by the price, volume and plot scales, so it takes the wider
        ' of the price and volume label widths.
        Dim nVolumeScaleWidth As Integer = CInt(DrawVolumeScale(False, fMaxVolume))
        nPriceScaleWidth = CInt(modUtility.TIIf(nVolumeScaleWidth > nPriceScaleWidth, nVolumeScaleWidth, nPriceScaleWidth))

        ' ----Calculate the title height----
        Dim nPixelHeightTitleDateArea As Integer

        ' DrawTitle(False) returns the title height used for the title strip.
        nPixelHeightTitleOnly = CInt(DrawTitle(False))
        ' The title strip is never less than 14 pixels (scaled by mfOnePixelSizeY), even when the
        ' measured title is smaller.
        nPixelHeightTitleOnly = CInt(modUtility.TIIf(nPixelHeightTitleOnly < (14 * mfOnePixelSizeY), (14 * mfOnePixelSizeY), nPixelHeightTitleOnly))

        ' nPixelHeightTitleDateArea is the button row under the title, two pixels taller than the
        ' title; in AWS_DPMON mode the row takes no height.
        nPixelHeightTitleDateArea = nPixelHeightTitleOnly + CInt(2 * mfOnePixelSizeY)
        If goGlobals.Mode = VTBase80.enuMode.AWS_DPMON Then
            nPixelHeightTitleDateArea = 0
        End If

        ' DATES, align with nPriceScaleWidth
        nPixelHeightDateArea = CInt(DrawDateScale(lStartTBO, lEndTBO, False, False, fWidth))
        ' The date strip is held at 30 pixels or more, whatever DrawDateScale reports.
        nPixelHeightDateArea = CInt(modUtility.TIIf(nPixelHeightDateArea < (30 * mfOnePixelSizeY), (30 * mfOnePixelSizeY), nPixelHeightDateArea)) ' keep area from collapsing

        ' Must account for pattern titlebar to get < 2 bar pattern
        Dim nMiniBarSize As Integer : nMiniBarSize = (nPixelHeightTitleOnly - 2) * 3 + 1
        ' Take the biggest one
        nPriceScaleWidth = CInt(modUtility.TIIf(nPriceScaleWidth > nMiniBarSize, nPriceScaleWidth, nMiniBarSize))

        ' SIGNALS
        Dim nPixelHeightSignalArea As Integer : nPixelHeightSignalArea = CInt(modUtility.TIIf(mbSignalsVisible, 14, 0))

        ' Fibonacci
        lLTWidth = CInt(modUtility.TIIf(goPatternMgr.FibonacciEnabled(enuTerm.enuLongTerm), 12 * mfOnePixelSizeX, 0))
        ' Each enabled Fibonacci term adds a column 12 pixels wide, and a disabled term takes no
        ' width.
        lMTWidth = CInt(modUtility.TIIf(goPatternMgr.FibonacciEnabled(enuTerm.enuMediumTerm), 12 * mfOnePixelSizeX, 0))
        lSTWidth = CInt(modUtility.TIIf(goPatternMgr.FibonacciEnabled(enuTerm.enuShortTerm), 12 * mfOnePixelSizeX, 0))

        ' CHEVRON ***************************Don't calculate area here; it is done in SetChartScale area
        ' get the number of pixels needed for the Chevron view (VTVisuals)
        If moDP Is Nothing Then
            ' With no moDP there is no chevron column.
            nChevronWidth = 0
        Else
            nChevronWidth = goBrokerManager.ChevronAreaWidth(msChartID, Me, moDP)
        End If
        ' Sets the minimum offset of the price area. With the scale at the right it is the wider
        ' of scale and chevron plus all Fibonacci columns; with the scale at the left it is the
        ' scale width alone. Example, scale at right: scale 50, chevron 70 and three 12-pixel
        ' columns give 70 + 36 = 106.
        mnMinPriceAreaPixelOffset = CInt(IIf(mbScaleAtLeft, nPriceScaleWidth, Math.Max(nPriceScaleWidth, nChevronWidth)) + IIf(mbScaleAtLeft, 0, lLTWidth + lMTWidth + lSTWidth))
        ' A larger user offset in mnUserPriceAreaPixelOffset replaces the computed minimum.
        If mnUserPriceAreaPixelOffset > mnMinPriceAreaPixelOffset Then
            mnMinPriceAreaPixelOffset = mnUserPriceAreaPixelOffset
        End If
        ' Increase the price scale area only if it is needed due to some aspect of the current chart
        If mnMinPriceAreaPixelOffset > nPriceScaleWidth Then
            ' The scale column grows to fill the offset minus the Fibonacci columns; in the
            ' example it becomes 106 - 36 = 70.
            nPriceScaleWidth = mnMinPriceAreaPixelOffset - CInt(IIf(mbScaleAtLeft, 0, lLTWidth + lMTWidth + lSTWidth))
        End If
        ' Allow the user to enforce price scale area if requested
        If mnPriceAreaPixelOffset > nPriceScaleWidth Then
            ' mnPriceAreaPixelOffset can widen the scale column further in the same way, but it
            ' does not change mnMinPriceAreaPixelOffset.
            nPriceScaleWidth = mnPriceAreaPixelOffset - CInt(IIf(mbScaleAtLeft, 0, lLTWidth + lMTWidth + lSTWidth))
        End If

        ' ----Calculate the height of the buttons----
        Dim blnShortButtons As Boolean
        ' The nested call, with bForceLongButtons True, lays out the whole chart with long labels.
        ' ShortButtons is then asked whether short labels are used. Because the nested call passes
        ' True, the recursion goes only one level deep. When bForceLongButtons is True,
        ' blnShortButtons keeps its default False.
        If Not bForceLongButtons Then
            CalculateAreas(fX, fY, fWidth, fHeight, fMinPrice, fMaxPrice, fClosePrice, fMaxVolume, lStartTBO, lEndTBO, True)
            blnShortButtons = ShortButtons()
        End If

        ' ----Calculate Title Scale----
        If Not mbTitlebarVisible Then nPixelHeightTitleOnly = -1
        ' When the title bar is hidden the height is -1, so both title rectangles start at fY - 1
        ' with height 1. TitlePure stops before the price scale column plus 2 more pixels.
        SetChartScale(CChart.enuChartArea.enuChartAreaTitle, False, False, fX, fY + nPixelHeightTitleOnly, fWidth, -nPixelHeightTitleOnly)
        SetChartScale(CChart.enuChartArea.enuChartAreaTitlePure, False, False, fX, fY + nPixelHeightTitleOnly, fWidth - nPriceScaleWidth - 2, -nPixelHeightTitleOnly)

        ' ----Calculate Control button widths----
        Dim fXCB As Single : fXCB = fX + fWidth
        ' Buttons are placed from fXCB, which starts at the chart's right edge and moves left.
        ' Each visible button subtracts its length plus a gap. A hidden button leaves fXCB
        ' unchanged and gets width 0.
        Dim nButtonLength As Integer

        ' This section is only here so we can get a default value for chartbutton length
        If moPicture Is Nothing Then Exit Sub

        ' Last Job, set the Control button scales
        'LOCK
        nButtonLength = moPicture.TextWidth(modUtility.TIIf(blnShortButtons, "  S", "  Scale")) + 17 * mfOnePixelSizeX ' add 8

        ' The autoscale lock button is the rightmost one; its width is the label width plus 17
        ' pixels.
        If mbLockAutoScaleVisible Then
            fXCB = fXCB - nButtonLength - 2
        Else
            nButtonLength = 0 ' making length 0 will hide chartbutton once done with SetChartScale Sub
        End If
        ' Its Y origin is below both the title and the button row, and its negative height reaches
        ' up through the row. Most later buttons reuse a Y origin already stored in matScales.
        SetChartScale(CChart.enuChartArea.enuChartAreaLockAutoScale, False, False, fXCB, fY + nPixelHeightTitleOnly + nPixelHeightTitleDateArea, nButtonLength, -nPixelHeightTitleDateArea)

        nButtonLength = moPicture.TextWidth(modUtility.TIIf(blnShortButtons, VCheck.modLocalize.TL("G", New System.Object() {}), VCheck.modLocalize.TL("Group", New System.Object() {}))) + 15 * mfOnePixelSizeX
        If mbLockGroupVisible Then
            fXCB = fXCB - nButtonLength - 5
        Else
            nButtonLength = 0
        End If
        SetChartScale(CChart.enuChartArea.enuChartAreaLockGroup, False, False, fXCB, matScales(CChart.enuChartArea.enuChartAreaLockGroup).tDevScale.fOriginY, nButtonLength, -nPixelHeightTitleDateArea)

        ' The synchronization button holds only a short text. Its gap on the right is 2 pixels
        ' with short labels and 24 with long ones.
        nButtonLength = moPicture.TextWidth(" 0 ")
        If mbLockSynchVisible Then
            fXCB = fXCB - nButtonLength - CInt(IIf(blnShortButtons, 2, 24)) ' blank area on right side
        Else
            nButtonLength = 0
        End If
        SetChartScale(CChart.enuChartArea.enuChartAreaLockSynchronization, False, False, fXCB, matScales(CChart.enuChartArea.enuChartAreaLockSynchronization).tDevScale.fOriginY, nButtonLength, -nPixelHeightTitleDateArea)

        ' The symbol button width comes from LockSymbolText plus 17 pixels.
        nButtonLength = CInt(moPicture.TextWidth("  " & LockSymbolText(blnShortButtons))) + 24 - 7
        If mbLockSymbolVisible Then
            fXCB = fXCB - nButtonLength - 2
        Else
            nButtonLength = 0
        End If
        SetChartScale(CChart.enuChartArea.enuChartAreaLockSymbol, False, False, fXCB, matScales(CChart.enuChartArea.enuChartAreaLockSymbol).tDevScale.fOriginY, nButtonLength, -nPixelHeightTitleDateArea)

        ' Determine the TEXT pixel Width in order to increase the chart button area length
        Dim lButtonTextWidth As Integer
        Dim oPeriod As VTUtility80.CPeriod
        ' Find out if we already have data for included securites
        If Not moDP Is Nothing Then
            ' The period comes from the loaded data when moDP exists, otherwise from mnPeriodicity
            ' and mnCompression.
            oPeriod = New VTUtility80.CPeriod(moDP.Period)
        Else
            oPeriod = VTUtility80.CProfile.GetPeriod(mnPeriodicity, mnCompression)
        End If
        ' lButtonTextWidth is the width of the period description padded with spaces.
        lButtonTextWidth = moPicture.TextWidth("  " & oPeriod.ShortDescriptionTL & " ")
        nLockAreaWidth = CInt(moPicture.TextWidth(modUtility.TIIf(blnShortButtons, "  P", "  Period")))
        ' When the timeframe is locked the button shows the period description, otherwise the
        ' short or long "Period" label; both get 24 extra pixels. The rectangle set below is 6
        ' pixels narrower than the space reserved.
        nButtonLength = IIf(Not mbLockTimeFrame, nLockAreaWidth, lButtonTextWidth) + 24
        If mbLockTimeframeVisible Then
            fXCB = fXCB - nButtonLength
        Else
            nButtonLength = 0
        End If
        ' Takes its Y origin from the synchronization entry, which was set above even when that
        ' button is hidden.
        SetChartScale(CChart.enuChartArea.enuChartAreaLockTimeFrame, False, False, fXCB, matScales(CChart.enuChartArea.enuChartAreaLockSynchronization).tDevScale.fOriginY, nButtonLength - 6, -nPixelHeightTitleDateArea)

        nButtonLength = moPicture.TextWidth(modUtility.TIIf(blnShortButtons, "  Z", "  Zoom")) + 17 * mfOnePixelSizeX ' a little longer with fonts
        If mbLockZoomVisible Then
            fXCB = fXCB - nButtonLength - 2
        Else
            nButtonLength = 0
        End If
        SetChartScale(CChart.enuChartArea.enuChartAreaLockZoom, False, False, fXCB, fY + nPixelHeightTitleOnly + nPixelHeightTitleDateArea, nButtonLength, -nPixelHeightTitleDateArea)


        nButtonLength = moPicture.TextWidth(modUtility.TIIf(blnShortButtons, "  T", "  Trade")) + 17 * mfOnePixelSizeX 'created a new control button
        If mbLockTradeVisible Then
            fXCB = fXCB - nButtonLength - 2
        Else
            nButtonLength = 0
        End If
        SetChartScale(CChart.enuChartArea.enuChartAreaLockTrade, False, False, fXCB, fY + nPixelHeightTitleOnly + nPixelHeightTitleDateArea, nButtonLength, -nPixelHeightTitleDateArea)


        ' Template is moved to the upper left to provide more room.  With multiple braker support it needs
        ' to fit bid/ask prices.
        Dim sTemplate As String
        ' The label shows "(custom)", then the strategy template name, then the template's own
        ' name, in that order of precedence.
        If moTemplate.Custom = True Then
            sTemplate = "(custom)"
        ElseIf moTemplate.StrategyTemplate = True Then
            sTemplate = goChartTemplateMgr.STRATEGY_TEMPLATE
        Else
            sTemplate = moTemplate.Name
        End If
        nButtonLength = moPicture.TextWidth(modUtility.TIIf(blnShortButtons, VCheck.modLocalize.TL(" T: ", New System.Object() {}), VCheck.modLocalize.TL("  Template: ", New System.Object() {})) & sTemplate)
        ' The template box starts at the left edge fX and is 20 pixels wider than its text.
        SetChartScale(CChart.enuChartArea.enuChartAreaTemplate, False, False, fX, fY + nPixelHeightTitleOnly + nPixelHeightTitleDateArea, nButtonLength + 24 - 4, -nPixelHeightTitleDateArea)

        'BidAsk
        Dim fBidAskLength As Single
        Dim enumSetLeftMargin As CChart.enuChartArea

        ' Each visible button later in this list sits further left, so the last match is the
        ' leftmost button. With no lock button visible, the autoscale position is used.
        enumSetLeftMargin = enuChartArea.enuChartAreaLockAutoScale

        If mbLockGroupVisible Then enumSetLeftMargin = enuChartArea.enuChartAreaLockGroup
        If mbLockSynchVisible Then enumSetLeftMargin = enuChartArea.enuChartAreaLockSynchronization
        If mbLockSymbolVisible Then enumSetLeftMargin = enuChartArea.enuChartAreaLockSymbol
        If mbLockTimeframeVisible Then enumSetLeftMargin = enuChartArea.enuChartAreaLockTimeFrame
        If mbLockZoomVisible Then enumSetLeftMargin = enuChartArea.enuChartAreaLockZoom
        If mbLockTradeVisible Then enumSetLeftMargin = enuChartArea.enuChartAreaLockTrade

        ' nButtonLength still holds the template text width here, so this step must stay right
        ' after the template. Example: fX 0, leftmost button at 500 and a template text 120 wide
        ' give 500 - 0 - 15 - 120 = 365.
        fBidAskLength = matScales(enumSetLeftMargin).tDevScale.fOriginX - fX - 15 - nButtonLength

        ' A strip narrower than 1 pixel is given width -1.
        If fBidAskLength < 1 Then fBidAskLength = -1
        ' The strip starts right after the template box, which is nButtonLength + 20 wide.
        SetChartScale(CChart.enuChartArea.enuChartAreaBidAsk, False, False, fX + nButtonLength + 24 - 4, fY + nPixelHeightTitleOnly + nPixelHeightTitleDateArea, fBidAskLength, -nPixelHeightTitleDateArea)

        ' ----Calulate Vertical regions----
        mfTotalUsableHeight = (fHeight - nPixelHeightTitleOnly - nPixelHeightTitleDateArea) - nPixelHeightDateArea - nPixelHeightSignalArea


        ' mfTotalUsableHeight is the chart height minus the title, button row, date strip and
        ' signal strip; for example 700 - 14 - 16 - 30 - 14 = 626. FixFullPlotSize splits it
        ' before any vertical rectangle is set. The price area then sits below the date strip,
        ' which lies under the button row. Its Y origin is its bottom edge with a negative height,
        ' the pattern used for every device rectangle here.
        FixFullPlotSize(mfTotalUsableHeight)

        ' calculate size of price area
        ' Calculate MAIN plot vertical sizes
        SetChartScale(CChart.enuChartArea.enuChartAreaPrice, False, False, fX + mfLeftMargin + IIf(mbScaleAtLeft, nPriceScaleWidth, 0), fY + nPixelHeightTitleOnly + nPixelHeightTitleDateArea + nPixelHeightDateArea + matPlotInfo(CChart.enuChartArea.enuChartAreaPrice).nHeight, fWidth - nPriceScaleWidth - IIf(mbScaleAtLeft, nChevronWidth, 0) - lLTWidth - lMTWidth - lSTWidth - mfLeftMargin - mfRightMargin, matPlotInfo(CChart.enuChartArea.enuChartAreaPrice).nHeight * -1)

        ' calculate size of FibST
        SetChartScale(CChart.enuChartArea.enuChartAreaFibST, False, False, fX + fWidth - IIf(mbScaleAtLeft, nChevronWidth, nPriceScaleWidth) - lSTWidth - lMTWidth - lLTWidth + IIf((mbScaleAtLeft) And (FibonacciWidth = mnFIBAREAWIDTHPX), IIf(12 > mfRightMargin, 0, mfRightMargin - 12), 0), _
                      matScales(CChart.enuChartArea.enuChartAreaPrice).tDevScale.fOriginY, lLTWidth, _
                     matScales(CChart.enuChartArea.enuChartAreaPrice).tDevScale.fHeight)
        ' calculate size of FibMT
        SetChartScale(CChart.enuChartArea.enuChartAreaFibMT, False, False, fX + fWidth - IIf(mbScaleAtLeft, nChevronWidth, nPriceScaleWidth) - lSTWidth - lMTWidth + IIf((mbScaleAtLeft) And (FibonacciWidth = mnFIBAREAWIDTHPX), IIf(12 > mfRightMargin, 0, mfRightMargin - 12), 0), _
                      matScales(CChart.enuChartArea.enuChartAreaPrice).tDevScale.fOriginY, lMTWidth, _
                      matScales(CChart.enuChartArea.enuChartAreaPrice).tDevScale.fHeight)
        ' calculate size of FibLT
        SetChartScale(CChart.enuChartArea.enuChartAreaFibLT, False, False, fX + fWidth - IIf(mbScaleAtLeft, nChevronWidth, nPriceScaleWidth) - lSTWidth + IIf((mbScaleAtLeft) And (FibonacciWidth = mnFIBAREAWIDTHPX), IIf(12 > mfRightMargin, 0, mfRightMargin - 12), 0), _
                      matScales(CChart.enuChartArea.enuChartAreaPrice).tDevScale.fOriginY, lSTWidth, _
                      matScales(CChart.enuChartArea.enuChartAreaPrice).tDevScale.fHeight)

        ' Set up Scale
        SetChartScale(CChart.enuChartArea.enuChartAreaPriceScale, False, False, fX + IIf(mbScaleAtLeft, 0, fWidth - nPriceScaleWidth), _
                      matScales(CChart.enuChartArea.enuChartAreaPrice).tDevScale.fOriginY, nPriceScaleWidth, _
                      matScales(CChart.enuChartArea.enuChartAreaPrice).tDevScale.fHeight)

        ' Set up Price area, - Chevron on right
        SetChartScale(CChart.enuChartArea.enuChartAreaChevron, False, False, fX + fWidth - IIf(mbScaleAtLeft, nChevronWidth, nPriceScaleWidth), _
                      matScales(CChart.enuChartArea.enuChartAreaPrice).tDevScale.fOriginY, nChevronWidth, _
                      matScales(CChart.enuChartArea.enuChartAreaPrice).tDevScale.fHeight)

        ' The information link is a fixed 12 by 12 box, 4 pixels into the chevron or scale column
        ' and 2 pixels below the button row.
        SetChartScale(CChart.enuChartArea.enuChartAreaInformationLink, False, False, fX + fWidth - IIf(mbScaleAtLeft, nChevronWidth, nPriceScaleWidth) + 4, fY + nPixelHeightTitleOnly + nPixelHeightTitleDateArea + 2, 12, 12)

        ' calculate size of each subplot
        SetChartScale(CChart.enuChartArea.enuChartAreaFullPlot, False, False, matScales(CChart.enuChartArea.enuChartAreaPrice).tDevScale.fOriginX, _
                      fY + fHeight - matPlotInfo(CChart.enuChartArea.enuChartAreaVolume).nHeight - nPixelHeightSignalArea, _
                      matScales(CChart.enuChartArea.enuChartAreaPrice).tDevScale.fWidth, _
                      -(matPlotInfo(CChart.enuChartArea.enuChartAreaFullPlot).nHeight))


        ' The FullPlot band ends above the volume area and signal strip. Its scale column reuses
        ' the price scale's X and the band's Y origin and height.
        SetChartScale(CChart.enuChartArea.enuChartAreaFullPlotScale, False, False, matScales(CChart.enuChartArea.enuChartAreaPriceScale).tDevScale.fOriginX, _
                      matScales(CChart.enuChartArea.enuChartAreaFullPlot).tDevScale.fOriginY, _
                      nPriceScaleWidth, matScales(CChart.enuChartArea.enuChartAreaFullPlot).tDevScale.fHeight)

        ' Visible sub-plots are stacked upward from the bottom of the band. Each takes its pixel
        ' height and moves fCurrentY up by it, so the first visible plot is the lowest.
        If mnNumFullPlots > 0 Then
            Dim fCurrentY As Single = fY + fHeight - matPlotInfo(CChart.enuChartArea.enuChartAreaVolume).nHeight - nPixelHeightSignalArea

            For i = CChart.enuChartArea.enuChartAreaFullPlot1 To CChart.enuChartArea.enuChartAreaFullPlot16
                If matPlotInfo(i).bVisible = True Then
                    SetChartScale(CInt(i), False, False, matScales(CChart.enuChartArea.enuChartAreaPrice).tDevScale.fOriginX, fCurrentY, matScales(CChart.enuChartArea.enuChartAreaPrice).tDevScale.fWidth, -matPlotInfo(i).nHeight)
                    ' Each plot's scale column is the area 16 positions after it, for example 17
                    ' gives 33, and it shares the plot's Y origin and height.
                    SetChartScale(33 + i - 17, False, False, matScales(CChart.enuChartArea.enuChartAreaPriceScale).tDevScale.fOriginX, matScales(i).tDevScale.fOriginY, nPriceScaleWidth, matScales(i).tDevScale.fHeight)
                    fCurrentY = fCurrentY - matPlotInfo(i).nHeight
                End If
            Next i
        End If

        ' calculate size of the volume area
        SetChartScale(CChart.enuChartArea.enuChartAreaVolume, False, False, matScales(CChart.enuChartArea.enuChartAreaPrice).tDevScale.fOriginX, fY + fHeight - CInt(IIf(mbSignalsVisible, 2, 1)) - nPixelHeightSignalArea, matScales(CChart.enuChartArea.enuChartAreaPrice).tDevScale.fWidth, -matPlotInfo(CChart.enuChartArea.enuChartAreaVolume).nHeight + 2)
        ' The volume area sits at the bottom above the signal strip. It is 1 pixel up (2 with
        ' signals shown) and 2 pixels shorter than its computed height, and its scale column
        ' follows the same Y range. The date and signal strips that follow take the price area's X
        ' and width.
        SetChartScale(CChart.enuChartArea.enuChartAreaVolumeScale, False, False, matScales(CChart.enuChartArea.enuChartAreaPriceScale).tDevScale.fOriginX, matScales(CChart.enuChartArea.enuChartAreaVolume).tDevScale.fOriginY, nPriceScaleWidth, matScales(CChart.enuChartArea.enuChartAreaVolume).tDevScale.fHeight)

        ' Set up DATE area, - no Scale on right
        SetChartScale(CChart.enuChartArea.enuChartAreaDates, False, False, matScales(CChart.enuChartArea.enuChartAreaPrice).tDevScale.fOriginX, fY + nPixelHeightTitleOnly + nPixelHeightTitleDateArea + nPixelHeightDateArea, matScales(CChart.enuChartArea.enuChartAreaPrice).tDevScale.fWidth, -nPixelHeightDateArea)

        ' Set up signal area
        SetChartScale(CChart.enuChartArea.enuChartAreaSignals, False, False, matScales(CChart.enuChartArea.enuChartAreaPrice).tDevScale.fOriginX, fY + fHeight - 1, matScales(CChart.enuChartArea.enuChartAreaPrice).tDevScale.fWidth, -nPixelHeightSignalArea)

        ' ----Calculate Control regions----
        CalculateControlArea(fX, fY, fWidth, fHeight, nPixelHeightTitleOnly)

        ' ----Set up logical scales----
        ' Set the Zmin region out of bounds
        SetChartScale(CChart.enuChartArea.enuChartAreaZMin, True, False, 0, 0, 1, 1)
        ' Each region now gets its logical range. Areas with no data axis get a unit range from 0
        ' to 1 in both directions.
        SetChartScale(CChart.enuChartArea.enuChartAreaTitle, True, False, 0, 0, 1, 1)
        SetChartScale(CChart.enuChartArea.enuChartAreaTitlePure, True, False, 0, 0, 1, 1)

        ' Bars are centered on whole indexes: the X range starts half a bar before lStartTBO and
        ' has one slot per bar. Example: lStartTBO 100 and lEndTBO 199 give origin 99.5 and width
        ' 100, so it runs to 199.5.
        SetChartScale(CChart.enuChartArea.enuChartAreaDates, True, False, lStartTBO - 0.5, 0, _
                      lEndTBO - lStartTBO + 1, 1)

        ' Price uses the bar X range and spans fMinPrice to fMaxPrice on Y, with mbLogScale passed
        ' through. The Fibonacci, scale, chevron, link and stops areas share that Y range with a
        ' unit X range.
        SetChartScale(CChart.enuChartArea.enuChartAreaPrice, True, mbLogScale, lStartTBO - 0.5, fMinPrice, _
                      lEndTBO - lStartTBO + 1, fMaxPrice - fMinPrice)

        SetChartScale(CChart.enuChartArea.enuChartAreaFibST, True, mbLogScale, 0, fMinPrice, _
                      1, fMaxPrice - fMinPrice)

        SetChartScale(CChart.enuChartArea.enuChartAreaFibMT, True, mbLogScale, 0, fMinPrice, _
                      1, fMaxPrice - fMinPrice)

        SetChartScale(CChart.enuChartArea.enuChartAreaFibLT, True, mbLogScale, 0, fMinPrice, _
                      1, fMaxPrice - fMinPrice)

        SetChartScale(CChart.enuChartArea.enuChartAreaPriceScale, True, mbLogScale, 0, fMinPrice, _
                      1, fMaxPrice - fMinPrice)

        SetChartScale(CChart.enuChartArea.enuChartAreaChevron, True, mbLogScale, 0, fMinPrice, _
                      1, fMaxPrice - fMinPrice)

        SetChartScale(CChart.enuChartArea.enuChartAreaInformationLink, True, mbLogScale, 0, fMinPrice, _
                      1, fMaxPrice - fMinPrice)

        SetChartScale(CChart.enuChartArea.enuChartAreaStops, True, mbLogScale, 0, fMinPrice, _
                      1, fMaxPrice - fMinPrice)

        ' use price scales to move back into 'collapsed' volume area... 
        SetChartScale(CChart.enuChartArea.enuChartAreaVolume, True, False, lStartTBO - 0.5, 0, _
                      lEndTBO - lStartTBO + 1, fMaxVolume * mfVOLUMESLACK)
        ' Volume spans 0 to fMaxVolume times mfVOLUMESLACK and is always linear, for both the area
        ' and its scale column.
        SetChartScale(CChart.enuChartArea.enuChartAreaVolumeScale, True, False, 0, 0, _
                      1, fMaxVolume * mfVOLUMESLACK)

        ' Signals share the bar X range with a unit Y range.
        SetChartScale(CChart.enuChartArea.enuChartAreaSignals, True, False, lStartTBO - 0.5, 0, _
                      lEndTBO - lStartTBO + 1, 1)

        ' Full Plots:
        SetChartScale(CChart.enuChartArea.enuChartAreaFullPlot, True, False, lStartTBO - 0.5, -1, _
                      lEndTBO - lStartTBO + 1, 2)

        ' Full plots get the bar X range and a fixed Y range from -1 to 1; the scale column uses
        ' the same Y with a unit X.
        SetChartScale(CChart.enuChartArea.enuChartAreaFullPlotScale, True, False, 0, -1, _
                      1, 2)

        ' Set up the title bar control buttons. All share the same setting. They share Logical XMIN YMIN SizeWidth SizeHeight.
        SetChartScale(CChart.enuChartArea.enuChartAreaControlsMinimize, True, False, 0, 0, 1, 1)
        SetChartScale(CChart.enuChartArea.enuChartAreaControlsRestore, True, False, 0, 0, 1, 1)
        SetChartScale(CChart.enuChartArea.enuChartAreaControlsMaximize, True, False, 0, 0, 1, 1)
        SetChartScale(CChart.enuChartArea.enuChartAreaControlsClose, True, False, 0, 0, 1, 1)

        SetChartScale(CChart.enuChartArea.enuChartAreaTemplate, True, False, 0, 0, 1, 1)
        SetChartScale(CChart.enuChartArea.enuChartAreaBidAsk, True, False, 0, 0, 1, 1)
        SetChartScale(CChart.enuChartArea.enuChartAreaLockZoom, True, False, 0, 0, 1, 1)
        SetChartScale(CChart.enuChartArea.enuChartAreaLockSymbol, True, False, 0, 0, 1, 1)
        SetChartScale(CChart.enuChartArea.enuChartAreaLockSynchronization, True, False, 0, 0, 1, 1)
        SetChartScale(CChart.enuChartArea.enuChartAreaLockTimeFrame, True, False, 0, 0, 1, 1)
        SetChartScale(CChart.enuChartArea.enuChartAreaLockAutoScale, True, False, 0, 0, 1, 1)
        SetChartScale(CChart.enuChartArea.enuChartAreaLockGroup, True, False, 0, 0, 1, 1)
        SetChartScale(CChart.enuChartArea.enuChartAreaLockTrade, True, False, 0, 0, 1, 1)
    End Sub

    ' Set up the control button rectangles
    Private Sub CalculateControlArea(ByVal fX As Single, ByVal fY As Single, ByVal fWidth As Single, ByVal fHeight As Single, ByVal nPixelHeightTitleArea As Integer)

        ' Places the window buttons from right to left in the title strip. Each step is
        ' nPixelHeightTitleArea - 2, and each button is 3 pixels narrower than the title height.
        ' Close is always placed; maximize is placed unless the window is maximized, restore
        ' unless it is normal, and minimize unless it is minimized. Example: title 20, fX 0,
        ' fWidth 800, normal state gives close at 782, maximize at 764 and minimize at 746, each
        ' 17 wide. A skipped button's rectangle is not updated here.
        Dim nButtonCounter As Integer : nButtonCounter = 1

        SetChartScale(CChart.enuChartArea.enuChartAreaControlsClose, False, False, fX + fWidth - CInt(nButtonCounter * (nPixelHeightTitleArea - 2)), fY + nPixelHeightTitleArea, nPixelHeightTitleArea - 3, -nPixelHeightTitleArea)

        If mnWindowState <> FormWindowState.Maximized Then
            nButtonCounter = nButtonCounter + 1
            SetChartScale(CChart.enuChartArea.enuChartAreaControlsMaximize, False, False, fX + fWidth - CInt(nButtonCounter * (nPixelHeightTitleArea - 2)), fY + nPixelHeightTitleArea, nPixelHeightTitleArea - 3, -nPixelHeightTitleArea)
        End If

        If mnWindowState <> FormWindowState.Normal Then
            nButtonCounter = nButtonCounter + 1
            SetChartScale(CChart.enuChartArea.enuChartAreaControlsRestore, False, False, fX + fWidth - CInt(nButtonCounter * (nPixelHeightTitleArea - 2)), fY + nPixelHeightTitleArea, nPixelHeightTitleArea - 3, -nPixelHeightTitleArea)
        End If

        If mnWindowState <> FormWindowState.Minimized Then
            nButtonCounter = nButtonCounter + 1
            SetChartScale(CChart.enuChartArea.enuChartAreaControlsMinimize, False, False, fX + fWidth - CInt(nButtonCounter * (nPixelHeightTitleArea - 2)), fY + nPixelHeightTitleArea, nPixelHeightTitleArea - 3, -nPixelHeightTitleArea)
        End If
    End Sub

    ' *** Set chart scales ************************************************************************
    ' regions: moPicture.CreateUserDevScale
    ' logical: moPicture.CreateUserDevScaleEx
    ' this requires three passes.  The first pass does drawing, and can't be
    ' enterred by the second pass, which does mouse checking.  The third pass creates the scales.
    Private Sub CreatePictureScales()
        ' Rebuilds the scale objects on moPicture from matScales, so it must follow
        ' CalculateAreas. Each held handle is destroyed first and reset to 0; since 0 marks "no
        ' scale", a later call does not destroy the same handle again.
        If moPicture Is Nothing Then Exit Sub

        ' Bar Scale
        If Not mlBarScale = 0 Then
            moPicture.DestroyScale(mlBarScale)
            mlBarScale = 0
        End If

        ' Volume Scale
        If Not mlVolumeScale = 0 Then
            moPicture.DestroyScale(mlVolumeScale)
            mlVolumeScale = 0
        End If

        ' Price Scale
        If Not mlPriceScale = 0 Then
            moPicture.DestroyScale(mlPriceScale)
            mlPriceScale = 0
        End If

        ' Price Grid Scale
        If Not mlPriceGridScale = 0 Then
            moPicture.DestroyScale(mlPriceGridScale)
            mlPriceGridScale = 0
        End If

        ' Signals Scale
        If Not mlSignalsScale = 0 Then
            moPicture.DestroyScale(mlSignalsScale)
            mlSignalsScale = 0
        End If

        ' Plot Scale
        If Not mlPlotScale = 0 Then
            moPicture.DestroyScale(mlPlotScale)
            mlPlotScale = 0
        End If

        ' Create Picture scales
        ' hide bar origin so can move up into volume area
        mlBarScale = moPicture.CreateUserDevScaleEx(mbLogScale, _
                                                    matScales(CChart.enuChartArea.enuChartAreaPrice).tDevScale.fOriginX, _
                                                    matScales(CChart.enuChartArea.enuChartAreaPrice).tDevScale.fOriginY + _
                                                    matScales(CChart.enuChartArea.enuChartAreaPrice).tDevScale.fHeight, _
                                                    matScales(CChart.enuChartArea.enuChartAreaPrice).tDevScale.fWidth, _
                                                    -matScales(CChart.enuChartArea.enuChartAreaPrice).tDevScale.fHeight, _
                                                    matScales(CChart.enuChartArea.enuChartAreaPrice).tUserScale.fOriginX, _
                                                    matScales(CChart.enuChartArea.enuChartAreaPrice).tUserScale.fOriginY, _
                                                    matScales(CChart.enuChartArea.enuChartAreaPrice).tUserScale.fWidth, _
                                                    matScales(CChart.enuChartArea.enuChartAreaPrice).tUserScale.fHeight)


        ' Each scale is given the stored origin plus height and the negated height, which moves
        ' the origin to the other edge and flips the sign of the height. The bar scale does this
        ' for the price area with mbLogScale, while volume is always linear.
        mlVolumeScale = moPicture.CreateUserDevScale(matScales(CChart.enuChartArea.enuChartAreaVolume).tDevScale.fOriginX, _
                                                     matScales(CChart.enuChartArea.enuChartAreaVolume).tDevScale.fOriginY + _
                                                     matScales(CChart.enuChartArea.enuChartAreaVolume).tDevScale.fHeight, _
                                                     matScales(CChart.enuChartArea.enuChartAreaVolume).tDevScale.fWidth, _
                                                     -matScales(CChart.enuChartArea.enuChartAreaVolume).tDevScale.fHeight, _
                                                     matScales(CChart.enuChartArea.enuChartAreaVolume).tUserScale.fOriginX, _
                                                     matScales(CChart.enuChartArea.enuChartAreaVolume).tUserScale.fOriginY, _
                                                     matScales(CChart.enuChartArea.enuChartAreaVolume).tUserScale.fWidth, _
                                                     matScales(CChart.enuChartArea.enuChartAreaVolume).tUserScale.fHeight)

        ' The price grid scale covers the price area inset 1 pixel on each side, with X mapped to
        ' 0..1 instead of the bar range.
        mlPriceGridScale = moPicture.CreateUserDevScaleEx(mbLogScale, _
                                                          matScales(CChart.enuChartArea.enuChartAreaPrice).tDevScale.fOriginX + 1, _
                                                          matScales(CChart.enuChartArea.enuChartAreaPrice).tDevScale.fOriginY + _
                                                          matScales(CChart.enuChartArea.enuChartAreaPrice).tDevScale.fHeight, _
                                                          matScales(CChart.enuChartArea.enuChartAreaPrice).tDevScale.fWidth - 2, _
                                                          -matScales(CChart.enuChartArea.enuChartAreaPrice).tDevScale.fHeight, _
                                                          0, _
                                                          matScales(CChart.enuChartArea.enuChartAreaPrice).tUserScale.fOriginY, _
                                                          1, _
                                                          matScales(CChart.enuChartArea.enuChartAreaPrice).tUserScale.fHeight)

        mlPriceScale = moPicture.CreateUserDevScaleEx(mbLogScale, _
                                                      matScales(CChart.enuChartArea.enuChartAreaPriceScale).tDevScale.fOriginX, _
                                                      matScales(CChart.enuChartArea.enuChartAreaPriceScale).tDevScale.fOriginY + _
                                                      matScales(CChart.enuChartArea.enuChartAreaPriceScale).tDevScale.fHeight, _
                                                      matScales(CChart.enuChartArea.enuChartAreaPriceScale).tDevScale.fWidth, _
                                                      -matScales(CChart.enuChartArea.enuChartAreaPriceScale).tDevScale.fHeight, _
                                                      matScales(CChart.enuChartArea.enuChartAreaPriceScale).tUserScale.fOriginX, _
                                                      matScales(CChart.enuChartArea.enuChartAreaPriceScale).tUserScale.fOriginY, _
                                                      matScales(CChart.enuChartArea.enuChartAreaPriceScale).tUserScale.fWidth, _
                                                      matScales(CChart.enuChartArea.enuChartAreaPriceScale).tUserScale.fHeight)

        ' The signal and full-plot scales are created only when signals are visible or at least
        ' one full plot exists; otherwise their handles stay 0.
        If mbSignalsVisible = True Then
            mlSignalsScale = moPicture.CreateUserDevScale(matScales(CChart.enuChartArea.enuChartAreaSignals).tDevScale.fOriginX, _
                                                          matScales(CChart.enuChartArea.enuChartAreaSignals).tDevScale.fOriginY + _
                                                          matScales(CChart.enuChartArea.enuChartAreaSignals).tDevScale.fHeight, _
                                                          matScales(CChart.enuChartArea.enuChartAreaSignals).tDevScale.fWidth, _
                                                          -matScales(CChart.enuChartArea.enuChartAreaSignals).tDevScale.fHeight, _
                                                          matScales(CChart.enuChartArea.enuChartAreaSignals).tUserScale.fOriginX, _
                                                          matScales(CChart.enuChartArea.enuChartAreaSignals).tUserScale.fOriginY, _
                                                          matScales(CChart.enuChartArea.enuChartAreaSignals).tUserScale.fWidth, _
                                                          matScales(CChart.enuChartArea.enuChartAreaSignals).tUserScale.fHeight)

        End If

        ' Full Plot scale
        If mnNumFullPlots > 0 Then
            mlPlotScale = moPicture.CreateUserDevScale(matScales(CChart.enuChartArea.enuChartAreaFullPlot).tDevScale.fOriginX, _
                                                       matScales(CChart.enuChartArea.enuChartAreaFullPlot).tDevScale.fOriginY + _
                                                       matScales(CChart.enuChartArea.enuChartAreaFullPlot).tDevScale.fHeight, _
                                                       matScales(CChart.enuChartArea.enuChartAreaFullPlot).tDevScale.fWidth, _
                                                       -matScales(CChart.enuChartArea.enuChartAreaFullPlot).tDevScale.fHeight, _
                                                       matScales(CChart.enuChartArea.enuChartAreaFullPlot).tUserScale.fOriginX, _
                                                       matScales(CChart.enuChartArea.enuChartAreaFullPlot).tUserScale.fOriginY, _
                                                       matScales(CChart.enuChartArea.enuChartAreaFullPlot).tUserScale.fWidth, _
                                                       matScales(CChart.enuChartArea.enuChartAreaFullPlot).tUserScale.fHeight)
        End If
    End Sub

#End Region


End Class
