Partial Public MustInherit Class CSystemPlotBase
    Public MustOverride Sub PlotPriceLine(ByVal lStartRecord As Integer, ByVal fStartValue As Single, ByVal lEndRecord As Integer, ByVal fEndValue As Single, _
                                         ByVal lLineColor As Integer, ByVal nLineStyle As enuLineStyle, ByVal lLineWidth As Short)
    Public MustOverride Sub PlotPriceEngulfRect(ByVal lStartRec As Integer, ByVal lEndRec As Integer, _
                                               ByVal fHighValue As Single, ByVal fLowValue As Single, ByVal lLineColor As Integer, _
                                               ByVal nLineStyle As enuLineStyle, ByVal nLineWidth As Short)
End Class
