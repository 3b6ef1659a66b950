' Exposes Money Zone, Volume At Price, Value Line and VWAP plugin indicators as script-language
' functions that each return a Single array. Each function takes the same path: it makes one
' PluginData call and returns that array unchanged. The call carries a plugin display name, a
' Boolean, and the function's own parameters, sometimes padded with fixed numbers. The CProperty
' attribute on each function holds a short code, a plugin class name, the Plugins category, a
' display name and a Longs, Shorts or Both marking, with COTLanguageFunctions applied beside it.
' Failures go through the same native-exception filter and logger in every function.
Imports VTBase80.COTSpread
Imports VTBase80.CSpreadTotals
Imports VTBase80.CSpreadStateMachine
Imports VTBase80.CVarianceRatio
Imports VTBase80.CVolume
Imports VTBase80.CVolume.CBreakout
Imports VTBase80.CVWAPGroups.CVWAPData.CVWAPPivots
Imports Editor
Imports VTBase80.CLimitOrders
Imports VTBase80

Imports VTBase80.CProfile
Imports VTBase80.CDeviationInfo

Imports VTOptionsTrading80
Imports VTBase80.CDeviationBands

Imports VTBase80.CVWAPGroups


Imports VTBase80.CFibs
Imports VTBase80.CWatches

Imports VTBase80.CVWAPGroups.CVWAPData
Imports VTStudy80.CStudyOverlay
Imports VTBase80.CVWAPGroups.CVWAP
Imports VTStudy80
Imports VTBase80.CAnnotations
Imports VTBase80.CAnnotations.CGMITrend
Imports VTBase80.CAnnotations.CAnnotationTrendBands
Imports VTStudy80.CStudyHighLow
Imports VTStudy80.CGeoMeanTrend
Imports VTBase80.CAnnotations.CAnnotationOption
Imports VTBandIndicators80
Imports VTBandIndicators80.CDevBandIndicatorChannel


