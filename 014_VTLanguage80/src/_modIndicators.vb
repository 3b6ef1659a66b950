' Exposes technical indicators as functions of a scripting language, and most come as a pair of
' overloads. One overload reads the current symbol's price arrays from SymbolData and forwards
' them. The other calls the indicator library stored by _Initialize over the whole array, from 0
' to the array length. A successful result goes through CIndicatorLib.CleanData. A failed
' calculation sets _SetVBAFailure(True) and returns a zero-filled array the size of the input
' instead. _Initialize must run before any indicator call, because the library reference starts as
' Nothing, and ParamsInfo keeps a per-key cache of parameter descriptions in which the first value
' set for a key is kept.
Option Strict Off

Option Explicit On
Imports Microsoft.VisualBasic
Imports System.Math
Imports System.Runtime.InteropServices
Imports VTBase80
Imports VTIndi80
Imports VTUtility80
Imports Utility.ModuleCore
Imports Utility.ModuleFinMath
<CLSCompliant(False)> _
Partial Public Module _modIndicators
    ''' <summary>
    ''' Equals the most negative finite Single value, about -3.4 times ten to the 38th.
    ''' </summary>
    Const FLT_FLOOR As Single = -3.402823466E+38
    ''' <summary>
    ''' Every array overload calls through this engine. It stays Nothing until _Initialize assigns
    ''' it, so an indicator called before that fails at the library call inside its Try block.
    ''' </summary>
    Private moIndicators As CIndicatorLibBase
    Private moSeasonality As New CSeasonalityIndicator
    Private moNetLongs As New CCOTNetLongs
    Private moCOTIndex As New CCOTIndex
    ''' <summary>
    ''' Parameter descriptions keyed by string, filled only through the ParamsInfo setter.
    ''' SortedList rejects a duplicate key on Add, which is why the setter tests ContainsKey first.
    ''' </summary>
    Private moParamsList As New SortedList


    <CLSCompliant(False)> _
    Public Sub _Initialize(ByVal oIndicators As CIndicatorLibBase)
        ' sTrace starts empty and is handed to FilterNativeException, which decides in the When
        ' clause whether the exception is caught here. Whatever text sTrace holds afterwards is
        ' appended to the logged stack trace.
        Dim sTrace As String = String.Empty

        Try

            ' Stores the caller's reference. Calling _Initialize again replaces the library used
            ' by every later indicator call in this module.
            moIndicators = oIndicators

        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sTrace)
            ' Err.Number and Err.Description reflect the caught exception because VB sets Err on
            ' entering a Catch block. When the filter returns False, nothing is logged here and
            ' the exception propagates to the caller.
            Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sTrace, False)
        End Try
    End Sub

    Public Property ParamsInfo(ByVal sKey As String) As ParameterInfo()
        Get
            Dim sTrace As String = String.Empty

            Try

                ' An unknown key yields Nothing rather than an exception, so callers must test the
                ' result. A Nothing key makes ContainsKey throw ArgumentNullException, which then
                ' goes through the filter below.
                If moParamsList.ContainsKey(sKey) Then
                    ' SortedList returns Object, and Option Strict Off lets it convert implicitly
                    ' to ParameterInfo() here. The setter is the only writer, and it stores
                    ' CopyParamInfo results.
                    Return moParamsList(sKey)
                Else
                    Return Nothing
                End If

            Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sTrace)
                ' After a logged exception the getter falls through without a Return and yields
                ' Nothing, the same result as an unknown key.
                Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sTrace, False)
            End Try
        End Get

        Set(ByVal Value As ParameterInfo())
            ' The first write wins: assigning to a key that already exists is silently ignored,
            ' and this module has no way to replace or remove an entry. The setter has no Try
            ' block, so its exceptions reach the caller directly.
            If Not (moParamsList.ContainsKey(sKey)) Then
                ' Stores the result of CopyParamInfo, not Value itself.
                moParamsList.Add(sKey, CopyParamInfo(Value))
            End If
        End Set
    End Property

    <CLSCompliant(False)> _
    Public ReadOnly Property _IndicatorLibBase() As CIndicatorLibBase
        Get
            Dim sTrace As String = String.Empty

            Try

                ' Returns Nothing until _Initialize has run.
                Return moIndicators

            Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sTrace)
                Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sTrace, False)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Both overloads of each indicator carry identical attributes. The short form supplies bars
    ''' from SymbolData, and the array form does the work.
    ''' </summary>
    <Editor.CProperty("AD", "VTIndi80.CAccumDist", "Indicator", "", "", "H,L,C,V", Editor.CProperty.enuLongsShorts.enuLongOrShort)> _
    <Editor.COTLanguageFunctions()> _
    Public Function AccumulationDistribution() As Single()
        Dim sTrace As String = String.Empty

        Try

            ' Passes high, low, close and volume in that order. If the array overload logs an
            ' exception it returns Nothing, and so does this call.
            Return AccumulationDistribution(SymbolData.ArrHigh(), SymbolData.ArrLow(), SymbolData.ArrClose(), SymbolData.ArrVolume())

        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sTrace)
            ' When this catch runs, the function ends without a Return, so the caller receives
            ' Nothing instead of an array.
            Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sTrace, False)
        End Try
    End Function

    <Editor.CProperty("AD", "VTIndi80.CAccumDist", "Indicator", "", "", "H,L,C,V", Editor.CProperty.enuLongsShorts.enuLongOrShort)> _
    <Editor.COTLanguageFunctions()> _
    Public Function AccumulationDistribution( _
                ByVal afHigh() As Single, _
                ByVal afLow() As Single, _
                ByVal afClose() As Single, _
                ByVal afVolume() As Single _
                            ) As Single()

        Dim sTrace As String = String.Empty

        Try

            ' Starts as Nothing. When indAccumDist reports success, it is the source of the output
            ' array.
            Dim afValue As Single()
            ' Assigning Nothing to an Integer gives 0. Both bounds are set explicitly just below.
            Dim nLow As Integer = Nothing
            Dim nHigh As Integer = Nothing

            nLow = 0
            ' The range always spans the whole input: for 250 bars, nLow is 0 and nHigh is 250.
            ' Only afHigh's length is used, so the other three arrays are not checked against it.
            nHigh = afHigh.Length

            If moIndicators.indAccumDist(nLow, nHigh, afHigh, afLow, afClose, afVolume, afValue) Then
                ' The array is returned as computed even when CleanData reports False. Only the
                ' failure flag separates this case from a clean result.
                If (CIndicatorLib.CleanData(afValue) = False) Then Call _SetVBAFailure(True)
            Else
                Call _SetVBAFailure(True)
                ' On failure the caller still gets one value per input bar. With 250 bars, ReDim
                ' afValue(249) creates indices 0 to 249, giving 250 zeros, so indexing by bar
                ' position stays in range.
                ReDim afValue(afHigh.Length - 1)
            End If

            Return afValue

        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sTrace)
            Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sTrace, False)
        End Try
    End Function


    <Editor.CProperty("ASWING", "VTIndi80.CAccumulationSwingIndex", "Indicator", "", "", "O,H,L,C", Editor.CProperty.enuLongsShorts.enuLongOrShort)> _
    <Editor.COTLanguageFunctions()> _
    Public Function AccumulationSwingIndex(ByVal nPeriods As Integer, ByVal fLimitMove As Single) As Single()
        Dim sTrace As String = String.Empty

        Try

            ' Open, high, low and close come from the current symbol, and the period count and
            ' limit move are passed through unchanged.
            Return AccumulationSwingIndex(SymbolData.ArrOpen, SymbolData.ArrHigh, SymbolData.ArrLow, SymbolData.ArrClose, nPeriods, fLimitMove)

        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sTrace)
            Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sTrace, False)
        End Try
    End Function

    <Editor.CProperty("ASWING", "VTIndi80.CAccumulationSwingIndex", "Indicator", "", "", "O,H,L,C", Editor.CProperty.enuLongsShorts.enuLongOrShort)> _
    <Editor.COTLanguageFunctions()> _
    Public Function AccumulationSwingIndex( _
            ByVal afOpen() As Single, _
            ByVal afHigh() As Single, _
            ByVal afLow() As Single, _
            ByVal afClose() As Single, _
            ByVal nPeriods As Integer, _
            ByVal fLimitMove As Single _
            ) As Single()
        Dim sTrace As String = String.Empty

        Try

            Dim afValue As Single()
            Dim nLow As Integer = Nothing
            Dim nHigh As Integer = Nothing

            nLow = 0
            ' The open series sets the bar count for this indicator.
            nHigh = afOpen.Length

            ' This wrapper does not validate nPeriods or fLimitMove; both reach the library
            ' exactly as given.
            If moIndicators.indAccumulationSwingIndex( _
                nLow, nHigh, _
                afOpen, afHigh, afLow, afClose, _
                nPeriods, fLimitMove, _
                afValue) Then
                If (CIndicatorLib.CleanData(afValue) = False) Then Call _SetVBAFailure(True)
            Else
                Call _SetVBAFailure(True)
                ' The zero-filled fallback is sized from afOpen, the same length used for nHigh.
                ReDim afValue(afOpen.Length - 1)
            End If

            Return afValue

        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sTrace)
            Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sTrace, False)
        End Try
    End Function

    <Editor.COTLanguageFunctions()> _
    <Editor.CProperty("ADX", "VTIndi80.CADX", "Indicator", "", "", "H,L,C", Editor.CProperty.enuLongsShorts.enuLongOrShort)> _
    Public Function AverageDirectionalMovementIndex(ByVal nPeriods As Integer) As Single()
        Dim sTrace As String = String.Empty

        Try

            Return AverageDirectionalMovementIndex(SymbolData.ArrHigh, SymbolData.ArrLow, SymbolData.ArrClose, nPeriods)

        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sTrace)
            Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sTrace, False)
        End Try
    End Function

    <Editor.COTLanguageFunctions()> _
    <Editor.CProperty("ADX", "VTIndi80.CADX", "Indicator", "", "", "H,L,C", Editor.CProperty.enuLongsShorts.enuLongOrShort)> _
    Public Function AverageDirectionalMovementIndex( _
            ByVal afHigh() As Single, _
            ByVal afLow() As Single, _
            ByVal afClose() As Single, _
            ByVal nPeriods As Integer _
            ) As Single()
        Dim sTrace As String = String.Empty

        Try
            ' indADX fills four series in one call, but only afValue is returned. The directional
            ' indicators and the rating series are discarded.
            Dim afValue As Single()
            Dim afPositiveDI As Single()
            Dim afNegativeDI As Single()
            Dim afADXR As Single()
            Dim nLow As Integer = Nothing
            Dim nHigh As Integer = Nothing

            nLow = 0
            nHigh = afHigh.Length


            ' The output slots after nPeriods are, in order, afValue, afPositiveDI, afADXR and
            ' afNegativeDI. AverageDirectionalMovementRating passes its locals in a different
            ' order, so compare both calls before changing either.
            If moIndicators.indADX(nLow, nHigh, _
                                afHigh, afLow, afClose, _
                                nPeriods, afValue, _
                                afPositiveDI, _
                                afADXR, afNegativeDI) Then
                ' Only the returned series is passed to CleanData; the discarded outputs are never
                ' checked.
                If (CIndicatorLib.CleanData(afValue) = False) Then Call _SetVBAFailure(True)
            Else
                Call _SetVBAFailure(True)
                ReDim afValue(afHigh.Length - 1)
            End If

            Return afValue

        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sTrace)
            Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sTrace, False)
        End Try
    End Function

    ''' <summary>
    ''' Uses the same CADX class and indADX call as ADX, but is tagged enuNone rather than
    ''' enuLongOrShort.
    ''' </summary>
    <Editor.COTLanguageFunctions()> _
    <Editor.CProperty("ADX_R", "VTIndi80.CADX", "Indicator", "", "", "H,L,C", Editor.CProperty.enuLongsShorts.enuNone)> _
    Public Function AverageDirectionalMovementRating(ByVal nPeriods As Integer) As Single()
        Dim sTrace As String = String.Empty

        Try

            Return AverageDirectionalMovementRating(SymbolData.ArrHigh, SymbolData.ArrLow, SymbolData.ArrClose, nPeriods)

        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sTrace)
            Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sTrace, False)
        End Try
    End Function

    <Editor.COTLanguageFunctions()> _
    <Editor.CProperty("ADX_R", "VTIndi80.CADX", "Indicator", "", "", "H,L,C", Editor.CProperty.enuLongsShorts.enuNone)> _
    Public Function AverageDirectionalMovementRating( _
        ByVal afHigh() As Single, _
        ByVal afLow() As Single, _
        ByVal afClose() As Single, _
        ByVal nPeriods As Integer _
        ) As Single()
        Dim sTrace As String = String.Empty

        Try
            Dim afValue As Single()
            Dim afPositiveDI As Single()
            Dim afNegativeDI As Single()
            Dim afADXR As Single()
            Dim nLow As Integer = Nothing
            Dim nHigh As Integer = Nothing

            nLow = 0
            nHigh = afHigh.Length

            ' Here afValue sits in the second output slot, the one AverageDirectionalMovementIndex
            ' stores in afPositiveDI, while the first slot goes to a local that is discarded. This
            ' function therefore returns whatever indADX writes second.
            If moIndicators.indADX(nLow, nHigh, _
                                afHigh, afLow, afClose, _
                                nPeriods, afPositiveDI, _
                                afValue, _
                                afADXR, _
                                afNegativeDI) Then
                If (CIndicatorLib.CleanData(afValue) = False) Then Call _SetVBAFailure(True)
            Else
                Call _SetVBAFailure(True)
                ReDim afValue(afHigh.Length - 1)
            End If

            Return afValue

        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sTrace)
            Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sTrace, False)
        End Try
    End Function

    <Editor.CProperty("AR_DOWN", "VTIndi80.CAroon", "Indicator", "", "", "C", Editor.CProperty.enuLongsShorts.enuShortOnly)> _
    <Editor.COTLanguageFunctions()> _
    Public Function AroonDown(ByVal nPeriods As Integer) As Single()
        Dim sTrace As String = String.Empty

        Try

            ' Only closes are read from SymbolData, matching the "C" field list in the attribute.
            Return AroonDown(SymbolData.ArrClose(), _
                             nPeriods)

        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sTrace)
            Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sTrace, False)
        End Try
    End Function

    <Editor.CProperty("AR_DOWN", "VTIndi80.CAroon", "Indicator", "", "", "C", Editor.CProperty.enuLongsShorts.enuShortOnly)> _
    <Editor.COTLanguageFunctions()> _
    Public Function AroonDown( _
            ByVal afData() As Single, _
            ByVal nPeriods As Integer) As Single()
        Dim sTrace As String = String.Empty

        Try
            Dim afValue As Single()
            Dim afAroonDown As Single()
            Dim afAroonUp As Single()
            Dim nLow As Integer = Nothing
            Dim nHigh As Integer = Nothing

            nLow = 0
            nHigh = afData.Length

            ' indAroonOscillator fills three outputs. AroonDown returns the second slot and
            ' discards the first and third.
            If moIndicators.indAroonOscillator(nLow, nHigh, afData, nPeriods, _
                    afAroonUp, _
                    afAroonDown, _
                    afValue) Then
                ' Only afAroonDown is checked by CleanData, since it is the only series returned.
                If (CIndicatorLib.CleanData(afAroonDown) = False) Then Call _SetVBAFailure(True)
            Else
                Call _SetVBAFailure(True)
                ' Falls back to one zero per input bar, sized from afData.
                ReDim afAroonDown(afData.Length - 1)
            End If

            Return afAroonDown

        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sTrace)
            Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sTrace, False)
        End Try
    End Function

    <Editor.COTLanguageFunctions()> _
    <Editor.CProperty("AR_UP", "VTIndi80.CAroon", "Indicator", "", "", "C", Editor.CProperty.enuLongsShorts.enuLongOnly)> _
    Public Function AroonUp( _
            ByVal nPeriods As Integer _
            ) As Single()
        Dim sTrace As String = String.Empty

        Try

            ' Same forwarding as AroonDown: closes of the current symbol plus nPeriods.
            Return AroonUp(SymbolData.ArrClose(), _
                           nPeriods)

        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sTrace)
            Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sTrace, False)
        End Try
    End Function

    <Editor.CProperty("AR_UP", "VTIndi80.CAroon", "Indicator", "", "", "C", Editor.CProperty.enuLongsShorts.enuLongOnly)> _
    <Editor.COTLanguageFunctions()> _
    Public Function AroonUp( _
            ByVal afData() As Single, _
            ByVal nPeriods As Integer) As Single()
        Dim sTrace As String = String.Empty

        Try
            Dim afValue As Single()
            Dim afAroonDown As Single()
            Dim afAroonUp As Single()
            Dim nLow As Integer = Nothing
            Dim nHigh As Integer = Nothing

            nLow = 0
            nHigh = afData.Length

            ' Same call and argument order as AroonDown, but this function returns the first
            ' output slot instead of the second.
            If moIndicators.indAroonOscillator(nLow, nHigh, afData, nPeriods, _
                afAroonUp, _
                afAroonDown, _
                afValue) Then
                If (CIndicatorLib.CleanData(afAroonUp) = False) Then Call _SetVBAFailure(True)
            Else
                Call _SetVBAFailure(True)
                ReDim afAroonUp(afData.Length - 1)
            End If

            ' Unlike AroonDown, the value returned here comes from the first output slot.
            Return afAroonUp

        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sTrace)
            Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sTrace, False)
        End Try
    End Function

    <Editor.COTLanguageFunctions()> _
    <Editor.CProperty("AROSC", "VTIndi80.CAroonOscillator", "Indicator", "", "", "C", Editor.CProperty.enuLongsShorts.enuLongOrShort)> _
    Public Function AroonOscillator( _
            ByVal nPeriods As Integer _
            ) As Single()
        Dim sTrace As String = String.Empty

        Try

            ' Closes of the current symbol are the only bar data used.
            Return AroonOscillator(SymbolData.ArrClose(), _
                                   nPeriods)

        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sTrace)
            Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sTrace, False)
        End Try
    End Function

    <Editor.CProperty("AROSC", "VTIndi80.CAroonOscillator", "Indicator", "", "", "C", Editor.CProperty.enuLongsShorts.enuLongOrShort)> _
    <Editor.COTLanguageFunctions()> _
    Public Function AroonOscillator( _
            ByVal afData() As Single, _
            ByVal nPeriods As Integer _
            ) As Single()
        Dim sTrace As String = String.Empty

        Try
            Dim afValue As Single()
            Dim afAroonDown As Single()
            Dim afAroonUp As Single()
            Dim nLow As Integer = Nothing
            Dim nHigh As Integer = Nothing

            nLow = 0
            nHigh = afData.Length

            ' The first two slots are passed in the opposite order from AroonUp and AroonDown.
            ' Only the third slot, afValue, is returned, so the swap does not change this result.
            If moIndicators.indAroonOscillator(nLow, nHigh, afData, nPeriods, _
                                    afAroonDown, _
                                    afAroonUp, afValue) Then
                If (CIndicatorLib.CleanData(afValue) = False) Then Call _SetVBAFailure(True)
            Else
                Call _SetVBAFailure(True)
                ReDim afValue(afData.Length - 1)
            End If

            Return afValue

        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sTrace)
            Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sTrace, False)
        End Try
    End Function

    <Editor.COTLanguageFunctions()> _
    <Editor.CProperty("BOP", "VTIndi80.CBalanceOfPower", "Indicator", "", "", "O,H,L,C", Editor.CProperty.enuLongsShorts.enuLongOrShort)> _
    Public Function BalanceOfPower(ByVal nPeriods As Integer) As Single()
        Dim sTrace As String = String.Empty

        Try

            ' Passes nPeriods alongside the four price series.
            Return BalanceOfPower(SymbolData.ArrOpen, SymbolData.ArrHigh, SymbolData.ArrLow, SymbolData.ArrClose, nPeriods)

        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sTrace)
            Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sTrace, False)
        End Try
    End Function

    <Editor.CProperty("BOP", "VTIndi80.CBalanceOfPower", "Indicator", "", "", "O,H,L,C", Editor.CProperty.enuLongsShorts.enuLongOrShort)> _
    <Editor.COTLanguageFunctions()> _
    Public Function BalanceOfPower( _
            ByVal afOpen() As Single, _
            ByVal afHigh() As Single, _
            ByVal afLow() As Single, _
            ByVal afClose() As Single, _
            ByVal nPeriods As Integer) As Single()
        Dim sTrace As String = String.Empty

        Try

            Dim afValue As Single()
            Dim nLow As Integer = Nothing
            Dim nHigh As Integer = Nothing

            nLow = 0
            ' The bar count comes from afOpen, and the fallback below uses the same length.
            nHigh = afOpen.Length

            If moIndicators.indBalanceOfPower(nLow, nHigh, afOpen, afHigh, _
                            afLow, afClose, nPeriods, afValue) Then
                If (CIndicatorLib.CleanData(afValue) = False) Then Call _SetVBAFailure(True)
            Else
                Call _SetVBAFailure(True)
                ReDim afValue(afOpen.Length - 1)
            End If

            Return afValue

        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sTrace)
            Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sTrace, False)
        End Try
    End Function

    <Editor.CProperty("BEAR", "VTIndi80.CBearPower", "Indicator", "", "", "L,C", Editor.CProperty.enuLongsShorts.enuLongOrShort)> _
    <Editor.COTLanguageFunctions()> _
    Public Function BearPower(ByVal nPeriods As Integer) As Single()
        Dim sTrace As String = String.Empty

        Try

            ' Only lows and closes are needed, and both come from the current symbol.
            Return BearPower(SymbolData.ArrLow, SymbolData.ArrClose, nPeriods)

        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sTrace)
            Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sTrace, False)
        End Try
    End Function

    <Editor.CProperty("BEAR", "VTIndi80.CBearPower", "Indicator", "", "", "L,C", Editor.CProperty.enuLongsShorts.enuLongOrShort)> _
    <Editor.COTLanguageFunctions()> _
    Public Function BearPower( _
            ByVal afLow() As Single, _
            ByVal afClose() As Single, _
            ByVal nPeriods As Integer _
            ) As Single()
        Dim sTrace As String = String.Empty

        Try
            Dim afValue As Single()
            Dim nLow As Integer = Nothing
            Dim nHigh As Integer = Nothing

            nLow = 0
            ' The bound comes from afLow alone; afClose is passed with it unchecked.
            nHigh = afLow.Length

            If moIndicators.indBearPower(nLow, nHigh, afLow, afClose, nPeriods, afValue) Then
                If (CIndicatorLib.CleanData(afValue) = False) Then Call _SetVBAFailure(True)
            Else
                Call _SetVBAFailure(True)
                ReDim afValue(afLow.Length - 1)
            End If

            ' Returns either the library's output or the zero-filled fallback, so a caller always
            ' gets an array unless an exception was logged.
            Return afValue
        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sTrace)
            Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sTrace, False)
        End Try
    End Function

    <Editor.COTLanguageFunctions()> _
    <Editor.CProperty("BETA", "VTIndi80.CBeta", "Indicator", "", "", "", Editor.CProperty.enuLongsShorts.enuLongOrShort)> _
    Public Function Beta(ByVal nPeriods As Integer, ByVal sRefSymbol As String) As Single()
        Dim sTrace As String = String.Empty

        Try

            ' Forwards the current symbol's closes, nPeriods and the reference symbol name to the
            ' Beta overload that takes an array. sRefSymbol is passed as given, with no check
            ' here.
            Return Beta(SymbolData.ArrClose, nPeriods, sRefSymbol)

        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sTrace)
            Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sTrace, False)
        End Try
    End Function

End Module
