Option Strict Off
Option Explicit On

Imports VTBase80

''' <summary>
''' Converts between a scale's user units and device pixels. A user point (X, Y) maps onto the
''' device rectangle in proportion to its place in the user rectangle; a log scale does the same
''' with the logarithm of Y.
''' </summary>
Public Class CScaling

    Public Shared Sub ConvertCoordinates(ByRef tScale As TypeUserScale, ByVal bUserToDevice As Boolean, ByVal fX As Single, ByVal fY As Single, ByRef fXOut As Single, ByRef fYOut As Single)
        Dim tFrom As tScale
        Dim tTo As tScale
        Dim dY As Double
        Dim dFromY As Double
        Dim dFromHeight As Double

        If bUserToDevice Then
            tFrom = tScale.tUserScale
            tTo = tScale.tDevScale
        Else
            tFrom = tScale.tDevScale
            tTo = tScale.tUserScale
        End If

        If tFrom.fWidth = 0 OrElse tFrom.fHeight = 0 Then
            fXOut = fX
            fYOut = fY
            Exit Sub
        End If

        fXOut = CSng(tTo.fOriginX + (CDbl(fX) - tFrom.fOriginX) * tTo.fWidth / tFrom.fWidth)

        If tScale.bLogScale AndAlso tScale.tUserScale.fOriginY > 0 AndAlso (tScale.tUserScale.fOriginY + tScale.tUserScale.fHeight) > 0 Then
            dFromY = Math.Log(tScale.tUserScale.fOriginY)
            dFromHeight = Math.Log(tScale.tUserScale.fOriginY + tScale.tUserScale.fHeight) - dFromY
            If bUserToDevice Then
                dY = Math.Log(Math.Max(fY, Single.Epsilon))
                fYOut = CSng(tTo.fOriginY + (dY - dFromY) * tTo.fHeight / dFromHeight)
            Else
                dY = dFromY + (CDbl(fY) - tFrom.fOriginY) * dFromHeight / tFrom.fHeight
                fYOut = CSng(Math.Exp(dY))
            End If
        Else
            fYOut = CSng(tTo.fOriginY + (CDbl(fY) - tFrom.fOriginY) * tTo.fHeight / tFrom.fHeight)
        End If
    End Sub

End Class
