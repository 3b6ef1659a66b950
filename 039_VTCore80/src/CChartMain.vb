' Paints two overlays of the chart into off-screen buffers of moPicture: the real-time stats strip
' (background, lock buttons, template label, bid/ask statistics) and the crosshair data values
' window. DrawLocks and DrawRTStats each clear and enable their own buffer, then place text and
' DrawButton bevels inside chart areas whose device rectangles come from matScales.
' UpdateCrossHairs is the public entry for the data window. It calls DrawDataValuesWindow, which
' sizes the value column with GetTextWidthDataWindow, positions the box with
' GetDataValuesWindowCorners, checks it against the crosshair through DrawCrossHairsEx, and then
' draws the frame and two text columns. State shared between calls includes mbShortButtons (set by
' DrawRTStats and ShortButtons, read by DrawLocks), mfDataValuesMaxWidth (the widest value column
' seen so far) and mnCrossHairRec (the record under the crosshair, or -1).
Option Strict Off
Option Explicit On

Imports System.Math
Imports System.Runtime.InteropServices

Imports VTBase80

Imports VTUtility80

Partial Public Class CChart
    Implements INSChart, IOTGraph, IOTDataNotify, IOTAnalyzeNotify, IOTPicture, IOTGraphManager, IOTGraphNotify, IDisposable

