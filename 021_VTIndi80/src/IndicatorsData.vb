Option Strict On
Option Explicit On

Imports VTBase80

''' <summary>Commercial net long contracts (long minus short) of the COT reports, per bar.</summary>
Public Class CCOTNetLongs
    Inherits CLibIndicator

    Public Sub New()
        MyBase.New("COTNetLongs", New String() {}, New Single() {})
    End Sub

    Protected Overrides Function Compute(ByVal oDP As CNSDPBase, ByVal oLib As CIndicatorLibBase, ByVal nNum As Integer, ByRef afLong() As Single, ByRef afShort() As Single) As Boolean
        afLong = CommercialNetLongs(oDP)
        Return afLong IsNot Nothing
    End Function

    ''' <summary>
    ''' The commercial net longs of the pack's COT reports laid on its bars (CCalc_DPCOTData), one
    ''' value per bar; bars past the last report's week get 0. Nothing without reports.
    ''' </summary>
    Friend Shared Function CommercialNetLongs(ByVal oDP As CNSDPBase) As Single()
        Dim oCalc As New CCalc_DPCOTData
        Dim afNet() As Single
        oCalc.Calculate(CType(oDP, COTDPBase), 0)
        afNet = oCalc.ArraySingleData(0)
        If afNet Is Nothing Then Return Nothing
        ReDim Preserve afNet(oDP.NumRec - 1)
        Return afNet
    End Function

End Class

''' <summary>
''' COT index: where the commercial net longs stand between their lowest and highest of the last
''' nPeriods bars, 0 to 100 (50 when those are equal).
''' </summary>
Public Class CCOTIndex
    Inherits CLibIndicator

    Public Sub New()
        MyBase.New("COTIndex", {"Periods"}, {26})
    End Sub

    Protected Overrides Function Compute(ByVal oDP As CNSDPBase, ByVal oLib As CIndicatorLibBase, ByVal nNum As Integer, ByRef afLong() As Single, ByRef afShort() As Single) As Boolean
        Dim afNet() As Single = CCOTNetLongs.CommercialNetLongs(oDP)
        Dim afHighest() As Single = Nothing, afLowest() As Single = Nothing
        If afNet Is Nothing Then Return False
        If Not oLib.indHighestHigh(0, nNum, afNet, P(0), afHighest) OrElse Not oLib.indLowestLow(0, nNum, afNet, P(0), afLowest) Then Return False
        ReDim afLong(nNum - 1)
        For i As Integer = P(0) - 1 To nNum - 1
            If afHighest(i) = afLowest(i) Then
                afLong(i) = 50
            Else
                afLong(i) = 100 * (afNet(i) - afLowest(i)) / (afHighest(i) - afLowest(i))
            End If
        Next
        Return True
    End Function

End Class

''' <summary>
''' Seasonality projected on each bar: the pack's typical year (CCalc_SeasonalityModule, the
''' compounded mean change of each trading day of the year) read at the bar's day of its year.
''' </summary>
Public Class CSeasonalityIndicator
    Inherits CLibIndicator

    Public Sub New()
        MyBase.New("Seasonality", New String() {}, New Single() {})
    End Sub

    Protected Overrides Function Compute(ByVal oDP As CNSDPBase, ByVal oLib As CIndicatorLibBase, ByVal nNum As Integer, ByRef afLong() As Single, ByRef afShort() As Single) As Boolean
        Dim oCalc As New CCalc_SeasonalityModule
        Dim afYear() As Single
        Dim adDate() As Date = oDP.ArrDate()
        Dim nDay As Integer
        oCalc.Calculate(CType(oDP, COTDPBase), 0)
        afYear = oCalc.ArraySingleData(1)
        If afYear Is Nothing OrElse afYear.Length = 0 Then Return False
        ReDim afLong(nNum - 1)
        For i As Integer = 0 To nNum - 1
            If i > 0 AndAlso adDate(i).Year = adDate(i - 1).Year Then nDay += 1 Else nDay = 0
            If nDay < afYear.Length Then afLong(i) = afYear(nDay)
        Next
        Return True
    End Function

End Class

''' <summary>
''' Floor trader pivots from the previous bar: pivot P = (high + low + close) / 3, first resistance
''' R1 = 2P - low (long) and the line of the Level (short; FloorPivot(nLevel) of the scripts): 0 the
''' pivot, 1 R1, 2 S1 = 2P - high, 3 R2 = P + (high - low), 4 S2 = P - (high - low),
''' 5 R3 = high + 2 (P - low), 6 S3 = low - 2 (high - P).
''' </summary>
Public Class CFloorPivot
    Inherits CLibIndicator

    Public Sub New()
        Me.New("FloorPivot")
    End Sub

    Protected Sub New(ByVal sName As String)
        MyBase.New(sName, {"Level"}, {2F})
    End Sub

    Protected Overrides Function Compute(ByVal oDP As CNSDPBase, ByVal oLib As CIndicatorLibBase, ByVal nNum As Integer, ByRef afLong() As Single, ByRef afShort() As Single) As Boolean
        Dim afHigh() As Single = oDP.ArrHigh(), afLow() As Single = oDP.ArrLow(), afClose() As Single = oDP.ArrClose()
        Dim adDate() As Date = oDP.ArrDate()
        If nNum < 2 Then Return False
        ReDim afLong(nNum - 1)
        ReDim afShort(nNum - 1)
        For i As Integer = 1 To nNum - 1
            Dim nPrev As Integer = PreviousPeriod(adDate, i)
            If nPrev < 0 Then Continue For
            Dim fHigh As Single = afHigh(nPrev), fLow As Single = afLow(nPrev)
            For k As Integer = FirstOfPeriod(adDate, nPrev) To nPrev
                fHigh = Math.Max(fHigh, afHigh(k))
                fLow = Math.Min(fLow, afLow(k))
            Next
            Dim fPivot As Single = (fHigh + fLow + afClose(nPrev)) / 3
            afLong(i) = 2 * fPivot - fLow
            afShort(i) = {fPivot, afLong(i), 2 * fPivot - fHigh, fPivot + fHigh - fLow, fPivot - fHigh + fLow, fHigh + 2 * (fPivot - fLow), fLow - 2 * (fHigh - fPivot)}(P(0))
        Next
        Return True
    End Function

    ''' <summary>The last bar of the period before bar nRec's: here simply the bar before.</summary>
    Protected Overridable Function PreviousPeriod(ByVal adDate() As Date, ByVal nRec As Integer) As Integer
        Return nRec - 1
    End Function

    ''' <summary>The first bar of the period bar nRec closes.</summary>
    Protected Overridable Function FirstOfPeriod(ByVal adDate() As Date, ByVal nRec As Integer) As Integer
        Return nRec
    End Function

End Class

''' <summary>Floor trader pivots from the previous day's high, low and close, for intraday bars.</summary>
Public Class CFloorPivotDaily
    Inherits CFloorPivot

    Public Sub New()
        MyBase.New("FloorPivotDaily")
    End Sub

    Protected Overrides Function PreviousPeriod(ByVal adDate() As Date, ByVal nRec As Integer) As Integer
        Dim nPrev As Integer = nRec - 1
        While nPrev >= 0 AndAlso adDate(nPrev).Date = adDate(nRec).Date
            nPrev -= 1
        End While
        Return nPrev
    End Function

    Protected Overrides Function FirstOfPeriod(ByVal adDate() As Date, ByVal nRec As Integer) As Integer
        Dim nFirst As Integer = nRec
        While nFirst > 0 AndAlso adDate(nFirst - 1).Date = adDate(nRec).Date
            nFirst -= 1
        End While
        Return nFirst
    End Function

End Class
