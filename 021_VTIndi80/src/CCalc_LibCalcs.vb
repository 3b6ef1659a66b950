Option Strict On
Option Explicit On

Imports VTBase80

''' <summary>Simple moving average of the close.</summary>
Public NotInheritable Class CCalc_SimpleMovAvg
    Inherits CCalcBase

    Public Sub New()
        MyBase.New("Simple MovAvg", {"Number of Periods"}, {14}, {"MovAvg"}, {False}, 1)
    End Sub

    Public Overrides Sub Calculate(ByVal oDP As COTDPBase, ByVal nStartRec As Integer)
        If oDP.NumRec <= 0 Then Exit Sub
        mnNumRec = oDP.NumRec
        If mafSingle(0) Is Nothing Then nStartRec = 0
        nStartRec = Math.Max(nStartRec - P(0) + 1, 0)
        Call New CIndicatorLib().indSimpleMovAvg(nStartRec, mnNumRec - nStartRec, oDP.ArrClose(), P(0), mafSingle(0))
    End Sub

End Class

''' <summary>
''' Price targets a multiple of the average true range away from each close: above for longs,
''' below for shorts.
''' </summary>
Public NotInheritable Class CCalc_DynamicTarget
    Inherits CCalcBase

    Public Sub New()
        MyBase.New("Dynamic Target", {"ATR Periods", "ATR Multiple"}, {14, 2}, {"Long Target", "Short Target"}, {False, False}, 6)
    End Sub

    Public Overrides Sub Calculate(ByVal oDP As COTDPBase, ByVal nStartRec As Integer)
        Dim afATR() As Single = Nothing
        Dim afClose() As Single = oDP.ArrClose()
        mnNumRec = oDP.NumRec
        If Not New CIndicatorLib().indWildersVolatility(0, mnNumRec, oDP.ArrHigh(), oDP.ArrLow(), afClose, P(0), afATR) Then Exit Sub
        ReDim mafSingle(0)(mnNumRec - 1)
        ReDim mafSingle(1)(mnNumRec - 1)
        For i As Integer = P(0) - 1 To mnNumRec - 1
            mafSingle(0)(i) = afClose(i) + mafParam(1) * afATR(i)
            mafSingle(1)(i) = afClose(i) - mafParam(1) * afATR(i)
        Next
    End Sub

End Class

''' <summary>
''' Swing levels from the pivot points of the term (or of the given number of bars each side): the
''' latest swing high as the long entry level, flagged 1 on bars that trade up to it, and the latest
''' swing low as the short entry level, flagged 1 on bars that trade down to it.
''' </summary>
Public NotInheritable Class CCalc_DPSWLevels
    Inherits CCalcBase

    Public Sub New()
        MyBase.New("Swing Levels", {"Number of periods"}, {0}, {"Long Flag", "Long Level", "Short Flag", "Short Level"}, {True, False, True, False}, 5)
    End Sub

    Public Overrides Sub Calculate(ByVal oDP As COTDPBase, ByVal nStartRec As Integer)
        Dim anPeaks() As Integer = Nothing, anValleys() As Integer = Nothing
        Dim afHigh() As Single = oDP.ArrHigh(), afLow() As Single = oDP.ArrLow()
        mnNumRec = oDP.NumRec
        If Not New CIndicatorLib().indZigZag(0, mnNumRec, afHigh, afLow, If(P(0) > 0, P(0), TermPeriods(Term)), anPeaks, anValleys) Then Exit Sub
        ReDim manInteger(0)(mnNumRec - 1)
        ReDim mafSingle(1)(mnNumRec - 1)
        ReDim manInteger(2)(mnNumRec - 1)
        ReDim mafSingle(3)(mnNumRec - 1)
        For i As Integer = 0 To mnNumRec - 1
            If anPeaks(i) >= 0 Then
                mafSingle(1)(i) = afHigh(anPeaks(i))
                If afHigh(i) >= mafSingle(1)(i) Then manInteger(0)(i) = 1
            End If
            If anValleys(i) >= 0 Then
                mafSingle(3)(i) = afLow(anValleys(i))
                If afLow(i) <= mafSingle(3)(i) Then manInteger(2)(i) = 1
            End If
        Next
    End Sub

