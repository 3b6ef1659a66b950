' Exposes a set of indicator functions to the scripting language, most of them as pairs of
' overloads. In each pair, one overload takes explicit data arrays and the other reads the current
' symbol's price arrays from SymbolData and forwards them. The array overload passes the whole
' range, starting at 0, to the matching method on moIndicators. On success the output goes through
' CIndicatorLib.CleanData; on failure a zero-filled array as long as the input is returned
' instead. A failed call and a False from CleanData both set the failure flag through
' _SetVBAFailure(True), yet an array is still returned. Exceptions accepted by
' FilterNativeException are logged with the native description appended, and the function then
' returns Nothing; exceptions the filter rejects propagate to the caller.
Imports VTBase80
Imports VTIndi80
Imports Editor
Imports System.Windows.Forms

Imports System.Runtime.InteropServices

Partial Public Module _modIndicators

#Region "Beta"

    ''' <summary>
    ''' Computes the indicator over afData against the close series of the symbol named by
    ''' sRefSymbol, fetched through GetClose. Unlike most functions here it has no overload that
    ''' reads the current symbol's data, so the caller always supplies afData.
    ''' </summary>
    <CProperty("BETA", "VTIndi80.CBeta", "Indicator", "", "", "", CProperty.enuLongsShorts.mlShorts)> <COTLanguageFunctions()> _
     Public Function Beta(ByVal afData() As Single, ByVal nPeriods As Integer, ByVal sRefSymbol As String) As Single()

        ' Declared outside the Try so the exception filter can receive it and the Catch block can
        ' append it to the logged stack text. It starts empty so the log message is well formed
        ' even if the filter leaves it unchanged.
        Dim sNativeErrDescription As String = String.Empty

        Try
            Dim nStart As Integer = 0
            ' nEnd is the array length, not the last index, so for 100 bars nStart 0 and nEnd 100
            ' are passed. The fallback array below is sized from the same afData.
            Dim nEnd As Integer = afData.Length

            Dim afOut() As Single

            ' afOut is declared without a size and is only assigned through this call. The call's
            ' Boolean result alone decides between the normal path and the zero-filled fallback.
            If (moIndicators.indBeta(nStart, nEnd, nPeriods, afData, GetClose(sRefSymbol), afOut)) Then

                ' A False from CleanData marks the run as failed but does not discard afOut; the
                ' array is still returned to the caller.
                If Not VTIndi80.CIndicatorLib.CleanData(afOut) Then _SetVBAFailure(True)

            Else    ' Failed

                ' The flag is set and a zero array is built, so callers get both a failure signal
                ' and an array of the expected length rather than Nothing.
                _SetVBAFailure(True)

                ' ReDim to Length - 1 gives one element per input bar, all 0: for 100 bars this is
                ' afOut(0) to afOut(99). An empty afData gives ReDim afOut(-1), a zero-length
                ' array.
                ReDim afOut(afData.Length - 1)
            End If

            ' The result is assigned only after both paths finish, so an exception thrown earlier
            ' leaves the return value as Nothing.
            Beta = afOut

        Catch Exc As System.Exception When FilterNativeException(IntPtr.Zero, sNativeErrDescription)

            ' Only exceptions for which FilterNativeException returns True reach this call.
            ' Afterwards the function ends without assigning Beta, so it returns Nothing.
            LogError(Exc, Err.Number, Err.Description, Exc.StackTrace & vbNewLine & vbNewLine & _
                "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeErrDescription, False)
        End Try

    End Function

#End Region


#Region "BollingerBandLower"

    ''' <summary>
    ''' Current-symbol form: forwards SymbolData.ArrClose, matching the C data code in the
    ''' attribute, to the array overload below. This Try only sees what the inner call lets escape,
    ''' because the inner overload already logs filtered exceptions and returns Nothing.
    ''' </summary>
    <COTLanguageFunctions()> <CProperty("BOL_LOWER", "VTIndi80.CBollingerBands", "Indicator", "", "", "C", CProperty.enuLongsShorts.mlBoth)> _
    Public Function BollingerBandLower(ByVal nPeriods As Integer, ByVal fDeviations As Single) As Single()

        Dim sNativeErrDescription As String = String.Empty

        Try
            BollingerBandLower = BollingerBandLower(SymbolData.ArrClose, nPeriods, fDeviations)

        Catch Exc As System.Exception When FilterNativeException(IntPtr.Zero, sNativeErrDescription)

            LogError(Exc, Err.Number, Err.Description, Exc.StackTrace & vbNewLine & vbNewLine & _
               "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeErrDescription, False)
        End Try
    End Function

    ''' <summary>
    ''' Lower band of the Bollinger calculation. The three Bollinger functions call the same
    ''' indBollingerBands and differ only in which output slot they keep.
    ''' </summary>
    <COTLanguageFunctions()> <CProperty("BOL_LOWER", "VTIndi80.CBollingerBands", "Indicator", "", "", "C", CProperty.enuLongsShorts.mlBoth)> _
      Public Function BollingerBandLower(ByVal afData() As Single, ByVal nPeriods As Integer, ByVal fDeviations As Single) As Single()

        Dim sNativeErrDescription As String = String.Empty

        Try
            Dim nStart As Integer = 0
            Dim nEnd As Integer = afData.Length

            Dim afOut() As Single
            ' The unused outputs still need variables because the library call takes four output
            ' arrays. Their contents are dropped when the function returns.
            Dim afDummy1() As Single
            Dim afDummy2() As Single
            Dim afDummy3() As Single

            ' Outputs are passed in the order afDummy1, afDummy2, afDummy3, afOut, so the lower
            ' band is the fourth slot. BollingerBandUpper keeps the first slot and
            ' BollingerBandMiddle the third, so swapping these arguments would return a different
            ' band.
            If (moIndicators.indBollingerBands(nStart, nEnd, afData, nPeriods, fDeviations, afDummy1, afDummy2, afDummy3, afOut)) Then

                If Not VTIndi80.CIndicatorLib.CleanData(afOut) Then _SetVBAFailure(True)

            Else    ' Failed

                _SetVBAFailure(True)

                ' Fallback length follows afData, so a failed call over 20 closes returns 20
                ' zeros.
                ReDim afOut(afData.Length - 1)
            End If

            BollingerBandLower = afOut

        Catch Exc As System.Exception When FilterNativeException(IntPtr.Zero, sNativeErrDescription)

            LogError(Exc, Err.Number, Err.Description, Exc.StackTrace & vbNewLine & vbNewLine & _
                "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeErrDescription, False)
        End Try
    End Function

#End Region

#Region "BollingerBandMiddle"

    ''' <summary>
    ''' Current-symbol form of the middle band, reading closes like the other Bollinger wrappers.
    ''' Its attribute carries mlNone, where the lower and upper bands carry mlBoth and mlLongs.
    ''' </summary>
    <COTLanguageFunctions()> <CProperty("BOL_MIDDLE", "VTIndi80.CBollingerBands", "Indicator", "", "", "C", CProperty.enuLongsShorts.mlNone)> _
     Public Function BollingerBandMiddle(ByVal nPeriods As Integer, ByVal fDeviations As Single) As Single()

        Dim sNativeErrDescription As String = String.Empty

        Try
            BollingerBandMiddle = BollingerBandMiddle(SymbolData.ArrClose, nPeriods, fDeviations)

        Catch Exc As System.Exception When FilterNativeException(IntPtr.Zero, sNativeErrDescription)

            LogError(Exc, Err.Number, Err.Description, Exc.StackTrace & vbNewLine & vbNewLine & _
                "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeErrDescription, False)
        End Try
    End Function

    <COTLanguageFunctions()> <CProperty("BOL_MIDDLE", "VTIndi80.CBollingerBands", "Indicator", "", "", "C", CProperty.enuLongsShorts.mlNone)> _
    Public Function BollingerBandMiddle(ByVal afData() As Single, ByVal nPeriods As Integer, ByVal fDeviations As Single) As Single()

        Dim sNativeErrDescription As String = String.Empty

        Try
            Dim nStart As Integer = 0
            Dim nEnd As Integer = afData.Length

            Dim afOut() As Single
            Dim afDummy1() As Single
            Dim afDummy2() As Single
            Dim afDummy4() As Single

            ' The middle band is the third output slot. The fourth slot, which BollingerBandLower
            ' keeps, lands in afDummy4 here and is discarded.
            If (moIndicators.indBollingerBands(nStart, nEnd, afData, nPeriods, fDeviations, afDummy1, afDummy2, afOut, afDummy4)) Then

                If Not VTIndi80.CIndicatorLib.CleanData(afOut) Then _SetVBAFailure(True)

            Else    ' Failed

                _SetVBAFailure(True)

                ReDim afOut(afData.Length - 1)
            End If

            BollingerBandMiddle = afOut

        Catch Exc As System.Exception When FilterNativeException(IntPtr.Zero, sNativeErrDescription)

            LogError(Exc, Err.Number, Err.Description, Exc.StackTrace & vbNewLine & vbNewLine & _
               "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeErrDescription, False)
        End Try
    End Function

#End Region

#Region "BollingerBandUpper"


    ''' <summary>
    ''' Current-symbol form of the upper band; forwards closes with the same period and deviation
    ''' count to the array overload.
    ''' </summary>
    <CProperty("BOL_UPPER", "VTIndi80.CBollingerBands", "Indicator", "", "", "C", CProperty.enuLongsShorts.mlLongs)> _
      <COTLanguageFunctions()> _
    Public Function BollingerBandUpper(ByVal nPeriods As Integer, ByVal fDeviations As Single) As Single()

        Dim sNativeErrDescription As String = String.Empty

        Try
            BollingerBandUpper = BollingerBandUpper(SymbolData.ArrClose, nPeriods, fDeviations)

        Catch Exc As System.Exception When FilterNativeException(IntPtr.Zero, sNativeErrDescription)

            LogError(Exc, Err.Number, Err.Description, Exc.StackTrace & vbNewLine & vbNewLine & _
                "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeErrDescription, False)
        End Try
    End Function

    <COTLanguageFunctions()> <CProperty("BOL_UPPER", "VTIndi80.CBollingerBands", "Indicator", "", "", "C", CProperty.enuLongsShorts.mlLongs)> _
      Public Function BollingerBandUpper(ByVal afData() As Single, ByVal nPeriods As Integer, ByVal fDeviations As Single) As Single()

        Dim sNativeErrDescription As String = String.Empty

        Try
            Dim nStart As Integer = 0
            Dim nEnd As Integer = afData.Length

            Dim afOut() As Single
            Dim afDummy2() As Single
            Dim afDummy3() As Single
            Dim afDummy4() As Single

            ' afOut sits in the first output slot, so this returns the upper band; the other three
            ' slots are discarded.
            If (moIndicators.indBollingerBands(nStart, nEnd, afData, nPeriods, fDeviations, afOut, afDummy2, afDummy3, afDummy4)) Then

                If Not VTIndi80.CIndicatorLib.CleanData(afOut) Then _SetVBAFailure(True)

            Else    ' Failed

                _SetVBAFailure(True)

                ReDim afOut(afData.Length - 1)
            End If

            BollingerBandUpper = afOut

        Catch Exc As System.Exception When FilterNativeException(IntPtr.Zero, sNativeErrDescription)

            LogError(Exc, Err.Number, Err.Description, Exc.StackTrace & vbNewLine & vbNewLine & _
                "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeErrDescription, False)
        End Try
    End Function

#End Region

#Region "BullPower"

    ''' <summary>
    ''' Reads both highs and closes of the current symbol, matching the H,C data codes, and forwards
    ''' them in that order with the period.
    ''' </summary>
    <CProperty("BULL", "VTIndi80.CBullPower", "Indicator", "", "", "H,C", CProperty.enuLongsShorts.mlShorts)> _
    <COTLanguageFunctions()> _
    Public Function BullPower(ByVal nPeriods As Integer) As Single()

        Dim sNativeErrDescription As String = String.Empty

        Try
            BullPower = BullPower(SymbolData.ArrHigh, SymbolData.ArrClose, nPeriods)

        Catch Exc As System.Exception When FilterNativeException(IntPtr.Zero, sNativeErrDescription)

            LogError(Exc, Err.Number, Err.Description, Exc.StackTrace & vbNewLine & vbNewLine & _
                "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeErrDescription, False)
        End Try
    End Function

    ''' <summary>
    ''' The high and close arrays reach indBullPower in the order received, followed by the period.
    ''' </summary>
    <COTLanguageFunctions()> <CProperty("BULL", "VTIndi80.CBullPower", "Indicator", "", "", "H,C", CProperty.enuLongsShorts.mlShorts)> _
    Public Function BullPower(ByVal afHigh() As Single, ByVal afClose() As Single, ByVal nPeriods As Integer) As Single()

        Dim sNativeErrDescription As String = String.Empty

        Try
            Dim nStart As Integer = 0
            ' The range end and the fallback length come from afHigh only, and afClose's length is
            ' not read here. For 60 highs, nEnd is 60 and a failure returns 60 zeros.
            Dim nEnd As Integer = afHigh.Length

            Dim afOut() As Single


            If (moIndicators.indBullPower(nStart, nEnd, afHigh, afClose, nPeriods, afOut)) Then

                If Not VTIndi80.CIndicatorLib.CleanData(afOut) Then _SetVBAFailure(True)

            Else    ' Failed

                _SetVBAFailure(True)

                ReDim afOut(afHigh.Length - 1)
            End If

            BullPower = afOut

        Catch Exc As System.Exception When FilterNativeException(IntPtr.Zero, sNativeErrDescription)

            LogError(Exc, Err.Number, Err.Description, Exc.StackTrace & vbNewLine & vbNewLine & _
                "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeErrDescription, False)
        End Try
    End Function

#End Region

#Region "ChaikinMoneyFlow"


    ''' <summary>
    ''' Forwards the current symbol's high, low, close and volume arrays, the four series named by
    ''' H,L,C,V, together with the period.
    ''' </summary>
    <CProperty("CHMF", "VTIndi80.CChaikinMoneyFlow", "Indicator", "", "", "H,L,C,V", CProperty.enuLongsShorts.mlShorts)> _
      <COTLanguageFunctions()> _
      Public Function ChaikinMoneyFlow(ByVal nPeriods As Integer) As Single()

        Dim sNativeErrDescription As String = String.Empty

        Try
            ChaikinMoneyFlow = ChaikinMoneyFlow(SymbolData.ArrHigh, SymbolData.ArrLow, SymbolData.ArrClose, SymbolData.ArrVolume, nPeriods)

        Catch Exc As System.Exception When FilterNativeException(IntPtr.Zero, sNativeErrDescription)

            LogError(Exc, Err.Number, Err.Description, Exc.StackTrace & vbNewLine & vbNewLine & _
                "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeErrDescription, False)
        End Try
    End Function


    ''' <summary>
    ''' Array form; the range and the fallback length are both taken from afHigh.
    ''' </summary>
    <CProperty("CHMF", "VTIndi80.CChaikinMoneyFlow", "Indicator", "", "", "H,L,C,V", CProperty.enuLongsShorts.mlShorts)> _
      <COTLanguageFunctions()> _
      Public Function ChaikinMoneyFlow(ByVal afHigh() As Single, ByVal afLow() As Single, ByVal afClose() As Single, ByVal afVolume() As Single, ByVal nPeriods As Integer) As Single()

        Dim sNativeErrDescription As String = String.Empty

        Try
            Dim nStart As Integer = 0
            Dim nEnd As Integer = afHigh.Length

            Dim afOut() As Single

            ' Here nPeriods precedes the four arrays in the library call, whereas Choppiness and
            ' CCI pass the period after theirs. Each call follows its own library method's
            ' parameter order.
            If (moIndicators.indChaikinMoneyFlow(nStart, nEnd, nPeriods, afHigh, afLow, afClose, afVolume, afOut)) Then

                If Not VTIndi80.CIndicatorLib.CleanData(afOut) Then _SetVBAFailure(True)

            Else    ' Failed

                _SetVBAFailure(True)

                ReDim afOut(afHigh.Length - 1)
            End If

            ChaikinMoneyFlow = afOut

        Catch Exc As System.Exception When FilterNativeException(IntPtr.Zero, sNativeErrDescription)

            LogError(Exc, Err.Number, Err.Description, Exc.StackTrace & vbNewLine & vbNewLine & _
               "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeErrDescription, False)
        End Try
    End Function

#End Region

#Region "ChaikinOscillator"
    ''' <summary>
    ''' Takes no parameters. The wrapper forwards the four price and volume series, and no period or
    ''' other setting is passed to the library.
    ''' </summary>
    <COTLanguageFunctions()> <CProperty("CHOSC", "VTIndi80.CChaikinOsc", "Indicator", "", "", "H,L,C,V", CProperty.enuLongsShorts.mlShorts)> _
    Public Function ChaikinOscillator() As Single()

        Dim sNativeErrDescription As String = String.Empty

        Try
            ChaikinOscillator = ChaikinOscillator(SymbolData.ArrHigh, SymbolData.ArrLow, SymbolData.ArrClose, SymbolData.ArrVolume)

        Catch Exc As System.Exception When FilterNativeException(IntPtr.Zero, sNativeErrDescription)

            LogError(Exc, Err.Number, Err.Description, Exc.StackTrace & vbNewLine & vbNewLine & _
                "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeErrDescription, False)
        End Try
    End Function

    ''' <summary>
    ''' Same shape as the other array overloads, but indChaikinOsc receives only the range and the
    ''' four arrays.
    ''' </summary>
    <CProperty("CHOSC", "VTIndi80.CChaikinOsc", "Indicator", "", "", "H,L,C,V", CProperty.enuLongsShorts.mlShorts)> _
     <COTLanguageFunctions()> _
      Public Function ChaikinOscillator(ByVal afHigh() As Single, ByVal afLow() As Single, ByVal afClose() As Single, ByVal afVolume() As Single) As Single()

        Dim sNativeErrDescription As String = String.Empty

        Try
            Dim nStart As Integer = 0
            Dim nEnd As Integer = afHigh.Length

            Dim afOut() As Single

            If (moIndicators.indChaikinOsc(nStart, nEnd, afHigh, afLow, afClose, afVolume, afOut)) Then

                If Not VTIndi80.CIndicatorLib.CleanData(afOut) Then _SetVBAFailure(True)

            Else    ' Failed

                _SetVBAFailure(True)

                ReDim afOut(afHigh.Length - 1)
            End If

            ChaikinOscillator = afOut

        Catch Exc As System.Exception When FilterNativeException(IntPtr.Zero, sNativeErrDescription)

            LogError(Exc, Err.Number, Err.Description, Exc.StackTrace & vbNewLine & vbNewLine & _
                "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeErrDescription, False)
        End Try
    End Function

#End Region

#Region "ChaikinVolatility"

    ''' <summary>
    ''' Uses only the highs and lows of the current symbol, matching the H,L codes.
    ''' </summary>
    <CProperty("CHVTY", "VTIndi80.CChaikinVolatility", "Indicator", "", "", "H,L", CProperty.enuLongsShorts.mlShorts)> _
    <COTLanguageFunctions()> _
    Public Function ChaikinVolatility(ByVal nPeriods As Integer) As Single()

        Dim sNativeErrDescription As String = String.Empty

        Try
            ChaikinVolatility = ChaikinVolatility(SymbolData.ArrHigh, SymbolData.ArrLow, nPeriods)

        Catch Exc As System.Exception When FilterNativeException(IntPtr.Zero, sNativeErrDescription)

            LogError(Exc, Err.Number, Err.Description, Exc.StackTrace & vbNewLine & vbNewLine & _
                "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeErrDescription, False)
        End Try
    End Function

    <CProperty("CHVTY", "VTIndi80.CChaikinVolatility", "Indicator", "", "", "H,L", CProperty.enuLongsShorts.mlShorts)> _
     <COTLanguageFunctions()> _
    Public Function ChaikinVolatility(ByVal afHigh() As Single, ByVal afLow() As Single, ByVal nPeriods As Integer) As Single()

        Dim sNativeErrDescription As String = String.Empty

        Try
            Dim nStart As Integer = 0
            Dim nEnd As Integer = afHigh.Length

            Dim afOut() As Single

            ' Here the period follows the two arrays; the fallback size comes from afHigh.
            If (moIndicators.indChaikinVolatility(nStart, nEnd, afHigh, afLow, nPeriods, afOut)) Then

                If Not VTIndi80.CIndicatorLib.CleanData(afOut) Then _SetVBAFailure(True)

            Else    ' Failed

                _SetVBAFailure(True)

                ReDim afOut(afHigh.Length - 1)
            End If

            ChaikinVolatility = afOut

        Catch Exc As System.Exception When FilterNativeException(IntPtr.Zero, sNativeErrDescription)

            LogError(Exc, Err.Number, Err.Description, Exc.StackTrace & vbNewLine & vbNewLine & _
                "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeErrDescription, False)
        End Try
    End Function

#End Region


#Region "ChandeMomentumOscillator"


    ''' <summary>
    ''' Forwards the current symbol's closes with the period to the array overload.
    ''' </summary>
    <COTLanguageFunctions()> <CProperty("CMO", "VTIndi80.CChandeMomentum", "Indicator", "", "", "C", CProperty.enuLongsShorts.mlShorts)> _
     Public Function ChandeMomentumOscillator(ByVal nPeriods As Integer) As Single()
        Dim sNativeErrDescription As String = String.Empty
        Try

            ChandeMomentumOscillator = ChandeMomentumOscillator(SymbolData.ArrClose, nPeriods)

        Catch Exc As System.Exception When FilterNativeException(IntPtr.Zero, sNativeErrDescription)

            LogError(Exc, Err.Number, Err.Description, Exc.StackTrace & vbNewLine & vbNewLine & _
                "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeErrDescription, False)
        End Try
    End Function

    <CProperty("CMO", "VTIndi80.CChandeMomentum", "Indicator", "", "", "C", CProperty.enuLongsShorts.mlShorts)> _
    <COTLanguageFunctions()> _
    Public Function ChandeMomentumOscillator(ByVal afData() As Single, ByVal nPeriods As Integer) As Single()
        Dim sNativeErrDescription As String = String.Empty

        Try
            Dim nStart As Integer = 0
            ' Unlike most functions here, nEnd is the last index rather than the length: 50 closes
            ' give nStart 0 and nEnd 49. The fallback below still sizes its array from the full
            ' length, giving 50 elements.
            Dim nEnd As Integer = afData.Length - 1

            Dim afOut() As Single


            ' nPeriods comes before the data array in this library call.
            If (moIndicators.indChandeMomentumOscillator(nStart, nEnd, nPeriods, afData, afOut)) Then

                If Not VTIndi80.CIndicatorLib.CleanData(afOut) Then _SetVBAFailure(True)

            Else    ' Failed

                _SetVBAFailure(True)

                ReDim afOut(afData.Length - 1)
            End If


            ChandeMomentumOscillator = afOut

        Catch Exc As System.Exception When FilterNativeException(IntPtr.Zero, sNativeErrDescription)

            LogError(Exc, Err.Number, Err.Description, Exc.StackTrace & vbNewLine & vbNewLine & _
               "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeErrDescription, False)
        End Try
    End Function

#End Region

#Region "Choppiness"


    ''' <summary>
    ''' Forwards highs, lows and closes of the current symbol, the H,L,C codes, with the period.
    ''' </summary>
    <CProperty("CHP", "VTIndi80.CChoppiness", "Indicator", "", "", "H,L,C", CProperty.enuLongsShorts.mlShorts)> _
     <COTLanguageFunctions()> _
    Public Function Choppiness(ByVal nPeriods As Integer) As Single()

        Dim sNativeErrDescription As String = String.Empty

        Try
            Choppiness = Choppiness(SymbolData.ArrHigh, SymbolData.ArrLow, SymbolData.ArrClose, nPeriods)

        Catch Exc As System.Exception When FilterNativeException(IntPtr.Zero, sNativeErrDescription)

            LogError(Exc, Err.Number, Err.Description, Exc.StackTrace & vbNewLine & vbNewLine & _
                "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeErrDescription, False)
        End Try
    End Function

    <COTLanguageFunctions()> <CProperty("CHP", "VTIndi80.CChoppiness", "Indicator", "", "", "H,L,C", CProperty.enuLongsShorts.mlShorts)> _
      Public Function Choppiness(ByVal afHigh() As Single, ByVal afLow() As Single, ByVal afClose() As Single, ByVal nPeriods As Integer) As Single()

        Dim sNativeErrDescription As String = String.Empty

        Try
            Dim nStart As Integer = 0
            Dim nEnd As Integer = afHigh.Length

            Dim afOut() As Single

            ' The arrays come first, then the period. The range end and the fallback length both
            ' come from afHigh.
            If (moIndicators.indChoppiness(nStart, nEnd, afHigh, afLow, afClose, nPeriods, afOut)) Then

                If Not VTIndi80.CIndicatorLib.CleanData(afOut) Then _SetVBAFailure(True)

            Else    ' Failed

                _SetVBAFailure(True)

                ReDim afOut(afHigh.Length - 1)
            End If

            Choppiness = afOut

        Catch Exc As System.Exception When FilterNativeException(IntPtr.Zero, sNativeErrDescription)

            LogError(Exc, Err.Number, Err.Description, Exc.StackTrace & vbNewLine & vbNewLine & _
                "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeErrDescription, False)
        End Try
    End Function

#End Region

#Region "CommodityChannelIndex"

    ''' <summary>
    ''' Reads the same three series as Choppiness and forwards them to the CCI overload below.
    ''' </summary>
    <CProperty("CCI", "VTIndi80.CCCI", "Indicator", "", "", "H,L,C", CProperty.enuLongsShorts.mlShorts)> _
     <COTLanguageFunctions()> _
      Public Function CommodityChannelIndex(ByVal nPeriods As Integer) As Single()

        Dim sNativeErrDescription As String = String.Empty

        Try
            CommodityChannelIndex = CommodityChannelIndex(SymbolData.ArrHigh, SymbolData.ArrLow, SymbolData.ArrClose, nPeriods)

        Catch Exc As System.Exception When FilterNativeException(IntPtr.Zero, sNativeErrDescription)

            LogError(Exc, Err.Number, Err.Description, Exc.StackTrace & vbNewLine & vbNewLine & _
                "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeErrDescription, False)
        End Try
    End Function

    <COTLanguageFunctions()> <CProperty("CCI", "VTIndi80.CCCI", "Indicator", "", "", "H,L,C", CProperty.enuLongsShorts.mlShorts)> _
    Public Function CommodityChannelIndex(ByVal afHigh() As Single, ByVal afLow() As Single, ByVal afClose() As Single, ByVal nPeriods As Integer) As Single()

        Dim sNativeErrDescription As String = String.Empty

        Try
            Dim nStart As Integer = 0
            Dim nEnd As Integer = afHigh.Length

            Dim afOut() As Single

            ' Highs, lows and closes are passed by position after the range and before the period;
            ' a failure returns zeros sized to afHigh.
            If (moIndicators.indCCI(nStart, nEnd, afHigh, afLow, afClose, nPeriods, afOut)) Then

                If Not VTIndi80.CIndicatorLib.CleanData(afOut) Then _SetVBAFailure(True)

            Else    ' Failed

                _SetVBAFailure(True)

                ReDim afOut(afHigh.Length - 1)
            End If

            CommodityChannelIndex = afOut

        Catch Exc As System.Exception When FilterNativeException(IntPtr.Zero, sNativeErrDescription)

            LogError(Exc, Err.Number, Err.Description, Exc.StackTrace & vbNewLine & vbNewLine & _
                "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeErrDescription, False)
        End Try
    End Function

#End Region

#Region "CommoditySelectionIndex"


    ''' <summary>
    ''' Forwards highs, lows and closes of the current symbol, together with the period and
    ''' fCommission, to a five-argument overload. The commission value is passed through unchanged.
    ''' </summary>
    <CProperty("CSI", "VTIndi80.CCommoditySelectionIndex", "Indicator", "", "", "H,L,C", CProperty.enuLongsShorts.mlShorts)> _
    <COTLanguageFunctions()> _
    Public Function CommoditySelectionIndex(ByVal nPeriods As Integer, ByVal fCommission As Single) As Single()

        Dim sNativeErrDescription As String = String.Empty

        Try
            ' A filtered exception escaping the forwarded call is logged below, after which the
            ' function returns Nothing.
            CommoditySelectionIndex = CommoditySelectionIndex(SymbolData.ArrHigh, SymbolData.ArrLow, SymbolData.ArrClose, nPeriods, fCommission)

        Catch Exc As System.Exception When FilterNativeException(IntPtr.Zero, sNativeErrDescription)

            LogError(Exc, Err.Number, Err.Description, Exc.StackTrace & vbNewLine & vbNewLine & _
                "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeErrDescription, False)
        End Try
    End Function

#End Region


End Module
