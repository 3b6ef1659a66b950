''' <summary>
''' A Fibonacci retracement: from the move's start (first point) to its end (second point), the
''' levels that retrace 0, 23.6, 38.2, 50, 61.8 and 100 percent of it.
''' </summary>
<ComClass(CDrawFibonacciClassId, CDrawFibonacciInterfaceId)>
Public Class CDrawFibonacci
    Inherits CDrawLevels

    Public Sub New()
        MyBase.New(enuGraphType.enuGraphTypeFibonacciRetracement, {0, 0.236F, 0.382F, 0.5F, 0.618F, 1})
        LineStyle = enuLineStyle.enuLineStyleDot
    End Sub

    Protected Overrides Function LevelLabel(ByVal nLevel As Integer) As String
        Return Format(mafLevels(nLevel) * 100, "0.0") & "%"
    End Function

    Protected Overrides ReadOnly Property Name() As String
        Get
            Return TL("Fibonacci Retracement")
        End Get
    End Property

End Class
