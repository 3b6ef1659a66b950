' Exposes chart-language functions. Each one packs its arguments into a Single array and passes it
' to PluginData along with a display name and a Boolean, then returns whatever series that call
' yields. All of them share one error path: an exception filter decides whether a failure is
' handled, and a handled failure is logged and becomes a Nothing result. The paired functions
' (low/high, upper/lower, long/short) call PluginData with the same name and the same parameter
' layout, and their calls differ only in the Boolean. No state is kept between calls.
Imports System.Runtime.InteropServices
Imports VTIndicators80
Imports VTIndicators80.Indicators
Imports VTBase80
Imports Editor
Imports VCheck.modConstants
Imports VTBase80.modOTError

Partial Public Module _modIndicators
#Region " User Indicators for Studies "


    ''' <summary>
    ''' Short form of VWAPLowBand. It fills with 1 the two slots that the six-argument overload
    ''' exposes. So VWAPLowBand(2, 0, 20, 1) sends {2, 1, 0, 20, 1, 1}, which is exactly what the
    ''' long overload sends for (2, 1, 0, 20, 1.0, 1). Keep the slot order in step with that
    ''' overload, since both build the same array layout.
    ''' </summary>
    <COTLanguageFunctions()> _
    <CProperty("VWAPLowBand", "VTProfitBands80.CVWAPBandsIndicator", "Plugins", "", "VWAP Bands Indicator", "", CProperty.enuLongsShorts.modeBoth)> _
    Public Function VWAPLowBand(ByVal nBoundary As Integer, _
                                ByVal nMethod As Integer, _
                                ByVal nPeriods As Integer, _
                                ByVal nBand As Integer) As Single()
        ' ex is declared outside the Try so that the filter expression and the Catch body see the
        ' same variable. Its text is appended after the stack trace in the logged message.
        Dim ex As String = String.Empty

        Try

            ' Integer arguments widen to Single in the array literal. Values above 16,777,216 in
            ' magnitude can lose precision; for example, 16,777,217 is stored as 16,777,216.
            Return PluginData("VWAP Bands", True, New Single() {nBoundary, 1, nMethod, nPeriods, 1, nBand})

        Catch e As Exception When FilterNativeException(IntPtr.Zero, ex)
            ' The filter runs before the stack unwinds. When FilterNativeException returns False,
            ' the exception passes to the caller unlogged and this block never runs. Err.Number
            ' and Err.Description are filled from e by the VB runtime when the Catch is entered.
            LogError(e, Err.Number, Err.Description, e.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & ex, False)
            ' A handled failure yields Nothing, not an empty array, so callers must test for
            ' Nothing.
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Long form of VWAPLowBand. Slot 2 takes nBoundaryPeriods and slot 5 takes fDeviationFactor,
    ''' the two slots the four-argument overload fixes at 1. Its CProperty attribute is identical to
    ''' that overload's.
    ''' </summary>
    <COTLanguageFunctions()> _
    <CProperty("VWAPLowBand", "VTProfitBands80.CVWAPBandsIndicator", "Plugins", "", "VWAP Bands Indicator", "", CProperty.enuLongsShorts.modeBoth)> _
    Public Function VWAPLowBand(ByVal nBoundary As Integer, _
                                ByVal nBoundaryPeriods As Integer, _
                                ByVal nMethod As Integer, _
                                ByVal nPeriods As Integer, _
                                ByVal fDeviationFactor As Single, _
                                ByVal nBand As Integer) As Single()
        Dim ex As String = String.Empty

        Try

            ' Passing True here is the only difference from the matching VWAPHighBand call.
            Return PluginData("VWAP Bands", True, New Single() {nBoundary, nBoundaryPeriods, nMethod, nPeriods, fDeviationFactor, nBand})

        Catch e As Exception When FilterNativeException(IntPtr.Zero, ex)
            LogError(e, Err.Number, Err.Description, e.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & ex, False)
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' Short form of VWAPHighBand. It mirrors the short VWAPLowBand slot for slot, with slots 2 and
    ''' 5 fixed at 1, and passes False as the Boolean instead of True.
    ''' </summary>
    <COTLanguageFunctions()> _
    <CProperty("VWAPHighBand", "VTProfitBands80.CVWAPBandsIndicator", "Plugins", "", "VWAP Bands Indicator", "", CProperty.enuLongsShorts.modeBoth)> _
    Public Function VWAPHighBand(ByVal nBoundary As Integer, _
                                 ByVal nMethod As Integer, _
                                 ByVal nPeriods As Integer, _
                                 ByVal nBand As Integer) As Single()
        Dim ex As String = String.Empty

        Try

            Return PluginData("VWAP Bands", False, New Single() {nBoundary, 1, nMethod, nPeriods, 1, nBand})

        Catch e As Exception When FilterNativeException(IntPtr.Zero, ex)
            LogError(e, Err.Number, Err.Description, e.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & ex, False)
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' Long form of VWAPHighBand, with the same six-slot order as the long VWAPLowBand. Only the
    ''' Boolean passed to PluginData differs.
    ''' </summary>
    <COTLanguageFunctions()> _
    <CProperty("VWAPHighBand", "VTProfitBands80.CVWAPBandsIndicator", "Plugins", "", "VWAP Bands Indicator", "", CProperty.enuLongsShorts.modeBoth)> _
    Public Function VWAPHighBand(ByVal nBoundary As Integer, _
                                 ByVal nBoundaryPeriods As Integer, _
                                 ByVal nMethod As Integer, _
                                 ByVal nPeriods As Integer, _
                                 ByVal fDeviationFactor As Single, _
                                 ByVal nBand As Integer) As Single()
        Dim ex As String = String.Empty

        Try

            Return PluginData("VWAP Bands", False, New Single() {nBoundary, nBoundaryPeriods, nMethod, nPeriods, fDeviationFactor, nBand})

        Catch e As Exception When FilterNativeException(IntPtr.Zero, ex)
            LogError(e, Err.Number, Err.Description, e.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & ex, False)
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' The CProperty name HSMA_Upper differs from the VB name HurstShiftedMA_Upper, so the two are
    ''' set independently. This entry is marked modeLongsOnly, while its Lower twin is marked
    ''' modeShortsOnly.
    ''' </summary>
    <COTLanguageFunctions()> _
