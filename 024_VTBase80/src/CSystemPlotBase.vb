Public MustInherit Class CSystemPlotBase
End Class