End Class

''' <summary>
''' Trend lines of the term: an upper line through each pair of successive peaks and a lower line
''' through each pair of successive valleys (pivot points with the term's bars on each side). A
''' line is known from the bar that confirms its second pivot; it is broken at the first later
''' close beyond it.
''' </summary>
Public NotInheritable Class CCalc_DPTrendLines
    Inherits CCalcBase

    Private ReadOnly maoLines() As List(Of tTrendLine) = {New List(Of tTrendLine), New List(Of tTrendLine)}

    Public Sub New()
        MyBase.New("Trend Lines", {"Number of periods"}, {0}, New String() {}, New Boolean() {}, 4)
    End Sub

    Public Overrides Sub Calculate(ByVal oDP As COTDPBase, ByVal nStartRec As Integer)
        Dim anPeaks() As Integer = Nothing, anValleys() As Integer = Nothing
        Dim afHigh() As Single = oDP.ArrHigh(), afLow() As Single = oDP.ArrLow(), afClose() As Single = oDP.ArrClose()
        Dim nPeriods As Integer = If(P(0) > 0, P(0), TermPeriods(Term))
        mnNumRec = oDP.NumRec
        If Not New CIndicatorLib().indZigZag(0, mnNumRec, afHigh, afLow, nPeriods, anPeaks, anValleys) Then Exit Sub
        maoLines(0).Clear()
        maoLines(1).Clear()
        AddLines(maoLines(0), anValleys, afLow, afClose, nPeriods, False)
        AddLines(maoLines(1), anPeaks, afHigh, afClose, nPeriods, True)
    End Sub

    Private Sub AddLines(ByVal oLines As List(Of tTrendLine), ByVal anPivot() As Integer, ByVal afPrice() As Single, ByVal afClose() As Single, ByVal nPeriods As Integer, ByVal bUpper As Boolean)
        Dim nFirst As Integer = -1
        For i As Integer = 0 To mnNumRec - 1
            Dim nSecond As Integer = anPivot(i)
            If nSecond < 0 Then Continue For
            If nFirst >= 0 AndAlso nFirst <> nSecond Then
                Dim tLine As tTrendLine
                tLine.fSlope = (afPrice(nSecond) - afPrice(nFirst)) / (nSecond - nFirst)
                tLine.fIntercept = afPrice(nFirst) - tLine.fSlope * nFirst
                tLine.nStart = nFirst
                tLine.nStop = nSecond
                tLine.nStopValid = i
                tLine.nValid = 1
                tLine.nBroken = -1
                For k As Integer = i To mnNumRec - 1
                    Dim fLine As Single = tLine.fIntercept + tLine.fSlope * k
                    If (bUpper AndAlso afClose(k) > fLine) OrElse (Not bUpper AndAlso afClose(k) < fLine) Then
                        tLine.nBroken = k
                        Exit For
                    End If
                Next
                oLines.Add(tLine)
            End If
            nFirst = nSecond
        Next
    End Sub

    Public Overrides Function TrendLineData(ByVal bUpper As Boolean, ByVal lTrendLineRec As Integer) As tTrendLine
        Return maoLines(If(bUpper, 1, 0))(lTrendLineRec)
    End Function

    Public Overrides Sub SetTrendLineData(ByVal bUpper As Boolean, ByVal lTrendLineRec As Integer, ByRef nData As tTrendLine)
        Dim oLines As List(Of tTrendLine) = maoLines(If(bUpper, 1, 0))
        While oLines.Count <= lTrendLineRec
            oLines.Add(New tTrendLine)
        End While
        oLines(lTrendLineRec) = nData
    End Sub

    ''' <summary>The latest line known at bar lRec; nValid 0 when there is none yet.</summary>
    Public Overrides ReadOnly Property TrendLineDataByRecord(ByVal bUpper As Boolean, ByVal lRec As Integer) As tTrendLine
        Get
            Dim tFound As New tTrendLine
            For Each tLine As tTrendLine In maoLines(If(bUpper, 1, 0))
                If tLine.nStopValid <= lRec Then tFound = tLine
            Next
            Return tFound
        End Get
    End Property

End Class

''' <summary>
''' Wilder's pivots: the swing highs and lows (pivot points with the term's bars on each side) known
''' at a bar, most recent first.
''' </summary>
Public NotInheritable Class CCalc_WildersPivots
    Inherits CCalcBase

    Private manPeaks() As Integer
    Private manValleys() As Integer
    Private mafHigh() As Single
    Private mafLow() As Single

    Public Sub New()
        MyBase.New("Wilders Pivots", {"Number of periods"}, {0}, New String() {}, New Boolean() {}, 5)
    End Sub

    Public Overrides Sub Calculate(ByVal oDP As COTDPBase, ByVal nStartRec As Integer)
        mnNumRec = oDP.NumRec
        mafHigh = oDP.ArrHigh()
        mafLow = oDP.ArrLow()
        manPeaks = Nothing
        manValleys = Nothing
        Call New CIndicatorLib().indZigZag(0, mnNumRec, mafHigh, mafLow, If(P(0) > 0, P(0), TermPeriods(Term)), manPeaks, manValleys)
    End Sub

    ''' <summary>
    ''' At bar nRec: the newest pivot (type 1 high, -1 low, its value and bar), the known highs and
    ''' lows, most recent first, and bSignalOK when the newest pivot became known at nRec. False
    ''' when no pivot is known yet.
    ''' </summary>
    Public Overrides Function WildersPivotData(ByVal nRec As Integer, ByRef nPivotType As Integer, ByRef fNewPivot As Single, ByRef nNewPivotBar As Integer, ByRef anLowBar() As Integer, ByRef afLowPivot() As Single, ByRef anHighBar() As Integer, ByRef afHighPivot() As Single, ByRef bSignalOK As Boolean) As Boolean
        If manPeaks Is Nothing OrElse nRec >= mnNumRec Then Return False
        anHighBar = Known(manPeaks, nRec)
        anLowBar = Known(manValleys, nRec)
        afHighPivot = Array.ConvertAll(anHighBar, Function(n) mafHigh(n))
        afLowPivot = Array.ConvertAll(anLowBar, Function(n) mafLow(n))
        If manPeaks(nRec) < 0 AndAlso manValleys(nRec) < 0 Then Return False
        If manPeaks(nRec) > manValleys(nRec) Then
            nPivotType = 1 : nNewPivotBar = manPeaks(nRec) : fNewPivot = mafHigh(nNewPivotBar)
            bSignalOK = nRec = 0 OrElse manPeaks(nRec - 1) <> manPeaks(nRec)
        Else
            nPivotType = -1 : nNewPivotBar = manValleys(nRec) : fNewPivot = mafLow(nNewPivotBar)
            bSignalOK = nRec = 0 OrElse manValleys(nRec - 1) <> manValleys(nRec)
        End If
        Return True
    End Function

    Private Shared Function Known(ByVal anPivot() As Integer, ByVal nRec As Integer) As Integer()
        Dim anBars As New List(Of Integer)
        For i As Integer = nRec To 0 Step -1
            If anPivot(i) >= 0 AndAlso (anBars.Count = 0 OrElse anBars(anBars.Count - 1) <> anPivot(i)) Then anBars.Add(anPivot(i))
        Next
        Return anBars.ToArray()
    End Function

