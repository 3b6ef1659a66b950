''' <summary>
''' A named system plot of one kind (PlotType) on which whole signal sets are drawn.
''' </summary>
Public MustInherit Class CSystemPlotExBase
    Inherits CSystemPlotBase

    Public MustOverride ReadOnly Property PlotType() As enuPlotType
    ' The label shown for what is drawn.
    Public MustOverride Property Name() As String
    Public MustOverride Sub PlotPriceSignals(ByVal oSignals As CSignalsBase)

End Class