#Region "Private Methods"

    ''' <summary>
    ''' Draws the lock controls into mlLocksBuffer. Each of the four controls is drawn only when its
    ''' visible flag is set and its area starts to the right of the RT stats area's right edge
    ''' (lMinX), so a control that would overlap the statistics text is left out.
    ''' </summary>
    Private Sub DrawLocks()

        ' The exit comes before ClearBuffer, so in live-data mode the locks buffer keeps whatever
        ' it last held.
        If goGlobals.Mode = enuMode.enuModeLiveData Then Exit Sub

        With moPicture
            ' Clearing before enabling means every Line, Text and DrawButton call below lands on
            ' an empty buffer instead of on the previous frame.
            .ClearBuffer(mlLocksBuffer)
            .EnableBuffer(mlLocksBuffer, True, 0)

            Dim lOffset As Single
            Dim X As Single, Y As Single
            Dim cx As Single, cy As Single
            Dim txt As String
            Dim Period As CPeriod
            Dim bShort As Boolean
            Dim lMinX As Single
            Dim area As enuChartArea

            ' Outside API mode the fill starts one pixel in from the chart's left edge, and cx
            ' shrinks by the same amount so the right edge does not move; with originX 0, width
            ' 500 and a pixel of 1, the box runs from 1 to 500.
            If .API Then
                lOffset = 0
            Else
                lOffset = mfOnePixelSizeX
            End If

            ' Right edge of the RT stats area; any lock control whose area origin is at or left of
            ' this value is skipped.
            lMinX = matScales(enuChartArea.enuChartAreaRTStats).tDevScale.fOriginX + _
                    matScales(enuChartArea.enuChartAreaRTStats).tDevScale.fWidth

            bShort = mbShortButtons

            'set the bounds and paint the rtstats background
            area = enuChartArea.enuChartAreaBidAsk
            ' The background is as wide as area 0 but only as tall as the bid/ask area plus one
            ' pixel; it is painted only when its colour differs from the chart background, since
            ' an identical fill would change nothing.
            X = matScales(0).tDevScale.fOriginX + lOffset
            Y = matScales(area).tDevScale.fOriginY
            cx = matScales(0).tDevScale.fWidth - lOffset
            cy = matScales(area).tDevScale.fHeight + mfOnePixelSizeY
            If mlColorRTStatsBackground <> mlColorBackground Then
                .Line(enuBoxType.enuBoxSolidBox, X, Y, X + cx, Y + cy, mlColorRTStatsBackground)
            End If

            ' In API mode an empty lock auto-scale area ends the method right after the
            ' background, so the time frame and symbol controls are not drawn either, even when
            ' their flags are set.
            If .API Then
                If matScales(enuChartArea.enuChartAreaLockAutoScale).tDevScale.fWidth <= 0 Then Exit Sub
            End If

            If mbLockTimeframeVisible Then
                area = enuChartArea.enuChartAreaLockTimeFrame

                ' The period comes from the loaded data provider when there is one, otherwise it
                ' is rebuilt from this chart's periodicity and compression.
                If moDP IsNot Nothing Then
                    Period = New CPeriod(moDP.Period)
                Else
                    Period = CProfile.GetPeriod(mnPeriodicity, mnCompression)
                End If

                X = matScales(area).tUserScale.fOriginX
                Y = matScales(area).tUserScale.fOriginY + matScales(area).tUserScale.fHeight

                ' The period description is shown only while the time frame is locked; unlocked,
                ' the label is "P" in short mode or "Period" otherwise, and the two leading spaces
                ' keep the text clear of the button's left edge.
                txt = TIIf(mbLockTimeFrame, "  " & Period.ShortDescriptionTL, TIIf(bShort, "  P", "  Period"))

                If matScales(area).tDevScale.fOriginX > lMinX Then

                    RenderText(area, txt, X, Y, mlColorRTStatsText, 0.0, enuHorizontalJustifyConstants.enuHorizontal_Justify_Left, _
                                   enuTextFormat.enuBottom)

                    ' The button rectangle reaches 2 units past the area on both sides (origin -
                    ' 2, height + 4), so the bevel encloses the text; it is drawn pressed exactly
                    ' while the time frame is locked, and with an arrow.
                    DrawButton(mbLockTimeFrame, _
                               matScales(area).tDevScale.fOriginX, _
                               matScales(area).tDevScale.fOriginY - 2, _
                               matScales(area).tDevScale.fWidth, _
                               matScales(area).tDevScale.fHeight + 4, _
                               mlColorRTStatsBackground, True)
                End If

            End If

            If mbLockSymbolVisible Then
                area = enuChartArea.enuChartAreaLockSymbol

                X = matScales(area).tUserScale.fOriginX
                Y = matScales(area).tUserScale.fOriginY + matScales(area).tUserScale.fHeight

                ' LockSymbolText receives the short-button flag, so the symbol label shrinks
                ' together with the other labels.
                txt = "  " & LockSymbolText(bShort)

                If matScales(area).tDevScale.fOriginX > lMinX Then

                    RenderText(area, txt, X, Y, mlColorRTStatsText, 0.0, enuHorizontalJustifyConstants.enuHorizontal_Justify_Left, _
                               enuTextFormat.enuBottom)

                    ' Same geometry as the time frame button; the pressed state follows
                    ' mbLockSymbol.
                    DrawButton(mbLockSymbol, _
                                matScales(area).tDevScale.fOriginX, _
                                matScales(area).tDevScale.fOriginY - 2, _
                                matScales(area).tDevScale.fWidth, _
                                matScales(area).tDevScale.fHeight + 4, _
                                mlColorRTStatsBackground, True)
                End If

            End If


            area = enuChartArea.enuChartAreaLockAutoScale
            ' The visibility flag and the position test are combined with And, which evaluates
            ' both sides, so matScales is read even when the control is hidden.
            If mbLockAutoScaleVisible And matScales(area).tDevScale.fOriginX > lMinX Then
                X = matScales(area).tUserScale.fOriginX
                Y = matScales(area).tUserScale.fOriginY + matScales(area).tUserScale.fHeight

                ' In short mode the labels collapse to single letters, which is what lets these
                ' controls fit when DrawRTStats has switched mbShortButtons on.
                RenderText(area, TIIf(bShort, TL("  S"), TL("  Scale")), _
                                   X, Y, _
                                   mlColorRTStatsText, 1.0, enuHorizontalJustifyConstants.enuHorizontal_Justify_Left, _
                                   enuTextFormat.enuBottom)

                X = matScales(area).tDevScale.fOriginX + matScales(area).tDevScale.fWidth - 16
                Y = matScales(area).tDevScale.fOriginY + matScales(area).tDevScale.fHeight

                ' The auto-scale button is inverted relative to its flag: it appears pressed when
                ' mbLockAutoScale is False.
                DrawButton(Not mbLockAutoScale, _
                              matScales(area).tDevScale.fOriginX, _
                              matScales(area).tDevScale.fOriginY - 2, _
                              matScales(area).tDevScale.fWidth, _
                              matScales(area).tDevScale.fHeight + 4, _
                              mlColorRTStatsBackground, True)
            End If

            area = enuChartArea.enuChartAreaLockGroup
            If mbLockGroupVisible And matScales(area).tDevScale.fOriginX > lMinX Then
                X = matScales(area).tUserScale.fOriginX
                Y = matScales(area).tUserScale.fOriginY + matScales(area).tUserScale.fHeight

                RenderText(area, TIIf(bShort, TL("G"), TL("Group")), _
                                        X, Y, _
                                        mlColorRTStatsText, 10.0, enuHorizontalJustifyConstants.enuHorizontal_Justify_Left, _
                                        enuTextFormat.enuBottom)

                X = matScales(area).tDevScale.fOriginX + matScales(area).tDevScale.fWidth - 16
                Y = matScales(area).tDevScale.fOriginY + matScales(area).tDevScale.fHeight

                ' The group button is pressed only when the lock type is group; it is inset 5
                ' units on the left and is 6 units narrower, so it ends 1 unit short of the area's
                ' right edge, and it has no arrow.
                DrawButton(mnLockType = enuLockType.enuLockTypeGroup, _
                                                  matScales(area).tDevScale.fOriginX + 5, _
                                                  matScales(area).tDevScale.fOriginY - 2, _
                                                  matScales(area).tDevScale.fWidth - 6, _
                                                  matScales(area).tDevScale.fHeight + 4, _
                                                  mlColorRTStatsBackground, False)
            End If

        End With 'moPicture
    End Sub

    'optional view of RT stats (buttons: time frame, symbol etc.)
    Private Sub DrawRTStats()

        ' As in DrawLocks, live-data mode leaves the bid/ask buffer untouched, including its old
        ' contents.
        If goGlobals.Mode = enuMode.enuModeLiveData Then Exit Sub
        moPicture.ClearBuffer(mlBidAskBuffer)
        moPicture.EnableBuffer(mlBidAskBuffer, True, 0)

        Dim cx As Single
        Dim sText As String
        Dim j As Integer
        Dim lCurrentX As Single
        Dim lCurrentY As Single

        With moPicture
            Dim area As enuChartArea
            Dim lMinX As Single
            Dim bShort As Boolean

            ' The buffer has already been cleared and enabled here, so with no RT data source the
            ' strip is left blank rather than stale.
            If moRTData Is Nothing Then
                Exit Sub
            End If

            area = enuChartArea.enuChartAreaTemplate
            bShort = mbShortButtons

            ' Label precedence is custom, then strategy, then the template's name; short mode
            ' shortens "Template" to "T".
            If moTemplate.Custom Then
                sText = TIIf(bShort, TL(" T: (custom)"), TL(" Template: (custom)"))
            Else
                If moTemplate.StrategyTemplate Then
                    sText = TIIf(bShort, TL(" T: (strategy)"), TL(" Template: (strategy)"))
                Else
                    sText = TIIf(bShort, TL(" T: %1", moTemplate.Name), TL(" Template: %1", moTemplate.Name))
                End If

            End If

            ' The template label needs three things: the dropdown must be visible, the mode must
            ' not be End, and the area's right edge must lie left of area 0's right edge (lMinX).
            If mbTemplateDropdownVisible Then
                If goGlobals.Mode <> enuMode.enuModeEnd Then
                    lMinX = matScales(0).tDevScale.fOriginX + matScales(0).tDevScale.fWidth

                    If matScales(area).tDevScale.fOriginX + matScales(area).tDevScale.fWidth < lMinX Then
                        ' The text is inset 4 pixels from the area's left edge and 1 pixel from
                        ' its origin plus height, and is bottom-aligned.
                        moPicture.Text(sText, _
                                        matScales(area).tDevScale.fOriginX + 4 * mfOnePixelSizeX, _
                                        matScales(area).tDevScale.fOriginY + matScales(area).tDevScale.fHeight + 1 * mfOnePixelSizeY, _
                                        matScales(area).tDevScale.fWidth, Abs(matScales(area).tDevScale.fHeight), _
                                        mlColorRTStatsText, moFont, enuTextFormat.enuBottom)

                        ' The template button is always drawn raised and is inset 2 units on each
                        ' side, with the dropdown arrow.
                        DrawButton(False, _
                                    matScales(area).tDevScale.fOriginX + 2, _
                                    matScales(area).tDevScale.fOriginY - 2, _
                                    matScales(area).tDevScale.fWidth - 4, _
                                    matScales(area).tDevScale.fHeight + 4, _
                                    mlColorRTStatsBackground, True)
                    End If

                End If

            End If

            'if in modes other than esignal we don't need to draw anything else (real time)
            If goGlobals.Mode = enuMode.enuModeDemo Or goGlobals.Mode = enuMode.enuModeEnd Then 'esignal and demo only support RT
                ' Demo and End modes stop after the template label, so bid/ask statistics are
                ' drawn only in the remaining modes.
                Exit Sub
            End If

            area = enuChartArea.enuChartAreaBidAsk
            ' Both conditions are evaluated (And, not AndAlso); a zero-width bid/ask area skips
            ' the statistics entirely.
            If matScales(area).tDevScale.fWidth > 0 And mbShowBidAsk Then
                lCurrentX = matScales(area).tDevScale.fOriginX
                lCurrentY = matScales(area).tDevScale.fOriginY + matScales(area).tDevScale.fHeight
                sText = ""

                ' First pass: concatenate the full-length form of every statistic (last argument
                ' False) only to measure how wide the unabbreviated text would be.
                For j = 0 To mnNumRTFields - 1
                    sText = sText & CType(moRTData, IOTRTData).GetRTStatisticEx(manRTFields(j), mnPeriodicity, mnCompression, False)
                Next j

                ' Hysteresis between the two label styles: switch to short when full text plus 10
                ' pixels per field is wider than the area, and switch back only when text plus 15
                ' pixels per field is below the area's origin plus width. For example, 3 fields, a
                ' pixel of 1, text 400 and area width 420 give 430 > 420, so short mode is on.
                If .TextWidth(sText) + (mnNumRTFields * 10) * mfOnePixelSizeX > _
                        matScales(area).tDevScale.fWidth Then
                    'the label width is longer then the window width
                    mbShortButtons = True
                ElseIf mbShortButtons And (.TextWidth(sText) + (mnNumRTFields * 15) * mfOnePixelSizeX < matScales(area).tDevScale.fOriginX + matScales(area).tDevScale.fWidth) Then
                    mbShortButtons = False
                End If

                For j = 0 To mnNumRTFields - 1
                    ' Second pass draws each statistic in whichever form mbShortButtons now
                    ' selects, so the style chosen above applies already in this frame.
                    sText = CType(moRTData, IOTRTData).GetRTStatisticEx(manRTFields(j), mnPeriodicity, mnCompression, mbShortButtons)

                    cx = .TextWidth(sText)
                    ' Fields are placed left to right, and the first one that would run past the
                    ' area's right edge with its 10-pixel gap ends the method, so later fields are
                    ' dropped rather than wrapped.
                    If lCurrentX + cx + 10 * mfOnePixelSizeX > matScales(area).tDevScale.fOriginX + matScales(area).tDevScale.fWidth Then
                        Exit Sub
                    Else
                        moPicture.Text(sText, _
                                       lCurrentX + 4 * mfOnePixelSizeX, lCurrentY + 1 * mfOnePixelSizeY, _
                                       matScales(area).tDevScale.fWidth, Abs(matScales(area).tDevScale.fHeight), _
                                       mlColorRTStatsText, moFont, enuTextFormat.enuBottom)
                        ' The next field starts after this text plus a fixed 10-pixel gap,
                        ' matching the gap used in the fit test.
                        lCurrentX = lCurrentX + cx + 10 * mfOnePixelSizeX
                    End If
                Next j

            End If

        End With 'moPicture

    End Sub

    ''' <summary>
    ''' Recomputes mbShortButtons from the widths of the short forms of all RT fields and returns
    ''' it. When the picture or RT data is missing, the function returns its default False and
    ''' leaves mbShortButtons unchanged.
    ''' </summary>
    Private Function ShortButtons() As Boolean

        Dim X As Single
        Dim j As Integer
        Dim sText As String

        If moPicture Is Nothing = False And moRTData Is Nothing = False Then

            With moPicture

                For j = 0 To mnNumRTFields - 1
                    ' Unlike the first pass in DrawRTStats, this measures the short forms (last
                    ' argument True).
                    sText = sText & CType(moRTData, IOTRTData).GetRTStatisticEx(manRTFields(j), mnPeriodicity, mnCompression, True)
                Next j

                ' The comparison width is the lock auto-scale area's width, not the bid/ask
                ' area's.
                X = matScales(enuChartArea.enuChartAreaLockAutoScale).tDevScale.fWidth


                ' Short mode is set when text plus 10 pixels per field exceeds that width; for
                ' example, 2 fields with text 150 against a width of 160 give 170 > 160, so short
                ' mode is on.
                mbShortButtons = (.TextWidth(sText) + (mnNumRTFields * 10) * mfOnePixelSizeX) > X

                ShortButtons = mbShortButtons

            End With
        End If

        Return ShortButtons

    End Function

    ''' <summary>
    ''' Draws a bevelled box: a filled rectangle plus four edge lines. Pressed and raised swap the
    ''' edge colours: pressed puts mlEXITCOLOR on the fY + fHeight and fX edges, raised puts it on
    ''' the other two. Outside API mode the fill uses a fixed colour per state; in API mode it uses
    ''' lBackgroundColor, and the pressed state adds two more lines one unit outside the box.
    ''' </summary>
    Private Sub DrawButton(ByVal bDown As Boolean, ByVal fX As Single, ByVal fY As Single, ByVal fWidth As Single, ByVal fHeight As Single, ByVal lBackgroundColor As Integer, ByVal bArrow As Boolean)
        With moPicture

            If Not .API Then
                If bDown Then
                    .Line(enuBoxType.enuBoxSolidBox, fX, fY, fX + fWidth, fY + fHeight, &HFFC0C0C0)
                    .Line(enuBoxType.enuBoxLine, fX, fY + fHeight, fX + fWidth, fY + fHeight, mlEXITCOLOR)
                    .Line(enuBoxType.enuBoxLine, fX, fY, fX, fY + fHeight, mlEXITCOLOR)
                    .Line(enuBoxType.enuBoxLine, fX + fWidth, fY, fX + fWidth, fY + fHeight, &HFFE0E0E0)
                    .Line(enuBoxType.enuBoxLine, fX, fY, fX + fWidth, fY, &HFFE0E0E0)
                Else
                    .Line(enuBoxType.enuBoxSolidBox, fX, fY, fX + fWidth, fY + fHeight, &HFF808080)
                    .Line(enuBoxType.enuBoxLine, fX, fY + fHeight, fX + fWidth, fY + fHeight, &HFFC0C0C0)
                    .Line(enuBoxType.enuBoxLine, fX, fY, fX, fY + fHeight, &HFFC0C0C0)
                    .Line(enuBoxType.enuBoxLine, fX + fWidth, fY, fX + fWidth, fY + fHeight, mlEXITCOLOR)
                    .Line(enuBoxType.enuBoxLine, fX, fY, fX + fWidth, fY, mlEXITCOLOR)
                End If
            Else
                If bDown Then
                    .Line(enuBoxType.enuBoxSolidBox, fX, fY, fX + fWidth, fY + fHeight, lBackgroundColor)
                    .Line(enuBoxType.enuBoxLine, fX, fY + fHeight, fX + fWidth, fY + fHeight, mlEXITCOLOR)
                    .Line(enuBoxType.enuBoxLine, fX, fY, fX, fY + fHeight, mlEXITCOLOR)
                    .Line(enuBoxType.enuBoxLine, fX + fWidth, fY, fX + fWidth, fY + fHeight, &HFFFFFFFF)
                    .Line(enuBoxType.enuBoxLine, fX, fY, fX + fWidth, fY, &HFFFFFFFF)

                    ' Extra pressed-state lines one unit beyond the fY + fHeight edge and one unit
                    ' right of fX, drawn only in API mode.
                    .Line(enuBoxType.enuBoxLine, fX + 1, fY + fHeight + 1, fX + fWidth, fY + fHeight + 1, &HFFA0A0A0)
                    .Line(enuBoxType.enuBoxLine, fX + 1, fY - 1, fX + 1, fY + fHeight + 1, &HFFA0A0A0)
                Else
                    .Line(enuBoxType.enuBoxSolidBox, fX, fY, fX + fWidth, fY + fHeight, lBackgroundColor)
                    .Line(enuBoxType.enuBoxLine, fX, fY + fHeight, fX + fWidth, fY + fHeight, &HFFFFFFFF)
                    .Line(enuBoxType.enuBoxLine, fX, fY, fX, fY + fHeight, &HFFFFFFFF)
                    .Line(enuBoxType.enuBoxLine, fX + fWidth, fY, fX + fWidth, fY + fHeight, mlEXITCOLOR)
                    .Line(enuBoxType.enuBoxLine, fX, fY, fX + fWidth, fY, mlEXITCOLOR)
                End If
            End If

            ' The arrow is a filled triangle 10 units wide and 5 tall, centred 8 units in from the
            ' right edge at the box's mid-height, with its point at Y + 2; it uses
            ' lBackgroundColor, so it contrasts only with the fixed fills used outside API mode.
            If bArrow Then
                Dim X As Single, Y As Single
                'draw small triangle
                X = fX + fWidth - 8
                Y = fY + fHeight / 2
                .Triangle(X - 5, Y - 3, X, Y + 2, X + 5, Y - 3, lBackgroundColor, enuColorFillTypeContansts.enuColorFillSolid)
            End If
        End With
    End Sub

    ''' <summary>
    ''' Copies a 15x15 region of mlTexture to (fX, fY). The locked state uses no source offset,
    ''' while unlocked shifts the source by 22/256 horizontally to pick the neighbouring cell.
    ''' </summary>
    Private Sub DrawLock(ByVal fX As Single, ByVal fY As Single, ByVal bLocked As Boolean)
        Dim X As Single, Y As Single
        If bLocked = False Then
            X = 22 / 256
            Y = 0
        End If
        moPicture.Texture(mlTexture, -1, 131 / 256, 47 / 256, 146 / 256, 62 / 256, X, Y, fX, fY, 15.0, 15.0)
    End Sub

    ''' <summary>
    ''' Widest value-column width seen so far. It only grows between resets, is reset to 0 when the
    ''' pixel size changes or the crosshair leaves the records, and keeps the data window from
    ''' shrinking and jittering as the crosshair moves.
    ''' </summary>
    Private mfDataValuesMaxWidth As Single 'fn: GetTextWidthDataWindow

    ''' <summary>
    ''' Returns the value column width for the data window, or 0 when the crosshair is not over a
    ''' record; DrawDataValuesWindow treats 0 as "draw no window". It first snaps mfCrosshairsX
    ''' through GetPriceCrosshairsX and writes it back, then gets the record index and the crosshair
    ''' value (last output, X) from GetCurrentRecordHighlightedTBO.
    ''' </summary>
    Private Function GetTextWidthDataWindow(ByVal lNumRec As Integer, ByRef adDate() As Date, ByVal bPrice As Boolean) As Single
        Dim X As Single, Y As Single
        Dim cx1 As Single, cx2 As Single, cx3 As Single
        Dim lCurrentTBO As Integer
        Dim eBasePeriodicity As enuPeriodicity
        Dim nBaseCompression As Int16

        mfCrosshairsX = GetPriceCrosshairsX(mfCrosshairsX)

        GetCurrentRecordHighlightedTBO(mbLogScale, mfCrosshairsX, mfCrosshairsY, lCurrentTBO, Y, X)

        ' Both out-of-range cases also reset the stored maximum, so the next valid position starts
        ' measuring from scratch.
        If lCurrentTBO < 0 Then
            mfDataValuesMaxWidth = 0
            GetTextWidthDataWindow = 0
            Exit Function
        ElseIf lCurrentTBO >= lNumRec Then
            mfDataValuesMaxWidth = 0
            GetTextWidthDataWindow = 0
            Exit Function
        End If

        'determine the max width needed for the price/volume text column
        'we keep track of the previous maximum with the global first
        'time we were called (this gets reset everytime the function gets
        'called with different one pixel value)
        If mfOnePixelSizeX <> gfLastOnePixelSizeX Then
            mfDataValuesMaxWidth = 0
            gfLastOnePixelSizeX = mfOnePixelSizeX
        End If

        ' For calculated periods, dates are formatted using the base periodicity and compression
        ' of the data provider's period.
        If (moDP Is Nothing = False) AndAlso CPeriod.IsCalculated(mnPeriodicity) Then
            eBasePeriodicity = moDP.Period.BasePeriodicity
            nBaseCompression = moDP.Period.BaseCompression
        Else
            eBasePeriodicity = mnPeriodicity
            nBaseCompression = mnCompression
        End If

        ' A fixed sample timestamp gives a baseline date width, so the column is never narrower
        ' than a typical formatted date.
        cx1 = Me.moPicture.TextWidth(CUtility.FormatDate(#11/12/2002 12:45:59 AM#, eBasePeriodicity, nBaseCompression))
        ' The record's own date is measured only when the array has at least two elements (UBound
        ' > 0); otherwise its width counts as 0.
        If UBound(adDate) > 0 Then
            cx2 = Me.moPicture.TextWidth(CUtility.FormatDate(adDate(lCurrentTBO), eBasePeriodicity, nBaseCompression))
        Else
            cx2 = 0
        End If

        cx3 = Me.moPicture.TextWidth(TIIf(bPrice, CUtility.FormatPrice(X), CUtility.FormatVolume(X)))

        ' The result is the largest of sample date, record date, value text and stored maximum,
        ' plus 3 padding; for example widths 60, 58 and 45 with a stored 70 return 73, and the
        ' stored value stays 70.
        cx1 = TIIf(cx2 > cx1, cx2, cx1)
        cx1 = TIIf(cx3 > cx1, cx3, cx1)
        cx1 = TIIf(mfDataValuesMaxWidth > cx1, mfDataValuesMaxWidth, cx1)
        If cx1 > mfDataValuesMaxWidth Then mfDataValuesMaxWidth = cx1
        cx1 = cx1 + 3

        GetTextWidthDataWindow = cx1
    End Function

    ''' <summary>
    ''' Fills the rectangle with the data values background, then draws the four edges in
    ''' mlEXITCOLOR. The vertical edges run one unit past fRightBottomY, and the fLeftTopY edge sits
    ''' one unit outside at fLeftTopY - 1.
    ''' </summary>
    Private Sub DrawFrameDataWindow(ByVal fLeftTopX As Single, ByVal fLeftTopY As Single, ByVal fRightBottomX As Single, ByVal fRightBottomY As Single)
        With moPicture
            .Line(enuBoxType.enuBoxSolidBox, fLeftTopX, fLeftTopY, fRightBottomX, fRightBottomY, mlColorDataValuesBackground)
            'and now the frame
            .Line(enuBoxType.enuBoxLine, fRightBottomX, fLeftTopY, fRightBottomX, fRightBottomY + 1, mlEXITCOLOR)
            .Line(enuBoxType.enuBoxLine, fLeftTopX, fRightBottomY, fRightBottomX, fRightBottomY, mlEXITCOLOR)
            .Line(enuBoxType.enuBoxLine, fLeftTopX, fLeftTopY, fLeftTopX, fRightBottomY + 1, mlEXITCOLOR)
            .Line(enuBoxType.enuBoxLine, fLeftTopX, fLeftTopY - 1, fRightBottomX, fLeftTopY - 1, mlEXITCOLOR)
        End With
    End Sub

    ''' <summary>
    ''' Computes the data window rectangle for the current corner setting into the ByRef outputs.
    ''' Returns False, without touching the outputs, when the window is wider than area 1 or taller
    ''' than area 0. It reads moDP.Period, so moDP must not be Nothing.
    ''' </summary>
    Private Function GetDataValuesWindowCorners(ByVal nColumn2 As Integer, ByVal fTextWidth As Single, ByRef fXTopLeft As Single, ByRef fYTopLeft As Single, ByRef fXBottomRight As Single, ByRef fYBottomRight As Single) As Boolean
        Dim fTextHeight As Single
        Dim fActualHeight As Single
        Dim fChartAreaLeft As Single, fChartAreaTop As Single, fChartAreaRight As Single, fChartAreaBottom As Single

        fTextHeight = moPicture.TextHeight("Open")
        'these plus all the plot names are in the data window
        'we now only add what really is displayed here
        fActualHeight = fTextHeight * (TIIf((gbDebug Or mbDebug), 10, 8)) + _
                       (fTextHeight * TIIf(moDP.Period.Calculated, 1, 0)) + 2

        'if it doesn't fit the chart area, return False
        If nColumn2 + fTextWidth > matScales(1).tDevScale.fWidth Then
            GetDataValuesWindowCorners = False
            Exit Function
        ElseIf fActualHeight > Abs(matScales(0).tDevScale.fHeight) Then
            GetDataValuesWindowCorners = False
            Exit Function
        End If

        GetAreaCoordinates(enuChartArea.enuChartAreaPrice, fChartAreaLeft, fChartAreaTop, fChartAreaRight, fChartAreaBottom)

        ' Left corners pull the box left by mfLeftMargin pixels from the price area's left edge,
        ' and right corners push it right by the same amount. Bottom corners end one pixel above
        ' the area bottom. A position value outside these four cases leaves the outputs unchanged
        ' and still returns True.
        Select Case mnUseDataValuesWinPos
            Case enuDataValuesWinPos.enuTopLeftWin
                fXTopLeft = fChartAreaLeft - mfLeftMargin * mfOnePixelSizeX
                fYTopLeft = fChartAreaTop + mfOnePixelSizeY

                'if we have any plots in the price chart area, move all the texts
                'beneeth the names of the plots. Exclude plots with names containing
                'that we don't show in data window(Voted Signals, Dynamic Target)
                For Each plotAny As INSPlottable In matPlotInfo(1).colPlottable
                    ' Plots that are not CPlottableBase always count; CPlottableBase plots count
                    ' only when they display a caption.
                    If (TypeOf plotAny Is CPlottableBase = False) OrElse (DirectCast(plotAny, CPlottableBase).DisplayCaption = True) Then
                        If InStr(plotAny.Name, "Voted Signals") = 0 _
                        AndAlso InStr(plotAny.Name, "Dynamic Target") = 0 Then
                            ' One visible caption is enough to move the window down one text row
                            ' below the plot names row, and Exit For keeps the shift at a single
                            ' row however many plots there are.
                            fYTopLeft = fYTopLeft + fTextHeight
                            Exit For
                        End If
                    End If
                Next

                fXBottomRight = fXTopLeft + nColumn2 + fTextWidth
                fYBottomRight = fYTopLeft + fActualHeight

            Case enuDataValuesWinPos.enuBottomLeftWin
                fXTopLeft = fChartAreaLeft - mfLeftMargin * mfOnePixelSizeX
                fYTopLeft = fChartAreaBottom - mfOnePixelSizeY - fActualHeight

                fXBottomRight = fXTopLeft + nColumn2 + fTextWidth
                fYBottomRight = fYTopLeft + fActualHeight

            Case enuDataValuesWinPos.enuTopRightWin
                fXTopLeft = fChartAreaRight + mfLeftMargin * mfOnePixelSizeX - nColumn2 - fTextWidth
                fYTopLeft = fChartAreaTop + mfOnePixelSizeY

                fXBottomRight = fXTopLeft + nColumn2 + fTextWidth
                fYBottomRight = fYTopLeft + fActualHeight

            Case enuDataValuesWinPos.enuBottomRightWin
                fXTopLeft = fChartAreaRight + mfLeftMargin * mfOnePixelSizeX - nColumn2 - fTextWidth
                fYTopLeft = fChartAreaBottom - mfOnePixelSizeY - fActualHeight

                fXBottomRight = fXTopLeft + nColumn2 + fTextWidth
                fYBottomRight = fYTopLeft + fActualHeight

        End Select

        GetDataValuesWindowCorners = True
    End Function

    ''' <summary>
    ''' Draws the crosshair data window into mlDataValuesBuffer: a frame, a label column and a value
    ''' column at nColumn2. mnCrossHairRec stays -1 unless the window is actually drawn. bOK comes
    ''' from DrawCrossHairsEx, and bRefresh is set True when the window is drawn or the crosshair is
    ''' in the dates area.
    ''' </summary>
    Private Sub DrawDataValuesWindow(ByVal lNumRec As Integer, ByRef afOpen() As Single, ByRef afHigh() As Single, _
                                     ByRef afLow() As Single, ByRef afClose() As Single, ByRef afVolume() As Single, _
                                     ByRef adDate() As Date, ByRef bRefresh As Boolean, ByRef bOK As Boolean)
        Dim fXTopLeft As Single, fYTopLeft As Single
        Dim fXBottomRight As Single, fYBottomRight As Single
        Dim fTextWidth As Single
        Dim fChartHeight As Single, fChartWidth As Single
        Dim sDateOpen As String
        Dim nColumn2 As Integer
        Dim lCurrentTBO As Integer
        Dim lCurrentRec As Integer
        Dim fATR As Single
        Dim fUseValue As Single
        Dim bUsePrice As Boolean
        Dim bUseVolume As Boolean

        mnCrossHairRec = -1 'set default

        'the best time to erase the buffer is just before drawing stuff on it
        moPicture.ClearBuffer(mlDataValuesBuffer)
        ' The buffer is cleared before this check, so turning crosshairs off also erases the last
        ' window.
        If mbCrosshairs = False Then Exit Sub

        bUsePrice = True

        'determine the max width needed for the price/volume text column
        fTextWidth = GetTextWidthDataWindow(lNumRec, adDate, bUsePrice)
        ' A zero width means the crosshair is not over a record, so the window is left empty.
        If fTextWidth = 0 Then Exit Sub

        'and enable drawing on the proper buffer
        'this will put all subsequent drawings on this buffer (to memory)
        moPicture.EnableBuffer(mlDataValuesBuffer, True, 0)

        'width of the widest label plus space in between
        If moDP.Period.Calculated Then
            nColumn2 = CInt(moPicture.TextWidth("CloseDate")) + 11
        Else
            nColumn2 = CInt(moPicture.TextWidth("Volume")) + 11
        End If

        ' When the window does not fit, the buffer stays enabled but empty.
        If Not GetDataValuesWindowCorners(nColumn2, fTextWidth, fXTopLeft, fYTopLeft, fXBottomRight, fYBottomRight) Then
            Exit Sub
        End If

        'Verify that the datawindow is not under the crosshair.
        bOK = DrawCrossHairsEx(fXTopLeft, fYTopLeft, fXBottomRight, fYBottomRight, lNumRec, lCurrentTBO, lCurrentRec, bUsePrice, bUseVolume, fUseValue, bRefresh)

        If bOK = False Then
            Exit Sub
        End If

        'now see if we need to wipe out some stuff
        If WithinArea(enuChartArea.enuChartAreaDates, mfCrosshairsX, mfCrosshairsY, False) Then
            'we are inside the date scroll area in the x axes, return
            bRefresh = True
            Exit Sub
        End If

        'we did not exit so there will be a data window
        mnCrossHairRec = lCurrentRec

        'now that we have the rectangle
        'do frame first so it will get overwritten by the CrossHairs
        DrawFrameDataWindow(fXTopLeft, fYTopLeft, fXBottomRight, fYBottomRight)

        fChartWidth = matScales(0).tDevScale.fWidth
        fChartHeight = Abs(matScales(0).tDevScale.fHeight)

        'first column draws the text, second column draws the value
        If moDP.Period.Calculated Then
            sDateOpen = TL("Date") & vbCrLf & TL("CloseDate") & vbCrLf & TL("Open") & vbCrLf & _
                TL("High") & vbCrLf & TL("Low") & vbCrLf & TL("Close") & vbCrLf & TL("Volume") & vbCrLf & _
                TL("ATR") & vbCrLf & TIIf(bUsePrice, TL("Price"), TL("Value"))
        Else
            sDateOpen = TL("Date") & vbCrLf & TL("Open") & vbCrLf & _
                TL("High") & vbCrLf & TL("Low") & vbCrLf & TL("Close") & vbCrLf & TL("Volume") & vbCrLf & _
                TL("ATR") & vbCrLf & TIIf(bUsePrice, TL("Price"), TL("Value"))
        End If
        If gbDebug Or mbDebug Then
            sDateOpen = sDateOpen & vbCrLf & TL("TBO") & vbCrLf & TL("Rec")
        End If

        moPicture.Text(sDateOpen, _
                       fXTopLeft + 3, _
                       fYTopLeft, _
                       fChartWidth, Abs(fChartHeight), mlColorDataValuesText, moFont, enuTextFormat.enuBottom)

        ' ATR is read only for a record inside the provider's range; otherwise the row shows 0.
        If lCurrentRec >= 0 And lCurrentRec < moDP.NumRec Then
            fATR = moDP.ATR(lCurrentRec)
        End If

        Dim eBasePeriodicity As enuPeriodicity
        Dim nBaseCompression As Integer

        ' Same base periodicity choice as in GetTextWidthDataWindow, so the drawn dates match the
        ' widths that were measured.
        If (moDP Is Nothing = False) AndAlso CPeriod.IsCalculated(mnPeriodicity) Then
            eBasePeriodicity = moDP.Period.BasePeriodicity
            nBaseCompression = moDP.Period.BaseCompression
        Else
            eBasePeriodicity = mnPeriodicity
            nBaseCompression = mnCompression
        End If

        sDateOpen = CUtility.FormatDate(adDate(lCurrentRec), eBasePeriodicity, nBaseCompression)
        If moDP.Period.Calculated Then
            sDateOpen = sDateOpen & vbCrLf & CUtility.FormatDate(moDP.CloseDate(lCurrentRec), eBasePeriodicity, nBaseCompression)
        End If

        ' Values follow the label order: date, optional close date, OHLC, volume, then ATR.
        sDateOpen = sDateOpen & vbCrLf & CUtility.FormatPrice(afOpen(lCurrentRec)) & vbCrLf & _
                    CUtility.FormatPrice(afHigh(lCurrentRec)) & vbCrLf & CUtility.FormatPrice(afLow(lCurrentRec)) & vbCrLf & _
                    CUtility.FormatPrice(afClose(lCurrentRec)) & vbCrLf & CUtility.FormatVolume(afVolume(lCurrentRec)) & vbCrLf & _
                    CUtility.FormatNumberEx(fATR)

        ' The last row is formatted as a price when bUsePrice is set, as a volume when bUseVolume
        ' is set, and otherwise as a plain number.
        If bOK Then sDateOpen = sDateOpen & vbCrLf & _
                    TIIf(bUsePrice, CUtility.FormatPrice(fUseValue), TIIf(bUseVolume, CUtility.FormatVolume(fUseValue), CUtility.FormatNumberEx(fUseValue)))

        If gbDebug Or mbDebug Then
            ' Debug rows add the raw TBO and record indexes, matching the two extra labels and the
            ' extra height.
            sDateOpen = sDateOpen & vbCrLf & lCurrentTBO & vbCrLf & lCurrentRec
        End If

        moPicture.Text(sDateOpen, _
                       fXTopLeft + nColumn2, _
                       fYTopLeft, _
                       fChartWidth, Abs(fChartHeight), mlColorDataValuesText, moFont, enuTextFormat.enuBottom)

        bRefresh = True

    End Sub

    ''' <summary>
    ''' Public entry that redraws the crosshair data window. bOK is False when there is no data
    ''' provider, and both flags are left unchanged when the picture does not exist yet.
    ''' </summary>
    Public Sub UpdateCrossHairs(ByRef bRefresh As Boolean, ByRef bOK As Boolean)

        Dim sNativeCallStack As String = String.Empty
        Try

            If moPicture Is Nothing Then Exit Sub 'if the chart is not fully loaded yet
            If moDP Is Nothing Then
                bOK = False
                Exit Sub
            End If

            bRefresh = True

            'GdiPlus chart
            If TypeOf (moPicture) Is CGDIPlus Then

                DrawDataValuesWindow(moDP.NumRec, moDP.ArrOpen, moDP.ArrHigh, moDP.ArrLow, moDP.ArrClose, moDP.ArrVolume, moDP.ArrDate, bRefresh, bOK)

                moPicture.DrawBuffer(mlDataValuesBuffer)
                DirectCast(moPicture, CGDIPlus).RenderBuffer(mlDataValuesBuffer)

                Exit Sub

            End If

            'old chart 
            moPicture.BufferDrawing = False

            DrawDataValuesWindow(moDP.NumRec, moDP.ArrOpen, moDP.ArrHigh, moDP.ArrLow, moDP.ArrClose, moDP.ArrVolume, moDP.ArrDate, bRefresh, bOK)

            moPicture.BufferDrawing = True

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeCallStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeCallStack, False)
        End Try
    End Sub


#End Region

End Class
