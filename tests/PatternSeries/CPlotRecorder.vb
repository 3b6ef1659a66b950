''' <summary>A system plot that keeps what is drawn on it, one line of text a call.</summary>
Public Class CPlotRecorder
    Inherits CSystemPlotBase

    ''' <summary>
    ''' Each supported drawing call adds one formatted line, in call order, so tests can compare
    ''' what was drawn against expected text.
    ''' </summary>
    Public ReadOnly Calls As New List(Of String)

    Public Overrides Sub PlotPriceLine(ByVal lStartRecord As Integer, ByVal fStartValue As Single, ByVal lEndRecord As Integer, ByVal fEndValue As Single, ByVal lLineColor As Integer, ByVal nLineStyle As enuLineStyle, ByVal lLineWidth As Short)
        ' Line style and width are not kept. The Single values go through String.Format with the
        ' current culture, so a start of 10.5 can print as 10,5 on a machine that uses a decimal
        ' comma.
        Calls.Add(String.Format("Line {0} {1} {2} {3} {4}", lStartRecord, fStartValue, lEndRecord, fEndValue, lLineColor))
    End Sub

    Public Overrides Sub PlotPriceEngulfRect(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal fHighValue As Single, ByVal fLowValue As Single, ByVal lLineColor As Integer, ByVal nLineStyle As enuLineStyle, ByVal nLineWidth As Short)
        Calls.Add(String.Format("Rect {0} {1} {2} {3} {4}", lStartRec, lEndRec, fHighValue, fLowValue, lLineColor))
    End Sub
    Public Overrides Sub PlotPriceVerticalMarker(ByVal lRecords As Integer, ByVal fHigh As Single, ByVal fLow As Single, ByVal lLineColor As Integer, ByVal nLineStyle As enuLineStyle, ByVal lLineWidth As Short)
        Throw New NotSupportedException()
    End Sub
End Class
