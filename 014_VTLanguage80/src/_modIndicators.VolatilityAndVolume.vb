' Exposes volatility and volume indicators to the scripting language as pairs of overloads. The
' short form of each pair takes only the indicator's settings, reads the open, high, low, close or
' volume arrays from SymbolData, and hands them to the long form, which also accepts arrays passed
' in directly. Each long form asks moIndicators to compute its series over the whole input,
' starting at bar 0 and ending at the length of its first array. A successful result goes through
' CIndicatorLib.CleanData before it is returned, and a failed calculation yields a zero-filled
' array of the input length instead. In both of these problem cases the code raises the shared
' failure flag through _SetVBAFailure and does not throw, so the returned array alone does not
' show that anything went wrong.
Option Strict On
Option Explicit On

Imports System.Runtime.InteropServices
Imports VTBase80.modOTError
Imports VTBase80.CIndicatorLibBase


Partial Public Module _modIndicators


    ''' <summary>
    ''' Only the array form of VerticalHorizontalFilter is declared in this module, so a script has
    ''' no overload that reads SymbolData for it and must pass the series itself.
    ''' </summary>
    <Editor.CProperty("VHF", _
            "VTIndi80.CVerticalHorizontalFilter", "Indicator", "", "", "C", _
             Editor.CProperty.enuLongsShorts.Shorts)> _
    <Editor.COTLanguageFunctions()> _
    Public Function VerticalHorizontalFilter( _
            ByVal afData As Single(), _
            ByVal nPeriods As Integer) As Single()

        ' Declared outside the Try so that both the exception filter and the Catch body can reach
        ' it; it starts as an empty string so the log text is still well formed if nothing is
        ' added to it.
        Dim strStackTrace As String = String.Empty

        Try
            ' Left unassigned here: on success it holds the series produced by
            ' indVerticalHorizontalFilter, and on failure it is replaced by a fresh array further
            ' down.
            Dim arrNewData() As Single
            Dim nStart As Integer
            Dim nEnd As Integer

            'Set our start/end bar to 0
            'The .td engine works the same way
            nStart = 0
            ' nEnd is an element count, one past the last index, so an input of 250 bars passes
            ' the range 0 to 250 and the whole series is processed.
            nEnd = afData.Length

            'Call our function to perform the calculation
            If (moIndicators.indVerticalHorizontalFilter(nStart, nEnd, afData, nPeriods, arrNewData)) Then
                'good calculation
                If Not VTIndi80.CIndicatorLib.CleanData(arrNewData) Then
                    ' When CleanData returns False, arrNewData still holds the calculated series
                    ' and is returned as is; only the failure flag records the problem.
                    _SetVBAFailure(True)
                End If
            Else
                'bad calculation, flag it as bad
                _SetVBAFailure(True)
                ' ReDim with an upper bound of Length - 1 creates Length elements, each 0.0, so
                ' the output still lines up bar for bar with the input; for an empty input the
                ' bound is -1 and the result is a zero-length array.
                ReDim arrNewData(afData.Length - 1)
            End If

            ' Reached on both paths, so the caller always gets an array here: either the
            ' calculated and cleaned series or the zero-filled placeholder.
            Return arrNewData

        Catch ex As System.Exception When FilterNativeException(IntPtr.Zero, strStackTrace)
            ' Runs only when FilterNativeException returned True. A When filter runs before the
            ' stack unwinds, which is why strStackTrace can already hold native stack detail at
            ' this point. After logging, the function ends without a Return, so the caller
            ' receives Nothing rather than an array. Exceptions that the filter declines are
            ' passed on to the caller without being logged.
            LogError(ex, Err.Number, Err.Description, _
                    ex.StackTrace & vbCrLf & vbCrLf & _
                    "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strStackTrace, False)
        End Try
    End Function


    ''' <summary>
    ''' Short form: it supplies the current symbol's open, high, low and close arrays in the order
    ''' the "O,H,L,C" list of its attribute gives them, and returns whatever the array form returns,
    ''' including the zero-filled or Nothing results.
    ''' </summary>
    <Editor.COTLanguageFunctions()> _
    <Editor.CProperty("VTY_BREAK", _
            "VTIndi80.CVolatilityBreakout", "Indicator", "", "", "O,H,L,C", _
             Editor.CProperty.enuLongsShorts.Shorts)> _
    Public Function VolatilityBreakout( _
            ByVal nPeriods1 As Integer, _
            ByVal nPeriods2 As Integer) As Single()

        Dim strStackTrace As String = String.Empty

        Try
            ' Exceptions inside the array overload are caught and logged there first. This outer
            ' handler therefore only sees errors raised while reading SymbolData, or ones the
            ' inner filter declined.
            Return VolatilityBreakout( _
                    SymbolData.ArrOpen, _
                    SymbolData.ArrHigh, _
                    SymbolData.ArrLow, _
                    SymbolData.ArrClose, _
                    nPeriods1, _
                    nPeriods2)
        Catch ex As System.Exception When FilterNativeException(IntPtr.Zero, strStackTrace)
            ' Uses the same log layout as the inner handler, so an entry from either level reads
            ' the same way.
            LogError(ex, Err.Number, Err.Description, _
                    ex.StackTrace & vbCrLf & vbCrLf & _
                    "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strStackTrace, False)
        End Try
    End Function

    ''' <summary>
    ''' Takes two period settings and four price arrays. The length of the range comes from afOpen
    ''' alone, and afHigh, afLow and afClose are not compared with it here.
    ''' </summary>
    <Editor.CProperty("VTY_BREAK", _
            "VTIndi80.CVolatilityBreakout", "Indicator", "", "", "O,H,L,C", _
             Editor.CProperty.enuLongsShorts.Shorts)> _
    <Editor.COTLanguageFunctions()> _
    Public Function VolatilityBreakout( _
            ByVal afOpen As Single(), _
            ByVal afHigh As Single(), _
            ByVal afLow As Single(), _
            ByVal afClose As Single(), _
            ByVal nPeriods1 As Integer, _
            ByVal nPeriods2 As Integer) As Single()

        ' Kept empty until the filter below fills it; it is local to each call, so concurrent
        ' calls do not share stack text.
        Dim strStackTrace As String = String.Empty

        Try
            Dim arrNewData() As Single
            Dim nStart As Integer
            Dim nEnd As Integer

            'Set our start/end bar to 0
            'The .td engine works the same way
            nStart = 0
            ' nEnd follows afOpen: with 100 opens it is 100, whatever the lengths of the other
            ' three arrays are.
            nEnd = afOpen.Length

            'Call our function to perform the calculation
            If (moIndicators.indVolatilityBreakout(nStart, nEnd, afOpen, afHigh, afLow, afClose, nPeriods1, nPeriods2, arrNewData)) Then
                'good calculation
                If Not VTIndi80.CIndicatorLib.CleanData(arrNewData) Then
                    _SetVBAFailure(True)
                End If
            Else
                'bad calculation, flag it as bad
                _SetVBAFailure(True)
                ' The fallback array is also sized from afOpen, so its length matches the range
                ' that was requested from the calculation.
                ReDim arrNewData(afOpen.Length - 1)
            End If

            Return arrNewData

        Catch ex As System.Exception When FilterNativeException(IntPtr.Zero, strStackTrace)
            LogError(ex, Err.Number, Err.Description, _
                    ex.StackTrace & vbCrLf & vbCrLf & _
                    "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strStackTrace, False)
        End Try
    End Function


    ''' <summary>
    ''' Short form for the lower band. Its second parameter is named fPercent, but it is passed
    ''' unchanged into the fRange parameter of the array form.
    ''' </summary>
    <Editor.COTLanguageFunctions()> _
    <Editor.CProperty("VTYB_LOWER", _
        "VTIndi80.CVolatilityBreakoutBands", "Indicator", "", "", "H,L,C", _
         Editor.CProperty.enuLongsShorts.Longs)> _
    Public Function VolatilityBreakoutLower( _
            ByVal nPeriods As Integer, _
            ByVal fPercent As Single) As Single()

        Dim strStackTrace As String = String.Empty

        Try
            Return VolatilityBreakoutLower( _
                    SymbolData.ArrHigh, _
                    SymbolData.ArrLow, _
                    SymbolData.ArrClose, _
                    nPeriods, _
                    fPercent)
        Catch ex As System.Exception When FilterNativeException(IntPtr.Zero, strStackTrace)
            LogError(ex, Err.Number, Err.Description, _
                    ex.StackTrace & vbCrLf & vbCrLf & _
                    "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strStackTrace, False)
        End Try
    End Function

    ''' <summary>
    ''' indVolatilityBreakoutRange computes both bands in one call. This overload keeps only the
    ''' array in the second output position and discards the first.
    ''' </summary>
    <Editor.COTLanguageFunctions()> _
    <Editor.CProperty("VTYB_LOWER", _
            "VTIndi80.CVolatilityBreakoutBands", "Indicator", "", "", "H,L,C", _
             Editor.CProperty.enuLongsShorts.Longs)> _
    Public Function VolatilityBreakoutLower( _
            ByVal afHigh As Single(), _
            ByVal afLow As Single(), _
            ByVal afClose As Single(), _
            ByVal nPeriods As Integer, _
            ByVal fRange As Single) As Single()

        Dim strStackTrace As String = String.Empty

        Try
            ' arrUpperData exists only to fill the upper-band slot of the call; its contents are
            ' never read or cleaned here.
            Dim arrUpperData() As Single
            Dim arrNewData() As Single
            Dim nStart As Integer
            Dim nEnd As Integer

            'Set our start/end bar to 0
            'The .td engine works the same way
            nStart = 0
            ' The range is taken from afHigh, because this indicator has no open array to measure.
            nEnd = afHigh.Length

            'Call our function to perform the calculation
            If (moIndicators.indVolatilityBreakoutRange(nStart, nEnd, afHigh, afLow, afClose, nPeriods, fRange, arrUpperData, arrNewData, Nothing)) Then
                'good calculation
                If Not VTIndi80.CIndicatorLib.CleanData(arrNewData) Then
                    ' Only the returned lower band is cleaned; the discarded upper band is never
                    ' passed to CleanData.
                    _SetVBAFailure(True)
                End If
            Else
                'bad calculation, flag it as bad
                _SetVBAFailure(True)
                ' A zero-filled lower band of the high-array length stands in for the series when
                ' indVolatilityBreakoutRange reports failure.
                ReDim arrNewData(afHigh.Length - 1)
            End If

            Return arrNewData

        Catch ex As System.Exception When FilterNativeException(IntPtr.Zero, strStackTrace)
            LogError(ex, Err.Number, Err.Description, _
                    ex.StackTrace & vbCrLf & vbCrLf & _
                    "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strStackTrace, False)
        End Try
    End Function


    ''' <summary>
    ''' Takes the same inputs and forwards them the same way as VolatilityBreakoutLower, but its
    ''' attribute carries enuLongsShorts.None where the lower band has Longs.
    ''' </summary>
    <Editor.COTLanguageFunctions()> _
    <Editor.CProperty("VTYB_UPPER", _
            "VTIndi80.CVolatilityBreakoutBands", "Indicator", "", "", "H,L,C", _
             Editor.CProperty.enuLongsShorts.None)> _
    Public Function VolatilityBreakoutUpper( _
            ByVal nPeriods As Integer, _
            ByVal fRange As Single) As Single()

        Dim strStackTrace As String = String.Empty

        Try
            Return VolatilityBreakoutUpper( _
                    SymbolData.ArrHigh, _
                    SymbolData.ArrLow, _
                    SymbolData.ArrClose, _
                    nPeriods, _
                    fRange)
        Catch ex As System.Exception When FilterNativeException(IntPtr.Zero, strStackTrace)
            LogError(ex, Err.Number, Err.Description, _
                    ex.StackTrace & vbCrLf & vbCrLf & _
                    "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strStackTrace, False)
        End Try
    End Function


    ''' <summary>
    ''' Mirror of the lower-band overload, with the same call to indVolatilityBreakoutRange. Here
    ''' arrNewData sits in the first output slot and arrLowerData in the second, so swapping those
    ''' two arguments would swap which band is returned. The trailing Nothing is passed the same way
    ''' in both overloads.
    ''' </summary>
    <Editor.COTLanguageFunctions()> _
    <Editor.CProperty("VTYB_UPPER", _
            "VTIndi80.CVolatilityBreakoutBands", "Indicator", "", "", "H,L,C", _
             Editor.CProperty.enuLongsShorts.None)> _
    Public Function VolatilityBreakoutUpper( _
            ByVal afHigh As Single(), _
            ByVal afLow As Single(), _
            ByVal afClose As Single(), _
            ByVal nPeriods As Integer, _
            ByVal fRange As Single) As Single()

        Dim strStackTrace As String = String.Empty

        Try
            Dim arrNewData() As Single
            ' Receives the lower band, which this overload ignores.
            Dim arrLowerData() As Single
            Dim nStart As Integer
            Dim nEnd As Integer

            'Set our start/end bar to 0
            'The .td engine works the same way
            nStart = 0
            nEnd = afHigh.Length

            'Call our function to perform the calculation
            If (moIndicators.indVolatilityBreakoutRange(nStart, nEnd, afHigh, afLow, afClose, nPeriods, fRange, arrNewData, arrLowerData, Nothing)) Then
                'good calculation
                If Not VTIndi80.CIndicatorLib.CleanData(arrNewData) Then
                    _SetVBAFailure(True)
                End If
            Else
                'bad calculation, flag it as bad
                _SetVBAFailure(True)
                ' The placeholder here is the upper band, sized from afHigh just like its
                ' lower-band counterpart.
                ReDim arrNewData(afHigh.Length - 1)
            End If

            Return arrNewData

        Catch ex As System.Exception When FilterNativeException(IntPtr.Zero, strStackTrace)
            LogError(ex, Err.Number, Err.Description, _
                    ex.StackTrace & vbCrLf & vbCrLf & _
                    "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strStackTrace, False)
        End Try
    End Function


    ''' <summary>
    ''' Reads high, low and close, the "H,L,C" fields its attribute lists, and passes both period
    ''' settings through unchanged and in the same order.
    ''' </summary>
    <Editor.CProperty("VTY_PRICE", _
            "VTIndi80.CVolatilityPriceRatio", "Indicator", "", "", "H,L,C", _
             Editor.CProperty.enuLongsShorts.Shorts)> _
    <Editor.COTLanguageFunctions()> _
    Public Function VolatilityPriceRatio( _
            ByVal nPeriods1 As Integer, _
            ByVal nPeriods2 As Integer) As Single()

        Dim strStackTrace As String = String.Empty

        Try
            Return VolatilityPriceRatio( _
                    SymbolData.ArrHigh, _
                    SymbolData.ArrLow, _
                    SymbolData.ArrClose, _
                    nPeriods1, _
                    nPeriods2)
        Catch ex As System.Exception When FilterNativeException(IntPtr.Zero, strStackTrace)
            LogError(ex, Err.Number, Err.Description, _
                    ex.StackTrace & vbCrLf & vbCrLf & _
                    "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strStackTrace, False)
        End Try
    End Function

    ''' <summary>
    ''' Both period counts reach indVolatilityPriceRatio exactly as received; this wrapper does not
    ''' check their values or their order.
    ''' </summary>
    <Editor.COTLanguageFunctions()> _
    <Editor.CProperty("VTY_PRICE", _
            "VTIndi80.CVolatilityPriceRatio", "Indicator", "", "", "H,L,C", _
             Editor.CProperty.enuLongsShorts.Shorts)> _
    Public Function VolatilityPriceRatio( _
            ByVal afHigh As Single(), _
            ByVal afLow As Single(), _
            ByVal afClose As Single(), _
            ByVal nPeriods1 As Integer, _
            ByVal nPeriods2 As Integer) As Single()

        Dim strStackTrace As String = String.Empty

        Try
            Dim arrNewData() As Single
            Dim nStart As Integer
            Dim nEnd As Integer

            'Set our start/end bar to 0
            'The .td engine works the same way
            nStart = 0
            ' The range comes from afHigh; afLow and afClose are assumed to cover it, since
            ' nothing here checks their lengths.
            nEnd = afHigh.Length

            'Call our function to perform the calculation
            If (moIndicators.indVolatilityPriceRatio(nStart, nEnd, afHigh, afLow, afClose, nPeriods1, nPeriods2, arrNewData)) Then
                'good calculation
                If Not VTIndi80.CIndicatorLib.CleanData(arrNewData) Then
                    _SetVBAFailure(True)
                End If
            Else
                'bad calculation, flag it as bad
                _SetVBAFailure(True)
                ' With a 30-bar afHigh, the failure result is 30 zeros, whatever the period
                ' settings were.
                ReDim arrNewData(afHigh.Length - 1)
            End If

            Return arrNewData

        Catch ex As System.Exception When FilterNativeException(IntPtr.Zero, strStackTrace)
            LogError(ex, Err.Number, Err.Description, _
                    ex.StackTrace & vbCrLf & vbCrLf & _
                    "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strStackTrace, False)
        End Try
    End Function

    ''' <summary>
    ''' Short form with a single period setting; it takes high, low and close from SymbolData in
    ''' that order.
    ''' </summary>
    <Editor.CProperty("VTY_RATIO", _
            "VTIndi80.CVolatilityRatio", "Indicator", "", "", "H,L,C", _
             Editor.CProperty.enuLongsShorts.Shorts)> _
    <Editor.COTLanguageFunctions()> _
    Public Function VolatilityRatio( _
            ByVal nPeriods As Integer) As Single()

        Dim strStackTrace As String = String.Empty

        Try
            Return VolatilityRatio( _
                    SymbolData.ArrHigh, _
                    SymbolData.ArrLow, _
                    SymbolData.ArrClose, _
                    nPeriods)
        Catch ex As System.Exception When FilterNativeException(IntPtr.Zero, strStackTrace)
            LogError(ex, Err.Number, Err.Description, _
                    ex.StackTrace & vbCrLf & vbCrLf & _
                    "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strStackTrace, False)
        End Try
    End Function

    ''' <summary>
    ''' Same shape as the other three-array overloads: one calculation call, a clean on success, and
    ''' a zero array of afHigh's length on failure.
    ''' </summary>
    <Editor.CProperty("VTY_RATIO", _
            "VTIndi80.CVolatilityRatio", "Indicator", "", "", "H,L,C", _
             Editor.CProperty.enuLongsShorts.Shorts)> _
    <Editor.COTLanguageFunctions()> _
    Public Function VolatilityRatio( _
            ByVal afHigh As Single(), _
            ByVal afLow As Single(), _
            ByVal afClose As Single(), _
            ByVal nPeriods As Integer) As Single()

        Dim strStackTrace As String = String.Empty

        Try
            Dim arrNewData() As Single
            Dim nStart As Integer
            Dim nEnd As Integer

            'Set our start/end bar to 0
            'The .td engine works the same way
            nStart = 0
            nEnd = afHigh.Length

            'Call our function to perform the calculation
            If (moIndicators.indVolatilityRatio(nStart, nEnd, afHigh, afLow, afClose, nPeriods, arrNewData)) Then
                'good calculation
                If Not VTIndi80.CIndicatorLib.CleanData(arrNewData) Then
                    _SetVBAFailure(True)
                End If
            Else
                'bad calculation, flag it as bad
                _SetVBAFailure(True)
                ' The failure flag is set before the placeholder is built, so a script sees both
                ' the flag and an array of the right length.
                ReDim arrNewData(afHigh.Length - 1)
            End If

            Return arrNewData

        Catch ex As System.Exception When FilterNativeException(IntPtr.Zero, strStackTrace)
            LogError(ex, Err.Number, Err.Description, _
                    ex.StackTrace & vbCrLf & vbCrLf & _
                    "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strStackTrace, False)
        End Try
    End Function


    ''' <summary>
    ''' Reads all five series the attribute lists as "O,H,L,C,V", adding volume to the four price
    ''' arrays, and forwards a single period setting.
    ''' </summary>
    <Editor.COTLanguageFunctions()> _
    <Editor.CProperty("VACC", _
             "VTIndi80.CVolAccumulation", "Indicator", "", "", "O,H,L,C,V", _
              Editor.CProperty.enuLongsShorts.Shorts)> _
    Public Function VolumeAccumulation(ByVal nPeriods As Integer) As Single()

        Dim strStackTrace As String = String.Empty

        Try
            Return VolumeAccumulation( _
                SymbolData.ArrOpen, _
                SymbolData.ArrHigh, _
                SymbolData.ArrLow, _
                SymbolData.ArrClose, _
                SymbolData.ArrVolume, _
                nPeriods)
        Catch ex As System.Exception When FilterNativeException(IntPtr.Zero, strStackTrace)
            LogError(ex, Err.Number, Err.Description, _
                    ex.StackTrace & vbCrLf & vbCrLf & _
                    "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strStackTrace, False)
        End Try
    End Function


    ''' <summary>
    ''' The only overload in this module that passes an extra integer option to its calculation; see
    ''' nFlag below.
    ''' </summary>
    <Editor.CProperty("VACC", _
            "VTIndi80.CVolAccumulation", "Indicator", "", "", "O,H,L,C,V", _
             Editor.CProperty.enuLongsShorts.Shorts)> _
    <Editor.COTLanguageFunctions()> _
    Public Function VolumeAccumulation( _
            ByVal afOpen As Single(), _
            ByVal afHigh As Single(), _
            ByVal afLow As Single(), _
            ByVal afClose As Single(), _
            ByVal afVolume As Single(), _
            ByVal nPeriods As Integer) As Single()

        Dim strStackTrace As String = String.Empty

        Try
            Dim arrNewData() As Single
            Dim nStart As Integer
            ' nFlag is always 0 when passed to indVolAccumulation, and no overload lets a script
            ' choose another value.
            Dim nFlag As Integer
            Dim nEnd As Integer

            'Set our start/end bar to 0
            nStart = 0
            nFlag = 0
            ' The range again comes from afOpen; none of the four other arrays, including
            ' afVolume, is compared with it here.
            nEnd = afOpen.Length

            'Call our function to perform the calculation
            If (moIndicators.indVolAccumulation(nStart, nEnd, afOpen, afHigh, afLow, afClose, afVolume, nPeriods, nFlag, arrNewData)) Then
                'good calculation
                If Not VTIndi80.CIndicatorLib.CleanData(arrNewData) Then
                    _SetVBAFailure(True)
                End If
            Else
                'bad calculation, flag it as bad
                _SetVBAFailure(True)
                ' The fallback length follows afOpen too, so a failed call still returns one zero
                ' for each open value.
                ReDim arrNewData(afOpen.Length - 1)
            End If

            Return arrNewData

        Catch ex As System.Exception When FilterNativeException(IntPtr.Zero, strStackTrace)
            LogError(ex, Err.Number, Err.Description, _
                    ex.StackTrace & vbCrLf & vbCrLf & _
                    "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strStackTrace, False)
        End Try
    End Function


    ''' <summary>
    ''' Short form that reads only the volume series, matching the "V" field list in its attribute.
    ''' </summary>
    <Editor.COTLanguageFunctions()> _
    <Editor.CProperty("VOSC", _
            "VTIndi80.CVolOsc", "Indicator", "", "", "V", _
             Editor.CProperty.enuLongsShorts.Shorts)> _
    Public Function VolumeOscillator( _
            ByVal nPeriods1 As Integer, _
            ByVal nPeriods2 As Integer) As Single()

        Dim strStackTrace As String = String.Empty

        Try
            Return VolumeOscillator( _
                    SymbolData.ArrVolume, _
                    nPeriods1, _
                    nPeriods2)
        Catch ex As System.Exception When FilterNativeException(IntPtr.Zero, strStackTrace)
            LogError(ex, Err.Number, Err.Description, _
                    ex.StackTrace & vbCrLf & vbCrLf & _
                    "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strStackTrace, False)
        End Try
    End Function

    ''' <summary>
    ''' In this form afData can be any single series passed by the script, not only volume; the
    ''' calculation receives whatever array is given.
    ''' </summary>
    <Editor.CProperty("VOSC", _
            "VTIndi80.CVolOsc", "Indicator", "", "", "V", _
             Editor.CProperty.enuLongsShorts.Shorts)> _
    <Editor.COTLanguageFunctions()> _
    Public Function VolumeOscillator( _
        ByVal afData As Single(), _
        ByVal nPeriods1 As Integer, _
        ByVal nPeriods2 As Integer) As Single()

        Dim strStackTrace As String = String.Empty

        Try
            Dim arrNewData() As Single
            Dim nStart As Integer
            Dim nEnd As Integer

            nStart = 0
            ' The range covers every element of afData, from 0 to its length.
            nEnd = afData.Length

            ' Both period counts go to indVolOsc in the order received; this wrapper does not
            ' check their relative sizes.
            If (moIndicators.indVolOsc(nStart, nEnd, afData, nPeriods1, nPeriods2, arrNewData)) Then
                'good calculation
                If Not VTIndi80.CIndicatorLib.CleanData(arrNewData) Then
                    _SetVBAFailure(True)
                End If
            Else
                'bad calculation, flag it as bad
                _SetVBAFailure(True)
                ' An empty afData gives a zero-length result here, because of the ReDim bound of
                ' -1.
                ReDim arrNewData(afData.Length - 1)
            End If

            Return arrNewData

        Catch ex As System.Exception When FilterNativeException(IntPtr.Zero, strStackTrace)
            LogError(ex, Err.Number, Err.Description, _
                    ex.StackTrace & vbCrLf & vbCrLf & _
                    "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strStackTrace, False)
        End Try
    End Function

    ''' <summary>
    ''' Reads close and volume, the "C,V" pair its attribute lists, and forwards one period setting.
    ''' </summary>
    <Editor.COTLanguageFunctions()> _
    <Editor.CProperty("VPTR", _
            "VTIndi80.CVolPriceTrend", "Indicator", "", "", "C,V", _
             Editor.CProperty.enuLongsShorts.Shorts)> _
    Public Function VolumePriceTrend( _
            ByVal nPeriods As Integer) As Single()

        Dim strStackTrace As String = String.Empty

        Try
            Return VolumePriceTrend( _
                    SymbolData.ArrClose, _
                    SymbolData.ArrVolume, _
                    nPeriods)
        Catch ex As System.Exception When FilterNativeException(IntPtr.Zero, strStackTrace)
            LogError(ex, Err.Number, Err.Description, _
                    ex.StackTrace & vbCrLf & vbCrLf & _
                    "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strStackTrace, False)
        End Try
    End Function

    ''' <summary>
    ''' Takes the close array first and the volume array second, the order indVolumePriceTrend
    ''' receives them in.
    ''' </summary>
    <Editor.COTLanguageFunctions()> _
    <Editor.CProperty("VPTR", _
            "VTIndi80.CVolPriceTrend", "Indicator", "", "", "C,V", _
             Editor.CProperty.enuLongsShorts.Shorts)> _
    Public Function VolumePriceTrend( _
            ByVal afClose As Single(), _
            ByVal afVolume As Single(), _
            ByVal nPeriods As Integer) As Single()

        Dim strStackTrace As String = String.Empty

        Try
            Dim arrNewData() As Single
            Dim nStart As Integer
            Dim nEnd As Integer

            nStart = 0
            ' nEnd is the close count; afVolume is assumed to be at least as long, since nothing
            ' here checks it.
            nEnd = afClose.Length

            If (moIndicators.indVolumePriceTrend(nStart, nEnd, afClose, afVolume, nPeriods, arrNewData)) Then
                'good calculation
                If Not VTIndi80.CIndicatorLib.CleanData(arrNewData) Then
                    _SetVBAFailure(True)
                End If
            Else
                'bad calculation, flag it as bad
                _SetVBAFailure(True)
                ' The placeholder follows afClose's length, so it matches the range passed to the
                ' calculation.
                ReDim arrNewData(afClose.Length - 1)
            End If

            Return arrNewData

        Catch ex As System.Exception When FilterNativeException(IntPtr.Zero, strStackTrace)
            LogError(ex, Err.Number, Err.Description, _
                    ex.StackTrace & vbCrLf & vbCrLf & _
                    "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strStackTrace, False)
        End Try
    End Function

    ''' <summary>
    ''' Takes no settings at all; the short form only gathers high, low and close from SymbolData.
    ''' </summary>
    <Editor.CProperty("WCLOSE", _
             "VTIndi80.CWeightedClose", "Indicator", "", "", "H,L,C", _
              Editor.CProperty.enuLongsShorts.Shorts)> _
    <Editor.COTLanguageFunctions()> _
    Public Function WeightedClose() As Single()

        Dim strStackTrace As String = String.Empty

        Try
            Return WeightedClose( _
                    SymbolData.ArrHigh, _
                    SymbolData.ArrLow, _
                    SymbolData.ArrClose)
        Catch ex As System.Exception When FilterNativeException(IntPtr.Zero, strStackTrace)
            LogError(ex, Err.Number, Err.Description, _
                    ex.StackTrace & vbCrLf & vbCrLf & _
                    "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strStackTrace, False)
        End Try
    End Function

    ''' <summary>
    ''' indWeightedClose receives just the range and the three arrays, with no period argument.
    ''' </summary>
    <Editor.COTLanguageFunctions()> _
    <Editor.CProperty("WCLOSE", _
            "VTIndi80.CWeightedClose", "Indicator", "", "", "H,L,C", _
             Editor.CProperty.enuLongsShorts.Shorts)> _
    Public Function WeightedClose( _
        ByVal afHigh As Single(), _
        ByVal afLow As Single(), _
        ByVal afClose As Single()) As Single()

        Dim strStackTrace As String = String.Empty

        Try
            Dim arrNewData() As Single
            Dim nStart As Integer
            Dim nEnd As Integer

            nStart = 0
            ' The range uses afHigh's length, just as the other high/low/close overloads do.
            nEnd = afHigh.Length

            If (moIndicators.indWeightedClose(nStart, nEnd, afHigh, afLow, afClose, arrNewData)) Then
                'good calculation
                If Not VTIndi80.CIndicatorLib.CleanData(arrNewData) Then
                    _SetVBAFailure(True)
                End If
            Else
                'bad calculation, flag it as bad
                _SetVBAFailure(True)
                ' A failed calculation here still yields one zero for each high value.
                ReDim arrNewData(afHigh.Length - 1)
            End If

            Return arrNewData

        Catch ex As System.Exception When FilterNativeException(IntPtr.Zero, strStackTrace)
            LogError(ex, Err.Number, Err.Description, _
                    ex.StackTrace & vbCrLf & vbCrLf & _
                    "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strStackTrace, False)
        End Try
    End Function


    ''' <summary>
    ''' Its attribute registers the name "ATR" together with the class CWildersVolatility, while the
    ''' method itself is named WildersVolatility; the short form reads high, low and close.
    ''' </summary>
    <Editor.COTLanguageFunctions()> _
    <Editor.CProperty("ATR", _
            "VTIndi80.CWildersVolatility", "Indicator", "", "", "H,L,C", _
             Editor.CProperty.enuLongsShorts.Shorts)> _
    Public Function WildersVolatility( _
            ByVal nPeriods As Integer) As Single()

        Dim strStackTrace As String = String.Empty
        Try
            Return WildersVolatility( _
                    SymbolData.ArrHigh, _
                    SymbolData.ArrLow, _
                    SymbolData.ArrClose, _
                    nPeriods)
        Catch ex As System.Exception When FilterNativeException(IntPtr.Zero, strStackTrace)
            LogError(ex, Err.Number, Err.Description, _
                    ex.StackTrace & vbCrLf & vbCrLf & _
                    "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strStackTrace, False)
        End Try
    End Function

    ''' <summary>
    ''' Follows the same pattern as the other three-array wrappers, passing nPeriods straight to
    ''' indWildersVolatility.
    ''' </summary>
    <Editor.COTLanguageFunctions()> _
    <Editor.CProperty("ATR", _
            "VTIndi80.CWildersVolatility", "Indicator", "", "", "H,L,C", _
             Editor.CProperty.enuLongsShorts.Shorts)> _
    Public Function WildersVolatility( _
            ByVal afHigh As Single(), _
            ByVal afLow As Single(), _
            ByVal afClose As Single(), _
            ByVal nPeriods As Integer) As Single()

        Dim strStackTrace As String = String.Empty

        Try
            Dim arrNewData() As Single
            Dim nStart As Integer
            Dim nEnd As Integer

            nStart = 0
            nEnd = afHigh.Length

            ' The success test depends only on the Boolean that indWildersVolatility returns; the
            ' contents of arrNewData are judged afterwards by CleanData.
            If (moIndicators.indWildersVolatility(nStart, nEnd, afHigh, afLow, afClose, nPeriods, arrNewData)) Then
                'good calculation
                If Not VTIndi80.CIndicatorLib.CleanData(arrNewData) Then
                    _SetVBAFailure(True)
                End If
            Else
                'bad calculation, flag it as bad
                _SetVBAFailure(True)
                ' The zero-filled array is built only on this path; the clean-failure path above
                ' returns the calculated data instead.
                ReDim arrNewData(afHigh.Length - 1)
            End If

            Return arrNewData

        Catch ex As System.Exception When FilterNativeException(IntPtr.Zero, strStackTrace)
            ' As in every array overload, a handled exception ends with Nothing being returned,
            ' not the zero-filled array of the failed-calculation path.
            LogError(ex, Err.Number, Err.Description, _
                    ex.StackTrace & vbCrLf & vbCrLf & _
                    "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strStackTrace, False)
        End Try
    End Function


End Module
