Option Strict On

Partial Friend Class ctlGAAccuracy

    ''' <summary>
    ''' The limits as the boxes show them: a box with a number sets that limit and switches it
    ''' on, an empty box switches it off. With bKeepInvalid a box holding something else leaves
    ''' its limit as tFilter had it; without, it switches the limit off.
    ''' </summary>
    Friend Sub GetFilterValues(ByRef tFilter As VTGeneticAlgorithmSolver80.CGeneticAlgorithm.TypeGALookup, ByVal bKeepInvalid As Boolean)
        ReadLimit(tFilter, "Profit", txtProfitPerTrade, bKeepInvalid)
        ReadLimit(tFilter, "APR", txtAPR, bKeepInvalid)
        ReadLimit(tFilter, "Hits", txtHits, bKeepInvalid)
        ReadLimit(tFilter, "HitRate", txtHitRate, bKeepInvalid)
        ReadLimit(tFilter, "Deviation", txtStdDeviation, bKeepInvalid)
        ReadLimit(tFilter, "MinSNR", txtSNR, bKeepInvalid)
        ReadLimit(tFilter, "MinExcursion", txtExcursion, bKeepInvalid)
        ReadLimit(tFilter, "MinWildersRisk", txtWildersRisk, bKeepInvalid)
        ReadLimit(tFilter, "MaxBarsInTrade", txtBarsInTrade, bKeepInvalid)
        ReadLimit(tFilter, "MinNumActiveGenes", txtActiveGenes, bKeepInvalid)
    End Sub

    Private Shared Sub ReadLimit(ByRef tFilter As VTGeneticAlgorithmSolver80.CGeneticAlgorithm.TypeGALookup, ByVal sLimit As String, ByVal txtLimit As TextBox, ByVal bKeepInvalid As Boolean)
        Dim sText As String = txtLimit.Text.Trim
        If sText.Length = 0 Then
            tFilter.SetLimit(sLimit, False, 0)
        ElseIf IsNumeric(sText) Then
            tFilter.SetLimit(sLimit, True, CSng(sText))
        ElseIf Not bKeepInvalid Then
            tFilter.SetLimit(sLimit, False, 0)
        End If
    End Sub

End Class
