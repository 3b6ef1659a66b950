''' <summary>
''' A trend line with price levels between its two points, each drawn across to the last bar with
''' its label: the Fibonacci retracement (CDrawFibonacci) and the rule of eighths (CDrawEights).
''' </summary>
Public MustInherit Class CDrawLevels
    Inherits CDrawTrendline

    ''' <summary>
    ''' The levels as parts of the move from the first point (0) to the second (1), and their labels.
    ''' </summary>
    Protected ReadOnly mafLevels() As Single
    Protected MustOverride Function LevelLabel(ByVal nLevel As Integer) As String

    Protected Sub New(ByVal nType As enuGraphType, ByVal afLevels() As Single)
        LineType = nType
        mafLevels = afLevels
    End Sub

    Protected Overrides Sub DrawMarks(ByVal fLastX As Single, ByVal nColor As Integer)
        Dim fFromX As Single = Math.Min(mfX1, mfX2)
        For i As Integer = 0 To mafLevels.Length - 1
            Dim fPrice As Single = mfY2 - (mfY2 - mfY1) * mafLevels(i)
            moPicture.Line(0, fFromX, fPrice, fLastX, fPrice, nColor)
            moPicture.Text(LevelLabel(i), fFromX, fPrice, 0, 0, nColor, Nothing, enuTextFormat.enuTextFormatLeftBottom)
        Next
    End Sub

End Class
