' Exposes volume, price and relative-strength indicator functions to scripts as members of the
' shared _modIndicators module. Most come in pairs: the overload without arrays reads the current
' symbol's series from SymbolData and forwards them to the overload that takes explicit arrays.
' That array overload passes symbol id 0 and the input length to the matching routine on
' moIndicators, then passes the result to CIndicatorLib.CleanData. Failures are reported through
' _SetVBAFailure and a zero-filled array of the input's length. Exceptions are logged only when
' FilterNativeException accepts them, and the trace text it fills is appended to the stack.
Option Strict Off
Option Explicit On

Imports VTBase80.modOTError

Partial Public Module _modIndicators

#Region "Volume Indicators"
    '*******************************************************************************
    ' NegativeVolumeIndex
    '*******************************************************************************
    <Editor.CProperty("NVI", "VTIndi80.CNegVolIndex", "Indicator", "", "", "C,V", Editor.CProperty.enuLongsShorts.ltBOTH)> _
    <Editor.COTLanguageFunctions()> _
    Public Function NegativeVolumeIndex(ByVal afClose() As Single, ByVal afVolume() As Single) As Single()
        ' sBtTrace is declared before the Try so that both the exception filter and the handler
        ' can use it. The filter receives it, and the handler appends it to the logged stack text.
        Dim sBtTrace As String = String.Empty
        ' afRes is declared outside the Try so the Return after the If can use it whichever branch
        ' ran. It is the output argument of the library call on success, and the zero array on
        ' failure.
        Dim afRes() As Single

        Try    
            ' nSymbolId is 0 in every wrapper in this module. nIdx2 carries the bar count that the
            ' library routine is asked to process.
            Dim nSymbolId, nIdx2 As Integer

            nSymbolId = 0
            ' Only afClose's length is read. The same value later sizes the fallback array.
            nIdx2 = afClose.Length

            ' The library routine fills afRes and reports success as a Boolean, so failure arrives
            ' here as False rather than as an exception.
            If moIndicators.indNegVolumeIndex(nSymbolId, nIdx2, afClose, afVolume, afRes) = True Then
                ' A False from CleanData raises the script failure flag, but afRes is still
                ' returned as it stands. It is not replaced with zeros.
                If VTIndi80.CIndicatorLib.CleanData(afRes) = False Then
                    _SetVBAFailure(True)
                End If
            Else
                ' On a failed computation the script run is flagged through _SetVBAFailure instead
                ' of being interrupted by an exception.
                _SetVBAFailure(True)
                ' New Single(n - 1) allocates n elements, each 0. For 250 closes the caller still
                ' gets 250 values, one per bar, so indexing by bar stays in range.
                afRes = New Single(afClose.Length - 1) {}
            End If

            ' Both branches reach this Return with an array whose length is taken from afClose on
            ' the failure path.
            Return afRes

        Catch oException As Exception When FilterNativeException(IntPtr.Zero, sBtTrace)
            ' This runs only when FilterNativeException returned True; any other exception
            ' propagates to the caller. After logging, control leaves the Try without a Return, so
            ' the function yields Nothing, the default for an array.
            LogError(oException, Err.Number, Err.Description, oException.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sBtTrace, False)
        End Try
    End Function

    '*******************************************************************************
    ' OnBalanceVolume
    '*******************************************************************************
    <Editor.COTLanguageFunctions()> _
    <Editor.CProperty("OBV", "VTIndi80.COnBalanceVolume", "Indicator", "", "", "C,V", Editor.CProperty.enuLongsShorts.ltBOTH)> _
    Public Function OnBalanceVolume() As Single()
        ' Declared before the Try for use by the filter and handler, as in every function here.
        Dim sBtTrace As String = String.Empty

        Try    
            ' Reads the current symbol's close and volume series and forwards them unchanged. The
            ' calculation, the CleanData step and the zero fallback all happen in the two-array
            ' overload.
            Return OnBalanceVolume(SymbolData.ArrClose, SymbolData.ArrVolume)

        Catch oException As Exception When FilterNativeException(IntPtr.Zero, sBtTrace)
            ' The two-array overload has its own filtered handler. This one mainly sees exceptions
            ' raised while reading SymbolData, plus any that the inner filter let pass.
            LogError(oException, Err.Number, Err.Description, oException.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sBtTrace, False)
        End Try
    End Function
    '*******************************************************************************
    ' OnBalanceVolume
    '*******************************************************************************
    <Editor.CProperty("OBV", "VTIndi80.COnBalanceVolume", "Indicator", "", "", "C,V", Editor.CProperty.enuLongsShorts.ltBOTH)> _
    <Editor.COTLanguageFunctions()> _
    Public Function OnBalanceVolume(ByVal afClose() As Single, ByVal afVolume() As Single) As Single()
        Dim sBtTrace As String = String.Empty
        ' afRes is the output slot for indOnBalanceVol and the value returned on the success path.
        Dim afRes() As Single

        Try    
            Dim nSymbolId, nIdx2 As Integer

            nSymbolId = 0
            ' The bar count comes from afClose alone. afVolume is handed over without its length
            ' being checked here.
            nIdx2 = afClose.Length

            ' Close comes before volume in this call, the same order used by the two volume-index
            ' wrappers.
            If moIndicators.indOnBalanceVol(nSymbolId, nIdx2, afClose, afVolume, afRes) = True Then
                ' A False from CleanData only sets the failure flag. The returned array is the one
                ' the routine produced.
                If VTIndi80.CIndicatorLib.CleanData(afRes) = False Then
                    _SetVBAFailure(True)
                End If
            Else
                _SetVBAFailure(True)
                ' This is the fallback for a failed routine: one zero per close. For example, 100
                ' closes give New Single(99), an array of 100 zeros.
                afRes = New Single(afClose.Length - 1) {}
            End If

            Return afRes

        Catch oException As Exception When FilterNativeException(IntPtr.Zero, sBtTrace)
            ' This is the same logging path as the other wrappers. If it runs, the function ends
            ' without a Return and yields Nothing.
            LogError(oException, Err.Number, Err.Description, oException.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sBtTrace, False)
        End Try
    End Function

    '*******************************************************************************
    ' ParabolicSAR
    '*******************************************************************************
    <Editor.COTLanguageFunctions()> _
    <Editor.CProperty("SAR", "VTIndi80.CParabolicSAR", "Indicator", "", "", "H,L,C", Editor.CProperty.enuLongsShorts.ltBOTH)> _
    Public Function ParabolicSAR(ByVal fSARStep As Single, ByVal fSARMax As Single) As Single()
        Dim sBtTrace As String = String.Empty

        Try    
            ' fSARStep and fSARMax pass through untouched, with the current symbol's high, low and
            ' close series, in that order.
            Return ParabolicSAR(SymbolData.ArrHigh, SymbolData.ArrLow, SymbolData.ArrClose, fSARStep, fSARMax)

        Catch oException As Exception When FilterNativeException(IntPtr.Zero, sBtTrace)
            ' This catches filtered exceptions raised before the five-argument overload takes
            ' over, such as while reading SymbolData.
            LogError(oException, Err.Number, Err.Description, oException.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sBtTrace, False)
        End Try
    End Function
    '*******************************************************************************
    ' ParabolicSAR
    '*******************************************************************************
    <Editor.CProperty("SAR", "VTIndi80.CParabolicSAR", "Indicator", "", "", "H,L,C", Editor.CProperty.enuLongsShorts.ltBOTH)> _
    <Editor.COTLanguageFunctions()> _
    Public Function ParabolicSAR(ByVal afHigh() As Single, ByVal afLow() As Single, _
                                 ByVal afClose() As Single, ByVal fSARStep As Single, ByVal fSARMax As Single) As Single()
        Dim sBtTrace As String = String.Empty
        ' afRes receives the SAR series from indParabolicSAR. It is also reassigned to the zero
        ' array on failure.
        Dim afRes() As Single

        Try    
            Dim nSymbolId, nIdx2 As Integer

            nSymbolId = 0
            ' The bar count, and later the fallback size, come from afHigh. afLow and afClose are
            ' passed with no length comparison.
            nIdx2 = afHigh.Length

            ' This wrapper applies no range check to fSARStep or fSARMax. Any values, including 0
            ' or a step above the max, go straight to the library routine.
            If moIndicators.indParabolicSAR(nSymbolId, nIdx2, afHigh, afLow, afClose, fSARStep, fSARMax, afRes) = True Then
                If VTIndi80.CIndicatorLib.CleanData(afRes) = False Then
                    ' The failure flag is raised, yet the array that CleanData received is still
                    ' returned.
                    _SetVBAFailure(True)
                End If
            Else
                _SetVBAFailure(True)
                ' The zero fallback has one element per high. For 60 highs this is New Single(59),
                ' 60 zeros.
                afRes = New Single(afHigh.Length - 1) {}
            End If

            Return afRes

        Catch oException As Exception When FilterNativeException(IntPtr.Zero, sBtTrace)
            ' A handled exception leaves the function without a Return, so the caller receives
            ' Nothing.
            LogError(oException, Err.Number, Err.Description, oException.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sBtTrace, False)
        End Try
    End Function

    '*******************************************************************************
    ' PercentageVolumeOscillator
    '*******************************************************************************
    <Editor.CProperty("PCTVOL", "VTIndi80.CPercVolOscillator", "Indicator", "", "", "V", Editor.CProperty.enuLongsShorts.ltBOTH)> _
    <Editor.COTLanguageFunctions()> _
    Public Function PercentageVolumeOscillator(ByVal nPeriods1 As Integer, ByVal nPeriods2 As Integer) As Single()
        Dim sBtTrace As String = String.Empty

        Try    
            ' Only the volume series is needed. nPeriods1 and nPeriods2 keep their order when
            ' forwarded.
            Return PercentageVolumeOscillator(SymbolData.ArrVolume, nPeriods1, nPeriods2)

        Catch oException As Exception When FilterNativeException(IntPtr.Zero, sBtTrace)
            ' This covers filtered exceptions raised while fetching SymbolData.ArrVolume or
            ' escaping the inner overload.
            LogError(oException, Err.Number, Err.Description, oException.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sBtTrace, False)
        End Try
    End Function
    '*******************************************************************************
    ' PercentageVolumeOscillator
    '*******************************************************************************
    <Editor.COTLanguageFunctions()> _
    <Editor.CProperty("PCTVOL", "VTIndi80.CPercVolOscillator", "Indicator", "", "", "V", Editor.CProperty.enuLongsShorts.ltBOTH)> _
    Public Function PercentageVolumeOscillator(ByVal afVolume() As Single, ByVal nPeriods1 As Integer, ByVal nPeriods2 As Integer) As Single()
        Dim sBtTrace As String = String.Empty
        ' This is the output slot for indPercentageVolumeOscillator and the function's result on
        ' every path that reaches Return.
        Dim afRes() As Single

        Try    
            Dim nSymbolId, nIdx2 As Integer

            nSymbolId = 0
            ' The volume array's length is the bar count. Volume is the only series this
            ' oscillator receives.
            nIdx2 = afVolume.Length

            ' This wrapper does not check that either period is positive or that the two differ.
            ' Both are passed in the caller's order.
            If moIndicators.indPercentageVolumeOscillator(nSymbolId, nIdx2, afVolume, nPeriods1, nPeriods2, afRes) = True Then
                If VTIndi80.CIndicatorLib.CleanData(afRes) = False Then
                    ' Cleaning failure does not discard the computed series. It only sets the
                    ' flag.
                    _SetVBAFailure(True)
                End If
            Else
                _SetVBAFailure(True)
                ' For 30 volume bars this yields New Single(29): 30 zeros, the same length a
                ' successful call would be expected to cover.
                afRes = New Single(afVolume.Length - 1) {}
            End If

            Return afRes

        Catch oException As Exception When FilterNativeException(IntPtr.Zero, sBtTrace)
            ' This is the same filtered logging. The array result is Nothing when this handler
            ' runs.
            LogError(oException, Err.Number, Err.Description, oException.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sBtTrace, False)
        End Try
    End Function

    '*******************************************************************************
    ' PositiveVolumeIndex
    '*******************************************************************************
    <Editor.CProperty("PVI", "VTIndi80.CPosVolIndex", "Indicator", "", "", "C,V", Editor.CProperty.enuLongsShorts.ltBOTH)> _
    <Editor.COTLanguageFunctions()> _
    Public Function PositiveVolumeIndex() As Single()
        Dim sBtTrace As String = String.Empty

        Try    
            ' This mirrors the OnBalanceVolume forwarding: current closes and volumes, no other
            ' arguments.
            Return PositiveVolumeIndex(SymbolData.ArrClose, SymbolData.ArrVolume)

        Catch oException As Exception When FilterNativeException(IntPtr.Zero, sBtTrace)
            ' This handler sees exceptions from reading SymbolData, or any that the two-array
            ' overload's filter did not accept.
            LogError(oException, Err.Number, Err.Description, oException.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sBtTrace, False)
        End Try
    End Function
    '*******************************************************************************
    ' PositiveVolumeIndex
    '*******************************************************************************
    <Editor.COTLanguageFunctions()> _
    <Editor.CProperty("PVI", "VTIndi80.CPosVolIndex", "Indicator", "", "", "C,V", Editor.CProperty.enuLongsShorts.ltBOTH)> _
    Public Function PositiveVolumeIndex(ByVal afClose() As Single, ByVal afVolume() As Single) As Single()
        Dim sBtTrace As String = String.Empty
        ' afRes is filled by indPosVolumeIndex or replaced with zeros when that call reports
        ' False.
        Dim afRes() As Single

        Try    
            Dim nSymbolId, nIdx2 As Integer

            nSymbolId = 0
            ' The bar count is taken from afClose. The volume array is expected to line up with it
            ' bar for bar.
            nIdx2 = afClose.Length

            ' This has the same argument shape as indNegVolumeIndex above: id, count, close,
            ' volume and output.
            If moIndicators.indPosVolumeIndex(nSymbolId, nIdx2, afClose, afVolume, afRes) = True Then
                If VTIndi80.CIndicatorLib.CleanData(afRes) = False Then
                    _SetVBAFailure(True)
                End If
            Else
                _SetVBAFailure(True)
                ' Failure yields one zero per close instead of Nothing, so scripts can still index
                ' the result by bar.
                afRes = New Single(afClose.Length - 1) {}
            End If

            Return afRes

        Catch oException As Exception When FilterNativeException(IntPtr.Zero, sBtTrace)
            ' When this runs the function returns Nothing, not the zero array, because the
            ' fallback is only built on the False path.
            LogError(oException, Err.Number, Err.Description, oException.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sBtTrace, False)
        End Try
    End Function

    '*******************************************************************************
    ' PriceOscillator
    '*******************************************************************************
    <Editor.CProperty("PRO", "VTIndi80.CPriceOscillator", "Indicator", "", "", "C", Editor.CProperty.enuLongsShorts.ltBOTH)> _
    <Editor.COTLanguageFunctions()> _
    Public Function PriceOscillator(ByVal nPeriods1 As Integer, ByVal nPeriods2 As Integer) As Single()
        Dim sBtTrace As String = String.Empty

        Try    
            ' The parameterless-series form always uses closes. A caller wanting another series
            ' must use the afData overload.
            Return PriceOscillator(SymbolData.ArrClose, nPeriods1, nPeriods2)

        Catch oException As Exception When FilterNativeException(IntPtr.Zero, sBtTrace)
            ' This catches filtered exceptions raised while reading SymbolData.ArrClose or
            ' escaping the inner overload.
            LogError(oException, Err.Number, Err.Description, oException.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sBtTrace, False)
        End Try
    End Function
    '*******************************************************************************
    ' PriceOscillator
    '*******************************************************************************
    <Editor.COTLanguageFunctions()> _
    <Editor.CProperty("PRO", "VTIndi80.CPriceOscillator", "Indicator", "", "", "C", Editor.CProperty.enuLongsShorts.ltBOTH)> _
    Public Function PriceOscillator(ByVal afData() As Single, ByVal nPeriods1 As Integer, ByVal nPeriods2 As Integer) As Single()
        Dim sBtTrace As String = String.Empty
        ' afRes is the output argument of indPriceOscillator and the value returned after the If.
        Dim afRes() As Single

        Try    
            Dim nSymbolId, nIdx2 As Integer

            nSymbolId = 0
            ' afData can be any series the script supplies, not only closes. Its length alone sets
            ' the bar count.
            nIdx2 = afData.Length

            ' nPeriods1 and nPeriods2 go through in the caller's order. The wrapper itself
            ' enforces no relation between them.
            If moIndicators.indPriceOscillator(nSymbolId, nIdx2, afData, nPeriods1, nPeriods2, afRes) = True Then
                If VTIndi80.CIndicatorLib.CleanData(afRes) = False Then
                    ' The flag records a CleanData failure while the produced array is still
                    ' returned.
                    _SetVBAFailure(True)
                End If
            Else
                _SetVBAFailure(True)
                ' Zero fallback sized from afData: 20 input values give New Single(19), 20 zeros.
                afRes = New Single(afData.Length - 1) {}
            End If

            Return afRes

        Catch oException As Exception When FilterNativeException(IntPtr.Zero, sBtTrace)
            ' This is the same filtered handler. Its path ends the function with Nothing.
            LogError(oException, Err.Number, Err.Description, oException.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sBtTrace, False)
        End Try
    End Function

    '*******************************************************************************
    ' PriceRateOfChange
    '*******************************************************************************
    <Editor.COTLanguageFunctions()> _
    <Editor.CProperty("ROC", "VTIndi80.CPriceRateChange", "Indicator", "", "", "C", Editor.CProperty.enuLongsShorts.ltBOTH)> _
    Public Function PriceRateOfChange(ByVal nPeriods As Integer) As Single()
        Dim sBtTrace As String = String.Empty

        Try    
            ' This forwards the current closes and nPeriods unchanged to the afData overload.
            Return PriceRateOfChange(SymbolData.ArrClose, nPeriods)

        Catch oException As Exception When FilterNativeException(IntPtr.Zero, sBtTrace)
            ' This sees filtered exceptions from this forwarding call, including any that the
            ' inner filter let pass.
            LogError(oException, Err.Number, Err.Description, oException.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sBtTrace, False)
        End Try
    End Function
    '*******************************************************************************
    ' PriceRateOfChange
    '*******************************************************************************
    <Editor.CProperty("ROC", "VTIndi80.CPriceRateChange", "Indicator", "", "", "C", Editor.CProperty.enuLongsShorts.ltBOTH)> _
    <Editor.COTLanguageFunctions()> _
    Public Function PriceRateOfChange(ByVal afData() As Single, ByVal nPeriods As Integer) As Single()
        Dim sBtTrace As String = String.Empty
        ' This is the output slot for indPriceRateOfChange, returned after either branch.
        Dim afRes() As Single

        Try    
            Dim nSymbolId, nIdx2 As Integer

            nSymbolId = 0
            ' The bar count is taken from afData.Length and also used for the fallback size.
            nIdx2 = afData.Length

            ' nPeriods is not validated here. A zero or negative value, or one larger than the
            ' series, is left to the library routine to handle.
            If moIndicators.indPriceRateOfChange(nSymbolId, nIdx2, afData, nPeriods, afRes) = True Then
                If VTIndi80.CIndicatorLib.CleanData(afRes) = False Then
                    ' A CleanData failure is flagged but does not change which array is returned.
                    _SetVBAFailure(True)
                End If
            Else
                _SetVBAFailure(True)
                ' For 10 values this allocates New Single(9), 10 zeros, so the result length still
                ' equals the input length.
                afRes = New Single(afData.Length - 1) {}
            End If

            Return afRes

        Catch oException As Exception When FilterNativeException(IntPtr.Zero, sBtTrace)
            ' As in the other wrappers, a handled exception results in Nothing.
            LogError(oException, Err.Number, Err.Description, oException.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sBtTrace, False)
        End Try
    End Function

    '*******************************************************************************
    ' RandomWalkHigh
    '*******************************************************************************
    <Editor.COTLanguageFunctions()> _
    <Editor.CProperty("RWI_HIGH", "VTIndi80.CRandomWalk", "Indicator", "", "", "H,L,C", Editor.CProperty.enuLongsShorts.ltLONGS)> _
    Public Function RandomWalkHigh(ByVal nLBMin As Integer, ByVal nLBMax As Integer) As Single()
        Dim sBtTrace As String = String.Empty

        Try    
            ' This forwards the current high, low and close with the minimum and maximum lookback,
            ' in that order.
            Return RandomWalkHigh(SymbolData.ArrHigh, SymbolData.ArrLow, SymbolData.ArrClose, nLBMin, nLBMax)

        Catch oException As Exception When FilterNativeException(IntPtr.Zero, sBtTrace)
            ' This catches filtered exceptions raised while gathering the three SymbolData series.
            LogError(oException, Err.Number, Err.Description, oException.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sBtTrace, False)
        End Try
    End Function
    '*******************************************************************************
    ' RandomWalkHigh
    '*******************************************************************************
    <Editor.COTLanguageFunctions()> _
    <Editor.CProperty("RWI_HIGH", "VTIndi80.CRandomWalk", "Indicator", "", "", "H,L,C", Editor.CProperty.enuLongsShorts.ltLONGS)> _
    Public Function RandomWalkHigh(ByVal afHigh() As Single, ByVal afLow() As Single, ByVal afClose() As Single, ByVal nLBMin As Integer, ByVal nLBMax As Integer) As Single()
        Dim sBtTrace As String = String.Empty
        ' Only the high-side series is returned, so it is declared outside the Try where the
        ' Return can reach it.
        Dim afResHigh() As Single

        Try    
            Dim nSymbolId, nIdx2 As Integer
            ' afResLow and afADR exist only to receive the routine's other two outputs. They are
            ' dropped when the function returns.
            Dim afResLow() As Single
            Dim afADR() As Single

            nSymbolId = 0
            ' The bar count and the fallback length both come from afHigh.
            nIdx2 = afHigh.Length

            ' A single indRandomWalk call fills all three outputs. nLBMin and nLBMax are passed
            ' without any check that the minimum is below the maximum.
            If moIndicators.indRandomWalk(nSymbolId, nIdx2, afHigh, afLow, afClose, nLBMin, nLBMax, afResHigh, afResLow, afADR) = True Then
                ' Only afResHigh is passed to CleanData, because it is the only output this
                ' function hands back.
                If VTIndi80.CIndicatorLib.CleanData(afResHigh) = False Then
                    _SetVBAFailure(True)
                End If
            Else
                _SetVBAFailure(True)
                ' On failure the high-side result becomes one zero per high bar, for example 50
                ' zeros for 50 bars.
                afResHigh = New Single(afHigh.Length - 1) {}
            End If

            Return afResHigh

        Catch oException As Exception When FilterNativeException(IntPtr.Zero, sBtTrace)
            ' If this handler runs, the function yields Nothing rather than a high-side series.
            LogError(oException, Err.Number, Err.Description, oException.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sBtTrace, False)
        End Try
    End Function

    '*******************************************************************************
    ' RandomWalkLow
    '*******************************************************************************
    <Editor.CProperty("RWI_LOW", "VTIndi80.CRandomWalk", "Indicator", "", "", "H,L,C", Editor.CProperty.enuLongsShorts.ltSHORTS)> _
    <Editor.COTLanguageFunctions()> _
    Public Function RandomWalkLow(ByVal nLBMin As Integer, ByVal nLBMax As Integer) As Single()
        Dim sBtTrace As String = String.Empty

        Try    
            ' This mirrors RandomWalkHigh's forwarding, with the same series and lookback order.
            Return RandomWalkLow(SymbolData.ArrHigh, SymbolData.ArrLow, SymbolData.ArrClose, nLBMin, nLBMax)

        Catch oException As Exception When FilterNativeException(IntPtr.Zero, sBtTrace)
            ' This sees filtered exceptions raised while reading SymbolData or escaping the
            ' five-argument overload.
            LogError(oException, Err.Number, Err.Description, oException.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sBtTrace, False)
        End Try
    End Function
    '*******************************************************************************
    ' RandomWalkLow
    '*******************************************************************************
    <Editor.COTLanguageFunctions()> _
    <Editor.CProperty("RWI_LOW", "VTIndi80.CRandomWalk", "Indicator", "", "", "H,L,C", Editor.CProperty.enuLongsShorts.ltSHORTS)> _
    Public Function RandomWalkLow(ByVal afHigh() As Single, ByVal afLow() As Single, ByVal afClose() As Single, ByVal nLBMin As Integer, ByVal nLBMax As Integer) As Single()
        Dim sBtTrace As String = String.Empty
        ' The low-side series is this function's result, declared outside the Try for the final
        ' Return.
        Dim afResLow() As Single

        Try    
            Dim nSymbolId, nIdx2 As Integer
            ' afResHigh and afAVR receive outputs that this function discards. Calling both
            ' RandomWalkHigh and RandomWalkLow on the same data runs indRandomWalk twice.
            Dim afResHigh() As Single
            Dim afAVR() As Single

            nSymbolId = 0
            nIdx2 = afHigh.Length

            ' This is the same call as in RandomWalkHigh. The low-side output is taken from the
            ' second-to-last argument.
            If moIndicators.indRandomWalk(nSymbolId, nIdx2, afHigh, afLow, afClose, nLBMin, nLBMax, afResHigh, afResLow, afAVR) = True Then
                ' Only afResLow is cleaned here. The two unused outputs are left as returned.
                If VTIndi80.CIndicatorLib.CleanData(afResLow) = False Then
                    _SetVBAFailure(True)
                End If
            Else
                _SetVBAFailure(True)
                ' The fallback length comes from afHigh even though the low-side series is being
                ' returned.
                afResLow = New Single(afHigh.Length - 1) {}
            End If

            Return afResLow

        Catch oException As Exception When FilterNativeException(IntPtr.Zero, sBtTrace)
            ' Handled exceptions end the function with Nothing.
            LogError(oException, Err.Number, Err.Description, oException.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sBtTrace, False)
        End Try
    End Function

    '*******************************************************************************
    ' RelativeStrength
    '*******************************************************************************
    <Editor.COTLanguageFunctions()> _
    <Editor.CProperty("RS", "VTIndi80.CRelativeStrength", "Indicator", "", "", "", Editor.CProperty.enuLongsShorts.ltBOTH)> _
    Public Function RelativeStrength(ByVal nPeriods As Integer, ByVal sRefSymbol As String) As Single()
        Dim sBtTrace As String = String.Empty

        Try    
            ' This overload always uses the enuUnitPrice unit (the ratio of the closes). Scripts that need another unit must
            ' call the overload that takes nUnit.
            Return RelativeStrength(SymbolData.ArrClose, nPeriods, sRefSymbol)

        Catch oException As Exception When FilterNativeException(IntPtr.Zero, sBtTrace)
            ' This covers filtered exceptions raised while reading SymbolData.ArrClose or passing
            ' through the three-argument overload.
            LogError(oException, Err.Number, Err.Description, oException.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sBtTrace, False)
        End Try
    End Function
    '*******************************************************************************
    ' RelativeStrength
    '*******************************************************************************
    <Editor.COTLanguageFunctions()> _
    <Editor.CProperty("RS", "VTIndi80.CRelativeStrength", "Indicator", "", "", "", Editor.CProperty.enuLongsShorts.ltBOTH)> _
    Public Function RelativeStrength(ByVal afData() As Single, ByVal nPeriods As Integer, ByVal sRefSymbol As String) As Single()
        Dim sBtTrace As String = String.Empty
        ' afRes receives the relative-strength series, or zeros when the library call fails.
        Dim afRes() As Single

        Try    
            Dim nSymbolId, nIdx2 As Integer

            nSymbolId = 0
            ' Only afData's length sets the bar count. The reference symbol's close series is not
            ' length-checked here.
            nIdx2 = afData.Length

            ' GetClose(sRefSymbol) supplies the comparison series, and the unit is fixed to
            ' enuUnitPrice. Any failure it causes surfaces through this handler or the caller's.
            If moIndicators.indRelativeStrength(nSymbolId, nIdx2, nPeriods, VTBase80.enuUnitType.enuUnitPrice, afData, GetClose(sRefSymbol), afRes) = True Then
                If VTIndi80.CIndicatorLib.CleanData(afRes) = False Then
                    ' The flag is raised while the produced array is still returned.
                    _SetVBAFailure(True)
                End If
            Else
                _SetVBAFailure(True)
                ' The zero fallback matches afData's length, not the reference series' length.
                afRes = New Single(afData.Length - 1) {}
            End If

            Return afRes

        Catch oException As Exception When FilterNativeException(IntPtr.Zero, sBtTrace)
            ' If this handler runs, the function returns Nothing.
            LogError(oException, Err.Number, Err.Description, oException.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sBtTrace, False)
        End Try
    End Function

    '*******************************************************************************
    ' RelativeStrength
    '*******************************************************************************
    <Editor.CProperty("RS", "VTIndi80.CRelativeStrength", "Indicator", """$SPX""", "", "", Editor.CProperty.enuLongsShorts.ltBOTH)> _
    <Editor.COTLanguageFunctions()> _
    Public Function RelativeStrength(ByVal nPeriods As Integer, ByVal sRefSymbol As String, ByVal nUnit As VTBase80.enuUnitType) As Single()
        Dim sBtTrace As String = String.Empty

        Try    
            ' This forwards the current closes with the caller's nUnit, so the unit is not forced
            ' to price as it is in the three-argument form.
            Return RelativeStrength(SymbolData.ArrClose, nPeriods, sRefSymbol, nUnit)

        Catch oException As Exception When FilterNativeException(IntPtr.Zero, sBtTrace)
            ' This catches filtered exceptions raised while reading SymbolData or escaping the
            ' four-argument overload.
            LogError(oException, Err.Number, Err.Description, oException.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sBtTrace, False)
        End Try
    End Function
    '*******************************************************************************
    ' RelativeStrength
    '*******************************************************************************
    <Editor.COTLanguageFunctions()> _
    <Editor.CProperty("RS", "VTIndi80.CRelativeStrength", "Indicator", """$SPX""", "", "", Editor.CProperty.enuLongsShorts.ltBOTH)> _
    Public Function RelativeStrength(ByVal afData() As Single, ByVal nPeriods As Integer, ByVal sRefSymbol As String, ByVal nUnit As VTBase80.enuUnitType) As Single()
        Dim sBtTrace As String = String.Empty
        ' This is the output slot for the unit-aware call and the array returned after the If.
        Dim afRes() As Single

        Try    
            Dim nSymbolId, nIdx2 As Integer

            nSymbolId = 0
            ' As in the other overloads, the bar count comes from afData and the fallback is sized
            ' the same way.
            nIdx2 = afData.Length

            ' Same call as the three-argument form, but using the caller's nUnit instead of
            ' enuUnitPrice.
            If moIndicators.indRelativeStrength(nSymbolId, nIdx2, nPeriods, nUnit, afData, GetClose(sRefSymbol), afRes) = True Then
                If VTIndi80.CIndicatorLib.CleanData(afRes) = False Then
                    ' A CleanData failure only sets the flag and keeps the computed array.
                    _SetVBAFailure(True)
                End If
            Else
                _SetVBAFailure(True)
                ' For 40 input values this allocates New Single(39), 40 zeros, whatever nUnit was
                ' requested.
                afRes = New Single(afData.Length - 1) {}
            End If

            Return afRes

        Catch oException As Exception When FilterNativeException(IntPtr.Zero, sBtTrace)
            ' This is the same filtered logging. Its path ends the function with Nothing.
            LogError(oException, Err.Number, Err.Description, oException.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sBtTrace, False)
        End Try
    End Function

    '*******************************************************************************
    ' RelativeStrengthIndex
    '*******************************************************************************
    <Editor.COTLanguageFunctions()> _
    <Editor.CProperty("RSI", "VTIndi80.CRelStrengthIndex", "Indicator", "", "", "C", Editor.CProperty.enuLongsShorts.ltBOTH)> _
    Public Function RelativeStrengthIndex(ByVal nPeriods As Integer) As Single()
        Dim sBtTrace As String = String.Empty

        Try    
            ' This forwards the current symbol's closes and nPeriods to the array overload, which
            ' does the computation and failure handling.
            Return RelativeStrengthIndex(SymbolData.ArrClose, nPeriods)

        Catch oException As Exception When FilterNativeException(IntPtr.Zero, sBtTrace)
            ' Exceptions reaching this handler pass the same filter. After logging, the function
            ' yields Nothing.
            LogError(oException, Err.Number, Err.Description, oException.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sBtTrace, False)
        End Try
    End Function
#End Region

End Module
