#If TRIAL_VERSION Then
Imports VTPlatform80
#End If

Imports VTIndi80
Imports VTUtils80
Imports VTData80
Imports VTBase80
Imports System.Collections.Generic
Imports System.Drawing

Imports Editor
Imports Editor.CProperty
Imports VTLanguage80._modMain
Imports VTLanguage80._modMain.enuCOTType

Partial Public Module _modIndicators


#Region "GapCounterDown functions"

#End Region

#Region "GapCounterUp functions"


#End Region

#Region "HighestHigh functions"

#End Region

#Region "Inertia functions"

#End Region

#Region "KeltnerChannelLower functions"

#End Region

#Region "KeltnerChannelUpper functions"

#End Region

#Region "KlingerOscillator functions"


#End Region

#Region "KlingerOscillatorTrigger functions"

#End Region

#Region "LinearRegressionCurve functions"

#End Region

#Region "LinearRegressionLine functions"

#End Region

#Region "LinearRegressionSlope functions"

#End Region


#Region "Generated indicator functions"



    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Calculate "GAP_DOWN" (VTIndi80.CGapCounter) on current symbol (gsActiveSymbol)
    ''' </summary>
    ''' <param name="nPeriods"></param>
    ''' <param name="fValue"></param>
    ''' <param name="enuUnits"></param>
    ''' <param name="nATRPeriods"></param>
    ''' <returns>An array with output values</returns>
    ''' -----------------------------------------------------------------------------
    <CProperty("GAP_DOWN", "", "Indicator", "50,2,3,14", "", "O,H,L,C", enuLongsShorts.Shorts)> _
    <COTLanguageFunctions()> _
    Public Function GapCounterDown(ByVal nPeriods As Integer, _
                                   ByVal fValue As Single, _
                                   ByVal enuUnits As VTBase80.enuPriceUnit, _
                                   ByVal nATRPeriods As Integer) As Single()
        ' The exception filter fills this with the native stack text. It stays empty when no
        ' exception reaches the filter.
        Dim strStackTrace As String = String.Empty

        Try
            ' Reads the open, high, low and close series of the active symbol and hands them to
            ' the array overload. That overload carries the same CProperty name, so the script
            ' name GAP_DOWN covers both forms. The "O,H,L,C" list in the attribute matches the
            ' four series passed here.
            GapCounterDown = GapCounterDown(SymbolData.ArrOpen, SymbolData.ArrHigh, SymbolData.ArrLow, SymbolData.ArrClose, nPeriods, fValue, enuUnits, nATRPeriods)

        Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, strStackTrace)
            ' This runs only when FilterNativeException returns True. A VB exception filter runs
            ' before the stack unwinds, which is why Marshal.GetExceptionPointers still refers to
            ' this exception. The function result is then left as Nothing, so callers must handle
            ' a Nothing array as well as a zero-filled one.
            Call LogError(ex, Err.Number, Err.Description, ex.StackTrace + ControlChars.CrLf + ControlChars.CrLf + "NATIVE EXCEPTION INFO/STACK:" + ControlChars.CrLf + strStackTrace, False)
        End Try

    End Function


    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Calculate "GAP_DOWN" (VTIndi80.CGapCounter)
    ''' </summary>
    ''' <param name="afOpen"></param>
    ''' <param name="afHigh"></param>
    ''' <param name="afLow"></param>
    ''' <param name="afClose"></param>
    ''' <param name="nPeriods"></param>
    ''' <param name="fValue"></param>
    ''' <param name="enuUnits"></param>
    ''' <param name="nATRPeriods"></param>
    ''' <returns>An array with output values</returns>
    ''' -----------------------------------------------------------------------------
    <CProperty("GAP_DOWN", "", "Indicator", "50,2,3,14", "", "O,H,L,C", enuLongsShorts.Shorts)> _
    <COTLanguageFunctions()> _
    Public Function GapCounterDown(ByVal afOpen() As Single, _
                                   ByVal afHigh() As Single, _
                                   ByVal afLow() As Single, _
                                   ByVal afClose() As Single, _
                                   ByVal nPeriods As Integer, _
                                   ByVal fValue As Single, _
                                   ByVal enuUnits As VTBase80.enuPriceUnit, _
                                   ByVal nATRPeriods As Integer) As Single()
        Dim strStackTrace As String = String.Empty

        Try
            Dim nStart As Integer
            Dim nEnd As Integer
            Dim bCumulative As Boolean
            Dim bReversal As Boolean
            Dim arrOutput() As Single = Nothing

            ' If bars have not been Sorted ascending or
            ' bars are realtime and there is already a partial bar then
            ' Do the calculation for all bars
            ' If realtime, then all bars should be calculated - otherwise
            ' the Sorting order would have to be checked and some bars
            ' calculated and others not based on that.
            nStart = 0
            ' The end passed is the element count (Length), not the last index. The whole range
            ' and the fallback length come from afOpen only; the lengths of the other three arrays
            ' are not checked here.
            nEnd = afOpen.Length
            ' These two flags are all that set this function apart from GapCounterUp. That
            ' function calls indGapCounter with the same inputs and both flags inverted.
            bReversal = False
            bCumulative = True
            ' A False return means there is no usable output. A True return still passes through
            ' CleanData below.
            If moIndicators.indGapCounter(nStart, nEnd, afOpen, afHigh, afLow, afClose, nPeriods, fValue, enuUnits, nATRPeriods, bReversal, bCumulative, arrOutput) Then
                ' If CleanData returns False, only the failure flag is raised. The cleaned array
                ' is still returned, so a script can get values and a failure flag together.
                If Not CIndicatorLib.CleanData(arrOutput) Then Call _SetVBAFailure(True)
            Else
                ' Raising the failure flag is the only signal to the script that the calculation
                ' failed. No exception is thrown and nothing is logged on this path.
                Call _SetVBAFailure(True)
                ' Returns a zero-filled array of the input length so that callers indexing by bar
                ' stay in range. For 250 bars, ReDim arrOutput(249) gives 250 zeros. With empty
                ' input, ReDim to -1 yields an empty array. ReDim without Preserve also discards
                ' anything the indicator call wrote before returning False.
                ReDim arrOutput(afOpen.Length - 1)
            End If

            ' Reached on both the success and the failure path. The result is never Nothing here
            ' unless an exception skipped this line.
            GapCounterDown = arrOutput

        Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, strStackTrace)
            Call LogError(ex, Err.Number, Err.Description, ex.StackTrace + ControlChars.CrLf + ControlChars.CrLf + "NATIVE EXCEPTION INFO/STACK:" + ControlChars.CrLf + strStackTrace, False)
        End Try

    End Function

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Calculate "GAP_UP" (VTIndi80.CGapCounter) on current symbol (gsActiveSymbol)
    ''' </summary>
    ''' <param name="nPeriods"></param>
    ''' <param name="fValue"></param>
    ''' <param name="enuUnits"></param>
    ''' <param name="nATRPeriods"></param>
    ''' <returns>An array with output values</returns>
    ''' -----------------------------------------------------------------------------
    <CProperty("GAP_UP", "", "Indicator", "50,2,3,14", "", "O,H,L,C", enuLongsShorts.Shorts)> _
    <COTLanguageFunctions()> _
    Public Function GapCounterUp(ByVal nPeriods As Integer, _
                                 ByVal fValue As Single, _
                                 ByVal enuUnits As VTBase80.enuPriceUnit, _
                                 ByVal nATRPeriods As Integer) As Single()
        Dim strStackTrace As String = String.Empty

        Try
            ' Passes the active symbol's open, high, low and close series to the array overload
            ' registered as GAP_UP.
            GapCounterUp = GapCounterUp(SymbolData.ArrOpen, SymbolData.ArrHigh, SymbolData.ArrLow, SymbolData.ArrClose, nPeriods, fValue, enuUnits, nATRPeriods)

        Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, strStackTrace)
            ' Exceptions that the array overload's own filter lets through reach this filter as
            ' well. Both filters then run for the same exception.
            Call LogError(ex, Err.Number, Err.Description, ex.StackTrace + ControlChars.CrLf + ControlChars.CrLf + "NATIVE EXCEPTION INFO/STACK:" + ControlChars.CrLf + strStackTrace, False)
        End Try

    End Function


    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Calculate "GAP_UP" (VTIndi80.CGapCounter)
    ''' </summary>
    ''' <param name="afOpen"></param>
    ''' <param name="afHigh"></param>
    ''' <param name="afLow"></param>
    ''' <param name="afClose"></param>
    ''' <param name="nPeriods"></param>
    ''' <param name="fValue"></param>
    ''' <param name="enuUnits"></param>
    ''' <param name="nATRPeriods"></param>
    ''' <returns>An array with output values</returns>
    ''' -----------------------------------------------------------------------------
    <COTLanguageFunctions()> _
    <CProperty("GAP_UP", "", "Indicator", "50,2,3,14", "", "O,H,L,C", enuLongsShorts.Shorts)> _
    Public Function GapCounterUp(ByVal afOpen() As Single, _
                                 ByVal afHigh() As Single, _
                                 ByVal afLow() As Single, _
                                 ByVal afClose() As Single, _
                                 ByVal nPeriods As Integer, _
                                 ByVal fValue As Single, _
                                 ByVal enuUnits As VTBase80.enuPriceUnit, _
                                 ByVal nATRPeriods As Integer) As Single()
        Dim strStackTrace As String = String.Empty

        Try
            Dim nStart As Integer
            Dim nEnd As Integer
            Dim bCumulative As Boolean
            Dim bReversal As Boolean
            Dim arrOutput() As Single = Nothing

            ' If bars have not been Sorted ascending or
            ' bars are realtime and there is already a partial bar then
            ' Do the calculation for all bars
            ' If realtime, then all bars should be calculated - otherwise
            ' the Sorting order would have to be checked and some bars
            ' calculated and others not based on that.
            nStart = 0
            ' The call below passes 0 and afOpen.Length as literals. They equal nStart and nEnd,
            ' so editing only those two variables does not move the range used here.
            nEnd = afOpen.Length
            ' The reverse of GapCounterDown's pair (True/False here, False/True there). The two
            ' functions differ only by these flags, so keep them opposite if either function
            ' changes.
            bReversal = True
            bCumulative = False
            If moIndicators.indGapCounter(0, afOpen.Length, afOpen, afHigh, afLow, afClose, nPeriods, fValue, enuUnits, nATRPeriods, bReversal, bCumulative, arrOutput) Then
                ' As in GapCounterDown, a False from CleanData raises the failure flag but the
                ' cleaned array is still returned.
                If Not CIndicatorLib.CleanData(arrOutput) Then Call _SetVBAFailure(True)
            Else
                Call _SetVBAFailure(True)
                ' The fallback length follows afOpen, the same array that sets the range.
                ReDim arrOutput(afOpen.Length - 1)
            End If

            GapCounterUp = arrOutput

        Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, strStackTrace)
            Call LogError(ex, Err.Number, Err.Description, ex.StackTrace + ControlChars.CrLf + ControlChars.CrLf + "NATIVE EXCEPTION INFO/STACK:" + ControlChars.CrLf + strStackTrace, False)
        End Try

    End Function

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Calculate "HHV" (VTIndi80.CHighestHigh) on current symbol (gsActiveSymbol)
    ''' </summary>
    ''' <param name="nPeriods"></param>
    ''' <returns>An array with output values</returns>
    ''' -----------------------------------------------------------------------------
    <CProperty("HHV", "VTIndi80.CHighestHigh", "Indicator", "", "", "H", enuLongsShorts.Shorts)> _
    <COTLanguageFunctions()> _
    Public Function HighestHigh(ByVal nPeriods As Integer) As Single()
        Dim strStackTrace As String = String.Empty

        Try
            ' Only the high series of the active symbol is read, which matches the "H" input list
            ' in the attribute.
            HighestHigh = HighestHigh(SymbolData.ArrHigh, nPeriods)

        Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, strStackTrace)
            Call LogError(ex, Err.Number, Err.Description, ex.StackTrace + ControlChars.CrLf + ControlChars.CrLf + "NATIVE EXCEPTION INFO/STACK:" + ControlChars.CrLf + strStackTrace, False)
        End Try

    End Function


    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Calculate "HHV" (VTIndi80.CHighestHigh)
    ''' </summary>
    ''' <param name="afData"></param>
    ''' <param name="nPeriods"></param>
    ''' <returns>An array with output values</returns>
    ''' -----------------------------------------------------------------------------
    <CProperty("HHV", "VTIndi80.CHighestHigh", "Indicator", "", "", "H", enuLongsShorts.Shorts)> _
    <COTLanguageFunctions()> _
    Public Function HighestHigh(ByVal afData() As Single, ByVal nPeriods As Integer) As Single()
        Dim strStackTrace As String = String.Empty

        Try
            Dim nStart As Integer
            Dim nEnd As Integer
            Dim arrOutput() As Single = Nothing

            ' If bars have not been Sorted ascending or
            ' bars are realtime and there is already a partial bar then
            ' Do the calculation for all bars
            ' If realtime, then all bars should be calculated - otherwise
            ' the Sorting order would have to be checked and some bars
            ' calculated and others not based on that.
            nStart = 0
            ' The array overload takes any single series from a script, not only highs. The range
            ' and the fallback length both follow that one array.
            nEnd = afData.Length
            ' nPeriods is handed over unchecked. Any zero or negative value is left to
            ' indHighestHigh, and a False return from it lands in the zero-filled fallback.
            If moIndicators.indHighestHigh(nStart, nEnd, afData, nPeriods, arrOutput) Then
                If Not CIndicatorLib.CleanData(arrOutput) Then Call _SetVBAFailure(True)
            Else
                Call _SetVBAFailure(True)
                ' A zero-filled result is indistinguishable from real highs of zero unless the
                ' script checks the failure flag.
                ReDim arrOutput(afData.Length - 1)
            End If

            HighestHigh = arrOutput

        Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, strStackTrace)
            Call LogError(ex, Err.Number, Err.Description, ex.StackTrace + ControlChars.CrLf + ControlChars.CrLf + "NATIVE EXCEPTION INFO/STACK:" + ControlChars.CrLf + strStackTrace, False)
        End Try

    End Function

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Calculate "INERTIA" (VTIndi80.CInertia) on current symbol (gsActiveSymbol)
    ''' </summary>
    ''' <param name="nRVIPeriods"></param>
    ''' <param name="nStdDevs"></param>
    ''' <param name="nMovAvgPeriods"></param>
    ''' <returns>An array with output values</returns>
    ''' -----------------------------------------------------------------------------
    <COTLanguageFunctions()> _
    <CProperty("INERTIA", "VTIndi80.CInertia", "Indicator", "", "", "H,L", enuLongsShorts.Shorts)> _
    Public Function Inertia(ByVal nRVIPeriods As Integer, ByVal nStdDevs As Integer, ByVal nMovAvgPeriods As Integer) As Single()
        Dim strStackTrace As String = String.Empty

        Try
            ' Only highs and lows are read, which matches the "H,L" input list. The three integer
            ' settings pass through unchanged.
            Inertia = Inertia(SymbolData.ArrHigh, SymbolData.ArrLow, nRVIPeriods, nStdDevs, nMovAvgPeriods)

        Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, strStackTrace)
            Call LogError(ex, Err.Number, Err.Description, ex.StackTrace + ControlChars.CrLf + ControlChars.CrLf + "NATIVE EXCEPTION INFO/STACK:" + ControlChars.CrLf + strStackTrace, False)
        End Try

    End Function


    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Calculate "INERTIA" (VTIndi80.CInertia)
    ''' </summary>
    ''' <param name="afHigh"></param>
    ''' <param name="afLow"></param>
    ''' <param name="nRVIPeriods"></param>
    ''' <param name="nStdDevs"></param>
    ''' <param name="nMovAvgPeriods"></param>
    ''' <returns>An array with output values</returns>
    ''' -----------------------------------------------------------------------------
    <CProperty("INERTIA", "VTIndi80.CInertia", "Indicator", "", "", "H,L", enuLongsShorts.Shorts)> _
    <COTLanguageFunctions()> _
    Public Function Inertia(ByVal afHigh() As Single, _
                            ByVal afLow() As Single, _
                            ByVal nRVIPeriods As Integer, _
                            ByVal nStdDevs As Integer, _
                            ByVal nMovAvgPeriods As Integer) As Single()
        Dim strStackTrace As String = String.Empty

        Try
            Dim nStart As Integer
            Dim nEnd As Integer
            Dim arrOutput() As Single = Nothing

            ' If bars have not been Sorted ascending or
            ' bars are realtime and there is already a partial bar then
            ' Do the calculation for all bars
            ' If realtime, then all bars should be calculated - otherwise
            ' the Sorting order would have to be checked and some bars
            ' calculated and others not based on that.
            nStart = 0
            ' The range and the fallback length come from afHigh only; afLow's length is not
            ' compared with it here.
            nEnd = afHigh.Length
            ' nStdDevs is an Integer in this signature, so a script cannot pass a fractional
            ' number of standard deviations through this function.
            If moIndicators.indInertia(nStart, nEnd, afHigh, afLow, nRVIPeriods, nStdDevs, nMovAvgPeriods, arrOutput) Then
                If Not CIndicatorLib.CleanData(arrOutput) Then Call _SetVBAFailure(True)
            Else
                Call _SetVBAFailure(True)
                ' The fallback array has afHigh's length, the same length used for the range.
                ReDim arrOutput(afHigh.Length - 1)
            End If

            Inertia = arrOutput

        Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, strStackTrace)
            Call LogError(ex, Err.Number, Err.Description, ex.StackTrace + ControlChars.CrLf + ControlChars.CrLf + "NATIVE EXCEPTION INFO/STACK:" + ControlChars.CrLf + strStackTrace, False)
        End Try

    End Function

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Calculate "KLT_LOWER" (VTIndi80.CKeltnerChannel) on current symbol (gsActiveSymbol)
    ''' </summary>
    ''' <param name="nPeriods"></param>
    ''' <returns>An array with output values</returns>
    ''' -----------------------------------------------------------------------------
    <CProperty("KLT_LOWER", "VTIndi80.CKeltnerChannel", "Indicator", "", "", "H,L,C", enuLongsShorts.Longs)> _
    <COTLanguageFunctions()> _
    Public Function KeltnerChannelLower(ByVal nPeriods As Integer) As Single()
        Dim strStackTrace As String = String.Empty

        Try
            ' Reads high, low and close of the active symbol, the same three series
            ' KeltnerChannelUpper reads.
            KeltnerChannelLower = KeltnerChannelLower(SymbolData.ArrHigh, SymbolData.ArrLow, SymbolData.ArrClose, nPeriods)

        Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, strStackTrace)
            Call LogError(ex, Err.Number, Err.Description, ex.StackTrace + ControlChars.CrLf + ControlChars.CrLf + "NATIVE EXCEPTION INFO/STACK:" + ControlChars.CrLf + strStackTrace, False)
        End Try

    End Function


    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Calculate "KLT_LOWER" (VTIndi80.CKeltnerChannel)
    ''' </summary>
    ''' <param name="afHigh"></param>
    ''' <param name="afLow"></param>
    ''' <param name="afClose"></param>
    ''' <param name="nPeriods"></param>
    ''' <returns>An array with output values</returns>
    ''' -----------------------------------------------------------------------------
    <COTLanguageFunctions()> _
    <CProperty("KLT_LOWER", "VTIndi80.CKeltnerChannel", "Indicator", "", "", "H,L,C", enuLongsShorts.Longs)> _
    Public Function KeltnerChannelLower(ByVal afHigh() As Single, _
                                        ByVal afLow() As Single, _
                                        ByVal afClose() As Single, _
                                        ByVal nPeriods As Integer) As Single()
        Dim strStackTrace As String = String.Empty

        Try
            Dim nStart As Integer
            Dim nEnd As Integer
            Dim arrInTritCopy() As Single = Nothing
            Dim arrOutput() As Single = Nothing

            ' If bars have not been Sorted ascending or
            ' bars are realtime and there is already a partial bar then
            ' Do the calculation for all bars
            ' If realtime, then all bars should be calculated - otherwise
            ' the Sorting order would have to be checked and some bars
            ' calculated and others not based on that.
            nStart = 0
            nEnd = afHigh.Length
            ' One indKeltnerChannel call fills both bands. arrOutput is returned here as the lower
            ' band. arrInTritCopy, filled by the same call, is what KeltnerChannelUpper returns.
            If moIndicators.indKeltnerChannel(nStart, nEnd, afHigh, afLow, afClose, nPeriods, arrInTritCopy, arrOutput) Then
                ' Only arrOutput goes through CleanData. arrInTritCopy is left as produced and
                ' dropped when the function returns.
                If Not CIndicatorLib.CleanData(arrOutput) Then Call _SetVBAFailure(True)
            Else
                Call _SetVBAFailure(True)
                ' On failure only the returned array is resized; arrInTritCopy stays as the failed
                ' call left it and is not used.
                ReDim arrOutput(afHigh.Length - 1)
            End If

            KeltnerChannelLower = arrOutput

        Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, strStackTrace)
            Call LogError(ex, Err.Number, Err.Description, ex.StackTrace + ControlChars.CrLf + ControlChars.CrLf + "NATIVE EXCEPTION INFO/STACK:" + ControlChars.CrLf + strStackTrace, False)
        End Try

    End Function

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Calculate "KLT_UPPER" (VTIndi80.CKeltnerChannel) on current symbol (gsActiveSymbol)
    ''' </summary>
    ''' <param name="nPeriods"></param>
    ''' <returns>An array with output values</returns>
    ''' -----------------------------------------------------------------------------
    <COTLanguageFunctions()> _
    <CProperty("KLT_UPPER", "VTIndi80.CKeltnerChannel", "Indicator", "", "", "H,L,C", enuLongsShorts.None)> _
    Public Function KeltnerChannelUpper(ByVal nPeriods As Integer) As Single()
        Dim strStackTrace As String = String.Empty

        Try
            ' Calls the array overload with the same three series as KeltnerChannelLower, so a
            ' script reading both bands runs the channel calculation twice.
            KeltnerChannelUpper = KeltnerChannelUpper(SymbolData.ArrHigh, SymbolData.ArrLow, SymbolData.ArrClose, nPeriods)

        Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, strStackTrace)
            Call LogError(ex, Err.Number, Err.Description, ex.StackTrace + ControlChars.CrLf + ControlChars.CrLf + "NATIVE EXCEPTION INFO/STACK:" + ControlChars.CrLf + strStackTrace, False)
        End Try

    End Function


    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Calculate "KLT_UPPER" (VTIndi80.CKeltnerChannel)
    ''' </summary>
    ''' <param name="afHigh"></param>
    ''' <param name="afLow"></param>
    ''' <param name="afClose"></param>
    ''' <param name="nPeriods"></param>
    ''' <returns>An array with output values</returns>
    ''' -----------------------------------------------------------------------------
    <COTLanguageFunctions()> _
    <CProperty("KLT_UPPER", "VTIndi80.CKeltnerChannel", "Indicator", "", "", "H,L,C", enuLongsShorts.None)> _
    Public Function KeltnerChannelUpper(ByVal afHigh() As Single, _
                                        ByVal afLow() As Single, _
                                        ByVal afClose() As Single, _
                                        ByVal nPeriods As Integer) As Single()
        Dim strStackTrace As String = String.Empty

        Try
            Dim nStart As Integer
            Dim nEnd As Integer
            Dim arrInTritCopy() As Single = Nothing
            Dim arrOutput() As Single = Nothing

            ' If bars have not been Sorted ascending or
            ' bars are realtime and there is already a partial bar then
            ' Do the calculation for all bars
            ' If realtime, then all bars should be calculated - otherwise
            ' the Sorting order would have to be checked and some bars
            ' calculated and others not based on that.
            nStart = 0
            nEnd = afHigh.Length
            ' The same call as in KeltnerChannelLower. Here the second output array is the one
            ' kept, and arrOutput is computed but discarded.
            If moIndicators.indKeltnerChannel(nStart, nEnd, afHigh, afLow, afClose, nPeriods, arrInTritCopy, arrOutput) Then
                ' arrInTritCopy is cleaned instead of arrOutput because it is the array returned
                ' below. If the returned array changes, CleanData and the fallback must follow it.
                If Not CIndicatorLib.CleanData(arrInTritCopy) Then Call _SetVBAFailure(True)
            Else
                Call _SetVBAFailure(True)
                ' The fallback resizes arrInTritCopy, the array actually returned, to afHigh's
                ' length.
                ReDim arrInTritCopy(afHigh.Length - 1)
            End If

            KeltnerChannelUpper = arrInTritCopy

        Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, strStackTrace)
            Call LogError(ex, Err.Number, Err.Description, ex.StackTrace + ControlChars.CrLf + ControlChars.CrLf + "NATIVE EXCEPTION INFO/STACK:" + ControlChars.CrLf + strStackTrace, False)
        End Try

    End Function

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Calculate "KVO" (VTIndi80.CKlingerOscillator) on current symbol (gsActiveSymbol)
    ''' </summary>
    ''' <param name="nPeriods"></param>
    ''' <returns>An array with output values</returns>
    ''' -----------------------------------------------------------------------------
    <COTLanguageFunctions()> _
    <CProperty("KVO", "VTIndi80.CKlingerOscillator", "Indicator", "", "", "H,L,C,V", enuLongsShorts.Shorts)> _
    Public Function KlingerOscillator(ByVal nPeriods As Integer) As Single()
        Dim strStackTrace As String = String.Empty

        Try
            ' Reads high, low, close and volume of the active symbol, the four series in the
            ' "H,L,C,V" list.
            KlingerOscillator = KlingerOscillator(SymbolData.ArrHigh, SymbolData.ArrLow, SymbolData.ArrClose, SymbolData.ArrVolume, nPeriods)

        Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, strStackTrace)
            Call LogError(ex, Err.Number, Err.Description, ex.StackTrace + ControlChars.CrLf + ControlChars.CrLf + "NATIVE EXCEPTION INFO/STACK:" + ControlChars.CrLf + strStackTrace, False)
        End Try

    End Function


    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Calculate "KVO" (VTIndi80.CKlingerOscillator)
    ''' </summary>
    ''' <param name="afHigh"></param>
    ''' <param name="afLow"></param>
    ''' <param name="afClose"></param>
    ''' <param name="afVolume"></param>
    ''' <param name="nPeriods"></param>
    ''' <returns>An array with output values</returns>
    ''' -----------------------------------------------------------------------------
    <CProperty("KVO", "VTIndi80.CKlingerOscillator", "Indicator", "", "", "H,L,C,V", enuLongsShorts.Shorts)> _
    <COTLanguageFunctions()> _
    Public Function KlingerOscillator(ByVal afHigh() As Single, _
                                      ByVal afLow() As Single, _
                                      ByVal afClose() As Single, _
                                      ByVal afVolume() As Single, _
                                      ByVal nPeriods As Integer) As Single()
        Dim strStackTrace As String = String.Empty

        Try
            Dim nStart As Integer
            Dim nEnd As Integer
            Dim arrOutput() As Single = Nothing
            Dim arrTrigger() As Single = Nothing

            ' If bars have not been Sorted ascending or
            ' bars are realtime and there is already a partial bar then
            ' Do the calculation for all bars
            ' If realtime, then all bars should be calculated - otherwise
            ' the Sorting order would have to be checked and some bars
            ' calculated and others not based on that.
            nStart = 0
            ' Here nEnd is the last index (Length - 1). The other functions in this module pass
            ' the length itself. For 250 bars this passes 249, not 250.
            nEnd = afClose.Length - 1
            ' The argument order differs from the other indicator calls: nPeriods comes before the
            ' input arrays, and two output arrays follow them.
            If moIndicators.indKlingerOscillator(nStart, nEnd, nPeriods, afHigh, afLow, afClose, afVolume, arrOutput, arrTrigger) Then
                ' The oscillator line is cleaned and returned. arrTrigger, filled by the same
                ' call, is discarded here and returned instead by KlingerOscillatorTrigger.
                If Not CIndicatorLib.CleanData(arrOutput) Then Call _SetVBAFailure(True)
            Else
                Call _SetVBAFailure(True)
                ' The fallback length comes from afClose, the same array used for nEnd, so it is
                ' the full bar count and not nEnd.
                ReDim arrOutput(afClose.Length - 1)
            End If

            KlingerOscillator = arrOutput

        Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, strStackTrace)
            Call LogError(ex, Err.Number, Err.Description, ex.StackTrace + ControlChars.CrLf + ControlChars.CrLf + "NATIVE EXCEPTION INFO/STACK:" + ControlChars.CrLf + strStackTrace, False)
        End Try

    End Function

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Calculate "KVO_TRIGGER" (VTIndi80.CKlingerOscillator) on current symbol (gsActiveSymbol)
    ''' </summary>
    ''' <param name="nPeriods"></param>
    ''' <returns>An array with output values</returns>
    ''' -----------------------------------------------------------------------------
    <CProperty("KVO_TRIGGER", "VTIndi80.CKlingerOscillator", "Indicator", "", "", "H,L,C,V", enuLongsShorts.Longs Or enuLongsShorts.Shorts)> _
    <COTLanguageFunctions()> _
    Public Function KlingerOscillatorTrigger(ByVal nPeriods As Integer) As Single()
        Dim strStackTrace As String = String.Empty

        Try
            ' Uses the same four series as KlingerOscillator, so a script plotting both lines runs
            ' the calculation twice.
            KlingerOscillatorTrigger = KlingerOscillatorTrigger(SymbolData.ArrHigh, SymbolData.ArrLow, SymbolData.ArrClose, SymbolData.ArrVolume, nPeriods)

        Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, strStackTrace)
            Call LogError(ex, Err.Number, Err.Description, ex.StackTrace + ControlChars.CrLf + ControlChars.CrLf + "NATIVE EXCEPTION INFO/STACK:" + ControlChars.CrLf + strStackTrace, False)
        End Try

    End Function


    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Calculate "KVO_TRIGGER" (VTIndi80.CKlingerOscillator)
    ''' </summary>
    ''' <param name="afHigh"></param>
    ''' <param name="afLow"></param>
    ''' <param name="afClose"></param>
    ''' <param name="afVolume"></param>
    ''' <param name="nPeriods"></param>
    ''' <returns>An array with output values</returns>
    ''' -----------------------------------------------------------------------------
    <CProperty("KVO_TRIGGER", "VTIndi80.CKlingerOscillator", "Indicator", "", "", "H,L,C,V", enuLongsShorts.Longs Or enuLongsShorts.Shorts)> _
    <COTLanguageFunctions()> _
    Public Function KlingerOscillatorTrigger(ByVal afHigh() As Single, _
                                      ByVal afLow() As Single, _
                                      ByVal afClose() As Single, _
                                      ByVal afVolume() As Single, _
                                      ByVal nPeriods As Integer) As Single()
        Dim strStackTrace As String = String.Empty

        Try
            Dim nStart As Integer
            Dim nEnd As Integer
            Dim arrOutput() As Single = Nothing
            Dim arrTrigger() As Single = Nothing

            ' If bars have not been Sorted ascending or
            ' bars are realtime and there is already a partial bar then
            ' Do the calculation for all bars
            ' If realtime, then all bars should be calculated - otherwise
            ' the Sorting order would have to be checked and some bars
            ' calculated and others not based on that.
            nStart = 0
            ' The last index again, matching KlingerOscillator so that both lines cover the same
            ' bars.
            nEnd = afClose.Length - 1
            ' The same call as in KlingerOscillator; only the output array kept afterwards
            ' differs.
            If moIndicators.indKlingerOscillator(nStart, nEnd, nPeriods, afHigh, afLow, afClose, afVolume, arrOutput, arrTrigger) Then
                ' arrTrigger is cleaned because it is the array returned. arrOutput is computed
                ' and dropped.
                If Not CIndicatorLib.CleanData(arrTrigger) Then Call _SetVBAFailure(True)
            Else
                Call _SetVBAFailure(True)
                ' The fallback resizes arrTrigger, the returned array, to the full bar count from
                ' afClose.
                ReDim arrTrigger(afClose.Length - 1)
            End If

            KlingerOscillatorTrigger = arrTrigger

        Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, strStackTrace)
            Call LogError(ex, Err.Number, Err.Description, ex.StackTrace + ControlChars.CrLf + ControlChars.CrLf + "NATIVE EXCEPTION INFO/STACK:" + ControlChars.CrLf + strStackTrace, False)
        End Try

    End Function

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Calculate "LNREG" (VTIndi80.CLinearRegressionCurve) on current symbol (gsActiveSymbol)
    ''' </summary>
    ''' <param name="nPeriods"></param>
    ''' <returns>An array with output values</returns>
    ''' -----------------------------------------------------------------------------
    <CProperty("LNREG", "VTIndi80.CLinearRegressionCurve", "Indicator", "", "", "C", enuLongsShorts.Shorts)> _
  <COTLanguageFunctions()> _
  Public Function LinearRegressionCurve(ByVal nPeriods As Integer) As Single()
        Dim strStackTrace As String = String.Empty

        Try
            ' Reads only the close series of the active symbol, which matches the "C" input list
            ' in the attribute.
            LinearRegressionCurve = LinearRegressionCurve(SymbolData.ArrClose, nPeriods)

        Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, strStackTrace)
            Call LogError(ex, Err.Number, Err.Description, ex.StackTrace + ControlChars.CrLf + ControlChars.CrLf + "NATIVE EXCEPTION INFO/STACK:" + ControlChars.CrLf + strStackTrace, False)
        End Try

    End Function


    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Calculate "LNREG" (VTIndi80.CLinearRegressionCurve)
    ''' </summary>
    ''' <param name="afData"></param>
    ''' <param name="nPeriods"></param>
    ''' <returns>An array with output values</returns>
    ''' -----------------------------------------------------------------------------
    <CProperty("LNREG", "VTIndi80.CLinearRegressionCurve", "Indicator", "", "", "C", enuLongsShorts.Shorts)> _
  <COTLanguageFunctions()> _
  Public Function LinearRegressionCurve(ByVal afData() As Single, ByVal nPeriods As Integer) As Single()
        Dim strStackTrace As String = String.Empty

        Try
            Dim nStart As Integer
            Dim nEnd As Integer
            Dim arrOutput() As Single = Nothing

            ' If bars have not been Sorted ascending or
            ' bars are realtime and there is already a partial bar then
            ' Do the calculation for all bars
            ' If realtime, then all bars should be calculated - otherwise
            ' the Sorting order would have to be checked and some bars
            ' calculated and others not based on that.
            nStart = 0
            ' The range and the fallback length come from afData, so any series a script passes
            ' sets both.
            nEnd = afData.Length
            ' nPeriods is passed unchecked. Handling of a period longer than the data or below one
            ' is left to indLinearRegressionCurve; a False return gives the zero-filled fallback.
            If moIndicators.indLinearRegressionCurve(nStart, nEnd, afData, nPeriods, arrOutput) Then
                If Not CIndicatorLib.CleanData(arrOutput) Then Call _SetVBAFailure(True)
            Else
                Call _SetVBAFailure(True)
                ' Zeros on failure; check the failure flag before treating these values as a
                ' regression of zero.
                ReDim arrOutput(afData.Length - 1)
            End If

            LinearRegressionCurve = arrOutput

        Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, strStackTrace)
            Call LogError(ex, Err.Number, Err.Description, ex.StackTrace + ControlChars.CrLf + ControlChars.CrLf + "NATIVE EXCEPTION INFO/STACK:" + ControlChars.CrLf + strStackTrace, False)
        End Try

    End Function

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Calculate "LNREG_LINE" (VTIndi80.CLinearRegressionLine) on current symbol (gsActiveSymbol)
    ''' </summary>
    ''' <param name="nPeriods"></param>
    ''' <returns>An array with output values</returns>
    ''' -----------------------------------------------------------------------------
    <CProperty("LNREG_LINE", "VTIndi80.CLinearRegressionLine", "Indicator", "", "", "C", enuLongsShorts.Shorts)> _
   <COTLanguageFunctions()> _
   Public Function LinearRegressionLine(ByVal nPeriods As Integer) As Single()
        Dim strStackTrace As String = String.Empty

        Try
            ' Close series of the active symbol only, passed with nPeriods to the array overload
            ' of the same name.
            LinearRegressionLine = LinearRegressionLine(SymbolData.ArrClose, nPeriods)

        Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, strStackTrace)
            Call LogError(ex, Err.Number, Err.Description, ex.StackTrace + ControlChars.CrLf + ControlChars.CrLf + "NATIVE EXCEPTION INFO/STACK:" + ControlChars.CrLf + strStackTrace, False)
        End Try

    End Function


    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Calculate "LNREG_LINE" (VTIndi80.CLinearRegressionLine)
    ''' </summary>
    ''' <param name="afData"></param>
    ''' <param name="nPeriods"></param>
    ''' <returns>An array with output values</returns>
    ''' -----------------------------------------------------------------------------
    <CProperty("LNREG_LINE", "VTIndi80.CLinearRegressionLine", "Indicator", "", "", "C", enuLongsShorts.Shorts)> _
   <COTLanguageFunctions()> _
   Public Function LinearRegressionLine(ByVal afData() As Single, ByVal nPeriods As Integer) As Single()
        Dim strStackTrace As String = String.Empty

        Try
            Dim nStart As Integer
            Dim nEnd As Integer
            Dim arrOutput() As Single = Nothing

            ' If bars have not been Sorted ascending or
            ' bars are realtime and there is already a partial bar then
            ' Do the calculation for all bars
            ' If realtime, then all bars should be calculated - otherwise
            ' the Sorting order would have to be checked and some bars
            ' calculated and others not based on that.
            nStart = 0
            ' As in LinearRegressionCurve, afData sets both the range and the fallback length.
            nEnd = afData.Length
            ' Same calling pattern as LinearRegressionCurve; only the indicator routine differs.
            If moIndicators.indLinearRegressionLine(nStart, nEnd, afData, nPeriods, arrOutput) Then
                If Not CIndicatorLib.CleanData(arrOutput) Then Call _SetVBAFailure(True)
            Else
                Call _SetVBAFailure(True)
                ' The fallback array has afData's length, so the result lines up bar for bar with
                ' the input.
                ReDim arrOutput(afData.Length - 1)
            End If

            LinearRegressionLine = arrOutput

        Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, strStackTrace)
            Call LogError(ex, Err.Number, Err.Description, ex.StackTrace + ControlChars.CrLf + ControlChars.CrLf + "NATIVE EXCEPTION INFO/STACK:" + ControlChars.CrLf + strStackTrace, False)
        End Try

    End Function

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Calculate "LNREG_SLOPE" (VTIndi80.CLinearRegressionSlope) on current symbol (gsActiveSymbol)
    ''' </summary>
    ''' <param name="nPeriods"></param>
    ''' <returns>An array with output values</returns>
    ''' -----------------------------------------------------------------------------
    <COTLanguageFunctions()> _
    <CProperty("LNREG_SLOPE", "VTIndi80.CLinearRegressionSlope", "Indicator", "", "", "C", enuLongsShorts.Shorts)> _
    Public Function LinearRegressionSlope(ByVal nPeriods As Integer) As Single()
        Dim strStackTrace As String = String.Empty

        Try
            ' Passes the close series of the active symbol to the array overload of the same name.
            ' Its result, Nothing included, is returned unchanged.
            LinearRegressionSlope = LinearRegressionSlope(SymbolData.ArrClose, nPeriods)

        Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, strStackTrace)
            ' Catches failures reading SymbolData, and exceptions from the array overload that its
            ' own filter let through. In both cases the result stays Nothing.
            Call LogError(ex, Err.Number, Err.Description, ex.StackTrace + ControlChars.CrLf + ControlChars.CrLf + "NATIVE EXCEPTION INFO/STACK:" + ControlChars.CrLf + strStackTrace, False)
        End Try

    End Function


#End Region

End Module
