''' <summary>
''' The rule of eighths: the range between the two points in eighths (0/8 at the lower, 8/8 at the
''' higher), each a level.
''' </summary>
<ComClass(CDrawEightsClassId, CDrawEightsInterfaceId)>
Public Class CDrawEights
    Inherits CDrawLevels

    Public Sub New()
        MyBase.New(enuGraphType.enuGraphTypeEights, Enumerable.Range(0, 9).Select(Function(n) n / 8.0F).ToArray())
    End Sub

    Protected Overrides Function LevelLabel(ByVal nLevel As Integer) As String
        ' Counted up from the lower point.
        Return If(mfY2 >= mfY1, 8 - nLevel, nLevel) & "/8"
    End Function

    Protected Overrides ReadOnly Property Name() As String
        Get
            Return TL("Rule of Eighths")
        End Get
    End Property

End Class
