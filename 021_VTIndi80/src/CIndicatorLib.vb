' Computes technical indicators over arrays of Single bar values (prices and volume) as overrides
' of CIndicatorLibBase, along with element-wise math, a market breadth call that always fails, and
' a per-day seasonality average. Each indicator first fixes its bars with Rng or RngEnd and checks
' its periods and history with Enough. It then builds full work arrays from bar 0 through shared
' helpers: moving averages, rolling sums and extremes, standard deviation, a least-squares fit and
' the true range. Emit finally copies only the asked slice into the caller's array. Helpers chain
' through their nFrom argument, so a second stage starts at the bar where the first stage gets its
' first value and the zeros before it never enter a window. Ratio turns divisions by zero into 0,
' and the methods read and write only their arguments.
Option Strict On
Option Explicit On

Imports VTBase80

''' <summary>
''' The indicator library. Every ind* function works the same way:
''' - the bars to compute run from nStart for nNum bars (or lStart to lEnd, both included, where the
'''   callers pass the last index), cut to the shortest input array;
''' - each value is computed from bar 0 up, so a later call that starts past 0 gives the same values
'''   as a full one, and only the asked bars are written into the output;
''' - an output array that is Nothing or shorter than the first input is resized to it, keeping
'''   what it holds (earlier bars of an incremental calculation);
''' - a bar that has not enough bars behind it for the periods gets 0;
''' - the function returns False, and writes nothing, when an input is missing, the range is empty,
'''   a period is below 1, or the periods need more bars than the data has.
''' </summary>
Public Class CIndicatorLib
    Inherits CIndicatorLibBase

#Region "Shared helpers"

    ''' <summary>
    ''' Replaces NaN and infinite values (a division by zero, the log of a negative number) with 0.
    ''' Returns False when the array is Nothing or a value had to be replaced.
    ''' </summary>
    Public Shared Function CleanData(ByRef afData() As Single) As Boolean
        ' bClean starts True and turns False only on a replacement, so the scan covers the whole
        ' array and cleans every bad value rather than stopping at the first one. The array is
        ' changed in place. Example: {1, NaN, 3} becomes {1, 0, 3} and the call returns False.
        Dim bClean As Boolean = True
        If afData Is Nothing Then Return False
        For i As Integer = 0 To afData.Length - 1
            If Single.IsNaN(afData(i)) OrElse Single.IsInfinity(afData(i)) Then
                afData(i) = 0
                bClean = False
            End If
        Next
        Return bClean
    End Function

    ''' <summary>
    ''' Bars nStart to nStart + nNum - 1, cut to the shortest input. False when an input is
    ''' missing or nothing is left.
    ''' </summary>
    Private Shared Function Rng(ByVal nStart As Integer, ByVal nNum As Integer, ByRef nFirst As Integer, ByRef nLast As Integer, ByVal ParamArray aafData()() As Single) As Boolean
        ' The count becomes an inclusive last index: nStart 5 with nNum 10 asks for bars 5 to 14.
        ' An nNum of 0 or below puts the last index before the first, so RngEnd returns False and
        ' the indicator writes nothing.
        Return RngEnd(nStart, nStart + nNum - 1, nFirst, nLast, aafData)
    End Function

    ''' <summary>
    ''' Clamps a negative start to bar 0 and pulls the end down to the last index of the shortest
    ''' input. Example: lStart -3 and lEnd 14 over inputs of 12 and 8 values give nFirst 0 and nLast
    ''' 7. A Nothing input fails before any length is read. nFirst and nLast are set even on
    ''' failure, but every caller returns False at once in that case.
    ''' </summary>
    Private Shared Function RngEnd(ByVal lStart As Integer, ByVal lEnd As Integer, ByRef nFirst As Integer, ByRef nLast As Integer, ByVal ParamArray aafData()() As Single) As Boolean
        nFirst = Math.Max(lStart, 0)
        nLast = lEnd
        For Each afData As Single() In aafData
            If afData Is Nothing Then Return False
            nLast = Math.Min(nLast, afData.Length - 1)
        Next
        Return nLast >= nFirst
    End Function

    ''' <summary>True when every period is at least 1 and nNeeded bars are there up to nLast.</summary>
    Private Shared Function Enough(ByVal nLast As Integer, ByVal nNeeded As Integer, ByVal ParamArray anPeriods() As Integer) As Boolean
        ' Periods below 1 are refused here because the helpers divide by nPeriods and size their
        ' windows with it. A period of 0 would make Sma divide by zero and make Ema seed before
        ' nFrom.
        For Each nPeriods As Integer In anPeriods
            If nPeriods < 1 Then Return False
        Next
        ' nNeeded is a bar count and nLast is an index, hence the + 1. Example: a 20-bar average
        ' whose range ends at index 18 has only 19 bars, so it fails; ending at 19 passes and
        ' yields exactly one value. Callers that pass no periods, such as the Chaikin oscillator
        ' and the swing index, get only this bar-count test.
        Return nLast + 1 >= nNeeded
    End Function

    ''' <summary>Writes afCalc(nFirst..nLast) into afOut, sized to at least nLen.</summary>
    Private Shared Function Emit(ByVal afCalc() As Single, ByVal nFirst As Integer, ByVal nLast As Integer, ByVal nLen As Integer, ByRef afOut() As Single) As Boolean
        ' afOut grows to the length of the first input so that its indices match the bars, and
        ' ReDim Preserve keeps the earlier bars of an incremental run. A longer array is left as
        ' it is. Bars outside nFirst..nLast are never touched, so they keep whatever the caller
        ' had there.
        If afOut Is Nothing OrElse afOut.Length < nLen Then ReDim Preserve afOut(nLen - 1)
        ' Copies at the same index on both sides. afCalc holds bar i at index i from 0, so only
        ' the asked slice lands in afOut. afCalc is at least nLast + 1 long because every helper
        ' sizes its array with (nLast).
        Array.Copy(afCalc, nFirst, afOut, nFirst, nLast - nFirst + 1)
        ' Always True, so an indicator with several outputs can return the value of its last Emit
        ' and ignore the earlier ones.
        Return True
    End Function

    ''' <summary>Simple moving average of af(nFrom..), valid from nFrom + nPeriods - 1.</summary>
    Private Shared Function Sma(ByVal af() As Single, ByVal nLast As Integer, ByVal nPeriods As Integer, Optional ByVal nFrom As Integer = 0) As Single()
        ' Bars before the first full window stay 0, the library's value for "not enough history".
        ' The array spans 0..nLast so that Emit can copy by bar index.
        Dim afOut(nLast) As Single
        Dim dSum As Double
        ' A running sum in Double: each bar adds its value and drops the one nPeriods back, so the
        ' cost stays linear in the number of bars. Example: af 1, 2, 3, 4 with nPeriods 3 gives
        ' sums 1, 3, 6, 9 and outputs 0, 0, 2, 3. nFrom lets the average run over another helper's
        ' output that is only valid from that bar, so the zeros before it never enter a window.
        For i As Integer = nFrom To nLast
            dSum += af(i)
            If i - nPeriods >= nFrom Then dSum -= af(i - nPeriods)
            If i >= nFrom + nPeriods - 1 Then afOut(i) = CSng(dSum / nPeriods)
        Next
        Return afOut
    End Function

    ''' <summary>
    ''' Exponential average of af(nFrom..), seeded with the simple average of its first nPeriods
    ''' values. dAlpha 0 means 2 / (nPeriods + 1); Wilder's smoothing passes 1 / nPeriods.
    ''' </summary>
    Private Shared Function Ema(ByVal af() As Single, ByVal nLast As Integer, ByVal nPeriods As Integer, Optional ByVal nFrom As Integer = 0, Optional ByVal dAlpha As Double = 0) As Single()
        Dim afOut(nLast) As Single
        Dim dValue As Double
        Dim nSeed As Integer = nFrom + nPeriods - 1
        ' A dAlpha of 0 means the caller gave no constant. nPeriods 3 gives 0.5 and nPeriods 19
        ' gives 0.1.
        If dAlpha = 0 Then dAlpha = 2 / (nPeriods + 1)
        ' With too few bars for the seed, an all-zero series comes back, which callers treat as
        ' having no value.
        If nSeed > nLast Then Return afOut
        ' The seed is the simple average of the first window rather than a single bar. Example:
        ' nPeriods 3, alpha 0.5, af 2, 4, 6, 8: the seed at bar 2 is 4, and bar 3 gives 4 + 0.5 x
        ' (8 - 4) = 6.
        For i As Integer = nFrom To nSeed
            dValue += af(i)
        Next
        dValue /= nPeriods
        afOut(nSeed) = CSng(dValue)
        For i As Integer = nSeed + 1 To nLast
            ' The recursive update is value + alpha x (new - value). It is carried in Double so
            ' that rounding does not build up across bars; only the stored copy is narrowed to
            ' Single.
            dValue += dAlpha * (af(i) - dValue)
            afOut(i) = CSng(dValue)
        Next
        Return afOut
    End Function

    ''' <summary>
    ''' Wilder's smoothing is the same recursion with alpha 1 / nPeriods, so a 14-bar Wilder average
    ''' reacts like a 27-bar exponential one (2 / 28 = 1 / 14). It shares Ema's simple-average seed
    ''' at nFrom + nPeriods - 1.
    ''' </summary>
    Private Shared Function Wilder(ByVal af() As Single, ByVal nLast As Integer, ByVal nPeriods As Integer, Optional ByVal nFrom As Integer = 0) As Single()
        Return Ema(af, nLast, nPeriods, nFrom, 1 / nPeriods)
    End Function

    ''' <summary>Linearly weighted average, the newest bar weighing nPeriods.</summary>
    Private Shared Function Wma(ByVal af() As Single, ByVal nLast As Integer, ByVal nPeriods As Integer) As Single()
        Dim afOut(nLast) As Single
        ' The weights run from nPeriods down to 1, so they sum to nPeriods (nPeriods + 1) / 2.
        ' Example: nPeriods 3 over 1, 2, 3 gives (3 x 3 + 2 x 2 + 1 x 1) / 6 = 14 / 6, about 2.33.
        ' There is no nFrom, so the weighting always starts at bar 0.
        Dim dDivisor As Double = nPeriods * (nPeriods + 1) / 2
        For i As Integer = nPeriods - 1 To nLast
            Dim dSum As Double
            ' In Visual Basic, a local declared inside a loop keeps its value from the previous
            ' pass. This explicit reset to 0 is what restarts the sum at each bar; without it,
            ' every bar would add onto the last one.
            dSum = 0
            ' Recomputes each window in full, with nPeriods multiplications per bar. k is the
            ' distance back from bar i, so the newest bar weighs nPeriods and the oldest weighs 1.
            For k As Integer = 0 To nPeriods - 1
                dSum += af(i - k) * (nPeriods - k)
            Next
            afOut(i) = CSng(dSum / dDivisor)
        Next
        Return afOut
    End Function

    ''' <summary>
    ''' The same sliding sum as Sma, without the division; bars before nFrom + nPeriods - 1 stay 0.
    ''' Several oscillators pass nFrom 1 because their inputs are one-bar changes, which have no
    ''' value at bar 0.
    ''' </summary>
    Private Shared Function RollSum(ByVal af() As Single, ByVal nLast As Integer, ByVal nPeriods As Integer, Optional ByVal nFrom As Integer = 0) As Single()
        Dim afOut(nLast) As Single
        Dim dSum As Double
        For i As Integer = nFrom To nLast
            dSum += af(i)
            If i - nPeriods >= nFrom Then dSum -= af(i - nPeriods)
            If i >= nFrom + nPeriods - 1 Then afOut(i) = CSng(dSum)
        Next
        Return afOut
    End Function

    ''' <summary>Highest (bMax) or lowest value of the nPeriods bars ending at each bar.</summary>
    Private Shared Function RollExtreme(ByVal af() As Single, ByVal nLast As Integer, ByVal nPeriods As Integer, ByVal bMax As Boolean, Optional ByVal nFrom As Integer = 0) As Single()
        Dim afOut(nLast) As Single
        ' Scans the whole window at each bar, with nPeriods - 1 comparisons per bar. fValue starts
        ' at the bar itself, so a one-bar window returns the value unchanged. bMax is tested
        ' inside the loop and picks Max or Min for each comparison.
        For i As Integer = nFrom + nPeriods - 1 To nLast
            Dim fValue As Single = af(i)
            For k As Integer = i - nPeriods + 1 To i - 1
                If bMax Then fValue = Math.Max(fValue, af(k)) Else fValue = Math.Min(fValue, af(k))
            Next
            afOut(i) = fValue
        Next
        Return afOut
    End Function

    ''' <summary>Standard deviation over nPeriods bars: of the population, or of a sample.</summary>
    Private Shared Function StdDevArr(ByVal af() As Single, ByVal nLast As Integer, ByVal nPeriods As Integer, ByVal bSample As Boolean, Optional ByVal nFrom As Integer = 0) As Single()
        Dim afOut(nLast) As Single
        ' Two passes per window: the mean first, then the squared distances from it. Example: 2,
        ' 4, 6 has mean 4 and squares 4 + 0 + 4 = 8. The population deviation is sqrt(8 / 3),
        ' about 1.63, and the sample deviation is sqrt(8 / 2) = 2.
        For i As Integer = nFrom + nPeriods - 1 To nLast
            Dim dMean As Double = 0
            Dim dSquares As Double = 0
            For k As Integer = i - nPeriods + 1 To i
                dMean += af(k)
            Next
            dMean /= nPeriods
            For k As Integer = i - nPeriods + 1 To i
                dSquares += (af(k) - dMean) ^ 2
            Next
            afOut(i) = CSng(Math.Sqrt(dSquares / If(bSample, nPeriods - 1, nPeriods)))
        Next
        Return afOut
    End Function

    ''' <summary>
    ''' Least-squares line through the nPeriods bars ending at each bar: its slope per bar and its
    ''' value at that last bar.
    ''' </summary>
    Private Shared Sub LinReg(ByVal af() As Single, ByVal nLast As Integer, ByVal nPeriods As Integer, ByRef afSlope() As Single, ByRef afEnd() As Single, Optional ByVal nFrom As Integer = 0)
        ' x runs from 0 to nPeriods - 1 inside each window, so the x sums are fixed and computed
        ' once: Sx = n(n - 1)/2 and Sxx = (n - 1)n(2n - 1)/6. Example: n 3 gives Sx 3, Sxx 5 and a
        ' denominator of 3 x 5 - 9 = 6.
        Dim dSx As Double = nPeriods * (nPeriods - 1) / 2
        Dim dSxx As Double = (nPeriods - 1) * nPeriods * (2 * nPeriods - 1) / 6
        ' The denominator is 0 only for nPeriods 1, a one-point window. The slope is then taken as
        ' 0, and the end point equals the bar's own value.
        Dim dDenom As Double = nPeriods * dSxx - dSx * dSx
        ' Both outputs are replaced by fresh arrays sized to nLast, so callers pass Nothing and
        ' get zeros before nFrom + nPeriods - 1.
        ReDim afSlope(nLast)
        ReDim afEnd(nLast)
        For i As Integer = nFrom + nPeriods - 1 To nLast
            Dim dSy As Double = 0
            Dim dSxy As Double = 0
            For k As Integer = 0 To nPeriods - 1
                dSy += af(i - nPeriods + 1 + k)
                dSxy += k * af(i - nPeriods + 1 + k)
            Next
            ' Least-squares slope (n Sxy - Sx Sy) / (n Sxx - Sx^2). Worked: values 1, 2, 4 with n
            ' 3 give Sy 7 and Sxy 0 + 2 + 8 = 10, so the slope is (30 - 21) / 6 = 1.5.
            Dim dSlope As Double = If(dDenom = 0, 0, (nPeriods * dSxy - dSx * dSy) / dDenom)
            afSlope(i) = CSng(dSlope)
            ' The intercept (Sy - slope Sx) / n is the line at x 0, and adding slope x (n - 1)
            ' moves it to the window's last bar. For 1, 2, 4 the intercept is (7 - 4.5) / 3 =
            ' 0.833 and the end point is 0.833 + 3 = 3.833.
            afEnd(i) = CSng((dSy - dSlope * dSx) / nPeriods + dSlope * (nPeriods - 1))
        Next
    End Sub

    ''' <summary>True range: high to low, widened to the previous close. Bar 0 has high minus low.</summary>
    Private Shared Function TrueRange(ByVal afHigh() As Single, ByVal afLow() As Single, ByVal afClose() As Single, ByVal nLast As Integer) As Single()
        Dim afOut(nLast) As Single
        For i As Integer = 0 To nLast
            ' Bar 0 has no previous close, so its range is the bar's own span. Later bars stretch
            ' the span to the previous close: high 10, low 8 and previous close 11 give max(10,
            ' 11) - min(8, 11) = 3, not 2.
            If i = 0 Then
                afOut(i) = afHigh(i) - afLow(i)
            Else
                afOut(i) = Math.Max(afHigh(i), afClose(i - 1)) - Math.Min(afLow(i), afClose(i - 1))
            End If
        Next
        Return afOut
    End Function

    ''' <summary>
    ''' The division guard used across the library. A zero denominator gives 0 instead of an
    ''' infinity or NaN, so flat ranges, zero volumes and zero prices produce 0 in the output. Only
    ''' an exact 0 is caught; a tiny denominator still divides.
    ''' </summary>
    Private Shared Function Ratio(ByVal dNum As Double, ByVal dDen As Double) As Single
        If dDen = 0 Then Return 0
        Return CSng(dNum / dDen)
    End Function

#End Region