End Class

''' <summary>
''' Point and figure of the closes: X columns rise and O columns fall by whole boxes, and a column
''' turns when the close moves Reversal boxes against it. Box size 0 takes 1% of the last close.
''' </summary>
Public NotInheritable Class CCalc_PointAndFigure
    Inherits CCalcBase

    Private ReadOnly maoColumns As New List(Of CPNFColumn)
    Private ReadOnly maoBoxes As New List(Of CPNFBox)

    Public Sub New()
        MyBase.New("Point and Figure", {"Box Size", "Reversal"}, {0, 3}, New String() {}, New Boolean() {}, 3)
    End Sub

    Public Overrides Sub Calculate(ByVal oDP As COTDPBase, ByVal nStartRec As Integer)
        Dim afClose() As Single = oDP.ArrClose()
        mnNumRec = oDP.NumRec
        maoColumns.Clear()
        maoBoxes.Clear()
        If mnNumRec < 2 Then Exit Sub
        Dim fBox As Single = If(mafParam(0) > 0, mafParam(0), afClose(mnNumRec - 1) / 100)
        If fBox <= 0 Then Exit Sub
        Dim fBase As Single = CSng(Math.Floor(afClose(0) / fBox) * fBox)
        Dim oColumn As CPNFColumn = Nothing
        For i As Integer = 1 To mnNumRec - 1
            If oColumn Is Nothing Then
                If Math.Abs(afClose(i) - fBase) >= fBox Then
                    oColumn = NewColumn(afClose(i) > fBase, fBase, i)
                    Extend(oColumn, afClose(i), i, fBox)
                End If
            ElseIf (oColumn.bRising AndAlso afClose(i) >= oColumn.fTop + fBox) OrElse (Not oColumn.bRising AndAlso afClose(i) <= oColumn.fBottom - fBox) Then
                Extend(oColumn, afClose(i), i, fBox)
            ElseIf (oColumn.bRising AndAlso afClose(i) <= oColumn.fTop - P(1) * fBox) OrElse (Not oColumn.bRising AndAlso afClose(i) >= oColumn.fBottom + P(1) * fBox) Then
                oColumn = NewColumn(Not oColumn.bRising, If(oColumn.bRising, oColumn.fTop - fBox, oColumn.fBottom + fBox), i)
                Extend(oColumn, afClose(i), i, fBox)
            End If
        Next
    End Sub

    Private Function NewColumn(ByVal bRising As Boolean, ByVal fEdge As Single, ByVal nRec As Integer) As CPNFColumn
        Dim oColumn As New CPNFColumn With {.bRising = bRising, .fTop = fEdge, .fBottom = fEdge, .nStartRec = nRec, .nEndRec = nRec, .nFirstBox = maoBoxes.Count}
        maoColumns.Add(oColumn)
        Return oColumn
    End Function

    ''' <summary>Adds the whole boxes between the column's end and fClose.</summary>
    Private Sub Extend(ByVal oColumn As CPNFColumn, ByVal fClose As Single, ByVal nRec As Integer, ByVal fBox As Single)
        While If(oColumn.bRising, fClose >= oColumn.fTop + fBox, fClose <= oColumn.fBottom - fBox)
            If oColumn.bRising Then
                maoBoxes.Add(New CPNFBox With {.fPrice = oColumn.fTop, .nColumn = maoColumns.Count - 1, .nRec = nRec})
                oColumn.fTop += fBox
            Else
                oColumn.fBottom -= fBox
                maoBoxes.Add(New CPNFBox With {.fPrice = oColumn.fBottom, .nColumn = maoColumns.Count - 1, .nRec = nRec})
            End If
            oColumn.nNumBoxes += 1
            oColumn.nEndRec = nRec
        End While
    End Sub

    ''' <summary>The columns and boxes; afData holds each box's price and bar.</summary>
    Public Overrides Sub PointAndFigureData(ByRef atColumns() As CPNFColumn, ByRef nNumColumns As Integer, ByRef atBoxes() As CPNFBox, ByRef nNumBoxes As Integer, ByRef afData()() As Single)
        atColumns = maoColumns.ToArray()
        nNumColumns = maoColumns.Count
        atBoxes = maoBoxes.ToArray()
        nNumBoxes = maoBoxes.Count
        afData = maoBoxes.ConvertAll(Function(o) New Single() {o.fPrice, o.nRec}).ToArray()
    End Sub

End Class

''' <summary>
''' Profit and loss curves of an options position over a range of underlying prices. The options
''' window works the curves out from the position and hands them in through SetArraySingleData; the
''' data pack's bars give nothing to compute them from, so Calculate only counts what is held.
''' </summary>
Public NotInheritable Class CCalc_OptionP_LCurves
    Inherits CCalcBase

    Public Sub New()
        MyBase.New("Option P&L Curves", New String() {}, New Single() {}, {"Underlying Price", "Profit/Loss Today", "Profit/Loss at Expiration"}, {False, False, False}, 9)
    End Sub

    Public Overrides Sub Calculate(ByVal oDP As COTDPBase, ByVal nStartRec As Integer)
        mnNumRec = If(mafSingle(0) Is Nothing, 0, mafSingle(0).Length)
    End Sub

End Class