<CProperty("HSMA_Upper", _
"VTHurstCycleTrader80.CShiftedMA", _
"Plugins", _
"", _
"", _
"", _
CProperty.enuLongsShorts.modeLongsOnly)>
    Public Function HurstShiftedMA_Upper(ByVal nPeriods As Integer, ByVal fShift As Single, ByVal fOffset As Single, ByVal nInterpolationBars As Integer, ByVal nType As Integer) As Single()
        Dim ex As String = String.Empty

        Try

            ' Slot 6 is always -1 and callers cannot set it. For example, (20, 0.5, 1.5, 3, 0)
            ' sends {20, 0.5, 1.5, 3, 0, -1}.
            Return PluginData("Shifted Moving Average Envelope", True, New Single() {nPeriods, fShift, fOffset, nInterpolationBars, nType, -1})

        Catch e As Exception When FilterNativeException(IntPtr.Zero, ex)
            ' err and Err name the same object, since VB identifiers are case-insensitive.
            LogError(e, err.Number, err.Description, e.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & ex, False)
            Return Nothing
        End Try

    End Function


    ''' <summary>
    ''' Uses the same PluginData name and the same array as HurstShiftedMA_Upper. Only the Boolean
    ''' (False) and the attribute's modeShortsOnly differ.
    ''' </summary>
    <COTLanguageFunctions()> _
   <CProperty("HSMA_Lower", _
   "VTHurstCycleTrader80.CShiftedMA", _
   "Plugins", _
   "", _
   "", _
   "", _
   CProperty.enuLongsShorts.modeShortsOnly)> _
    Public Function HurstShiftedMA_Lower(ByVal nPeriods As Integer, ByVal fShift As Single, ByVal fOffset As Single, ByVal nInterpolationBars As Integer, ByVal nType As Integer) As Single()
        Dim ex As String = String.Empty

        Try

            ' The fixed -1 in slot 6 matches the Upper call, so the two stay parallel.
            Return PluginData("Shifted Moving Average Envelope", False, New Single() {nPeriods, fShift, fOffset, nInterpolationBars, nType, -1})

        Catch e As Exception When FilterNativeException(IntPtr.Zero, ex)
            LogError(e, err.Number, err.Description, e.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & ex, False)
            Return Nothing
        End Try

    End Function


    ''' <summary>
    ''' Takes no arguments and passes Nothing as the parameter array. ImpliedVolatility and
    ''' HistoricalVolatility pass a zero-length array instead, so keep each call as written rather
    ''' than making them uniform.
    ''' </summary>
    <COTLanguageFunctions()> _
   <CProperty("MTI", "VTARMSupport80.CMarketIndicator", "Plugins", "", "", "", CProperty.enuLongsShorts.modeBoth)> _
    Public Function MarketTimingIndicator() As Single()
        Dim ex As String = String.Empty

        Try

            Return PluginData("Market Timing Indicator", True, Nothing)

        Catch e As Exception When FilterNativeException(IntPtr.Zero, ex)
            LogError(e, err.Number, err.Description, e.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & ex, False)
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' The five values go into the array in declared order. Single and Integer arguments all become
    ''' Single, so nATRPeriods = 14 lands as 14.0 in slot 2.
    ''' </summary>
    <COTLanguageFunctions()> _
   <CProperty("HLLH_Long", _
   "VTARMSupport80.CHigherLow", _
   "Plugins", _
   "", _
   "", _
   "", _
   CProperty.enuLongsShorts.modeLongsOnly)> _
    Public Function HigherLow_Long(ByVal fSensitivity As Single, _
                                    ByVal nATRPeriods As Integer, _
                                    ByVal fAnchor As Single, _
                                    ByVal nLookback As Integer, _
                                    ByVal fMinimumHump As Single) As Single()
        Dim ex As String = String.Empty

        Try

            ' Passing True here is the only difference in the call from HigherLow_Short.
            Return PluginData("Higher Low Indicator", True, New Single() {fSensitivity, nATRPeriods, fAnchor, nLookback, fMinimumHump})

        Catch e As Exception When FilterNativeException(IntPtr.Zero, ex)
            LogError(e, err.Number, err.Description, e.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & ex, False)
            Return Nothing
        End Try

    End Function


    ''' <summary>
    ''' Twin of HigherLow_Long with the same PluginData name and layout. Only False for the Boolean
    ''' and modeShortsOnly in the attribute differ.
    ''' </summary>
    <COTLanguageFunctions()> _
<CProperty("HLLH_Short", _
"VTARMSupport80.CHigherLow", _
"Plugins", _
"", _
"", _
"", _
CProperty.enuLongsShorts.modeShortsOnly)> _
    Public Function HigherLow_Short(ByVal fSensitivity As Single, _
                                    ByVal nATRPeriods As Integer, _
                                    ByVal fAnchor As Single, _
                                    ByVal nLookback As Integer, _
                                    ByVal fMinimumHump As Single) As Single()
        Dim ex As String = String.Empty

        Try

            Return PluginData("Higher Low Indicator", False, New Single() {fSensitivity, nATRPeriods, fAnchor, nLookback, fMinimumHump})

        Catch e As Exception When FilterNativeException(IntPtr.Zero, ex)
            LogError(e, err.Number, err.Description, e.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & ex, False)
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' R2V passes False, and no function in this module makes a True call for the same name. The
    ''' CProperty name R2VRatio differs from the VB name R2V.
    ''' </summary>
    <COTLanguageFunctions()> _
   <CProperty("R2VRatio", "VTARMSupport80.CR2VRatio", "Plugins", "", "", "", CProperty.enuLongsShorts.modeBoth)> _
    Public Function R2V(ByVal nPeriods As Integer) As Single()
        Dim ex As String = String.Empty

        Try

            ' One-element array: R2V(10) sends {10}.
            Return PluginData("R2V Ratio", False, New Single() {nPeriods})

        Catch e As Exception When FilterNativeException(IntPtr.Zero, ex)
            LogError(e, err.Number, err.Description, e.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & ex, False)
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' WT_LH and WT_LL take the same three values in the same order, and both pass True. They
    ''' differ only in the PluginData name and the attribute's class string.
    ''' </summary>
    <COTLanguageFunctions()> _
   <CProperty("WT_LH", "VTWaveTrader80.CDevLastHigh", "Plugins", "", "", "", CProperty.enuLongsShorts.modeBoth)> _
    Public Function WT_LH(ByVal fSensitivity As Single, ByVal nATRPeriods As Integer, ByVal nCount As Integer) As Single()
        Dim ex As String = String.Empty

        Try

            Return PluginData("WaveTrader Last High", True, New Single() {fSensitivity, nATRPeriods, nCount})

        Catch e As Exception When FilterNativeException(IntPtr.Zero, ex)
            LogError(e, err.Number, err.Description, e.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & ex, False)
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' Mirrors WT_LH, with "WaveTrader Last Low" as the PluginData name.
    ''' </summary>
    <COTLanguageFunctions()> _
   <CProperty("WT_LL", "VTWaveTrader80.CDevLastLow", "Plugins", "", "", "", CProperty.enuLongsShorts.modeBoth
       )> _
    Public Function WT_LL(ByVal fSensitivity As Single, ByVal nATRPeriods As Integer, ByVal nCount As Integer) As Single()
        Dim ex As String = String.Empty

        Try

            Return PluginData("WaveTrader Last Low", True, New Single() {fSensitivity, nATRPeriods, nCount})

        Catch e As Exception When FilterNativeException(IntPtr.Zero, ex)
            LogError(e, err.Number, err.Description, e.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & ex, False)
            Return Nothing
        End Try

    End Function


    ''' <summary>
    ''' Takes the first two of WT_LH's values without nCount, so its array has two slots, not three.
    ''' </summary>
    <COTLanguageFunctions()> _
   <CProperty("WT_ZZ", "VTWaveTrader80.CWTZigZag", "Plugins", "", "", "", CProperty.enuLongsShorts.modeBoth
       )> _
    Public Function WT_ZZ(ByVal fSensitivity As Single, ByVal nATRPeriods As Integer) As Single()
        Dim ex As String = String.Empty

        Try

            Return PluginData("WaveTrader ZigZag", True, New Single() {fSensitivity, nATRPeriods})

        Catch e As Exception When FilterNativeException(IntPtr.Zero, ex)
            LogError(e, err.Number, err.Description, e.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & ex, False)
            Return Nothing
        End Try

    End Function


    ''' <summary>
    ''' The two integers go in declared order: VFO(20, 3) sends {20, 3}.
    ''' </summary>
    <COTLanguageFunctions()> _