#Region "Moving averages and price transforms"

    ''' <summary>
    ''' This is the pattern most indicators below follow: Rng fixes the bars, Enough checks the
    ''' periods and the history, a helper fills a full array from bar 0, and Emit copies the asked
    ''' slice. Example: nPeriods 5 over 100 bars with nStart 90 and nNum 10 computes all 100
    ''' averages and writes bars 90 to 99.
    ''' </summary>
    Public Overrides Function indSimpleMovAvg(ByVal nStart As Integer, ByVal nNum As Integer, ByVal afData() As Single, ByVal nPeriods As Integer, ByRef afOut() As Single) As Boolean
        Dim nFirst, nLast As Integer
        If Not Rng(nStart, nNum, nFirst, nLast, afData) OrElse Not Enough(nLast, nPeriods, nPeriods) Then Return False
        Return Emit(Sma(afData, nLast, nPeriods), nFirst, nLast, afData.Length, afOut)
    End Function

    ''' <summary>
    ''' The seed is the simple average of bars 0 to nPeriods - 1, so the first value appears at bar
    ''' nPeriods - 1, the same bar as the simple average's first value.
    ''' </summary>
    Public Overrides Function indExpMovAvg(ByVal nStart As Integer, ByVal nNum As Integer, ByVal afData() As Single, ByVal nPeriods As Integer, ByRef afOut() As Single) As Boolean
        Dim nFirst, nLast As Integer
        If Not Rng(nStart, nNum, nFirst, nLast, afData) OrElse Not Enough(nLast, nPeriods, nPeriods) Then Return False
        Return Emit(Ema(afData, nLast, nPeriods), nFirst, nLast, afData.Length, afOut)
    End Function

    ''' <summary>
    ''' Needs only nPeriods bars. The weighted average has no seed and recomputes each window, so
    ''' its first value is at bar nPeriods - 1.
    ''' </summary>
    Public Overrides Function indWeightedMovAvg(ByVal nStart As Integer, ByVal nNum As Integer, ByVal afData() As Single, ByVal nPeriods As Integer, ByRef afOut() As Single) As Boolean
        Dim nFirst, nLast As Integer
        If Not Rng(nStart, nNum, nFirst, nLast, afData) OrElse Not Enough(nLast, nPeriods, nPeriods) Then Return False
        Return Emit(Wma(afData, nLast, nPeriods), nFirst, nLast, afData.Length, afOut)
    End Function

    ''' <summary>A simple average of a simple average; the two lengths add up to nPeriods + 1.</summary>
    Public Overrides Function indTriangularMovingAverage(ByVal nStart As Integer, ByVal nNum As Integer, ByVal afData() As Single, ByVal nPeriods As Integer, ByRef afOut() As Single) As Boolean
        Dim nFirst, nLast As Integer
        If Not Rng(nStart, nNum, nFirst, nLast, afData) OrElse Not Enough(nLast, nPeriods, nPeriods) Then Return False
        ' The length is split so that the two windows add up to one bar more than nPeriods:
        ' nPeriods 5 gives 3 and 3, and nPeriods 4 gives 2 and 3. The second average starts at
        ' nPeriods1 - 1, the inner average's first valid bar. Its first value therefore falls at
        ' (nPeriods1 - 1) + (nPeriods2 - 1) = nPeriods - 1, within the bars Enough checked.
        Dim nPeriods1 As Integer = (nPeriods + 1) \ 2
        Dim nPeriods2 As Integer = nPeriods + 1 - nPeriods1
        Return Emit(Sma(Sma(afData, nLast, nPeriods1), nLast, nPeriods2, nPeriods1 - 1), nFirst, nLast, afData.Length, afOut)
    End Function

    ''' <summary>Exponential average of 2 x value minus the value (nPeriods - 1) / 2 bars back.</summary>
    Public Overrides Function indZeroLagExponentialMovingAverage(ByVal nStart As Integer, ByVal nNum As Integer, ByVal afData() As Single, ByVal nPeriods As Integer, ByRef afOut() As Single) As Boolean
        Dim nFirst, nLast As Integer
        If Not Rng(nStart, nNum, nFirst, nLast, afData) OrElse Not Enough(nLast, nPeriods + (nPeriods - 1) \ 2, nPeriods) Then Return False
        ' The lag is (nPeriods - 1) \ 2, so nPeriods 10 gives 4. The source is only defined from
        ' bar nLag, so the exponential average starts there. Its first value is at nLag + nPeriods
        ' - 1 (bar 13 for nPeriods 10), which is why Enough asks for nPeriods + lag bars.
        Dim nLag As Integer = (nPeriods - 1) \ 2
        Dim afSource(nLast) As Single
        For i As Integer = nLag To nLast
            ' Adds the change over the lag to the current value (2 x value - older value). Bars
            ' before nLag stay 0, and Ema's nFrom skips them.
            afSource(i) = 2 * afData(i) - afData(i - nLag)
        Next
        Return Emit(Ema(afSource, nLast, nPeriods, nLag), nFirst, nLast, afData.Length, afOut)
    End Function

    ''' <summary>
    ''' Kaufman's adaptive average: the efficiency ratio over nEffPeriods bars sets the smoothing
    ''' between the fast and the slow exponential constants, squared.
    ''' </summary>
    Public Overrides Function indMovingAverageAdaptive(ByVal nStart As Integer, ByVal nNum As Integer, ByVal afData() As Single, ByVal nFastPeriods As Integer, ByVal nSlowPeriods As Integer, ByVal nEffPeriods As Integer, ByRef afOut() As Single) As Boolean
        Dim nFirst, nLast As Integer
        If Not Rng(nStart, nNum, nFirst, nLast, afData) OrElse Not Enough(nLast, nEffPeriods + 1, nFastPeriods, nSlowPeriods, nEffPeriods) Then Return False
        Dim afCalc(nLast) As Single
        Dim dFast As Double = 2 / (nFastPeriods + 1)
        Dim dSlow As Double = 2 / (nSlowPeriods + 1)
        ' The average starts at the data value of bar nEffPeriods - 1, the first bar with a full
        ' look-back. Bars before it stay 0.
        Dim dValue As Double = afData(nEffPeriods - 1)
        afCalc(nEffPeriods - 1) = afData(nEffPeriods - 1)
        For i As Integer = nEffPeriods To nLast
            Dim dNoise As Double = 0
            ' Noise is the sum of the nEffPeriods one-bar moves ending at bar i, reaching back to
            ' bar i - nEffPeriods. It is never below the net move, so the efficiency ratio stays
            ' between 0 and 1, and a flat stretch with no noise gives 0.
            For k As Integer = i - nEffPeriods + 1 To i
                dNoise += Math.Abs(afData(k) - afData(k - 1))
            Next
            Dim dEff As Double = If(dNoise = 0, 0, Math.Abs(afData(i) - afData(i - nEffPeriods)) / dNoise)
            ' The constant moves from the slow one to the fast one as efficiency goes from 0 to 1,
            ' and is then squared. Example: fast 2 and slow 30 give constants of 0.667 and 0.0645.
            ' Efficiency 1 gives 0.444 and efficiency 0 gives about 0.0042, so a choppy market
            ' barely moves the average.
            Dim dConst As Double = (dEff * (dFast - dSlow) + dSlow) ^ 2
            dValue += dConst * (afData(i) - dValue)
            afCalc(i) = CSng(dValue)
        Next
        Return Emit(afCalc, nFirst, nLast, afData.Length, afOut)
    End Function

    ''' <summary>
    ''' Simple averages of the highs and of the lows, nOffset bars later, fPctAbove percent above and
    ''' fPctBelow percent below.
    ''' </summary>
    Public Overrides Function indMovingAverageEnvelope(ByVal nStart As Integer, ByVal nNum As Integer, ByVal afHigh() As Single, ByVal afLow() As Single, ByVal nPeriods As Integer, ByVal nOffset As Integer, ByVal fPctAbove As Single, ByVal fPctBelow As Single, ByRef afUpper() As Single, ByRef afLower() As Single) As Boolean
        Dim nFirst, nLast As Integer
        If Not Rng(nStart, nNum, nFirst, nLast, afHigh, afLow) OrElse Not Enough(nLast, nPeriods + Math.Max(nOffset, 0), nPeriods) Then Return False
        Dim afHighAvg() As Single = Sma(afHigh, nLast, nPeriods)
        Dim afLowAvg() As Single = Sma(afLow, nLast, nPeriods)
        Dim afUp(nLast), afDown(nLast) As Single
        ' Values are drawn nOffset bars after the average they come from, so the first one is at
        ' nPeriods - 1 + nOffset. Example: nPeriods 10 with nOffset 2 starts at bar 11, using the
        ' averages of bar 9.
        For i As Integer = nPeriods - 1 + Math.Max(nOffset, 0) To nLast
            ' fPctAbove 2 scales the high average by 1.02, and fPctBelow 2 scales the low average
            ' by 0.98.
            afUp(i) = afHighAvg(i - nOffset) * (1 + fPctAbove / 100)
            afDown(i) = afLowAvg(i - nOffset) * (1 - fPctBelow / 100)
        Next
        ' Both bands cover the same bars and are sized to afHigh's length, so the upper and lower
        ' bands stay aligned by index.
        Emit(afUp, nFirst, nLast, afHigh.Length, afUpper)
        Return Emit(afDown, nFirst, nLast, afHigh.Length, afLower)
    End Function

    ''' <summary>Trading bands: simple averages of highs and lows, fPercent percent outward.</summary>
    Public Overrides Function indPriceEnvelopes(ByVal nStart As Integer, ByVal nNum As Integer, ByVal afHigh() As Single, ByVal afLow() As Single, ByVal nPeriods As Integer, ByVal fPercent As Single, ByRef afUpper() As Single, ByRef afLower() As Single) As Boolean
        ' Uses the same percent both ways and no offset; the checks and sizing come from the
        ' envelope.
        Return indMovingAverageEnvelope(nStart, nNum, afHigh, afLow, nPeriods, 0, fPercent, fPercent, afUpper, afLower)
    End Function

    Public Overrides Function indMedianPrice(ByVal nStart As Integer, ByVal nNum As Integer, ByVal afHigh() As Single, ByVal afLow() As Single, ByRef afOut() As Single) As Boolean
        Dim nFirst, nLast As Integer
        If Not Rng(nStart, nNum, nFirst, nLast, afHigh, afLow) Then Return False
        Dim afCalc(nLast) As Single
        For i As Integer = nFirst To nLast
            ' Only bars nFirst..nLast are computed, since this transform needs no history. The
            ' rest of afCalc stays 0 but is never copied out.
            afCalc(i) = (afHigh(i) + afLow(i)) / 2
        Next
        Return Emit(afCalc, nFirst, nLast, afHigh.Length, afOut)
    End Function

    Public Overrides Function indTypicalPrice(ByVal nStart As Integer, ByVal nNum As Integer, ByVal afHigh() As Single, ByVal afLow() As Single, ByVal afClose() As Single, ByRef afOut() As Single) As Boolean
        Dim nFirst, nLast As Integer
        If Not Rng(nStart, nNum, nFirst, nLast, afHigh, afLow, afClose) Then Return False
        Return Emit(Typical(afHigh, afLow, afClose, nLast), nFirst, nLast, afHigh.Length, afOut)
    End Function

    ''' <summary>
    ''' Computes every bar from 0 to nLast because Keltner, CCI, the trading channel index and the
    ''' money flow index average it over windows that reach before the asked range.
    ''' </summary>
    Private Shared Function Typical(ByVal afHigh() As Single, ByVal afLow() As Single, ByVal afClose() As Single, ByVal nLast As Integer) As Single()
        Dim afCalc(nLast) As Single
        For i As Integer = 0 To nLast
            afCalc(i) = (afHigh(i) + afLow(i) + afClose(i)) / 3
        Next
        Return afCalc
    End Function

    Public Overrides Function indWeightedClose(ByVal nStart As Integer, ByVal nNum As Integer, ByVal afHigh() As Single, ByVal afLow() As Single, ByVal afClose() As Single, ByRef afOut() As Single) As Boolean
        Dim nFirst, nLast As Integer
        If Not Rng(nStart, nNum, nFirst, nLast, afHigh, afLow, afClose) Then Return False
        Dim afCalc(nLast) As Single
        For i As Integer = nFirst To nLast
            ' The close counts twice: high 10, low 8 and close 9.5 give (10 + 8 + 19) / 4 = 9.25.
            afCalc(i) = (afHigh(i) + afLow(i) + 2 * afClose(i)) / 4
        Next
        Return Emit(afCalc, nFirst, nLast, afHigh.Length, afOut)
    End Function

    ''' <summary>The average of every value from bar 0 to each bar.</summary>
    Public Overrides Function indRunningAveragePrice(ByVal nStart As Integer, ByVal nNum As Integer, ByVal afData() As Single, ByRef afOut() As Single) As Boolean
        Dim nFirst, nLast As Integer
        If Not Rng(nStart, nNum, nFirst, nLast, afData) Then Return False
        Dim afCalc(nLast) As Single
        Dim dSum As Double
        ' Starts at bar 0 whatever nFirst is, so each value is the mean of the whole history: 2,
        ' 4, 6 gives 2, 3, 4.
        For i As Integer = 0 To nLast
            dSum += afData(i)
            afCalc(i) = CSng(dSum / (i + 1))
        Next
        Return Emit(afCalc, nFirst, nLast, afData.Length, afOut)
    End Function

#End Region

#Region "Highs, lows, channels and bands"

    Public Overrides Function indHighestHigh(ByVal nStart As Integer, ByVal nNum As Integer, ByVal afData() As Single, ByVal nPeriods As Integer, ByRef afOut() As Single) As Boolean
        Dim nFirst, nLast As Integer
        If Not Rng(nStart, nNum, nFirst, nLast, afData) OrElse Not Enough(nLast, nPeriods, nPeriods) Then Return False
        ' The window includes the bar itself and the nPeriods - 1 bars before it. With nPeriods 1
        ' the output equals the input.
        Return Emit(RollExtreme(afData, nLast, nPeriods, True), nFirst, nLast, afData.Length, afOut)
    End Function

    Public Overrides Function indLowestLow(ByVal nStart As Integer, ByVal nNum As Integer, ByVal afData() As Single, ByVal nPeriods As Integer, ByRef afOut() As Single) As Boolean
        Dim nFirst, nLast As Integer
        If Not Rng(nStart, nNum, nFirst, nLast, afData) OrElse Not Enough(nLast, nPeriods, nPeriods) Then Return False
        Return Emit(RollExtreme(afData, nLast, nPeriods, False), nFirst, nLast, afData.Length, afOut)
    End Function

    ''' <summary>The highest value of the nPeriods bars ending at each bar; Nothing on failure.</summary>
    Public Overrides Function indMovingMaximum(ByVal nStart As Integer, ByVal nNum As Integer, ByVal nPeriods As Integer, ByVal afData() As Single) As Single()
        Dim afOut() As Single = Nothing
        ' afOut starts as Nothing, so Emit sizes it to afData's length and bars outside the range
        ' come back as 0. Here nPeriods comes before afData in the argument list.
        If Not indHighestHigh(nStart, nNum, afData, nPeriods, afOut) Then Return Nothing
        Return afOut
    End Function

    Public Overrides Function indMovingMinimum(ByVal nStart As Integer, ByVal nNum As Integer, ByVal nPeriods As Integer, ByVal afData() As Single) As Single()
        Dim afOut() As Single = Nothing
        ' Mirrors indMovingMaximum, using the lowest-low helper.
        If Not indLowestLow(nStart, nNum, afData, nPeriods, afOut) Then Return Nothing
        Return afOut
    End Function

    ''' <summary>Highest high and lowest low of nPeriods bars, drawn nOffset bars later.</summary>
    Public Overrides Function indDonchianChannels(ByVal nStart As Integer, ByVal nNum As Integer, ByVal afHigh() As Single, ByVal afLow() As Single, ByVal nPeriods As Integer, ByVal nOffset As Integer, ByRef afUpper() As Single, ByRef afLower() As Single) As Boolean
        Dim nFirst, nLast As Integer
        If Not Rng(nStart, nNum, nFirst, nLast, afHigh, afLow) OrElse Not Enough(nLast, nPeriods + Math.Max(nOffset, 0), nPeriods) Then Return False
        Dim afHighest() As Single = RollExtreme(afHigh, nLast, nPeriods, True)
        Dim afLowest() As Single = RollExtreme(afLow, nLast, nPeriods, False)
        Dim afUp(nLast), afDown(nLast) As Single
        ' Uses the same shift as the moving average envelope: the channel at bar i is the one
        ' computed at i - nOffset. With nOffset 1, a bar is compared with the previous bar's
        ' extremes, so it can break out of them.
        For i As Integer = nPeriods - 1 + Math.Max(nOffset, 0) To nLast
            afUp(i) = afHighest(i - nOffset)
            afDown(i) = afLowest(i - nOffset)
        Next
        Emit(afUp, nFirst, nLast, afHigh.Length, afUpper)
        Return Emit(afDown, nFirst, nLast, afHigh.Length, afLower)
    End Function

    ''' <summary>
    ''' Simple average (middle) and fDeviations population standard deviations above and below it;
    ''' afStdDev holds the standard deviation itself.
    ''' </summary>
    Public Overrides Function indBollingerBands(ByVal nStart As Integer, ByVal nNum As Integer, ByVal afData() As Single, ByVal nPeriods As Integer, ByVal fDeviations As Single, ByRef afUpper() As Single, ByRef afStdDev() As Single, ByRef afMiddle() As Single, ByRef afLower() As Single) As Boolean
        Dim nFirst, nLast As Integer
        If Not Rng(nStart, nNum, nFirst, nLast, afData) OrElse Not Enough(nLast, nPeriods, nPeriods) Then Return False
        ' The middle band and the deviation both span the nPeriods bars ending at each bar and are
        ' valid from nPeriods - 1. The deviation divides by nPeriods.
        Dim afMid() As Single = Sma(afData, nLast, nPeriods)
        Dim afDev() As Single = StdDevArr(afData, nLast, nPeriods, False)
        Dim afUp(nLast), afDown(nLast) As Single
        For i As Integer = nPeriods - 1 To nLast
            ' Example: an average of 100, a deviation of 2 and fDeviations 2 give bands at 104 and
            ' 96.
            afUp(i) = afMid(i) + fDeviations * afDev(i)
            afDown(i) = afMid(i) - fDeviations * afDev(i)
        Next
        Emit(afUp, nFirst, nLast, afData.Length, afUpper)
        ' The four outputs are emitted in turn, and each is resized to afData's length on its own,
        ' so a caller may pass arrays of different lengths.
        Emit(afDev, nFirst, nLast, afData.Length, afStdDev)
        Emit(afMid, nFirst, nLast, afData.Length, afMiddle)
        Return Emit(afDown, nFirst, nLast, afData.Length, afLower)
    End Function

    ''' <summary>Simple average of the typical price, plus and minus the simple average of high - low.</summary>
    Public Overrides Function indKeltnerChannel(ByVal nStart As Integer, ByVal nNum As Integer, ByVal afHigh() As Single, ByVal afLow() As Single, ByVal afClose() As Single, ByVal nPeriods As Integer, ByRef afUpper() As Single, ByRef afLower() As Single) As Boolean
        Dim nFirst, nLast As Integer
        If Not Rng(nStart, nNum, nFirst, nLast, afHigh, afLow, afClose) OrElse Not Enough(nLast, nPeriods, nPeriods) Then Return False
        Dim afRange(nLast) As Single
        For i As Integer = 0 To nLast
            ' The band width uses each bar's high - low, not the true range, so gaps between bars
            ' do not widen it.
            afRange(i) = afHigh(i) - afLow(i)
        Next
        ' Both averages are valid from nPeriods - 1, where the band loop starts.
        Dim afMid() As Single = Sma(Typical(afHigh, afLow, afClose, nLast), nLast, nPeriods)
        Dim afBand() As Single = Sma(afRange, nLast, nPeriods)
        Dim afUp(nLast), afDown(nLast) As Single
        For i As Integer = nPeriods - 1 To nLast
            afUp(i) = afMid(i) + afBand(i)
            afDown(i) = afMid(i) - afBand(i)
        Next
        Emit(afUp, nFirst, nLast, afHigh.Length, afUpper)
        Return Emit(afDown, nFirst, nLast, afHigh.Length, afLower)
    End Function

    ''' <summary>
    ''' The nLRPeriods regression end point, smoothed over nSmoothingPeriods (middle), plus and
    ''' minus nOffset standard errors of the regression, smoothed the same way.
    ''' </summary>
    Public Overrides Function indStandardErrorBands(ByVal nStart As Integer, ByVal nNum As Integer, ByVal afData() As Single, ByVal nLRPeriods As Integer, ByVal nSmoothingPeriods As Integer, ByVal nOffset As Integer, ByRef afLower() As Single, ByRef afMiddle() As Single, ByRef afUpper() As Single) As Boolean
        Dim nFirst, nLast As Integer
        If Not Rng(nStart, nNum, nFirst, nLast, afData) OrElse Not Enough(nLast, nLRPeriods + nSmoothingPeriods - 1, nLRPeriods, nSmoothingPeriods) Then Return False
        Dim afSlope() As Single = Nothing, afEnd() As Single = Nothing
        LinReg(afData, nLast, nLRPeriods, afSlope, afEnd)
        Dim afErr(nLast) As Single
        ' For each window, the residual at bar i - k is that bar's distance from the line. The
        ' line's value k bars before the end is end - slope x k.
        For i As Integer = nLRPeriods - 1 To nLast
            Dim dSquares As Double = 0
            For k As Integer = 0 To nLRPeriods - 1
                dSquares += (afData(i - k) - (afEnd(i) - afSlope(i) * k)) ^ 2
            Next
            ' Standard error of the estimate: sqrt(sum of squared residuals / (n - 2)). With two
            ' or fewer points the line fits exactly, so the error is set to 0 instead of dividing
            ' by 0 or by a negative count.
            afErr(i) = CSng(If(nLRPeriods > 2, Math.Sqrt(dSquares / (nLRPeriods - 2)), 0))
        Next
        ' Both smoothings start at nLRPeriods - 1, where the regression first has a value, so
        ' their first output is at nLRPeriods + nSmoothingPeriods - 2. Example: nLRPeriods 21 with
        ' smoothing 3 gives bar 22, which needs the 23 bars Enough checked.
        Dim afMid() As Single = Sma(afEnd, nLast, nSmoothingPeriods, nLRPeriods - 1)
        Dim afBand() As Single = Sma(afErr, nLast, nSmoothingPeriods, nLRPeriods - 1)
        Dim afUp(nLast), afDown(nLast) As Single
        For i As Integer = nLRPeriods + nSmoothingPeriods - 2 To nLast
            ' nOffset is a whole number of standard errors: 2, with a smoothed error of 0.5, puts
            ' the bands 1 point either side of the middle.
            afUp(i) = afMid(i) + nOffset * afBand(i)
            afDown(i) = afMid(i) - nOffset * afBand(i)
        Next
        ' The outputs are emitted lower, middle, upper, matching the parameter order. The raw
        ' error series itself is not returned.
        Emit(afDown, nFirst, nLast, afData.Length, afLower)
        Emit(afMid, nFirst, nLast, afData.Length, afMiddle)
        Return Emit(afUp, nFirst, nLast, afData.Length, afUpper)
    End Function

    ''' <summary>
    ''' The levels a bar must pass to break out: the previous close plus and minus fRange times the
    ''' previous bar's Wilder average true range (afATR).
    ''' </summary>
    Public Overrides Function indVolatilityBreakoutRange(ByVal nStart As Integer, ByVal nNum As Integer, ByVal afHigh() As Single, ByVal afLow() As Single, ByVal afClose() As Single, ByVal nPeriods As Integer, ByVal fRange As Single, ByRef afUpper() As Single, ByRef afLower() As Single, ByRef afATR() As Single) As Boolean
        Dim nFirst, nLast As Integer
        If Not Rng(nStart, nNum, nFirst, nLast, afHigh, afLow, afClose) OrElse Not Enough(nLast, nPeriods + 1, nPeriods) Then Return False
        ' The Wilder average of the true range starts at bar 0 and is valid from nPeriods - 1. The
        ' levels use the previous bar's close and average, so they begin one bar later, at
        ' nPeriods.
        Dim afAvg() As Single = Wilder(TrueRange(afHigh, afLow, afClose, nLast), nLast, nPeriods)
        Dim afUp(nLast), afDown(nLast) As Single
        For i As Integer = nPeriods To nLast
            ' Example: a previous close of 50, a previous average true range of 1.2 and fRange 1.5
            ' give levels of 51.8 and 48.2 for the current bar.
            afUp(i) = afClose(i - 1) + fRange * afAvg(i - 1)
            afDown(i) = afClose(i - 1) - fRange * afAvg(i - 1)
        Next
        Emit(afUp, nFirst, nLast, afHigh.Length, afUpper)
        ' afATR is emitted unshifted, so each bar holds its own average, not the one its levels
        ' used.
        Emit(afAvg, nFirst, nLast, afHigh.Length, afATR)
        Return Emit(afDown, nFirst, nLast, afHigh.Length, afLower)
    End Function

    ''' <summary>
    ''' Random walk index: for each look-back k from nMinPeriods to nMaxPeriods, the move from the
    ''' low (high) k bars back over the average true range of k bars times the square root of k; the
    ''' largest is kept. afAverageRange is the average true range over nMaxPeriods.
    ''' </summary>
    Public Overrides Function indRandomWalk(ByVal nStart As Integer, ByVal nNum As Integer, ByVal afHigh() As Single, ByVal afLow() As Single, ByVal afClose() As Single, ByVal nMinPeriods As Integer, ByVal nMaxPeriods As Integer, ByRef afHighIndex() As Single, ByRef afLowIndex() As Single, ByRef afAverageRange() As Single) As Boolean
        Dim nFirst, nLast As Integer
        If Not Rng(nStart, nNum, nFirst, nLast, afHigh, afLow, afClose) OrElse Not Enough(nLast, nMaxPeriods + 1, nMinPeriods, nMaxPeriods) OrElse nMinPeriods > nMaxPeriods Then Return False
        Dim afTR() As Single = TrueRange(afHigh, afLow, afClose, nLast)
        Dim afUp(nLast), afDown(nLast) As Single
        ' Starts at nMaxPeriods so that i - k never goes below 0. The true ranges used reach back
        ' to bar i - nMaxPeriods + 1, which is at least 1, so bar 0's plain high - low never
        ' enters.
        For i As Integer = nMaxPeriods To nLast
            Dim dRange As Double = 0
            For k As Integer = 1 To nMaxPeriods
                ' dRange grows by one true range per k, so each look-back reuses the previous sum
                ' instead of starting over.
                dRange += afTR(i - k + 1)
                If k >= nMinPeriods Then
                    ' The expected range of a random walk over k bars is the average true range
                    ' times sqrt(k). Example: k 4 with ranges summing to 8 gives 2 x 2 = 4, and a
                    ' move of 6 from the low four bars back gives an index of 1.5.
                    Dim dScale As Double = dRange / k * Math.Sqrt(k)
                    ' Taking the maximum against an array that starts at 0 means negative moves
                    ' leave the index at 0. Only look-backs from nMinPeriods up compete.
                    afUp(i) = Math.Max(afUp(i), Ratio(afHigh(i) - afLow(i - k), dScale))
                    afDown(i) = Math.Max(afDown(i), Ratio(afHigh(i - k) - afLow(i), dScale))
                End If
            Next
        Next
        Emit(afUp, nFirst, nLast, afHigh.Length, afHighIndex)
        ' The average range is the simple average of nMaxPeriods true ranges. Where its window
        ' reaches bar 0, it includes bar 0's high - low.
        Emit(Sma(afTR, nLast, nMaxPeriods), nFirst, nLast, afHigh.Length, afAverageRange)
        Return Emit(afDown, nFirst, nLast, afHigh.Length, afLowIndex)
    End Function

