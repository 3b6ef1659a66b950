Imports VTBase80

Partial Public Class CUtility

    ''' <summary>
    ''' The value of a spread from the prices of its two legs: each leg's price times its price
    ''' factor (and, for a pair trader, its weight), combined by the spread's operation.
    ''' </summary>
    Public Shared Function CalculateSpreadValue(ByVal fPrice1 As Single, ByVal fPrice2 As Single, ByVal fWeight1 As Single, ByVal fWeight2 As Single, ByVal nOperation As enuSpreadOperation, ByVal fFactor1 As Single, ByVal fFactor2 As Single, ByVal bPairTrader As Boolean) As Single
        Dim fA As Single = fPrice1 * If(fFactor1 = 0, 1.0!, fFactor1)
        Dim fB As Single = fPrice2 * If(fFactor2 = 0, 1.0!, fFactor2)
        If bPairTrader Then
            fA *= fWeight1
            fB *= fWeight2
        End If
        Select Case nOperation
            Case enuSpreadOperation.Addition : Return fA + fB
            Case enuSpreadOperation.SubtractionAB : Return fA - fB
            Case enuSpreadOperation.SubtractionBA : Return fB - fA
            Case enuSpreadOperation.Multiplication : Return fA * fB
            Case enuSpreadOperation.DivisionAB : Return If(fB = 0, 0.0!, fA / fB)
            Case enuSpreadOperation.DivisionBA : Return If(fA = 0, 0.0!, fB / fA)
        End Select
        Return fA - fB
    End Function

End Class
