' Each class below passes the base constructor a name, parameter names and default values, and
' overrides Compute with one call, or at most two, into the indicator library, starting at bar 0
' of the pack oDP. GetEntryFilterData in CLibIndicator calls Compute with oDP.NumRec as nNum and
' fails whenever Compute returns False. If Compute leaves afShort as Nothing, the base hands
' afLong back for both sides and sets bSeperateArrays to False. Parameters read through P are
' rounded by CInt, so 14.5 becomes 14 and 15.5 becomes 16, while those read through mafParamValue
' keep their fractions. Classes with a "$" parameter first fetch a second symbol's closes, and the
' market breadth classes pass the whole pack rather than a bar range.
Option Strict On
Option Explicit On

Imports VTBase80

' The indicators the script functions name as their implementation, one class each. Every class
' names its parameters with their defaults and computes its lines through the indicator library.

''' <summary>Wilder's average directional index.</summary>
Public Class CADX
    Inherits CLibIndicator

    ''' <summary>
    ''' The name and default arrays must have the same length, because the base constructor reads
    ''' afParamValue(i) for each index of asParamName. Here index 0 is the period that Compute reads
    ''' back with P(0).
    ''' </summary>
    Public Sub New()
        MyBase.New("ADX", {"Periods"}, {14F})
    End Sub

    ''' <summary>
    ''' The library fills four outputs. Only the first reaches afLong, while afADXR, afPlus and
    ''' afMinus are locals whose contents are dropped on return. afShort is left as Nothing, so the
    ''' base reuses the ADX line for short entries too.
    ''' </summary>
    Protected Overrides Function Compute(ByVal oDP As CNSDPBase, ByVal oLib As CIndicatorLibBase, ByVal nNum As Integer, ByRef afLong() As Single, ByRef afShort() As Single) As Boolean
        Dim afADXR() As Single = Nothing, afPlus() As Single = Nothing, afMinus() As Single = Nothing
        Return oLib.indADX(0, nNum, oDP.ArrHigh(), oDP.ArrLow(), oDP.ArrClose(), P(0), afLong, afADXR, afPlus, afMinus)
    End Function

End Class

''' <summary>Accumulation/distribution line.</summary>
Public Class CAccumDist
    Inherits CLibIndicator

    ''' <summary>
    ''' With empty name and value arrays, the base constructor's loop runs zero times and no
    ''' parameter exists. Any P call added here would index an empty parameter list.
    ''' </summary>
    Public Sub New()
        MyBase.New("AccumDist", New String() {}, New Single() {})
    End Sub

    ''' <summary>
    ''' Volume is passed with high, low and close. Like most calls in this file, the range is start
    ''' 0 with count nNum.
    ''' </summary>
    Protected Overrides Function Compute(ByVal oDP As CNSDPBase, ByVal oLib As CIndicatorLibBase, ByVal nNum As Integer, ByRef afLong() As Single, ByRef afShort() As Single) As Boolean
        Return oLib.indAccumDist(0, nNum, oDP.ArrHigh(), oDP.ArrLow(), oDP.ArrClose(), oDP.ArrVolume(), afLong)
    End Function

End Class

''' <summary>Wilder's accumulation swing index (0 periods: from the first bar).</summary>
Public Class CAccumulationSwingIndex
    Inherits CLibIndicator

    ''' <summary>
    ''' Both defaults are whole numbers, but "Limit Move" is read unrounded in Compute, so a value
    ''' such as 2.5 reaches the library as 2.5.
    ''' </summary>
    Public Sub New()
        MyBase.New("AccumulationSwingIndex", {"Periods", "Limit Move"}, {0F, 3F})
    End Sub

    ''' <summary>
    ''' The period goes through P(0) and is rounded, while the limit move goes through
    ''' mafParamValue(1) as a Single, after the four price arrays.
    ''' </summary>
    Protected Overrides Function Compute(ByVal oDP As CNSDPBase, ByVal oLib As CIndicatorLibBase, ByVal nNum As Integer, ByRef afLong() As Single, ByRef afShort() As Single) As Boolean
        Return oLib.indAccumulationSwingIndex(0, nNum, oDP.ArrOpen(), oDP.ArrHigh(), oDP.ArrLow(), oDP.ArrClose(), P(0), mafParamValue(1), afLong)
    End Function

End Class

''' <summary>Aroon up (long) and Aroon down (short) of the close.</summary>
Public Class CAroon
    Inherits CLibIndicator

    ''' <summary>
    ''' CAroonOscillator has the same parameter and default, and both classes call the same library
    ''' method.
    ''' </summary>
    Public Sub New()
        MyBase.New("Aroon", {"Periods"}, {14F})
    End Sub

    ''' <summary>
    ''' The first two outputs of indAroonOscillator become afLong and afShort, and the third (afOsc)
    ''' is dropped. Because afShort is filled, the base reports separate arrays for long and short
    ''' entries.
    ''' </summary>
    Protected Overrides Function Compute(ByVal oDP As CNSDPBase, ByVal oLib As CIndicatorLibBase, ByVal nNum As Integer, ByRef afLong() As Single, ByRef afShort() As Single) As Boolean
        Dim afOsc() As Single = Nothing
        Return oLib.indAroonOscillator(0, nNum, oDP.ArrClose(), P(0), afLong, afShort, afOsc)
    End Function

End Class

''' <summary>Aroon up minus Aroon down of the close.</summary>
Public Class CAroonOscillator
    Inherits CLibIndicator

    ''' <summary>
    ''' Same single period as CAroon, so the two classes can share settings.
    ''' </summary>
    Public Sub New()
        MyBase.New("AroonOscillator", {"Periods"}, {14F})
    End Sub

    ''' <summary>
    ''' The outputs are routed the opposite way from CAroon: the two line outputs go to discarded
    ''' locals and the third output becomes the single line in afLong.
    ''' </summary>
    Protected Overrides Function Compute(ByVal oDP As CNSDPBase, ByVal oLib As CIndicatorLibBase, ByVal nNum As Integer, ByRef afLong() As Single, ByRef afShort() As Single) As Boolean
        Dim afUp() As Single = Nothing, afDown() As Single = Nothing
        Return oLib.indAroonOscillator(0, nNum, oDP.ArrClose(), P(0), afUp, afDown, afLong)
    End Function

End Class

''' <summary>Average of (close - open) / (high - low).</summary>
Public Class CBalanceOfPower
    Inherits CLibIndicator

    ''' <summary>
    ''' A period parameter is declared even though the summary's formula names only prices; it is
    ''' passed to the library as the averaging length.
    ''' </summary>
    Public Sub New()
        MyBase.New("BalanceOfPower", {"Periods"}, {14F})
    End Sub

    ''' <summary>
    ''' All four price arrays are passed, followed by the rounded period.
    ''' </summary>
    Protected Overrides Function Compute(ByVal oDP As CNSDPBase, ByVal oLib As CIndicatorLibBase, ByVal nNum As Integer, ByRef afLong() As Single, ByRef afShort() As Single) As Boolean
        Return oLib.indBalanceOfPower(0, nNum, oDP.ArrOpen(), oDP.ArrHigh(), oDP.ArrLow(), oDP.ArrClose(), P(0), afLong)
    End Function

End Class

''' <summary>Elder's bear power.</summary>
Public Class CBearPower
    Inherits CLibIndicator

    ''' <summary>
    ''' Same default length as CBullPower, so the pair can be compared bar for bar.
    ''' </summary>
    Public Sub New()
        MyBase.New("BearPower", {"Periods"}, {13F})
    End Sub

    ''' <summary>
    ''' Only the low and close arrays are passed; the high never enters this calculation.
    ''' </summary>
    Protected Overrides Function Compute(ByVal oDP As CNSDPBase, ByVal oLib As CIndicatorLibBase, ByVal nNum As Integer, ByRef afLong() As Single, ByRef afShort() As Single) As Boolean
        Return oLib.indBearPower(0, nNum, oDP.ArrLow(), oDP.ArrClose(), P(0), afLong)
    End Function

End Class

''' <summary>Elder's bull power.</summary>
Public Class CBullPower
    Inherits CLibIndicator

    ''' <summary>
    ''' The default period matches CBearPower.
    ''' </summary>
    Public Sub New()
        MyBase.New("BullPower", {"Periods"}, {13F})
    End Sub

    ''' <summary>
    ''' Mirrors CBearPower with the high in place of the low.
    ''' </summary>
    Protected Overrides Function Compute(ByVal oDP As CNSDPBase, ByVal oLib As CIndicatorLibBase, ByVal nNum As Integer, ByRef afLong() As Single, ByRef afShort() As Single) As Boolean
        Return oLib.indBullPower(0, nNum, oDP.ArrHigh(), oDP.ArrClose(), P(0), afLong)
    End Function

End Class

''' <summary>Beta of the close against the reference symbol's close.</summary>
Public Class CBeta
    Inherits CLibIndicator

    ''' <summary>
    ''' The trailing "$" makes the base register the second parameter as text. Its symbol is read
    ''' from masParamValueString(1), which the base constructor sets to an empty string, so the
    ''' indicator fails until that string is filled.
    ''' </summary>
    Public Sub New()
        MyBase.New("Beta", {"Periods", "Reference Symbol$"}, {20F, 0F})
    End Sub

    ''' <summary>
    ''' ReferenceClose returns Nothing when the text is empty, when no pack is found for that symbol
    ''' in oDP's country, exchange, type and time frame, or when that pack has no bars.
    ''' </summary>
    Protected Overrides Function Compute(ByVal oDP As CNSDPBase, ByVal oLib As CIndicatorLibBase, ByVal nNum As Integer, ByRef afLong() As Single, ByRef afShort() As Single) As Boolean
        Dim afRef() As Single = ReferenceClose(oDP, 1)
        ' Returning False here means GetEntryFilterData also returns False, and neither output
        ' array is set.
        If afRef Is Nothing Then Return False
        ' The period comes before the two close arrays here. nNum is the bar count of oDP, not of
        ' the reference pack.
        Return oLib.indBeta(0, nNum, P(0), oDP.ArrClose(), afRef, afLong)
    End Function

End Class

''' <summary>Bollinger bands: upper (long) and lower (short).</summary>
Public Class CBollingerBands
    Inherits CLibIndicator

    ''' <summary>
    ''' "Deviations" is read unrounded, so a setting of 2.5 stays 2.5. Read through P it would
    ''' become 2, because CInt rounds halves to the even number.
    ''' </summary>
    Public Sub New()
        MyBase.New("BollingerBands", {"Periods", "Deviations"}, {20F, 2F})
    End Sub

    ''' <summary>
    ''' afDev and afMiddle only receive outputs the library insists on, and both are dropped on
    ''' return.
    ''' </summary>
    Protected Overrides Function Compute(ByVal oDP As CNSDPBase, ByVal oLib As CIndicatorLibBase, ByVal nNum As Integer, ByRef afLong() As Single, ByRef afShort() As Single) As Boolean
        Dim afDev() As Single = Nothing, afMiddle() As Single = Nothing
        ' In the library's output order the first output goes to afLong and the fourth to afShort,
        ' with the deviation and middle outputs between them.
        Return oLib.indBollingerBands(0, nNum, oDP.ArrClose(), P(0), mafParamValue(1), afLong, afDev, afMiddle, afShort)
    End Function

