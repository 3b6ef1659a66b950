''' <summary>
''' The series computations of the measurements, on a data pack's records. A record without the
''' history a measurement needs gets 0, and so does a percentage of a zero base.
''' </summary>
Friend Module modMeasure

    ''' <summary>
    ''' Hands a computed measurement back the way callers read it: the one series in both arrays.
    ''' </summary>
    Friend Function ReturnMeasure(ByVal delCompute As Func(Of Single()), ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean
        Dim sNativeExceptionInfo As String = String.Empty

        Try
            afLongIndicator = delCompute()
            afShortIndicator = afLongIndicator
            bSeperateArrays = False
            Return True

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeExceptionInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeExceptionInfo, False)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' The value nBars records back (0 for the first nBars records).
    ''' </summary>
    Friend Function Shift(ByVal afValue() As Single, ByVal nNumRec As Integer, ByVal nBars As Integer) As Single()
        Dim afShifted(nNumRec - 1) As Single
        Dim i As Integer

        For i = nBars To nNumRec - 1
            afShifted(i) = afValue(i - nBars)
        Next i
        Return afShifted
    End Function

    ''' <summary>
    ''' 100 * (value - base) / base, record by record.
    ''' </summary>
    Friend Function PercentChange(ByVal afValue() As Single, ByVal afBase() As Single, ByVal nNumRec As Integer) As Single()
        Dim afPercent(nNumRec - 1) As Single
        Dim i As Integer

        For i = 0 To nNumRec - 1
            If afBase(i) <> 0 Then afPercent(i) = CSng(100.0 * (afValue(i) - afBase(i)) / afBase(i))
        Next i
        Return afPercent
    End Function

    ''' <summary>
    ''' Change of the close per record over nBars records.
    ''' </summary>
    Friend Function Velocity(ByVal afClose() As Single, ByVal nNumRec As Integer, ByVal nBars As Integer) As Single()
        Dim afVelocity(nNumRec - 1) As Single
        Dim i As Integer

        For i = nBars To nNumRec - 1
            afVelocity(i) = (afClose(i) - afClose(i - nBars)) / nBars
        Next i
        Return afVelocity
    End Function

    ''' <summary>
    ''' +1 where the close is above the close nPeriods records back, -1 where below, else 0.
    ''' </summary>
    Friend Function Direction(ByVal afClose() As Single, ByVal nNumRec As Integer, ByVal nPeriods As Integer) As Single()
        Dim afDirection(nNumRec - 1) As Single
        Dim i As Integer

        For i = nPeriods To nNumRec - 1
            afDirection(i) = Math.Sign(afClose(i) - afClose(i - nPeriods))
        Next i
        Return afDirection
    End Function

    ''' <summary>
    ''' +1 where the direction over nPeriods turns up from down, -1 where it turns down from up,
    ''' else 0.
    ''' </summary>
    Friend Function Reversal(ByVal afClose() As Single, ByVal nNumRec As Integer, ByVal nPeriods As Integer) As Single()
        Dim afDirection() As Single = Direction(afClose, nNumRec, nPeriods)
        Dim afReversal(nNumRec - 1) As Single
        Dim i As Integer

        For i = 1 To nNumRec - 1
            If afDirection(i) * afDirection(i - 1) < 0 Then afReversal(i) = afDirection(i)
        Next i
        Return afReversal
    End Function

    ''' <summary>
    ''' +1 where the close is above its nPeriods simple average and the average rises, -1 where the
    ''' close is below it and it falls, else 0.
    ''' </summary>
    Friend Function Trend(ByVal afClose() As Single, ByVal nNumRec As Integer, ByVal nPeriods As Integer) As Single()
        Dim afTrend(nNumRec - 1) As Single
        Dim dSum As Double
        Dim dAverage As Double
        Dim dLastAverage As Double
        Dim i As Integer

        For i = 0 To nNumRec - 1
            dSum += afClose(i)
            If i >= nPeriods Then dSum -= afClose(i - nPeriods)
            If i >= nPeriods - 1 Then
                dAverage = dSum / nPeriods
                If i >= nPeriods Then
                    If afClose(i) > dAverage AndAlso dAverage > dLastAverage Then afTrend(i) = 1
                    If afClose(i) < dAverage AndAlso dAverage < dLastAverage Then afTrend(i) = -1
                End If
                dLastAverage = dAverage
            End If
        Next i
        Return afTrend
    End Function

    ''' <summary>
    ''' Change of the velocity per record over nBars records.
    ''' </summary>
    Friend Function Acceleration(ByVal afClose() As Single, ByVal nNumRec As Integer, ByVal nBars As Integer) As Single()
        Dim afAcceleration() As Single = Velocity(Velocity(afClose, nNumRec, nBars), nNumRec, nBars)
        Dim i As Integer

        ' The velocity itself starts nBars records in
        For i = 0 To Math.Min(2 * nBars, nNumRec) - 1
            afAcceleration(i) = 0
        Next i
        Return afAcceleration
    End Function

    ''' <summary>
    ''' The close of the previous session (day) of each record (0 in the first session).
    ''' </summary>
    Friend Function SessionBase(ByVal afClose() As Single, ByVal adDate() As Date, ByVal nNumRec As Integer) As Single()
        Dim afBase(nNumRec - 1) As Single
        Dim fLastClose As Single
        Dim i As Integer

        For i = 1 To nNumRec - 1
            If adDate(i).Date <> adDate(i - 1).Date Then fLastClose = afClose(i - 1)
            afBase(i) = fLastClose
        Next i
        Return afBase
    End Function

    ''' <summary>
    ''' +1 where the close rises from the last close by more than the average true range of the
    ''' nPeriods records before, -1 where it falls by more, else 0.
    ''' </summary>
    Friend Function VolatilityBreak(ByVal afHigh() As Single, ByVal afLow() As Single, ByVal afClose() As Single, ByVal nNumRec As Integer, ByVal nPeriods As Integer) As Single()
        Dim afBreak(nNumRec - 1) As Single
        Dim afTrueRange(nNumRec - 1) As Single
        Dim dRange As Double
        Dim i As Integer
        Dim j As Integer

        For i = 1 To nNumRec - 1
            afTrueRange(i) = Math.Max(afHigh(i), afClose(i - 1)) - Math.Min(afLow(i), afClose(i - 1))
        Next i
        For i = nPeriods + 1 To nNumRec - 1
            dRange = 0
            For j = i - nPeriods To i - 1
                dRange += afTrueRange(j)
            Next j
            dRange /= nPeriods
            If afClose(i) - afClose(i - 1) > dRange Then afBreak(i) = 1
            If afClose(i - 1) - afClose(i) > dRange Then afBreak(i) = -1
        Next i
        Return afBreak
    End Function

    ''' <summary>
    ''' The record-by-record sum of three series.
    ''' </summary>
    Friend Function SumOf(ByVal afFirst() As Single, ByVal afSecond() As Single, ByVal afThird() As Single) As Single()
        Dim afSum(afFirst.Length - 1) As Single
        Dim i As Integer

        For i = 0 To afFirst.Length - 1
            afSum(i) = afFirst(i) + afSecond(i) + afThird(i)
        Next i
        Return afSum
    End Function

End Module