#End Region

#Region "Momentum and oscillators"

    Public Overrides Function indMomentum(ByVal nStart As Integer, ByVal nNum As Integer, ByVal afData() As Single, ByVal nPeriods As Integer, ByRef afOut() As Single) As Boolean
        Dim nFirst, nLast As Integer
        If Not Rng(nStart, nNum, nFirst, nLast, afData) OrElse Not Enough(nLast, nPeriods + 1, nPeriods) Then Return False
        Dim afCalc(nLast) As Single
        ' The change over nPeriods bars: 55 now and 50 nPeriods back give 5. It starts at
        ' nPeriods, which is why Enough asks for nPeriods + 1 bars.
        For i As Integer = nPeriods To nLast
            afCalc(i) = afData(i) - afData(i - nPeriods)
        Next
        Return Emit(afCalc, nFirst, nLast, afData.Length, afOut)
    End Function

    ''' <summary>Percent change over nPeriods bars.</summary>
    Public Overrides Function indPriceRateOfChange(ByVal nStart As Integer, ByVal nNum As Integer, ByVal afData() As Single, ByVal nPeriods As Integer, ByRef afOut() As Single) As Boolean
        Dim nFirst, nLast As Integer
        If Not Rng(nStart, nNum, nFirst, nLast, afData) OrElse Not Enough(nLast, nPeriods + 1, nPeriods) Then Return False
        Return Emit(Roc(afData, nLast, nPeriods), nFirst, nLast, afData.Length, afOut)
    End Function

    Private Shared Function Roc(ByVal afData() As Single, ByVal nLast As Integer, ByVal nPeriods As Integer, Optional ByVal nFrom As Integer = 0) As Single()
        Dim afCalc(nLast) As Single
        For i As Integer = nFrom + nPeriods To nLast
            ' Percent change: 50 to 55 gives 100 x 5 / 50 = 10. A zero older value gives 0 through
            ' Ratio. nFrom lets the input be another series that is only valid from nFrom, so the
            ' first change is at nFrom + nPeriods.
            afCalc(i) = Ratio(100.0 * (afData(i) - afData(i - nPeriods)), afData(i - nPeriods))
        Next
        Return afCalc
    End Function

    ''' <summary>Wilder's relative strength index.</summary>
    Public Overrides Function indRelStrengthIndex(ByVal nStart As Integer, ByVal nNum As Integer, ByVal afData() As Single, ByVal nPeriods As Integer, ByRef afOut() As Single) As Boolean
        Dim nFirst, nLast As Integer
        If Not Rng(nStart, nNum, nFirst, nLast, afData) OrElse Not Enough(nLast, nPeriods + 1, nPeriods) Then Return False
        Dim afUp(nLast), afDown(nLast) As Single
        For i As Integer = 1 To nLast
            ' Up and down moves begin at bar 1. A bar is an up move, a down move or neither, and
            ' bar 0 has no move.
            afUp(i) = Math.Max(afData(i) - afData(i - 1), 0)
            afDown(i) = Math.Max(afData(i - 1) - afData(i), 0)
        Next
        ' Both averages start at bar 1, where the moves begin, so the seed is the plain mean of
        ' bars 1..nPeriods and the first index falls at bar nPeriods. Example: 14 periods need 15
        ' bars and give their first value at bar 14.
        Return Emit(UpShare(Wilder(afUp, nLast, nPeriods, 1), Wilder(afDown, nLast, nPeriods, 1), nPeriods, nLast), nFirst, nLast, afData.Length, afOut)
    End Function

    ''' <summary>100 x up / (up + down) from bar nFrom; 50 when both are 0.</summary>
    Private Shared Function UpShare(ByVal afUp() As Single, ByVal afDown() As Single, ByVal nFrom As Integer, ByVal nLast As Integer) As Single()
        Dim afCalc(nLast) As Single
        For i As Integer = nFrom To nLast
            ' A window with no moves at all sits at the midpoint 50 instead of failing. Example:
            ' an average up of 3 and an average down of 1 give 100 x 3 / 4 = 75.
            If afUp(i) + afDown(i) = 0 Then
                afCalc(i) = 50
            Else
                afCalc(i) = 100 * afUp(i) / (afUp(i) + afDown(i))
            End If
        Next
        Return afCalc
    End Function

    ''' <summary>
    ''' Dorsey's relative volatility index: the RSI scheme with the nStdDevPeriods standard deviation
    ''' in place of the size of each move.
    ''' </summary>
    Public Overrides Function indRelativeVolatilityIndex(ByVal nStart As Integer, ByVal nNum As Integer, ByVal afData() As Single, ByVal nPeriods As Integer, ByVal nStdDevPeriods As Integer, ByRef afOut() As Single) As Boolean
        Dim nFirst, nLast As Integer
        If Not Rng(nStart, nNum, nFirst, nLast, afData) OrElse Not Enough(nLast, nStdDevPeriods + nPeriods - 1, nPeriods, nStdDevPeriods) Then Return False
        Return Emit(Rvi(afData, nLast, nPeriods, nStdDevPeriods), nFirst, nLast, afData.Length, afOut)
    End Function

    Private Shared Function Rvi(ByVal afData() As Single, ByVal nLast As Integer, ByVal nPeriods As Integer, ByVal nStdDevPeriods As Integer) As Single()
        Dim afDev() As Single = StdDevArr(afData, nLast, nStdDevPeriods, False)
        Dim afUp(nLast), afDown(nLast) As Single
        ' Comparing with the previous bar needs i of at least 1, and the deviation needs
        ' nStdDevPeriods - 1 bars; the larger of the two sets where the moves begin.
        Dim nFrom As Integer = Math.Max(nStdDevPeriods - 1, 1)
        For i As Integer = nFrom To nLast
            ' The deviation stands in for the size of the move: a rise records the bar's deviation
            ' as up, a fall records it as down, and an unchanged bar adds to neither.
            If afData(i) > afData(i - 1) Then afUp(i) = afDev(i)
            If afData(i) < afData(i - 1) Then afDown(i) = afDev(i)
        Next
        ' The Wilder averages seed over nPeriods bars from nFrom, so the first value is at nFrom +
        ' nPeriods - 1. Example: nStdDevPeriods 10 and nPeriods 14 give nFrom 9 and a first value
        ' at bar 22, which needs the 23 bars Enough checks.
        Return UpShare(Wilder(afUp, nLast, nPeriods, nFrom), Wilder(afDown, nLast, nPeriods, nFrom), nFrom + nPeriods - 1, nLast)
    End Function

    ''' <summary>Exponential average of nPeriods1 bars minus that of nPeriods2 bars.</summary>
    Public Overrides Function indMACD(ByVal nStart As Integer, ByVal nNum As Integer, ByVal afData() As Single, ByVal nPeriods1 As Integer, ByVal nPeriods2 As Integer, ByRef afOut() As Single) As Boolean
        Dim nFirst, nLast As Integer
        If Not Rng(nStart, nNum, nFirst, nLast, afData) OrElse Not Enough(nLast, Math.Max(nPeriods1, nPeriods2), nPeriods1, nPeriods2) Then Return False
        Return Emit(Macd(afData, nLast, nPeriods1, nPeriods2), nFirst, nLast, afData.Length, afOut)
    End Function

    Private Shared Function Macd(ByVal afData() As Single, ByVal nLast As Integer, ByVal nPeriods1 As Integer, ByVal nPeriods2 As Integer) As Single()
        Dim afFast() As Single = Ema(afData, nLast, nPeriods1)
        Dim afSlow() As Single = Ema(afData, nLast, nPeriods2)
        Dim afCalc(nLast) As Single
        ' Both exponential averages are seeded from bar 0, so the difference is valid once the
        ' longer one is, at max(nPeriods1, nPeriods2) - 1. Which of the two is longer changes only
        ' the sign, not the start.
        For i As Integer = Math.Max(nPeriods1, nPeriods2) - 1 To nLast
            afCalc(i) = afFast(i) - afSlow(i)
        Next
        Return afCalc
    End Function

    ''' <summary>MACD minus its nPeriods3 exponential average (the trigger line).</summary>
    Public Overrides Function indMACDHistogram(ByVal nStart As Integer, ByVal nNum As Integer, ByVal afData() As Single, ByVal nPeriods1 As Integer, ByVal nPeriods2 As Integer, ByVal nPeriods3 As Integer, ByRef afOut() As Single) As Boolean
        Dim nFirst, nLast As Integer
        ' The first MACD bar. The trigger average starts here so that its seed covers only valid
        ' MACD values.
        Dim nFrom As Integer = Math.Max(nPeriods1, nPeriods2) - 1
        If Not Rng(nStart, nNum, nFirst, nLast, afData) OrElse Not Enough(nLast, nFrom + nPeriods3, nPeriods1, nPeriods2, nPeriods3) Then Return False
        Dim afMacd() As Single = Macd(afData, nLast, nPeriods1, nPeriods2)
        Dim afTrigger() As Single = Ema(afMacd, nLast, nPeriods3, nFrom)
        Dim afCalc(nLast) As Single
        ' Example: periods 12, 26 and 9 put the first MACD at bar 25 and the first histogram value
        ' at bar 33, which needs the 34 bars Enough checks.
        For i As Integer = nFrom + nPeriods3 - 1 To nLast
            afCalc(i) = afMacd(i) - afTrigger(i)
        Next
        Return Emit(afCalc, nFirst, nLast, afData.Length, afOut)
    End Function

    ''' <summary>Simple average of nPeriods1 bars minus that of nPeriods2 bars, in points.</summary>
    Public Overrides Function indPriceOscillator(ByVal nStart As Integer, ByVal nNum As Integer, ByVal afData() As Single, ByVal nPeriods1 As Integer, ByVal nPeriods2 As Integer, ByRef afOut() As Single) As Boolean
        Dim nFirst, nLast As Integer
        If Not Rng(nStart, nNum, nFirst, nLast, afData) OrElse Not Enough(nLast, Math.Max(nPeriods1, nPeriods2), nPeriods1, nPeriods2) Then Return False
        Dim afFast() As Single = Sma(afData, nLast, nPeriods1)
        Dim afSlow() As Single = Sma(afData, nLast, nPeriods2)
        Dim afCalc(nLast) As Single
        ' Uses the same start rule as MACD, with simple averages and the result in points.
        For i As Integer = Math.Max(nPeriods1, nPeriods2) - 1 To nLast
            afCalc(i) = afFast(i) - afSlow(i)
        Next
        Return Emit(afCalc, nFirst, nLast, afData.Length, afOut)
    End Function

    ''' <summary>The value nPeriods / 2 + 1 bars back minus the nPeriods simple average.</summary>
    Public Overrides Function indDetrendedPriceOscillator(ByVal nStart As Integer, ByVal nNum As Integer, ByVal afData() As Single, ByVal nPeriods As Integer, ByRef afOut() As Single) As Boolean
        Dim nFirst, nLast As Integer
        ' The shift is half the period plus one, so nPeriods 20 gives 11 and each bar compares the
        ' value 11 bars back with the current 20-bar average.
        Dim nShift As Integer = nPeriods \ 2 + 1
        If Not Rng(nStart, nNum, nFirst, nLast, afData) OrElse Not Enough(nLast, Math.Max(nPeriods, nShift + 1), nPeriods) Then Return False
        Dim afAvg() As Single = Sma(afData, nLast, nPeriods)
        Dim afCalc(nLast) As Single
        ' Both the average and the shifted value must exist. For nPeriods 1 and 2 the shift is
        ' larger; from 3 up, nPeriods - 1 is at least as large.
        For i As Integer = Math.Max(nPeriods - 1, nShift) To nLast
            afCalc(i) = afData(i - nShift) - afAvg(i)
        Next
        Return Emit(afCalc, nFirst, nLast, afData.Length, afOut)
    End Function

    ''' <summary>100 x (sum of rises - sum of falls) / (sum of both) over nPeriods moves.</summary>
    Public Overrides Function indChandeMomentumOscillator(ByVal lStart As Integer, ByVal lEnd As Integer, ByVal nPeriods As Integer, ByVal afData() As Single, ByRef afOut() As Single) As Boolean
        Dim nFirst, nLast As Integer
        If Not RngEnd(lStart, lEnd, nFirst, nLast, afData) OrElse Not Enough(nLast, nPeriods + 1, nPeriods) Then Return False
        Dim afUp(nLast), afDown(nLast) As Single
        ' Moves begin at bar 1, and RollSum also starts there, so the first sums of nPeriods moves
        ' are at bar nPeriods.
        For i As Integer = 1 To nLast
            afUp(i) = Math.Max(afData(i) - afData(i - 1), 0)
            afDown(i) = Math.Max(afData(i - 1) - afData(i), 0)
        Next
        Dim afUpSum() As Single = RollSum(afUp, nLast, nPeriods, 1)
        Dim afDownSum() As Single = RollSum(afDown, nLast, nPeriods, 1)
        Dim afCalc(nLast) As Single
        For i As Integer = nPeriods To nLast
            ' Example: rises summing to 6 and falls summing to 2 give 100 x 4 / 8 = 50. The result
            ' runs from -100 to 100, and a window with no moves gives 0.
            afCalc(i) = Ratio(100.0 * (afUpSum(i) - afDownSum(i)), afUpSum(i) + afDownSum(i))
        Next
        Return Emit(afCalc, nFirst, nLast, afData.Length, afOut)
    End Function

    Private Shared Function TripleEma(ByVal afData() As Single, ByVal nLast As Integer, ByVal nPeriods As Integer) As Single()
        ' Each stage is seeded where the previous stage first has a value: the first at nPeriods -
        ' 1, the second at 2(nPeriods - 1) and the third at 3(nPeriods - 1). Example: nPeriods 5
        ' gives a first triple value at bar 12.
        Dim afOnce() As Single = Ema(afData, nLast, nPeriods)
        Dim afTwice() As Single = Ema(afOnce, nLast, nPeriods, nPeriods - 1)
        Return Ema(afTwice, nLast, nPeriods, 2 * (nPeriods - 1))
    End Function

    ''' <summary>One-bar percent change of the triple exponential average.</summary>
    Public Overrides Function indTrix(ByVal nStart As Integer, ByVal nNum As Integer, ByVal afData() As Single, ByVal nPeriods As Integer, ByRef afOut() As Single) As Boolean
        Dim nFirst, nLast As Integer
        If Not Rng(nStart, nNum, nFirst, nLast, afData) OrElse Not Enough(nLast, 3 * nPeriods - 1, nPeriods) Then Return False
        ' The one-bar change starts one bar after the first triple value, at 3 nPeriods - 2 (bar
        ' 13 for nPeriods 5), which is why 3 nPeriods - 1 bars are needed.
        Return Emit(Roc(TripleEma(afData, nLast, nPeriods), nLast, 1, 3 * (nPeriods - 1)), nFirst, nLast, afData.Length, afOut)
    End Function

    ''' <summary>One-bar change of the triple exponential average, in points.</summary>
    Public Overrides Function indTrixMomentum(ByVal nStart As Integer, ByVal nNum As Integer, ByVal afData() As Single, ByVal nPeriods As Integer, ByRef afOut() As Single) As Boolean
        Dim nFirst, nLast As Integer
        If Not Rng(nStart, nNum, nFirst, nLast, afData) OrElse Not Enough(nLast, 3 * nPeriods - 1, nPeriods) Then Return False
        Dim afTriple() As Single = TripleEma(afData, nLast, nPeriods)
        Dim afCalc(nLast) As Single
        ' Starts at the same bar as indTrix, but the change is in points, so there is no division
        ' by the older value.
        For i As Integer = 3 * (nPeriods - 1) + 1 To nLast
            afCalc(i) = afTriple(i) - afTriple(i - 1)
        Next
        Return Emit(afCalc, nFirst, nLast, afData.Length, afOut)
    End Function

    ''' <summary>
    ''' %K: where the close stands in the nPeriodsK high-low range, in percent, smoothed over
    ''' nPeriodsKSlow bars (1 or less: not smoothed); %D: the nPeriodsD average of %K.
    ''' </summary>
    Public Overrides Function indStochastic(ByVal nStart As Integer, ByVal nNum As Integer, ByVal afHigh() As Single, ByVal afLow() As Single, ByVal afClose() As Single, ByVal nPeriodsK As Integer, ByVal nPeriodsKSlow As Integer, ByVal nPeriodsD As Integer, ByRef afPercK() As Single, ByRef afPercD() As Single) As Boolean
        Dim nFirst, nLast As Integer
        ' A slowing of 1 or less is treated as 1, a one-bar average that copies the raw %K.
        Dim nSlow As Integer = Math.Max(nPeriodsKSlow, 1)
        If Not Rng(nStart, nNum, nFirst, nLast, afHigh, afLow, afClose) OrElse Not Enough(nLast, nPeriodsK + nSlow + nPeriodsD - 2, nPeriodsK, nPeriodsD) Then Return False
        Dim afHighest() As Single = RollExtreme(afHigh, nLast, nPeriodsK, True)
        Dim afLowest() As Single = RollExtreme(afLow, nLast, nPeriodsK, False)
        Dim afRaw(nLast) As Single
        For i As Integer = nPeriodsK - 1 To nLast
            ' Raw %K: a close of 9 in a range of 8 to 10 gives 50. A flat range gives 0 through
            ' Ratio.
            afRaw(i) = Ratio(100.0 * (afClose(i) - afLowest(i)), afHighest(i) - afLowest(i))
        Next
        ' %K is averaged from nPeriodsK - 1, its first raw value, so it is valid from nPeriodsK +
        ' nSlow - 2, and %D starts there. Example: 14, 3, 3 put the raw value at bar 13, %K at bar
        ' 15 and %D at bar 17, needing 18 bars.
        Dim afK() As Single = Sma(afRaw, nLast, nSlow, nPeriodsK - 1)
        Emit(afK, nFirst, nLast, afHigh.Length, afPercK)
        Return Emit(Sma(afK, nLast, nPeriodsD, nPeriodsK + nSlow - 2), nFirst, nLast, afHigh.Length, afPercD)
    End Function

    ''' <summary>Williams %R: -100 x (highest high - close) / (highest high - lowest low).</summary>
    Public Overrides Function indWillR(ByVal nStart As Integer, ByVal nNum As Integer, ByVal afHigh() As Single, ByVal afLow() As Single, ByVal afClose() As Single, ByVal nPeriods As Integer, ByRef afOut() As Single) As Boolean
        Dim nFirst, nLast As Integer
        If Not Rng(nStart, nNum, nFirst, nLast, afHigh, afLow, afClose) OrElse Not Enough(nLast, nPeriods, nPeriods) Then Return False
        Dim afHighest() As Single = RollExtreme(afHigh, nLast, nPeriods, True)
        Dim afLowest() As Single = RollExtreme(afLow, nLast, nPeriods, False)
        Dim afCalc(nLast) As Single
        For i As Integer = nPeriods - 1 To nLast
            ' Runs from -100 (close at the lowest low) to 0 (close at the highest high). A close
            ' of 9 in a range of 8 to 10 gives -50.
            afCalc(i) = Ratio(-100.0 * (afHighest(i) - afClose(i)), afHighest(i) - afLowest(i))
        Next
        Return Emit(afCalc, nFirst, nLast, afHigh.Length, afOut)
    End Function

    ''' <summary>(Typical price - its average) / (0.015 x the mean deviation from that average).</summary>
    Public Overrides Function indCCI(ByVal nStart As Integer, ByVal nNum As Integer, ByVal afHigh() As Single, ByVal afLow() As Single, ByVal afClose() As Single, ByVal nPeriods As Integer, ByRef afOut() As Single) As Boolean
        Dim nFirst, nLast As Integer
        If Not Rng(nStart, nNum, nFirst, nLast, afHigh, afLow, afClose) OrElse Not Enough(nLast, nPeriods, nPeriods) Then Return False
        Dim afTypical() As Single = Typical(afHigh, afLow, afClose, nLast)
        Dim afAvg() As Single = Sma(afTypical, nLast, nPeriods)
        Dim afCalc(nLast) As Single
        For i As Integer = nPeriods - 1 To nLast
            Dim dDev As Double = 0
            ' Mean deviation from the current bar's average, over the same window. Example:
            ' typical prices 10, 12, 14 with nPeriods 3 give an average of 12 and a mean deviation
            ' of 4 / 3, so the last bar gives 2 / (0.015 x 1.333) = 100.
            For k As Integer = i - nPeriods + 1 To i
                dDev += Math.Abs(afTypical(k) - afAvg(i))
            Next
            afCalc(i) = Ratio(afTypical(i) - afAvg(i), 0.015 * dDev / nPeriods)
        Next
        Return Emit(afCalc, nFirst, nLast, afHigh.Length, afOut)
    End Function

    ''' <summary>
    ''' Williams' ultimate oscillator: buying pressure over true range for three spans, weighted
    ''' 4, 2 and 1.
    ''' </summary>
    Public Overrides Function indUltimateOscillator(ByVal nStart As Integer, ByVal nNum As Integer, ByVal afHigh() As Single, ByVal afLow() As Single, ByVal afClose() As Single, ByVal nPeriods1 As Integer, ByVal nPeriods2 As Integer, ByVal nPeriods3 As Integer, ByRef afOut() As Single) As Boolean
        Dim nFirst, nLast As Integer
        Dim nMax As Integer = Math.Max(nPeriods1, Math.Max(nPeriods2, nPeriods3))
        If Not Rng(nStart, nNum, nFirst, nLast, afHigh, afLow, afClose) OrElse Not Enough(nLast, nMax + 1, nPeriods1, nPeriods2, nPeriods3) Then Return False
        Dim afPressure(nLast) As Single
        Dim afTR() As Single = TrueRange(afHigh, afLow, afClose, nLast)
        For i As Integer = 1 To nLast
            ' Buying pressure is the close's distance above the lower of the bar's low and the
            ' previous close, the same lower end the true range uses. Bar 0 has no pressure.
            afPressure(i) = afClose(i) - Math.Min(afLow(i), afClose(i - 1))
        Next
        afTR(0) = 0
        Dim afCalc(nLast) As Single
        ' All six sums start at bar 1. The spans are weighted in the order given: 4 for nPeriods1,
        ' 2 for nPeriods2 and 1 for nPeriods3, whatever their lengths.
        Dim aafP As Single()() = {RollSum(afPressure, nLast, nPeriods1, 1), RollSum(afPressure, nLast, nPeriods2, 1), RollSum(afPressure, nLast, nPeriods3, 1)}
        Dim aafR As Single()() = {RollSum(afTR, nLast, nPeriods1, 1), RollSum(afTR, nLast, nPeriods2, 1), RollSum(afTR, nLast, nPeriods3, 1)}
        For i As Integer = nMax To nLast
            ' Dividing by the total weight 7 keeps the result within 0 to 100 when each ratio lies
            ' between 0 and 1. Example: ratios of 0.6, 0.5 and 0.4 give 100 x (2.4 + 1 + 0.4) / 7,
            ' about 54.3.
            afCalc(i) = 100 * (4 * Ratio(aafP(0)(i), aafR(0)(i)) + 2 * Ratio(aafP(1)(i), aafR(1)(i)) + Ratio(aafP(2)(i), aafR(2)(i))) / 7
        Next
        Return Emit(afCalc, nFirst, nLast, afHigh.Length, afOut)
    End Function

    ''' <summary>
    ''' Aroon up (down): 100 x (nPeriods - bars since the highest (lowest) value of the last
    ''' nPeriods + 1 bars) / nPeriods; the oscillator is up minus down.
    ''' </summary>
    Public Overrides Function indAroonOscillator(ByVal nStart As Integer, ByVal nNum As Integer, ByVal afData() As Single, ByVal nPeriods As Integer, ByRef afAroonUp() As Single, ByRef afAroonDown() As Single, ByRef afOut() As Single) As Boolean
        Dim nFirst, nLast As Integer
        If Not Rng(nStart, nNum, nFirst, nLast, afData) OrElse Not Enough(nLast, nPeriods + 1, nPeriods) Then Return False
        Dim afUp(nLast), afDown(nLast), afOsc(nLast) As Single
        For i As Integer = nPeriods To nLast
            Dim nHigh As Integer = i, nLow As Integer = i
            ' Scans back from the bar itself over nPeriods + 1 bars. Only a strictly higher or
            ' lower value replaces the marker, so among equal extremes the most recent one wins.
            For k As Integer = i - 1 To i - nPeriods Step -1
                If afData(k) > afData(nHigh) Then nHigh = k
                If afData(k) < afData(nLow) Then nLow = k
            Next
            ' Example: nPeriods 25 with the high 5 bars ago gives 100 x 20 / 25 = 80. An extreme
            ' at bar i gives 100 and one at the start of the window gives 0, so the oscillator
            ' runs from -100 to 100.
            afUp(i) = CSng(100.0 * (nPeriods - (i - nHigh)) / nPeriods)
            afDown(i) = CSng(100.0 * (nPeriods - (i - nLow)) / nPeriods)
            afOsc(i) = afUp(i) - afDown(i)
        Next
        Emit(afUp, nFirst, nLast, afData.Length, afAroonUp)
        Emit(afDown, nFirst, nLast, afData.Length, afAroonDown)
        Return Emit(afOsc, nFirst, nLast, afData.Length, afOut)
    End Function

    ''' <summary>Elder's bull power: the high minus the nPeriods exponential average of the close.</summary>
    Public Overrides Function indBullPower(ByVal nStart As Integer, ByVal nNum As Integer, ByVal afHigh() As Single, ByVal afClose() As Single, ByVal nPeriods As Integer, ByRef afOut() As Single) As Boolean
        Return Power(nStart, nNum, afHigh, afClose, nPeriods, afOut)
    End Function

    ''' <summary>Elder's bear power: the low minus the nPeriods exponential average of the close.</summary>
    Public Overrides Function indBearPower(ByVal nStart As Integer, ByVal nNum As Integer, ByVal afLow() As Single, ByVal afClose() As Single, ByVal nPeriods As Integer, ByRef afOut() As Single) As Boolean
        Return Power(nStart, nNum, afLow, afClose, nPeriods, afOut)
    End Function

    ''' <summary>
    ''' Shared by bull and bear power: the price passed in is the high or the low, and the close
    ''' feeds the exponential average, which is valid from nPeriods - 1.
    ''' </summary>
    Private Shared Function Power(ByVal nStart As Integer, ByVal nNum As Integer, ByVal afPrice() As Single, ByVal afClose() As Single, ByVal nPeriods As Integer, ByRef afOut() As Single) As Boolean
        Dim nFirst, nLast As Integer
        If Not Rng(nStart, nNum, nFirst, nLast, afPrice, afClose) OrElse Not Enough(nLast, nPeriods, nPeriods) Then Return False
        Dim afAvg() As Single = Ema(afClose, nLast, nPeriods)
        Dim afCalc(nLast) As Single
        For i As Integer = nPeriods - 1 To nLast
            afCalc(i) = afPrice(i) - afAvg(i)
        Next
        Return Emit(afCalc, nFirst, nLast, afPrice.Length, afOut)
    End Function

    ''' <summary>The nPeriods average of (close - open) / (high - low).</summary>
    Public Overrides Function indBalanceOfPower(ByVal nStart As Integer, ByVal nNum As Integer, ByVal afOpen() As Single, ByVal afHigh() As Single, ByVal afLow() As Single, ByVal afClose() As Single, ByVal nPeriods As Integer, ByRef afOut() As Single) As Boolean
        Dim nFirst, nLast As Integer
        If Not Rng(nStart, nNum, nFirst, nLast, afOpen, afHigh, afLow, afClose) OrElse Not Enough(nLast, nPeriods, nPeriods) Then Return False
        Dim afRaw(nLast) As Single
        For i As Integer = 0 To nLast
            ' Each bar's raw value lies between -1 and 1 when the open and close are inside the
            ' range. A bar with no range gives 0.
            afRaw(i) = Ratio(afClose(i) - afOpen(i), afHigh(i) - afLow(i))
        Next
        Return Emit(Sma(afRaw, nLast, nPeriods), nFirst, nLast, afOpen.Length, afOut)
    End Function

    ''' <summary>
    ''' Dorsey's inertia: the nMovAvgPeriods regression end point of the relative volatility index
    ''' (the mean of those of the highs and of the lows).
    ''' </summary>
    Public Overrides Function indInertia(ByVal nStart As Integer, ByVal nNum As Integer, ByVal afHigh() As Single, ByVal afLow() As Single, ByVal nRVIPeriods As Integer, ByVal nStdDevPeriods As Integer, ByVal nMovAvgPeriods As Integer, ByRef afOut() As Single) As Boolean
        Dim nFirst, nLast As Integer
        ' The first bar where the relative volatility index has a value, as computed in Rvi. The
        ' regression starts there so that no zeros enter its windows.
        Dim nFrom As Integer = Math.Max(nStdDevPeriods - 1, 1) + nRVIPeriods - 1
        If Not Rng(nStart, nNum, nFirst, nLast, afHigh, afLow) OrElse Not Enough(nLast, nFrom + nMovAvgPeriods, nRVIPeriods, nStdDevPeriods, nMovAvgPeriods) Then Return False
        Dim afHighRvi() As Single = Rvi(afHigh, nLast, nRVIPeriods, nStdDevPeriods)
        Dim afLowRvi() As Single = Rvi(afLow, nLast, nRVIPeriods, nStdDevPeriods)
        Dim afRvi(nLast) As Single
        For i As Integer = 0 To nLast
            ' Both series come from the same helper with the same periods, so their first valid
            ' bars coincide and the mean is valid from nFrom as well.
            afRvi(i) = (afHighRvi(i) + afLowRvi(i)) / 2
        Next
        Dim afSlope() As Single = Nothing, afEnd() As Single = Nothing
        ' The regression's first value is at nFrom + nMovAvgPeriods - 1, which is why Enough asks
        ' for nFrom + nMovAvgPeriods bars. Only the end point is returned.
        LinReg(afRvi, nLast, nMovAvgPeriods, afSlope, afEnd, nFrom)
        Return Emit(afEnd, nFirst, nLast, afHigh.Length, afOut)
    End Function

    ''' <summary>How many times the data crossed its nPeriods simple average in the last nLookBack bars.</summary>
    Public Overrides Function indMACrossOverCount(ByVal nStart As Integer, ByVal nNum As Integer, ByVal afData() As Single, ByVal nPeriods As Integer, ByVal nLookBack As Integer, ByRef afOut() As Single) As Boolean
        Dim nFirst, nLast As Integer
        If Not Rng(nStart, nNum, nFirst, nLast, afData) OrElse Not Enough(nLast, nPeriods + nLookBack, nPeriods, nLookBack) Then Return False
        Dim afAvg() As Single = Sma(afData, nLast, nPeriods)
        Dim afCross(nLast) As Single
        ' Starts at nPeriods so that both this bar's average and the previous bar's average exist.
        For i As Integer = nPeriods To nLast
            ' A cross is a sign change of data minus average between two neighbouring bars. A bar
            ' exactly on the average has sign 0, so a pass that stops on the average is not
            ' counted.
            If Math.Sign(afData(i) - afAvg(i)) * Math.Sign(afData(i - 1) - afAvg(i - 1)) < 0 Then afCross(i) = 1
        Next
        ' Counts begin at bar nPeriods, so the first count is at nPeriods + nLookBack - 1.
        ' Example: nPeriods 10 with a look-back of 5 gives bar 14, which needs 15 bars.
        Return Emit(RollSum(afCross, nLast, nLookBack, nPeriods), nFirst, nLast, afData.Length, afOut)
    End Function

    ''' <summary>
    ''' Trend intensity: of the last nPeriods2 deviations from the nPeriods1 simple average, the
    ''' share of the positive ones in their total size, in percent.
    ''' </summary>
    Public Overrides Function indTrendIntensityIndex(ByVal nStart As Integer, ByVal nNum As Integer, ByVal afData() As Single, ByVal nPeriods1 As Integer, ByVal nPeriods2 As Integer, ByRef afOut() As Single) As Boolean
        Dim nFirst, nLast As Integer
        If Not Rng(nStart, nNum, nFirst, nLast, afData) OrElse Not Enough(nLast, nPeriods1 + nPeriods2 - 1, nPeriods1, nPeriods2) Then Return False
        Dim afAvg() As Single = Sma(afData, nLast, nPeriods1)
        Dim afUp(nLast), afDown(nLast) As Single
        For i As Integer = nPeriods1 - 1 To nLast
            ' Each deviation goes to one side only. The sums start at nPeriods1 - 1, the first
            ' average bar, so the first index is at nPeriods1 + nPeriods2 - 2.
            afUp(i) = Math.Max(afData(i) - afAvg(i), 0)
            afDown(i) = Math.Max(afAvg(i) - afData(i), 0)
        Next
        Dim afUpSum() As Single = RollSum(afUp, nLast, nPeriods2, nPeriods1 - 1)
        Dim afDownSum() As Single = RollSum(afDown, nLast, nPeriods2, nPeriods1 - 1)
        Dim afCalc(nLast) As Single
        For i As Integer = nPeriods1 + nPeriods2 - 2 To nLast
            ' Example: positive deviations totalling 3 and negative ones totalling 1 give 75. If
            ' both sums are 0, Ratio gives 0.
            afCalc(i) = Ratio(100.0 * afUpSum(i), afUpSum(i) + afDownSum(i))
        Next
        Return Emit(afCalc, nFirst, nLast, afData.Length, afOut)
    End Function

    ''' <summary>(Highest - lowest of nPeriods bars) / the sum of the nPeriods one-bar moves.</summary>
    Public Overrides Function indVerticalHorizontalFilter(ByVal nStart As Integer, ByVal nNum As Integer, ByVal afData() As Single, ByVal nPeriods As Integer, ByRef afOut() As Single) As Boolean
        Dim nFirst, nLast As Integer
        If Not Rng(nStart, nNum, nFirst, nLast, afData) OrElse Not Enough(nLast, nPeriods + 1, nPeriods) Then Return False
        Dim afMove(nLast) As Single
        For i As Integer = 1 To nLast
            afMove(i) = Math.Abs(afData(i) - afData(i - 1))
        Next
        ' The extremes span bars i - nPeriods + 1..i, and the moves summed are the nPeriods
        ' one-bar changes ending at bar i, so the first value is at bar nPeriods. Example:
        ' extremes of 10 and 8 with moves summing to 4 give 0.5.
        Dim afHighest() As Single = RollExtreme(afData, nLast, nPeriods, True)
        Dim afLowest() As Single = RollExtreme(afData, nLast, nPeriods, False)
        Dim afMoves() As Single = RollSum(afMove, nLast, nPeriods, 1)
        Dim afCalc(nLast) As Single
        For i As Integer = nPeriods To nLast
            afCalc(i) = Ratio(afHighest(i) - afLowest(i), afMoves(i))
        Next
        Return Emit(afCalc, nFirst, nLast, afData.Length, afOut)
    End Function

    ''' <summary>
    ''' Relative strength against a reference series. Return units: the percent change over nPeriods
    ''' bars minus the reference's. Other units: the nPeriods average of data / reference x 100.
    ''' </summary>
    Public Overrides Function indRelativeStrength(ByVal nStart As Integer, ByVal nNum As Integer, ByVal nPeriods As Integer, ByVal nUnit As enuUnitType, ByVal afData() As Single, ByVal afRef() As Single, ByRef afOut() As Single) As Boolean
        Dim nFirst, nLast As Integer
        If Not Rng(nStart, nNum, nFirst, nLast, afData, afRef) OrElse Not Enough(nLast, nPeriods + 1, nPeriods) Then Return False
        Dim afCalc(nLast) As Single
        ' Return units compare percent changes over nPeriods bars and subtract the reference's
        ' change, so 10 % against 4 % gives 6.
        If nUnit = enuUnitType.enuUnitReturn Then
            Dim afData1() As Single = Roc(afData, nLast, nPeriods)
            Dim afRef1() As Single = Roc(afRef, nLast, nPeriods)
            For i As Integer = nPeriods To nLast
                afCalc(i) = afData1(i) - afRef1(i)
            Next
        Else
            ' In other units, the ratio of the two series is taken in percent at each bar and then
            ' averaged. A zero reference gives 0 for that bar. The ratio is computed from bar 0 so
            ' that the average has full windows.
            Dim afRatio(nLast) As Single
            For i As Integer = 0 To nLast
                afRatio(i) = Ratio(100.0 * afData(i), afRef(i))
            Next
            afCalc = Sma(afRatio, nLast, nPeriods)
        End If
        Return Emit(afCalc, nFirst, nLast, afData.Length, afOut)
    End Function

    ''' <summary>Beta of the one-bar returns of the data against those of the reference, over nPeriods returns.</summary>
    Public Overrides Function indBeta(ByVal nStart As Integer, ByVal nNum As Integer, ByVal nPeriods As Integer, ByVal afData() As Single, ByVal afRef() As Single, ByRef afOut() As Single) As Boolean
        Dim nFirst, nLast As Integer
        If Not Rng(nStart, nNum, nFirst, nLast, afData, afRef) OrElse Not Enough(nLast, nPeriods + 1, nPeriods) Then Return False
        ' One-bar returns begin at bar 1, so the first window of nPeriods returns covers bars 1 to
        ' nPeriods and ends at bar nPeriods.
        Dim afData1() As Single = Roc(afData, nLast, 1)
        Dim afRef1() As Single = Roc(afRef, nLast, 1)
        Dim afCalc(nLast) As Single
        For i As Integer = nPeriods To nLast
            Dim dCov As Double = 0, dVar As Double = 0
            ' dVar receives the variance of Covariance's second series, the reference. The data's
            ' own variance is not used here, so Nothing is passed for it. Beta is then the
            ' covariance over the reference's variance, or 0 when the reference did not move.
            Covariance(afData1, afRef1, i, nPeriods, dCov, dVar, Nothing)
            afCalc(i) = Ratio(dCov, dVar)
        Next
        Return Emit(afCalc, nFirst, nLast, afData.Length, afOut)
    End Function

    ''' <summary>
    ''' Counts gaps: up gaps (a low above the previous high) when bUp, else down gaps (a high below
    ''' the previous low), of more than fValue in nUnits (points, percent of the previous close, or
    ''' average true ranges of nATRPeriods bars). bCumulative counts from bar 0, otherwise over the
    ''' last nPeriods bars.
    ''' </summary>
    Public Overrides Function indGapCounter(ByVal nStart As Integer, ByVal nNum As Integer, ByVal afOpen() As Single, ByVal afHigh() As Single, ByVal afLow() As Single, ByVal afClose() As Single, ByVal nPeriods As Integer, ByVal fValue As Single, ByVal nUnits As enuPriceUnit, ByVal nATRPeriods As Integer, ByVal bUp As Boolean, ByVal bCumulative As Boolean, ByRef afOut() As Single) As Boolean
        Dim nFirst, nLast As Integer
        ' A cumulative count needs only two bars and no window, so nPeriods is checked only when
        ' counting over a window.
        If Not Rng(nStart, nNum, nFirst, nLast, afOpen, afHigh, afLow, afClose) OrElse Not Enough(nLast, If(bCumulative, 2, nPeriods + 1), If(bCumulative, 1, nPeriods)) Then Return False
        ' Average-true-range units need their own history, because the Wilder average exists only
        ' from nATRPeriods - 1.
        If nUnits = enuPriceUnit.enuPriceUnitATR AndAlso Not Enough(nLast, nATRPeriods + 1, nATRPeriods) Then Return False
        Dim afATR() As Single = Nothing
        If nUnits = enuPriceUnit.enuPriceUnitATR Then afATR = Wilder(TrueRange(afHigh, afLow, afClose, nLast), nLast, nATRPeriods)
        Dim afGap(nLast) As Single
        For i As Integer = 1 To nLast
            ' The gap size is positive only for a real gap. For up gaps it is the bar's low minus
            ' the previous bar's high.
            Dim dSize As Double = If(bUp, afLow(i) - afHigh(i - 1), afLow(i - 1) - afHigh(i))
            Dim dMin As Double
            Select Case nUnits
                Case enuPriceUnit.enuPriceUnitATR : dMin = fValue * afATR(i - 1)
                ' Percent of the previous close: fValue 2 with a previous close of 50 makes the
                ' threshold 1 point.
                Case enuPriceUnit.enuPriceUnitPercent : dMin = fValue / 100.0 * afClose(i - 1)
                Case enuPriceUnit.enuPriceUnitPoints : dMin = fValue
                Case Else : dMin = 0
            End Select
            ' The gap must be positive and exceed the threshold. In ATR units it counts only from
            ' bar nATRPeriods + 1. An unknown unit leaves the threshold at 0, so any gap counts.
            If dSize > 0 AndAlso dSize > dMin AndAlso (nUnits <> enuPriceUnit.enuPriceUnitATR OrElse i > nATRPeriods) Then afGap(i) = 1
        Next
        Dim afCalc() As Single
        If bCumulative Then
            ReDim afCalc(nLast)
            ' A running count from bar 1. Bar 0 cannot gap and stays 0.
            For i As Integer = 1 To nLast
                afCalc(i) = afCalc(i - 1) + afGap(i)
            Next
        Else
            ' Rolling counts start at bar 1, so the first one is at bar nPeriods.
            afCalc = RollSum(afGap, nLast, nPeriods, 1)
        End If
        Return Emit(afCalc, nFirst, nLast, afOpen.Length, afOut)
    End Function

#End Region

#Region "Trend and directional movement"

    ''' <summary>
    ''' Wilder's directional movement over nPeriods bars: +DI, -DI, the ADX (Wilder average of DX,
    ''' from bar 2 x nPeriods - 1) and the ADXR (mean of the ADX and the ADX nPeriods bars back).
    ''' </summary>
    Private Shared Sub Directional(ByVal afHigh() As Single, ByVal afLow() As Single, ByVal afClose() As Single, ByVal nLast As Integer, ByVal nPeriods As Integer, ByRef afPlusDI() As Single, ByRef afMinusDI() As Single, ByRef afADX() As Single, ByRef afADXR() As Single)
        Dim afTR() As Single = TrueRange(afHigh, afLow, afClose, nLast)
        Dim afPlus(nLast), afMinus(nLast), afDX(nLast) As Single
        ' Directional moves: only the larger of the up and down moves counts, and only when it is
        ' positive. Equal moves count for neither side.
        For i As Integer = 1 To nLast
            Dim fUp As Single = afHigh(i) - afHigh(i - 1)
            Dim fDown As Single = afLow(i - 1) - afLow(i)
            If fUp > fDown AndAlso fUp > 0 Then afPlus(i) = fUp
            If fDown > fUp AndAlso fDown > 0 Then afMinus(i) = fDown
        Next
        ' All three averages start at bar 1, where the moves begin, so they and the DI lines are
        ' valid from bar nPeriods.
        Dim afTRAvg() As Single = Wilder(afTR, nLast, nPeriods, 1)
        Dim afPlusAvg() As Single = Wilder(afPlus, nLast, nPeriods, 1)
        Dim afMinusAvg() As Single = Wilder(afMinus, nLast, nPeriods, 1)
        ReDim afPlusDI(nLast)
        ReDim afMinusDI(nLast)
        ReDim afADXR(nLast)
        For i As Integer = nPeriods To nLast
            ' Both DI lines share the true-range denominator, and with no range at all Ratio gives
            ' 0. DX is 100 x |+DI - -DI| / (+DI + -DI), so DI values of 30 and 10 give a DX of 50.
            afPlusDI(i) = Ratio(100.0 * afPlusAvg(i), afTRAvg(i))
            afMinusDI(i) = Ratio(100.0 * afMinusAvg(i), afTRAvg(i))
            afDX(i) = Ratio(100.0 * Math.Abs(afPlusDI(i) - afMinusDI(i)), afPlusDI(i) + afMinusDI(i))
        Next
        ' The ADX seeds on the DX values from bar nPeriods, so its first value is at 2 nPeriods -
        ' 1. The ADXR also needs the ADX from nPeriods bars earlier, so it starts at 3 nPeriods -
        ' 1. Example: nPeriods 14 gives the DI lines at bar 14, the ADX at 27 and the ADXR at 41.
        afADX = Wilder(afDX, nLast, nPeriods, nPeriods)
        For i As Integer = 3 * nPeriods - 1 To nLast
            afADXR(i) = (afADX(i) + afADX(i - nPeriods)) / 2
        Next
    End Sub

    Public Overrides Function indADX(ByVal nStart As Integer, ByVal nNum As Integer, ByVal afHigh() As Single, ByVal afLow() As Single, ByVal afClose() As Single, ByVal nPeriods As Integer, ByRef afADX() As Single, ByRef afADXR() As Single, ByRef afPlusDI() As Single, ByRef afMinusDI() As Single) As Boolean
        Dim nFirst, nLast As Integer
        ' 2 nPeriods bars give the ADX at least one value. The ADXR stays 0 until 3 nPeriods bars
        ' are there.
        If Not Rng(nStart, nNum, nFirst, nLast, afHigh, afLow, afClose) OrElse Not Enough(nLast, 2 * nPeriods, nPeriods) Then Return False
        Dim afPlus() As Single = Nothing, afMinus() As Single = Nothing, afAdxCalc() As Single = Nothing, afAdxrCalc() As Single = Nothing
        Directional(afHigh, afLow, afClose, nLast, nPeriods, afPlus, afMinus, afAdxCalc, afAdxrCalc)
        Emit(afAdxrCalc, nFirst, nLast, afHigh.Length, afADXR)
        Emit(afPlus, nFirst, nLast, afHigh.Length, afPlusDI)
        Emit(afMinus, nFirst, nLast, afHigh.Length, afMinusDI)
        Return Emit(afAdxCalc, nFirst, nLast, afHigh.Length, afADX)
    End Function

    Public Overrides Function indDirectionalIndexPlus(ByVal lStart As Integer, ByVal lEnd As Integer, ByVal nPeriods As Integer, ByVal afHigh() As Single, ByVal afLow() As Single, ByVal afClose() As Single, ByRef afOut() As Single) As Boolean
        Return DirectionalIndex(lStart, lEnd, nPeriods, afHigh, afLow, afClose, True, afOut)
    End Function

    Public Overrides Function indDirectionalIndexMinus(ByVal lStart As Integer, ByVal lEnd As Integer, ByVal nPeriods As Integer, ByVal afHigh() As Single, ByVal afLow() As Single, ByVal afClose() As Single, ByRef afOut() As Single) As Boolean
        Return DirectionalIndex(lStart, lEnd, nPeriods, afHigh, afLow, afClose, False, afOut)
    End Function

    Private Shared Function DirectionalIndex(ByVal lStart As Integer, ByVal lEnd As Integer, ByVal nPeriods As Integer, ByVal afHigh() As Single, ByVal afLow() As Single, ByVal afClose() As Single, ByVal bPlus As Boolean, ByRef afOut() As Single) As Boolean
        Dim nFirst, nLast As Integer
        ' Only the DI lines are used, so nPeriods + 1 bars are enough. The ADX computed along the
        ' way may stay all zero.
        If Not RngEnd(lStart, lEnd, nFirst, nLast, afHigh, afLow, afClose) OrElse Not Enough(nLast, nPeriods + 1, nPeriods) Then Return False
        Dim afPlus() As Single = Nothing, afMinus() As Single = Nothing, afAdx() As Single = Nothing, afAdxr() As Single = Nothing
        Directional(afHigh, afLow, afClose, nLast, nPeriods, afPlus, afMinus, afAdx, afAdxr)
        Return Emit(If(bPlus, afPlus, afMinus), nFirst, nLast, afHigh.Length, afOut)
    End Function

    ''' <summary>
    ''' Wilder's parabolic stop and reverse, starting long at bar 0's low; the factor grows by fStep
    ''' at each new extreme, up to fMax.
    ''' </summary>
    Public Overrides Function indParabolicSAR(ByVal nStart As Integer, ByVal nNum As Integer, ByVal afHigh() As Single, ByVal afLow() As Single, ByVal afClose() As Single, ByVal fStep As Single, ByVal fMax As Single, ByRef afOut() As Single) As Boolean
        Dim nFirst, nLast As Integer
        ' Needs at least two bars, since the first step looks at bar 1. No period applies.
        If Not Rng(nStart, nNum, nFirst, nLast, afHigh, afLow, afClose) OrElse nLast < 1 Then Return False
        Dim afCalc(nLast) As Single
        Dim bLong As Boolean = True
        ' Always starts long, with the stop at bar 0's low, the extreme at its high and the factor
        ' at fStep. It runs from bar 0 whatever nFirst is, so the state at each bar depends only
        ' on the bars up to it.
        Dim dSar As Double = afLow(0), dExtreme As Double = afHigh(0), dFactor As Double = fStep
        afCalc(0) = CSng(dSar)
        For i As Integer = 1 To nLast
            ' The stop moves toward the extreme by the factor times the gap. Example: a low of 9
            ' and a high of 10 at bar 0 with fStep 0.02 give 9.02 at bar 1.
            dSar += dFactor * (dExtreme - dSar)
            If bLong Then
                ' A long stop may not rise above the previous two lows. At bar 1 both of those are
                ' bar 0's low, so the 9.02 above is pulled back to 9.
                dSar = Math.Min(dSar, Math.Min(afLow(i - 1), afLow(Math.Max(i - 2, 0))))
                If afLow(i) < dSar Then
                    ' A low through the stop reverses to short: the stop jumps to the old extreme
                    ' (the highest high of the long run), the extreme restarts at this bar's low,
                    ' and the factor goes back to fStep.
                    bLong = False : dSar = dExtreme : dExtreme = afLow(i) : dFactor = fStep
                ElseIf afHigh(i) > dExtreme Then
                    ' A new high in the trend raises the extreme and grows the factor by fStep,
                    ' capped at fMax: 0.02, 0.04, and so on up to 0.2 with fMax 0.2.
                    dExtreme = afHigh(i) : dFactor = Math.Min(dFactor + fStep, fMax)
                End If
            Else
                ' The short side mirrors the long side: the stop may not fall below the previous
                ' two highs, and a high through it reverses to long.
                dSar = Math.Max(dSar, Math.Max(afHigh(i - 1), afHigh(Math.Max(i - 2, 0))))
                If afHigh(i) > dSar Then
                    bLong = True : dSar = dExtreme : dExtreme = afHigh(i) : dFactor = fStep
                ElseIf afLow(i) < dExtreme Then
                    dExtreme = afLow(i) : dFactor = Math.Min(dFactor + fStep, fMax)
                End If
            End If
            afCalc(i) = CSng(dSar)
        Next
        Return Emit(afCalc, nFirst, nLast, afHigh.Length, afOut)
    End Function

    ''' <summary>100 x log10(sum of true ranges / (highest high - lowest low)) / log10(nPeriods).</summary>
    Public Overrides Function indChoppiness(ByVal nStart As Integer, ByVal nNum As Integer, ByVal afHigh() As Single, ByVal afLow() As Single, ByVal afClose() As Single, ByVal nPeriods As Integer, ByRef afOut() As Single) As Boolean
        Dim nFirst, nLast As Integer
        If Not Rng(nStart, nNum, nFirst, nLast, afHigh, afLow, afClose) OrElse Not Enough(nLast, nPeriods, nPeriods) Then Return False
        ' All three series cover the same nPeriods bars ending at each bar. Example: true ranges
        ' summing to 20 over 10 bars with a 10-bar span of 5 give 100 x log10(4) / log10(10),
        ' about 60.2.
        Dim afSum() As Single = RollSum(TrueRange(afHigh, afLow, afClose, nLast), nLast, nPeriods)
        Dim afHighest() As Single = RollExtreme(afHigh, nLast, nPeriods, True)
        Dim afLowest() As Single = RollExtreme(afLow, nLast, nPeriods, False)
        Dim afCalc(nLast) As Single
        For i As Integer = nPeriods - 1 To nLast
            afCalc(i) = CSng(100 * Math.Log10(afSum(i) / (afHighest(i) - afLowest(i))) / Math.Log10(nPeriods))
        Next
        Return Emit(afCalc, nFirst, nLast, afHigh.Length, afOut)
    End Function

    ''' <summary>
    ''' Trading channel index on the typical price: its distance from its nPeriods1 exponential
    ''' average over 0.015 x the average distance, smoothed over nPeriods2 bars.
    ''' </summary>
    Public Overrides Function indTradingChannelIndex(ByVal nStart As Integer, ByVal nNum As Integer, ByVal afHigh() As Single, ByVal afLow() As Single, ByVal afClose() As Single, ByVal nPeriods1 As Integer, ByVal nPeriods2 As Integer, ByRef afOut() As Single) As Boolean
        Dim nFirst, nLast As Integer
        If Not Rng(nStart, nNum, nFirst, nLast, afHigh, afLow, afClose) OrElse Not Enough(nLast, 2 * nPeriods1 + nPeriods2 - 2, nPeriods1, nPeriods2) Then Return False
        Dim afTypical() As Single = Typical(afHigh, afLow, afClose, nLast)
        ' The typical price's exponential average is valid from nPeriods1 - 1, and so is the
        ' distance from it. The distance's own average, started at that bar, is valid from 2
        ' nPeriods1 - 2.
        Dim afAvg() As Single = Ema(afTypical, nLast, nPeriods1)
        Dim afDist(nLast) As Single
        For i As Integer = nPeriods1 - 1 To nLast
            afDist(i) = Math.Abs(afTypical(i) - afAvg(i))
        Next
        Dim afDistAvg() As Single = Ema(afDist, nLast, nPeriods1, nPeriods1 - 1)
        Dim afIndex(nLast) As Single
        For i As Integer = 2 * nPeriods1 - 2 To nLast
            afIndex(i) = Ratio(afTypical(i) - afAvg(i), 0.015 * afDistAvg(i))
        Next
        ' The final smoothing starts at 2 nPeriods1 - 2, where the index begins, so the first
        ' output is at 2 nPeriods1 + nPeriods2 - 3, within the bar count Enough checks.
        Return Emit(Ema(afIndex, nLast, nPeriods2, 2 * nPeriods1 - 2), nFirst, nLast, afHigh.Length, afOut)
    End Function

    ''' <summary>
    ''' Wilder's commodity selection index: ADXR x ATR(nPeriods) x (point value / square root of the
    ''' margin) x 1 / (150 + commission) x 100.
    ''' </summary>
    Public Overrides Function indCommoditySelectionIndex(ByVal nStart As Integer, ByVal nNum As Integer, ByVal afHigh() As Single, ByVal afLow() As Single, ByVal afClose() As Single, ByVal fMargin As Single, ByVal fPriceFactor As Single, ByVal nPeriods As Integer, ByVal fCommission As Single, ByRef afOut() As Single) As Boolean
        Dim nFirst, nLast As Integer
        ' 3 nPeriods bars give the ADXR one value. A margin of 0 or below is refused because its
        ' square root is a divisor.
        If Not Rng(nStart, nNum, nFirst, nLast, afHigh, afLow, afClose) OrElse Not Enough(nLast, 3 * nPeriods, nPeriods) OrElse fMargin <= 0 Then Return False
        Dim afPlus() As Single = Nothing, afMinus() As Single = Nothing, afAdx() As Single = Nothing, afAdxr() As Single = Nothing
        Directional(afHigh, afLow, afClose, nLast, nPeriods, afPlus, afMinus, afAdx, afAdxr)
        Dim afATR() As Single = Wilder(TrueRange(afHigh, afLow, afClose, nLast), nLast, nPeriods)
        ' Example: a point value of 50, a margin of 2500 and a commission of 0 give 50 / 50 / 150
        ' x 100, about 0.667, which multiplies ADXR x ATR at each bar.
        Dim dFactor As Double = fPriceFactor / Math.Sqrt(fMargin) / (150 + fCommission) * 100
        Dim afCalc(nLast) As Single
        ' Starts where the ADXR does; the ATR is already valid from nPeriods - 1.
        For i As Integer = 3 * nPeriods - 1 To nLast
            afCalc(i) = CSng(afAdxr(i) * afATR(i) * dFactor)
        Next
        Return Emit(afCalc, nFirst, nLast, afHigh.Length, afOut)
    End Function

    ''' <summary>
    ''' Wilder's swing index (limit move fLimitMove), summed from bar 0, or over the last nPeriods
    ''' bars when nPeriods is above 0.
    ''' </summary>
    Public Overrides Function indAccumulationSwingIndex(ByVal nStart As Integer, ByVal nNum As Integer, ByVal afOpen() As Single, ByVal afHigh() As Single, ByVal afLow() As Single, ByVal afClose() As Single, ByVal nPeriods As Integer, ByVal fLimitMove As Single, ByRef afOut() As Single) As Boolean
        Dim nFirst, nLast As Integer
        ' nPeriods is not checked against 1. An nPeriods of 0 or below picks the running sum and
        ' needs two bars; a positive nPeriods needs nPeriods + 1 bars. The limit move is a
        ' divisor, so it must be above 0.
        If Not Rng(nStart, nNum, nFirst, nLast, afOpen, afHigh, afLow, afClose) OrElse Not Enough(nLast, Math.Max(nPeriods, 1) + 1) OrElse fLimitMove <= 0 Then Return False
        Dim afSwing(nLast) As Single
        For i As Integer = 1 To nLast
            ' A and B are the distances of the bar's high and low from the previous close, C is
            ' the bar's span, and D is the previous bar's body.
            Dim dA As Double = Math.Abs(afHigh(i) - afClose(i - 1))
            Dim dB As Double = Math.Abs(afLow(i) - afClose(i - 1))
            Dim dC As Double = Math.Abs(afHigh(i) - afLow(i))
            Dim dD As Double = Math.Abs(afClose(i - 1) - afOpen(i - 1))
            Dim dR As Double
            ' R follows the largest of A, B and C, with ties going to A first and then B.
            If dA >= dB AndAlso dA >= dC Then
                dR = dA - 0.5 * dB + 0.25 * dD
            ElseIf dB >= dA AndAlso dB >= dC Then
                dR = dB - 0.5 * dA + 0.25 * dD
            Else
                dR = dC + 0.25 * dD
            End If
            Dim dMove As Double = afClose(i) - afClose(i - 1) + 0.5 * (afClose(i) - afOpen(i)) + 0.25 * (afClose(i - 1) - afOpen(i - 1))
            ' The swing index is 50 x move / R x max(A, B) / limit move. Example: move 1.5, R 3,
            ' max(A, B) 2 and limit 10 give 50 x 0.5 x 0.2 = 5. R 0 gives 0.
            afSwing(i) = CSng(If(dR = 0, 0, 50 * dMove / dR * Math.Max(dA, dB) / fLimitMove))
        Next
        Dim afCalc() As Single
        ' Either a window sum from bar 1, or a running sum from bar 1 with bar 0 at 0.
        If nPeriods > 0 Then
            afCalc = RollSum(afSwing, nLast, nPeriods, 1)
        Else
            ReDim afCalc(nLast)
            For i As Integer = 1 To nLast
                afCalc(i) = afCalc(i - 1) + afSwing(i)
            Next
        End If
        Return Emit(afCalc, nFirst, nLast, afOpen.Length, afOut)
    End Function

    ''' <summary>
    ''' Pivot points: a peak (valley) is a bar whose high (low) is the highest (lowest) of the
    ''' nPeriods bars on each side; it is known nPeriods bars later. At each bar, anPeaks and
    ''' anValleys hold the bar of the latest peak and valley known then, or -1.
    ''' </summary>
    Public Overrides Function indZigZag(ByVal nStart As Integer, ByVal nNum As Integer, ByVal afHigh() As Single, ByVal afLow() As Single, ByVal nPeriods As Integer, ByRef anPeaks() As Integer, ByRef anValleys() As Integer) As Boolean
        Dim nFirst, nLast As Integer
        If Not Rng(nStart, nNum, nFirst, nLast, afHigh, afLow) OrElse Not Enough(nLast, 2 * nPeriods + 1, nPeriods) Then Return False
        ' The integer outputs are sized here by hand, using the same rule as Emit. New elements
        ' from ReDim Preserve start at 0; -1 appears only on asked bars where no pivot is known
        ' yet.
        If anPeaks Is Nothing OrElse anPeaks.Length < afHigh.Length Then ReDim Preserve anPeaks(afHigh.Length - 1)
        If anValleys Is Nothing OrElse anValleys.Length < afHigh.Length Then ReDim Preserve anValleys(afHigh.Length - 1)
        Dim nPeak As Integer = -1, nValley As Integer = -1
        ' Runs from bar 0 even for a later range, so that the latest pivots known at nFirst are
        ' already tracked. Results are written only from nFirst.
        For i As Integer = 0 To nLast
            ' The candidate is nPeriods bars back, the newest bar whose right side is complete,
            ' and it also needs nPeriods bars on its left. Example: with nPeriods 2, a pivot at
            ' bar 5 is confirmed at bar 7.
            Dim nBar As Integer = i - nPeriods
            If nBar >= nPeriods Then
                Dim bPeak As Boolean = True, bValley As Boolean = True
                For k As Integer = nBar - nPeriods To i
                    If k <> nBar Then
                        ' The left side must be strictly lower and the right side must not be
                        ' higher, so in a run of equal highs only the earliest qualifies and a
                        ' plateau yields one peak. Valleys mirror this with the lows.
                        If (k < nBar AndAlso afHigh(k) >= afHigh(nBar)) OrElse (k > nBar AndAlso afHigh(k) > afHigh(nBar)) Then bPeak = False
                        If (k < nBar AndAlso afLow(k) <= afLow(nBar)) OrElse (k > nBar AndAlso afLow(k) < afLow(nBar)) Then bValley = False
                    End If
                Next
                ' A confirmed pivot replaces the previous one, and later bars point to it until a
                ' newer one is confirmed.
                If bPeak Then nPeak = nBar
                If bValley Then nValley = nBar
            End If
            If i >= nFirst Then
                anPeaks(i) = nPeak
                anValleys(i) = nValley
            End If
        Next
        ' Returns True directly, because the arrays were written in place above rather than
        ' through Emit.
        Return True
    End Function