End Class

''' <summary>Commodity channel index.</summary>
Public Class CCCI
    Inherits CLibIndicator

    ''' <summary>
    ''' The default of 20 is rounded through P like every period in this file.
    ''' </summary>
    Public Sub New()
        MyBase.New("CCI", {"Periods"}, {20F})
    End Sub

    ''' <summary>
    ''' High, low and close are passed before the period.
    ''' </summary>
    Protected Overrides Function Compute(ByVal oDP As CNSDPBase, ByVal oLib As CIndicatorLibBase, ByVal nNum As Integer, ByRef afLong() As Single, ByRef afShort() As Single) As Boolean
        Return oLib.indCCI(0, nNum, oDP.ArrHigh(), oDP.ArrLow(), oDP.ArrClose(), P(0), afLong)
    End Function

End Class

''' <summary>Chaikin money flow.</summary>
Public Class CChaikinMoneyFlow
    Inherits CLibIndicator

    ''' <summary>
    ''' A 21-bar default, read back through P(0).
    ''' </summary>
    Public Sub New()
        MyBase.New("ChaikinMoneyFlow", {"Periods"}, {21F})
    End Sub

    ''' <summary>
    ''' Unlike most calls here, the period comes before the price and volume arrays.
    ''' </summary>
    Protected Overrides Function Compute(ByVal oDP As CNSDPBase, ByVal oLib As CIndicatorLibBase, ByVal nNum As Integer, ByRef afLong() As Single, ByRef afShort() As Single) As Boolean
        Return oLib.indChaikinMoneyFlow(0, nNum, P(0), oDP.ArrHigh(), oDP.ArrLow(), oDP.ArrClose(), oDP.ArrVolume(), afLong)
    End Function

End Class

''' <summary>Chaikin oscillator.</summary>
Public Class CChaikinOsc
    Inherits CLibIndicator

    ''' <summary>
    ''' No parameters, so the library call takes only arrays besides the bar range.
    ''' </summary>
    Public Sub New()
        MyBase.New("ChaikinOsc", New String() {}, New Single() {})
    End Sub

    ''' <summary>
    ''' Same arrays as CAccumDist: high, low, close and volume.
    ''' </summary>
    Protected Overrides Function Compute(ByVal oDP As CNSDPBase, ByVal oLib As CIndicatorLibBase, ByVal nNum As Integer, ByRef afLong() As Single, ByRef afShort() As Single) As Boolean
        Return oLib.indChaikinOsc(0, nNum, oDP.ArrHigh(), oDP.ArrLow(), oDP.ArrClose(), oDP.ArrVolume(), afLong)
    End Function

End Class

''' <summary>Chaikin volatility.</summary>
Public Class CChaikinVolatility
    Inherits CLibIndicator

    ''' <summary>
    ''' One period parameter, read with P(0).
    ''' </summary>
    Public Sub New()
        MyBase.New("ChaikinVolatility", {"Periods"}, {10F})
    End Sub

    ''' <summary>
    ''' Only the high and low are passed; the close is not used.
    ''' </summary>
    Protected Overrides Function Compute(ByVal oDP As CNSDPBase, ByVal oLib As CIndicatorLibBase, ByVal nNum As Integer, ByRef afLong() As Single, ByRef afShort() As Single) As Boolean
        Return oLib.indChaikinVolatility(0, nNum, oDP.ArrHigh(), oDP.ArrLow(), P(0), afLong)
    End Function

End Class

''' <summary>Chande momentum oscillator of the close.</summary>
Public Class CChandeMomentum
    Inherits CLibIndicator

    ''' <summary>
    ''' The default of 14 is rounded through P(0).
    ''' </summary>
    Public Sub New()
        MyBase.New("ChandeMomentum", {"Periods"}, {14F})
    End Sub

    ''' <summary>
    ''' The second argument is nNum - 1, where most calls here pass nNum. The DI, forecast, Klinger
    ''' and time series forecast calls do the same, and all of them also put the period before the
    ''' arrays. Keep both habits if the call is changed.
    ''' </summary>
    Protected Overrides Function Compute(ByVal oDP As CNSDPBase, ByVal oLib As CIndicatorLibBase, ByVal nNum As Integer, ByRef afLong() As Single, ByRef afShort() As Single) As Boolean
        Return oLib.indChandeMomentumOscillator(0, nNum - 1, P(0), oDP.ArrClose(), afLong)
    End Function

End Class

''' <summary>Choppiness index.</summary>
Public Class CChoppiness
    Inherits CLibIndicator

    ''' <summary>
    ''' A single period, read back with P(0).
    ''' </summary>
    Public Sub New()
        MyBase.New("Choppiness", {"Periods"}, {14F})
    End Sub

    ''' <summary>
    ''' High, low and close go in before the period.
    ''' </summary>
    Protected Overrides Function Compute(ByVal oDP As CNSDPBase, ByVal oLib As CIndicatorLibBase, ByVal nNum As Integer, ByRef afLong() As Single, ByRef afShort() As Single) As Boolean
        Return oLib.indChoppiness(0, nNum, oDP.ArrHigh(), oDP.ArrLow(), oDP.ArrClose(), P(0), afLong)
    End Function

End Class

''' <summary>Wilder's commodity selection index, with the symbol's margin and point value.</summary>
Public Class CCommoditySelectionIndex
    Inherits CLibIndicator

    ''' <summary>
    ''' "Commission" is read unrounded through mafParamValue(1), so cents and fractions survive.
    ''' </summary>
    Public Sub New()
        MyBase.New("CommoditySelectionIndex", {"Periods", "Commission"}, {14F, 0F})
    End Sub

    Protected Overrides Function Compute(ByVal oDP As CNSDPBase, ByVal oLib As CIndicatorLibBase, ByVal nNum As Integer, ByRef afLong() As Single, ByRef afShort() As Single) As Boolean
        ' CType throws InvalidCastException when oDP is not a COTDPBase, so on other pack types
        ' this line ends Compute with an exception rather than a False result.
        Dim oSym As INSSymbol = CType(oDP, COTDPBase).GetSymbolObject()
        ' A pack with no symbol object gives False, so GetEntryFilterData fails instead of calling
        ' the library with no margin.
        If oSym Is Nothing Then Return False
        ' Margin and PriceFactor are narrowed to Single with CSng. They are passed after the three
        ' price arrays and before the period and commission.
        Return oLib.indCommoditySelectionIndex(0, nNum, oDP.ArrHigh(), oDP.ArrLow(), oDP.ArrClose(), CSng(oSym.Margin), CSng(oSym.PriceFactor), P(0), mafParamValue(1), afLong)
    End Function

End Class

''' <summary>Correlation of the close's changes with the reference symbol's.</summary>
Public Class CCorrelationNormalized
    Inherits CLibIndicator

    ''' <summary>
    ''' Same layout as CBeta: index 0 is the period and index 1 the text parameter with the other
    ''' symbol.
    ''' </summary>
    Public Sub New()
        MyBase.New("CorrelationNormalized", {"Periods", "Reference Symbol$"}, {20F, 0F})
    End Sub

    Protected Overrides Function Compute(ByVal oDP As CNSDPBase, ByVal oLib As CIndicatorLibBase, ByVal nNum As Integer, ByRef afLong() As Single, ByRef afShort() As Single) As Boolean
        ' Nothing here means the reference string is empty or its pack is missing or has no bars.
        Dim afRef() As Single = ReferenceClose(oDP, 1)
        ' Without reference closes the indicator fails as a whole, not with a partial line.
        If afRef Is Nothing Then Return False
        ' The two close arrays come first and the period last, the reverse of CBeta's order.
        Return oLib.indCorrelationNormalized(0, nNum, oDP.ArrClose(), afRef, P(0), afLong)
    End Function

End Class

''' <summary>Detrended price oscillator.</summary>
Public Class CDetrendedPriceOscillator
    Inherits CLibIndicator

    ''' <summary>
    ''' Default period 20, rounded through P.
    ''' </summary>
    Public Sub New()
        MyBase.New("DetrendedPriceOscillator", {"Periods"}, {20F})
    End Sub

    ''' <summary>
    ''' Only the close is passed.
    ''' </summary>
    Protected Overrides Function Compute(ByVal oDP As CNSDPBase, ByVal oLib As CIndicatorLibBase, ByVal nNum As Integer, ByRef afLong() As Single, ByRef afShort() As Single) As Boolean
        Return oLib.indDetrendedPriceOscillator(0, nNum, oDP.ArrClose(), P(0), afLong)
    End Function

End Class

''' <summary>Wilder's -DI.</summary>
Public Class CDirectionalIndexMinus
    Inherits CLibIndicator

    ''' <summary>
    ''' A single 14-bar period.
    ''' </summary>
    Public Sub New()
        MyBase.New("DirectionalIndexMinus", {"Periods"}, {14F})
    End Sub

    Protected Overrides Function Compute(ByVal oDP As CNSDPBase, ByVal oLib As CIndicatorLibBase, ByVal nNum As Integer, ByRef afLong() As Single, ByRef afShort() As Single) As Boolean
        ' Passes nNum - 1 and puts the period first, like CDirectionalIndexPlus.
        Return oLib.indDirectionalIndexMinus(0, nNum - 1, P(0), oDP.ArrHigh(), oDP.ArrLow(), oDP.ArrClose(), afLong)
    End Function

