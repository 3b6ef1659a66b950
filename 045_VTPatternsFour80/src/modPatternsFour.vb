Option Explicit On

''' <summary>
''' What the CPRM4 finders share: each finds the top form of its pattern on highs, lows and closes,
''' and the bottom form on the same series turned upside down (negated, highs and lows swapped).
''' </summary>
Friend Module modPatternsFour
    ''' <summary>The series upside down: afHigh gets the negated lows, afLow the negated highs.</summary>
    Friend Sub Mirror(ByVal oDP As CNSDPBase, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single)
        afHigh = oDP.ArrLow.Select(Function(f) -f).ToArray
        afLow = oDP.ArrHigh.Select(Function(f) -f).ToArray
        afClose = oDP.ArrClose.Select(Function(f) -f).ToArray
    End Sub

    ''' <summary>
    ''' The records of the last nCount swing highs (bars on each side: nStrength) confirmed by bars
    ''' before nRec, oldest first; Nothing when there are fewer.
    ''' </summary>
    Friend Function LastPeaks(ByVal afHigh() As Single, ByVal nRec As Integer, ByVal nStrength As Integer, ByVal nCount As Integer) As Integer()
        Dim anPeak(nCount - 1) As Integer, nFound As Integer, nPivot As Integer

        For nPivot = nRec - 1 - nStrength To nStrength Step -1
            If CPatternBase.IsPivot(afHigh, nPivot, nStrength, True) Then
                anPeak(nCount - 1 - nFound) = nPivot
                nFound += 1
                If nFound = nCount Then Return anPeak
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>The record of the lowest low from nFrom to nTo.</summary>
    Friend Function LowestRec(ByVal afLow() As Single, ByVal nFrom As Integer, ByVal nTo As Integer) As Integer
        Dim nLowest As Integer = nFrom

        For nRec As Integer = nFrom + 1 To nTo
            If afLow(nRec) < afLow(nLowest) Then nLowest = nRec
        Next
        Return nLowest
    End Function

    ''' <summary>
    ''' True when the close at nRec is the first since nFrom above (bAbove) or below the level that
    ''' starts at fLevel on nFrom and moves fSlope a bar.
    ''' </summary>
    Friend Function FirstCloseBeyond(ByVal afClose() As Single, ByVal nFrom As Integer, ByVal nRec As Integer, ByVal fLevel As Single, ByVal fSlope As Single, ByVal bAbove As Boolean) As Boolean
        Dim fLine As Single

        For nBar As Integer = nFrom + 1 To nRec
            fLine = fLevel + fSlope * (nBar - nFrom)
            If If(bAbove, afClose(nBar) > fLine, afClose(nBar) < fLine) <> (nBar = nRec) Then Return False
        Next
        Return True
    End Function
End Module
