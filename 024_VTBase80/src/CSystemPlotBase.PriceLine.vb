' Declares a price line for CSystemPlotBase, from a start record and value to an end record and
' value.
Partial Public MustInherit Class CSystemPlotBase
    Public MustOverride Sub PlotPriceLine(ByVal lStartRecord As Integer, ByVal fStartValue As Single, ByVal lEndRecord As Integer, ByVal fEndValue As Single, _
                                         ByVal lLineColor As Integer, ByVal nLineStyle As enuLineStyle, ByVal lLineWidth As Short)
End Class