End Class

''' <summary>Wilder's +DI.</summary>
Public Class CDirectionalIndexPlus
    Inherits CLibIndicator

    ''' <summary>
    ''' Same parameter and default as CDirectionalIndexMinus.
    ''' </summary>
    Public Sub New()
        MyBase.New("DirectionalIndexPlus", {"Periods"}, {14F})
    End Sub

    Protected Overrides Function Compute(ByVal oDP As CNSDPBase, ByVal oLib As CIndicatorLibBase, ByVal nNum As Integer, ByRef afLong() As Single, ByRef afShort() As Single) As Boolean
        ' Identical arguments to the minus line; only the library method differs.
        Return oLib.indDirectionalIndexPlus(0, nNum - 1, P(0), oDP.ArrHigh(), oDP.ArrLow(), oDP.ArrClose(), afLong)
    End Function

End Class

''' <summary>Donchian channel: upper (long) and lower (short).</summary>
Public Class CDonchianChannels
    Inherits CLibIndicator

    ''' <summary>
    ''' "Offset" is read with P(1), so it is rounded to a whole number of bars; 1.5 would become 2.
    ''' </summary>
    Public Sub New()
        MyBase.New("DonchianChannels", {"Periods", "Offset"}, {20F, 0F})
    End Sub

    Protected Overrides Function Compute(ByVal oDP As CNSDPBase, ByVal oLib As CIndicatorLibBase, ByVal nNum As Integer, ByRef afLong() As Single, ByRef afShort() As Single) As Boolean
        ' Only highs and lows are passed. The two channel lines are written straight into afLong
        ' and afShort.
        Return oLib.indDonchianChannels(0, nNum, oDP.ArrHigh(), oDP.ArrLow(), P(0), P(1), afLong, afShort)
    End Function

End Class

''' <summary>Arms' ease of movement.</summary>
Public Class CEaseofMovement
    Inherits CLibIndicator

    ''' <summary>
    ''' A single period, default 14.
    ''' </summary>
    Public Sub New()
        MyBase.New("EaseofMovement", {"Periods"}, {14F})
    End Sub

    Protected Overrides Function Compute(ByVal oDP As CNSDPBase, ByVal oLib As CIndicatorLibBase, ByVal nNum As Integer, ByRef afLong() As Single, ByRef afShort() As Single) As Boolean
        ' High, low and volume are passed; the close is not.
        Return oLib.indEaseOfMovement(0, nNum, oDP.ArrHigh(), oDP.ArrLow(), oDP.ArrVolume(), P(0), afLong)
    End Function

End Class

''' <summary>Exponential moving average of the close.</summary>
Public Class CExpMovAvg
    Inherits CLibIndicator

    ''' <summary>
    ''' Default 14, rounded through P.
    ''' </summary>
    Public Sub New()
        MyBase.New("ExpMovAvg", {"Periods"}, {14F})
    End Sub

    Protected Overrides Function Compute(ByVal oDP As CNSDPBase, ByVal oLib As CIndicatorLibBase, ByVal nNum As Integer, ByRef afLong() As Single, ByRef afShort() As Single) As Boolean
        ' CMACD calls this same method again for its trigger line, feeding it the MACD values
        ' instead of the closes.
        Return oLib.indExpMovAvg(0, nNum, oDP.ArrClose(), P(0), afLong)
    End Function

End Class

''' <summary>Elder's force index.</summary>
Public Class CForceIndex
    Inherits CLibIndicator

    ''' <summary>
    ''' No parameters, so the line depends only on the close and volume arrays.
    ''' </summary>
    Public Sub New()
        MyBase.New("ForceIndex", New String() {}, New Single() {})
    End Sub

    Protected Overrides Function Compute(ByVal oDP As CNSDPBase, ByVal oLib As CIndicatorLibBase, ByVal nNum As Integer, ByRef afLong() As Single, ByRef afShort() As Single) As Boolean
        ' Close and volume are the only inputs.
        Return oLib.indForceIndex(0, nNum, oDP.ArrClose(), oDP.ArrVolume(), afLong)
    End Function

End Class

''' <summary>Forecast oscillator (long) and its trigger (short).</summary>
Public Class CForecastOscillator
    Inherits CLibIndicator

    ''' <summary>
    ''' "Trigger Periods" is the second length; both are rounded whole numbers.
    ''' </summary>
    Public Sub New()
        MyBase.New("ForecastOscillator", {"Periods", "Trigger Periods"}, {14F, 3F})
    End Sub

    Protected Overrides Function Compute(ByVal oDP As CNSDPBase, ByVal oLib As CIndicatorLibBase, ByVal nNum As Integer, ByRef afLong() As Single, ByRef afShort() As Single) As Boolean
        ' Passes nNum - 1 and takes both periods before the close. Its two outputs fill afLong and
        ' afShort.
        Return oLib.indForecastOscillator(0, nNum - 1, P(0), P(1), oDP.ArrClose(), afLong, afShort)
    End Function

End Class

''' <summary>Up gaps (long) and down gaps (short) over the periods.</summary>
Public Class CGapCounter
    Inherits CLibIndicator

    ''' <summary>
    ''' "Gap Size" keeps its fraction via mafParamValue(1). "Units" is P(2) cast to enuPriceUnit,
    ''' and the default 0 becomes that enum's value 0. "ATR Periods" is P(3).
    ''' </summary>
    Public Sub New()
        MyBase.New("GapCounter", {"Periods", "Gap Size", "Units", "ATR Periods"}, {20F, 0F, 0F, 14F})
    End Sub

    Protected Overrides Function Compute(ByVal oDP As CNSDPBase, ByVal oLib As CIndicatorLibBase, ByVal nNum As Integer, ByRef afLong() As Single, ByRef afShort() As Single) As Boolean
        ' This call, with its first flag False, fills afShort. Its Boolean result is not read, so
        ' only the next call decides what Compute returns.
        oLib.indGapCounter(0, nNum, oDP.ArrOpen(), oDP.ArrHigh(), oDP.ArrLow(), oDP.ArrClose(), P(0), mafParamValue(1), CType(P(2), enuPriceUnit), P(3), False, False, afShort)
        ' Identical to the line above except for the first flag, True here, and the output array.
        ' The trailing flag is False in both calls.
        Return oLib.indGapCounter(0, nNum, oDP.ArrOpen(), oDP.ArrHigh(), oDP.ArrLow(), oDP.ArrClose(), P(0), mafParamValue(1), CType(P(2), enuPriceUnit), P(3), True, False, afLong)
    End Function

End Class

''' <summary>Highest high.</summary>
Public Class CHighestHigh
    Inherits CLibIndicator

    ''' <summary>
    ''' One period, default 14.
    ''' </summary>
    Public Sub New()
        MyBase.New("HighestHigh", {"Periods"}, {14F})
    End Sub

    Protected Overrides Function Compute(ByVal oDP As CNSDPBase, ByVal oLib As CIndicatorLibBase, ByVal nNum As Integer, ByRef afLong() As Single, ByRef afShort() As Single) As Boolean
        ' Only the high array is passed.
        Return oLib.indHighestHigh(0, nNum, oDP.ArrHigh(), P(0), afLong)
    End Function

End Class

''' <summary>Dorsey's inertia.</summary>
Public Class CInertia
    Inherits CLibIndicator

    ''' <summary>
    ''' Three lengths in this order, each rounded by P: the first for the RVI part, the second for
    ''' the standard deviation, the third the overall period.
    ''' </summary>
    Public Sub New()
        MyBase.New("Inertia", {"RVI Periods", "StdDev Periods", "Periods"}, {14F, 10F, 20F})
    End Sub

    Protected Overrides Function Compute(ByVal oDP As CNSDPBase, ByVal oLib As CIndicatorLibBase, ByVal nNum As Integer, ByRef afLong() As Single, ByRef afShort() As Single) As Boolean
        ' High and low are passed with no close, unlike CRelativeVolatilityIndex, which takes the
        ' close.
        Return oLib.indInertia(0, nNum, oDP.ArrHigh(), oDP.ArrLow(), P(0), P(1), P(2), afLong)
    End Function

End Class

''' <summary>Keltner channel: upper (long) and lower (short).</summary>
Public Class CKeltnerChannel
    Inherits CLibIndicator

    ''' <summary>
    ''' One period; the two band lines come from the library call alone.
    ''' </summary>
    Public Sub New()
        MyBase.New("KeltnerChannel", {"Periods"}, {10F})
    End Sub

    Protected Overrides Function Compute(ByVal oDP As CNSDPBase, ByVal oLib As CIndicatorLibBase, ByVal nNum As Integer, ByRef afLong() As Single, ByRef afShort() As Single) As Boolean
        ' The library fills both afLong and afShort, so no second call is needed for the lower
        ' line.
        Return oLib.indKeltnerChannel(0, nNum, oDP.ArrHigh(), oDP.ArrLow(), oDP.ArrClose(), P(0), afLong, afShort)
    End Function

End Class

''' <summary>Klinger volume oscillator (long) and its trigger (short).</summary>
Public Class CKlingerOscillator
    Inherits CLibIndicator

    ''' <summary>
    ''' A single period, default 13.
    ''' </summary>
    Public Sub New()
        MyBase.New("KlingerOscillator", {"Periods"}, {13F})
    End Sub

    Protected Overrides Function Compute(ByVal oDP As CNSDPBase, ByVal oLib As CIndicatorLibBase, ByVal nNum As Integer, ByRef afLong() As Single, ByRef afShort() As Single) As Boolean
        ' Passes nNum - 1, with the period before the arrays. Its two outputs give the oscillator
        ' and its trigger.
        Return oLib.indKlingerOscillator(0, nNum - 1, P(0), oDP.ArrHigh(), oDP.ArrLow(), oDP.ArrClose(), oDP.ArrVolume(), afLong, afShort)
    End Function