Partial Public Module _modIndicators

    ''' <summary>
    ''' Lower edge of the developing money zone, marked Shorts. The False flag separates it from
    ''' DevelopingMoneyZone_Upper2, which sends the same plugin name and arguments with True. Unlike
    ''' MoneyZone_Lower, nothing is appended after nLookbackRT.
    ''' </summary>
    <COTLanguageFunctions(), CProperty("DMZ_Lower", "VTMoneyZone80.CDevelopingMoneyZone", "Plugins", "", "Developing Money Zone", "", CProperty.enuLongsShorts.Shorts)> _
        Public Function DevelopingMoneyZone_Lower(ByVal fSize As Single, ByVal nUnit As VTBase80.enuMoneyZoneUnit, ByVal nLookbackEOD As Integer, ByVal nLookbackRT As Integer) As Single()

        ' Starts empty and is handed to FilterNativeException in the When clause; whatever it
        ' holds when the Catch body runs is appended to the logged stack trace under the native
        ' info heading.
        Dim sLastError As String = String.Empty
        Try
            Dim fData As Single()
            ' Arguments go to PluginData positionally, in the same order as this function's own
            ' parameters: size, unit, then the end-of-day and real-time lookbacks.
            fData = PluginData("Developing Money Zone", False, fSize, nUnit, nLookbackEOD, nLookbackRT)
            Return fData
        Catch exception As System.Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sLastError)
            ' Runs only when the filter returns True; otherwise the exception leaves this function
            ' unlogged. Err.Number and Err.Description describe the caught exception because VB
            ' sets the Err object on entering a Catch. After logging, control reaches End Function
            ' without a Return, so the caller receives Nothing instead of an array.
            VTBase80.modOTError.LogError(exception, Err.Number, Err.Description, exception.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sLastError, False)
        End Try

    End Function

    ''' <summary>
    ''' Upper money zone line, marked Longs. Unlike the developing money zone calls, it appends a
    ''' fixed 1 after nLookbackRT, so five values follow the name and flag.
    ''' </summary>
    <COTLanguageFunctions(), CProperty("MZ_Upper", "VTMoneyZone80.CMoneyZone", "Plugins", "", "Money Zone", "", CProperty.enuLongsShorts.Longs)> _
           Public Function MoneyZone_Upper(ByVal fSize As Single, ByVal nUnit As VTBase80.enuMoneyZoneUnit, ByVal nLookbackEOD As Integer, ByVal nLookbackRT As Integer) As Single()

        Dim sLastError As String = String.Empty
        Try
            Dim fData As Single()
            ' True makes this the upper counterpart of MoneyZone_Lower, which sends the identical
            ' argument list with False.
            fData = PluginData("Money Zone", True, fSize, nUnit, nLookbackEOD, nLookbackRT, 1)
            Return fData
        Catch exception As System.Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sLastError)
            VTBase80.modOTError.LogError(exception, Err.Number, Err.Description, exception.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sLastError, False)
        End Try

    End Function
    ''' <summary>
    ''' Lower money zone line, marked Shorts, and the mirror of MoneyZone_Upper. The only difference
    ''' in the PluginData call is the False flag.
    ''' </summary>
    <CProperty("MZ_Lower", "VTMoneyZone80.CMoneyZone", "Plugins", "", "Money Zone", "", CProperty.enuLongsShorts.Shorts), COTLanguageFunctions()> _
    Public Function MoneyZone_Lower(ByVal fSize As Single, ByVal nUnit As VTBase80.enuMoneyZoneUnit, ByVal nLookbackEOD As Integer, ByVal nLookbackRT As Integer) As Single()

        Dim sLastError As String = String.Empty
        Try
            Dim fData As Single()

            fData = PluginData("Money Zone", False, fSize, nUnit, nLookbackEOD, nLookbackRT, 1)
            Return fData
        Catch exception As System.Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sLastError)
            VTBase80.modOTError.LogError(exception, Err.Number, Err.Description, exception.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sLastError, False)
        End Try

    End Function

    ''' <summary>
    ''' Passes True while marked Both, and sends no trailing constant. Its argument shape therefore
    ''' matches the developing money zone calls, with only the plugin name changed.
    ''' </summary>
    <CProperty("DVAP", "VTMoneyZone80.CDevelopingVolumeAtPrice", "Plugins", "", "Developing Volume At Price", "", CProperty.enuLongsShorts.Both), COTLanguageFunctions()> _
Public Function DevelopingVolumeAtPrice(ByVal fSize As Single, ByVal nUnit As VTBase80.enuMoneyZoneUnit, ByVal nLookbackEOD As Integer, ByVal nLookbackRT As Integer) As Single()

        Dim sLastError As String = String.Empty
        Try
            Dim fData As Single()

            fData = PluginData("Developing Volume At Price", True, fSize, nUnit, nLookbackEOD, nLookbackRT)
            Return fData
        Catch exception As System.Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sLastError)
            VTBase80.modOTError.LogError(exception, Err.Number, Err.Description, exception.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sLastError, False)
        End Try

    End Function

    ''' <summary>
    ''' Has no boundary parameter. The fixed 1 after nLookbackRT sits in the position where
    ''' VolumeAtPrice2 passes the caller's nBoundary.
    ''' </summary>
    <CProperty("VAP", "VTMoneyZone80.CVolumeAtPrice", "Plugins", "", "Volume At Price", "", CProperty.enuLongsShorts.Both), COTLanguageFunctions()> _
Public Function VolumeAtPrice(ByVal fSize As Single, ByVal nUnit As VTBase80.enuMoneyZoneUnit, ByVal nLookbackEOD As Integer, ByVal nLookbackRT As Integer) As Single()

        Dim sLastError As String = String.Empty
        Try
            Dim fData As Single()

            fData = PluginData("Volume At Price", True, fSize, nUnit, nLookbackEOD, nLookbackRT, 1)
            Return fData
        Catch exception As System.Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sLastError)
            VTBase80.modOTError.LogError(exception, Err.Number, Err.Description, exception.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sLastError, False)
        End Try

    End Function


    ''' <summary>
    ''' Registered under the VTMoneyZoneTwo80 class but asks PluginData for "Developing Value Line".
    ''' It uses the same argument shape as DevelopingVolumeAtPrice: size, unit and both lookbacks,
    ''' with no trailing constant.
    ''' </summary>
    <COTLanguageFunctions(), CProperty("DVL2", "VTMoneyZoneTwo80.CDevelopingValueLine", "Plugins", "", "Developing Value Line Indicator", "", CProperty.enuLongsShorts.Both)> _
    Public Function DevelopingValueLine2(ByVal fSize As Single, ByVal nUnit As VTBase80.enuMoneyZoneUnit, ByVal nLookbackEOD As Integer, ByVal nLookbackRT As Integer) As Single()

        Dim sLastError As String = String.Empty
        Try
            Dim fData As Single()

            ' With no boundary argument here, the plugin gets four values after the name and flag,
            ' against six for ValueLine2.
            fData = PluginData("Developing Value Line", True, fSize, nUnit, nLookbackEOD, nLookbackRT)
            Return fData
        Catch exception As System.Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sLastError)
            VTBase80.modOTError.LogError(exception, Err.Number, Err.Description, exception.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sLastError, False)
        End Try

    End Function
