Imports VTBase80

Partial Public Class CTradeStats

    ''' <summary>
    ''' The capital a trade plan ties up: for each leg, its first fill's quantity times what one
    ''' unit ties up (its dMargin, the margin of a contract or the price of a share; the fill's price
    ''' when no margin is given), summed over the legs and taken fMultiplier times. Buying 100 at 10
    ''' gives 1000; a spread of +1 and -1 contract at a margin of 2000 each gives 4000.
    ''' </summary>
    Public Shared Function Margin(ByVal aoOrderTradePlan() As COrderTradePlan, ByVal fMultiplier As Single, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String) As Double
        Dim oFirstOfLeg As New SortedList(Of Short, COrderTradePlan)
        Dim dCapital As Double

        If aoOrderTradePlan Is Nothing Then Return 0
        For Each oStep As COrderTradePlan In aoOrderTradePlan
            If Not oStep Is Nothing AndAlso Not oFirstOfLeg.ContainsKey(oStep.nLegID) Then oFirstOfLeg.Add(oStep.nLegID, oStep)
        Next
        For Each oStep As COrderTradePlan In oFirstOfLeg.Values
            If oStep.dMargin > 0 Then
                dCapital += Math.Abs(oStep.dMargin * oStep.fQuantity)
            Else
                dCapital += Math.Abs(CDbl(oStep.fPrice) * oStep.fQuantity)
            End If
        Next
        Return dCapital * fMultiplier
    End Function

End Class