End Class

''' <summary>Linear regression curve of the close.</summary>
Public Class CLinearRegressionCurve
    Inherits CLibIndicator

    ''' <summary>
    ''' Default 14, rounded through P.
    ''' </summary>
    Public Sub New()
        MyBase.New("LinearRegressionCurve", {"Periods"}, {14F})
    End Sub

    Protected Overrides Function Compute(ByVal oDP As CNSDPBase, ByVal oLib As CIndicatorLibBase, ByVal nNum As Integer, ByRef afLong() As Single, ByRef afShort() As Single) As Boolean
        ' Only the close is passed.
        Return oLib.indLinearRegressionCurve(0, nNum, oDP.ArrClose(), P(0), afLong)
    End Function

End Class

''' <summary>Linear regression line through the last bars.</summary>
Public Class CLinearRegressionLine
    Inherits CLibIndicator

    ''' <summary>
    ''' Same single period as the curve.
    ''' </summary>
    Public Sub New()
        MyBase.New("LinearRegressionLine", {"Periods"}, {14F})
    End Sub

    Protected Overrides Function Compute(ByVal oDP As CNSDPBase, ByVal oLib As CIndicatorLibBase, ByVal nNum As Integer, ByRef afLong() As Single, ByRef afShort() As Single) As Boolean
        ' Same arguments as CLinearRegressionCurve; only the library method differs.
        Return oLib.indLinearRegressionLine(0, nNum, oDP.ArrClose(), P(0), afLong)
    End Function

End Class

''' <summary>Linear regression slope.</summary>
Public Class CLinearRegressionSlope
    Inherits CLibIndicator

    ''' <summary>
    ''' One 14-bar period.
    ''' </summary>
    Public Sub New()
        MyBase.New("LinearRegressionSlope", {"Periods"}, {14F})
    End Sub

    Protected Overrides Function Compute(ByVal oDP As CNSDPBase, ByVal oLib As CIndicatorLibBase, ByVal nNum As Integer, ByRef afLong() As Single, ByRef afShort() As Single) As Boolean
        ' afIntercept only receives the library's second output and is dropped on return.
        Dim afIntercept() As Single = Nothing
        ' The period comes before the close array here.
        Return oLib.indLinearRegressionSlope(0, nNum, P(0), oDP.ArrClose(), afLong, afIntercept)
    End Function

End Class

''' <summary>Linear regression slope histogram.</summary>
Public Class CLinearRegressionSlopeHist
    Inherits CLibIndicator

    ''' <summary>
    ''' Three rounded lengths: the regression period and two moving average periods.
    ''' </summary>
    Public Sub New()
        MyBase.New("LinearRegressionSlopeHist", {"Periods", "MA Periods 1", "MA Periods 2"}, {14F, 5F, 10F})
    End Sub

    Protected Overrides Function Compute(ByVal oDP As CNSDPBase, ByVal oLib As CIndicatorLibBase, ByVal nNum As Integer, ByRef afLong() As Single, ByRef afShort() As Single) As Boolean
        ' All three lengths follow the close array, in declared order.
        Return oLib.indLinearRegressionSlopeHistogram(0, nNum, oDP.ArrClose(), P(0), P(1), P(2), afLong)
    End Function

End Class

''' <summary>Lowest low.</summary>
Public Class CLowestLow
    Inherits CLibIndicator

    ''' <summary>
    ''' One period, default 14.
    ''' </summary>
    Public Sub New()
        MyBase.New("LowestLow", {"Periods"}, {14F})
    End Sub

    Protected Overrides Function Compute(ByVal oDP As CNSDPBase, ByVal oLib As CIndicatorLibBase, ByVal nNum As Integer, ByRef afLong() As Single, ByRef afShort() As Single) As Boolean
        ' Only the low array is passed, mirroring CHighestHigh.
        Return oLib.indLowestLow(0, nNum, oDP.ArrLow(), P(0), afLong)
    End Function

End Class

''' <summary>MACD (long) and its trigger (short).</summary>
Public Class CMACD
    Inherits CLibIndicator

    ''' <summary>
    ''' The first two lengths build the MACD line, and the third only smooths that line into the
    ''' trigger.
    ''' </summary>
    Public Sub New()
        MyBase.New("MACD", {"Periods 1", "Periods 2", "Trigger Periods"}, {12F, 26F, 9F})
    End Sub

    Protected Overrides Function Compute(ByVal oDP As CNSDPBase, ByVal oLib As CIndicatorLibBase, ByVal nNum As Integer, ByRef afLong() As Single, ByRef afShort() As Single) As Boolean
        ' On failure Compute stops before the trigger is built, and GetEntryFilterData then
        ' returns False.
        If Not oLib.indMACD(0, nNum, oDP.ArrClose(), P(0), P(1), afLong) Then Return False
        ' The trigger is an exponential average of afLong, so afLong must already be filled. With
        ' defaults 12, 26 and 9, the 12/26 MACD line is averaged over 9 bars into afShort.
        Return oLib.indExpMovAvg(0, nNum, afLong, P(2), afShort)
    End Function

End Class

''' <summary>MACD histogram.</summary>
Public Class CMACDHistogram
    Inherits CLibIndicator

    ''' <summary>
    ''' Same three lengths and defaults as CMACD.
    ''' </summary>
    Public Sub New()
        MyBase.New("MACDHistogram", {"Periods 1", "Periods 2", "Trigger Periods"}, {12F, 26F, 9F})
    End Sub

    Protected Overrides Function Compute(ByVal oDP As CNSDPBase, ByVal oLib As CIndicatorLibBase, ByVal nNum As Integer, ByRef afLong() As Single, ByRef afShort() As Single) As Boolean
        ' One library call takes all three lengths and returns only the histogram, so afShort
        ' stays Nothing.
        Return oLib.indMACDHistogram(0, nNum, oDP.ArrClose(), P(0), P(1), P(2), afLong)
    End Function

End Class

''' <summary>Advance/decline line of the exchange (market breadth).</summary>
Public Class CMarketBreadthAD
    Inherits CLibIndicator

    ''' <summary>
    ''' "Exchange" is a number read by P(0) and cast to enuMarketBreadthExchange, so the default 0
    ''' selects that enum's value 0. All fourteen breadth classes share this parameter.
    ''' </summary>
    Public Sub New()
        MyBase.New("MarketBreadthAD", {"Exchange"}, {0F})
    End Sub

    Protected Overrides Function Compute(ByVal oDP As CNSDPBase, ByVal oLib As CIndicatorLibBase, ByVal nNum As Integer, ByRef afLong() As Single, ByRef afShort() As Single) As Boolean
        ' nBegin and nEnd receive the range the library reports and are dropped. nNum is not used,
        ' because the whole pack is passed.
        Dim nBegin, nEnd As Integer
        ' The first argument chooses the breadth series. The thirteen breadth classes that follow
        ' differ from this one only in this value and in their name.
        Return oLib.indMarketBreadth(CIndicatorLibBase.enuMarketBreadthIndicator.ADLINE, CType(P(0), CIndicatorLibBase.enuMarketBreadthExchange), oDP, afLong, nBegin, nEnd)
    End Function

End Class

''' <summary>Share of issues above their 50-day average of the exchange (market breadth).</summary>
Public Class CMarketBreadth50
    Inherits CLibIndicator

    ''' <summary>
    ''' Exchange selection as in CMarketBreadthAD.
    ''' </summary>
    Public Sub New()
        MyBase.New("MarketBreadth50", {"Exchange"}, {0F})
    End Sub

    Protected Overrides Function Compute(ByVal oDP As CNSDPBase, ByVal oLib As CIndicatorLibBase, ByVal nNum As Integer, ByRef afLong() As Single, ByRef afShort() As Single) As Boolean
        Dim nBegin, nEnd As Integer
        ' Selects PercentOf50, otherwise identical to CMarketBreadthAD.
        Return oLib.indMarketBreadth(CIndicatorLibBase.enuMarketBreadthIndicator.PercentOf50, CType(P(0), CIndicatorLibBase.enuMarketBreadthExchange), oDP, afLong, nBegin, nEnd)
    End Function

End Class

''' <summary>Share of issues above their 150-day average of the exchange (market breadth).</summary>
Public Class CMarketBreadth150
    Inherits CLibIndicator

    Public Sub New()
        MyBase.New("MarketBreadth150", {"Exchange"}, {0F})
    End Sub

    Protected Overrides Function Compute(ByVal oDP As CNSDPBase, ByVal oLib As CIndicatorLibBase, ByVal nNum As Integer, ByRef afLong() As Single, ByRef afShort() As Single) As Boolean
        Dim nBegin, nEnd As Integer
        ' Selects PercentOf150.
        Return oLib.indMarketBreadth(CIndicatorLibBase.enuMarketBreadthIndicator.PercentOf150, CType(P(0), CIndicatorLibBase.enuMarketBreadthExchange), oDP, afLong, nBegin, nEnd)
    End Function

End Class

''' <summary>Share of issues above their 200-day average of the exchange (market breadth).</summary>
Public Class CMarketBreadth200
    Inherits CLibIndicator

    Public Sub New()
        MyBase.New("MarketBreadth200", {"Exchange"}, {0F})
    End Sub

    Protected Overrides Function Compute(ByVal oDP As CNSDPBase, ByVal oLib As CIndicatorLibBase, ByVal nNum As Integer, ByRef afLong() As Single, ByRef afShort() As Single) As Boolean
        Dim nBegin, nEnd As Integer
        ' Selects PercentOf200.
        Return oLib.indMarketBreadth(CIndicatorLibBase.enuMarketBreadthIndicator.PercentOf200, CType(P(0), CIndicatorLibBase.enuMarketBreadthExchange), oDP, afLong, nBegin, nEnd)
    End Function

End Class

