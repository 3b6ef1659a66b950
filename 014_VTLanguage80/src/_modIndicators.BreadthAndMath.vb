' Exposes market-breadth series and element-wise math operations to the scripting language, each
' as a function returning one array. Apart from the parameterless CumulativeSum, which delegates,
' each function fills a scratch array through moIndicators and cleans it with CleanData (except
' GetInt). On failure it calls _SetVBAFailure(True) and returns a zero-filled array instead of the
' result. Market-breadth results are sized to SymbolData.NumRec, the current symbol's bar count,
' while math results take the input array's length. The put/call ratio functions feed
' indMarketBreadth output into indSimpleMovAvg, and every function hands sStack to
' FilterNativeException so that caught exceptions are logged with native stack text appended.
Option Strict Off
Option Explicit On
Imports System.Runtime.InteropServices
Imports Editor
Imports VTBase80.modOTError
Imports VTBase80._modEnums
Imports VTUtility80._modStrings

Partial Public Module _modIndicators

    'OT interface to actual indicator calc

    <CProperty("MB_MCO", "VTIndi80.CMarketBreadthMCO", "Market Breadth", "", "", "", CProperty.enuLongsShorts.Longs)> _
    <COTLanguageFunctions()> _
    Public Function MB_McClellanOscillator(ByVal nExchange As VTBase80.CIndicatorLibBase.enuMarketBreadthExchange) As Single()
        ' sStack starts empty and is passed to FilterNativeException in the Catch filter; whatever
        ' text it holds afterwards is appended to the logged stack trace. The Catch runs only when
        ' the filter returns True. Because the function value is assigned only at the end of the
        ' Try, a caught exception leaves the caller with Nothing.
        Dim sStack As String = String.Empty : Try : Dim nStart As Integer, nEnd As Integer, nBegin As Integer :
        ' scratch is not sized here; the indMarketBreadth call below supplies its contents before
        ' Length is read.
        Dim scratch As Single()

        ' Requests the McClellan Oscillator for the chosen exchange over the current symbol's
        ' data; a False return sends control to the zero-filled fallback.
        If moIndicators.indMarketBreadth(VTBase80.CIndicatorLibBase.enuMarketBreadthIndicator.McClellanOscillator, nExchange, SymbolData, scratch, nBegin, nEnd) Then

            ' The Boolean returned by CleanData is ignored in the market-breadth functions, so a
            ' cleaning failure does not raise the failure flag here, unlike in the math functions
            ' below.
            VTIndi80.CIndicatorLib.CleanData(scratch)

            ' Ensure array size
            If (scratch.Length < SymbolData.NumRec) Then
                ' Pads the series at its end so callers can index it bar for bar. With NumRec =
                ' 500 and 480 returned values, indices 0-479 keep their values and 480-499 become
                ' 0. A series already NumRec long or longer is left untouched.
                ReDim Preserve scratch(SymbolData.NumRec - 1)
            End If
        Else
            ' Flags the failure for the script run but still returns a full-length array of zeros,
            ' so later code that indexes by bar stays in range.
            _SetVBAFailure(True)
            ReDim scratch(SymbolData.NumRec - 1)
        End If
        ' Assign the return value
        MB_McClellanOscillator = scratch

    Catch ex As System.Exception When FilterNativeException(IntPtr.Zero, sStack) : LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.CrLf & ControlChars.CrLf & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.CrLf & sStack, False)
    End Try
    End Function

    ''' <summary>
    ''' Same flow as MB_McClellanOscillator; only the indicator requested from indMarketBreadth
    ''' differs.
    ''' </summary>
    <CProperty("MB_MSI", "VTIndi80.CMarketBreadthMSI", "Market Breadth", "", "", "", CProperty.enuLongsShorts.Longs)> _
    <COTLanguageFunctions()> _
    Public Function MB_McClellanSummationIndex(ByVal nExchange As VTBase80.CIndicatorLibBase.enuMarketBreadthExchange) As Single()
        Dim sStack As String = String.Empty : Try : Dim nStart As Integer, nEnd As Integer, nBegin As Integer :
        Dim scratch As Single()

        If (moIndicators.indMarketBreadth(VTBase80.CIndicatorLibBase.enuMarketBreadthIndicator.McClellanSummationIndex, nExchange, SymbolData, scratch, nBegin, nEnd)) Then

            ' As above, CleanData's result is not checked.
            VTIndi80.CIndicatorLib.CleanData(scratch)

            ' Ensure array size
            If (scratch.Length < SymbolData.NumRec) Then
                ReDim Preserve scratch(SymbolData.NumRec - 1)
            End If

        Else
            ' The fallback is the same as for the oscillator: NumRec elements, all 0.
            _SetVBAFailure(True)
            ReDim scratch(SymbolData.NumRec - 1)
        End If
        ' Assign the return value
        MB_McClellanSummationIndex = scratch

    Catch ex As System.Exception When FilterNativeException(IntPtr.Zero, sStack) : LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.CrLf & ControlChars.CrLf & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.CrLf & sStack, False)
    End Try
    End Function

    ''' <summary>
    ''' Raw equity put/call ratio smoothed by a simple moving average over nPeriods. The exchange is
    ''' fixed to NYSE rather than taken from the caller.
    ''' </summary>
    <CProperty("MB_PCRE", "VTIndi80.CMarketBreadthPCRE", "Market Breadth", "", "", "", CProperty.enuLongsShorts.Longs)> _
    <COTLanguageFunctions()> _
        Public Function MB_PutCallRatioEquities(ByVal nPeriods As Integer) As Single()
        ' scratch receives the raw ratio, and scratch1 receives the smoothed series that is
        ' returned.
        Dim sStack As String = String.Empty : Try : Dim nStart As Integer, nEnd As Integer, nBegin As Integer : Dim scratch As Single(), scratch1 As Single()

        ' AndAlso short-circuits, so indSimpleMovAvg runs only after the ratio was fetched. The
        ' nBegin and nEnd values left by the first call set the span that is averaged. Either call
        ' failing leads to the single zero-filled fallback.
        If moIndicators.indMarketBreadth(VTBase80.CIndicatorLibBase.enuMarketBreadthIndicator.PutCallRatioEquities, VTBase80.CIndicatorLibBase.enuMarketBreadthExchange.NYSE, SymbolData, scratch, nBegin, nEnd) AndAlso _
            moIndicators.indSimpleMovAvg(nBegin, nEnd, scratch, nPeriods, scratch1) Then

            ' Only the averaged array is cleaned and returned; the raw scratch is discarded.
            VTIndi80.CIndicatorLib.CleanData(scratch1)

            ' Ensure array size
            If (scratch1.Length < SymbolData.NumRec) Then
                ' Pads the averaged series to NumRec the same way the breadth functions above do.
                ReDim Preserve scratch1(SymbolData.NumRec - 1)
            End If

        Else
            _SetVBAFailure(True)
            ' Sized to NumRec, not to the raw ratio's length, so the returned array always covers
            ' every bar.
            ReDim scratch1(SymbolData.NumRec - 1)
        End If
        ' Assign the return value
        MB_PutCallRatioEquities = scratch1

    Catch ex As System.Exception When FilterNativeException(IntPtr.Zero, sStack) : LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.CrLf & ControlChars.CrLf & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.CrLf & sStack, False)
    End Try
    End Function


    ''' <summary>
    ''' Same result as MB_PutCallRatioEquities but for the index ratio. It is written as nested Ifs,
    ''' so each of the two failures has its own identical fallback.
    ''' </summary>
    <CProperty("MB_PCRI", "VTIndi80.CMarketBreadthPCRI", "Market Breadth", "", "", "", CProperty.enuLongsShorts.Longs)> _
    <COTLanguageFunctions()> _
    Public Function MB_PutCallRatioIndexes(ByVal nPeriods As Integer) As Single()
        Dim sStack As String = String.Empty : Try : Dim nStart As Integer, nEnd As Integer, nBegin As Integer :
        Dim scratch As Single()
        Dim scratch1 As Single()

        If (moIndicators.indMarketBreadth(VTBase80.CIndicatorLibBase.enuMarketBreadthIndicator.PutCallRatioIndexes, VTBase80.CIndicatorLibBase.enuMarketBreadthExchange.NYSE, SymbolData, scratch, nBegin, nEnd)) Then
            ' Runs only when the raw ratio arrived; it averages scratch across the nBegin..nEnd
            ' span with window nPeriods.
            If (moIndicators.indSimpleMovAvg(nBegin, nEnd, scratch, nPeriods, scratch1)) Then

                VTIndi80.CIndicatorLib.CleanData(scratch1)

                ' Ensure array size
                If (scratch1.Length < SymbolData.NumRec) Then
                    ReDim Preserve scratch1(SymbolData.NumRec - 1)
                End If

            Else
                ' The averaging failed even though the raw ratio was fetched; the raw data is
                ' dropped and zeros are returned.
                _SetVBAFailure(True)
                ReDim scratch1(SymbolData.NumRec - 1)
            End If
        Else
            ' The ratio fetch failed, so the average is never attempted.
            _SetVBAFailure(True)
            ReDim scratch1(SymbolData.NumRec - 1)
        End If
        ' Assign the return value
        MB_PutCallRatioIndexes = scratch1

    Catch ex As System.Exception When FilterNativeException(IntPtr.Zero, sStack) : LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.CrLf & ControlChars.CrLf & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.CrLf & sStack, False)
    End Try
    End Function

    ''' <summary>
    ''' Total put/call ratio, with the same two-stage structure and NYSE exchange as
    ''' MB_PutCallRatioIndexes.
    ''' </summary>
    <CProperty("MB_PCRT", "VTIndi80.CMarketBreadthPCRT", "Market Breadth", "", "", "", CProperty.enuLongsShorts.Longs)> _
    <COTLanguageFunctions()> _
    Public Function MB_PutCallRatioTotal(ByVal nPeriods As Integer) As Single()
        Dim sStack As String = String.Empty : Try : Dim nStart As Integer, nEnd As Integer, nBegin As Integer :
        Dim scratch As Single()
        Dim scratch1 As Single()

        If (moIndicators.indMarketBreadth(VTBase80.CIndicatorLibBase.enuMarketBreadthIndicator.PutCallRatioTotal, VTBase80.CIndicatorLibBase.enuMarketBreadthExchange.NYSE, SymbolData, scratch, nBegin, nEnd)) Then
            ' Second stage, as in the index version: smoothing happens only on a successful fetch.
            If (moIndicators.indSimpleMovAvg(nBegin, nEnd, scratch, nPeriods, scratch1)) Then

                VTIndi80.CIndicatorLib.CleanData(scratch1)

                ' Ensure array size
                If (scratch1.Length < SymbolData.NumRec) Then
                    ReDim Preserve scratch1(SymbolData.NumRec - 1)
                End If

            Else
                _SetVBAFailure(True)
                ReDim scratch1(SymbolData.NumRec - 1)
            End If
        Else
            ' Outer failure: nothing was fetched, so the NumRec zero array replaces both stages.
            _SetVBAFailure(True)
            ReDim scratch1(SymbolData.NumRec - 1)
        End If
        ' Assign the return value
        MB_PutCallRatioTotal = scratch1

    Catch ex As System.Exception When FilterNativeException(IntPtr.Zero, sStack) : LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.CrLf & ControlChars.CrLf & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.CrLf & sStack, False)
    End Try
    End Function


    ''' <summary>
    ''' Takes no exchange parameter; NYSE is passed to indMarketBreadth, and there is no smoothing
    ''' stage.
    ''' </summary>
    <CProperty("MB_VIX", "VTIndi80.CMarketBreadthVIX", "Market Breadth", "", "", "", CProperty.enuLongsShorts.Longs)> _
    <COTLanguageFunctions()> _
    Public Function MB_VolatilityIndex() As Single()
        Dim sStack As String = String.Empty : Try : Dim nStart As Integer, nEnd As Integer, nBegin As Integer :
        Dim scratch As Single()

        If (moIndicators.indMarketBreadth(VTBase80.CIndicatorLibBase.enuMarketBreadthIndicator.VolatilityIndex, VTBase80.CIndicatorLibBase.enuMarketBreadthExchange.NYSE, SymbolData, scratch, nBegin, nEnd)) Then

            VTIndi80.CIndicatorLib.CleanData(scratch)

            ' Ensure array size
            If (scratch.Length < SymbolData.NumRec) Then
                ' Pads to NumRec in the same way as the other breadth series.
                ReDim Preserve scratch(SymbolData.NumRec - 1)
            End If

        Else
            _SetVBAFailure(True)
            ReDim scratch(SymbolData.NumRec - 1)
        End If
        ' Assign the return value
        MB_VolatilityIndex = scratch

    Catch ex As System.Exception When FilterNativeException(IntPtr.Zero, sStack) : LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.CrLf & ControlChars.CrLf & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.CrLf & sStack, False)
    End Try
    End Function

    ''' <summary>
    ''' The math functions start here. Each applies one operation to the whole input array, and on
    ''' failure returns an array of the input's length rather than NumRec.
    ''' </summary>
    <CProperty("ABS", "", "Math", "", "", "", CProperty.enuLongsShorts.Longs)> _
    <COTLanguageFunctions()> _
    Public Function Absolute(ByVal afData() As Single) As Single()
        Dim sStack As String = String.Empty : Try : Dim nStart As Integer, nEnd As Integer : Dim scratch As Single()

        ' The range always covers the entire input: for 10 elements nStart = 0 and nEnd = 9, and
        ' an empty array gives nEnd = -1.
        nStart = 0
        nEnd = afData.Length - 1

        If (moIndicators.indAbsoluteValue(nStart, nEnd, afData, scratch)) Then
            ' Here CleanData's result matters. If it returns False, the failure flag is raised,
            ' but the computed array is still returned.
            If (Not VTIndi80.CIndicatorLib.CleanData(scratch)) Then _SetVBAFailure(True)
        Else
            _SetVBAFailure(True)
            ' The zero array matches the input size: 10 elements in, 10 zeros out.
            ReDim scratch(afData.Length - 1)
        End If
        ' Assign the return value
        Absolute = scratch

    Catch ex As System.Exception When FilterNativeException(IntPtr.Zero, sStack) : LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.CrLf & ControlChars.CrLf & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.CrLf & sStack, False)
    End Try
    End Function

    ''' <summary>
    ''' Arc cosine through indACoSine, with the same full-range call and failure handling as
    ''' Absolute.
    ''' </summary>
    <CProperty("ACOS", "", "Math", "", "", "", CProperty.enuLongsShorts.Longs)> _
    <COTLanguageFunctions()> _
    Public Function Acosine(ByVal afData() As Single) As Single()
        Dim sStack As String = String.Empty : Try : Dim nStart As Integer, nEnd As Integer : Dim scratch As Single()

        nStart = 0
        nEnd = afData.Length - 1

        If (moIndicators.indACoSine(nStart, nEnd, afData, scratch)) Then
            ' A cleaning failure flags the run but keeps the computed values.
            If (Not VTIndi80.CIndicatorLib.CleanData(scratch)) Then _SetVBAFailure(True)
        Else
            _SetVBAFailure(True)
            ReDim scratch(afData.Length - 1)
        End If
        ' Assign the return value
        Acosine = scratch

    Catch ex As System.Exception When FilterNativeException(IntPtr.Zero, sStack) : LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.CrLf & ControlChars.CrLf & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.CrLf & sStack, False)
    End Try
    End Function


    ''' <summary>
    ''' Arc sine through indASine, following the Absolute pattern.
    ''' </summary>
    <CProperty("ASIN", "", "Math", "", "", "", CProperty.enuLongsShorts.Longs)> _
    <COTLanguageFunctions()> _
    Public Function Asine(ByVal afData() As Single) As Single()
        Dim sStack As String = String.Empty : Try : Dim nStart As Integer, nEnd As Integer : Dim scratch As Single()

        nStart = 0
        nEnd = afData.Length - 1

        If (moIndicators.indASine(nStart, nEnd, afData, scratch)) Then
            If (Not VTIndi80.CIndicatorLib.CleanData(scratch)) Then _SetVBAFailure(True)
        Else
            _SetVBAFailure(True)
            ReDim scratch(afData.Length - 1)
        End If
        ' Assign the return value
        Asine = scratch

    Catch ex As System.Exception When FilterNativeException(IntPtr.Zero, sStack) : LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.CrLf & ControlChars.CrLf & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.CrLf & sStack, False)
    End Try
    End Function

    ''' <summary>
    ''' Arc tangent of a single series through indATan.
    ''' </summary>
    <CProperty("ATAN", "", "Math", "", "", "", CProperty.enuLongsShorts.Longs)> _
    <COTLanguageFunctions()> _
    Public Function Atangent(ByVal afData() As Single) As Single()
        Dim sStack As String = String.Empty : Try : Dim nStart As Integer, nEnd As Integer : Dim scratch As Single()

        nStart = 0
        nEnd = afData.Length - 1

        If (moIndicators.indATan(nStart, nEnd, afData, scratch)) Then
            If (Not VTIndi80.CIndicatorLib.CleanData(scratch)) Then _SetVBAFailure(True)
        Else
            _SetVBAFailure(True)
            ReDim scratch(afData.Length - 1)
        End If
        ' Assign the return value
        Atangent = scratch

    Catch ex As System.Exception When FilterNativeException(IntPtr.Zero, sStack) : LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.CrLf & ControlChars.CrLf & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.CrLf & sStack, False)
    End Try
    End Function

    ''' <summary>
    ''' Two-input variant. The range and the fallback size both come from afData1 alone, and afData2
    ''' is passed through with the same nStart..nEnd.
    ''' </summary>
    <CProperty("ATAN2", "", "Math", "", "", "", CProperty.enuLongsShorts.Longs)> _
    <COTLanguageFunctions()> _
    Public Function Atangent2(ByVal afData1() As Single, ByVal afData2() As Single) As Single()
        Dim sStack As String = String.Empty : Try : Dim nStart As Integer, nEnd As Integer : Dim scratch As Single()

        nStart = 0
        ' nEnd is taken from afData1; for afData1 with 8 elements, indices 0-7 of both arrays are
        ' handed to indATan2.
        nEnd = afData1.Length - 1

        If (moIndicators.indATan2(nStart, nEnd, afData1, afData2, scratch)) Then
            If (Not VTIndi80.CIndicatorLib.CleanData(scratch)) Then _SetVBAFailure(True)
        Else
            _SetVBAFailure(True)
            ' The fallback length follows afData1 as well.
            ReDim scratch(afData1.Length - 1)
        End If
        ' Assign the return value
        Atangent2 = scratch

    Catch ex As System.Exception When FilterNativeException(IntPtr.Zero, sStack) : LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.CrLf & ControlChars.CrLf & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.CrLf & sStack, False)
    End Try
    End Function

    ''' <summary>
    ''' Cosine through indCoSine, using the same flow as the other single-input math functions.
    ''' </summary>
    <CProperty("COS", "", "Math", "", "", "", CProperty.enuLongsShorts.Longs)> _
    <COTLanguageFunctions()> _
    Public Function CoSine(ByVal afData() As Single) As Single()
        Dim sStack As String = String.Empty : Try : Dim nStart As Integer, nEnd As Integer : Dim scratch As Single()

        nStart = 0
        nEnd = afData.Length - 1

        If (moIndicators.indCoSine(nStart, nEnd, afData, scratch)) Then
            If (Not VTIndi80.CIndicatorLib.CleanData(scratch)) Then _SetVBAFailure(True)
        Else
            _SetVBAFailure(True)
            ReDim scratch(afData.Length - 1)
        End If
        ' Assign the return value
        CoSine = scratch

    Catch ex As System.Exception When FilterNativeException(IntPtr.Zero, sStack) : LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.CrLf & ControlChars.CrLf & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.CrLf & sStack, False)
    End Try
    End Function

    ''' <summary>
    ''' Hyperbolic cosine through indCoSineH, with the same flow.
    ''' </summary>
    <CProperty("COSH", "", "Math", "", "", "", CProperty.enuLongsShorts.Longs)> _
    <COTLanguageFunctions()> _
    Public Function CoSineH(ByVal afData() As Single) As Single()
        Dim sStack As String = String.Empty : Try : Dim nStart As Integer, nEnd As Integer : Dim scratch As Single()

        nStart = 0
        nEnd = afData.Length - 1

        If (moIndicators.indCoSineH(nStart, nEnd, afData, scratch)) Then
            If (Not VTIndi80.CIndicatorLib.CleanData(scratch)) Then _SetVBAFailure(True)
        Else
            _SetVBAFailure(True)
            ReDim scratch(afData.Length - 1)
        End If
        ' Assign the return value
        CoSineH = scratch

    Catch ex As System.Exception When FilterNativeException(IntPtr.Zero, sStack) : LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.CrLf & ControlChars.CrLf & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.CrLf & sStack, False)
    End Try
    End Function


    ''' <summary>
    ''' The parameterless overload applies the cumulative sum to the current symbol's closing
    ''' prices. The array overload does the work and the failure handling.
    ''' </summary>
    <CProperty("CUMSUM", "", "Math", "", "", "", CProperty.enuLongsShorts.Longs)> _
    <COTLanguageFunctions()> _
    Public Function CumulativeSum() As Single()
        Dim sStack As String = String.Empty : Try

        ' Overload resolution picks the array version because ArrClose() supplies an argument; the
        ' call is not recursive.
        CumulativeSum = CumulativeSum(SymbolData.ArrClose())

    Catch ex As System.Exception When FilterNativeException(IntPtr.Zero, sStack) : LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.CrLf & ControlChars.CrLf & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.CrLf & sStack, False)
    End Try
    End Function

    ''' <summary>
    ''' Shares the CUMSUM key with the parameterless overload; the two differ only in whether an
    ''' array is passed.
    ''' </summary>
    <CProperty("CUMSUM", "", "Math", "", "", "", CProperty.enuLongsShorts.Longs)> _
    <COTLanguageFunctions()> _
    Public Function CumulativeSum(ByVal afData() As Single) As Single()
        Dim sStack As String = String.Empty : Try : Dim nStart As Integer, nEnd As Integer : Dim scratch As Single()

        nStart = 0
        nEnd = afData.Length - 1

        ' indCumulativeSum walks the full 0..Length-1 range, so the running total starts at the
        ' first element of afData.
        If (moIndicators.indCumulativeSum(nStart, nEnd, afData, scratch)) Then
            If (Not VTIndi80.CIndicatorLib.CleanData(scratch)) Then _SetVBAFailure(True)
        Else
            _SetVBAFailure(True)
            ReDim scratch(afData.Length - 1)
        End If
        ' Assign the return value
        CumulativeSum = scratch

    Catch ex As System.Exception When FilterNativeException(IntPtr.Zero, sStack) : LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.CrLf & ControlChars.CrLf & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.CrLf & sStack, False)
    End Try
    End Function

    ''' <summary>
    ''' Exponential through indExponential, following the standard math pattern.
    ''' </summary>
    <CProperty("EXP", "", "Math", "", "", "", CProperty.enuLongsShorts.Longs)> _
    <COTLanguageFunctions()> _
    Public Function Exponential(ByVal afData() As Single) As Single()
        Dim sStack As String = String.Empty : Try : Dim nStart As Integer, nEnd As Integer : Dim scratch As Single()

        nStart = 0
        nEnd = afData.Length - 1

        If (moIndicators.indExponential(nStart, nEnd, afData, scratch)) Then
            If (Not VTIndi80.CIndicatorLib.CleanData(scratch)) Then _SetVBAFailure(True)
        Else
            _SetVBAFailure(True)
            ReDim scratch(afData.Length - 1)
        End If
        ' Assign the return value
        Exponential = scratch

    Catch ex As System.Exception When FilterNativeException(IntPtr.Zero, sStack) : LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.CrLf & ControlChars.CrLf & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.CrLf & sStack, False)
    End Try
    End Function

    ''' <summary>
    ''' Fractional part through indFracPortion, with the same flow.
    ''' </summary>
    <CProperty("FRAC", "", "Math", "", "", "", CProperty.enuLongsShorts.Longs)> _
    <COTLanguageFunctions()> _
    Public Function Fraction(ByVal afData() As Single) As Single()
        Dim sStack As String = String.Empty : Try : Dim nStart As Integer, nEnd As Integer : Dim scratch As Single()

        nStart = 0
        nEnd = afData.Length - 1

        If (moIndicators.indFracPortion(nStart, nEnd, afData, scratch)) Then
            If (Not VTIndi80.CIndicatorLib.CleanData(scratch)) Then _SetVBAFailure(True)
        Else
            _SetVBAFailure(True)
            ReDim scratch(afData.Length - 1)
        End If
        ' Assign the return value
        Fraction = scratch

    Catch ex As System.Exception When FilterNativeException(IntPtr.Zero, sStack) : LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.CrLf & ControlChars.CrLf & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.CrLf & sStack, False)
    End Try
    End Function

    ''' <summary>
    ''' Returns Integer() rather than Single(), and CleanData is not applied here.
    ''' </summary>
    <CProperty("INT", "", "Math", "", "", "", CProperty.enuLongsShorts.Longs)> _
    <COTLanguageFunctions()> _
    Public Function GetInt(ByVal afData() As Single) As Integer()
        ' scratch is declared as Integer() to match the return type that indInteger fills.
        Dim sStack As String = String.Empty : Try : Dim nStart As Integer, nEnd As Integer : Dim scratch As Integer()

        nStart = 0
        nEnd = afData.Length - 1

        ' The success branch is empty; only failure needs handling.
        If (moIndicators.indInteger(nStart, nEnd, afData, scratch)) Then
        Else
            _SetVBAFailure(True)
            ' The fallback is an Integer zero array of the input's length.
            ReDim scratch(afData.Length - 1)
        End If
        ' Assign the return value
        GetInt = scratch

    Catch ex As System.Exception When FilterNativeException(IntPtr.Zero, sStack) : LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.CrLf & ControlChars.CrLf & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.CrLf & sStack, False)
    End Try
    End Function

    ''' <summary>
    ''' Logarithm through indLog, following the standard pattern.
    ''' </summary>
    <CProperty("LOG", "", "Math", "", "", "", CProperty.enuLongsShorts.Longs)> _
    <COTLanguageFunctions()> _
    Public Function Logarithm(ByVal afData() As Single) As Single()
        Dim sStack As String = String.Empty : Try : Dim nStart As Integer, nEnd As Integer : Dim scratch As Single()

        nStart = 0
        nEnd = afData.Length - 1

        If (moIndicators.indLog(nStart, nEnd, afData, scratch)) Then
            ' If CleanData reports a problem with the log results, the run is flagged but the
            ' array is kept.
            If (Not VTIndi80.CIndicatorLib.CleanData(scratch)) Then _SetVBAFailure(True)
        Else
            _SetVBAFailure(True)
            ReDim scratch(afData.Length - 1)
        End If
        ' Assign the return value
        Logarithm = scratch

    Catch ex As System.Exception When FilterNativeException(IntPtr.Zero, sStack) : LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.CrLf & ControlChars.CrLf & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.CrLf & sStack, False)
    End Try
    End Function

    ''' <summary>
    ''' Base-10 counterpart of Logarithm, with identical flow through indLog10.
    ''' </summary>
    <CProperty("LOG10", "", "Math", "", "", "", CProperty.enuLongsShorts.Longs)> _
    <COTLanguageFunctions()> _
    Public Function Logarithm10(ByVal afData() As Single) As Single()
        Dim sStack As String = String.Empty : Try : Dim nStart As Integer, nEnd As Integer : Dim scratch As Single()

        nStart = 0
        nEnd = afData.Length - 1

        If (moIndicators.indLog10(nStart, nEnd, afData, scratch)) Then
            If (Not VTIndi80.CIndicatorLib.CleanData(scratch)) Then _SetVBAFailure(True)
        Else
            _SetVBAFailure(True)
            ' As with every math function here, the zero fallback matches afData's length.
            ReDim scratch(afData.Length - 1)
        End If
        ' Assign the return value
        Logarithm10 = scratch

    Catch ex As System.Exception When FilterNativeException(IntPtr.Zero, sStack) : LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.CrLf & ControlChars.CrLf & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.CrLf & sStack, False)
    End Try
    End Function

End Module
