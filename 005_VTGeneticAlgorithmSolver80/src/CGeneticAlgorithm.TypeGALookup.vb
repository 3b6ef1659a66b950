Option Strict On

Partial Public Class CGeneticAlgorithm

    Partial Public Structure TypeGALookup

        ''' <summary>
        ''' Sets one limit and its switch. sLimit is the name the voting engine stores it under:
        ''' Profit (profit per trade), APR, Hits, HitRate, Deviation (the maximum), MinSNR,
        ''' MinWildersRisk, MinExcursion, MaxBarsInTrade, MinNumActiveGenes. An unknown name
        ''' changes nothing and gives False.
        ''' </summary>
        Public Function SetLimit(ByVal sLimit As String, ByVal bEnabled As Boolean, ByVal fValue As Single) As Boolean
            Select Case sLimit.ToUpperInvariant
                Case "PROFIT" : bMinPPT = bEnabled : fMinPPT = fValue
                Case "APR" : bMinAPR = bEnabled : fMinAPR = fValue
                Case "HITS" : bMinHits = bEnabled : nMinHits = CInt(fValue)
                Case "HITRATE" : bMinHitRate = bEnabled : fMinHitRate = fValue
                Case "DEVIATION" : bMaxDeviation = bEnabled : fMaxDeviation = fValue
                Case "MINSNR" : bMinSNR = bEnabled : fMinSNR = fValue
                Case "MINWILDERSRISK" : bMinWildersRisk = bEnabled : fMinWildersRisk = fValue
                Case "MINEXCURSION" : bMinExcursion = bEnabled : fMinExcursion = fValue
                Case "MAXBARSINTRADE" : bMaxBarsInTrade = bEnabled : fMaxBarsInTrade = fValue
                Case "MINNUMACTIVEGENES" : bMinNumActiveGenes = bEnabled : nMinNumActiveGenes = CInt(fValue)
                Case Else : Return False
            End Select
            Return True
        End Function

    End Structure

End Class