''' <summary>2-week new highs to new lows of the exchange (market breadth).</summary>
Public Class CMarketBreadth2W
    Inherits CLibIndicator

    Public Sub New()
        MyBase.New("MarketBreadth2W", {"Exchange"}, {0F})
    End Sub

    Protected Overrides Function Compute(ByVal oDP As CNSDPBase, ByVal oLib As CIndicatorLibBase, ByVal nNum As Integer, ByRef afLong() As Single, ByRef afShort() As Single) As Boolean
        Dim nBegin, nEnd As Integer
        ' Selects HLRatio2Week.
        Return oLib.indMarketBreadth(CIndicatorLibBase.enuMarketBreadthIndicator.HLRatio2Week, CType(P(0), CIndicatorLibBase.enuMarketBreadthExchange), oDP, afLong, nBegin, nEnd)
    End Function

End Class

''' <summary>4-week new highs to new lows of the exchange (market breadth).</summary>
Public Class CMarketBreadth4W
    Inherits CLibIndicator

    Public Sub New()
        MyBase.New("MarketBreadth4W", {"Exchange"}, {0F})
    End Sub

    Protected Overrides Function Compute(ByVal oDP As CNSDPBase, ByVal oLib As CIndicatorLibBase, ByVal nNum As Integer, ByRef afLong() As Single, ByRef afShort() As Single) As Boolean
        Dim nBegin, nEnd As Integer
        ' Selects HLRatio4Week.
        Return oLib.indMarketBreadth(CIndicatorLibBase.enuMarketBreadthIndicator.HLRatio4Week, CType(P(0), CIndicatorLibBase.enuMarketBreadthExchange), oDP, afLong, nBegin, nEnd)
    End Function

End Class

''' <summary>Arms index (TRIN) of the exchange (market breadth).</summary>
Public Class CMarketBreadthARMS
    Inherits CLibIndicator

    Public Sub New()
        MyBase.New("MarketBreadthARMS", {"Exchange"}, {0F})
    End Sub

    Protected Overrides Function Compute(ByVal oDP As CNSDPBase, ByVal oLib As CIndicatorLibBase, ByVal nNum As Integer, ByRef afLong() As Single, ByRef afShort() As Single) As Boolean
        Dim nBegin, nEnd As Integer
        ' Selects TraderIndex.
        Return oLib.indMarketBreadth(CIndicatorLibBase.enuMarketBreadthIndicator.TraderIndex, CType(P(0), CIndicatorLibBase.enuMarketBreadthExchange), oDP, afLong, nBegin, nEnd)
    End Function

End Class

''' <summary>Bullish percent index of the exchange (market breadth).</summary>
Public Class CMarketBreadthBPI
    Inherits CLibIndicator

    Public Sub New()
        MyBase.New("MarketBreadthBPI", {"Exchange"}, {0F})
    End Sub

    Protected Overrides Function Compute(ByVal oDP As CNSDPBase, ByVal oLib As CIndicatorLibBase, ByVal nNum As Integer, ByRef afLong() As Single, ByRef afShort() As Single) As Boolean
        Dim nBegin, nEnd As Integer
        ' Selects BPI.
        Return oLib.indMarketBreadth(CIndicatorLibBase.enuMarketBreadthIndicator.BPI, CType(P(0), CIndicatorLibBase.enuMarketBreadthExchange), oDP, afLong, nBegin, nEnd)
    End Function

End Class

''' <summary>McClellan oscillator of the exchange (market breadth).</summary>
Public Class CMarketBreadthMCO
    Inherits CLibIndicator

    Public Sub New()
        MyBase.New("MarketBreadthMCO", {"Exchange"}, {0F})
    End Sub

    Protected Overrides Function Compute(ByVal oDP As CNSDPBase, ByVal oLib As CIndicatorLibBase, ByVal nNum As Integer, ByRef afLong() As Single, ByRef afShort() As Single) As Boolean
        Dim nBegin, nEnd As Integer
        ' Selects McClellanOscillator.
        Return oLib.indMarketBreadth(CIndicatorLibBase.enuMarketBreadthIndicator.McClellanOscillator, CType(P(0), CIndicatorLibBase.enuMarketBreadthExchange), oDP, afLong, nBegin, nEnd)
    End Function

End Class

''' <summary>McClellan summation index of the exchange (market breadth).</summary>
Public Class CMarketBreadthMSI
    Inherits CLibIndicator

    Public Sub New()
        MyBase.New("MarketBreadthMSI", {"Exchange"}, {0F})
    End Sub

    Protected Overrides Function Compute(ByVal oDP As CNSDPBase, ByVal oLib As CIndicatorLibBase, ByVal nNum As Integer, ByRef afLong() As Single, ByRef afShort() As Single) As Boolean
        Dim nBegin, nEnd As Integer
        ' Selects McClellanSummationIndex.
        Return oLib.indMarketBreadth(CIndicatorLibBase.enuMarketBreadthIndicator.McClellanSummationIndex, CType(P(0), CIndicatorLibBase.enuMarketBreadthExchange), oDP, afLong, nBegin, nEnd)
    End Function

End Class

''' <summary>Put/call ratio of equities of the exchange (market breadth).</summary>
Public Class CMarketBreadthPCRE
    Inherits CLibIndicator

    Public Sub New()
        MyBase.New("MarketBreadthPCRE", {"Exchange"}, {0F})
    End Sub

    Protected Overrides Function Compute(ByVal oDP As CNSDPBase, ByVal oLib As CIndicatorLibBase, ByVal nNum As Integer, ByRef afLong() As Single, ByRef afShort() As Single) As Boolean
        Dim nBegin, nEnd As Integer
        ' Selects PutCallRatioEquities.
        Return oLib.indMarketBreadth(CIndicatorLibBase.enuMarketBreadthIndicator.PutCallRatioEquities, CType(P(0), CIndicatorLibBase.enuMarketBreadthExchange), oDP, afLong, nBegin, nEnd)
    End Function

End Class

''' <summary>Put/call ratio of indexes of the exchange (market breadth).</summary>
Public Class CMarketBreadthPCRI
    Inherits CLibIndicator

    Public Sub New()
        MyBase.New("MarketBreadthPCRI", {"Exchange"}, {0F})
    End Sub

    Protected Overrides Function Compute(ByVal oDP As CNSDPBase, ByVal oLib As CIndicatorLibBase, ByVal nNum As Integer, ByRef afLong() As Single, ByRef afShort() As Single) As Boolean
        Dim nBegin, nEnd As Integer
        ' Selects PutCallRatioIndexes.
        Return oLib.indMarketBreadth(CIndicatorLibBase.enuMarketBreadthIndicator.PutCallRatioIndexes, CType(P(0), CIndicatorLibBase.enuMarketBreadthExchange), oDP, afLong, nBegin, nEnd)
    End Function

End Class

''' <summary>Total put/call ratio of the exchange (market breadth).</summary>
Public Class CMarketBreadthPCRT
    Inherits CLibIndicator

    Public Sub New()
        MyBase.New("MarketBreadthPCRT", {"Exchange"}, {0F})
    End Sub

    Protected Overrides Function Compute(ByVal oDP As CNSDPBase, ByVal oLib As CIndicatorLibBase, ByVal nNum As Integer, ByRef afLong() As Single, ByRef afShort() As Single) As Boolean
        Dim nBegin, nEnd As Integer
        ' Selects PutCallRatioTotal.
        Return oLib.indMarketBreadth(CIndicatorLibBase.enuMarketBreadthIndicator.PutCallRatioTotal, CType(P(0), CIndicatorLibBase.enuMarketBreadthExchange), oDP, afLong, nBegin, nEnd)
    End Function

End Class

''' <summary>Volatility index of the exchange (market breadth).</summary>
Public Class CMarketBreadthVIX
    Inherits CLibIndicator

    Public Sub New()
        MyBase.New("MarketBreadthVIX", {"Exchange"}, {0F})
    End Sub

    Protected Overrides Function Compute(ByVal oDP As CNSDPBase, ByVal oLib As CIndicatorLibBase, ByVal nNum As Integer, ByRef afLong() As Single, ByRef afShort() As Single) As Boolean
        Dim nBegin, nEnd As Integer
        ' Selects VolatilityIndex.
        Return oLib.indMarketBreadth(CIndicatorLibBase.enuMarketBreadthIndicator.VolatilityIndex, CType(P(0), CIndicatorLibBase.enuMarketBreadthExchange), oDP, afLong, nBegin, nEnd)
    End Function

End Class

''' <summary>Williams' market facilitation index.</summary>
Public Class CMarketFacilitationIndex
    Inherits CLibIndicator

    ''' <summary>
    ''' No parameters are declared.
    ''' </summary>
    Public Sub New()
        MyBase.New("MarketFacilitationIndex", New String() {}, New Single() {})
    End Sub

    Protected Overrides Function Compute(ByVal oDP As CNSDPBase, ByVal oLib As CIndicatorLibBase, ByVal nNum As Integer, ByRef afLong() As Single, ByRef afShort() As Single) As Boolean
        ' High, low and volume only.
        Return oLib.indMarketFacilitationIndex(0, nNum, oDP.ArrHigh(), oDP.ArrLow(), oDP.ArrVolume(), afLong)
    End Function

End Class

''' <summary>Dorsey's mass index.</summary>
Public Class CMassIndex
    Inherits CLibIndicator

    ''' <summary>
    ''' Two rounded lengths, 9 and 25 by default.
    ''' </summary>
    Public Sub New()
        MyBase.New("MassIndex", {"Periods 1", "Periods 2"}, {9F, 25F})
    End Sub

    Protected Overrides Function Compute(ByVal oDP As CNSDPBase, ByVal oLib As CIndicatorLibBase, ByVal nNum As Integer, ByRef afLong() As Single, ByRef afShort() As Single) As Boolean
        ' Only high and low are passed, followed by both lengths.
        Return oLib.indMassIndex(0, nNum, oDP.ArrHigh(), oDP.ArrLow(), P(0), P(1), afLong)
    End Function

End Class

''' <summary>Median price (high + low) / 2.</summary>
Public Class CMedianPrice
    Inherits CLibIndicator

    Public Sub New()
        MyBase.New("MedianPrice", New String() {}, New Single() {})
    End Sub

    ''' <summary>
    ''' High and low only, with no length.
    ''' </summary>
    Protected Overrides Function Compute(ByVal oDP As CNSDPBase, ByVal oLib As CIndicatorLibBase, ByVal nNum As Integer, ByRef afLong() As Single, ByRef afShort() As Single) As Boolean
        Return oLib.indMedianPrice(0, nNum, oDP.ArrHigh(), oDP.ArrLow(), afLong)
    End Function

