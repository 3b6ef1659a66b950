''' <summary>
''' The chart layer a system, stop or pattern draws on, in record numbers and price values of the
''' chart's data pack. The chart supplies the drawing.
''' </summary>
Public MustInherit Class CSystemPlotBase

    ' A rectangle from lStartRec to lEndRec between fHighValue and fLowValue.
    Public MustOverride Sub PlotPriceEngulfRect(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal fHighValue As Single, ByVal fLowValue As Single, ByVal lLineColor As Integer, ByVal nLineStyle As enuLineStyle, ByVal nLineWidth As Short)
    ' A vertical line at record lRecords from fHigh to fLow.
    Public MustOverride Sub PlotPriceVerticalMarker(ByVal lRecords As Integer, ByVal fHigh As Single, ByVal fLow As Single, ByVal lLineColor As Integer, ByVal nLineStyle As enuLineStyle, ByVal lLineWidth As Short)

End Class
