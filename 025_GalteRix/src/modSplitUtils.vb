Option Strict Off
Option Explicit On

Imports VTUtility80

''' <summary>
''' Price ratios here are new-price multipliers. A 2:1 split is 0.5, so a pre-split close of 50.20
''' becomes 25.10 and a volume of 1000 becomes 2000. For dividends, the ratio is instead an amount
''' subtracted from each price.
''' </summary>
Friend Module modSplitUtils

    ' Determines if an adjusted split is off by more than this margin
    ' Assume that historical quotes prior to a stock split have a
    ' very similar price to the post-split price if the split is applied. (For
    ' example $50.20, and $25.10.) If the price is off by a factor greater
    ' than this margin, we conclude that the split history has not yet
    ' been adjusted.
    Public Const RATIO_ERROR_MARGIN As Single = 0.2

    ''' <summary>
    ''' Bars must be in ascending date order, and at least one bar is required. Nothing returns 0,
    ''' but an empty array throws at index -1.
    ''' </summary>
    Public Function IsSplitApplied(atBars() As TypeBar, dSplitDate As Date, _
        bDividend As Boolean, fRatio As Single) As Integer
    ' Returns 1 if the split has been applied, -1 if not, 0 if we can't tell

        Dim nSplitRec As Integer

        If atBars Is Nothing Then Return 0
        If dSplitDate > atBars(atBars.Length - 1).dDate Then Return 0

        nSplitRec = FindBar(atBars, atBars.Length, dSplitDate, False)
        ' Index 0 has no earlier bar to compare with, so the answer is "can't tell".
        If nSplitRec <= 0 Then Return 0

        Return IsSplitApplied(atBars(nSplitRec).tQuote.fClose, _
            atBars(nSplitRec - 1).tQuote.fClose, bDividend, fRatio, RATIO_ERROR_MARGIN)

    End Function

    ''' <summary>
    ''' adDate and afPrice are parallel arrays with the same length, in ascending date order.
    ''' </summary>
    Public Function IsSplitApplied(adDate() As Date, afPrice() As Single, _
        dSplitDate As Date, bDividends As Boolean, fRatio As Single, fErrorMargin As Single) As Integer
    ' IsSplitApplied: Are quotes prior to the split date already adjusted for the split?
    ' Returns: 1 if already adjusted, -1 if not, 0 if we cannot tell.
    ' dSplitDate: The date immediately after the date of the split.
    '   (The first day of the section of history that does not need to be
    '   adjusted for the split.)
    ' afPrice: If splits have not yet been applied, afPriceData is the most recent
    '       price of the security, as of DateData.

        Dim nSplitRec As Integer

        If adDate Is Nothing Then Return 0
        If dSplitDate > adDate(adDate.Length - 1) Then Return 0

        nSplitRec = FindBar(adDate, adDate.Length, dSplitDate, False)
        If nSplitRec <= 0 Then Return 0

        Return IsSplitApplied(afPrice(nSplitRec), afPrice(nSplitRec - 1), bDividends, fRatio, fErrorMargin)

    End Function

    ''' <summary>
    ''' True only when the underlying test returns 1.
    ''' </summary>
    Public Function IsSplitApplied(tCurQuote As TypeQuote, tPrevQuote As TypeQuote, _
        bDividend As Boolean, fRatio As Single, fErrorMargin As Single) As Boolean
    ' Return true if the split is applied, false if not

        Return IsSplitApplied(tCurQuote.fClose, tPrevQuote.fClose, bDividend, fRatio, fErrorMargin) > 0

    End Function

    ''' <summary>
    ''' If the jump from the previous close to the current close matches fRatio, the split is not
    ''' yet applied. Example: with fRatio 0.5, closes 50.20 then 25.10 give an error of 0, so -1.
    ''' Closes 25.00 then 25.10 give an error of about 1.01 against a margin of 0.2, so 1.
    ''' </summary>
    Public Function IsSplitApplied(fCurClose As Single, fPrevClose As Single, _
        bDividend As Boolean, fRatio As Single, fErrorMargin As Single) As Integer
    ' Return 1 if the split is applied, -1 if not

        Dim fCurRatio As Single

        ' Dividends are never detected as applied; callers always adjust for them.
        If bDividend Then Return -1

        ' Division of Singles does not throw. A zero previous close or a zero fRatio gives
        ' Infinity or NaN, the comparison fails, and 1 is returned.
        fCurRatio = fCurClose / fPrevClose
        If Math.Abs((fRatio - fCurRatio) / fRatio) <= fErrorMargin Then Return -1

        Return 1

    End Function

    ''' <summary>
    ''' Changes atBarData in place. nStartRec to nStartRec+nNumRec-1 must lie inside the array, or
    ''' Array.Copy throws. Bars must be in ascending date order.
    ''' </summary>
    Public Function AdjustForSplit(ByRef atBarData() As TypeBar, nStartRec As Integer, _
        nNumRec As Integer, dSplitDate As Date, fSplitRatio As Single, bDividends As Boolean, _
        bReverse As Boolean, nType As VTBase80.enuSymbolType) As Integer
    ' nStartRec is zero-based
    ' Return -1 if adjusted, 1 if already applied, 0 if nothing to adjust
    ' fSplitRatio is > 1 for forward splits (shares), < 1 for reverse

        Dim atBarData2() As TypeBar
        Dim i As Integer

        If atBarData Is Nothing OrElse atBarData.Length = 0 Then
                Return 0
        ElseIf fSplitRatio = 0 OrElse nNumRec = 0 Then
            Return 0
        End If

        ' A reverse adjustment undoes a forward one. A split ratio of 0.5 becomes 2. A dividend of
        ' 0.40 becomes -0.40, so the subtraction adds it back.
        If bReverse Then
            If bDividends Then
                fSplitRatio = -fSplitRatio
            Else
                fSplitRatio = 1 / fSplitRatio
            End If
        End If

        ' The window copy is used only for the already-applied check. The adjustment below always
        ' writes to atBarData itself.
        If nStartRec = 0 And nNumRec = atBarData.Length Then
            atBarData2 = atBarData
        Else
            ReDim atBarData2(nNumRec - 1)
            Array.Copy(atBarData, nStartRec, atBarData2, 0, nNumRec)
        End If

        ' Is this split already applied?
        If bReverse Then
            If Not bDividends AndAlso IsSplitApplied(atBarData2, dSplitDate, bDividends, 1 / fSplitRatio) < 0 Then
                Return 1
            End If
        ElseIf IsSplitApplied(atBarData2, dSplitDate, bDividends, fSplitRatio) > 0 Then
            Return 1
        End If

        ' Adjust for Stock Split
        i = nStartRec
        Do While i < nStartRec + nNumRec
            If i >= atBarData.Length Then Exit Do
            ' Stops at the first bar on or after the split date; later bars are already on the
            ' post-split scale.
            If atBarData(i).dDate >= dSplitDate Then Exit Do

            If bDividends Then
                atBarData(i).tQuote.fOpen = atBarData(i).tQuote.fOpen - fSplitRatio
                atBarData(i).tQuote.fHigh = atBarData(i).tQuote.fHigh - fSplitRatio
                atBarData(i).tQuote.fLow = atBarData(i).tQuote.fLow - fSplitRatio
                atBarData(i).tQuote.fClose = atBarData(i).tQuote.fClose - fSplitRatio
            Else
                atBarData(i).tQuote.fOpen = atBarData(i).tQuote.fOpen * fSplitRatio
                atBarData(i).tQuote.fHigh = atBarData(i).tQuote.fHigh * fSplitRatio
                atBarData(i).tQuote.fLow = atBarData(i).tQuote.fLow * fSplitRatio
                atBarData(i).tQuote.fClose = atBarData(i).tQuote.fClose * fSplitRatio

                ' Futures volume is left unscaled.
                If nType <> VTBase80.enuSymbolType.enuFuture Then
                    atBarData(i).tQuote.fVolume = atBarData(i).tQuote.fVolume / fSplitRatio
                End If
            End If

            i = i + 1
        Loop

        Return -1

    End Function

    ' Split-adjust historical data records if a split is not yet applied
    Public Function AdjustForSplit(ByRef adDate() As Date, ByRef afOpen() As Single, _
        ByRef afHigh() As Single, ByRef afLow() As Single, afClose() As Single, _
        ByRef afVolume() As Single, nNumRec As Integer, dSplitDate As Date, _
        fSplitRatio As Single, bDividends As Boolean, bReverse As Boolean) As Integer
    ' nNumRec=total # records
    ' Return -1 if adjusted, 1 if already applied, 0 if nothing to adjust
    ' fSplitRatio is > 1 for forward splits (shares), < 1 for reverse

        Dim i As Integer

        ' Parallel arrays must hold at least nNumRec entries in ascending date order. afClose is
        ' ByVal, but as an array it is still adjusted in place. Volume is always rescaled here,
        ' futures included.
        If nNumRec = 0 Then Return 0
        If fSplitRatio = 0 Then Return 0

        If bReverse Then
            If bDividends Then
                fSplitRatio = -fSplitRatio
            Else
                fSplitRatio = 1 / fSplitRatio
            End If
        End If

        ' Is this split already applied?
        If bReverse Then
            If Not bDividends AndAlso IsSplitApplied(adDate, afClose, dSplitDate, bDividends, 1 / fSplitRatio, RATIO_ERROR_MARGIN) < 0 Then
                Return 1
            End If
        ElseIf IsSplitApplied(adDate, afClose, dSplitDate, bDividends, fSplitRatio, RATIO_ERROR_MARGIN) > 0 Then
            Return 1
        End If

        ' Adjust for Stock Split
        i = 0
        Do While i < nNumRec
            If adDate(i) >= dSplitDate Then Exit Do
            If bDividends Then
                afOpen(i) = afOpen(i) - fSplitRatio
                afHigh(i) = afHigh(i) - fSplitRatio
                afLow(i) = afLow(i) - fSplitRatio
                afClose(i) = afClose(i) - fSplitRatio
            Else
                afOpen(i) = afOpen(i) * fSplitRatio
                afHigh(i) = afHigh(i) * fSplitRatio
                afLow(i) = afLow(i) * fSplitRatio
                afClose(i) = afClose(i) * fSplitRatio
                afVolume(i) = afVolume(i) / fSplitRatio
            End If
            i = i + 1
        Loop

        Return -1

    End Function

    ''' <summary>
    ''' Applies the ratio without checking a date or whether the split was already applied. Calling
    ''' it twice adjusts twice.
    ''' </summary>
    Public Sub AdjustForSplit(ByRef tQuote As TypeQuote, fSplitRatio As Single, _
        bDividends As Boolean, bReverse As Boolean)

        If fSplitRatio = 0 Then Exit Sub
        If bReverse Then
            If bDividends Then
                fSplitRatio = -fSplitRatio
            Else
                fSplitRatio = 1 / fSplitRatio
            End If
        End If

        If bDividends Then
            tQuote.fOpen = tQuote.fOpen - fSplitRatio
            tQuote.fHigh = tQuote.fHigh - fSplitRatio
            tQuote.fLow = tQuote.fLow - fSplitRatio
            tQuote.fClose = tQuote.fClose - fSplitRatio
        Else
            tQuote.fOpen = tQuote.fOpen * fSplitRatio
            tQuote.fHigh = tQuote.fHigh * fSplitRatio
            tQuote.fLow = tQuote.fLow * fSplitRatio
            tQuote.fClose = tQuote.fClose * fSplitRatio
            tQuote.fVolume = tQuote.fVolume / fSplitRatio
        End If

    End Sub

    ''' <summary>
    ''' Scans from newest to oldest and reports the latest bar where all four prices jumped by more
    ''' than fErrorMargin from the bar before. With bDividend set, nothing is ever found. Outputs
    ''' are untouched when False is returned.
    ''' </summary>
    Public Function ScanForSplit(atBarData() As TypeBar, bDividend As Boolean, _
        ByRef dSplit As Date, ByRef nSplitRec As Integer, ByRef fSplitRatio As Single, _
        fErrorMargin As Single) As Boolean
    ' Scan for the most recent split in the history

        Dim i As Integer

        If atBarData Is Nothing OrElse atBarData.Length = 0 Then Return False

        For i = atBarData.Length - 1 To 1 Step -1
            ' A zero close here would make the ratio below divide by zero, so such bars are
            ' skipped.
            If atBarData(i).tQuote.fClose = 0 OrElse atBarData(i - 1).tQuote.fClose = 0 Then
                ' Do Nothing
            ElseIf IsSplitApplied(atBarData(i - 1).tQuote.fOpen, _
                            atBarData(i).tQuote.fOpen, bDividend, 1, fErrorMargin) > 0 _
                    AndAlso IsSplitApplied(atBarData(i - 1).tQuote.fHigh, _
                            atBarData(i).tQuote.fHigh, bDividend, 1, fErrorMargin) > 0 _
                    AndAlso IsSplitApplied(atBarData(i - 1).tQuote.fLow, _
                            atBarData(i).tQuote.fLow, bDividend, 1, fErrorMargin) > 0 _
                    AndAlso IsSplitApplied(atBarData(i - 1).tQuote.fClose, _
                            atBarData(i).tQuote.fClose, bDividend, 1, fErrorMargin) > 0 Then
                dSplit = atBarData(i).dDate
                nSplitRec = i
                ' Rounded to four places. Closes of 50.20 then 25.10 give 0.5, the same value
                ' ParseRatio returns for "2:1".
                fSplitRatio = Math.Round(atBarData(i).tQuote.fClose / _
                            atBarData(i - 1).tQuote.fClose, 4)
                Return True
            End If

        Next i

        Return False

    End Function

    ''' <summary>
    ''' Stops at the first field over the limit. The ByRef output receives Nothing, so VB passes a
    ''' temporary and the measured change is discarded.
    ''' </summary>
    Public Function ScanForPercentChange(tQuote1 As TypeQuote, tQuote2 As TypeQuote, _
        fMaxChange As Single) As Boolean
    ' Compare two quotes.
    ' For each element compute the percent change from quote 1 to quote 2.
    ' If the percent change for open,high,low,or close exceeds fMaxChange,
    '   return true, indicating that there was a large percent change.
    ' If there is no large percent change, return false.
    ' fMaxChange = .2 means a 20% change is considered significant.

        If IsBigPercentChange(tQuote1.fOpen, tQuote2.fOpen, fMaxChange, Nothing) _
            OrElse IsBigPercentChange(tQuote1.fHigh, tQuote2.fHigh, fMaxChange, Nothing) _
            OrElse IsBigPercentChange(tQuote1.fLow, tQuote2.fLow, fMaxChange, Nothing) _
            OrElse IsBigPercentChange(tQuote1.fClose, tQuote2.fClose, fMaxChange, Nothing) Then
                    Return True
        Else
            Return False
        End If

    End Function

    ' Return True if the relative difference between fValue2 and fValue1
    '   is more than fMaxChange (if fValue1 is 0, test if fValue2 <> 0)
    Public Function IsBigPercentChange(fValue1 As Single, fValue2 As Single, _
                    fMaxChange As Single, ByRef fActualChange As Single) As Boolean

        ' A change from zero has no relative size. A large sentinel is reported, and any nonzero
        ' second value counts as big.
        If fValue1 = 0 Then
            fActualChange = 1000000.0F
            Return fValue2 <> 0
        End If

        ' Example: going from 10 to 12.5 gives 0.25, which exceeds a fMaxChange of 0.2.
        fActualChange = Math.Abs((fValue2 - fValue1) / fValue1)
        Return fActualChange > fMaxChange

    End Function

    Public Function ParseRatio(sRatio As String) As Single
    ' Returns the ratio of sRatio > 1 for reverse splits, < 1 for forward splits.
    ' Returns 0 for non-standard ratios.

        Dim sTmp As String

        sTmp = Trim(sRatio)
        Select Case sTmp
            Case "2:1" : Return 1 / 2
            Case "3:1" : Return 1 / 3
            Case "3:2" : Return 2 / 3
            Case "5:4" : Return 4 / 5
            Case "4:1" : Return 1 / 4
            Case "5:3" : Return 3 / 5
            Case "8:3" : Return 3 / 8
            Case "11:10" : Return 10 / 11
            Case Else
                ' Text not in the table is taken as the multiplier itself, so "0.25" gives 0.25.
                ' CSng follows the current culture's decimal separator. Text like "1:2" is not
                ' numeric and gives 0, which AdjustForSplit treats as nothing to adjust.
                If IsNumeric(sRatio) Then
                    Return CSng(sRatio)
                Else
                    Return 0
                End If
        End Select

    End Function

    ''' <summary>
    ''' Each value takes the nearest ratio of the table, so 0.25 gives "4:1" and 0.375 gives "8:3".
    ''' The bounds are the midpoints between neighbouring ratios. Values at or below about 0.1, or at
    ''' or above about 1.06, fall through to the plain number.
    ''' </summary>
    Public Function RatioToString(fRatio As Single) As String
    ' Given a split ratio in decimal form (0.5, 0.3333), return the
    ' ratio in string represenation, as shares before/after (2:1, 3:1).
    '
    ' Margin of error (for non-standard ratios included in DJIA index)

        If fRatio <= 0.1 Then
            Return CStr(fRatio)
        ElseIf fRatio < 0.2915 Then
            Return "4:1"
        ElseIf fRatio < 0.354 Then
            Return "3:1"
        ElseIf fRatio < 0.4375 Then
            Return "8:3"
        ElseIf fRatio < 0.55 Then
            Return "2:1"
        ElseIf fRatio < 0.633 Then
            Return "5:3"
        ElseIf fRatio < 0.733 Then
            Return "3:2"
        ElseIf fRatio < 0.8545 Then
            Return "5:4"
        ElseIf fRatio < 1.059 Then
            Return "11:10"
        Else
            Return CStr(fRatio)
        End If

    End Function

End Module