End Class

''' <summary>Momentum of the close.</summary>
Public Class CMomentum
    Inherits CLibIndicator

    ''' <summary>
    ''' Default 10, rounded through P.
    ''' </summary>
    Public Sub New()
        MyBase.New("Momentum", {"Periods"}, {10F})
    End Sub

    Protected Overrides Function Compute(ByVal oDP As CNSDPBase, ByVal oLib As CIndicatorLibBase, ByVal nNum As Integer, ByRef afLong() As Single, ByRef afShort() As Single) As Boolean
        ' Only the close is passed.
        Return oLib.indMomentum(0, nNum, oDP.ArrClose(), P(0), afLong)
    End Function

End Class

''' <summary>Money flow index.</summary>
Public Class CMoneyFlowIndex
    Inherits CLibIndicator

    ''' <summary>
    ''' A single period, default 14.
    ''' </summary>
    Public Sub New()
        MyBase.New("MoneyFlowIndex", {"Periods"}, {14F})
    End Sub

    Protected Overrides Function Compute(ByVal oDP As CNSDPBase, ByVal oLib As CIndicatorLibBase, ByVal nNum As Integer, ByRef afLong() As Single, ByRef afShort() As Single) As Boolean
        ' High, low, close and volume come before the period.
        Return oLib.indMoneyFlowIndex(0, nNum, oDP.ArrHigh(), oDP.ArrLow(), oDP.ArrClose(), oDP.ArrVolume(), P(0), afLong)
    End Function

End Class

''' <summary>Negative volume index.</summary>
Public Class CNegVolIndex
    Inherits CLibIndicator

    Public Sub New()
        MyBase.New("NegVolIndex", New String() {}, New Single() {})
    End Sub

    ''' <summary>
    ''' Close and volume only.
    ''' </summary>
    Protected Overrides Function Compute(ByVal oDP As CNSDPBase, ByVal oLib As CIndicatorLibBase, ByVal nNum As Integer, ByRef afLong() As Single, ByRef afShort() As Single) As Boolean
        Return oLib.indNegVolumeIndex(0, nNum, oDP.ArrClose(), oDP.ArrVolume(), afLong)
    End Function

End Class

''' <summary>On balance volume.</summary>
Public Class COnBalanceVolume
    Inherits CLibIndicator

    Public Sub New()
        MyBase.New("OnBalanceVolume", New String() {}, New Single() {})
    End Sub

    Protected Overrides Function Compute(ByVal oDP As CNSDPBase, ByVal oLib As CIndicatorLibBase, ByVal nNum As Integer, ByRef afLong() As Single, ByRef afShort() As Single) As Boolean
        ' Same two inputs as CNegVolIndex, with a different library method.
        Return oLib.indOnBalanceVol(0, nNum, oDP.ArrClose(), oDP.ArrVolume(), afLong)
    End Function

End Class

''' <summary>Parabolic stop and reverse.</summary>
Public Class CParabolicSAR
    Inherits CLibIndicator

    ''' <summary>
    ''' Both defaults are fractions. Read through P, CInt would make 0.02 and 0.2 both 0, so Compute
    ''' reads them with mafParamValue.
    ''' </summary>
    Public Sub New()
        MyBase.New("ParabolicSAR", {"Step", "Maximum"}, {0.02F, 0.2F})
    End Sub

    Protected Overrides Function Compute(ByVal oDP As CNSDPBase, ByVal oLib As CIndicatorLibBase, ByVal nNum As Integer, ByRef afLong() As Single, ByRef afShort() As Single) As Boolean
        ' Step and maximum are passed as Singles after the high, low and close arrays.
        Return oLib.indParabolicSAR(0, nNum, oDP.ArrHigh(), oDP.ArrLow(), oDP.ArrClose(), mafParamValue(0), mafParamValue(1), afLong)
    End Function

End Class

''' <summary>Percentage volume oscillator.</summary>
Public Class CPercVolOscillator
    Inherits CLibIndicator

    ''' <summary>
    ''' Two rounded lengths, 12 and 26 by default.
    ''' </summary>
    Public Sub New()
        MyBase.New("PercVolOscillator", {"Periods 1", "Periods 2"}, {12F, 26F})
    End Sub

    Protected Overrides Function Compute(ByVal oDP As CNSDPBase, ByVal oLib As CIndicatorLibBase, ByVal nNum As Integer, ByRef afLong() As Single, ByRef afShort() As Single) As Boolean
        ' Only the volume array is passed.
        Return oLib.indPercentageVolumeOscillator(0, nNum, oDP.ArrVolume(), P(0), P(1), afLong)
    End Function

End Class

''' <summary>Positive volume index.</summary>
Public Class CPosVolIndex
    Inherits CLibIndicator

    Public Sub New()
        MyBase.New("PosVolIndex", New String() {}, New Single() {})
    End Sub

    Protected Overrides Function Compute(ByVal oDP As CNSDPBase, ByVal oLib As CIndicatorLibBase, ByVal nNum As Integer, ByRef afLong() As Single, ByRef afShort() As Single) As Boolean
        ' Close and volume only, like CNegVolIndex.
        Return oLib.indPosVolumeIndex(0, nNum, oDP.ArrClose(), oDP.ArrVolume(), afLong)
    End Function

End Class

''' <summary>Trading bands: upper (long) and lower (short).</summary>
Public Class CPriceEnvelopes
    Inherits CLibIndicator

    ''' <summary>
    ''' "Percent" is read unrounded, so 2.5 percent stays 2.5.
    ''' </summary>
    Public Sub New()
        MyBase.New("PriceEnvelopes", {"Periods", "Percent"}, {20F, 5F})
    End Sub

    Protected Overrides Function Compute(ByVal oDP As CNSDPBase, ByVal oLib As CIndicatorLibBase, ByVal nNum As Integer, ByRef afLong() As Single, ByRef afShort() As Single) As Boolean
        ' The envelopes are built from highs and lows, not the close. The library writes the two
        ' lines straight into afLong and afShort.
        Return oLib.indPriceEnvelopes(0, nNum, oDP.ArrHigh(), oDP.ArrLow(), P(0), mafParamValue(1), afLong, afShort)
    End Function

End Class

''' <summary>Price oscillator of the close.</summary>
Public Class CPriceOscillator
    Inherits CLibIndicator

    Public Sub New()
        ' Two rounded lengths, 10 and 20 by default.
        MyBase.New("PriceOscillator", {"Periods 1", "Periods 2"}, {10F, 20F})
    End Sub

    Protected Overrides Function Compute(ByVal oDP As CNSDPBase, ByVal oLib As CIndicatorLibBase, ByVal nNum As Integer, ByRef afLong() As Single, ByRef afShort() As Single) As Boolean
        ' Only the close is passed, followed by both lengths.
        Return oLib.indPriceOscillator(0, nNum, oDP.ArrClose(), P(0), P(1), afLong)
    End Function

End Class

''' <summary>Rate of change of the close, in percent.</summary>
Public Class CPriceRateChange
    Inherits CLibIndicator

    Public Sub New()
        ' Default 10, rounded through P.
        MyBase.New("PriceRateChange", {"Periods"}, {10F})
    End Sub

    Protected Overrides Function Compute(ByVal oDP As CNSDPBase, ByVal oLib As CIndicatorLibBase, ByVal nNum As Integer, ByRef afLong() As Single, ByRef afShort() As Single) As Boolean
        Return oLib.indPriceRateOfChange(0, nNum, oDP.ArrClose(), P(0), afLong)
    End Function

End Class

''' <summary>Random walk index of the highs (long) and of the lows (short).</summary>
Public Class CRandomWalk
    Inherits CLibIndicator

    Public Sub New()
        ' Minimum and maximum lengths, both rounded by P.
        MyBase.New("RandomWalk", {"Minimum Periods", "Maximum Periods"}, {2F, 20F})
    End Sub

    Protected Overrides Function Compute(ByVal oDP As CNSDPBase, ByVal oLib As CIndicatorLibBase, ByVal nNum As Integer, ByRef afLong() As Single, ByRef afShort() As Single) As Boolean
        ' afRange receives the library's third output and is dropped.
        Dim afRange() As Single = Nothing
        ' The first two outputs become the long and short lines, so the base reports separate
        ' arrays.
        Return oLib.indRandomWalk(0, nNum, oDP.ArrHigh(), oDP.ArrLow(), oDP.ArrClose(), P(0), P(1), afLong, afShort, afRange)
    End Function

End Class

''' <summary>Wilder's relative strength index.</summary>
Public Class CRelStrengthIndex
    Inherits CLibIndicator

    Public Sub New()
        ' One period, default 14.
        MyBase.New("RelStrengthIndex", {"Periods"}, {14F})
    End Sub

    Protected Overrides Function Compute(ByVal oDP As CNSDPBase, ByVal oLib As CIndicatorLibBase, ByVal nNum As Integer, ByRef afLong() As Single, ByRef afShort() As Single) As Boolean
        ' Only the close is passed.
        Return oLib.indRelStrengthIndex(0, nNum, oDP.ArrClose(), P(0), afLong)
    End Function

End Class

''' <summary>Relative strength of the close against the reference symbol's.</summary>
Public Class CRelativeStrength
    Inherits CLibIndicator

    Public Sub New()
        ' Index 1 is the text parameter with the other symbol. "Units" is P(2) cast to
        ' enuUnitType, default 1.
        MyBase.New("RelativeStrength", {"Periods", "Reference Symbol$", "Units"}, {14F, 0F, 1F})
    End Sub

    Protected Overrides Function Compute(ByVal oDP As CNSDPBase, ByVal oLib As CIndicatorLibBase, ByVal nNum As Integer, ByRef afLong() As Single, ByRef afShort() As Single) As Boolean
        ' Same lookup as CBeta; an empty symbol text or a pack with no bars yields Nothing.
        Dim afRef() As Single = ReferenceClose(oDP, 1)
        If afRef Is Nothing Then Return False
        ' The period and unit type come before the two close arrays.
        Return oLib.indRelativeStrength(0, nNum, P(0), CType(P(2), enuUnitType), oDP.ArrClose(), afRef, afLong)
    End Function

