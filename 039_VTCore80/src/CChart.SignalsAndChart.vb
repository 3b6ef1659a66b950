' Draws one price chart from a single data series, plus the trade-signal glyphs and trading lines
' laid over it. DrawChart takes the arrays from moDP and flags the chart dirty when the newest bar
' leaves the last scale or its date changes. It then has DrawChartIntoBuffers rebuild the scale
' and the back, bar and volume buffers, and paints record-indexed slices of the bar, volume and
' signal buffers before the fixed layers. The mbDirty and mbDirtyScale flags decide how much is
' rebuilt, and both are cleared after each rebuild. DrawSig sends one signal word to
' DrawPendingSignal, DrawSigOrder and DrawSignalArrow, which size their glyph with
' CalculateSignalArea and report the lines and vertices they emitted through ByRef counters.
' GetTradingLine scans back from a signal to the record where the line starts and clips the span
' to mlTBOLeftDate..mlTBORightDate.
#Region " Imports "
Imports System.Drawing.Printing
Imports System.Windows
Imports System.Windows.Forms
Imports VTBase80
Imports VTVBA80
Imports VTUtility80
Imports System.Drawing
Imports VTPatternEngine80
Imports VTUIControls80
Imports VTProcess80
Imports VTIndicators80
Imports VTVotingEngine80
Imports VTTextBox80
Imports VTEditor80
Imports VTBase80.OmegaTalk
Imports VTGraphs80
Imports VTExchangeMgr80

#End Region

Partial Public Class CChart : Implements INSChart, IOTGraph, IOTDataNotify, IOTAnalyzeNotify, IOTPicture, IOTGraphManager, IOTGraphNotify, IDisposable


#Region " Member Variables "


#End Region

#Region " Interface Implementations "
#Region " INSChart "

#End Region '/ INSChart

#End Region '/ Interface Implementations