#End Region

#Region "Volatility"

    ''' <summary>Wilder's volatility: the nPeriods Wilder average of the true range.</summary>
    Public Overrides Function indWildersVolatility(ByVal nStart As Integer, ByVal nNum As Integer, ByVal afHigh() As Single, ByVal afLow() As Single, ByVal afClose() As Single, ByVal nPeriods As Integer, ByRef afOut() As Single) As Boolean
        Dim nFirst, nLast As Integer
        If Not Rng(nStart, nNum, nFirst, nLast, afHigh, afLow, afClose) OrElse Not Enough(nLast, nPeriods, nPeriods) Then Return False
        ' Seeded with the simple average of the first nPeriods true ranges, bar 0's being high -
        ' low, so the first value is at nPeriods - 1.
        Return Emit(Wilder(TrueRange(afHigh, afLow, afClose, nLast), nLast, nPeriods), nFirst, nLast, afHigh.Length, afOut)
    End Function

    ''' <summary>Percent change over nPeriods bars of the nPeriods exponential average of high - low.</summary>
    Public Overrides Function indChaikinVolatility(ByVal nStart As Integer, ByVal nNum As Integer, ByVal afHigh() As Single, ByVal afLow() As Single, ByVal nPeriods As Integer, ByRef afOut() As Single) As Boolean
        Dim nFirst, nLast As Integer
        If Not Rng(nStart, nNum, nFirst, nLast, afHigh, afLow) OrElse Not Enough(nLast, 2 * nPeriods, nPeriods) Then Return False
        Dim afRange(nLast) As Single
        For i As Integer = 0 To nLast
            afRange(i) = afHigh(i) - afLow(i)
        Next
        ' The range average is valid from nPeriods - 1, and the change over nPeriods bars starts
        ' there, so the first value is at 2 nPeriods - 1. Example: an average rising from 2 to 2.5
        ' gives 25.
        Return Emit(Roc(Ema(afRange, nLast, nPeriods), nLast, nPeriods, nPeriods - 1), nFirst, nLast, afHigh.Length, afOut)
    End Function

    ''' <summary>The bar's true range over the previous bar's nPeriods simple average of true ranges.</summary>
    Public Overrides Function indVolatilityRatio(ByVal nStart As Integer, ByVal nNum As Integer, ByVal afHigh() As Single, ByVal afLow() As Single, ByVal afClose() As Single, ByVal nPeriods As Integer, ByRef afOut() As Single) As Boolean
        Dim nFirst, nLast As Integer
        If Not Rng(nStart, nNum, nFirst, nLast, afHigh, afLow, afClose) OrElse Not Enough(nLast, nPeriods + 1, nPeriods) Then Return False
        Dim afTR() As Single = TrueRange(afHigh, afLow, afClose, nLast)
        Dim afAvg() As Single = Sma(afTR, nLast, nPeriods)
        Dim afCalc(nLast) As Single
        For i As Integer = nPeriods To nLast
            ' Compares with the previous bar's average, so the current range is not part of its
            ' own baseline. That average is valid from nPeriods - 1, so the first ratio is at
            ' nPeriods. Example: a range of 3 against an average of 2 gives 1.5.
            afCalc(i) = Ratio(afTR(i), afAvg(i - 1))
        Next
        Return Emit(afCalc, nFirst, nLast, afHigh.Length, afOut)
    End Function

    ''' <summary>The nPeriods1 Wilder average true range as a percent of the nPeriods2 average close.</summary>
    Public Overrides Function indVolatilityPriceRatio(ByVal nStart As Integer, ByVal nNum As Integer, ByVal afHigh() As Single, ByVal afLow() As Single, ByVal afClose() As Single, ByVal nPeriods1 As Integer, ByVal nPeriods2 As Integer, ByRef afOut() As Single) As Boolean
        Dim nFirst, nLast As Integer
        If Not Rng(nStart, nNum, nFirst, nLast, afHigh, afLow, afClose) OrElse Not Enough(nLast, Math.Max(nPeriods1, nPeriods2), nPeriods1, nPeriods2) Then Return False
        Dim afATR() As Single = Wilder(TrueRange(afHigh, afLow, afClose, nLast), nLast, nPeriods1)
        Dim afAvg() As Single = Sma(afClose, nLast, nPeriods2)
        Dim afCalc(nLast) As Single
        For i As Integer = Math.Max(nPeriods1, nPeriods2) - 1 To nLast
            ' Example: an average true range of 1.5 with an average close of 50 gives 3.
            afCalc(i) = Ratio(100.0 * afATR(i), afAvg(i))
        Next
        Return Emit(afCalc, nFirst, nLast, afHigh.Length, afOut)
    End Function

    ''' <summary>
    ''' How far the close stands from its nPeriods2 simple average, in nPeriods1 Wilder average true
    ''' ranges.
    ''' </summary>
    Public Overrides Function indVolatilityBreakout(ByVal nStart As Integer, ByVal nNum As Integer, ByVal afOpen() As Single, ByVal afHigh() As Single, ByVal afLow() As Single, ByVal afClose() As Single, ByVal nPeriods1 As Integer, ByVal nPeriods2 As Integer, ByRef afOut() As Single) As Boolean
        Dim nFirst, nLast As Integer
        If Not Rng(nStart, nNum, nFirst, nLast, afOpen, afHigh, afLow, afClose) OrElse Not Enough(nLast, Math.Max(nPeriods1, nPeriods2), nPeriods1, nPeriods2) Then Return False
        Dim afATR() As Single = Wilder(TrueRange(afHigh, afLow, afClose, nLast), nLast, nPeriods1)
        Dim afAvg() As Single = Sma(afClose, nLast, nPeriods2)
        Dim afCalc(nLast) As Single
        For i As Integer = Math.Max(nPeriods1, nPeriods2) - 1 To nLast
            ' Example: a close of 53, an average of 50 and an average true range of 2 give 1.5,
            ' meaning the close is one and a half ranges above its average.
            afCalc(i) = Ratio(afClose(i) - afAvg(i), afATR(i))
        Next
        Return Emit(afCalc, nFirst, nLast, afOpen.Length, afOut)
    End Function

    ''' <summary>
    ''' Dorsey's mass index: the sum over nPeriods2 bars of the ratio of the nPeriods1 exponential
    ''' average of high - low to its own nPeriods1 exponential average.
    ''' </summary>
    Public Overrides Function indMassIndex(ByVal nStart As Integer, ByVal nNum As Integer, ByVal afHigh() As Single, ByVal afLow() As Single, ByVal nPeriods1 As Integer, ByVal nPeriods2 As Integer, ByRef afOut() As Single) As Boolean
        Dim nFirst, nLast As Integer
        If Not Rng(nStart, nNum, nFirst, nLast, afHigh, afLow) OrElse Not Enough(nLast, 2 * nPeriods1 + nPeriods2 - 2, nPeriods1, nPeriods2) Then Return False
        Dim afRange(nLast) As Single
        For i As Integer = 0 To nLast
            afRange(i) = afHigh(i) - afLow(i)
        Next
        Dim afOnce() As Single = Ema(afRange, nLast, nPeriods1)
        ' The double average starts where the single one first has a value, so the ratio begins at
        ' 2 nPeriods1 - 2 and the sum of nPeriods2 ratios at 2 nPeriods1 + nPeriods2 - 3. Example:
        ' periods 9 and 25 give bar 40, which needs 41 bars.
        Dim afTwice() As Single = Ema(afOnce, nLast, nPeriods1, nPeriods1 - 1)
        Dim afRatio(nLast) As Single
        For i As Integer = 2 * nPeriods1 - 2 To nLast
            afRatio(i) = Ratio(afOnce(i), afTwice(i))
        Next
        Return Emit(RollSum(afRatio, nLast, nPeriods2, 2 * nPeriods1 - 2), nFirst, nLast, afHigh.Length, afOut)
    End Function

    Public Overrides Function indTradingRange(ByVal nStart As Integer, ByVal nNum As Integer, ByVal afHigh() As Single, ByVal afLow() As Single, ByRef afOut() As Single) As Boolean
        Dim nFirst, nLast As Integer
        If Not Rng(nStart, nNum, nFirst, nLast, afHigh, afLow) Then Return False
        Dim afCalc(nLast) As Single
        ' Computed only for the asked bars, since no history is needed.
        For i As Integer = nFirst To nLast
            afCalc(i) = afHigh(i) - afLow(i)
        Next
        Return Emit(afCalc, nFirst, nLast, afHigh.Length, afOut)
    End Function

    ''' <summary>The bar's range (high - low) as a percent of its close.</summary>
    Public Overrides Function indTradingRangeToClose(ByVal nStart As Integer, ByVal nNum As Integer, ByVal afHigh() As Single, ByVal afLow() As Single, ByVal afClose() As Single, ByRef afOut() As Single) As Boolean
        Dim nFirst, nLast As Integer
        If Not Rng(nStart, nNum, nFirst, nLast, afHigh, afLow, afClose) Then Return False
        Dim afCalc(nLast) As Single
        For i As Integer = nFirst To nLast
            ' Example: high 52, low 48 and close 50 give 8.
            afCalc(i) = Ratio(100.0 * (afHigh(i) - afLow(i)), afClose(i))
        Next
        Return Emit(afCalc, nFirst, nLast, afHigh.Length, afOut)
    End Function

#End Region

#Region "Volume"

    ''' <summary>Close location in the bar's range, -1 to 1, times volume.</summary>
    Private Shared Function MoneyFlowVolume(ByVal afHigh() As Single, ByVal afLow() As Single, ByVal afClose() As Single, ByVal afVolume() As Single, ByVal nLast As Integer) As Single()
        Dim afCalc(nLast) As Single
        For i As Integer = 0 To nLast
            ' The multiplier ((C - L) - (H - C)) / (H - L) goes from -1 at the low to 1 at the
            ' high. Example: high 10, low 8 and close 9.5 give 0.5, so half the volume counts as
            ' inflow. A bar with no range gives 0.
            afCalc(i) = Ratio((afClose(i) - afLow(i)) - (afHigh(i) - afClose(i)), afHigh(i) - afLow(i)) * afVolume(i)
        Next
        Return afCalc
    End Function

    ''' <summary>
    ''' A running sum from bar 0, kept in Double and narrowed for each bar. The
    ''' accumulation/distribution, on-balance volume, volume accumulation and volume price trend
    ''' lines start from it at bar 0, so an incremental call gives the same line as a full one.
    ''' </summary>
    Private Shared Function Cumulate(ByVal af() As Single, ByVal nLast As Integer) As Single()
        Dim afCalc(nLast) As Single
        Dim dSum As Double
        For i As Integer = 0 To nLast
            dSum += af(i)
            afCalc(i) = CSng(dSum)
        Next
        Return afCalc
    End Function

    ''' <summary>Accumulation/distribution line: the running sum of the money flow volume.</summary>
    Public Overrides Function indAccumDist(ByVal nStart As Integer, ByVal nNum As Integer, ByVal afHigh() As Single, ByVal afLow() As Single, ByVal afClose() As Single, ByVal afVolume() As Single, ByRef afOut() As Single) As Boolean
        Dim nFirst, nLast As Integer
        If Not Rng(nStart, nNum, nFirst, nLast, afHigh, afLow, afClose, afVolume) Then Return False
        Return Emit(Cumulate(MoneyFlowVolume(afHigh, afLow, afClose, afVolume, nLast), nLast), nFirst, nLast, afHigh.Length, afOut)
    End Function

    ''' <summary>3-bar minus 10-bar exponential average of the accumulation/distribution line.</summary>
    Public Overrides Function indChaikinOsc(ByVal nStart As Integer, ByVal nNum As Integer, ByVal afHigh() As Single, ByVal afLow() As Single, ByVal afClose() As Single, ByVal afVolume() As Single, ByRef afOut() As Single) As Boolean
        Dim nFirst, nLast As Integer
        ' The averages are fixed at 3 and 10 bars, so 10 bars are needed and no period is checked.
        ' The slower average is valid from bar 9.
        If Not Rng(nStart, nNum, nFirst, nLast, afHigh, afLow, afClose, afVolume) OrElse Not Enough(nLast, 10) Then Return False
        Dim afAD() As Single = Cumulate(MoneyFlowVolume(afHigh, afLow, afClose, afVolume, nLast), nLast)
        Dim afFast() As Single = Ema(afAD, nLast, 3)
        Dim afSlow() As Single = Ema(afAD, nLast, 10)
        Dim afCalc(nLast) As Single
        For i As Integer = 9 To nLast
            afCalc(i) = afFast(i) - afSlow(i)
        Next
        Return Emit(afCalc, nFirst, nLast, afHigh.Length, afOut)
    End Function

    ''' <summary>Money flow volume over volume, summed over nPeriods bars.</summary>
    Public Overrides Function indChaikinMoneyFlow(ByVal nStart As Integer, ByVal nNum As Integer, ByVal nPeriods As Integer, ByVal afHigh() As Single, ByVal afLow() As Single, ByVal afClose() As Single, ByVal afVolume() As Single, ByRef afOut() As Single) As Boolean
        Dim nFirst, nLast As Integer
        If Not Rng(nStart, nNum, nFirst, nLast, afHigh, afLow, afClose, afVolume) OrElse Not Enough(nLast, nPeriods, nPeriods) Then Return False
        ' Both sums cover the same nPeriods bars, so the result is a volume-weighted mean of the
        ' multiplier between -1 and 1.
        Dim afFlow() As Single = RollSum(MoneyFlowVolume(afHigh, afLow, afClose, afVolume, nLast), nLast, nPeriods)
        Dim afVol() As Single = RollSum(afVolume, nLast, nPeriods)
        Dim afCalc(nLast) As Single
        For i As Integer = nPeriods - 1 To nLast
            afCalc(i) = Ratio(afFlow(i), afVol(i))
        Next
        Return Emit(afCalc, nFirst, nLast, afHigh.Length, afOut)
    End Function

    ''' <summary>
    ''' Money flow index: the share of the typical price x volume of rising bars in that of all
    ''' moving bars over nPeriods bars, in percent.
    ''' </summary>
    Public Overrides Function indMoneyFlowIndex(ByVal nStart As Integer, ByVal nNum As Integer, ByVal afHigh() As Single, ByVal afLow() As Single, ByVal afClose() As Single, ByVal afVolume() As Single, ByVal nPeriods As Integer, ByRef afOut() As Single) As Boolean
        Dim nFirst, nLast As Integer
        If Not Rng(nStart, nNum, nFirst, nLast, afHigh, afLow, afClose, afVolume) OrElse Not Enough(nLast, nPeriods + 1, nPeriods) Then Return False
        Dim afTypical() As Single = Typical(afHigh, afLow, afClose, nLast)
        Dim afUp(nLast), afDown(nLast) As Single
        For i As Integer = 1 To nLast
            ' Money flow is the typical price times volume. An unchanged typical price counts on
            ' neither side.
            If afTypical(i) > afTypical(i - 1) Then afUp(i) = afTypical(i) * afVolume(i)
            If afTypical(i) < afTypical(i - 1) Then afDown(i) = afTypical(i) * afVolume(i)
        Next
        ' The sums start at bar 1 and are complete at nPeriods. UpShare returns 50 where no bar
        ' moved.
        Return Emit(UpShare(RollSum(afUp, nLast, nPeriods, 1), RollSum(afDown, nLast, nPeriods, 1), nPeriods, nLast), nFirst, nLast, afHigh.Length, afOut)
    End Function

    Public Overrides Function indOnBalanceVol(ByVal nStart As Integer, ByVal nNum As Integer, ByVal afClose() As Single, ByVal afVolume() As Single, ByRef afOut() As Single) As Boolean
        Dim nFirst, nLast As Integer
        If Not Rng(nStart, nNum, nFirst, nLast, afClose, afVolume) Then Return False
        Dim afSigned(nLast) As Single
        For i As Integer = 1 To nLast
            ' Adds the volume on an up close, subtracts it on a down close and adds nothing when
            ' the close is unchanged. Bar 0 starts the line at 0.
            afSigned(i) = Math.Sign(afClose(i) - afClose(i - 1)) * afVolume(i)
        Next
        Return Emit(Cumulate(afSigned, nLast), nFirst, nLast, afClose.Length, afOut)
    End Function

    ''' <summary>Starts at 1000 and follows the close's percent changes on bars whose volume fell.</summary>
    Public Overrides Function indNegVolumeIndex(ByVal nStart As Integer, ByVal nNum As Integer, ByVal afClose() As Single, ByVal afVolume() As Single, ByRef afOut() As Single) As Boolean
        Return VolumeIndex(nStart, nNum, afClose, afVolume, False, afOut)
    End Function

    ''' <summary>Starts at 1000 and follows the close's percent changes on bars whose volume rose.</summary>
    Public Overrides Function indPosVolumeIndex(ByVal nStart As Integer, ByVal nNum As Integer, ByVal afClose() As Single, ByVal afVolume() As Single, ByRef afOut() As Single) As Boolean
        Return VolumeIndex(nStart, nNum, afClose, afVolume, True, afOut)
    End Function

    Private Shared Function VolumeIndex(ByVal nStart As Integer, ByVal nNum As Integer, ByVal afClose() As Single, ByVal afVolume() As Single, ByVal bRising As Boolean, ByRef afOut() As Single) As Boolean
        Dim nFirst, nLast As Integer
        If Not Rng(nStart, nNum, nFirst, nLast, afClose, afVolume) Then Return False
        Dim afCalc(nLast) As Single
        ' Starts at 1000 at bar 0. It then changes only on bars whose volume fell (negative index)
        ' or rose (positive index) against the previous bar; equal volume never changes it.
        Dim dValue As Double = 1000
        afCalc(0) = CSng(dValue)
        For i As Integer = 1 To nLast
            If (bRising AndAlso afVolume(i) > afVolume(i - 1)) OrElse (Not bRising AndAlso afVolume(i) < afVolume(i - 1)) Then
                ' Scaled by the ratio of the closes: 100 to 102 turns 1000 into 1020. A zero
                ' previous close leaves the value as it was.
                If afClose(i - 1) <> 0 Then dValue *= afClose(i) / afClose(i - 1)
            End If
            afCalc(i) = CSng(dValue)
        Next
        Return Emit(afCalc, nFirst, nLast, afClose.Length, afOut)
    End Function

    ''' <summary>nPeriods1 simple average of volume minus the nPeriods2 one.</summary>
    Public Overrides Function indVolOsc(ByVal nStart As Integer, ByVal nNum As Integer, ByVal afVolume() As Single, ByVal nPeriods1 As Integer, ByVal nPeriods2 As Integer, ByRef afOut() As Single) As Boolean
        ' Passes volume as the data, so the result is the difference of two simple averages of
        ' volume, in volume units.
        Return indPriceOscillator(nStart, nNum, afVolume, nPeriods1, nPeriods2, afOut)
    End Function

    ''' <summary>(nPeriods1 - nPeriods2 exponential average of volume) / the nPeriods2 one, in percent.</summary>
    Public Overrides Function indPercentageVolumeOscillator(ByVal nStart As Integer, ByVal nNum As Integer, ByVal afVolume() As Single, ByVal nPeriods1 As Integer, ByVal nPeriods2 As Integer, ByRef afOut() As Single) As Boolean
        Dim nFirst, nLast As Integer
        If Not Rng(nStart, nNum, nFirst, nLast, afVolume) OrElse Not Enough(nLast, Math.Max(nPeriods1, nPeriods2), nPeriods1, nPeriods2) Then Return False
        Dim afFast() As Single = Ema(afVolume, nLast, nPeriods1)
        Dim afSlow() As Single = Ema(afVolume, nLast, nPeriods2)
        Dim afCalc(nLast) As Single
        For i As Integer = Math.Max(nPeriods1, nPeriods2) - 1 To nLast
            ' Example: averages of 1200 and 1000 give 20.
            afCalc(i) = Ratio(100.0 * (afFast(i) - afSlow(i)), afSlow(i))
        Next
        Return Emit(afCalc, nFirst, nLast, afVolume.Length, afOut)
    End Function

    ''' <summary>
    ''' Chaikin's volume accumulation: volume x (close - midpoint of the bar), summed over nPeriods
    ''' bars (nType 0) or from bar 0 (any other nType).
    ''' </summary>
    Public Overrides Function indVolAccumulation(ByVal nStart As Integer, ByVal nNum As Integer, ByVal afOpen() As Single, ByVal afHigh() As Single, ByVal afLow() As Single, ByVal afClose() As Single, ByVal afVolume() As Single, ByVal nPeriods As Integer, ByVal nType As Integer, ByRef afOut() As Single) As Boolean
        Dim nFirst, nLast As Integer
        If Not Rng(nStart, nNum, nFirst, nLast, afOpen, afHigh, afLow, afClose, afVolume) Then Return False
        ' Only the window form needs nPeriods; the running form works with any nPeriods.
        If nType = 0 AndAlso Not Enough(nLast, nPeriods, nPeriods) Then Return False
        Dim afRaw(nLast) As Single
        For i As Integer = 0 To nLast
            ' Volume times the close's distance from the bar's midpoint. Example: a close of 9.5
            ' in a range of 8 to 10 with volume 1000 gives 500.
            afRaw(i) = afVolume(i) * (afClose(i) - (afHigh(i) + afLow(i)) / 2)
        Next
        Return Emit(If(nType = 0, RollSum(afRaw, nLast, nPeriods), Cumulate(afRaw, nLast)), nFirst, nLast, afOpen.Length, afOut)
    End Function

    ''' <summary>
    ''' Volume price trend: volume x the close's one-bar relative change, summed from bar 0, or over
    ''' the last nPeriods bars when nPeriods is above 0.
    ''' </summary>
    Public Overrides Function indVolumePriceTrend(ByVal nStart As Integer, ByVal nNum As Integer, ByVal afClose() As Single, ByVal afVolume() As Single, ByVal nPeriods As Integer, ByRef afOut() As Single) As Boolean
        Dim nFirst, nLast As Integer
        ' An nPeriods of 0 or below picks the running sum and needs two bars. A window needs
        ' nPeriods + 1 bars because the changes start at bar 1.
        If Not Rng(nStart, nNum, nFirst, nLast, afClose, afVolume) OrElse Not Enough(nLast, Math.Max(nPeriods, 1) + 1) Then Return False
        Dim afRaw(nLast) As Single
        For i As Integer = 1 To nLast
            ' Volume times the relative change: 1000 shares with the close moving from 50 to 51
            ' add 20. A zero previous close gives 0.
            afRaw(i) = Ratio(afVolume(i) * (afClose(i) - afClose(i - 1)), afClose(i - 1))
        Next
        Return Emit(If(nPeriods > 0, RollSum(afRaw, nLast, nPeriods, 1), Cumulate(afRaw, nLast)), nFirst, nLast, afClose.Length, afOut)
    End Function

    ''' <summary>Elder's force index: volume x the close's one-bar change.</summary>
    Public Overrides Function indForceIndex(ByVal nStart As Integer, ByVal nNum As Integer, ByVal afClose() As Single, ByVal afVolume() As Single, ByRef afOut() As Single) As Boolean
        Dim nFirst, nLast As Integer
        If Not Rng(nStart, nNum, nFirst, nLast, afClose, afVolume) Then Return False
        Dim afCalc(nLast) As Single
        ' Only the asked bars are computed. Bar 0 has no previous close and keeps 0.
        For i As Integer = Math.Max(nFirst, 1) To nLast
            afCalc(i) = afVolume(i) * (afClose(i) - afClose(i - 1))
        Next
        Return Emit(afCalc, nFirst, nLast, afClose.Length, afOut)
    End Function

    ''' <summary>
    ''' Arms' ease of movement: the move of the bar's midpoint over the box ratio (volume / 10^8
    ''' over high - low), averaged over nPeriods bars.
    ''' </summary>
    Public Overrides Function indEaseOfMovement(ByVal nStart As Integer, ByVal nNum As Integer, ByVal afHigh() As Single, ByVal afLow() As Single, ByVal afVolume() As Single, ByVal nPeriods As Integer, ByRef afOut() As Single) As Boolean
        Dim nFirst, nLast As Integer
        If Not Rng(nStart, nNum, nFirst, nLast, afHigh, afLow, afVolume) OrElse Not Enough(nLast, nPeriods + 1, nPeriods) Then Return False
        Dim afRaw(nLast) As Single
        For i As Integer = 1 To nLast
            Dim dMove As Double = (afHigh(i) + afLow(i)) / 2 - (afHigh(i - 1) + afLow(i - 1)) / 2
            ' The midpoint move divided by the box ratio, written as a product so that volume /
            ' 10^8 / range ends up in the denominator. Example: a move of 0.5, a range of 2 and
            ' volume 10^8 give 1. Zero volume gives 0.
            afRaw(i) = Ratio(dMove * (afHigh(i) - afLow(i)) * 100000000.0, afVolume(i))
        Next
        ' Raw values start at bar 1, so their average over nPeriods begins at bar nPeriods.
        Return Emit(Sma(afRaw, nLast, nPeriods, 1), nFirst, nLast, afHigh.Length, afOut)
    End Function

    ''' <summary>Williams' market facilitation index: (high - low) / volume.</summary>
    Public Overrides Function indMarketFacilitationIndex(ByVal nStart As Integer, ByVal nNum As Integer, ByVal afHigh() As Single, ByVal afLow() As Single, ByVal afVolume() As Single, ByRef afOut() As Single) As Boolean
        Dim nFirst, nLast As Integer
        If Not Rng(nStart, nNum, nFirst, nLast, afHigh, afLow, afVolume) Then Return False
        Dim afCalc(nLast) As Single
        For i As Integer = nFirst To nLast
            ' Example: a range of 2 on volume 1000 gives 0.002.
            afCalc(i) = Ratio(afHigh(i) - afLow(i), afVolume(i))
        Next
        Return Emit(afCalc, nFirst, nLast, afHigh.Length, afOut)
    End Function

    ''' <summary>
    ''' Klinger volume oscillator: volume signed by the move of high + low + close, its 34-bar
    ''' minus its 55-bar exponential average; the trigger is the nPeriods average of that.
    ''' </summary>
    Public Overrides Function indKlingerOscillator(ByVal lStart As Integer, ByVal lEnd As Integer, ByVal nPeriods As Integer, ByVal afHigh() As Single, ByVal afLow() As Single, ByVal afClose() As Single, ByVal afVolume() As Single, ByRef afOut() As Single, ByRef afTrigger() As Single) As Boolean
        Dim nFirst, nLast As Integer
        If Not RngEnd(lStart, lEnd, nFirst, nLast, afHigh, afLow, afClose, afVolume) OrElse Not Enough(nLast, 55 + nPeriods, nPeriods) Then Return False
        Dim afForce(nLast) As Single
        For i As Integer = 1 To nLast
            Dim fTrend As Single = (afHigh(i) + afLow(i) + afClose(i)) - (afHigh(i - 1) + afLow(i - 1) + afClose(i - 1))
            ' The volume is signed by the change in high + low + close, and an unchanged sum
            ' counts as a fall.
            afForce(i) = If(fTrend > 0, afVolume(i), -afVolume(i))
        Next
        ' Force starts at bar 1, so the 34-bar average is valid from bar 34 and the 55-bar one
        ' from bar 55, where the oscillator starts.
        Dim afFast() As Single = Ema(afForce, nLast, 34, 1)
        Dim afSlow() As Single = Ema(afForce, nLast, 55, 1)
        Dim afCalc(nLast) As Single
        For i As Integer = 55 To nLast
            afCalc(i) = afFast(i) - afSlow(i)
        Next
        ' The trigger averages the oscillator from bar 55, so its first value is at 55 + nPeriods
        ' - 1, and Enough asks for 55 + nPeriods bars.
        Emit(Ema(afCalc, nLast, nPeriods, 55), nFirst, nLast, afHigh.Length, afTrigger)
        Return Emit(afCalc, nFirst, nLast, afHigh.Length, afOut)
    End Function