End Class

''' <summary>Dorsey's relative volatility index.</summary>
Public Class CRelativeVolatilityIndex
    Inherits CLibIndicator

    Public Sub New()
        ' Two rounded lengths; the second sets the standard deviation span.
        MyBase.New("RelativeVolatilityIndex", {"Periods", "StdDev Periods"}, {14F, 10F})
    End Sub

    Protected Overrides Function Compute(ByVal oDP As CNSDPBase, ByVal oLib As CIndicatorLibBase, ByVal nNum As Integer, ByRef afLong() As Single, ByRef afShort() As Single) As Boolean
        ' Only the close is passed, unlike CInertia, which works from highs and lows.
        Return oLib.indRelativeVolatilityIndex(0, nNum, oDP.ArrClose(), P(0), P(1), afLong)
    End Function

End Class

''' <summary>Running average of the close.</summary>
Public Class CRunningAveragePrice
    Inherits CLibIndicator

    Public Sub New()
        MyBase.New("RunningAveragePrice", New String() {}, New Single() {})
    End Sub

    Protected Overrides Function Compute(ByVal oDP As CNSDPBase, ByVal oLib As CIndicatorLibBase, ByVal nNum As Integer, ByRef afLong() As Single, ByRef afShort() As Single) As Boolean
        ' Close only, with no length.
        Return oLib.indRunningAveragePrice(0, nNum, oDP.ArrClose(), afLong)
    End Function

End Class

''' <summary>Simple moving average of the close.</summary>
Public Class CSimpleMovAvg
    Inherits CLibIndicator

    Public Sub New()
        ' Default 14, rounded through P.
        MyBase.New("SimpleMovAvg", {"Periods"}, {14F})
    End Sub

    Protected Overrides Function Compute(ByVal oDP As CNSDPBase, ByVal oLib As CIndicatorLibBase, ByVal nNum As Integer, ByRef afLong() As Single, ByRef afShort() As Single) As Boolean
        ' Only the close is passed.
        Return oLib.indSimpleMovAvg(0, nNum, oDP.ArrClose(), P(0), afLong)
    End Function

End Class

''' <summary>Standard deviation of the close.</summary>
Public Class CStandardDev
    Inherits CLibIndicator

    Public Sub New()
        MyBase.New("StandardDev", {"Periods"}, {20F})
    End Sub

    Protected Overrides Function Compute(ByVal oDP As CNSDPBase, ByVal oLib As CIndicatorLibBase, ByVal nNum As Integer, ByRef afLong() As Single, ByRef afShort() As Single) As Boolean
        ' Only the close is passed, over the rounded period.
        Return oLib.indStdDev(0, nNum, oDP.ArrClose(), P(0), afLong)
    End Function

End Class

''' <summary>Stochastics: %K (long) and %D (short).</summary>
Public Class CStochastics
    Inherits CLibIndicator

    Public Sub New()
        ' Three rounded lengths, in order: %K period, %K slowing and %D period.
        MyBase.New("Stochastics", {"K Periods", "K Slowing", "D Periods"}, {14F, 3F, 3F})
    End Sub

    Protected Overrides Function Compute(ByVal oDP As CNSDPBase, ByVal oLib As CIndicatorLibBase, ByVal nNum As Integer, ByRef afLong() As Single, ByRef afShort() As Single) As Boolean
        ' The library's two outputs fill afLong and afShort directly.
        Return oLib.indStochastic(0, nNum, oDP.ArrHigh(), oDP.ArrLow(), oDP.ArrClose(), P(0), P(1), P(2), afLong, afShort)
    End Function

End Class

''' <summary>Time series forecast of the close.</summary>
Public Class CTimeSeriesForecast
    Inherits CLibIndicator

    Public Sub New()
        ' One period, default 14.
        MyBase.New("TimeSeriesForecast", {"Periods"}, {14F})
    End Sub

    Protected Overrides Function Compute(ByVal oDP As CNSDPBase, ByVal oLib As CIndicatorLibBase, ByVal nNum As Integer, ByRef afLong() As Single, ByRef afShort() As Single) As Boolean
        ' Passes nNum - 1, with the period before the close.
        Return oLib.indTimeSeriesForecast(0, nNum - 1, P(0), oDP.ArrClose(), afLong)
    End Function

End Class

''' <summary>Trading channel index.</summary>
Public Class CTradingChannelIndex
    Inherits CLibIndicator

    Public Sub New()
        ' Two rounded lengths, 10 and 21 by default.
        MyBase.New("TradingChannelIndex", {"Periods 1", "Periods 2"}, {10F, 21F})
    End Sub

    Protected Overrides Function Compute(ByVal oDP As CNSDPBase, ByVal oLib As CIndicatorLibBase, ByVal nNum As Integer, ByRef afLong() As Single, ByRef afShort() As Single) As Boolean
        ' High, low and close, then both lengths in declared order.
        Return oLib.indTradingChannelIndex(0, nNum, oDP.ArrHigh(), oDP.ArrLow(), oDP.ArrClose(), P(0), P(1), afLong)
    End Function

End Class

''' <summary>Trading range (high - low).</summary>
Public Class CTradingRange
    Inherits CLibIndicator

    Public Sub New()
        MyBase.New("TradingRange", New String() {}, New Single() {})
    End Sub

    Protected Overrides Function Compute(ByVal oDP As CNSDPBase, ByVal oLib As CIndicatorLibBase, ByVal nNum As Integer, ByRef afLong() As Single, ByRef afShort() As Single) As Boolean
        ' High and low only.
        Return oLib.indTradingRange(0, nNum, oDP.ArrHigh(), oDP.ArrLow(), afLong)
    End Function

End Class

''' <summary>Trading range as a percent of the close.</summary>
Public Class CTradingRangeToClose
    Inherits CLibIndicator

    Public Sub New()
        MyBase.New("TradingRangeToClose", New String() {}, New Single() {})
    End Sub

    Protected Overrides Function Compute(ByVal oDP As CNSDPBase, ByVal oLib As CIndicatorLibBase, ByVal nNum As Integer, ByRef afLong() As Single, ByRef afShort() As Single) As Boolean
        ' High, low and close, with no length.
        Return oLib.indTradingRangeToClose(0, nNum, oDP.ArrHigh(), oDP.ArrLow(), oDP.ArrClose(), afLong)
    End Function

End Class

''' <summary>Trend intensity index.</summary>
Public Class CTrendIntensityIndex
    Inherits CLibIndicator

    Public Sub New()
        ' Here the first default, 60, is larger than the second, 30, unlike the other paired
        ' lengths in this file.
        MyBase.New("TrendIntensityIndex", {"Periods 1", "Periods 2"}, {60F, 30F})
    End Sub

    Protected Overrides Function Compute(ByVal oDP As CNSDPBase, ByVal oLib As CIndicatorLibBase, ByVal nNum As Integer, ByRef afLong() As Single, ByRef afShort() As Single) As Boolean
        ' Both lengths follow the close array, in declared order.
        Return oLib.indTrendIntensityIndex(0, nNum, oDP.ArrClose(), P(0), P(1), afLong)
    End Function

End Class

''' <summary>Triangular moving average of the close.</summary>
Public Class CTriangularMovingAverage
    Inherits CLibIndicator

    Public Sub New()
        MyBase.New("TriangularMovingAverage", {"Periods"}, {14F})
    End Sub

    Protected Overrides Function Compute(ByVal oDP As CNSDPBase, ByVal oLib As CIndicatorLibBase, ByVal nNum As Integer, ByRef afLong() As Single, ByRef afShort() As Single) As Boolean
        ' Only the close is passed.
        Return oLib.indTriangularMovingAverage(0, nNum, oDP.ArrClose(), P(0), afLong)
    End Function

End Class

''' <summary>TRIX of the close.</summary>
Public Class CTrix
    Inherits CLibIndicator

    Public Sub New()
        ' Default 15, shared with CTrixMomentum.
        MyBase.New("Trix", {"Periods"}, {15F})
    End Sub

    Protected Overrides Function Compute(ByVal oDP As CNSDPBase, ByVal oLib As CIndicatorLibBase, ByVal nNum As Integer, ByRef afLong() As Single, ByRef afShort() As Single) As Boolean
        ' Only the close is passed.
        Return oLib.indTrix(0, nNum, oDP.ArrClose(), P(0), afLong)
    End Function

End Class

''' <summary>TRIX momentum of the close.</summary>
Public Class CTrixMomentum
    Inherits CLibIndicator

    Public Sub New()
        MyBase.New("TrixMomentum", {"Periods"}, {15F})
    End Sub

    Protected Overrides Function Compute(ByVal oDP As CNSDPBase, ByVal oLib As CIndicatorLibBase, ByVal nNum As Integer, ByRef afLong() As Single, ByRef afShort() As Single) As Boolean
        ' Same arguments as CTrix; only the library method differs.
        Return oLib.indTrixMomentum(0, nNum, oDP.ArrClose(), P(0), afLong)
    End Function

End Class

''' <summary>Typical price (high + low + close) / 3.</summary>
Public Class CTypicalPrice
    Inherits CLibIndicator

    Public Sub New()
        MyBase.New("TypicalPrice", New String() {}, New Single() {})
    End Sub

    Protected Overrides Function Compute(ByVal oDP As CNSDPBase, ByVal oLib As CIndicatorLibBase, ByVal nNum As Integer, ByRef afLong() As Single, ByRef afShort() As Single) As Boolean
        ' High, low and close, with no length.
        Return oLib.indTypicalPrice(0, nNum, oDP.ArrHigh(), oDP.ArrLow(), oDP.ArrClose(), afLong)
    End Function

End Class

