' Exposes a set of technical indicators to the scripting language as public functions, each a thin
' wrapper around one method of the shared moIndicators object. Most indicators come as an overload
' pair: the short form reads price series from SymbolData and forwards them to the long form,
' which takes explicit arrays. The long form passes the whole input (offset 0, full length),
' checks the Boolean result, runs CleanData on the one output it returns, and calls
' _SetVBAFailure(True) when either step fails. A failed computation yields a zero-filled array as
' long as the input. Exceptions are caught only when FilterNativeException accepts them; they are
' then logged, and the function returns Nothing if the result was never assigned.
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices
Imports VTUtility80.modFileIO
Imports VTUtility80.modErrorHandler
Imports VTBase80
Imports VTBase80.modOTError
Imports VTBase80.modStringUtility
Imports VTBase80.modGeneral
Imports Editor
Imports VTIndi80.CIndicatorLib
Imports VTEditor80.modTypes
Imports VTEditor80.modGlobals
Imports VTIndi80
Imports System.Runtime.InteropServices.Marshal
Imports System.Windows.Forms

Imports System.Convert

Partial Public Module _modIndicators

    ''' <summary>
    ''' Only the explicit-array form of this indicator appears here. The caller supplies the series,
    ''' and the result array comes back from indRelStrengthIndex through its last argument.
    ''' </summary>
    <CProperty("RSI", "VTIndi80.CRelStrengthIndex", "Indicator", "", "", "C",
    CProperty.enuLongsShorts.None), COTLanguageFunctions()> _
    Public Function RelativeStrengthIndex(ByVal afData() As Single, ByVal nPeriods As Integer) As Single()

        Dim OldName As String = String.Empty

        ' The When filter means an exception is caught only if FilterNativeException returns True.
        ' Any other exception propagates to the script caller unlogged.
        Try
            ' lOffset and lSize always span the entire input, starting at element 0 with the full
            ' Length. A Nothing input array throws here, before the indicator is called.
            Dim lOffset As Integer = 0
            Dim lSize As Integer = afData.Length
            Dim afResult() As Single

            ' afResult is declared without bounds and is expected to be filled by
            ' indRelStrengthIndex. On a True result it is used as returned.
            If moIndicators.indRelStrengthIndex(lOffset, lSize, afData, nPeriods, afResult) = True Then

                ' A False from CleanData flags the script run as failed. The array is still
                ' returned, so the caller gets whatever CleanData left in it.
                If CleanData(afResult) = False Then
                    Call _SetVBAFailure(True)
                End If
            Else

                ' A failed computation is flagged first. Then a placeholder is built, so the
                ' caller never receives an unallocated array from this path.
                Call _SetVBAFailure(True)
                ' ReDim creates a new Single array filled with zeros, with the same length as the
                ' input. For example, 250 input bars give 250 zeros.
                ReDim afResult(0 To afData.Length - 1)

            End If

            ' The result is assigned only when no exception occurred earlier. If control jumps to
            ' the Catch before this line, the function returns Nothing.
            RelativeStrengthIndex = afResult

        Catch Caught As Exception When FilterNativeException(IntPtr.Zero, OldName) = True
            ' The native stack text that the filter places in OldName is appended to the managed
            ' stack trace. The exception is logged and not rethrown.
            LogError(Caught, Err.Number, Err.Description, Caught.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & OldName, False)
        End Try

    End Function

    ''' <summary>
    ''' This short form applies the indicator to the current symbol's close series. It repeats the
    ''' same attribute arguments as its explicit-array overload.
    ''' </summary>
    <COTLanguageFunctions(), CProperty("RVI", "VTIndi80.CRelativeVolatilityIndex", "Indicator", "", "", "C",
    CProperty.enuLongsShorts.None)> _
    Public Function RelativeVolatilityIndex(ByVal nPeriods As Integer, ByVal lStdDevPeriods As Integer) As Single()

        Dim OldName As String = String.Empty

        Try
            ' Forwards to the three-argument overload. That overload already traps and logs native
            ' exceptions itself, so this outer Catch mainly covers a failure in
            ' SymbolData.ArrClose.
            RelativeVolatilityIndex = RelativeVolatilityIndex(SymbolData.ArrClose(), nPeriods, lStdDevPeriods)
        Catch Caught As Exception When FilterNativeException(IntPtr.Zero, OldName) = True
            LogError(Caught, Err.Number, Err.Description, Caught.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & OldName, False)
        End Try

    End Function

    ''' <summary>
    ''' Takes two period settings and passes both straight to indRelativeVolatilityIndex. No range
    ''' check on nPeriods or lStdDevPeriods is made here.
    ''' </summary>
    <COTLanguageFunctions(), CProperty("RVI", "VTIndi80.CRelativeVolatilityIndex", "Indicator", "", "", "C",
    CProperty.enuLongsShorts.None)> _
    Public Function RelativeVolatilityIndex(ByVal afData() As Single, ByVal nPeriods As Integer, ByVal lStdDevPeriods As Integer) As Single()
        Dim OldName As String = String.Empty

        Try
            Dim lOffset As Integer = 0
            Dim lSize As Integer = afData.Length
            Dim afResult() As Single

            ' Success is decided by the Boolean returned from the library call. Output is read
            ' only from the afResult argument.
            If moIndicators.indRelativeVolatilityIndex(lOffset, lSize, afData, nPeriods, lStdDevPeriods, afResult) = True Then

                If CleanData(afResult) = False Then
                    Call _SetVBAFailure(True)
                End If
            Else

                Call _SetVBAFailure(True)
                ' The fallback length follows afData, not any length that the library may have set
                ' on afResult.
                ReDim afResult(0 To afData.Length - 1)

            End If

            RelativeVolatilityIndex = afResult
        Catch Caught As Exception When FilterNativeException(IntPtr.Zero, OldName) = True
            LogError(Caught, Err.Number, Err.Description, Caught.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & OldName, False)
        End Try

    End Function

    ''' <summary>
    ''' This short form has no parameters. It always works on the current symbol's closes.
    ''' </summary>
    <CProperty("RAP", "VTIndi80.CRunningAveragePrice", "Indicator", "", "", "C",
    CProperty.enuLongsShorts.None), COTLanguageFunctions()> _
    Public Function RunningAveragePrice() As Single()
        Dim OldName As String = String.Empty

        Try
            ' Uses the same forwarding pattern as the other short forms. The one-argument overload
            ' below does the work.
            RunningAveragePrice = RunningAveragePrice(SymbolData.ArrClose())
        Catch Caught As Exception When FilterNativeException(IntPtr.Zero, OldName) = True
            LogError(Caught, Err.Number, Err.Description, Caught.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & OldName, False)
        End Try

    End Function

    ''' <summary>
    ''' The only input is the series itself; no period parameter is passed to
    ''' indRunningAveragePrice.
    ''' </summary>
    <COTLanguageFunctions(), CProperty("RAP", "VTIndi80.CRunningAveragePrice", "Indicator", "", "", "C",
CProperty.enuLongsShorts.None)> _
    Public Function RunningAveragePrice(ByVal afData() As Single) As Single()
        Dim OldName As String = String.Empty

        Try
            Dim lOffset As Integer = 0
            Dim lSize As Integer = afData.Length
            Dim afResult() As Single

            ' The library receives just the offset, the size, the data and the output array.
            If moIndicators.indRunningAveragePrice(lOffset, lSize, afData, afResult) = True Then

                If CleanData(afResult) = False Then
                    Call _SetVBAFailure(True)
                End If
            Else

                Call _SetVBAFailure(True)
                ReDim afResult(0 To afData.Length - 1)

            End If

            RunningAveragePrice = afResult
        Catch Caught As Exception When FilterNativeException(IntPtr.Zero, OldName) = True
            LogError(Caught, Err.Number, Err.Description, Caught.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & OldName, False)
        End Try

    End Function

    ''' <summary>
    ''' Correlates the current symbol's closes with the closes of another symbol named by sSymbol.
    ''' </summary>
    <CProperty("CORRNORM", "VTIndi80.CCorrelationNormalized", "Indicator", "", "", "",
    CProperty.enuLongsShorts.None), COTLanguageFunctions()> _
    Public Function CorrelationNormalized(ByVal nPeriods As Integer, ByVal sSymbol As String) As Single()
        Dim OldName As String = String.Empty

        Try
            ' GetClose supplies the second series for sSymbol. The current symbol's closes are the
            ' first argument, so the order matters for any non-symmetric result.
            CorrelationNormalized = CorrelationNormalized(SymbolData.ArrClose(), GetClose(sSymbol), nPeriods)
        Catch Caught As Exception When FilterNativeException(IntPtr.Zero, OldName) = True
            LogError(Caught, Err.Number, Err.Description, Caught.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & OldName, False)
        End Try

    End Function

    ''' <summary>
    ''' Both series are passed to indCorrelationNormalized, but lSize is taken from afData1 alone.
    ''' The caller must supply afData2 covering at least as many bars.
    ''' </summary>
    <COTLanguageFunctions(), CProperty("CORRNORM", "VTIndi80.CCorrelationNormalized", "Indicator", "", "", "",
CProperty.enuLongsShorts.None)> _
    Public Function CorrelationNormalized(ByVal afData1() As Single, ByVal afData2() As Single, ByVal nPeriods As Integer) As Single()
        Dim OldName As String = String.Empty

        Try
            Dim lOffset As Integer = 0
            ' Only afData1 drives the size. afData2's length is not compared here.
            Dim lSize As Integer = afData1.Length
            Dim afResult() As Single

            If moIndicators.indCorrelationNormalized(lOffset, lSize, _
                                   afData1, afData2, nPeriods, afResult) = True Then

                If CleanData(afResult) = False Then
                    Call _SetVBAFailure(True)
                End If
            Else

                Call _SetVBAFailure(True)
                ' The zero-filled fallback is sized from afData1, matching lSize.
                ReDim afResult(0 To afData1.Length - 1)

            End If

            CorrelationNormalized = afResult
        Catch Caught As Exception When FilterNativeException(IntPtr.Zero, OldName) = True
            LogError(Caught, Err.Number, Err.Description, Caught.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & OldName, False)
        End Try

    End Function

    ''' <summary>
    ''' The fourth attribute argument holds a ready-made argument list in the same order as the
    ''' parameters: first series, second series, period count.
    ''' </summary>
    <CProperty("CORR", "", "Indicator", "C, GetClose(""$SPX""), 50", "", "",
    CProperty.enuLongsShorts.None), COTLanguageFunctions()> _
    Public Function [Correlation](ByVal afData1() As Single, ByVal afData2() As Single, _
                                  ByVal nPeriods As Integer) As Single()
        Dim OldName As String = String.Empty

        Try
            Dim lOffset As Integer = 0
            Dim lSize As Integer = afData1.Length
            Dim afResult() As Single

            ' Follows the same two-series call shape as indCorrelationNormalized, with lSize taken
            ' from afData1.
            If moIndicators.indCorrelation(lOffset, lSize, _
                                   afData1, afData2, nPeriods, afResult) = True Then

                If CleanData(afResult) = False Then
                    Call _SetVBAFailure(True)
                End If
            Else

                Call _SetVBAFailure(True)
                ReDim afResult(0 To afData1.Length - 1)

            End If

            [Correlation] = afResult
        Catch Caught As Exception When FilterNativeException(IntPtr.Zero, OldName) = True
            LogError(Caught, Err.Number, Err.Description, Caught.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & OldName, False)
        End Try

    End Function

    ''' <summary>
    ''' The sample argument list "C, C, 50" passes the same series twice plus a period count,
    ''' matching the parameter order.
    ''' </summary>
    <CProperty("COV", "", "Indicator", "C, C, 50", "", "",
    CProperty.enuLongsShorts.None), COTLanguageFunctions()>
    Public Function [CoVariance](ByVal afData1() As Single, ByVal afData2() As Single,
                                 ByVal nPeriods As Integer) As Single()
        Dim OldName As String = String.Empty

        Try
            Dim lOffset As Integer = 0
            Dim lSize As Integer = afData1.Length
            Dim afResult() As Single

            ' indCoVariance receives both series and the period count. The result comes back
            ' through afResult, sized by the library.
            If moIndicators.indCoVariance(lOffset, lSize,
                                  afData1, afData2, nPeriods, afResult) = True Then

                If CleanData(afResult) = False Then
                    Call _SetVBAFailure(True)
                End If
            Else

                Call _SetVBAFailure(True)
                ReDim afResult(0 To afData1.Length - 1)

            End If

            [CoVariance] = afResult
        Catch Caught As Exception When FilterNativeException(IntPtr.Zero, OldName) = True
            LogError(Caught, Err.Number, Err.Description, Caught.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & OldName, False)
        End Try

    End Function

    ''' <summary>
    ''' This short form applies the standard deviation to closes over nPeriods bars.
    ''' </summary>
    <COTLanguageFunctions(), CProperty("STD", "VTIndi80.CStandardDev", "Indicator", "", "", "C",
    CProperty.enuLongsShorts.None)> _
    Public Function StandardDeviation(ByVal nPeriods As Integer) As Single()
        Dim OldName As String = String.Empty

        Try
            ' Forwards to the two-argument overload with SymbolData's close array.
            StandardDeviation = StandardDeviation(SymbolData.ArrClose(), nPeriods)
        Catch Caught As Exception When FilterNativeException(IntPtr.Zero, OldName) = True
            LogError(Caught, Err.Number, Err.Description, Caught.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & OldName, False)
        End Try

    End Function

    ''' <summary>
    ''' The explicit-array form can be applied to any series the script builds, not only closes.
    ''' </summary>
    <CProperty("STD", "VTIndi80.CStandardDev", "Indicator", "", "", "C",
    CProperty.enuLongsShorts.None), COTLanguageFunctions()> _
    Public Function StandardDeviation(ByVal afData() As Single, _
                                     ByVal nPeriods As Integer) As Single()
        Dim OldName As String = String.Empty

        Try
            Dim lOffset As Integer = 0
            Dim lSize As Integer = afData.Length
            Dim afResult() As Single

            ' The library method called here is indStdDev. The public function name and the
            ' library name differ.
            If moIndicators.indStdDev(lOffset, lSize, _
                                   afData, nPeriods, afResult) = True Then

                If CleanData(afResult) = False Then
                    Call _SetVBAFailure(True)
                End If
            Else

                Call _SetVBAFailure(True)
                ReDim afResult(0 To afData.Length - 1)

            End If

            StandardDeviation = afResult
        Catch Caught As Exception When FilterNativeException(IntPtr.Zero, OldName) = True
            LogError(Caught, Err.Number, Err.Description, Caught.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & OldName, False)
        End Try

    End Function

    ''' <summary>
    ''' This short form reads closes and forwards nLRPeriods, nSmoothingPeriods and nOffset
    ''' unchanged. The attribute's sample list "14, 14, 0" follows that same order.
    ''' </summary>
    <COTLanguageFunctions(), CProperty("SEB_LOWER", "", "Indicator", "14, 14, 0", "", "C",
    CProperty.enuLongsShorts.High)> _
    Public Function StandardErrorBandLower(ByVal nLRPeriods As Integer, _
                                           ByVal nSmoothingPeriods As Integer, _
                                           ByVal nOffset As Integer) As Single()
        Dim OldName As String = String.Empty

        Try
            ' Forwards all three settings to the four-argument overload.
            StandardErrorBandLower = StandardErrorBandLower(SymbolData.ArrClose(), nLRPeriods, nSmoothingPeriods, nOffset)
        Catch Caught As Exception When FilterNativeException(IntPtr.Zero, OldName) = True
            LogError(Caught, Err.Number, Err.Description, Caught.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & OldName, False)
        End Try

    End Function

    ''' <summary>
    ''' Each of the three band functions calls indStandardErrorBands with the same arguments. Each
    ''' one keeps only one of its three outputs.
    ''' </summary>
    <COTLanguageFunctions(), CProperty("SEB_LOWER", "", "Indicator", "14, 14, 0", "", "C",
    CProperty.enuLongsShorts.High)> _
    Public Function StandardErrorBandLower(ByVal afData() As Single, _
                                           ByVal nLRPeriods As Integer, _
                                           ByVal nSmoothingPeriods As Integer, _
                                           ByVal nOffset As Integer) As Single()
        Dim OldName As String = String.Empty

        Try
            Dim lOffset As Integer = 0
            Dim lSize As Integer = afData.Length
            Dim SebUpper() As Single
            Dim SebMiddle() As Single
            Dim SebLower() As Single

            ' indStandardErrorBands fills three arrays in one call: SebUpper, SebMiddle and
            ' SebLower, in that argument order.
            If moIndicators.indStandardErrorBands(lOffset, lSize, _
                                    afData, nLRPeriods, nSmoothingPeriods, nOffset, _
                                    SebUpper, SebMiddle, SebLower) = True Then

                ' Only the array this function returns is passed through CleanData. The other two
                ' band arrays are discarded unchecked.
                If CleanData(SebUpper) = False Then
                    Call _SetVBAFailure(True)
                End If
            Else

                Call _SetVBAFailure(True)
                ReDim SebUpper(0 To afData.Length - 1)

            End If

            ' The value handed back is SebUpper, the first band array in the library call's
            ' argument list.
            StandardErrorBandLower = SebUpper
        Catch Caught As Exception When FilterNativeException(IntPtr.Zero, OldName) = True
            LogError(Caught, Err.Number, Err.Description, Caught.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & OldName, False)
        End Try

    End Function

    ''' <summary>
    ''' This short form reads closes and forwards to the four-argument StandardErrorBandMid.
    ''' </summary>
    <COTLanguageFunctions(), CProperty("SEB_MIDDLE", "", "Indicator", "14, 14, 0", "", "C",
    CProperty.enuLongsShorts.None)> _
    Public Function StandardErrorBandMid(ByVal nLRPeriods As Integer, _
                                         ByVal nSmoothingPeriods As Integer, _
                                         ByVal nOffset As Integer) As Single()
        Dim OldName As String = String.Empty

        Try
            StandardErrorBandMid = StandardErrorBandMid(SymbolData.ArrClose(), nLRPeriods, nSmoothingPeriods, nOffset)
        Catch Caught As Exception When FilterNativeException(IntPtr.Zero, OldName) = True
            LogError(Caught, Err.Number, Err.Description, Caught.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & OldName, False)
        End Try

    End Function

    ''' <summary>
    ''' Runs the full band computation, then keeps only the second output array.
    ''' </summary>
    <CProperty("SEB_MIDDLE", "", "Indicator", "14, 14, 0", "", "C",
CProperty.enuLongsShorts.None), COTLanguageFunctions()> _
    Public Function StandardErrorBandMid(ByVal afData() As Single, _
                                         ByVal nLRPeriods As Integer, _
                                         ByVal nSmoothingPeriods As Integer, _
                                         ByVal nOffset As Integer) As Single()
        Dim OldName As String = String.Empty

        Try
            Dim lOffset As Integer = 0
            Dim lSize As Integer = afData.Length
            Dim SebUpper() As Single
            Dim SebMiddle() As Single
            Dim SebLower() As Single

            If moIndicators.indStandardErrorBands(lOffset, lSize, _
                                    afData, nLRPeriods, nSmoothingPeriods, nOffset, _
                                    SebUpper, SebMiddle, SebLower) = True Then

                ' CleanData is applied to SebMiddle, the array this function returns.
                If CleanData(SebMiddle) = False Then
                    Call _SetVBAFailure(True)
                End If
            Else

                Call _SetVBAFailure(True)
                ReDim SebMiddle(0 To afData.Length - 1)

            End If

            StandardErrorBandMid = SebMiddle
        Catch Caught As Exception When FilterNativeException(IntPtr.Zero, OldName) = True
            LogError(Caught, Err.Number, Err.Description, Caught.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & OldName, False)
        End Try

    End Function

    ''' <summary>
    ''' This short form reads closes and forwards the three band settings to the four-argument
    ''' overload.
    ''' </summary>
    <COTLanguageFunctions(), CProperty("SEB_UPPER", "", "Indicator", "14, 14, 0", "", "C",
    CProperty.enuLongsShorts.Low)> _
    Public Function StandardErrorBandUpper(ByVal nLRPeriods As Integer, _
                                           ByVal nSmoothingPeriods As Integer, _
                                           ByVal nOffset As Integer) As Single()
        Dim OldName As String = String.Empty

        Try
            StandardErrorBandUpper = StandardErrorBandUpper(SymbolData.ArrClose(), nLRPeriods, nSmoothingPeriods, nOffset)
        Catch Caught As Exception When FilterNativeException(IntPtr.Zero, OldName) = True
            LogError(Caught, Err.Number, Err.Description, Caught.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & OldName, False)
        End Try

    End Function

    ''' <summary>
    ''' Runs the same band computation as the other two functions. The array chosen below is the
    ''' only difference.
    ''' </summary>
    <COTLanguageFunctions(), CProperty("SEB_UPPER", "", "Indicator", "14, 14, 0", "", "C",
    CProperty.enuLongsShorts.Low)> _
    Public Function StandardErrorBandUpper(ByVal afData() As Single, _
                                           ByVal nLRPeriods As Integer, _
                                           ByVal nSmoothingPeriods As Integer, _
                                           ByVal nOffset As Integer) As Single()
        Dim OldName As String = String.Empty

        Try
            Dim lOffset As Integer = 0
            Dim lSize As Integer = afData.Length
            Dim SebUpper() As Single
            Dim SebMiddle() As Single
            Dim SebLower() As Single

            If moIndicators.indStandardErrorBands(lOffset, lSize, _
                                    afData, nLRPeriods, nSmoothingPeriods, nOffset, _
                                    SebUpper, SebMiddle, SebLower) = True Then

                ' CleanData and the fallback both act on SebLower, the third output array, and
                ' that is the array returned.
                If CleanData(SebLower) = False Then
                    Call _SetVBAFailure(True)
                End If
            Else

                Call _SetVBAFailure(True)
                ReDim SebLower(0 To afData.Length - 1)

            End If

            ' Returns SebLower, the third output of indStandardErrorBands.
            StandardErrorBandUpper = SebLower
        Catch Caught As Exception When FilterNativeException(IntPtr.Zero, OldName) = True
            LogError(Caught, Err.Number, Err.Description, Caught.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & OldName, False)
        End Try

    End Function

    ''' <summary>
    ''' This short form needs three series and reads high, low and close from SymbolData. Argument
    ''' order must match the explicit overload.
    ''' </summary>
    <CProperty("STO", "VTIndi80.CStochastics", "Indicator", "", "", "H,L,C",
    CProperty.enuLongsShorts.None), COTLanguageFunctions()> _
    Public Function Stochastics(ByVal nPeriodK As Integer, _
                                ByVal nPeriodKslow As Integer, _
                                ByVal nPeriodD As Integer) As Single()
        Dim OldName As String = String.Empty

        Try
            ' The arrays are passed as high, low, close, in the same order the explicit overload
            ' expects them.
            Stochastics = Stochastics(SymbolData.ArrHigh(), SymbolData.ArrLow(), SymbolData.ArrClose(), nPeriodK, nPeriodKslow, nPeriodD)
        Catch Caught As Exception When FilterNativeException(IntPtr.Zero, OldName) = True
            LogError(Caught, Err.Number, Err.Description, Caught.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & OldName, False)
        End Try

    End Function

    ''' <summary>
    ''' indStochastic computes two output arrays, afStoD and afStoK. This function returns the first
    ''' of them.
    ''' </summary>
    <COTLanguageFunctions(), CProperty("STO", "VTIndi80.CStochastics", "Indicator", "", "", "H,L,C",
CProperty.enuLongsShorts.None)> _
    Public Function Stochastics(ByVal afHigh() As Single, _
                                ByVal afLow() As Single, _
                                ByVal afClose() As Single, _
                                ByVal nPeriodK As Integer, _
                                ByVal nPeriodKslow As Integer, _
                                ByVal nPeriodD As Integer) As Single()
        Dim OldName As String = String.Empty

        Try
            Dim lOffset As Integer = 0
            ' lSize comes from afHigh only, so afLow and afClose are expected to be at least as
            ' long.
            Dim lSize As Integer = afHigh.Length
            Dim afStoD() As Single
            Dim afStoK() As Single

            If moIndicators.indStochastic(lOffset, lSize, _
                               afHigh, afLow, afClose, _
                               nPeriodK, nPeriodKslow, nPeriodD, _
                               afStoD, afStoK) = True Then

                ' Only afStoD is cleaned. afStoK is filled by the call but not used here.
                If CleanData(afStoD) = False Then
                    Call _SetVBAFailure(True)
                End If
            Else

                Call _SetVBAFailure(True)
                ReDim afStoD(0 To afHigh.Length - 1)

            End If

            ' The result is afStoD, the first output argument of indStochastic.
            Stochastics = afStoD
        Catch Caught As Exception When FilterNativeException(IntPtr.Zero, OldName) = True
            LogError(Caught, Err.Number, Err.Description, Caught.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & OldName, False)
        End Try

    End Function

    ''' <summary>
    ''' Shares the indStochastic call with Stochastics but returns the other output array.
    ''' </summary>
    <CProperty("STO_D", "VTIndi80.CStochastics", "Indicator", "", "", "H,L,C",
CProperty.enuLongsShorts.None), COTLanguageFunctions()> _
    Public Function StochasticDPerc(ByVal lPeriodK As Integer, _
                                    ByVal lPeriodKslow As Integer, _
                                    ByVal lPeriodD As Integer) As Single()
        Dim OldName As String = String.Empty

        Try
            ' Passes high, low and close from SymbolData in the same order as the Stochastics
            ' short form.
            StochasticDPerc = StochasticDPerc(SymbolData.ArrHigh(), SymbolData.ArrLow(), SymbolData.ArrClose(), lPeriodK, _
                                              lPeriodKslow, lPeriodD)
        Catch Caught As Exception When FilterNativeException(IntPtr.Zero, OldName) = True
            LogError(Caught, Err.Number, Err.Description, Caught.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & OldName, False)
        End Try

    End Function

    ''' <summary>
    ''' Identical inputs to Stochastics. Only the returned array differs: afStoK, the second output
    ''' argument.
    ''' </summary>
    <COTLanguageFunctions(), CProperty("STO_D", "VTIndi80.CStochastics", "Indicator", "", "", "H,L,C",
    CProperty.enuLongsShorts.None)> _
    Public Function StochasticDPerc(ByVal afHigh() As Single, _
                                    ByVal afLow() As Single, _
                                    ByVal afClose() As Single, _
                                    ByVal lPeriodK As Integer, _
                                    ByVal lPeriodKslow As Integer, _
                                    ByVal lPeriodD As Integer) As Single()
        Dim OldName As String = String.Empty

        Try
            Dim lOffset As Integer = 0
            Dim lSize As Integer = afHigh.Length

            Dim afStoD() As Single
            Dim afStoK() As Single

            If moIndicators.indStochastic(lOffset, lSize, _
                                afHigh, afLow, afClose, _
                                lPeriodK, lPeriodKslow, lPeriodD, _
                                afStoD, afStoK) = True Then

                ' CleanData and the fallback both work on afStoK, the array returned from this
                ' function.
                If CleanData(afStoK) = False Then
                    Call _SetVBAFailure(True)
                End If
            Else

                Call _SetVBAFailure(True)
                ReDim afStoK(0 To afHigh.Length - 1)

            End If

            ' Returns afStoK. Calling both Stochastics and StochasticDPerc runs indStochastic
            ' twice on the same inputs.
            StochasticDPerc = afStoK
        Catch Caught As Exception When FilterNativeException(IntPtr.Zero, OldName) = True
            LogError(Caught, Err.Number, Err.Description, Caught.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & OldName, False)
        End Try

    End Function

    ''' <summary>
    ''' Only the short form appears in this module. It reads closes and calls a two-argument
    ''' TimeSeriesForecast overload.
    ''' </summary>
    <CProperty("TSF", "VTIndi80.CTimeSeriesForecast", "Indicator", "", "", "C",
    CProperty.enuLongsShorts.None), COTLanguageFunctions()> _
    Public Function TimeSeriesForecast(ByVal nPeriods As Integer) As Single()
        Dim OldName As String = String.Empty

        Try
            ' Forwards SymbolData's closes and nPeriods. Any failure flagging happens inside the
            ' overload it calls.
            TimeSeriesForecast = TimeSeriesForecast(SymbolData.ArrClose(), nPeriods)
        Catch Caught As Exception When FilterNativeException(IntPtr.Zero, OldName) = True
            LogError(Caught, Err.Number, Err.Description, Caught.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & OldName, False)
        End Try

    End Function

End Module
