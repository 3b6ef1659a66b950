' Exposes money flow, several moving-average variants and the envelope bands as indicator
' functions, each in two overloads. The short overload reads the current symbol's price or volume
' series from SymbolData and passes them to the array overload. The array overload asks
' moIndicators to compute over the whole input, from index 0 to the element count. It then runs
' CleanData on the result and raises the shared failure flag through _modMain._SetVBAFailure when
' either step fails. MovingAverage picks one of the variants from a one-letter type code.
' Exceptions accepted by FilterNativeException are logged and not rethrown, so the caller then
' receives Nothing instead of an array.
Option Strict Off
Option Explicit On
Imports System.Runtime.InteropServices
Imports VTBase80.modOTError

Partial Public Module _modIndicators


    '************************************************************************** 
    '	Description: Declare global indicator library object
    '**************************************************************************


    '********************************************************************************
    '	Description: Quantifies the flow of money moving in and out during a security's price change between high and low. 
    '   Origins: A volume-weighted RSI that measures the flow of money into or out of a security. 
    '   SeeAlso: MoneyFlowIndex
    '********************************************************************************/
    <Editor.COTLanguageFunctions(), Editor.CProperty("MFI", "VTIndi80.CMoneyFlowIndex", "Indicator", "", "", "H,L,C,V", Editor.CProperty.enuLongsShorts.shDefault)> Public Function MoneyFlowIndex(ByVal nPeriods As Integer) As Single()
        ' DebugInfo starts empty and is handed to FilterNativeException in the Catch filter.
        ' Whatever text it holds when the handler runs is appended to the logged stack trace under
        ' the native-exception heading.
        Dim DebugInfo As String = String.Empty
        Try
            ' Passes high, low, close and volume in that order, the same four series the attribute
            ' lists as "H,L,C,V". The result, including any zero-filled fallback, comes unchanged
            ' from the array overload.
            MoneyFlowIndex = MoneyFlowIndex(SymbolData.ArrHigh(), SymbolData.ArrLow(), SymbolData.ArrClose(), SymbolData.ArrVolume(), nPeriods)
        Catch loDefaultException As Exception When FilterNativeException(IntPtr.Zero, DebugInfo)
            ' Runs only when the filter returns True; otherwise the exception keeps propagating to
            ' the caller. Err.Number and Err.Description are filled from the caught exception
            ' inside a VB Catch block. Nothing is rethrown and the return value was never
            ' assigned, so the function yields Nothing.
            LogError(loDefaultException, Err.Number, Err.Description, loDefaultException.StackTrace + ControlChars.CrLf + ControlChars.CrLf + "NATIVE EXCEPTION INFO/STACK:" + ControlChars.CrLf + DebugInfo, False)
        End Try
    End Function
    ''' <summary>
    ''' Array overload, callable with any series the script builds, not only the symbol's own. Every
    ''' bar from the first to the last is processed.
    ''' </summary>
    <Editor.CProperty("MFI", "VTIndi80.CMoneyFlowIndex", "Indicator", "", "", "H,L,C,V", Editor.CProperty.enuLongsShorts.shDefault), Editor.COTLanguageFunctions()> Public Function MoneyFlowIndex(ByVal afHigh() As Single, ByVal afLow() As Single, ByVal afClose() As Single, ByVal afVolume() As Single, ByVal nPeriods As Integer) As Single()
        Dim DebugInfo As String = String.Empty
        Try
            ' nLast holds the element count rather than the last index: for 100 bars the range
            ' passed on is nFirst 0, nLast 100.
            Dim nLast As Integer
            Dim nFirst As Integer = 0
            ' Only afHigh's length sets the range and the fallback size, so the low, close and
            ' volume arrays are expected to be at least as long as afHigh.
            nLast = afHigh.Length()
            Dim afMFI() As Single
            ' The library returns success as a Boolean and fills afMFI through the last argument.
            ' The Boolean alone decides whether the computed output or the fallback below is
            ' returned.
            If moIndicators.indMoneyFlowIndex(nFirst, nLast, afHigh, afLow, afClose, afVolume, nPeriods, afMFI) Then
                ' When CleanData reports False, the failure flag is raised but afMFI, as CleanData
                ' left it, is still the value returned.
                If Not VTIndi80.CIndicatorLib.CleanData(afMFI) Then
                    _modMain._SetVBAFailure(True)
                End If
            Else
                ' Failure path: the flag is raised first, then afMFI is replaced so that callers
                ' still get one value per bar.
                _modMain._SetVBAFailure(True)
                ' ReDim to Length - 1 gives Length elements, all holding the Single default of 0.
                ' For example, 100 high values give indices 0 to 99, every one 0. An empty afHigh
                ' gives ReDim(-1), a zero-length array.
                ReDim afMFI(afHigh.Length - 1)
            End If
            MoneyFlowIndex = afMFI
        Catch loDefaultException As Exception When FilterNativeException(IntPtr.Zero, DebugInfo)
            LogError(loDefaultException, Err.Number, Err.Description, loDefaultException.StackTrace + ControlChars.CrLf + ControlChars.CrLf + "NATIVE EXCEPTION INFO/STACK:" + ControlChars.CrLf + DebugInfo, False)
        End Try
    End Function

    '********************************************************************************
    '	Description: Moving average of price
    '   Origins: Combines closing price information in a manner that smooths day-to-day price movements.
    '********************************************************************************/
    <Editor.CProperty("MOV", "VTIndi80.CSimpleMovAvg", "Indicator", """S""", "", "C", Editor.CProperty.enuLongsShorts.shLongs), Editor.COTLanguageFunctions()> Public Function MovingAverage(ByVal nPeriods As Integer, ByVal sType As String) As Single()
        ' Same logging setup as the other wrappers. An exception raised inside the called overload
        ' is caught there, so this handler only sees failures in reading SymbolData or in the call
        ' itself.
        Dim DebugInfo As String = String.Empty
        Try
            ' Only the close series is read; the sType code is passed through unchanged.
            MovingAverage = MovingAverage(SymbolData.ArrClose(), nPeriods, sType)
        Catch loDefaultException As Exception When FilterNativeException(IntPtr.Zero, DebugInfo)
            LogError(loDefaultException, Err.Number, Err.Description, loDefaultException.StackTrace + ControlChars.CrLf + ControlChars.CrLf + "NATIVE EXCEPTION INFO/STACK:" + ControlChars.CrLf + DebugInfo, False)
        End Try
    End Function
    ''' <summary>
    ''' Dispatcher: the code letter picks which of the array overloads below computes the result, so
    ''' the returned array has the flagging and fallback of that overload.
    ''' </summary>
    <Editor.CProperty("MOV", "VTIndi80.CSimpleMovAvg", "Indicator", """S""", "", "C", Editor.CProperty.enuLongsShorts.shLongs), Editor.COTLanguageFunctions()> Public Function MovingAverage(ByVal afData() As Single, ByVal nPeriods As Integer, ByVal sType As String) As Single()
        Dim DebugInfo As String = String.Empty
        Try
            ' The match is exact on a single character in either case. "E" and "e" both select the
            ' exponential average, while "EMA", " E" or an empty string fall to Case Else.
            Select Case sType
                Case "E", "e"
                    ' Return leaves the Try at once with the callee's array. The callee sets the
                    ' failure flag itself, so nothing more happens here on this path.
                    Return MovingAverageExponential(afData, nPeriods)
                Case "S", "s"
                    ' "S" is also the attribute's default text for this function, so a call with
                    ' no type code shown there lands on the simple average.
                    Return MovingAverageSimple(afData, nPeriods)
                Case "T", "t"
                    Return MovingAverageTriangular(afData, nPeriods)
                Case "W", "w"
                    Return MovingAverageWeighted(afData, nPeriods)
                Case "Z", "z"
                    ' "Z" selects the zero-lag variant, which is reached only through this code
                    ' letter or its own ZMA function.
                    Return MovingAverageZeroLagExponential(afData, nPeriods)
                Case Else
                    ' An unrecognised code is treated as a failure, the same as the library
                    ' returning False in the other overloads.
                    _modMain._SetVBAFailure(True)
                    Dim afRet() As Single
                    ' Zero-filled result sized to the input: sType "X" with 50 bars returns 50
                    ' zeros. A Nothing afData fails on .Length and goes to the Catch below.
                    ReDim afRet(afData.Length - 1)
                    Return afRet
            End Select
        Catch loDefaultException As Exception When FilterNativeException(IntPtr.Zero, DebugInfo)
            ' On this path the Select returned nothing, so the caller gets Nothing after the
            ' exception is logged.
            LogError(loDefaultException, Err.Number, Err.Description, loDefaultException.StackTrace + ControlChars.CrLf + ControlChars.CrLf + "NATIVE EXCEPTION INFO/STACK:" + ControlChars.CrLf + DebugInfo, False)
        End Try
    End Function

    '********************************************************************************
    '	Description: Adaptive moving average
    '   Origins: Combines continuously weighted asymmetric smoothing with fractal dimension in an adaptive method. 
    '********************************************************************************/
    <Editor.CProperty("AMA", "", "Indicator", "14, 14, 14", "", "C", Editor.CProperty.enuLongsShorts.shDefault), _
     Editor.COTLanguageFunctions()> Public Function MovingAverageAdaptive(ByVal nEffPeriods As Integer, ByVal nFastPeriods As Integer, ByVal nSlowPeriods As Integer) As Single()
        Dim DebugInfo As String = String.Empty
        Try
            ' Passes the three periods in the order received (efficiency, fast, slow); the
            ' reordering happens only in the array overload.
            MovingAverageAdaptive = MovingAverageAdaptive(SymbolData.ArrClose(), nEffPeriods, nFastPeriods, nSlowPeriods)
        Catch loDefaultException As Exception When FilterNativeException(IntPtr.Zero, DebugInfo)
            LogError(loDefaultException, Err.Number, Err.Description, loDefaultException.StackTrace + ControlChars.CrLf + ControlChars.CrLf + "NATIVE EXCEPTION INFO/STACK:" + ControlChars.CrLf + DebugInfo, False)
        End Try
    End Function
    <Editor.CProperty("AMA", "", "Indicator", "14, 14, 14", "", "C", Editor.CProperty.enuLongsShorts.shDefault), _
     Editor.COTLanguageFunctions()> Public Function MovingAverageAdaptive(ByVal afData() As Single, ByVal nEffPeriods As Integer, ByVal nFastPeriods As Integer, ByVal nSlowPeriods As Integer) As Single()
        ' The adaptive average differs from the single-period wrappers only in the extra period
        ' arguments and their order.
        Dim DebugInfo As String = String.Empty
        Try
            Dim nLast As Integer
            Dim nFirst As Integer = 0
            ' Element count of the closes, e.g. 250 bars give nLast 250.
            nLast = afData.Length()
            Dim afMovAvgAdaptive() As Single
            ' The library receives fast, slow, then efficiency, which is not the order of this
            ' method's own parameters. The default "14, 14, 14" hides the order, but distinct
            ' values depend on this exact mapping, so keep it when editing either signature.
            If moIndicators.indMovingAverageAdaptive(nFirst, nLast, afData, nFastPeriods, nSlowPeriods, nEffPeriods, afMovAvgAdaptive) Then
                ' The cleaned output is returned even when CleanData fails; only the failure flag
                ' records that.
                If Not VTIndi80.CIndicatorLib.CleanData(afMovAvgAdaptive) Then
                    _modMain._SetVBAFailure(True)
                End If
            Else
                _modMain._SetVBAFailure(True)
                ' Fallback of zeros, one per close value, so chart series keep their length.
                ReDim afMovAvgAdaptive(afData.Length - 1)
            End If
            MovingAverageAdaptive = afMovAvgAdaptive
        Catch loDefaultException As Exception When FilterNativeException(IntPtr.Zero, DebugInfo)
            LogError(loDefaultException, Err.Number, Err.Description, loDefaultException.StackTrace + ControlChars.CrLf + ControlChars.CrLf + "NATIVE EXCEPTION INFO/STACK:" + ControlChars.CrLf + DebugInfo, False)
        End Try
    End Function

    '********************************************************************************
    '	Description: Moving average of price with support and resistance bands
    '   Origins: Combines closing price information in a manner that smooths day-to-day 
    '            price movements and adds approximate boundaries.
    '********************************************************************************/
    <Editor.CProperty("ENV_LOWER", "", "Indicator", "9,1,1,0", "", "H,L", Editor.CProperty.enuLongsShorts.shShorts), _
    Editor.COTLanguageFunctions()> Public Function MovingAverageEnvelopeLower(ByVal nPeriods As Integer, ByVal nOffset As Integer, ByVal fPctAbove As Single, ByVal fPctBelow As Single) As Single()
        ' The band wrappers read the high and low series, matching the attribute's "H,L", and pass
        ' both through with all four numeric parameters.
        Dim DebugInfo As String = String.Empty
        Try
            ' The offset and both percentages are forwarded as given; any range checks happen in
            ' the library call.
            MovingAverageEnvelopeLower = MovingAverageEnvelopeLower(SymbolData.ArrHigh(), SymbolData.ArrLow(), nPeriods, nOffset, fPctAbove, fPctBelow)
        Catch loDefaultException As Exception When FilterNativeException(IntPtr.Zero, DebugInfo)
            LogError(loDefaultException, Err.Number, Err.Description, loDefaultException.StackTrace + ControlChars.CrLf + ControlChars.CrLf + "NATIVE EXCEPTION INFO/STACK:" + ControlChars.CrLf + DebugInfo, False)
        End Try
    End Function
    <Editor.CProperty("ENV_LOWER", "", "Indicator", "9,1,1,0", "", "H,L", Editor.CProperty.enuLongsShorts.shShorts), _
    Editor.COTLanguageFunctions()> Public Function MovingAverageEnvelopeLower(ByVal afHigh() As Single, ByVal afLow() As Single, ByVal nPeriods As Integer, ByVal nOffset As Integer, ByVal fPctAbove As Single, ByVal fPctBelow As Single) As Single()
        ' Envelope bands come from one library call that fills two outputs. This overload returns
        ' only one of them.
        Dim DebugInfo As String = String.Empty
        Try
            Dim nLast As Integer
            Dim nFirst As Integer = 0
            ' The range comes from afHigh alone, so afLow must be at least as long as afHigh.
            nLast = afHigh.Length()
            Dim afEnvLower() As Single
            Dim afEnvUpper() As Single
            ' The two output arrays are filled through the ninth and tenth arguments, in that
            ' order. The whole envelope is computed on every call, so plotting both bands runs the
            ' calculation twice.
            If moIndicators.indMovingAverageEnvelope(nFirst, nLast, afHigh, afLow, nPeriods, nOffset, fPctAbove, fPctBelow, afEnvLower, afEnvUpper) Then
                ' Only the array that is returned is cleaned and checked; the other output is
                ' dropped when the method ends.
                If Not VTIndi80.CIndicatorLib.CleanData(afEnvUpper) Then
                    _modMain._SetVBAFailure(True)
                End If
            Else
                _modMain._SetVBAFailure(True)
                ' The fallback replaces the same array that is returned, sized to the high series.
                ReDim afEnvUpper(afHigh.Length - 1)
            End If
            ' The value returned is the array passed in the tenth argument position.
            MovingAverageEnvelopeLower = afEnvUpper
        Catch loDefaultException As Exception When FilterNativeException(IntPtr.Zero, DebugInfo)
            LogError(loDefaultException, Err.Number, Err.Description, loDefaultException.StackTrace + ControlChars.CrLf + ControlChars.CrLf + "NATIVE EXCEPTION INFO/STACK:" + ControlChars.CrLf + DebugInfo, False)
        End Try
    End Function

    '********************************************************************************
    '	Description: Moving average of price with support and resistance bands
    '   Origins: Combines closing price information in a manner that smooths day-to-day 
    '            price movements and adds approximate boundaries.
    '********************************************************************************/
    <Editor.CProperty("ENV_UPPER", "", "Indicator", "9,1,1,0", "", "H,L", Editor.CProperty.enuLongsShorts.shBoth), _
   Editor.COTLanguageFunctions()> Public Function MovingAverageEnvelopeUpper(ByVal nPeriods As Integer, ByVal nOffset As Integer, ByVal fPctAbove As Single, ByVal fPctBelow As Single) As Single()
        ' Same inputs as the other band wrapper; only the attribute's long/short setting differs
        ' between the two.
        Dim DebugInfo As String = String.Empty
        Try
            ' Reads the high and low series and forwards them with the four parameters in the same
            ' order as received.
            MovingAverageEnvelopeUpper = MovingAverageEnvelopeUpper(SymbolData.ArrHigh(), SymbolData.ArrLow(), nPeriods, nOffset, fPctAbove, fPctBelow)
        Catch loDefaultException As Exception When FilterNativeException(IntPtr.Zero, DebugInfo)
            LogError(loDefaultException, Err.Number, Err.Description, loDefaultException.StackTrace + ControlChars.CrLf + ControlChars.CrLf + "NATIVE EXCEPTION INFO/STACK:" + ControlChars.CrLf + DebugInfo, False)
        End Try
    End Function
    <Editor.CProperty("ENV_UPPER", "", "Indicator", "9,1,1,0", "", "H,L", Editor.CProperty.enuLongsShorts.shBoth), _
    Editor.COTLanguageFunctions()> Public Function MovingAverageEnvelopeUpper(ByVal afHigh() As Single, ByVal afLow() As Single, ByVal nPeriods As Integer, ByVal nOffset As Integer, ByVal fPctAbove As Single, ByVal fPctBelow As Single) As Single()
        ' Mirrors the other band function; the only difference is which output array is kept.
        Dim DebugInfo As String = String.Empty
        Try
            Dim nLast As Integer
            Dim nFirst As Integer = 0
            ' For 60 high values, nFirst 0 and nLast 60 are passed, covering every bar.
            nLast = afHigh.Length()
            Dim afEnvLower() As Single
            Dim afEnvUpper() As Single
            ' Same library call and argument order as the other band function; here the array in
            ' the ninth position is kept.
            If moIndicators.indMovingAverageEnvelope(nFirst, nLast, afHigh, afLow, nPeriods, nOffset, fPctAbove, fPctBelow, afEnvLower, afEnvUpper) Then
                ' Only the kept array goes through CleanData; the array in the tenth position is
                ' ignored.
                If Not VTIndi80.CIndicatorLib.CleanData(afEnvLower) Then
                    _modMain._SetVBAFailure(True)
                End If
            Else
                _modMain._SetVBAFailure(True)
                ReDim afEnvLower(afHigh.Length - 1)
            End If
            ' The value returned is the array passed in the ninth argument position.
            MovingAverageEnvelopeUpper = afEnvLower
        Catch loDefaultException As Exception When FilterNativeException(IntPtr.Zero, DebugInfo)
            LogError(loDefaultException, Err.Number, Err.Description, loDefaultException.StackTrace + ControlChars.CrLf + ControlChars.CrLf + "NATIVE EXCEPTION INFO/STACK:" + ControlChars.CrLf + DebugInfo, False)
        End Try
    End Function


    '********************************************************************************
    '	Description: Exponentially smoothed moving average
    '   Origins: Places a progressively lower weight on older data.
    '********************************************************************************/
    <Editor.CProperty("EMA", "VTIndi80.CExpMovAvg", "Indicator", "", "", "C", Editor.CProperty.enuLongsShorts.shDefault), Editor.COTLanguageFunctions()> Public Function MovingAverageExponential(ByVal nPeriods As Integer) As Single()
        Dim DebugInfo As String = String.Empty
        Try
            ' Closing prices feed the exponential average; the MovingAverage code "E" reaches the
            ' array overload below directly.
            MovingAverageExponential = MovingAverageExponential(SymbolData.ArrClose(), nPeriods)
        Catch loDefaultException As Exception When FilterNativeException(IntPtr.Zero, DebugInfo)
            LogError(loDefaultException, Err.Number, Err.Description, loDefaultException.StackTrace + ControlChars.CrLf + ControlChars.CrLf + "NATIVE EXCEPTION INFO/STACK:" + ControlChars.CrLf + DebugInfo, False)
        End Try
    End Function
    <Editor.CProperty("EMA", "VTIndi80.CExpMovAvg", "Indicator", "", "", "C", Editor.CProperty.enuLongsShorts.shDefault), Editor.COTLanguageFunctions()> Public Function MovingAverageExponential(ByVal afData() As Single, ByVal nPeriods As Integer) As Single()
        ' Shared by the short overload and the "E"/"e" branch of MovingAverage, so a change here
        ' affects both paths.
        Dim DebugInfo As String = String.Empty
        Try
            Dim nLast As Integer
            Dim nFirst As Integer = 0
            ' With 20 closes and nPeriods 10, the library gets nFirst 0, nLast 20 and the period
            ' unchanged.
            nLast = afData.Length()
            Dim afMovAvgExp() As Single
            ' Any check on nPeriods is left to the library, whose False result leads to the zero
            ' fallback.
            If moIndicators.indExpMovAvg(nFirst, nLast, afData, nPeriods, afMovAvgExp) Then
                If Not VTIndi80.CIndicatorLib.CleanData(afMovAvgExp) Then
                    _modMain._SetVBAFailure(True)
                End If
            Else
                _modMain._SetVBAFailure(True)
                ' On failure, every returned element is 0, one per close value.
                ReDim afMovAvgExp(afData.Length - 1)
            End If
            MovingAverageExponential = afMovAvgExp
        Catch loDefaultException As Exception When FilterNativeException(IntPtr.Zero, DebugInfo)
            LogError(loDefaultException, Err.Number, Err.Description, loDefaultException.StackTrace + ControlChars.CrLf + ControlChars.CrLf + "NATIVE EXCEPTION INFO/STACK:" + ControlChars.CrLf + DebugInfo, False)
        End Try
    End Function

    '********************************************************************************
    '	Description: Simple average of closing prices
    '   Origins: Simple moving average.
    '********************************************************************************/
    <Editor.CProperty("SMA", "VTIndi80.CSimpleMovAvg", "Indicator", "", "", "C", Editor.CProperty.enuLongsShorts.shDefault), Editor.COTLanguageFunctions()> Public Function MovingAverageSimple(ByVal nPeriods As Integer) As Single()
        Dim DebugInfo As String = String.Empty
        Try
            ' The simple average is also the default for MovingAverage, whose attribute default is
            ' "S".
            MovingAverageSimple = MovingAverageSimple(SymbolData.ArrClose(), nPeriods)
        Catch loDefaultException As Exception When FilterNativeException(IntPtr.Zero, DebugInfo)
            LogError(loDefaultException, Err.Number, Err.Description, loDefaultException.StackTrace + ControlChars.CrLf + ControlChars.CrLf + "NATIVE EXCEPTION INFO/STACK:" + ControlChars.CrLf + DebugInfo, False)
        End Try
    End Function
    <Editor.CProperty("SMA", "VTIndi80.CSimpleMovAvg", "Indicator", "", "", "C", Editor.CProperty.enuLongsShorts.shDefault), Editor.COTLanguageFunctions()> Public Function MovingAverageSimple(ByVal afData() As Single, ByVal nPeriods As Integer) As Single()
        Dim DebugInfo As String = String.Empty
        Try
            Dim nLast As Integer
            Dim nFirst As Integer = 0
            nLast = afData.Length()
            Dim afMovAvgSimple() As Single
            ' Output comes back through the last argument; its contents at the first bars are
            ' whatever the library and CleanData leave there.
            If moIndicators.indSimpleMovAvg(nFirst, nLast, afData, nPeriods, afMovAvgSimple) Then
                If Not VTIndi80.CIndicatorLib.CleanData(afMovAvgSimple) Then
                    _modMain._SetVBAFailure(True)
                End If
            Else
                _modMain._SetVBAFailure(True)
                ' One zero per input value, e.g. 30 values give 30 zeros.
                ReDim afMovAvgSimple(afData.Length - 1)
            End If
            MovingAverageSimple = afMovAvgSimple
        Catch loDefaultException As Exception When FilterNativeException(IntPtr.Zero, DebugInfo)
            LogError(loDefaultException, Err.Number, Err.Description, loDefaultException.StackTrace + ControlChars.CrLf + ControlChars.CrLf + "NATIVE EXCEPTION INFO/STACK:" + ControlChars.CrLf + DebugInfo, False)
        End Try
    End Function

    '********************************************************************************
    '	Description: Double smoothed moving average
    '   Origins: Double smoothed simple moving average of the price.
    '********************************************************************************/
    <Editor.CProperty("TMA", "VTIndi80.CTriangularMovingAverage", "Indicator", "", "", "C", Editor.CProperty.enuLongsShorts.shDefault), Editor.COTLanguageFunctions()> Public Function MovingAverageTriangular(ByVal nPeriods As Integer) As Single()
        Dim DebugInfo As String = String.Empty
        Try
            ' The triangular average reads the same close series as the other single-period
            ' averages.
            MovingAverageTriangular = MovingAverageTriangular(SymbolData.ArrClose(), nPeriods)
        Catch loDefaultException As Exception When FilterNativeException(IntPtr.Zero, DebugInfo)
            LogError(loDefaultException, Err.Number, Err.Description, loDefaultException.StackTrace + ControlChars.CrLf + ControlChars.CrLf + "NATIVE EXCEPTION INFO/STACK:" + ControlChars.CrLf + DebugInfo, False)
        End Try
    End Function
    <Editor.CProperty("TMA", "VTIndi80.CTriangularMovingAverage", "Indicator", "", "", "C", Editor.CProperty.enuLongsShorts.shDefault), Editor.COTLanguageFunctions()> Public Function MovingAverageTriangular(ByVal afData() As Single, ByVal nPeriods As Integer) As Single()
        Dim DebugInfo As String = String.Empty
        Try
            Dim nLast As Integer
            Dim nFirst As Integer = 0
            nLast = afData.Length()
            Dim afTriMovAvg() As Single
            ' Only nPeriods shapes the calculation here; the range is always the whole array.
            If moIndicators.indTriangularMovingAverage(nFirst, nLast, afData, nPeriods, afTriMovAvg) Then
                If Not VTIndi80.CIndicatorLib.CleanData(afTriMovAvg) Then
                    _modMain._SetVBAFailure(True)
                End If
            Else
                _modMain._SetVBAFailure(True)
                ' On failure, the zero fallback keeps the output aligned with the input bars.
                ReDim afTriMovAvg(afData.Length - 1)
            End If
            MovingAverageTriangular = afTriMovAvg
        Catch loDefaultException As Exception When FilterNativeException(IntPtr.Zero, DebugInfo)
            LogError(loDefaultException, Err.Number, Err.Description, loDefaultException.StackTrace + ControlChars.CrLf + ControlChars.CrLf + "NATIVE EXCEPTION INFO/STACK:" + ControlChars.CrLf + DebugInfo, False)
        End Try
    End Function

    '********************************************************************************
    '	Description: Weighted moving average of prices
    '   Origins: Combines closing price information in a manner that smooths day-to-day price movements. 
    '********************************************************************************/
    <Editor.CProperty("WMA", "VTIndi80.CWeightedMovAvg", "Indicator", "", "", "C", Editor.CProperty.enuLongsShorts.shDefault), _
     Editor.COTLanguageFunctions()> Public Function MovingAverageWeighted(ByVal nPeriods As Integer) As Single()
        Dim DebugInfo As String = String.Empty
        Try
            ' Weighted average of the closes, also reachable through MovingAverage with "W" or
            ' "w".
            MovingAverageWeighted = MovingAverageWeighted(SymbolData.ArrClose(), nPeriods)
        Catch loDefaultException As Exception When FilterNativeException(IntPtr.Zero, DebugInfo)
            LogError(loDefaultException, Err.Number, Err.Description, loDefaultException.StackTrace + ControlChars.CrLf + ControlChars.CrLf + "NATIVE EXCEPTION INFO/STACK:" + ControlChars.CrLf + DebugInfo, False)
        End Try
    End Function
    <Editor.CProperty("WMA", "VTIndi80.CWeightedMovAvg", "Indicator", "", "", "C", Editor.CProperty.enuLongsShorts.shDefault), _
    Editor.COTLanguageFunctions()> Public Function MovingAverageWeighted(ByVal afData() As Single, ByVal nPeriods As Integer) As Single()
        Dim DebugInfo As String = String.Empty
        Try
            Dim nLast As Integer
            Dim nFirst As Integer = 0
            nLast = afData.Length()
            Dim afMovAvgWeighted() As Single
            ' Same contract as the other single-period averages: a Boolean result, with the output
            ' filled through the last argument.
            If moIndicators.indWeightedMovAvg(nFirst, nLast, afData, nPeriods, afMovAvgWeighted) Then
                If Not VTIndi80.CIndicatorLib.CleanData(afMovAvgWeighted) Then
                    _modMain._SetVBAFailure(True)
                End If
            Else
                _modMain._SetVBAFailure(True)
                ' Zeros sized to afData, so a failed call still plots as a flat series of the
                ' right length.
                ReDim afMovAvgWeighted(afData.Length - 1)
            End If
            MovingAverageWeighted = afMovAvgWeighted
        Catch loDefaultException As Exception When FilterNativeException(IntPtr.Zero, DebugInfo)
            LogError(loDefaultException, Err.Number, Err.Description, loDefaultException.StackTrace + ControlChars.CrLf + ControlChars.CrLf + "NATIVE EXCEPTION INFO/STACK:" + ControlChars.CrLf + DebugInfo, False)
        End Try
    End Function

    '********************************************************************************
    '	Description: An exponentially smoothed moving average devised to eliminate (removing the lag out of a trend) the lag 
    '                inherent in moving averages
    '   Origins: Similar to the exponential moving average, but subtracts a greater portion of longer 
    '            term moving average from the original moving average.
    '********************************************************************************/
    <Editor.CProperty("ZMA", "VTIndi80.CZeroLagExpMovAvg", "Indicator", "", "", "C", Editor.CProperty.enuLongsShorts.shDefault), Editor.COTLanguageFunctions()> Public Function MovingAverageZeroLagExponential(ByVal nPeriods As Integer) As Single()
        Dim DebugInfo As String = String.Empty
        Try
            ' Zero-lag variant over the closes, also reachable through MovingAverage with "Z" or
            ' "z".
            MovingAverageZeroLagExponential = MovingAverageZeroLagExponential(SymbolData.ArrClose(), nPeriods)
        Catch loDefaultException As Exception When FilterNativeException(IntPtr.Zero, DebugInfo)
            LogError(loDefaultException, Err.Number, Err.Description, loDefaultException.StackTrace + ControlChars.CrLf + ControlChars.CrLf + "NATIVE EXCEPTION INFO/STACK:" + ControlChars.CrLf + DebugInfo, False)
        End Try
    End Function
    <Editor.CProperty("ZMA", "VTIndi80.CZeroLagExpMovAvg", "Indicator", "", "", "C", Editor.CProperty.enuLongsShorts.shDefault), Editor.COTLanguageFunctions()> Public Function MovingAverageZeroLagExponential(ByVal afData() As Single, ByVal nPeriods As Integer) As Single()
        Dim DebugInfo As String = String.Empty
        Try
            Dim nLast As Integer
            Dim nFirst As Integer = 0
            nLast = afData.Length()
            Dim afMovAvgZLExp() As Single
            ' Output lands in afMovAvgZLExp only when the library call succeeds; otherwise the
            ' fallback below replaces it.
            If moIndicators.indZeroLagExponentialMovingAverage(nFirst, nLast, afData, nPeriods, afMovAvgZLExp) Then
                If Not VTIndi80.CIndicatorLib.CleanData(afMovAvgZLExp) Then
                    _modMain._SetVBAFailure(True)
                End If
            Else
                _modMain._SetVBAFailure(True)
                ' On failure, an array of afData's length, all 0, is returned.
                ReDim afMovAvgZLExp(afData.Length - 1)
            End If
            MovingAverageZeroLagExponential = afMovAvgZLExp
        Catch loDefaultException As Exception When FilterNativeException(IntPtr.Zero, DebugInfo)
            LogError(loDefaultException, Err.Number, Err.Description, loDefaultException.StackTrace + ControlChars.CrLf + ControlChars.CrLf + "NATIVE EXCEPTION INFO/STACK:" + ControlChars.CrLf + DebugInfo, False)
        End Try
    End Function

    '********************************************************************************
    '	Description:  Uses value depending on the action of volume.
    '   Origins: Refines the information content of volume data.
    '********************************************************************************/
    <Editor.CProperty("NVI", "VTIndi80.CNegVolIndex", "Indicator", "", "", "C,V", Editor.CProperty.enuLongsShorts.shDefault), Editor.COTLanguageFunctions()> Public Function NegativeVolumeIndex() As Single()
        Dim DebugInfo As String = String.Empty
        Try
            ' Takes no period: the close and volume series go to a two-array overload, matching
            ' the attribute's "C,V".
            NegativeVolumeIndex = NegativeVolumeIndex(SymbolData.ArrClose(), SymbolData.ArrVolume())
        Catch loDefaultException As Exception When FilterNativeException(IntPtr.Zero, DebugInfo)
            LogError(loDefaultException, Err.Number, Err.Description, loDefaultException.StackTrace + ControlChars.CrLf + ControlChars.CrLf + "NATIVE EXCEPTION INFO/STACK:" + ControlChars.CrLf + DebugInfo, False)
        End Try
    End Function

End Module
