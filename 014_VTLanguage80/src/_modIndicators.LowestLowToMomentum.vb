Option Strict Off
Option Explicit On

Imports VTBase80
Imports Editor

''' <summary>
''' Wrapper functions to the Indicator Library
''' </summary>
Partial Public Module _modIndicators

    '''' <summary>
    '''' Calculates the Linear Regression Slope
    '''' </summary>
    '''' <param name="afData">Array of data values</param>
    '''' <param name="nPeriods">Number of periods to use</param>
    '''' <returns>Float Array</returns>
    <CProperty("LNREG_SLOPE", "VTIndi80.CLinearRegressionSlope", "Indicator", "", "", "C")> _
    <COTLanguageFunctions()> _
    Public Function LinearRegressionSlope(ByVal afData() As Single, ByVal nPeriods As Integer) As Single()
        ' Declared outside the Try so the When filter and the Catch block can both reach it.
        ' Starting it as String.Empty means the log text still builds if the filter leaves it
        ' unchanged.
        Dim strNativeStack As String = String.Empty

        Try
            Dim nNumBars As Integer
            ' Zero together with the full array length makes the indicator cover every bar, from
            ' the first element to the last.
            Dim nStartIdx As Integer = 0
            Dim afExtra() As Single
            Dim oRet() As Single

            ' This length is the only size check on the input. A Nothing array fails here, before
            ' the indicator is called. An empty array gives zero bars.
            nNumBars = afData.Length

            ' Whatever the call puts in afExtra is not returned to the script. Only oRet leaves
            ' this function.
            If moIndicators.indLinearRegressionSlope(nStartIdx, nNumBars, nPeriods, afData, oRet, afExtra) Then

                'Clean up the data
                If Not VTIndi80.CIndicatorLib.CleanData(oRet) Then _SetVBAFailure(True)
            Else
                'failure
                _SetVBAFailure(True)
                ' On failure the script still gets a series that lines up bar for bar with the
                ' input, filled with zeros. For example, 250 input bars give ReDim oRet(249),
                ' which is 250 zeros. An empty input gives ReDim oRet(-1), which is a zero-length
                ' array.
                ReDim oRet(afData.Length - 1)
            End If

            ' The result is assigned to the function name, not returned, so control goes past End
            ' Try. If the filter catches an exception, this line is never reached and the function
            ' returns Nothing, not a zero-filled array.
            LinearRegressionSlope = oRet

        Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, strNativeStack)
            ' Only exceptions the filter accepts are logged here. Any other exception goes on to
            ' the caller. GetExceptionPointers is called inside the When clause because exception
            ' pointers only have meaning while the exception is being dispatched, before the Catch
            ' body runs.
            VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & strNativeStack, False)
        End Try
    End Function

    '''' <summary>
    '''' Calculate the Linear Regression Slope Histogram
    '''' </summary>
    <CProperty("LNREG_HIST", "VTIndi80.CLinearRegressionSlopeHist", "Indicator", "", "", "C")> _
    <COTLanguageFunctions()> _
    Public Function LinearRegressionSlopeHistogram(ByVal nPeriods As Integer, ByVal nMAPeriods1 As Integer, ByVal nMAPeriods2 As Integer) As Single()
        Dim strNativeStack As String = String.Empty

        Try
            ' This overload only picks the default close series. The inner overload has its own
            ' Try, so an exception raised in the calculation is caught and logged there, and the
            ' result comes back as Nothing. This outer handler mainly sees exceptions raised while
            ' reading SymbolData, plus any exception the inner filter declined.
            Return LinearRegressionSlopeHistogram(SymbolData.ArrClose, nPeriods, nMAPeriods1, nMAPeriods2)
        Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, strNativeStack)
            VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & strNativeStack, False)
        End Try
    End Function

    '''' <summary>
    '''' Calculate the Linear Regression Slope Histogram
    '''' </summary>
    <CProperty("LNREG_HIST", "VTIndi80.CLinearRegressionSlopeHist", "Indicator", "", "", "C")> _
    <COTLanguageFunctions()> _
    Public Function LinearRegressionSlopeHistogram(ByVal afData() As Single, ByVal nPeriods As Integer, ByVal nMAPeriods1 As Integer, ByVal nMAPeriods2 As Integer) As Single()
        Dim strNativeStack As String = String.Empty

        Try
            Dim nNumBars As Integer
            Dim nStartIdx As Integer = 0
            Dim oRet() As Single

            nNumBars = afData.Length

            If moIndicators.indLinearRegressionSlopeHistogram(nStartIdx, nNumBars, afData, nPeriods, nMAPeriods1, nMAPeriods2, oRet) Then

                'Clean up the data
                If Not VTIndi80.CIndicatorLib.CleanData(oRet) Then _SetVBAFailure(True)
            Else
                'failure
                _SetVBAFailure(True)
                ReDim oRet(afData.Length - 1)
            End If

            LinearRegressionSlopeHistogram = oRet

        Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, strNativeStack)
            VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & strNativeStack, False)
        End Try
    End Function

    '''' <summary>
    '''' Calculates the lowest Low.  Look back 14 and you get the lowest low in 14 days
    '''' </summary>
    '''' <param name="nPeriods">number of periods to look back.  Use negative numbers to look forward</param>
    <CProperty("LLV", "VTIndi80.CLowestLow", "Indicator", "", "", "L")> _
    <COTLanguageFunctions()> _
    Public Function LowestLow(ByVal nPeriods As Integer) As Single()
    Dim strNativeStack As String = String.Empty

        Try
            ' The lowest low is taken over the low series, not the close. This matches the "L" in
            ' the attribute above.
            Return LowestLow(SymbolData.ArrLow, nPeriods)
        Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, strNativeStack)
            VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & strNativeStack, False)
        End Try
    End Function

    '''' <summary>
    '''' Calculates the lowest Low.  Look back 14 and you get the lowest low in 14 days
    '''' </summary>
    '''' <param name="afData">An array of Lows</param>
    '''' <param name="nPeriods">number of periods to look back.</param>
    <CProperty("LLV", "VTIndi80.CLowestLow", "Indicator", "", "", "L")> _
    <COTLanguageFunctions()> _
    Public Function LowestLow(ByVal afData() As Single, ByVal nPeriods As Integer) As Single()
        Dim strNativeStack As String = String.Empty

        Try
            Dim nNumBars As Integer
            Dim nStartIdx As Integer = 0
            Dim oRet() As Single

            nNumBars = afData.Length

            If moIndicators.indLowestLow(nStartIdx, nNumBars, afData, nPeriods, oRet) Then

                'Clean up the data
                If Not VTIndi80.CIndicatorLib.CleanData(oRet) Then _SetVBAFailure(True)
            Else
                'failure
                _SetVBAFailure(True)
                ReDim oRet(afData.Length - 1)
            End If

            LowestLow = oRet

        Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, strNativeStack)
            VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & strNativeStack, False)
        End Try
    End Function

    '''' <summary>
    '''' Calculates Moving Average Convergence/Divergence
    '''' </summary>
    '''' <param name="nPeriods1">Shorter periods, default is 12</param>
    '''' <param name="nPeriods2">Larger period, default is 26</param>
    <CProperty("MACD", "VTIndi80.CMACD", "Indicator", "", "", "C")> _
    <COTLanguageFunctions()> _
    Public Function MovingAverageConvergenceDivergence(ByVal nPeriods1 As Integer, ByVal nPeriods2 As Integer) As Single()
        Dim strNativeStack As String = String.Empty

        Try
            Return MovingAverageConvergenceDivergence(SymbolData.ArrClose, nPeriods1, nPeriods2)
        Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, strNativeStack)
            VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & strNativeStack, False)
        End Try
    End Function

    '''' <summary>
    '''' Calculates Moving Average Convergence/Divergence
    '''' </summary>
    '''' <param name="afData" >Array of Data</param>
    '''' <param name="nPeriods1">Shorter periods, default is 12</param>
    '''' <param name="nPeriods2">Larger period, default is 26</param>
    <CProperty("MACD", "VTIndi80.CMACD", "Indicator", "", "", "C")> _
    <COTLanguageFunctions()> _
    Public Function MovingAverageConvergenceDivergence(ByVal afData() As Single, ByVal nPeriods1 As Integer, ByVal nPeriods2 As Integer) As Single()
        Dim strNativeStack As String = String.Empty

        Try
            Dim nNumBars As Integer
            Dim nStartIdx As Integer = 0
            Dim oRet() As Single

            nNumBars = afData.Length

            If moIndicators.indMACD(nStartIdx, nNumBars, afData, nPeriods1, nPeriods2, oRet) Then

                'Clean up the data
                If Not VTIndi80.CIndicatorLib.CleanData(oRet) Then _SetVBAFailure(True)
            Else
                'failure
                _SetVBAFailure(True)
                ReDim oRet(afData.Length - 1)
            End If

            MovingAverageConvergenceDivergence = oRet

        Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, strNativeStack)
            VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & strNativeStack, False)
        End Try
    End Function

    '''' <summary>
    '''' Calculates the trigger line for the MACD indicator.  This is the moving average of the MACD
    '''' </summary>
    '''' <param name="nPeriods1">Shorter periods, default is 12</param>
    '''' <param name="nPeriods2">Larger period, default is 26</param>
    '''' <param name="nPeriods3">the periods to use for the moving average</param>
    <CProperty("MACD_Trigger", "", "Indicator", "12,26,9", "", "C")> _
    <COTLanguageFunctions()> _
    Public Function MovingAverageConvergenceDivergenceTrigger(ByVal nPeriods1 As Integer, ByVal nPeriods2 As Integer, ByVal nPeriods3 As Integer) As Single()
        Dim strNativeStack As String = String.Empty

        Try
            Return MovingAverageConvergenceDivergenceTrigger(SymbolData.ArrClose, nPeriods1, nPeriods2, nPeriods3)
        Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, strNativeStack)
            VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & strNativeStack, False)
        End Try
    End Function

    '''' <summary>
    '''' Calculates the trigger line for the MACD indicator.  This is the moving average of the MACD
    '''' </summary>
    '''' <param name="nPeriods1">Shorter periods, default is 12</param>
    '''' <param name="nPeriods2">Larger period, default is 26</param>
    '''' <param name="nPeriods3">the periods to use for the moving average</param>
    <CProperty("MACD_Trigger", "", "Indicator", "12,26,9", "", "C")> _
    <COTLanguageFunctions()> _
    Public Function MovingAverageConvergenceDivergenceTrigger(ByVal afData() As Single, ByVal nPeriods1 As Integer, ByVal nPeriods2 As Integer, ByVal nPeriods3 As Integer) As Single()
        Dim strNativeStack As String = String.Empty
        ' Declared outside the Try, unlike the other wrappers. Even so, nothing is returned after
        ' End Try, so a caught exception still yields Nothing.
        Dim afRet() As Single

        Try
            Dim nNumBars As Integer
            Dim nStartIdx As Integer = 0
            Dim afMACD() As Single

            nNumBars = afData.Length

            ' AndAlso makes sure the moving average runs only after the MACD call succeeds. The
            ' average is sized from afMACD.Length, not nNumBars, so it covers exactly what the
            ' MACD call produced. For example, with the default 12, 26 and 9, the MACD series is
            ' smoothed by a 9-period exponential average.
            If moIndicators.indMACD(nStartIdx, nNumBars, afData, nPeriods1, nPeriods2, afMACD) AndAlso _
               moIndicators.indExpMovAvg(0, afMACD.Length, afMACD, nPeriods3, afRet) Then

                'Clean up the data
                If Not VTIndi80.CIndicatorLib.CleanData(afRet) Then _SetVBAFailure(True)
                ' This function returns from inside the Try, unlike the wrappers that assign to
                ' the function name. Both forms return the same array on success.
                Return afRet
            Else
                'failure
                _SetVBAFailure(True)
                ' A failure in either step gives the same zero-filled result, sized from the input
                ' and not from afMACD. The script cannot tell which of the two calls failed.
                ReDim afRet(afData.Length - 1)
                Return afRet
            End If

        Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, strNativeStack)
            VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & strNativeStack, False)
        End Try
    End Function

    '''' <summary>
    '''' Counts the number of moving average crossovers for the input data.
    '''' </summary>
    '''' <param name="nPeriods">Number of periods for the moving average</param>
    '''' <param name="nLookBack">Number of periods in which to look for the moving average crossovers</param>
    <CProperty("MA_XOCOUNT", "", "Indicator", "14,100", "", "C")> _
    <COTLanguageFunctions()> _
    Public Function MACrossOverCount(ByVal nPeriods As Integer, ByVal nLookBack As Integer) As Single()
        Dim strNativeStack As String = String.Empty

        Try
            ' This forwards to MAXoverCount, not to a MACrossOverCount overload. MA_XOCOUNT is
            ' registered on all four of these functions, and they all compute the same result.
            Return MAXoverCount(SymbolData.ArrClose, nPeriods, nLookBack)
        Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, strNativeStack)
            VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & strNativeStack, False)
        End Try
    End Function

    '''' <summary>
    '''' Counts the number of moving average crossovers for the input data.
    '''' </summary>
    '''' <param name="afData">Array of Data</param>
    '''' <param name="nPeriods">Number of periods for the moving average</param>
    '''' <param name="nLookBack">Number of periods in which to look for the moving average crossovers</param>
    <CProperty("MA_XOCOUNT", "", "Indicator", "14,100", "", "C")> _
    <COTLanguageFunctions()> _
    Public Function MACrossOverCount(ByVal afData() As Single, ByVal nPeriods As Integer, ByVal nLookBack As Integer) As Single()
        Dim strNativeStack As String = String.Empty

        Try
            ' This is the same calculation as MAXoverCount on the same data. It adds one more Try
            ' around the call, so a filtered exception is logged by the inner function first.
            Return MAXoverCount(afData, nPeriods, nLookBack)
        Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, strNativeStack)
            VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & strNativeStack, False)
        End Try
    End Function

    '''' <summary>
    '''' Counts the number of moving average crossovers for the input data.
    '''' </summary>
    '''' <param name="nPeriods">Number of periods for the moving average</param>
    '''' <param name="nLookBack">Number of periods in which to look for the moving average crossovers</param>
    <CProperty("MA_XOCOUNT", "", "Indicator", "14,100", "", "C")> _
    <COTLanguageFunctions()> _
    Public Function MAXoverCount(ByVal nPeriods As Integer, ByVal nLookBack As Integer) As Single()
        Dim strNativeStack As String = String.Empty

        Try
            ' The default series is the close, matching the "C" in the attribute.
            Return MAXoverCount(SymbolData.ArrClose, nPeriods, nLookBack)
        Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, strNativeStack)
            VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & strNativeStack, False)
        End Try
    End Function

    '''' <summary>
    '''' Counts the number of moving average crossovers for the input data.
    '''' </summary>
    '''' <param name="afData">Array of Data</param>
    '''' <param name="nPeriods">Number of periods for the moving average</param>
    '''' <param name="nLookBack">Number of periods in which to look for the moving average crossovers</param>
    <CProperty("MA_XOCOUNT", "", "Indicator", "14,100", "", "C")> _
    <COTLanguageFunctions()> _
    Public Function MAXoverCount(ByVal afData() As Single, ByVal nPeriods As Integer, ByVal nLookBack As Integer) As Single()
        Dim strNativeStack As String = String.Empty

        Try
            Dim nNumBars As Integer
            Dim nStartIdx As Integer = 0
            Dim oRet() As Single

            nNumBars = afData.Length

            ' nLookBack is passed unchanged. Any check of it against nPeriods or the bar count
            ' happens inside the indicator call, not here.
            If moIndicators.indMACrossOverCount(nStartIdx, nNumBars, afData, nPeriods, nLookBack, oRet) Then

                'Clean up the data
                If Not VTIndi80.CIndicatorLib.CleanData(oRet) Then _SetVBAFailure(True)
            Else
                'failure
                _SetVBAFailure(True)
                ReDim oRet(afData.Length - 1)
            End If

            MAXoverCount = oRet

        Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, strNativeStack)
            VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & strNativeStack, False)
        End Try
    End Function

    '''' <summary>
    '''' Calculates the histogram line for the MACD indicator.  This is the subtraction
    '''' of MACD and the MACDTrigger
    '''' </summary>
    '''' <param name="nPeriods1">Shorter periods, default is 12</param>
    '''' <param name="nPeriods2">Larger period, default is 26</param>
    '''' <param name="nPeriods3">the periods to use for the moving average</param>
    <CProperty("MACD_HIST", "VTIndi80.CMACDHistogram", "Indicator", "", "", "C")> _
    <COTLanguageFunctions()> _
    Public Function MovingAverageConvergenceDivergenceHistogram(ByVal nPeriods1 As Integer, ByVal nPeriods2 As Integer, ByVal nPeriods3 As Integer) As Single()
        Dim strNativeStack As String = String.Empty

        Try
            Return MovingAverageConvergenceDivergenceHistogram(SymbolData.ArrClose, nPeriods1, nPeriods2, nPeriods3)
        Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, strNativeStack)
            VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & strNativeStack, False)
        End Try
    End Function

    '''' <summary>
    '''' Calculates the histogram line for the MACD indicator.  This is the subtraction
    '''' of MACD and the MACDTrigger
    '''' </summary>
    '''' <param name="afData">Array of Data</param>
    '''' <param name="nPeriods1">Shorter periods, default is 12</param>
    '''' <param name="nPeriods2">Larger period, default is 26</param>
    '''' <param name="nPeriods3">the periods to use for the moving average</param>
    <CProperty("MACD_HIST", "VTIndi80.CMACDHistogram", "Indicator", "", "", "C")> _
    <COTLanguageFunctions()> _
    Public Function MovingAverageConvergenceDivergenceHistogram(ByVal afData() As Single, ByVal nPeriods1 As Integer, ByVal nPeriods2 As Integer, ByVal nPeriods3 As Integer) As Single()
        Dim strNativeStack As String = String.Empty

        Try
            Dim nNumBars As Integer
            Dim nStartIdx As Integer = 0
            Dim oRet() As Single

            nNumBars = afData.Length

            ' A single library call produces the histogram. It is not built here from the MACD and
            ' trigger wrappers above, so changing those two does not change this result.
            If moIndicators.indMACDHistogram(nStartIdx, nNumBars, afData, nPeriods1, nPeriods2, nPeriods3, oRet) Then
                'Clean up the data
                If Not VTIndi80.CIndicatorLib.CleanData(oRet) Then _SetVBAFailure(True)
            Else
                'failure
                _SetVBAFailure(True)
                ReDim oRet(afData.Length - 1)
            End If

            MovingAverageConvergenceDivergenceHistogram = oRet

        Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, strNativeStack)
            VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & strNativeStack, False)
        End Try
    End Function


    '''' <summary>
    '''' High minus Low/Volume.
    '''' </summary>
    '''' <returns>Array of Data</returns>
    <CProperty("MAFI", "VTIndi80.CMarketFacilitationIndex", "Indicator", "", "", "H,L,V")> _
    <COTLanguageFunctions()> _
    Public Function MarketFacilitationIndex() As Single()
        Dim strNativeStack As String = String.Empty

        Try
            ' This passes three series in the order high, low, volume. The order must match the
            ' parameters of the overload below, since all three are the same type and a swap would
            ' not be caught by the compiler.
            Return MarketFacilitationIndex(SymbolData.ArrHigh, SymbolData.ArrLow, SymbolData.ArrVolume)
        Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, strNativeStack)
            VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & strNativeStack, False)
        End Try
    End Function

    '''' <summary>
    '''' High minus Low/Volume.
    '''' </summary>
    '''' <param name="afHigh">Array of High prices.</param>
    '''' <param name="afLow">Array of Low prices.</param>
    '''' <param name="afVolume">Array of Volume values.</param>
    '''' <returns>Array of Data</returns>
    <CProperty("MAFI", "VTIndi80.CMarketFacilitationIndex", "Indicator", "", "", "H,L,V")> _
    <COTLanguageFunctions()> _
    Public Function MarketFacilitationIndex(ByVal afHigh() As Single, ByVal afLow() As Single, ByVal afVolume() As Single) As Single()
        Dim strNativeStack As String = String.Empty

        Try
            Dim nNumBars As Integer
            Dim nStartIdx As Integer = 0
            Dim oRet() As Single

            ' The bar count comes from afHigh alone. afLow and afVolume are assumed to be at least
            ' as long. Their lengths are not compared here.
            nNumBars = afHigh.Length

            If moIndicators.indMarketFacilitationIndex(nStartIdx, nNumBars, afHigh, afLow, afVolume, oRet) Then

                'Clean up the data
                If Not VTIndi80.CIndicatorLib.CleanData(oRet) Then _SetVBAFailure(True)
            Else
                'failure
                _SetVBAFailure(True)
                ' The fallback is sized from afHigh as well, so on failure the result matches the
                ' high series even if the other arrays differ in length.
                ReDim oRet(afHigh.Length - 1)
            End If

            MarketFacilitationIndex = oRet

        Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, strNativeStack)
            VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & strNativeStack, False)
        End Try
    End Function

    '''' <summary>
    '''' Calculates Mass Index
    '''' </summary>
    '''' <param name="nPeriods1">period1</param>
    '''' <param name="nPeriods2">period2</param>
    '''' <returns>Array of Data</returns>
    <CProperty("MASSI", "VTIndi80.CMassIndex", "Indicator", "", "", "H,L")> _
    <COTLanguageFunctions()> _
    Public Function MassIndex(ByVal nPeriods1 As Integer, ByVal nPeriods2 As Integer) As Single()
        Dim strNativeStack As String = String.Empty

        Try
            Return MassIndex(SymbolData.ArrHigh, SymbolData.ArrLow, nPeriods1, nPeriods2)
        Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, strNativeStack)
            VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & strNativeStack, False)
        End Try
    End Function

    '''' <summary>
    '''' Calculates Mass Index
    '''' </summary>
    '''' <param name="afHigh">Array of High prices.</param>
    '''' <param name="afLow">Array of Low prices.</param>
    '''' <param name="nPeriods1">period1</param>
    '''' <param name="nPeriods2">period2</param>
    '''' <returns>Array of Data</returns>
    <CProperty("MASSI", "VTIndi80.CMassIndex", "Indicator", "", "", "H,L")> _
    <COTLanguageFunctions()> _
    Public Function MassIndex(ByVal afHigh() As Single, ByVal afLow() As Single, ByVal nPeriods1 As Integer, ByVal nPeriods2 As Integer) As Single()
        Dim strNativeStack As String = String.Empty

        Try
            Dim nNumBars As Integer
            Dim nStartIdx As Integer = 0
            Dim oRet() As Single

            ' As with the facilitation index, only afHigh sets the bar count. afLow must cover at
            ' least as many bars.
            nNumBars = afHigh.Length

            If moIndicators.indMassIndex(nStartIdx, nNumBars, afHigh, afLow, nPeriods1, nPeriods2, oRet) Then

                'Clean up the data
                If Not VTIndi80.CIndicatorLib.CleanData(oRet) Then _SetVBAFailure(True)
            Else
                'failure
                _SetVBAFailure(True)
                ' The zero-filled fallback follows afHigh's length, keeping the result aligned
                ' with the high series.
                ReDim oRet(afHigh.Length - 1)
            End If

            MassIndex = oRet

        Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, strNativeStack)
            VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & strNativeStack, False)
        End Try
    End Function

    '''' <summary>
    '''' Takes the arithmetic average of High and Low. MedianPrice = (High + Low)/2
    '''' </summary>
    '''' <returns>Array of Data</returns>
    <CProperty("MP", "VTIndi80.CMedianPrice", "Indicator", "", "", "H,L")> _
    <COTLanguageFunctions()> _
    Public Function MedianPrice() As Single()
        Dim strNativeStack As String = String.Empty

        Try
            ' High comes before low. Both are Single arrays, so swapping them compiles without
            ' error, and the median formula in the summary would give the same values either way.
            ' Other wrappers in this module do depend on this order.
            Return MedianPrice(SymbolData.ArrHigh, SymbolData.ArrLow)
        Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, strNativeStack)
            VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & strNativeStack, False)
        End Try
    End Function

    '''' <summary>
    '''' Takes the arithmetic average of High and Low. MedianPrice = (High + Low)/2
    '''' </summary>
    '''' <param name="afHigh">Array of High prices.</param>
    '''' <param name="afLow">Array of Low prices.</param>
    '''' <returns>Array of Data</returns>
    <CProperty("MP", "VTIndi80.CMedianPrice", "Indicator", "", "", "H,L")> _
    <COTLanguageFunctions()> _
    Public Function MedianPrice(ByVal afHigh() As Single, ByVal afLow() As Single) As Single()
        Dim strNativeStack As String = String.Empty

        Try
            Dim nNumBars As Integer
            Dim nStartIdx As Integer = 0
            Dim oRet() As Single

            ' The bar count is taken from afHigh only. afLow has to be at least this long for the
            ' calculation to cover every bar.
            nNumBars = afHigh.Length

            If moIndicators.indMedianPrice(nStartIdx, nNumBars, afHigh, afLow, oRet) Then

                'Clean up the data
                If Not VTIndi80.CIndicatorLib.CleanData(oRet) Then _SetVBAFailure(True)
            Else
                'failure
                _SetVBAFailure(True)
                ReDim oRet(afHigh.Length - 1)
            End If

            MedianPrice = oRet

        Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, strNativeStack)
            VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & strNativeStack, False)
        End Try
    End Function

    '''' <summary>
    '''' Calculates Momentum, a pure velocity component
    '''' </summary>
    '''' <param name="nPeriods">number of periods</param>
    '''' <returns>Array of Data</returns>
    <CProperty("MOM", "VTIndi80.CMomentum", "Indicator", "", "", "C")> _
    <COTLanguageFunctions()> _
    Public Function Momentum(ByVal nPeriods As Integer) As Single()
        Dim strNativeStack As String = String.Empty

        Try
            ' Momentum reads the close series by default, which matches the "C" in the attribute.
            Return Momentum(SymbolData.ArrClose, nPeriods)
        Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, strNativeStack)
            VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & strNativeStack, False)
        End Try
    End Function

    '''' <summary>
    '''' Calculates Momentum, a pure velocity component
    '''' </summary>
    '''' <param name="afClose">Array of Close</param>
    '''' <param name="nPeriods">number of periods</param>
    '''' <returns>Array of Data</returns>
    <CProperty("MOM", "VTIndi80.CMomentum", "Indicator", "", "", "C")> _
    <COTLanguageFunctions()> _
    Public Function Momentum(ByVal afClose() As Single, ByVal nPeriods As Integer) As Single()
        Dim strNativeStack As String = String.Empty

        Try
            Dim nNumBars As Integer
            Dim nStartIdx As Integer = 0
            Dim oRet() As Single

            ' The length comes from afClose, which is this overload's only data array. The
            ' fallback below uses the same length, so failure output has one zero per close.
            nNumBars = afClose.Length

            If moIndicators.indMomentum(nStartIdx, nNumBars, afClose, nPeriods, oRet) Then

                'Clean up the data
                If Not VTIndi80.CIndicatorLib.CleanData(oRet) Then _SetVBAFailure(True)
            Else
                'failure
                _SetVBAFailure(True)
                ReDim oRet(afClose.Length - 1)
            End If

            ' As in the other wrappers, a caught exception skips this assignment, and the function
            ' returns Nothing instead of an array.
            Momentum = oRet

        Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, strNativeStack)
            VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & strNativeStack, False)
        End Try
    End Function

End Module