<CProperty("VFO", "VTVolumeSystemsTwo80.CVolumeFlowOscillator", "Plugins", "", "", "", CProperty.enuLongsShorts.modeBoth)> _
    Public Function VFO(ByVal nPeriods As Integer, ByVal nSmoothing As Integer) As Single()
        Dim ex As String = String.Empty

        Try

            Return PluginData("Volume Flow Oscillator", True, New Single() {nPeriods, nSmoothing})

        Catch e As Exception When FilterNativeException(IntPtr.Zero, ex)
            LogError(e, err.Number, err.Description, e.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & ex, False)
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' Slot 4 is always 0 and callers cannot set it. For example, VHI(20, 3, 1.5) sends {20, 3,
    ''' 1.5, 0}.
    ''' </summary>
    <COTLanguageFunctions()> _
   <CProperty("VHI", "VTVolumeSystemsTwo80.CVolumeHeatIndicator", "Plugins", "", "", "", CProperty.enuLongsShorts.modeBoth)> _
    Public Function VHI(ByVal nPeriods As Integer, ByVal nSmoothing As Integer, ByVal fBandwidth As Single) As Single()
        Dim ex As String = String.Empty

        Try

            Return PluginData("Volume Heat Indicator", True, New Single() {nPeriods, nSmoothing, fBandwidth, 0})

        Catch e As Exception When FilterNativeException(IntPtr.Zero, ex)
            LogError(e, err.Number, err.Description, e.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & ex, False)
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' One-element array holding nPeriods.
    ''' </summary>
    <COTLanguageFunctions()> _
   <CProperty("VWMA", "VTVolumeSystemsTwo80.CVolWeightedMA", "Plugins", "", "", "", CProperty.enuLongsShorts.modeBoth)> _
    Public Function VWMA(ByVal nPeriods As Integer) As Single()
        Dim ex As String = String.Empty

        Try

            Return PluginData("Volume Weighted Moving Average", True, New Single() {nPeriods})

        Catch e As Exception When FilterNativeException(IntPtr.Zero, ex)
            LogError(e, err.Number, err.Description, e.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & ex, False)
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' Short periods go first and long periods second. Nothing here checks that nShortPeriods is
    ''' smaller, so swapped arguments simply swap the slots.
    ''' </summary>
    <COTLanguageFunctions()> _
<CProperty("VWMACD", "VTVolumeSystemsTwo80.CVolWeightedMACD", "Plugins", "", "", "", CProperty.enuLongsShorts.modeBoth)> _
    Public Function VWMACD(ByVal nShortPeriods As Integer, ByVal nLongPeriods As Integer) As Single()
        Dim ex As String = String.Empty

        Try

            Return PluginData("Volume Weighted MACD", True, New Single() {nShortPeriods, nLongPeriods})

        Catch e As Exception When FilterNativeException(IntPtr.Zero, ex)
            LogError(e, err.Number, err.Description, e.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & ex, False)
            Return Nothing
        End Try

    End Function
    ''' <summary>
    ''' One-element array holding nCount. The CProperty name G_CBL differs from the VB name
    ''' GuppyCBL.
    ''' </summary>
    <COTLanguageFunctions()> _
   <CProperty("G_CBL", _
   "VTGuppyTwo80.CGuppyCBL", _
   "Plugins", _
   "", _
   "", _
   "", _
   CProperty.enuLongsShorts.modeBoth)> _
    Public Function GuppyCBL(ByVal nCount As Integer) As Single()
        Dim ex As String = String.Empty

        Try

            Return PluginData("Guppy CBL", True, New Single() {nCount})

        Catch e As Exception When FilterNativeException(IntPtr.Zero, ex)
            LogError(e, err.Number, err.Description, e.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & ex, False)
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' In VB, CInt on a Boolean gives -1 for True and 0 for False, so slot 1 holds -1.0 or 0.0,
    ''' never 1.0. For example, CallValue(True, 50, 30, 5) sends {-1, 50, 30, 5}.
    ''' </summary>
    <COTLanguageFunctions()> _
    <CProperty("CALLVAL", "VTOptionSupportTwo80.CCallValue", "Plugins", "", "Call Value", "", CProperty.enuLongsShorts.modeBoth)> _
    Public Function CallValue(ByVal bInTheMoney As Boolean, ByVal nStrike As Integer, ByVal nExpiration As Integer, ByVal nRoll As Integer) As Single()
        Dim ex As String = String.Empty

        Try


            Return PluginData("Call Value", True, New Single() {CInt(bInTheMoney), nStrike, nExpiration, nRoll})

        Catch e As Exception When FilterNativeException(IntPtr.Zero, ex)
            LogError(e, err.Number, err.Description, e.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & ex, False)
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' TheoreticalPut and TheoreticalCall share a one-value layout and both pass True. Only the
    ''' PluginData name and the attribute differ.
    ''' </summary>
    <COTLanguageFunctions()> _
    <CProperty("PUTTH", "VTOptionSupportTwo80.CTheoreticalPut", "Plugins", "", "Theoretical Put", "", CProperty.enuLongsShorts.modeBoth)> _
    Public Function TheoreticalPut(ByVal nDaysToExpiration As Integer) As Single()
        Dim ex As String = String.Empty

        Try

            Return PluginData("Theoretical Put", True, New Single() {nDaysToExpiration})

        Catch e As Exception When FilterNativeException(IntPtr.Zero, ex)
            LogError(e, err.Number, err.Description, e.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & ex, False)
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' Same layout as TheoreticalPut: TheoreticalCall(30) sends {30}.
    ''' </summary>
    <COTLanguageFunctions()> _
    <CProperty("CALLTH", "VTOptionSupportTwo80.CTheoreticalCall", "Plugins", "", "Theoretical Call", "", CProperty.enuLongsShorts.modeBoth)> _
    Public Function TheoreticalCall(ByVal nDaysToExpiration As Integer) As Single()
        Dim ex As String = String.Empty

        Try

            Return PluginData("Theoretical Call", True, New Single() {nDaysToExpiration})

        Catch e As Exception When FilterNativeException(IntPtr.Zero, ex)
            LogError(e, err.Number, err.Description, e.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & ex, False)
            Return Nothing
        End Try

    End Function


    ''' <summary>
    ''' Mirrors CallValue's layout, including the -1/0 encoding of bInTheMoney in slot 1. Only the
    ''' PluginData name and the attribute differ.
    ''' </summary>
    <COTLanguageFunctions()> _
   <CProperty("PUTVAL", "VTOptionSupportTwo80.CPutValue", "Plugins", "", "Put Value", "", CProperty.enuLongsShorts.modeBoth)> _
    Public Function PutValue(ByVal bInTheMoney As Boolean, ByVal nStrike As Integer, ByVal nExpiration As Integer, ByVal nRoll As Integer) As Single()
        Dim ex As String = String.Empty

        Try


            Return PluginData("Put Value", True, New Single() {CInt(bInTheMoney), nStrike, nExpiration, nRoll})

        Catch e As Exception When FilterNativeException(IntPtr.Zero, ex)
            LogError(e, err.Number, err.Description, e.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & ex, False)
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' Takes no arguments and passes a zero-length array, not Nothing as MarketTimingIndicator
    ''' does.
    ''' </summary>
    <COTLanguageFunctions()> _
    <CProperty("IMPVOL", "VTOptionSupportTwo80.CImpliedVolatility", "Plugins", "", "Implied Volatility", "", CProperty.enuLongsShorts.modeBoth)> _
    Public Function ImpliedVolatility() As Single()
        Dim ex As String = String.Empty

        Try

            Return PluginData("Implied Volatility", True, New Single() {})

        Catch e As Exception When FilterNativeException(IntPtr.Zero, ex)
            LogError(e, err.Number, err.Description, e.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & ex, False)
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' Same shape as ImpliedVolatility: no arguments and a zero-length array, with only the name
    ''' string changed.
    ''' </summary>
    <COTLanguageFunctions()> _
    <CProperty("HISTVOL", "VTOptionSupportTwo80.CHistoricalVolatility", "Plugins", "", "Historical Volatility", "", CProperty.enuLongsShorts.modeBoth)> _
    Public Function HistoricalVolatility() As Single()
        Dim ex As String = String.Empty

        Try

            Return PluginData("Historical Volatility", True, New Single() {})

        Catch e As Exception When FilterNativeException(IntPtr.Zero, ex)
            LogError(e, err.Number, err.Description, e.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & ex, False)
            Return Nothing
        End Try

    End Function

#End Region

End Module
