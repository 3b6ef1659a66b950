''' <summary>The indicators the finders ask for, computed on the series given by the program's own library.</summary>
Public Class CSeriesIndicators
    Inherits VTIndi80.CIndicatorLib
End Class