#Region " Private Methods "

    'Returns true if tradingLine should be drawn, false otherwise. 
    'If true returns information on section to draw and entry/exit color
    Private Function GetTradingLine(ByVal n As Int32, ByRef anSig() As Int32, ByRef alTBO() As Int32, ByVal lNumSignals As Int32, ByRef lTBO1 As Int32, ByRef lTBO2 As Int32, ByVal bPendingSignals As Boolean, ByRef bLong As Boolean, ByRef bDropDown As Boolean) As Boolean

        ' A line needs a start record before or at n, so index 0 or less yields False; on every
        ' False return the ByRef outputs keep whatever the caller passed in.
        If n <= 0 Then
            Return False
        End If


        ' With exit delays shown, the test uses &HC01B0 instead of SIG_TYPE_MASK_INI, so records
        ' that carry only those extra bits can still end a line.
        Dim mask As Int32 = TIIf(mbShowExitDelays, &HC01B0, SIG_TYPE_MASK_INI)

        'Only draw exit/entry if an no amount of the original signal is showing
        If (anSig(n) And mask) = 0 Then
            ' Record n has none of the masked bits, so it does not end a trading line.
            Return False
        End If
        ' A record with any &H3800 bit together with any exit-type bit ends no line.
        If (anSig(n) And &H3800) <> 0 Then
            If (anSig(n) And SIG_TYPE_MASK_INI) <> 0 Then
                Return False
            End If
        End If
        If mbShowEntryDelays Then
            ' In entry-delay mode, a record with both an &HF000000 bit and the &H100000 bit draws
            ' a line only when pending signals are requested and the record has a pending type.
            If ((anSig(n) And &HF000000) <> 0) And ((anSig(n) And &H100000) <> 0) Then
                If bPendingSignals = False Or GetThePendingSignalType(anSig(n)) = PENDING_SIGNAL_TYPE_NULL Then
                    Return False
                End If
            End If
        End If

        'Find the previous signal
        Dim i As Int32
        ' In entry-delay mode the scan starts at n itself, so an &H30000 order on the same record
        ' can be the start; otherwise it begins one record earlier.
        If mbShowEntryDelays Then
            i = n
        Else
            i = n - 1
        End If

        While i >= 0
            ' A record before n whose exit-type bits are exactly &H10 stops the scan, whatever the
            ' mode.
            If (anSig(i) And SIG_TYPE_MASK_INI) = &H10 AndAlso i < n Then
                Exit While

            ElseIf mbShowEntryDelays Then
                ' Entry-delay mode skips records that have no &H30000 bit or that have an &H3800
                ' bit, and stops at the first record with an &H30000 bit and no &H3800 bit.
                If ((anSig(i) And &H30000) = 0) OrElse ((anSig(i) And &H3800) <> 0) Then
                    'continue
                Else
                    Exit While
                End If

            ElseIf ((anSig(i) And 7) = 0) OrElse ((anSig(i) And &H30000) <> 0) Then
                'continue
            Else
                ' Otherwise the scan stops at the first record that has one of the low three bits
                ' and no &H30000 bit.
                Exit While
            End If

            i -= 1
        End While

        If i < 0 Then
            ' No start record exists at or before n, so no line is drawn.
            Return False
        End If

        'determine if the previous signal is a long or a short
        If mbShowEntryDelays Then
            ' The start is long when bit 1 or bit &H10000 is set on it; bLong is only set on the
            ' paths that go on to return True or the zero-length False.
            bLong = ((anSig(i) And 1) <> 0) OrElse ((anSig(i) And &H10000) <> 0)
        Else
            bLong = ((anSig(i) And 1) <> 0) OrElse ((anSig(i) And &H10000) <> 0)
        End If

        Dim iExit As Int32 = anSig(n) And SIG_TYPE_MASK_INI
        Dim iEntry As Int32 = anSig(n) And &HF000000

        ' Booleans joined by And: bDropDown is False when all four &HF000000 bits are set or when
        ' the exit bits fill SIG_TYPE_MASK_INI.
        bDropDown = ((iEntry <> &HF000000) And (iExit <> SIG_TYPE_MASK_INI))
        ' The line runs from the TBO of the start record to the TBO of record n.
        lTBO1 = alTBO(i)
        lTBO2 = alTBO(n)

        ' A start and end on the same TBO would give a zero-length line, so False is returned.
        If lTBO1 <> lTBO2 Then

            ' The end lies right of the visible window, so it is clipped and no drop-down is
            ' drawn. Example: start TBO 90, end TBO 130, window 100..120 gives lTBO1 = 100, lTBO2
            ' = 120 and bDropDown = False.
            If lTBO2 > mlTBORightDate Then
                lTBO2 = mlTBORightDate
                bDropDown = False
            End If

            ' Only the left end is clipped here; the drop-down flag stays as computed.
            If lTBO1 < mlTBOLeftDate Then
                lTBO1 = mlTBOLeftDate
            End If

        Else
            Return False
        End If

        Return True

    End Function

    ''' <summary>
    ''' Draws every glyph for one signal word at (fX, fY) in a fixed order: pending marker, delay
    ''' order lines, new-signal arrow, exit mark. The counters return the sum of what each part
    ''' emitted.
    ''' </summary>
    Private Sub DrawSig(ByVal lSig As Int32, ByVal bPendingSignals As Boolean, ByRef fX As Single, ByRef fY As Single, ByVal bDrawReinforceSig As Boolean, ByRef lNumLines As Int32, ByRef lNumVertices As Int32)

        Dim lNewSig As Int32
        Dim lNumLines2 As Int32
        Dim lNumVertices2 As Int32
        Dim lSigType As Int32
        Dim lExitType As Int32


        ' Counters are reset first, so a zero signal reports zero lines and zero vertices.
        lNumLines = 0
        lNumVertices = 0

        If lSig = 0 Then Exit Sub

        lSigType = GetThePendingSignalType(lSig)

        ' After the pending marker is drawn, bit 1 (positive pending type) or bit 2 (otherwise) is
        ' cleared. This keeps the arrow DrawPendingSignal already drew from being drawn again
        ' below. Example: a positive type turns &H201 into &H200.
        If bPendingSignals And (lSigType <> PENDING_SIGNAL_TYPE_NULL) Then
            DrawPendingSignal(lSig, fX, fY, lNumLines2, lNumVertices2)
            lSig = lSig And Not TIIf(lSigType > 0, 1, 2)
            lNumLines = lNumLines + lNumLines2
            lNumVertices = lNumVertices + lNumVertices2
        End If

        ' A signal carrying &H100000 draws only its pending marker.
        If (lSig And &H100000) Then Exit Sub

        ' &H607 keeps bits 1, 2 and 4 and the &H200 and &H400 variants that DrawSigType turns into
        ' arrows.
        lNewSig = lSig And &H607
        lExitType = lSig And SIG_TYPE_MASK_INI

        ' Any entry or exit order bit sends the word to DrawSigOrder, which checks the show-delay
        ' settings itself.
        If (lSig And (&HC0000 Or &H30000)) Then
            DrawSigOrder(lSig, fX, fY, lNumLines2, lNumVertices2)
            lNumLines = lNumLines + lNumLines2
            lNumVertices = lNumVertices + lNumVertices2
        End If

        If lNewSig Then
            ' The new-signal arrow is skipped when an &H30000 bit is set with no &H0C0000 bit,
            ' because the order line already marks that record.
            If (lSig And &H30000) = 0 OrElse (lSig And &HC0000) Then
                ' The arrow is drawn when reinforcement arrows are allowed, when the exit bits
                ' fill the whole mask, or when the new signal has neither the &H200 nor the &H400
                ' bit.
                If bDrawReinforceSig Or ((lExitType And SIG_TYPE_MASK_INI) = SIG_TYPE_MASK_INI) Or ((lNewSig And &H600) = 0) Then
                    ' The full word is passed, and DrawSigType picks the first matching bit in its
                    ' priority order.
                    DrawSignalArrow(lSig, fX, fY, lNumLines2, lNumVertices2)
                    lNumLines = lNumLines + lNumLines2
                    lNumVertices = lNumVertices + lNumVertices2
                End If
            End If
        End If

        'Standard signal
        If lExitType Then
            'Do not draw exit signals with no new signal unless its accepted reversal,
            'refired turn, or exit signal refired
            If lExitType = SIG_TYPE_MASK_INI Then
                'exit reinforcement
                Exit Sub
            ElseIf (lExitType = &H10) And lNewSig Then
                'necessary to keep new signals of a specific order type from drawing
                'over a previous opposite signal that is being stopped or refired.
                Exit Sub
            Else
                ' Only the exit-type bits are passed, so new-signal bits cannot change which glyph
                ' DrawSigType picks.
                DrawSignalArrow(lExitType, fX, fY, lNumLines2, lNumVertices2)
                lNumLines = lNumLines + lNumLines2
                lNumVertices = lNumVertices + lNumVertices2
            End If
        End If

    End Sub

    ''' <summary>
    ''' Draws pending signal for given signal and position
    ''' </summary>
    ''' <param name="lSig">Signal to draw as pending</param>
    ''' <param name="fX">X position</param>
    ''' <param name="fY">Y position</param>
    ''' <param name="lNumLines">Number of lines needed to draw it</param>
    ''' <param name="lNumVertices">Number of vertices needed to draw it</param>
    Private Sub DrawPendingSignal(ByVal lSig As Int32, ByVal fX As Single, ByVal fY As Single, ByRef lNumLines As Int32, ByRef lNumVertices As Int32)
        ' Draws the solid arrow for the pending direction, then an ellipse inside the signal area.
        Dim fLeft As Single
        Dim fTop As Single
        Dim fWidth As Single
        Dim fHeight As Single
        Dim fPenWidth As Single
        Dim fPenHeight As Single
        Dim lNumLines2 As Int32
        Dim lNumVertices2 As Int32
        Dim lSigType As Int32

        lNumLines = 0
        lNumVertices = 0
        lSigType = GetThePendingSignalType(lSig)
        If lSigType = PENDING_SIGNAL_TYPE_NULL Then Exit Sub
        ' The word is reduced to 1 for a positive pending type and 2 otherwise, which DrawSigType
        ' maps to the long or short-cover arrow and which selects the ellipse below.
        lSig = TIIf(lSigType > 0, 1, 2)

        DrawSignalArrow(lSig, fX, fY, lNumLines2, lNumVertices2)
        lNumLines = lNumLines + lNumLines2
        lNumVertices = lNumVertices + lNumVertices2

        ' Example: fLeft 0, fWidth 12, fTop 0, fHeight 9. A long ellipse spans x 2..10 and y 6..0;
        ' a short one spans x 2..10 and y 9..3.
        CalculateSignalArea(fX, fY, fLeft, fTop, fWidth, fHeight)
        ' The pen size of the signals area is passed to Ellipse as its stroke size.
        CalculatePixelInUserScale(enuChartArea.enuChartAreaSignals, fPenWidth, fPenHeight)
        If lSig = 1 Then
            moPicture.Ellipse(fLeft + fWidth / 6, fTop + (((2 * fHeight) / 3)), fLeft + ((5 * fWidth) / 6), fTop, mlLONGCOLOR, -1, fPenWidth, fPenHeight, lNumLines2)
        Else
            moPicture.Ellipse(fLeft + fWidth / 6, fTop + (fHeight), fLeft + ((5 * fWidth) / 6), fTop + (fHeight / 3), mlSHORTCOLOR, -1, fPenWidth, fPenHeight, lNumLines2)
        End If
        ' Outside API mode, each segment count Ellipse reports is counted as four lines and four
        ' vertices in the totals.
        If moPicture.API = False Then
            lNumLines = lNumLines + (lNumLines2 * 4)
            lNumVertices = lNumVertices + (lNumLines2 * 4)
        End If
    End Sub

    ''' <summary>
    ''' Draws lines to refire/stop signals
    ''' </summary>
    ''' <param name="nSig">Signal to draw</param>
    ''' <param name="fX">X Position</param>
    ''' <param name="fY">Y Position</param>
    ''' <param name="lNumLines">Number of lines needed to draw it</param>
    ''' <param name="lNumVertices">Number of vertices needed to draw it</param>
    Private Sub DrawSigOrder(ByVal nSig As Int32, ByVal fX As Single, ByVal fY As Single, ByRef lNumLines As Int32, ByRef lNumVertices As Int32)
        ' Draws the delay markers for a record: a vertical line for a pending entry order and a
        ' diagonal for a pending exit order, each only when its setting is on.
        Dim fPenWidth As Single
        Dim fPenHeight As Single
        Dim fLeft As Single
        Dim fTop As Single
        Dim fWidth As Single
        Dim fHeight As Single
        Dim lSigType As Int32

        lNumLines = 0
        lNumVertices = 0
        lSigType = nSig And &HF000000
        CalculateSignalArea(fX, fY, fLeft, fTop, fWidth, fHeight)

        If mbShowEntryDelays Then    'If Show Last Entry Delay in Charts is turned off in user settings then don't draw it
            ' Draw the pre-Entry signal order
            lSigType = nSig And &H30000
            ' Only one of the two &H30000 bits may be set; with both set, no entry line is drawn.
            If lSigType = &H10000 Or lSigType = &H20000 Then
                If lSigType = &H10000 Then
                    ' Long entry orders are drawn from top to bottom in the long color and short
                    ' ones from bottom to top in the short color, both spanning the full glyph
                    ' height at fX.
                    moPicture.Line(0, fX, fTop, fX, fTop + fHeight, mlLONGCOLOR)
                Else
                    moPicture.Line(0, fX, fTop + fHeight, fX, fTop, mlSHORTCOLOR)
                End If
                lNumLines = lNumLines + 1
            End If

        End If

        If mbShowExitDelays Then     'If Show Delays in Charts is turned off in user settings then don't draw it
            ' Draw the pre-exit signal order
            lSigType = nSig And &HC0000
            ' The exit-order diagonal covers the middle half of the area and is drawn only when
            ' the record has no exit-type bits, since an actual exit gets its mark in DrawSig's
            ' exit branch.
            If (lSigType = &H40000 Or lSigType = &H80000) And (nSig And SIG_TYPE_MASK_INI) = 0 Then
                moPicture.Line(0, fLeft + (fWidth / 4), fTop + (fHeight / 4), fLeft + fWidth - (fWidth / 4), fTop + fHeight - (fHeight / 4), mlEXITCOLOR)
                lNumLines = lNumLines + 1
            End If
        End If

    End Sub

    ''' <summary>
    ''' Fetches numeric value of signal
    ''' </summary>
    ''' <param name="lSig">Signal value after shift</param>
    ''' <returns>Numeric value of signal</returns>
    Private Function DrawSigType(ByVal lSig As Int32) As enuSignals
        ' Maps a signal word to one arrow kind by priority: bit 1, then bit 2, then &H200, then
        ' &H400, then exit bits that are nonzero but do not fill SIG_TYPE_MASK_INI. Example: &H201
        ' gives eLong. Exit bits that fill the whole mask give 0, and nothing is drawn.
        Dim lSignalEnum As Int32

        If lSig = 0 Then
            lSignalEnum = 0
        ElseIf (lSig And 1) Then
            lSignalEnum = enuSignals.eLong
        ElseIf (lSig And 2) Then
            lSignalEnum = enuSignals.eShortCover
        ElseIf (lSig And &H200) Then
            lSignalEnum = &H200&
        ElseIf (lSig And &H400) Then
            lSignalEnum = &H400&
        ElseIf (lSig And SIG_TYPE_MASK_INI) And ((lSig And SIG_TYPE_MASK_INI) <> SIG_TYPE_MASK_INI) Then
            lSignalEnum = enuSignals.eClosePosition
        Else
            lSignalEnum = 0
        End If

        Return lSignalEnum
    End Function

    ''' <summary>
    ''' Draws arrow to indicate signal
    ''' </summary>
    ''' <param name="nSignal">Numeric value of signal to draw</param>
    ''' <param name="fX">X position to draw</param>
    ''' <param name="fY">Y position to draw</param>
    ''' <param name="lNumLines">Number of lines needed to draw it</param>
    ''' <param name="lNumVertices">Number of vertices needed to draw it</param>
    Private Sub DrawSignalArrow(ByVal nSignal As Int32, ByVal fX As Single, ByVal fY As Single, ByRef lNumLines As Int32, ByRef lNumVertices As Int32)
        ' Draws one glyph in the signal area: a triangle pointing toward fTop + fHeight for the
        ' long kinds, a mirrored triangle for the short kinds, and an exit-colored diagonal for a
        ' closed position.
        Dim fWidth As Single
        Dim fHeight As Single
        Dim fLeft As Single
        Dim fTop As Single
        Dim nSigType As VTBase80.enuSignals

        lNumLines = 0
        lNumVertices = 0
        CalculateSignalArea(fX, fY, fLeft, fTop, fWidth, fHeight)
        nSigType = DrawSigType(nSignal)
        ' The long and short groups each hold the plain kind, which is filled with its color, and
        ' the &H200 or &H400 kind, which is filled with the background.
        If nSigType = VTBase80.enuSignals.eLong = True Or nSigType = &H200 = True Then     '// BUY, NEW_BUY
            If nSigType = VTBase80.enuSignals.eLong Then
                moPicture.Triangle(fLeft, fTop, fLeft + (fWidth / 2), fTop + fHeight, fLeft + fWidth, fTop, mlLONGCOLOR, mlLONGCOLOR)
                ' Outside API mode a triangle counts as 3 lines and 2 vertices; in API mode
                ' nothing is counted.
                If moPicture.API = False Then
                    lNumLines = 3
                    lNumVertices = 2
                Else
                    lNumLines = 0
                    lNumVertices = 0
                End If
            Else
                ' This variant is drawn hollow: outlined in the long color and filled with the
                ' background, while the plain long signal is filled with the long color.
                moPicture.Triangle(fLeft, fTop, fLeft + (fWidth / 2), fTop + fHeight, fLeft + fWidth, fTop, mlLONGCOLOR, mlColorBackground)
                If moPicture.API = False Then
                    lNumLines = 3
                    lNumVertices = 2
                Else
                    lNumLines = 0
                    lNumVertices = 0
                End If
            End If
        ElseIf nSigType = VTBase80.enuSignals.eShortCover Or nSigType = &H400 Then      '// SELL, NEW_SELL
            If nSigType = VTBase80.enuSignals.eShortCover Then
                moPicture.Triangle(fLeft, fTop + fHeight, fLeft + (fWidth / 2), fTop, fLeft + fWidth, fTop + fHeight, mlSHORTCOLOR, mlSHORTCOLOR)
                If moPicture.API = False Then
                    lNumLines = 3
                    lNumVertices = 2
                Else
                    lNumLines = 0
                    lNumVertices = 0
                End If
            Else
                moPicture.Triangle(fLeft, fTop + fHeight, fLeft + (fWidth / 2), fTop, fLeft + fWidth, fTop + fHeight, mlSHORTCOLOR, mlColorBackground)
                If moPicture.API = False Then
                    lNumLines = 3
                    lNumVertices = 2
                Else
                    lNumLines = 0
                    lNumVertices = 0
                End If
            End If
        ElseIf nSigType = VTBase80.enuSignals.eClosePosition Then        '// FINI
            moPicture.Line(38, fLeft + fWidth / 4, fTop + (fHeight / 4), fLeft + fWidth - (fWidth / 4), fTop + fHeight - ((fHeight / 4)), mlEXITCOLOR) 'Draws dotted line instead of regular exit line
            ' The exit diagonal counts as 2 vertices outside API mode and as 1 line in API mode,
            ' the reverse of how triangles are counted.
            If moPicture.API = False Then
                lNumLines = 0
                lNumVertices = 2
            Else
                lNumLines = 1
                lNumVertices = 0
            End If
        Else
            lNumLines = 0
            lNumVertices = 0
        End If
    End Sub

    ''' <summary>
    ''' Return area for given signal
    ''' </summary>
    ''' <param name="fMidX">X position</param>
    ''' <param name="fBottomY">Y position</param>
    ''' <param name="fX">Top left corner X value</param>
    ''' <param name="fY">Top left corner Y value</param>
    ''' <param name="fWidth">Width of area to draw</param>
    ''' <param name="fHeight">Height of area to draw</param>
    Private Sub CalculateSignalArea(ByVal fMidX As Single, ByVal fBottomY As Single, ByRef fX As Single, ByRef fY As Single, ByRef fWidth As Single, ByRef fHeight As Single)
        ' Sizes a signal glyph from the scale of the signals area and centers it horizontally on
        ' fMidX.
        Dim fLeftX As Single
        Dim fLeftY As Single
        Dim fRightX As Single
        Dim fRightY As Single
        Dim fUserRightY As Single
        Dim fUserRightX As Single
        Dim fPenHeight As Single
        Dim fPenWidth As Single
        Dim lDevHeight As Single
        Dim lDevWidth As Single

        Dim fUserX As Single
        Dim fUserY As Single
        Dim fDevHeight As Single
        Dim fDevWidth As Single

        ' The two conversions with False give fPenWidth and fPenHeight as the span between the
        ' points (0,0) and (1,1).
        ConvertCoordinates(enuChartArea.enuChartAreaSignals, False, 0, 0, fUserX, fUserY)

        ConvertCoordinates(enuChartArea.enuChartAreaSignals, False, 1, 1, fUserRightX, fUserRightY)
        fPenWidth = Math.Abs(fUserRightX - fUserX)
        fPenHeight = Math.Abs(fUserRightY - fUserY)


        ' The two conversions with True give lDevWidth and lDevHeight as the same span.
        ConvertCoordinates(enuChartArea.enuChartAreaSignals, True, 0, 0, fLeftX, fLeftY)
        ConvertCoordinates(enuChartArea.enuChartAreaSignals, True, 1, 1, fRightX, fRightY)
        lDevWidth = Math.Abs(fRightX - fLeftX)
        lDevHeight = Math.Abs(fRightY - fLeftY)
        fDevWidth = lDevWidth * fPenWidth
        fDevHeight = lDevHeight * fPenHeight

        ' The smaller of lDevWidth and lDevHeight picks the branch. Example: pens 0.5 and 2,
        ' lDevWidth 20, lDevHeight 10 gives the Else branch: fWidth = (10 - 4) * 0.5 = 3 and
        ' fHeight = 20 * 0.5 - 8 = 2.
        If lDevWidth < lDevHeight Then
            fWidth = fDevHeight - (4 * fPenWidth)
            fHeight = (lDevWidth - 4) * fPenHeight
        Else
            fWidth = (lDevHeight - 4) * fPenWidth
            fHeight = fDevWidth - (4 * fPenHeight)
        End If

        ' The glyph is never smaller than four pen units on either axis. In the example, fWidth
        ' stays 3 (minimum 2) and fHeight rises to 8.
        If fWidth < (fPenWidth * 4) Then
            fWidth = (fPenWidth * 4)
        End If

        If fHeight < (fPenHeight * 4) Then
            fHeight = (fPenHeight * 4)
        End If

        fX = fMidX - (fWidth / 2)
        ' The glyph is centered vertically on fBottomY + fDevWidth / 2. In the example, fX = fMidX
        ' - 1.5 and fY = fBottomY + 5 - 4.
        fY = fBottomY + (fDevWidth / 2) - (fHeight / 2)
    End Sub
    ''' <summary>
    ''' Finds the price range and largest volume within the visible TBO window, then pads the range
    ''' and applies the user's price offset and scale adjustments.
    ''' </summary>
    Private Sub CalculateChartScale(ByVal lNumRec As Int32, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByRef afVolume() As Single, ByVal lTBOLeftDate As Int32, ByVal lTBORightDate As Int32, ByRef fMin As Single, ByRef fMax As Single, ByRef fMaxVolume As Single)

        Dim fMin2 As Single
        Dim fMax2 As Single

        'obtaining the maximum value of volume

        fMaxVolume = Max(lTBOLeftDate, lTBORightDate, lNumRec, afVolume)

        'maximum volume sanity check
        If goGlobals.Mode <> VTBase80.enuMode.eEquityCurves And goGlobals.Mode <> VTBase80.enuMode.eANSCurves Then
            ' In the ordinary modes, a window with no volume gets a top of 1000, so the volume
            ' scale never has a zero top.
            If fMaxVolume = 0 Then fMaxVolume = 1000
        ElseIf goGlobals.Mode = VTBase80.enuMode.eEquityCurves Then	'Don't add 1000 because the calculations already do in equity curves
            If fMaxVolume < 0 Then fMaxVolume = 0
            ' In equity-curve mode, the value is rounded to a whole number and then raised to the
            ' next multiple of 100: 250 becomes 300 and 300 becomes 400. Negative values become
            ' 100.
            fMaxVolume = (1 + (CLng(fMaxVolume) \ 100)) * 100 'round up to the next 100
        Else
            ' Strategy-performance curve mode uses a fixed volume top of 1.
            fMaxVolume = 1
        End If

        'Streamline scaling ------------------------------------------------------------
        fMin = Min(lTBOLeftDate, lTBORightDate, lNumRec, afLow)
        fMax = Max(lTBOLeftDate, lTBORightDate, lNumRec, afHigh)

        ' In target mode, the range is widened on both sides by VerticalProjection percent of its
        ' size. Example: 90..110 with projection 10 becomes 88..112.
        If moTemplate.TargetMode <> VTBase80.enuTargetMode.eNone Then
            Dim sngPriceRange As Single = Math.Abs(fMax - fMin)
            fMin -= sngPriceRange * moTemplate.VerticalProjection / 100.0F
            fMax += sngPriceRange * moTemplate.VerticalProjection / 100.0F
        End If

        '------------------------------------------------------------------------------------
        If mbLogScale = False Then
            ' A range of all zeros falls back to the last close: 0..1 when that close is zero,
            ' otherwise 95% of it up to the close times mfVOLUMESLACK.
            If fMin = 0 And fMax = 0 Then
                If afClose(lNumRec - 1) = 0 Then
                    fMax = 1
                Else
                    fMin = afClose(lNumRec - 1) * 0.95F
                    fMax = afClose(lNumRec - 1) * mfVOLUMESLACK
                End If
            ElseIf fMin = fMax Then
                fMin = fMin * 0.95F
                fMax = fMax * mfVOLUMESLACK
            Else
                ' fMax is padded using the already lowered fMin, so its pad is a bit larger.
                ' Example: 100..200 becomes 99..201.01.
                fMin = fMin - (fMax - fMin) * 0.01F
                fMax = fMax + (fMax - fMin) * 0.01F
            End If
            'Streamline scaling ------------------------------------------------------------
            fMin2 = fMin + mfAdjustPriceOffset - (fMax - fMin) * (0.01F + mfAdjustPriceScale)
            fMax2 = fMax + mfAdjustPriceOffset + (fMax - fMin) * (0.01F + mfAdjustPriceScale)
        Else
            ' With a log scale, the extra pad is 1% of each bound itself rather than of the range,
            ' and there is no special case for an empty or flat range.
            fMin2 = fMin + mfAdjustPriceOffset - (fMax - fMin) * mfAdjustPriceScale - fMin * 0.01F
            fMax2 = fMax + mfAdjustPriceOffset + (fMax - fMin) * mfAdjustPriceScale + fMax * 0.01F
        End If
        '------------------------------------------------------------------------------------
        fMin = fMin2
        fMax = fMax2
        '------------------------------------------------------------------------------------
    End Sub

    ''' <summary>
    ''' Draws the frame, title, controls, locks and a centered message when the series has no data.
    ''' The back buffer is rebuilt only when dirty; the cached buffers are drawn again on every
    ''' call.
    ''' </summary>
    Private Sub DrawChartNoData(ByVal fX As Single, ByVal fY As Single, ByVal fWidth As Single, ByVal fHeight As Single)
        Dim fPriceScaleWidth As Single
        Dim alTBO() As Int32
        Dim fPenWidth As Single
        Dim fPenHeight As Single
        Dim sMsg As String
        Dim lMsg As Single
        Dim lTBORightDate As Int32
        Dim lNumRec As Int32

        If mbDirty Or mbDirtyScale Then
            fPenWidth = 1
            fPenHeight = 1
            lNumRec = 1
            moPicture.ClearBuffer(mlBackBuffer)

            ' Nothing is laid out until the first scale has a positive device size; the dirty
            ' flags are still cleared below.
            If matScales(0).tDevScale.fWidth > 0 And matScales(0).tDevScale.fHeight > 0 Then
                CalculateAreas(fX, fY, fWidth, fHeight, fPriceScaleWidth, fPenWidth, fPenWidth, fPenHeight, lTBORightDate, lNumRec, False)

                CreatePictureScales()
                moPicture.EnableBuffer(mlBackBuffer, True, 0)

                DrawDividers(fX, fY, fWidth, fHeight, 0, 0, False, alTBO)

                DrawTitle(True)

                DrawControls()

                DrawLocks()

                If mnWindowState <> FormWindowState.Minimized Then
                    If goGlobals.Mode = VTBase80.enuMode.eEquityCurves Then
                        sMsg = TL("No Equity Curves Available")
                    ElseIf goGlobals.Mode = VTBase80.enuMode.eANSCurves Then
                        sMsg = TL("No Strategy Performance Curves Available")
                    Else
                        sMsg = TL("No Historical Data Available")
                    End If
                    lMsg = moPicture.TextWidth(sMsg)
                    ' The message is drawn only if its width plus 25 fits inside the price-area
                    ' width, and it is shifted left by half its width to center it.
                    If lMsg + 25 < matScales(1).tDevScale.fWidth Then
                        RenderText(enuChartArea.enuChartAreaPrice, sMsg, 0.5, 0.5, mlColorTitle, -lMsg / 2, 0, enuTextFormat.eCenter)
                    End If
                End If
            End If
            ' Both flags are cleared even when nothing was drawn, so later calls only paint the
            ' cached buffers until the chart is marked dirty again.
            mbDirty = False
            mbDirtyScale = False
        End If

        ' These layers are painted on every call, whether or not the back buffer was rebuilt.
        moPicture.DrawBuffer(mlBackBuffer)
        moPicture.DrawBuffer(mlLocksBuffer)

        moPicture.DrawBuffer(mlBidAskBuffer)

    End Sub

    ''' <summary>
    ''' Computes the visible TBO window, the last price and the scale, rebuilds the back, front, bar
    ''' and volume buffers when dirty, and then refreshes the layers that change on every call. The
    ''' window and scale are returned through the ByRef parameters.
    ''' </summary>
    Private Sub DrawChartIntoBuffers(ByVal fX As Single, ByVal fY As Single, ByVal fWidth As Single, ByVal fHeight As Single, _
                        ByVal bAPI As Boolean, _
                        ByRef anNumVertices() As Int32, ByRef anNumLines() As Int32, ByRef anNumArcs() As Int32, _
                        ByVal lNumRec As Int32, _
                        ByRef alTBO() As Int32, ByRef afOpen() As Single, ByRef afHigh() As Single, ByRef afLow() As Single, _
                        ByRef afClose() As Single, ByRef afVolume() As Single, ByRef afOpenInt() As Single, _
                        ByRef adDate() As Date, ByRef lTBOLeftDate As Int32, ByRef lTBORightDate As Int32, _
                        ByRef fMin As Single, ByRef fMax As Single, ByRef fMaxVolume As Single)

        Dim lEnd As Int32
        Dim lHistoryIndex As Int32
        Dim bIsCurrent As Boolean
        Dim bChartIsCurrent As Boolean
        Dim lLastPrice As Int32
        Dim f1 As Single
        Dim bIsLast As Boolean
        Dim fBarWidth As Single
        Dim oDPReference As IOTDP = Nothing
        Dim oMultiTimeframeDP As COTDPBase

        ' Without a template nothing is computed, and the ByRef window and scale values keep what
        ' the caller passed in.
        If moTemplate Is Nothing Then
            Exit Sub
        End If

        'returns the symbol to its original design, if the symbol has been updated from the context of
        'the strategy backtest. If the strategy template is returned to original settings, the backtest
        'needs to show the currently active symbol template, enabling the user to visually backtest a
        'stock, even though the strategy template intends its own speialized objection for
        'a specific symbol, rather than the symbol that it was originally designed for.
        If moTemplate.StrategyTemplate Then
            Dim oStrategy As CChartTemplate
            With moDP
                oStrategy = goChartTemplateMgr.GetStrategyTemplate(.Symbol, .Country, .Exchange, .SymbolType, .Periodicity, .Compression)
            End With
            If Not oStrategy Is Nothing Then
                moTemplate = oStrategy
                ApplyTemplate(False, True, CChartTemplate.enuTemplateUpdate.enuAllPlots)
                moPicture.Refresh()
            End If
        End If


        moPicture.SetGraphFont(moFont)

        'Prevent the movement of the date 'jump' 
        lTBORightDate = moDP.TradePeriodPC.ConvertDateToTBO(mdRightDate) - CInt(mfAdjustDateOffset + TIIf(mfAdjustDateOffsetLabmode > 0, mfAdjustDateOffsetLabmode, 0))

        ' The left edge is the right edge plus 1, less the visible bar count, date scale and any
        ' negative lab-mode offset. Example: right 500, mlNumRec 100, no adjustments gives left
        ' 401, so bars 401..500 are shown.
        lTBOLeftDate = CInt(lTBORightDate + 1 - (mlNumRec + mfAdjustDateScale) - TIIf(mfAdjustDateOffsetLabmode < 0, mfAdjustDateOffsetLabmode, 0))

        If (goGlobals.Mode <> enuMode.eScanMode) And goGlobals.Mode <> enuMode.eQuoteMonitor Then
            ' The chart counts as current when the newest record's TBO is at or left of the right
            ' edge.
            bChartIsCurrent = moDP.TBO(moDP.NumRec - 1) <= lTBORightDate
        Else
            'Use current date to decide whether the chart is current
            lEnd = moDP.FindRecordByDate(goGlobals.OT_Now)
            If lEnd >= 0 Then
                If moDP.TBO(lEnd) <> lTBORightDate Then
                    lTBORightDate = moDP.TBO(lEnd)
                End If

                If moDP.Date(lEnd) <> mdRightDate Then
                    RightDate = moDP.Date(lEnd)
                    Exit Sub
                End If

                bChartIsCurrent = moDP.TBO(lEnd) <= lTBORightDate
            End If
        End If

        ' f1 is the close at the right-edge record. If that record is not found or lies beyond
        ' lNumRec, f1 takes the fMin passed in, which is the previous scale minimum.
        lLastPrice = moDP.FindRecordByTBO(lTBORightDate)
        If lLastPrice >= 0 And lLastPrice < lNumRec Then
            f1 = afClose(lLastPrice)
            If moDP.Period.Calculated Then
                ' For calculated periodicities at the newest record, the last close from the
                ' real-time base series (tick data for intraday) replaces the bar's close when
                ' that series has records.
                If lLastPrice >= lNumRec - 1 Then
                    ' get the most recent price from the ticker in
                    ' calculated periodicities
                    If moDP.Period.BasePeriodicity = enuPeriodicity.intraday Then
                        oDPReference = moRTData.DPObject(enuPeriodicity.tick, 1)
                    Else
                        oDPReference = moRTData.DPObject(moDP.Period.BasePeriodicity, moDP.Period.BaseCompression)
                    End If
                    If Not oDPReference Is Nothing Then
                        If oDPReference.NumRec > 0 Then
                            f1 = oDPReference.Close(oDPReference.NumRec - 1)
                        End If
                    End If
                End If
            End If
        Else
            f1 = fMin
        End If
        oMultiTimeframeDP = GetMultiTimeframeDP(moDP, True, mnMultiTimeframe)

        ' mbDirtyScale alone rebuilds the back and front buffers and the scales; mbDirty also
        ' clears and rebuilds the bar and volume buffers.
        If mbDirty Or mbDirtyScale Then
            mbCrosshairsPrevVisible = False
            moPicture.ClearBuffer(mlBackBuffer)
            moPicture.ClearBuffer(mlFrontBuffer)
            If mbDirty Then
                moPicture.ClearBuffer(mlBarBuffer)
                moPicture.ClearBuffer(mlVolumeBuffer)
            End If
            If matScales(0).tDevScale.fWidth > 0 And matScales(0).tDevScale.fHeight > 0 And mlNumRec + mfAdjustDateScale > 0 Then
                ' Candlestick charts widen the scale window one TBO to the left.
                CalculateChartScale(lNumRec, afHigh, afLow, afClose, afVolume, lTBOLeftDate - CInt(TIIf(mnChartType = enuChartType.eCandleStick, 1, 0)), lTBORightDate, fMin, fMax, fMaxVolume)

                lHistoryIndex = lTBORightDate - DateOffsetPixelToTBO() - CInt(TIIf(mfAdjustDateOffsetLabmode < 0, mfAdjustDateOffsetLabmode, 0))
                CalculateAreas(fX, fY, fWidth, fHeight, fMin, fMax, f1, fMaxVolume, lTBOLeftDate, lHistoryIndex, False)
                CreatePictureScales()

                fBarWidth = CalculateBarWidth()
                ' A bar width that differs by more than 20% of the new width calls SetDirty.
                ' Example: last width 10, new width 7 gives 3 / 7, about 0.43.
                If fBarWidth > 0 AndAlso Math.Abs(mfLastBarWidth - fBarWidth) / fBarWidth > 0.2 Then
                    SetDirty("Barwidth adjustment")
                End If

                ' Returning here skips the rest, including clearing the dirty flags.
                If moPicture Is Nothing Then Return
                moPicture.EnableBuffer(mlBackBuffer, True, 0)
                DrawDividers(fX, fY, fWidth, fHeight, lTBORightDate, lNumRec, False, alTBO)

                If mbBacktestMarksVisible Then
                    If Not moAnalyze Is Nothing Then
                        ' When moAnalyze is present, the test interval dates are refreshed from
                        ' it; otherwise the stored dates are used again.
                        mdBacktestStart = moAnalyze.BTStartDate(mnPeriodicity, mnCompression)
                        mdBacktestEnd = moAnalyze.BTEndDate(mnPeriodicity, mnCompression)
                    End If
                    DrawTestIntervalMarks(mdBacktestStart, mdBacktestEnd, lTBORightDate, alTBO, fBarWidth)
                End If

                If mbForwardTestMarksVisible Then
                    If Not moAnalyze Is Nothing Then
                        mdForwardTestStart = moAnalyze.ForwardTestStart(mnPeriodicity, mnCompression)
                        mdForwardTestEnd = moAnalyze.ForwardTestEnd(mnPeriodicity, mnCompression)
                    End If

                    DrawTestIntervalMarks(mdForwardTestStart, mdForwardTestEnd, lTBORightDate, alTBO, fBarWidth)
                End If

                DrawTitle(True)

                DrawControls()

                DrawVolumeScale(goGlobals.Mode <> VTBase80.enuMode.eANSCurves, fMaxVolume)

                DrawDateScale(lTBOLeftDate, lTBORightDate, True, True, matScales(1).tDevScale.fWidth)

                DrawDateScale(lTBOLeftDate, lTBORightDate, True, False, matScales(1).tDevScale.fWidth)

                DrawPriceScale(True, False, Math.Abs(matScales(2).tDevScale.fHeight), fMin, fMax, f1, bChartIsCurrent)
                If mbDirty Then

                    ' The pass with False runs only while the content is dirty. The pass with True
                    ' below runs on every call and uses mfLastBarWidth.
                    DrawBars(lTBORightDate, lNumRec, False, bAPI, anNumVertices, anNumLines, anNumArcs, afOpen, afHigh, afLow, afClose, afVolume, afOpenInt, adDate, alTBO, fBarWidth, oMultiTimeframeDP)

                    DrawVolume(lTBORightDate, lNumRec, False, alTBO, afVolume, afOpen, afClose)
                End If

                DrawFibonacciLevels()
                DrawTradeScope(moTemplate.TradeScope, moTemplate.SymbolTradeScope, moTemplate.TradeScopeLowColor, moTemplate.TradeScopeMiddleColor, moTemplate.TradeScopeHighColor, moTemplate.TradeScopeLowColorValue, moTemplate.TradeScopeMiddleColorValue, moTemplate.TradeScopeHighColorValue)
                DrawTargets()
            End If
            ' Both flags are cleared even when the size guard skipped the rebuild.
            mbDirty = False
            mbDirtyScale = False
        End If

        ' These layers are redrawn on every call, dirty or not.
        DrawPriceScale(True, True, Math.Abs(matScales(2).tDevScale.fHeight), fMin, fMax, f1, bChartIsCurrent)

        DrawBars(lTBORightDate, lNumRec, True, bAPI, anNumVertices, anNumLines, anNumArcs, afOpen, afHigh, afLow, afClose, afVolume, afOpenInt, adDate, alTBO, mfLastBarWidth, oMultiTimeframeDP)

        DrawVolume(lTBORightDate, lNumRec, True, alTBO, afVolume, afOpen, afClose)

        DrawSID(lTBORightDate, lNumRec)
        DrawHistoryBar(lTBOLeftDate, lTBORightDate, fMaxVolume)

        DrawLocks()

        DrawRTStats()

        DrawGraphs()

        mnLineStyle = VTBase80.enuLineStyle.eSolid

        moPicture.LineStyle = VTBase80.enuLineStyle.eSolid

        If mbCrosshairsPrevVisible Then

            mbCrosshairsPrevVisible = False
        End If

        If moPicture.API = False Then
            DrawDataValuesWindow(lNumRec, afOpen, afHigh, afLow, afClose, afVolume, adDate, bIsCurrent, bIsLast)
        End If

    End Sub

    ''' <summary>
    ''' Draws the whole chart: refreshes the buffers, then paints only the records inside the
    ''' visible TBO window, followed by the fixed layers.
    ''' </summary>
    Private Sub DrawChart(ByVal fX As Single, ByVal fY As Single, ByVal fWidth As Single, ByVal fHeight As Single)


        Dim adDate() As Date = moDP.ArrDate
        Dim afClose() As Single = moDP.ArrClose
        Dim afOpen() As Single = moDP.ArrOpen
        Dim afHigh() As Single = moDP.ArrHigh
        Dim afLow() As Single = moDP.ArrLow
        Dim afVolume() As Single = moDP.ArrVolume
        Dim afOpenInt() As Single = moDP.ArrOpenInt
        Dim alTBO() As Int32 = moDP.ArrTBO
        Dim lNumRec As Int32


        lNumRec = moDP.NumRec      ' << Moved from inside conditional loop below.  This must execute each time.
        ' mfClosingPrice and mfLowPrice hold the padded scale bounds from the previous call, so a
        ' rebuild is triggered only when the newest close leaves that range, the volume exceeds
        ' its top, or a new last date appears.
        If afClose(lNumRec - 1) > mfClosingPrice Or afClose(lNumRec - 1) < mfLowPrice Or afVolume(lNumRec - 1) > mfVolume Or msRecentDate <> adDate(lNumRec - 1) Then

            msRecentDate = adDate(lNumRec - 1)
            SetDirty("DrawChart")
        End If
        ' The per-record start-index arrays are sized NumRec + 1 and are reallocated only when the
        ' record count changes.
        If mlVertexBar Is Nothing OrElse (moDP.NumRec + 1) <> mlVertexBar.Length Then
            ReDim mlVertexBar(moDP.NumRec)
            ReDim mlNumLines(moDP.NumRec)
            ReDim mlNumArcsBar(moDP.NumRec)
        End If
        ' The window and scale come back into mlTBOLeftDate, mlTBORightDate, mfLowPrice,
        ' mfClosingPrice and mfVolume, which the next call compares against.
        DrawChartIntoBuffers(fX, fY, fWidth, fHeight, moPicture.API, mlVertexBar, mlNumLines, mlNumArcsBar, lNumRec, alTBO, afOpen, afHigh, afLow, afClose, afVolume, afOpenInt, adDate, mlTBOLeftDate, mlTBORightDate, mfLowPrice, mfClosingPrice, mfVolume)

        ' Don't perform any index functions before or after
        '  this check because the obj may not be ready
        ' when this routine first gets called. In that case
        '  numrec = 0 and rightdate hasn't been set yet.
        If moDP Is Nothing Then Exit Sub

        Dim lTBOLeftRecord As Int32
        Dim lTBORightRecord As Int32

        ' Records at both edges of the visible window are looked up by TBO.
        lTBOLeftRecord = moDP.FindRecordByTBO(mlTBOLeftDate)
        lTBORightRecord = moDP.FindRecordByTBO(mlTBORightDate)

        ' When the window starts before the first record but its right edge is found, drawing
        ' starts at record 0.
        If lTBOLeftRecord < 0 And lTBORightRecord >= 0 And lNumRec > 0 Then lTBOLeftRecord = 0
        If lTBOLeftRecord >= 0 Then
            ' If the record found for the left edge lies left of the window, drawing starts at the
            ' next record.
            If (moDP.TBO(lTBOLeftRecord) < mlTBOLeftDate) Then
                lTBOLeftRecord += 1
            End If
        End If
        ' Slices are drawn only when both edges resolve, the right edge is not before the left,
        ' and at least one bar is visible.
        If lTBOLeftRecord >= 0 And lTBORightRecord >= 0 And lTBORightRecord - lTBOLeftRecord >= 0 And mlNumRec + mfAdjustDateScale >= 1 Then
            If mnChartType = enuChartType.ePoint_End Then
                If moDP.Periodicity = enuPeriodicity.quarterly Then
                    moPicture.EnableBuffer(mlBarBuffer, True, mlBarScale)
                Else
                    moPicture.EnableBuffer(mlBarBuffer, True, mlBarScale)
                End If
            Else
                moPicture.EnableBuffer(mlBarBuffer, True, mlBarScale)
            End If
            moPicture.EnableBuffer(mlVolumeBuffer, True, mlVolumeScale)
            moPicture.EnableBuffer(mlSignalsBuffer, True, mlSignalsScale)

            ' Equity and strategy-performance curves skip the bar and volume slices but still draw
            ' signals.
            If goGlobals.Mode <> VTBase80.enuMode.eEquityCurves And goGlobals.Mode <> VTBase80.enuMode.eANSCurves Then
                Dim iCandleStickOffset As Int32 = TIIf(mnChartType = enuChartType.eCandleStick, 1, 0)
                ' Each count is the difference between the start indexes of the two edge records.
                ' Example: vertex starts 200 and 400 draw 200 vertices from offset 200.
                ' Candlesticks take their line start one record later.
                moPicture.DrawBufferEx(mlBarBuffer, _
                                       mlVertexBar(lTBOLeftRecord), _
                                       (mlVertexBar(lTBORightRecord) - mlVertexBar(lTBOLeftRecord)), _
                                       mlNumLines(lTBOLeftRecord + iCandleStickOffset), _
                                       (mlNumLines(lTBORightRecord) - mlNumLines(lTBOLeftRecord + iCandleStickOffset)), _
                                       mlNumArcsBar(lTBOLeftRecord), _
                                       (mlNumArcsBar(lTBORightRecord) - mlNumArcsBar(lTBOLeftRecord)))


                If mbVolumeVisible And mbShowVolumeData Then
                    ' The volume slice is indexed directly by record, one line per record.
                    moPicture.DrawBufferEx(mlVolumeBuffer, 0, 0, lTBOLeftRecord * 1, (lTBORightRecord - lTBOLeftRecord) * 1, 0, 0)
                End If
            End If

            If mbSignalsVisible AndAlso malSignalVertices IsNot Nothing Then
                ' The signal arrays are read at the right edge + 1, so the right-edge record's own
                ' glyphs are included.
                moPicture.DrawBufferEx(mlSignalsBuffer, malSignalVertices(lTBOLeftRecord), (malSignalVertices(lTBORightRecord + 1) - malSignalVertices(lTBOLeftRecord)), _
                    malSignalLines(lTBOLeftRecord), (malSignalLines(lTBORightRecord + 1) - malSignalLines(lTBOLeftRecord)), _
                    0, 0)
            End If

            'Draws the bars, volume and price scale again when the chart ends on the right date
            If moDP.TBO(lTBORightRecord) >= mlTBOLeftDate And moDP.TBO(lTBORightRecord) <= mlTBORightDate Then
                moPicture.DrawBuffer(mlBarBuffer2)
                moPicture.DrawBuffer(mlVolumeBuffer2)
                moPicture.DrawBuffer(mlPriceScaleBuffer2)
                'Drawn here so that the price scale isn't redrawn when an arrow key is pressed if there is no bar on the right date
            End If
        End If

        ' The fixed layers are painted in this order on every call, so later layers cover earlier
        ' ones.
        moPicture.DrawBuffer(mlBackBuffer)
        moPicture.DrawBuffer(mlPriceGridBuffer)
        moPicture.DrawBuffer(mlPriceScaleBuffer)
        moPicture.DrawBuffer(mlLocksBuffer)

        moPicture.DrawBuffer(mlBidAskBuffer)
        moPicture.DrawBuffer(mlDataValuesBuffer)
        moPicture.DrawBuffer(mlFrontBuffer)
        moPicture.DrawBuffer(mlGraphBuffer)
        moPicture.DrawBuffer(mlFibonacciBuffer)
        moPicture.DrawBuffer(mlTradeScopeBuffer)
        DrawTargetsBuffer()
        moPicture.DrawBuffer(mlInformationLinkBuffer)
        DrawBrokerBuffers()
    End Sub

#End Region

End Class