#Region "v8.2 BETA HERE"

    ''' <summary>
    ''' Adds an nBoundary parameter, passed through ahead of a fixed 1. For example, ValueLine2(s,
    ''' u, e, r, b) sends s, u, e, r, b, 1 after the name and True.
    ''' </summary>
    <CProperty("VL2", "VTMoneyZoneTwo80.CValueLine", "Plugins", "", "Value Line 2", "", CProperty.enuLongsShorts.Both), COTLanguageFunctions()> _
        Public Function ValueLine2(ByVal fSize As Single, ByVal nUnit As VTBase80.enuMoneyZoneUnit, ByVal nLookbackEOD As Integer, ByVal nLookbackRT As Integer, ByVal nBoundary As VTBase80.enuMoneyZoneBoundaries) As Single()

        Dim sLastError As String = String.Empty
        Try
            Dim fData As Single()

            fData = PluginData("Value Line", True, fSize, nUnit, nLookbackEOD, nLookbackRT, nBoundary, 1)
            Return fData
        Catch exception As System.Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sLastError)
            VTBase80.modOTError.LogError(exception, Err.Number, Err.Description, exception.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sLastError, False)
        End Try

    End Function
    ''' <summary>
    ''' Makes the same PluginData call as DevelopingMoneyZone_Lower except for True in place of
    ''' False. The plugin name carries no "2", so only the CProperty entry ties it to the
    ''' VTMoneyZoneTwo80 class.
    ''' </summary>
    <COTLanguageFunctions(), CProperty("DMZ_Upper2", "VTMoneyZoneTwo80.CDevelopingMoneyZone", "Plugins", "", "Developing Money Zone 2", "", CProperty.enuLongsShorts.Longs)> _
        Public Function DevelopingMoneyZone_Upper2(ByVal fSize As Single, ByVal nUnit As VTBase80.enuMoneyZoneUnit, ByVal nLookbackEOD As Integer, ByVal nLookbackRT As Integer) As Single()

        Dim sLastError As String = String.Empty
        Try
            Dim fData As Single()

            fData = PluginData("Developing Money Zone", True, fSize, nUnit, nLookbackEOD, nLookbackRT)
            Return fData
        Catch exception As System.Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sLastError)
            VTBase80.modOTError.LogError(exception, Err.Number, Err.Description, exception.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sLastError, False)
        End Try

    End Function

    ''' <summary>
    ''' Its PluginData call matches DevelopingMoneyZone_Lower argument for argument. The two are
    ''' told apart only by their CProperty code, class and display name.
    ''' </summary>
    <COTLanguageFunctions(), CProperty("DMZ_Lower2", "VTMoneyZoneTwo80.CDevelopingMoneyZone", "Plugins", "", "Developing Money Zone 2", "", CProperty.enuLongsShorts.Shorts)> _
Public Function DevelopingMoneyZone_Lower2(ByVal fSize As Single, ByVal nUnit As VTBase80.enuMoneyZoneUnit, ByVal nLookbackEOD As Integer, ByVal nLookbackRT As Integer) As Single()


        Dim sLastError As String = String.Empty
        Try
            Dim fData As Single()

            fData = PluginData("Developing Money Zone", False, fSize, nUnit, nLookbackEOD, nLookbackRT)
            Return fData
        Catch exception As System.Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sLastError)
            VTBase80.modOTError.LogError(exception, Err.Number, Err.Description, exception.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sLastError, False)
        End Try

    End Function

    ''' <summary>
    ''' Uses the same plugin name as MoneyZone_Upper, but the caller's nBoundary takes the place of
    ''' the fixed 1, and a further 1 follows it. MoneyZone_Upper2(s, u, e, r, b) sends s, u, e, r,
    ''' b, 1, whereas MoneyZone_Upper(s, u, e, r) sends s, u, e, r, 1.
    ''' </summary>
    <COTLanguageFunctions(), CProperty("MZ_Upper2", "VTMoneyZoneTwo80.CMoneyZone", "Plugins", "", "Money Zone 2", "", CProperty.enuLongsShorts.Longs)> _
    Public Function MoneyZone_Upper2(ByVal fSize As Single, ByVal nUnit As VTBase80.enuMoneyZoneUnit, ByVal nLookbackEOD As Integer, ByVal nLookbackRT As Integer, ByVal nBoundary As VTBase80.enuMoneyZoneBoundaries) As Single()

        Dim sLastError As String = String.Empty
        Try
            Dim fData As Single()


            ' nBoundary is forwarded as received; its enum type is the only constraint applied
            ' before the plugin sees it.
            fData = PluginData("Money Zone", True, fSize, nUnit, nLookbackEOD, nLookbackRT, nBoundary, 1)
            Return fData
        Catch exception As System.Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sLastError)
            VTBase80.modOTError.LogError(exception, Err.Number, Err.Description, exception.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sLastError, False)
        End Try

    End Function
    ''' <summary>
    ''' Shorts counterpart of MoneyZone_Upper2; the argument list is identical apart from the False
    ''' flag.
    ''' </summary>
    <CProperty("MZ_Lower2", "VTMoneyZoneTwo80.CMoneyZone", "Plugins", "", "Money Zone 2", "", CProperty.enuLongsShorts.Shorts), COTLanguageFunctions()> _