''' <summary>Williams' ultimate oscillator.</summary>
Public Class CUltimateOscillator
    Inherits CLibIndicator

    Public Sub New()
        ' Three rounded lengths, 7, 14 and 28 by default, passed in that order.
        MyBase.New("UltimateOscillator", {"Periods 1", "Periods 2", "Periods 3"}, {7F, 14F, 28F})
    End Sub

    Protected Overrides Function Compute(ByVal oDP As CNSDPBase, ByVal oLib As CIndicatorLibBase, ByVal nNum As Integer, ByRef afLong() As Single, ByRef afShort() As Single) As Boolean
        Return oLib.indUltimateOscillator(0, nNum, oDP.ArrHigh(), oDP.ArrLow(), oDP.ArrClose(), P(0), P(1), P(2), afLong)
    End Function

End Class

''' <summary>Vertical horizontal filter of the close.</summary>
Public Class CVerticalHorizontalFilter
    Inherits CLibIndicator

    Public Sub New()
        ' Default 28, rounded through P.
        MyBase.New("VerticalHorizontalFilter", {"Periods"}, {28F})
    End Sub

    Protected Overrides Function Compute(ByVal oDP As CNSDPBase, ByVal oLib As CIndicatorLibBase, ByVal nNum As Integer, ByRef afLong() As Single, ByRef afShort() As Single) As Boolean
        ' Only the close is passed.
        Return oLib.indVerticalHorizontalFilter(0, nNum, oDP.ArrClose(), P(0), afLong)
    End Function

End Class

''' <summary>Chaikin's volume accumulation.</summary>
Public Class CVolAccumulation
    Inherits CLibIndicator

    Public Sub New()
        ' One period, default 14.
        MyBase.New("VolAccumulation", {"Periods"}, {14F})
    End Sub

    Protected Overrides Function Compute(ByVal oDP As CNSDPBase, ByVal oLib As CIndicatorLibBase, ByVal nNum As Integer, ByRef afLong() As Single, ByRef afShort() As Single) As Boolean
        ' All four prices and volume are passed. The literal 0 after the period is fixed in code
        ' and is not a user parameter.
        Return oLib.indVolAccumulation(0, nNum, oDP.ArrOpen(), oDP.ArrHigh(), oDP.ArrLow(), oDP.ArrClose(), oDP.ArrVolume(), P(0), 0, afLong)
    End Function

End Class

''' <summary>Volume oscillator.</summary>
Public Class CVolOsc
    Inherits CLibIndicator

    Public Sub New()
        ' Two rounded lengths on volume, 12 and 26 by default.
        MyBase.New("VolOsc", {"Periods 1", "Periods 2"}, {12F, 26F})
    End Sub

    Protected Overrides Function Compute(ByVal oDP As CNSDPBase, ByVal oLib As CIndicatorLibBase, ByVal nNum As Integer, ByRef afLong() As Single, ByRef afShort() As Single) As Boolean
        ' Only the volume array is passed.
        Return oLib.indVolOsc(0, nNum, oDP.ArrVolume(), P(0), P(1), afLong)
    End Function

End Class

''' <summary>Volume price trend (0 periods: from the first bar).</summary>
Public Class CVolPriceTrend
    Inherits CLibIndicator

    Public Sub New()
        ' The default 0 is the case the summary describes; any other value is rounded by P.
        MyBase.New("VolPriceTrend", {"Periods"}, {0F})
    End Sub

    Protected Overrides Function Compute(ByVal oDP As CNSDPBase, ByVal oLib As CIndicatorLibBase, ByVal nNum As Integer, ByRef afLong() As Single, ByRef afShort() As Single) As Boolean
        ' Close and volume, then the period.
        Return oLib.indVolumePriceTrend(0, nNum, oDP.ArrClose(), oDP.ArrVolume(), P(0), afLong)
    End Function

End Class

''' <summary>Close against its average, in average true ranges.</summary>
Public Class CVolatilityBreakout
    Inherits CLibIndicator

    Public Sub New()
        ' The ATR length is declared first and the averaging period second, and Compute passes
        ' them in that order.
        MyBase.New("VolatilityBreakout", {"ATR Periods", "Periods"}, {14F, 20F})
    End Sub

    Protected Overrides Function Compute(ByVal oDP As CNSDPBase, ByVal oLib As CIndicatorLibBase, ByVal nNum As Integer, ByRef afLong() As Single, ByRef afShort() As Single) As Boolean
        ' All four price arrays are passed, followed by both lengths.
        Return oLib.indVolatilityBreakout(0, nNum, oDP.ArrOpen(), oDP.ArrHigh(), oDP.ArrLow(), oDP.ArrClose(), P(0), P(1), afLong)
    End Function

End Class

''' <summary>Volatility breakout levels: upper (long) and lower (short).</summary>
Public Class CVolatilityBreakoutBands
    Inherits CLibIndicator

    Public Sub New()
        ' "Range" is read unrounded, so a multiplier such as 1.5 is kept.
        MyBase.New("VolatilityBreakoutBands", {"Periods", "Range"}, {14F, 2F})
    End Sub

    Protected Overrides Function Compute(ByVal oDP As CNSDPBase, ByVal oLib As CIndicatorLibBase, ByVal nNum As Integer, ByRef afLong() As Single, ByRef afShort() As Single) As Boolean
        ' afATR receives the library's last output and is dropped on return.
        Dim afATR() As Single = Nothing
        ' The first two outputs fill afLong and afShort, giving the two levels.
        Return oLib.indVolatilityBreakoutRange(0, nNum, oDP.ArrHigh(), oDP.ArrLow(), oDP.ArrClose(), P(0), mafParamValue(1), afLong, afShort, afATR)
    End Function

End Class

''' <summary>Average true range as a percent of the average close.</summary>
Public Class CVolatilityPriceRatio
    Inherits CLibIndicator

    Public Sub New()
        ' Same lengths and order as CVolatilityBreakout.
        MyBase.New("VolatilityPriceRatio", {"ATR Periods", "Periods"}, {14F, 20F})
    End Sub

    Protected Overrides Function Compute(ByVal oDP As CNSDPBase, ByVal oLib As CIndicatorLibBase, ByVal nNum As Integer, ByRef afLong() As Single, ByRef afShort() As Single) As Boolean
        ' High, low and close, then the ATR length and the period.
        Return oLib.indVolatilityPriceRatio(0, nNum, oDP.ArrHigh(), oDP.ArrLow(), oDP.ArrClose(), P(0), P(1), afLong)
    End Function

End Class

''' <summary>True range against its average.</summary>
Public Class CVolatilityRatio
    Inherits CLibIndicator

    Public Sub New()
        ' One period, default 14.
        MyBase.New("VolatilityRatio", {"Periods"}, {14F})
    End Sub

    Protected Overrides Function Compute(ByVal oDP As CNSDPBase, ByVal oLib As CIndicatorLibBase, ByVal nNum As Integer, ByRef afLong() As Single, ByRef afShort() As Single) As Boolean
        ' High, low and close, then the period.
        Return oLib.indVolatilityRatio(0, nNum, oDP.ArrHigh(), oDP.ArrLow(), oDP.ArrClose(), P(0), afLong)
    End Function

End Class

''' <summary>Williams %R.</summary>
Public Class CWILLR
    Inherits CLibIndicator

    Public Sub New()
        MyBase.New("WILLR", {"Periods"}, {14F})
    End Sub

    Protected Overrides Function Compute(ByVal oDP As CNSDPBase, ByVal oLib As CIndicatorLibBase, ByVal nNum As Integer, ByRef afLong() As Single, ByRef afShort() As Single) As Boolean
        ' High, low and close, then the rounded period.
        Return oLib.indWillR(0, nNum, oDP.ArrHigh(), oDP.ArrLow(), oDP.ArrClose(), P(0), afLong)
    End Function

End Class

''' <summary>Weighted close (high + low + 2 x close) / 4.</summary>
Public Class CWeightedClose
    Inherits CLibIndicator

    Public Sub New()
        MyBase.New("WeightedClose", New String() {}, New Single() {})
    End Sub

    Protected Overrides Function Compute(ByVal oDP As CNSDPBase, ByVal oLib As CIndicatorLibBase, ByVal nNum As Integer, ByRef afLong() As Single, ByRef afShort() As Single) As Boolean
        ' High, low and close, with no length.
        Return oLib.indWeightedClose(0, nNum, oDP.ArrHigh(), oDP.ArrLow(), oDP.ArrClose(), afLong)
    End Function

End Class

''' <summary>Weighted moving average of the close.</summary>
Public Class CWeightedMovAvg
    Inherits CLibIndicator

    Public Sub New()
        MyBase.New("WeightedMovAvg", {"Periods"}, {14F})
    End Sub

    Protected Overrides Function Compute(ByVal oDP As CNSDPBase, ByVal oLib As CIndicatorLibBase, ByVal nNum As Integer, ByRef afLong() As Single, ByRef afShort() As Single) As Boolean
        ' Only the close is passed.
        Return oLib.indWeightedMovAvg(0, nNum, oDP.ArrClose(), P(0), afLong)
    End Function

End Class

''' <summary>Wilder's volatility (average true range).</summary>
Public Class CWildersVolatility
    Inherits CLibIndicator

    Public Sub New()
        MyBase.New("WildersVolatility", {"Periods"}, {14F})
    End Sub

    Protected Overrides Function Compute(ByVal oDP As CNSDPBase, ByVal oLib As CIndicatorLibBase, ByVal nNum As Integer, ByRef afLong() As Single, ByRef afShort() As Single) As Boolean
        ' High, low and close, then the period.
        Return oLib.indWildersVolatility(0, nNum, oDP.ArrHigh(), oDP.ArrLow(), oDP.ArrClose(), P(0), afLong)
    End Function

End Class

''' <summary>Zero-lag exponential moving average of the close.</summary>
Public Class CZeroLagExpMovAvg
    Inherits CLibIndicator

    Public Sub New()
        MyBase.New("ZeroLagExpMovAvg", {"Periods"}, {14F})
    End Sub

    Protected Overrides Function Compute(ByVal oDP As CNSDPBase, ByVal oLib As CIndicatorLibBase, ByVal nNum As Integer, ByRef afLong() As Single, ByRef afShort() As Single) As Boolean
        ' Only the close is passed, over the rounded period.
        Return oLib.indZeroLagExponentialMovingAverage(0, nNum, oDP.ArrClose(), P(0), afLong)
    End Function

End Class