#End Region

#Region "Statistics and regression"

    Public Overrides Function indStdDev(ByVal nStart As Integer, ByVal nNum As Integer, ByVal afData() As Single, ByVal nPeriods As Integer, ByRef afOut() As Single) As Boolean
        Dim nFirst, nLast As Integer
        If Not Rng(nStart, nNum, nFirst, nLast, afData) OrElse Not Enough(nLast, nPeriods, nPeriods) Then Return False
        Return Emit(StdDevArr(afData, nLast, nPeriods, False), nFirst, nLast, afData.Length, afOut)
    End Function

    ''' <summary>Standard deviation of a sample (divided by nPeriods - 1).</summary>
    Public Overrides Function indStdDevSample(ByVal nStart As Integer, ByVal nNum As Integer, ByVal afData() As Single, ByVal nPeriods As Integer, ByRef afOut() As Single) As Boolean
        Dim nFirst, nLast As Integer
        If Not Rng(nStart, nNum, nFirst, nLast, afData) OrElse Not Enough(nLast, nPeriods, nPeriods) Then Return False
        ' Divides by nPeriods - 1, so 2, 4, 6 gives 2 instead of the population value of 1.63.
        Return Emit(StdDevArr(afData, nLast, nPeriods, True), nFirst, nLast, afData.Length, afOut)
    End Function

    ''' <summary>Population covariance and variances of the nPeriods values ending at nBar.</summary>
    Private Shared Sub Covariance(ByVal af1() As Single, ByVal af2() As Single, ByVal nBar As Integer, ByVal nPeriods As Integer, ByRef dCov As Double, ByRef dVar2 As Double, ByRef dVar1 As Double)
        Dim dMean1 As Double = 0, dMean2 As Double = 0
        ' Two passes, as in StdDevArr: the means first, then the centred products, all divided by
        ' nPeriods.
        For k As Integer = nBar - nPeriods + 1 To nBar
            dMean1 += af1(k)
            dMean2 += af2(k)
        Next
        dMean1 /= nPeriods
        dMean2 /= nPeriods
        ' The outputs are reset first because they are ByRef and the caller may reuse the same
        ' variables across bars.
        dCov = 0 : dVar1 = 0 : dVar2 = 0
        For k As Integer = nBar - nPeriods + 1 To nBar
            dCov += (af1(k) - dMean1) * (af2(k) - dMean2)
            dVar1 += (af1(k) - dMean1) ^ 2
            dVar2 += (af2(k) - dMean2) ^ 2
        Next
        dCov /= nPeriods : dVar1 /= nPeriods : dVar2 /= nPeriods
    End Sub

    Private Shared Function Pairwise(ByVal nStart As Integer, ByVal nNum As Integer, ByVal afData1() As Single, ByVal afData2() As Single, ByVal nPeriods As Integer, ByVal bCorrelation As Boolean, ByVal nFrom As Integer, ByRef afOut() As Single) As Boolean
        Dim nFirst, nLast As Integer
        If Not Rng(nStart, nNum, nFirst, nLast, afData1, afData2) OrElse Not Enough(nLast, nPeriods + nFrom, nPeriods) Then Return False
        ' The raw series are used for covariance and correlation. With nFrom 1, the one-bar
        ' percent changes are used instead; they start at bar 1.
        Dim af1() As Single = afData1, af2() As Single = afData2
        If nFrom > 0 Then
            af1 = Roc(afData1, nLast, 1)
            af2 = Roc(afData2, nLast, 1)
        End If
        Dim afCalc(nLast) As Single
        ' The first window ends at nFrom + nPeriods - 1, so it holds only valid values; with
        ' percent changes that is bar nPeriods.
        For i As Integer = nFrom + nPeriods - 1 To nLast
            Dim dCov As Double, dVar1 As Double, dVar2 As Double
            ' The arguments follow Covariance's parameter order: dVar2 gets the second series'
            ' variance and dVar1 the first's.
            Covariance(af1, af2, i, nPeriods, dCov, dVar2, dVar1)
            ' Correlation divides by the product of the two deviations, and a series with no
            ' variance gives 0. Example: a covariance of 2 with variances of 4 and 1 gives 2 / 2 =
            ' 1.
            afCalc(i) = If(bCorrelation, Ratio(dCov, Math.Sqrt(dVar1 * dVar2)), CSng(dCov))
        Next
        Return Emit(afCalc, nFirst, nLast, afData1.Length, afOut)
    End Function

    ''' <summary>Population covariance of the two series over nPeriods bars.</summary>
    Public Overrides Function indCoVariance(ByVal nStart As Integer, ByVal nNum As Integer, ByVal afData1() As Single, ByVal afData2() As Single, ByVal nPeriods As Integer, ByRef afOut() As Single) As Boolean
        Return Pairwise(nStart, nNum, afData1, afData2, nPeriods, False, 0, afOut)
    End Function

    ''' <summary>Pearson correlation of the two series over nPeriods bars.</summary>
    Public Overrides Function indCorrelation(ByVal nStart As Integer, ByVal nNum As Integer, ByVal afData1() As Single, ByVal afData2() As Single, ByVal nPeriods As Integer, ByRef afOut() As Single) As Boolean
        Return Pairwise(nStart, nNum, afData1, afData2, nPeriods, True, 0, afOut)
    End Function

    ''' <summary>Pearson correlation of the two series' one-bar percent changes over nPeriods bars.</summary>
    Public Overrides Function indCorrelationNormalized(ByVal nStart As Integer, ByVal nNum As Integer, ByVal afData1() As Single, ByVal afData2() As Single, ByVal nPeriods As Integer, ByRef afOut() As Single) As Boolean
        Return Pairwise(nStart, nNum, afData1, afData2, nPeriods, True, 1, afOut)
    End Function

    ''' <summary>
    ''' The least-squares line through the last nPeriods bars of the range, drawn over those bars;
    ''' bars before them get 0.
    ''' </summary>
    Public Overrides Function indLinearRegressionLine(ByVal nStart As Integer, ByVal nNum As Integer, ByVal afData() As Single, ByVal nPeriods As Integer, ByRef afOut() As Single) As Boolean
        Dim nFirst, nLast As Integer
        If Not Rng(nStart, nNum, nFirst, nLast, afData) OrElse Not Enough(nLast, nPeriods, nPeriods) Then Return False
        Dim afSlope() As Single = Nothing, afEnd() As Single = Nothing
        ' Only the last window is needed, so the regression starts there and fits bar nLast alone.
        LinReg(afData, nLast, nPeriods, afSlope, afEnd, nLast - nPeriods + 1)
        Dim afCalc(nLast) As Single
        For i As Integer = nLast - nPeriods + 1 To nLast
            ' Draws the fitted line back from its end point. Example: with an end of 3.833 and a
            ' slope of 1.5, the two bars before get 2.333 and 0.833. Bars inside the range but
            ' before the window are written as 0.
            afCalc(i) = afEnd(nLast) - afSlope(nLast) * (nLast - i)
        Next
        Return Emit(afCalc, nFirst, nLast, afData.Length, afOut)
    End Function

    ''' <summary>At each bar, the end point of the least-squares line through its last nPeriods bars.</summary>
    Public Overrides Function indLinearRegressionCurve(ByVal nStart As Integer, ByVal nNum As Integer, ByVal afData() As Single, ByVal nPeriods As Integer, ByRef afOut() As Single) As Boolean
        Dim nFirst, nLast As Integer
        If Not Rng(nStart, nNum, nFirst, nLast, afData) OrElse Not Enough(nLast, nPeriods, nPeriods) Then Return False
        Dim afSlope() As Single = Nothing, afEnd() As Single = Nothing
        LinReg(afData, nLast, nPeriods, afSlope, afEnd)
        Return Emit(afEnd, nFirst, nLast, afData.Length, afOut)
    End Function

    ''' <summary>Slope per bar of the nPeriods least-squares line; afIntercept gets its value at bar 0 of the window.</summary>
    Public Overrides Function indLinearRegressionSlope(ByVal nStart As Integer, ByVal nNum As Integer, ByVal nPeriods As Integer, ByVal afData() As Single, ByRef afOut() As Single, ByRef afIntercept() As Single) As Boolean
        Dim nFirst, nLast As Integer
        If Not Rng(nStart, nNum, nFirst, nLast, afData) OrElse Not Enough(nLast, nPeriods, nPeriods) Then Return False
        Dim afSlope() As Single = Nothing, afEnd() As Single = Nothing
        LinReg(afData, nLast, nPeriods, afSlope, afEnd)
        Dim afStart(nLast) As Single
        For i As Integer = nPeriods - 1 To nLast
            ' The line's value at the window's first bar. Example: an end of 3.833, a slope of 1.5
            ' and nPeriods 3 give 0.833.
            afStart(i) = afEnd(i) - afSlope(i) * (nPeriods - 1)
        Next
        Emit(afStart, nFirst, nLast, afData.Length, afIntercept)
        Return Emit(afSlope, nFirst, nLast, afData.Length, afOut)
    End Function

    ''' <summary>The nMAPeriods1 simple average of the regression slope minus its nMAPeriods2 one.</summary>
    Public Overrides Function indLinearRegressionSlopeHistogram(ByVal nStart As Integer, ByVal nNum As Integer, ByVal afData() As Single, ByVal nPeriods As Integer, ByVal nMAPeriods1 As Integer, ByVal nMAPeriods2 As Integer, ByRef afOut() As Single) As Boolean
        Dim nFirst, nLast As Integer
        Dim nMax As Integer = Math.Max(nMAPeriods1, nMAPeriods2)
        If Not Rng(nStart, nNum, nFirst, nLast, afData) OrElse Not Enough(nLast, nPeriods + nMax - 1, nPeriods, nMAPeriods1, nMAPeriods2) Then Return False
        Dim afSlope() As Single = Nothing, afEnd() As Single = Nothing
        LinReg(afData, nLast, nPeriods, afSlope, afEnd)
        ' Both averages start at nPeriods - 1, where the slope first has a value. The difference
        ' starts where the longer average is valid.
        Dim afFast() As Single = Sma(afSlope, nLast, nMAPeriods1, nPeriods - 1)
        Dim afSlow() As Single = Sma(afSlope, nLast, nMAPeriods2, nPeriods - 1)
        Dim afCalc(nLast) As Single
        For i As Integer = nPeriods + nMax - 2 To nLast
            afCalc(i) = afFast(i) - afSlow(i)
        Next
        Return Emit(afCalc, nFirst, nLast, afData.Length, afOut)
    End Function

    Private Shared Function Forecast(ByVal afData() As Single, ByVal nLast As Integer, ByVal nPeriods As Integer) As Single()
        Dim afSlope() As Single = Nothing, afEnd() As Single = Nothing
        LinReg(afData, nLast, nPeriods, afSlope, afEnd)
        Dim afCalc(nLast) As Single
        For i As Integer = nPeriods - 1 To nLast
            ' One step past the end point on the same line, at x = nPeriods. Example: an end of
            ' 3.833 plus a slope of 1.5 gives 5.333.
            afCalc(i) = afEnd(i) + afSlope(i)
        Next
        Return afCalc
    End Function

    ''' <summary>The nPeriods least-squares line carried one bar ahead.</summary>
    Public Overrides Function indTimeSeriesForecast(ByVal lStart As Integer, ByVal lEnd As Integer, ByVal nPeriods As Integer, ByVal afData() As Single, ByRef afOut() As Single) As Boolean
        Dim nFirst, nLast As Integer
        If Not RngEnd(lStart, lEnd, nFirst, nLast, afData) OrElse Not Enough(nLast, nPeriods, nPeriods) Then Return False
        Return Emit(Forecast(afData, nLast, nPeriods), nFirst, nLast, afData.Length, afOut)
    End Function

    ''' <summary>
    ''' Chande's forecast oscillator: 100 x (value - the forecast the previous bar made for it) /
    ''' value; the trigger is its nPeriods2 simple average.
    ''' </summary>
    Public Overrides Function indForecastOscillator(ByVal lStart As Integer, ByVal lEnd As Integer, ByVal nPeriods1 As Integer, ByVal nPeriods2 As Integer, ByVal afData() As Single, ByRef afOut() As Single, ByRef afTrigger() As Single) As Boolean
        Dim nFirst, nLast As Integer
        If Not RngEnd(lStart, lEnd, nFirst, nLast, afData) OrElse Not Enough(nLast, nPeriods1 + nPeriods2, nPeriods1, nPeriods2) Then Return False
        Dim afForecast() As Single = Forecast(afData, nLast, nPeriods1)
        Dim afCalc(nLast) As Single
        ' Compares each value with the forecast made one bar earlier. That forecast exists from
        ' nPeriods1 - 1, so the oscillator starts at nPeriods1. Example: a value of 10 against a
        ' forecast of 9.5 gives 5.
        For i As Integer = nPeriods1 To nLast
            afCalc(i) = Ratio(100.0 * (afData(i) - afForecast(i - 1)), afData(i))
        Next
        ' The trigger averages the oscillator from nPeriods1, so it is valid from nPeriods1 +
        ' nPeriods2 - 1.
        Emit(Sma(afCalc, nLast, nPeriods2, nPeriods1), nFirst, nLast, afData.Length, afTrigger)
        Return Emit(afCalc, nFirst, nLast, afData.Length, afOut)
    End Function

#End Region

#Region "Element-wise math"

    ''' <summary>
    ''' Each asked value is widened to Double, passed through fnMath and narrowed back. No history
    ''' is used, so only nFirst..nLast are computed. Out-of-domain inputs, such as Acos of 2 or Log
    ''' of a negative number, give NaN from Math, which CleanData can turn into 0.
    ''' </summary>
    Private Shared Function Apply(ByVal lStart As Integer, ByVal lEnd As Integer, ByVal afData() As Single, ByVal fnMath As Func(Of Double, Double), ByRef afOut() As Single) As Boolean
        Dim nFirst, nLast As Integer
        If Not RngEnd(lStart, lEnd, nFirst, nLast, afData) Then Return False
        Dim afCalc(nLast) As Single
        For i As Integer = nFirst To nLast
            afCalc(i) = CSng(fnMath(afData(i)))
        Next
        Return Emit(afCalc, nFirst, nLast, afData.Length, afOut)
    End Function

    Public Overrides Function indAbsoluteValue(ByVal lStart As Integer, ByVal lEnd As Integer, ByVal afData() As Single, ByRef afOut() As Single) As Boolean
        ' AddressOf picks the Double overload of Math.Abs to match Func(Of Double, Double).
        Return Apply(lStart, lEnd, afData, AddressOf Math.Abs, afOut)
    End Function

    Public Overrides Function indACoSine(ByVal lStart As Integer, ByVal lEnd As Integer, ByVal afData() As Single, ByRef afOut() As Single) As Boolean
        Return Apply(lStart, lEnd, afData, AddressOf Math.Acos, afOut)
    End Function

    Public Overrides Function indASine(ByVal lStart As Integer, ByVal lEnd As Integer, ByVal afData() As Single, ByRef afOut() As Single) As Boolean
        Return Apply(lStart, lEnd, afData, AddressOf Math.Asin, afOut)
    End Function

    Public Overrides Function indATan(ByVal lStart As Integer, ByVal lEnd As Integer, ByVal afData() As Single, ByRef afOut() As Single) As Boolean
        Return Apply(lStart, lEnd, afData, AddressOf Math.Atan, afOut)
    End Function

    ''' <summary>The angle of the point (afData2, afData1), as Math.Atan2(y, x).</summary>
    Public Overrides Function indATan2(ByVal lStart As Integer, ByVal lEnd As Integer, ByVal afData1() As Single, ByVal afData2() As Single, ByRef afOut() As Single) As Boolean
        Dim nFirst, nLast As Integer
        If Not RngEnd(lStart, lEnd, nFirst, nLast, afData1, afData2) Then Return False
        Dim afCalc(nLast) As Single
        For i As Integer = nFirst To nLast
            ' Math.Atan2 takes y first, so afData1 is the y value. The angle is in radians, from
            ' -π to π.
            afCalc(i) = CSng(Math.Atan2(afData1(i), afData2(i)))
        Next
        Return Emit(afCalc, nFirst, nLast, afData1.Length, afOut)
    End Function

    Public Overrides Function indCoSine(ByVal lStart As Integer, ByVal lEnd As Integer, ByVal afData() As Single, ByRef afOut() As Single) As Boolean
        Return Apply(lStart, lEnd, afData, AddressOf Math.Cos, afOut)
    End Function

    Public Overrides Function indCoSineH(ByVal lStart As Integer, ByVal lEnd As Integer, ByVal afData() As Single, ByRef afOut() As Single) As Boolean
        Return Apply(lStart, lEnd, afData, AddressOf Math.Cosh, afOut)
    End Function

    Public Overrides Function indSine(ByVal lStart As Integer, ByVal lEnd As Integer, ByVal afData() As Single, ByRef afOut() As Single) As Boolean
        Return Apply(lStart, lEnd, afData, AddressOf Math.Sin, afOut)
    End Function

    Public Overrides Function indSineH(ByVal lStart As Integer, ByVal lEnd As Integer, ByVal afData() As Single, ByRef afOut() As Single) As Boolean
        Return Apply(lStart, lEnd, afData, AddressOf Math.Sinh, afOut)
    End Function

    Public Overrides Function indTan(ByVal lStart As Integer, ByVal lEnd As Integer, ByVal afData() As Single, ByRef afOut() As Single) As Boolean
        Return Apply(lStart, lEnd, afData, AddressOf Math.Tan, afOut)
    End Function

    Public Overrides Function indTanH(ByVal lStart As Integer, ByVal lEnd As Integer, ByVal afData() As Single, ByRef afOut() As Single) As Boolean
        Return Apply(lStart, lEnd, afData, AddressOf Math.Tanh, afOut)
    End Function

    Public Overrides Function indExponential(ByVal lStart As Integer, ByVal lEnd As Integer, ByVal afData() As Single, ByRef afOut() As Single) As Boolean
        Return Apply(lStart, lEnd, afData, AddressOf Math.Exp, afOut)
    End Function

    Public Overrides Function indLog(ByVal lStart As Integer, ByVal lEnd As Integer, ByVal afData() As Single, ByRef afOut() As Single) As Boolean
        Return Apply(lStart, lEnd, afData, AddressOf Math.Log, afOut)
    End Function

    Public Overrides Function indLog10(ByVal lStart As Integer, ByVal lEnd As Integer, ByVal afData() As Single, ByRef afOut() As Single) As Boolean
        Return Apply(lStart, lEnd, afData, AddressOf Math.Log10, afOut)
    End Function

    Public Overrides Function indSquareRoot(ByVal lStart As Integer, ByVal lEnd As Integer, ByVal afData() As Single, ByRef afOut() As Single) As Boolean
        Return Apply(lStart, lEnd, afData, AddressOf Math.Sqrt, afOut)
    End Function

    ''' <summary>The part after the decimal point, with the value's sign.</summary>
    Public Overrides Function indFracPortion(ByVal lStart As Integer, ByVal lEnd As Integer, ByVal afData() As Single, ByRef afOut() As Single) As Boolean
        ' -2.75 gives -0.75, and 2.75 gives 0.75.
        Return Apply(lStart, lEnd, afData, Function(d) d - Math.Truncate(d), afOut)
    End Function

    ''' <summary>The whole part (toward zero).</summary>
    Public Overrides Function indInteger(ByVal lStart As Integer, ByVal lEnd As Integer, ByVal afData() As Single, ByRef anOut() As Integer) As Boolean
        Dim nFirst, nLast As Integer
        If Not RngEnd(lStart, lEnd, nFirst, nLast, afData) Then Return False
        ' The output is Integer, so it is sized here the way Emit sizes arrays and then filled
        ' directly.
        If anOut Is Nothing OrElse anOut.Length < afData.Length Then ReDim Preserve anOut(afData.Length - 1)
        For i As Integer = nFirst To nLast
            ' Truncates toward zero before converting, because CInt alone would round: 2.7 gives 2
            ' and -2.7 gives -2.
            anOut(i) = CInt(Math.Truncate(afData(i)))
        Next
        Return True
    End Function

    ''' <summary>Rounds to the nearest whole number, halves away from zero.</summary>
    Public Overrides Function indRoundTheArray(ByVal lStart As Integer, ByVal lEnd As Integer, ByVal afData() As Single, ByRef afOut() As Single) As Boolean
        ' 2.5 gives 3 and -2.5 gives -3, whereas Math.Round's default rounding to even would give
        ' 2 and -2.
        Return Apply(lStart, lEnd, afData, Function(d) Math.Round(d, MidpointRounding.AwayFromZero), afOut)
    End Function

    Public Overrides Function indRaiseToPower(ByVal lStart As Integer, ByVal lEnd As Integer, ByVal dExponent As Double, ByVal afData() As Single, ByRef afOut() As Single) As Boolean
        ' The lambda captures dExponent, so every value is raised to the same power.
        Return Apply(lStart, lEnd, afData, Function(d) Math.Pow(d, dExponent), afOut)
    End Function

    ''' <summary>The running sum from bar lStart.</summary>
    Public Overrides Function indCumulativeSum(ByVal lStart As Integer, ByVal lEnd As Integer, ByVal afData() As Single, ByRef afOut() As Single) As Boolean
        Dim nFirst, nLast As Integer
        If Not RngEnd(lStart, lEnd, nFirst, nLast, afData) Then Return False
        Dim afCalc(nLast) As Single
        Dim dSum As Double
        ' The sum restarts at nFirst, so lStart 2 over 1, 2, 3, 4 gives 3 and 7 at bars 2 and 3.
        For i As Integer = nFirst To nLast
            dSum += afData(i)
            afCalc(i) = CSng(dSum)
        Next
        Return Emit(afCalc, nFirst, nLast, afData.Length, afOut)
    End Function

    ''' <summary>The sum of the nPeriods values ending at each bar.</summary>
    Public Overrides Function indSummation(ByVal lStart As Integer, ByVal lEnd As Integer, ByVal nPeriods As Integer, ByVal afData() As Single, ByRef afOut() As Single) As Boolean
        Dim nFirst, nLast As Integer
        If Not RngEnd(lStart, lEnd, nFirst, nLast, afData) OrElse Not Enough(nLast, nPeriods, nPeriods) Then Return False
        Return Emit(RollSum(afData, nLast, nPeriods), nFirst, nLast, afData.Length, afOut)
    End Function

    ''' <summary>Halfway between the highest and the lowest of the nPeriods values ending at each bar.</summary>
    Public Overrides Function indMidPoint(ByVal lStart As Integer, ByVal lEnd As Integer, ByVal nPeriods As Integer, ByVal afData() As Single, ByRef afOut() As Single) As Boolean
        Dim nFirst, nLast As Integer
        If Not RngEnd(lStart, lEnd, nFirst, nLast, afData) OrElse Not Enough(nLast, nPeriods, nPeriods) Then Return False
        Dim afHighest() As Single = RollExtreme(afData, nLast, nPeriods, True)
        Dim afLowest() As Single = RollExtreme(afData, nLast, nPeriods, False)
        Dim afCalc(nLast) As Single
        For i As Integer = nPeriods - 1 To nLast
            ' Example: a highest value of 12 and a lowest of 8 in the window give 10.
            afCalc(i) = (afHighest(i) + afLowest(i)) / 2
        Next
        Return Emit(afCalc, nFirst, nLast, afData.Length, afOut)
    End Function

    ''' <summary>
    ''' The most frequent of the nPeriods values ending at each bar; among equally frequent values,
    ''' the smallest when nType is 0, else the largest.
    ''' </summary>
    Public Overrides Function indMode(ByVal lStart As Integer, ByVal lEnd As Integer, ByVal nPeriods As Integer, ByVal nType As Integer, ByVal afData() As Single, ByRef afOut() As Single) As Boolean
        Dim nFirst, nLast As Integer
        If Not RngEnd(lStart, lEnd, nFirst, nLast, afData) OrElse Not Enough(nLast, nPeriods, nPeriods) Then Return False
        Dim afCalc(nLast) As Single
        For i As Integer = nPeriods - 1 To nLast
            ' nBest starts at 0, so the window's first value is always taken. A later value
            ' replaces it only with a higher count or, at an equal count, by the tie rule against
            ' the value held in afCalc(i).
            Dim nBest As Integer = 0
            For k As Integer = i - nPeriods + 1 To i
                Dim nCount As Integer = 0
                ' Counts equal values by exact Single comparison, with nPeriods x nPeriods
                ' comparisons per bar. Example: the window 1, 2, 2, 3, 3 gives 2 with nType 0 and
                ' 3 with any other nType.
                For j As Integer = i - nPeriods + 1 To i
                    If afData(j) = afData(k) Then nCount += 1
                Next
                If nCount > nBest OrElse (nCount = nBest AndAlso If(nType = 0, afData(k) < afCalc(i), afData(k) > afCalc(i))) Then
                    nBest = nCount
                    afCalc(i) = afData(k)
                End If
            Next
        Next
        Return Emit(afCalc, nFirst, nLast, afData.Length, afOut)
    End Function

#End Region

#Region "Market breadth and seasonality"

    ''' <summary>
    ''' Market breadth series (advances and declines, new highs and lows, put/call ratios of an
    ''' exchange) come from breadth data that no data pack here carries, so there is nothing to
    ''' compute them from: the call fails, and the script functions give their zero series and
    ''' failure flag.
    ''' </summary>
    Public Overrides Function indMarketBreadth(ByVal nIndicator As enuMarketBreadthIndicator, ByVal nExchange As enuMarketBreadthExchange, ByVal oDP As CNSDPBase, ByRef afOut() As Single, ByRef nBegin As Integer, ByRef nEnd As Integer) As Boolean
        ' An nEnd one below nBegin describes an empty range. afOut is left as passed.
        nBegin = 0
        nEnd = -1
        Return False
    End Function

    Public Function SeasonalityPerDay(ByVal oDP As CNSDPBase, ByVal nStartYear As Integer, ByVal nEndYear As Integer, ByRef afData() As Single) As Boolean
        ' Passes no reference, so the plain average change per day is computed.
        Return SeasonalityPerDay(oDP, Nothing, nStartYear, nEndYear, afData)
    End Function

    ''' <summary>
    ''' The average one-bar percent change of the close at each trading day of the year (the k-th
    ''' bar of a year is day k), over the years nStartYear to nEndYear. With oDPRef, each change is
    ''' taken relative to the reference's change on the same date; bars the reference lacks are
    ''' left out. False when those years give no change at all.
    ''' </summary>
    Public Function SeasonalityPerDay(ByVal oDP As CNSDPBase, ByVal oDPRef As CNSDPBase, ByVal nStartYear As Integer, ByVal nEndYear As Integer, ByRef afData() As Single) As Boolean
        Dim nNumRec As Integer = oDP.NumRec
        ' One-bar changes need at least two bars.
        If nNumRec < 2 Then Return False
        Dim adDate() As Date = oDP.ArrDate()
        Dim afClose() As Single = oDP.ArrClose()
        Dim colRef As New Dictionary(Of Date, Single)
        If oDPRef IsNot Nothing Then
            Dim adRefDate() As Date = oDPRef.ArrDate()
            Dim afRefClose() As Single = oDPRef.ArrClose()
            ' Reference changes are keyed by calendar date, with the time of day dropped. A
            ' repeated date keeps the later bar's change.
            For i As Integer = 1 To oDPRef.NumRec - 1
                colRef(adRefDate(i).Date) = Ratio(100.0 * (afRefClose(i) - afRefClose(i - 1)), afRefClose(i - 1))
            Next
        End If
        Dim adSum As New List(Of Double), anCount As New List(Of Integer)
        Dim nDay As Integer = 0
        For i As Integer = 1 To nNumRec - 1
            ' The day index restarts at 0 on a year's first bar and counts up on each later bar.
            ' This happens before the year filter, so days outside nStartYear..nEndYear still keep
            ' the numbering. Bar 0 is day 0 but never has a change.
            If adDate(i).Year <> adDate(i - 1).Year Then nDay = 0 Else nDay += 1
            If adDate(i).Year < nStartYear OrElse adDate(i).Year > nEndYear Then Continue For
            Dim dChange As Double = Ratio(100.0 * (afClose(i) - afClose(i - 1)), afClose(i - 1))
            If oDPRef IsNot Nothing Then
                ' Bars the reference lacks are skipped entirely, neither summed nor counted.
                If Not colRef.ContainsKey(adDate(i).Date) Then Continue For
                dChange -= colRef(adDate(i).Date)
            End If
            ' Grows both lists until they reach nDay. Days skipped in between get a sum of 0 and a
            ' count of 0.
            While adSum.Count <= nDay
                adSum.Add(0)
                anCount.Add(0)
            End While
            adSum(nDay) += dChange
            anCount(nDay) += 1
        Next
        ' If no bar falls in the years asked, or none matches the reference, the lists stay empty
        ' and afData is not touched.
        If adSum.Count = 0 Then Return False
        ReDim afData(adSum.Count - 1)
        For k As Integer = 0 To adSum.Count - 1
            ' Averages each day: changes of 1.0 and -0.5 on the same day in two years give 0.25.
            ' Days with no counted change stay 0.
            If anCount(k) > 0 Then afData(k) = CSng(adSum(k) / anCount(k))
        Next
        Return True
    End Function

#End Region

End Class