Public Function MoneyZone_Lower2(ByVal fSize As Single, ByVal nUnit As VTBase80.enuMoneyZoneUnit, ByVal nLookbackEOD As Integer, ByVal nLookbackRT As Integer, ByVal nBoundary As VTBase80.enuMoneyZoneBoundaries) As Single()

        Dim sLastError As String = String.Empty
        Try
            Dim fData As Single()

            fData = PluginData("Money Zone", False, fSize, nUnit, nLookbackEOD, nLookbackRT, nBoundary, 1)
            Return fData
        Catch exception As System.Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sLastError)
            VTBase80.modOTError.LogError(exception, Err.Number, Err.Description, exception.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sLastError, False)
        End Try

    End Function

    ''' <summary>
    ''' Makes the same PluginData call as DevelopingVolumeAtPrice; only the CProperty code, class
    ''' and display name differ.
    ''' </summary>
    <CProperty("DVAP2", "VTMoneyZoneTwo80.CDevelopingVolumeAtPrice", "Plugins", "", "Developing Volume At Price 2", "", CProperty.enuLongsShorts.Both), COTLanguageFunctions()> _
Public Function DevelopingVolumeAtPrice2(ByVal fSize As Single, ByVal nUnit As VTBase80.enuMoneyZoneUnit, ByVal nLookbackEOD As Integer, ByVal nLookbackRT As Integer) As Single()

        Dim sLastError As String = String.Empty
        Try
            Dim fData As Single()

            fData = PluginData("Developing Volume At Price", True, fSize, nUnit, nLookbackEOD, nLookbackRT)
            Return fData
        Catch exception As System.Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sLastError)
            VTBase80.modOTError.LogError(exception, Err.Number, Err.Description, exception.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sLastError, False)
        End Try

    End Function

    ''' <summary>
    ''' Extends VolumeAtPrice with nBoundary, placed where that function puts its fixed 1, and then
    ''' appends its own 1.
    ''' </summary>
    <COTLanguageFunctions(), CProperty("VAP2", "VTMoneyZoneTwo80.CVolumeAtPrice", "Plugins", "", "Volume At Price 2", "", CProperty.enuLongsShorts.Both)> _
Public Function VolumeAtPrice2(ByVal fSize As Single, ByVal nUnit As VTBase80.enuMoneyZoneUnit, ByVal nLookbackEOD As Integer, ByVal nLookbackRT As Integer, ByVal nBoundary As VTBase80.enuMoneyZoneBoundaries) As Single()

        Dim sLastError As String = String.Empty
        Try
            Dim fData As Single()

            fData = PluginData("Volume At Price", True, fSize, nUnit, nLookbackEOD, nLookbackRT, nBoundary, 1)
            Return fData
        Catch exception As System.Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sLastError)
            VTBase80.modOTError.LogError(exception, Err.Number, Err.Description, exception.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sLastError, False)
        End Try

    End Function


#End Region


    ''' <summary>
    ''' Single-argument overload that fixes nBoundaryPeriods at 1. VolumeWeightedAveragePrice(b)
    ''' therefore makes the same call as VolumeWeightedAveragePrice(b, 1).
    ''' </summary>
    <CProperty("VWAP", "VTProfitBands80.CVWAPIndicator", "Plugins", "", "VWAP Indicator", "", CProperty.enuLongsShorts.Both), COTLanguageFunctions()> _
Public Function VolumeWeightedAveragePrice(ByVal nBoundary As Integer) As Single()

        Dim sLastError As String = String.Empty
        Try
            Dim fData As Single()

            ' Only two values follow the name and flag here, unlike the money zone calls, which
            ' lead with size and unit.
            fData = PluginData("VWAP", True, nBoundary, 1)
            Return fData
        Catch exception As System.Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sLastError)
            VTBase80.modOTError.LogError(exception, Err.Number, Err.Description, exception.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sLastError, False)
        End Try

    End Function
    ''' <summary>
    ''' Shares the VWAP code and class with the one-argument form; VB overload resolution picks this
    ''' version when two integers are given.
    ''' </summary>
    <COTLanguageFunctions(), CProperty("VWAP", "VTProfitBands80.CVWAPIndicator", "Plugins", "", "VWAP Indicator", "", CProperty.enuLongsShorts.Both)> _
    Public Function VolumeWeightedAveragePrice(ByVal nBoundary As Integer, ByVal nBoundaryPeriods As Integer) As Single()

        Dim sLastError As String = String.Empty
        Try
            Dim fData As Single()

            ' nBoundaryPeriods is sent unchanged, with no range check here, so zero or negative
            ' counts reach the plugin as given.
            fData = PluginData("VWAP", True, nBoundary, nBoundaryPeriods)
            Return fData
        Catch exception As System.Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sLastError)
            VTBase80.modOTError.LogError(exception, Err.Number, Err.Description, exception.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sLastError, False)
        End Try

    End Function
    ''' <summary>
    ''' Three-argument form that fills nBoundaryPeriods and the deviation factor with 1 each.
    ''' VWAPPivot(b, m, p) sends b, 1, m, p, 1, 1, 5, the same as VWAPPivot(b, 1, m, p, 1).
    ''' </summary>
    <COTLanguageFunctions(), CProperty("VWAPPivot", "VTProfitBands80.CVWAPPivotsIndicator", "Plugins", "", "VWAP Pivots Indicator", "", CProperty.enuLongsShorts.Both)> _
    Public Function VWAPPivot(ByVal nBoundary As Integer, ByVal nMethod As Integer, ByVal nPeriods As Integer) As Single()

        Dim sLastError As String = String.Empty
        Try
            Dim fData As Single()

            ' The final 5 appears in every VWAP Pivots call in this module. The value before it is
            ' 1 here and in the five-argument VWAPPivot, 3 in both VWAPHighPivot forms and 2 in
            ' both VWAPLowPivot forms.
            fData = PluginData("VWAP Pivots", True, nBoundary, 1, nMethod, nPeriods, 1, 1, 5)
            Return fData
        Catch exception As System.Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sLastError)
            VTBase80.modOTError.LogError(exception, Err.Number, Err.Description, exception.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sLastError, False)
        End Try

    End Function
    ''' <summary>
    ''' Five-argument form; the caller's nBoundaryPeriods and fDeviationFactor fill the slots the
    ''' short form sets to 1.
    ''' </summary>
    <CProperty("VWAPPivot", "VTProfitBands80.CVWAPPivotsIndicator", "Plugins", "", "VWAP Pivots Indicator", "", CProperty.enuLongsShorts.Both), COTLanguageFunctions()> _
    Public Function VWAPPivot(ByVal nBoundary As Integer, ByVal nBoundaryPeriods As Integer, ByVal nMethod As Integer, ByVal nPeriods As Integer, ByVal fDeviationFactor As Single) As Single()

        Dim sLastError As String = String.Empty
        Try
            Dim fData As Single()

            ' Integer and Single arguments are mixed in one positional list, so their order here
            ' must stay aligned with the short form's.
            fData = PluginData("VWAP Pivots", True, nBoundary, nBoundaryPeriods, nMethod, nPeriods, fDeviationFactor, 1, 5)
            Return fData
        Catch exception As System.Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sLastError)
            VTBase80.modOTError.LogError(exception, Err.Number, Err.Description, exception.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sLastError, False)
        End Try

    End Function
    ''' <summary>
    ''' Differs from the three-argument VWAPPivot only in the next-to-last constant, 3 instead of 1;
    ''' boundary periods and deviation factor are again fixed at 1.
    ''' </summary>
    <COTLanguageFunctions(), CProperty("VWAPHighPivot", "VTProfitBands80.CVWAPPivotsIndicator", "Plugins", "", "VWAP Pivots Indicator", "", CProperty.enuLongsShorts.Both)> _
    Public Function VWAPHighPivot(ByVal nBoundary As Integer, ByVal nMethod As Integer, ByVal nPeriods As Integer) As Single()

        Dim sLastError As String = String.Empty
        Try
            Dim fData As Single()

            fData = PluginData("VWAP Pivots", True, nBoundary, 1, nMethod, nPeriods, 1, 3, 5)
            Return fData
        Catch exception As System.Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sLastError)
            VTBase80.modOTError.LogError(exception, Err.Number, Err.Description, exception.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sLastError, False)
        End Try

    End Function
    ''' <summary>
    ''' Full form of VWAPHighPivot; VWAPHighPivot(b, m, p) is equivalent to calling it with b, 1, m,
    ''' p, 1.
    ''' </summary>
    <CProperty("VWAPHighPivot", "VTProfitBands80.CVWAPPivotsIndicator", "Plugins", "", "VWAP Pivots Indicator", "", CProperty.enuLongsShorts.Both), COTLanguageFunctions()> _
    Public Function VWAPHighPivot(ByVal nBoundary As Integer, ByVal nBoundaryPeriods As Integer, ByVal nMethod As Integer, ByVal nPeriods As Integer, ByVal fDeviationFactor As Single) As Single()

        Dim sLastError As String = String.Empty
        Try
            Dim fData As Single()

            fData = PluginData("VWAP Pivots", True, nBoundary, nBoundaryPeriods, nMethod, nPeriods, fDeviationFactor, 3, 5)
            Return fData
        Catch exception As System.Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sLastError)
            VTBase80.modOTError.LogError(exception, Err.Number, Err.Description, exception.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sLastError, False)
        End Try

    End Function
    ''' <summary>
    ''' Differs from the three-argument VWAPPivot only in the next-to-last constant, 2 instead of 1,
    ''' with the same fixed boundary periods and deviation factor.
    ''' </summary>
    <COTLanguageFunctions(), CProperty("VWAPLowPivot", "VTProfitBands80.CVWAPPivotsIndicator", "Plugins", "", "VWAP Pivots Indicator", "", CProperty.enuLongsShorts.Both)> _
    Public Function VWAPLowPivot(ByVal nBoundary As Integer, ByVal nMethod As Integer, ByVal nPeriods As Integer) As Single()

        Dim sLastError As String = String.Empty
        Try
            Dim fData As Single()

            fData = PluginData("VWAP Pivots", True, nBoundary, 1, nMethod, nPeriods, 1, 2, 5)
            Return fData
        Catch exception As System.Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sLastError)
            VTBase80.modOTError.LogError(exception, Err.Number, Err.Description, exception.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sLastError, False)
        End Try

    End Function
    ''' <summary>
    ''' Full form of VWAPLowPivot, sharing the CProperty code VWAPLowPivot with the short overload;
    ''' VWAPLowPivot(b, m, p) equals calling this with b, 1, m, p, 1.
    ''' </summary>
    <CProperty("VWAPLowPivot", "VTProfitBands80.CVWAPPivotsIndicator", "Plugins", "", "VWAP Pivots Indicator", "", CProperty.enuLongsShorts.Both), COTLanguageFunctions()> _
    Public Function VWAPLowPivot(ByVal nBoundary As Integer, ByVal nBoundaryPeriods As Integer, ByVal nMethod As Integer, ByVal nPeriods As Integer, ByVal fDeviationFactor As Single) As Single()

        Dim sLastError As String = String.Empty
        Try
            Dim fData As Single()

            ' Apart from the constant 2, this call is the same as the five-argument VWAPPivot and
            ' VWAPHighPivot calls.
            fData = PluginData("VWAP Pivots", True, nBoundary, nBoundaryPeriods, nMethod, nPeriods, fDeviationFactor, 2, 5)
            Return fData
        Catch exception As System.Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sLastError)
            VTBase80.modOTError.LogError(exception, Err.Number, Err.Description, exception.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sLastError, False)
        End Try

    End Function


End Module
