Imports System.Runtime.InteropServices
Imports VTBase80
Imports VTBase80.modOTError
Imports VCheck.modLocalize
Imports VTUtility80

Partial Public Class CGeneticAlgorithm
    Implements System.Runtime.Serialization.ISerializable
#Region " Genetic Algorithm "
    '-----------------------------------------------------------------------------
    'Genetic Algorithm - specific member variables, accessors and subs etc.
    '-----------------------------------------------------------------------------
    ' The other settings and constraints are declared with the filters in CGeneticAlgorithm.vb.
    Private mnNumGenes As Short

    Private mbConstraintMinProfitEnabled As Boolean

    '----------------------------------------------------------------------------------------
    'mafGridLong() and mafGridShort() hold the discretization intervals generated for
    'each gene.  A default grid is calculated uniformly.
    '-----------------------------------------------------------------------------------------
    Private mafGridLong(,) As Single


    '-----------------------------------------------------------------------------------------
    'manLookUp() is a look up table which stores (extra) information about what values 
    'of the data match what intervals.  It is re-calculated each time the grid is changed.
    '-----------------------------------------------------------------------------------------

    '-----------------------------------------------------------------------------------------
    'manTypeLong() and manTypeShort() hold the type (e.g. discrete or continuous) of each gene
    '-----------------------------------------------------------------------------------------
    Private manTypeLong() As enuGeneType

    '-----------------------------------------------------------------------------------------
    'msName is the file name for the KB
    '-----------------------------------------------------------------------------------------


    '-----------------------------------------------------------------------------------------
    'mbDontCare tells the GA whether to allow don't care's in the KB genes
    '-----------------------------------------------------------------------------------------


    '-----------------------------------------------------------------------------------------
    'matPopulation() and matGoodRules() are arrays of chromosomes.  
    'Note that matGoodRules() holds mnNumRules OUT of a total of mnPopulationSize chromosomes.
    'mnRulesFound is the number of rules actually found (<= mnPopulationSize)
    '-----------------------------------------------------------------------------------------
    Private matPopulation() As CChromosome

    '-----------------------------------------------------------------------------------------
    'mnFitnessType holds the criterion used to calculate fitness for each chromosome
    'e.g. APR, Profit, etc.
    '-----------------------------------------------------------------------------------------


#End Region

#Region " GA Sub CalculateFitness "
    '*****************************************************************************
    'This calculates the fitness of every member of the population, for the 
    'current generation
    '***************************************************************************** 
    Public Sub CalculateFitness(ByVal anDataSet(,) As Single,
                                ByVal afProfit() As Single,
                                ByVal afAPR() As Single,
                                ByVal anBarsInTrade() As Integer,
                                ByVal afSNR() As Single,
                                ByVal afExcursion() As Single,
                                ByVal afWildersRisk() As Single,
                                ByVal afVBATarget() As Single,
                                ByVal lNumRecs As Long,
                                ByVal nGenes As Integer)


        ' The constraint penalties are set only when their constraint is enabled, and stay 0 when
        ' it is disabled.
        Dim nNoOfHits As Integer,
            nNoOfHRHits As Integer,
            fMinAPRConstraint As Single,
            fMinHREffect As Single,
            fMinNumHitsConstraint As Single,
            fMinProfitConstraint As Single,
            bValid As Boolean,
            nIndex As Integer,
            nPrevIndex As Integer


        ' These per-hit arrays are shared by all members and only ever grow. Only slots 0 to .Hits
        ' - 1 belong to the member currently being scored.
        Dim vProfit() As Single
        Dim vAPR() As Single
        Dim vHitRate() As Single
        Dim vExcursion() As Single
        Dim vSNR() As Single
        Dim vWildersRisk() As Single
        Dim vCurrentTargetValue() As Single
        Dim vCurrentFitnessValue() As Single
        Dim fAverageTargetValue As Single
        Dim fSum As Single
        Dim sBugInfo As String = String.Empty
        Try


            vProfit = Nothing
            vAPR = Nothing
            vHitRate = Nothing
            vSNR = Nothing
            vExcursion = Nothing
            vWildersRisk = Nothing
            vCurrentTargetValue = Nothing
            vCurrentFitnessValue = Nothing

            'Loop thru all individuals in current generation, and
            'calculate their fitness.
            For i As Integer = 0 To mnPopulationSize + mnNoOfRules - 1
                With matPopulation(i)
                    Call .Reset()
                    nNoOfHRHits = 0
                    nNoOfHits = 0
                    ' Starting at -2 means record 0 can never be mistaken for the record right
                    ' after the previous match.
                    nPrevIndex = -2
                    For j As Integer = 0 To nGenes - 1
                        ' A gene value of -1 is a don't care.
                        If .Genes(j) <> -1 Then
                            'This is an active gene...
                            .NumActiveGenes += 1
                        End If
                    Next

                    'A potential rule without enough info in the conjunctive premise
                    '(when don't cares are allowed) gets no hits
                    If Not (mbDontCare And .NumActiveGenes < mnConstraintMinNumActiveGenes) Then
                        'Skip the leading don't cares to find the first active gene
                        For l As Integer = 0 To nGenes - 1
                            ' In this loop nNoOfHits is reused as the index of the first active
                            ' gene, not as a hit count. The real count is .Hits.
                            If .Genes(l) = -1 Then
                                nNoOfHits += 1
                            Else
                                Exit For
                            End If
                        Next

                        'Loop thru every sample in the data set
                        For k As Integer = 0 To manLookUp(nNoOfHits, .Genes(nNoOfHits)).Count - 1 'For each data sample
                            bValid = True

                            'Is this a hit?
                            If nNoOfHits < nGenes - 1 Then
                                For l As Integer = nNoOfHits + 1 To nGenes - 1
                                    If .Genes(l) <> -1 Then
                                        ' Gene values are compared with bin ids. anDataSet is
                                        ' indexed (gene, record) and must hold the discretized
                                        ' data.
                                        If .Genes(l) <> anDataSet(l, CInt(manLookUp(nNoOfHits, .Genes(nNoOfHits))(k))) Then
                                            bValid = False
                                            Exit For
                                        End If
                                    End If
                                Next l
                            End If


                            If bValid = True Then 'If it WAS a hit, continue...
                                'how close was we?
                                If .Hits = 0 Then
                                    .Fitness = 0
                                    .Profit = 0
                                    .APR = 0
                                    .HitRate = 0
                                    .SignalToNoiseRatio = 0
                                    .WildersRisk = 0
                                    .AvgBarsInTrade = 0
                                    .Excursion = 0
                                    fAverageTargetValue = 0
                                End If
                                nIndex = CInt(manLookUp(nNoOfHits, .Genes(nNoOfHits))(k))
                                ' A match only counts as a new hit when its record does not
                                ' directly follow the previously matched record, so a run of
                                ' adjacent records is one trade. For example, matches at records
                                ' 10, 11, 12 and 20 give 2 hits. This relies on each lookup list
                                ' holding record indices in ascending order.
                                If nIndex <> nPrevIndex + 1 Then
                                    'WE HAVE A NEW HIT!
                                    .Profit += afProfit(nIndex)

                                    ReDim Preserve vProfit(0 To .Hits)
                                    vProfit(.Hits) = afProfit(nIndex)

                                    .APR += afAPR(nIndex)

                                    ReDim Preserve vAPR(0 To .Hits)
                                    vAPR(.Hits) = afAPR(nIndex)

                                    ReDim Preserve vHitRate(0 To .Hits)
                                    'Optimize the hit rate taking into account the potential of profit for every trade.
                                    If afProfit(nIndex) >= CSng(IIf(mbConstraintMinHitRateEnabled, mfConstraintMinHRProfit, 0)) Then
                                        nNoOfHRHits += 1
                                        vHitRate(.Hits) = 100
                                    Else
                                        vHitRate(.Hits) = 0
                                    End If


                                    .SignalToNoiseRatio += afSNR(nIndex)

                                    ReDim Preserve vSNR(0 To .Hits)
                                    vSNR(.Hits) = afSNR(nIndex)

                                    .Excursion += afExcursion(nIndex)

                                    ReDim Preserve vExcursion(0 To .Hits)
                                    vExcursion(.Hits) = afExcursion(nIndex)

                                    .WildersRisk += afWildersRisk(nIndex)

                                    ReDim Preserve vWildersRisk(0 To .Hits)
                                    vWildersRisk(.Hits) = afWildersRisk(nIndex)

                                    'Calculate current VBA target ratio
                                    fAverageTargetValue += afVBATarget(nIndex)

                                    ReDim Preserve vCurrentTargetValue(0 To .Hits)
                                    vCurrentTargetValue(.Hits) = afVBATarget(nIndex)

                                    .Hits += 1
                                    .AvgBarsInTrade += anBarsInTrade(nIndex)
                                End If

                                ' This is updated on every match, not just on new hits, so a whole
                                ' run of adjacent records is absorbed by its first record.
                                nPrevIndex = nIndex

                                ' There is a fixed cap of 1000 hits per member, whatever the data
                                ' size. A member above the cap is reset and its scan stops.
                                If .Hits > 1000 Then
                                    .Reset() 'This rule is too general, it matches too much of the Knowledge Base
                                    Exit For 'e.g. 
                                    '-->say we have just one INACTIVE_GENE (don't care) in the premise
                                    '-->say the number of discretization intervals are 5
                                    '-->say the data set is 2000 samples
                                    '-->Then one gene in this rule will hit 2000 / 5 = 400 samples.
                                    '-->The same gene will similarly hit 400 samples if it were any other island though
                                    '-->So if there are more than 1000 hits then we will ignore it.  The trading algorithm
                                    'will either ignore the result or call a zero confidence or wait sig in most cases.
                                End If
                            End If
                        Next
                    End If
                    If .Hits > 0 Then
                        .APR /= .Hits
                        .Profit /= .Hits
                        .AvgBarsInTrade /= .Hits
                        ' This is a percentage, e.g. 7 qualifying hits out of 10 give 70.
                        .HitRate = CSng((nNoOfHRHits / .Hits) * 100)

                        .SignalToNoiseRatio /= .Hits
                        .Excursion /= .Hits
                        .WildersRisk /= .Hits
                        fAverageTargetValue /= .Hits

                        'Constraints
                        If mbConstraintMinHitRateEnabled = True Then
                            'hit rate effect here
                            fMinHREffect = CSng(IIf(mfConstraintMinHitRate > 0, Math.Max(((mfConstraintMinHitRate - .HitRate) / mfConstraintMinHitRate), 0), 0))
                        End If
                        ' Each enabled minimum becomes a shortfall fraction, (target - actual) /
                        ' target, clamped at 0. For example, a minimum APR of 10 with an average
                        ' of 6 gives 0.4. A target of 0 or less gives 0, and a negative average
                        ' can push the fraction above 1.
                        If mbConstraintMinAPREnabled = True Then
                            'ensure min APR
                            fMinAPRConstraint = CSng(IIf(mfConstraintMinAPR > 0, Math.Max(((mfConstraintMinAPR - .APR) / mfConstraintMinAPR), 0), 0))
                        End If
                        If mbConstraintMinHitsEnabled = True Then
                            'ensure min hits
                            fMinNumHitsConstraint = CSng(IIf(mnConstraintMinHits > 0, Math.Max((mnConstraintMinHits - .Hits) / mnConstraintMinHits, 0), 0))
                        End If
                        If mbConstraintMinProfitEnabled = True Then
                            'ensure min profit
                            fMinProfitConstraint = CSng(IIf(mfConstraintMinProfit > 0, Math.Max(((mfConstraintMinProfit - .Profit) / mfConstraintMinProfit), 0), 0))
                        End If
                        ' Fitness is the chosen metric scaled by 1 - 1.5 x the mean penalty.
                        ' Profit, APR and HitRate leave out their own constraint and average the
                        ' other three; the last four types average all four. For example, with
                        ' Profit fitness and penalties 0.4, 0, 0 the factor is 1 - 1.5 * 0.4 / 3 =
                        ' 0.8. Once the mean penalty exceeds 2/3 the factor turns negative.
                        Select Case mnFitnessType
                            Case enuFitnessType.enuPPTFit
                                .Fitness = .Profit * (1 - 1.5 * (fMinAPRConstraint + fMinNumHitsConstraint + fMinHREffect) / 3)
                                fSum = CSng(.Profit)
                                vCurrentFitnessValue = vProfit
                            Case enuFitnessType.enuAPRFit
                                .Fitness = .APR * (1 - 1.5 * (fMinHREffect + fMinNumHitsConstraint + fMinProfitConstraint) / 3)
                                fSum = CSng(.APR)
                                vCurrentFitnessValue = vAPR
                            Case enuFitnessType.enuHitRateFit
                                .Fitness = .HitRate * (1 - 1.5 * (fMinAPRConstraint + fMinNumHitsConstraint + fMinProfitConstraint) / 3)
                                fSum = CSng(.HitRate)
                                vCurrentFitnessValue = vHitRate
                            Case enuFitnessType.enuSNRFit
                                .Fitness = .SignalToNoiseRatio * (1 - (1.5 * (fMinHREffect + fMinAPRConstraint + fMinNumHitsConstraint + fMinProfitConstraint)) / 4)
                                fSum = .SignalToNoiseRatio
                                vCurrentFitnessValue = vSNR
                            Case enuFitnessType.enuExcursionFit
                                .Fitness = .Excursion * (1 - (1.5 * (fMinHREffect + fMinAPRConstraint + fMinNumHitsConstraint + fMinProfitConstraint)) / 4)
                                fSum = .Excursion
                                vCurrentFitnessValue = vExcursion
                            Case enuFitnessType.enuWildersRiskFit
                                .Fitness = .WildersRisk * (1 - (1.5 * (fMinHREffect + fMinAPRConstraint + fMinNumHitsConstraint + fMinProfitConstraint)) / 4)
                                fSum = .WildersRisk
                                vCurrentFitnessValue = vWildersRisk
                            Case enuFitnessType.nnVBATarget
                                .Fitness = fAverageTargetValue * (1 - (1.5 * (fMinHREffect + fMinAPRConstraint + fMinNumHitsConstraint + fMinProfitConstraint)) / 4)
                                fSum = fAverageTargetValue
                                vCurrentFitnessValue = vCurrentTargetValue
                        End Select

                        'Calculate the standard deviation here for the current chromosome
                        For j As Integer = 0 To .Hits - 1
                            ' fSum holds the per-hit average of the chosen metric here, so this is
                            ' the spread around that average. It is divided by Hits, not Hits - 1.
                            .StandardDeviation += (vCurrentFitnessValue(j) - fSum) ^ 2
                        Next
                        .StandardDeviation = (.StandardDeviation / .Hits) ^ 0.5
                    Else
                        'There were no hits for this population member
                        Call .Reset()
                    End If
                End With
            Next

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sBugInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sBugInfo, False)
        End Try
    End Sub


#End Region

#Region " GA Sub OrderByFitness "

    '***************************************************************************
    'This  sub orders the population in decreasing fitness order
    '***************************************************************************
    Public Function OrderByFitness(ByRef nRules As Integer, ByVal bLong As Boolean, ByVal nGenes As Integer, ByRef fHighestFitness As Single) As Single

        Dim fWeightedProfitOrAPR As Single
        Dim sBugInfo As String = String.Empty
        Try
            Dim matTmpGoodRules() As CChromosome
            Dim nCurrentTotalHits As Integer
            Dim nStart As Integer
            Dim bIsDuplicate As Boolean
            Dim bValid As Boolean
            Dim i As Integer, j As Integer


            For i = 0 To mnPopulationSize + mnNoOfRules - 2
                For j = i + 1 To mnPopulationSize + mnNoOfRules - 1
                    If matPopulation(i).Fitness < matPopulation(j).Fitness Then
                        'Swap the 2 chromes
                        Dim vTempChrome As CChromosome

                        vTempChrome = matPopulation(j)
                        matPopulation(j) = matPopulation(i)
                        matPopulation(i) = vTempChrome
                    End If
                Next
            Next

            ' The highest fitness is read after sorting and before duplicates are removed or slots
            ' re-randomized.
            fHighestFitness = CSng(matPopulation(0).Fitness)

            'Now take all those chromosomes that are not duplicated further down
            nStart = 0
            For i = 0 To mnPopulationSize + mnNoOfRules - 1
                bIsDuplicate = False
                For j = i + 1 To mnPopulationSize + mnNoOfRules - 1
                    ' Here CompareTo returns True for equal chromosomes. Only the last copy of
                    ' each equal chromosome is kept.
                    If matPopulation(i).CompareTo(matPopulation(j)) = True Then
                        bIsDuplicate = True
                        Exit For
                    End If
                Next
                If bIsDuplicate = False Then
                    ReDim Preserve matTmpGoodRules(0 To nStart)
                    matTmpGoodRules(nStart) = matPopulation(i)
                    nStart += 1
                End If
            Next

            'Examine tmp array of rules and copy them back into the population.
            If Not matTmpGoodRules Is Nothing Then
                ' Slots past the unique chromosomes are refilled with random genes and reset.
                For i = 0 To mnPopulationSize + mnNoOfRules - 1
                    If i > UBound(matTmpGoodRules) Then
                        Dim vFreshChrome As New CChromosome()
                        vFreshChrome.Initialize(matPopulation(i))
                        matPopulation(i) = vFreshChrome
                        For j = 0 To nGenes - 1
                            Call RandomizeGene(i, j, bLong, nGenes)
                        Next
                        matPopulation(i).Reset()
                    Else
                        matPopulation(i) = matTmpGoodRules(i)
                    End If
                Next
            End If

            nCurrentTotalHits = 0

            nRules = 0
            ' New rules are appended after the current last entry, so matGoodRules must already
            ' hold at least one element.
            nStart = UBound(matGoodRules)
            bIsDuplicate = False
            ' A member qualifies only when every enabled limit holds. The hits limit always needs
            ' at least one hit, even with a minimum of 0. The active-gene limit applies only when
            ' don't cares are allowed. Excursion is a maximum, not a minimum.
            For i = 0 To mnPopulationSize + mnNoOfRules - 1
                'Conditions
                'min profit ok
                'min apr ok
                'min hit rate ok
                'min hits ok
                bValid = CBool(
                                            CBool(IIf(mbConstraintMinProfitEnabled, matPopulation(i).Profit >= mfConstraintMinProfit, True)) And
                                            CBool(IIf(mbConstraintMinAPREnabled, matPopulation(i).APR >= mfConstraintMinAPR, True)) And
                                            CBool(IIf(mbConstraintMinHitRateEnabled, matPopulation(i).HitRate >= mfConstraintMinHitRate, True)) And
                                            CBool(IIf(mbConstraintMinHitsEnabled, (matPopulation(i).Hits >= Math.Max(mnConstraintMinHits, 1)), True)) And
                                            CBool(IIf(mbDontCare = True, matPopulation(i).NumActiveGenes >= mnConstraintMinNumActiveGenes, True)) And
                                            CBool(IIf(mbConstraintMaxExcursionEnabled, matPopulation(i).Excursion <= mfConstraintMaxExcursion, True)))

                If bValid = True Then
                    ' Qualifying members with zero fitness are never stored.
                    If matPopulation(i).Fitness <> 0 Then
                        'Copy current population member to the good rules
                        For j = 0 To nStart
                            bIsDuplicate = matGoodRules(j).CompareTo(matPopulation(i))
                            If bIsDuplicate = True Then
                                Exit For
                            End If
                        Next

                        If bIsDuplicate = False Then
                            nStart += 1
                            ReDim Preserve matGoodRules(0 To nStart)
                            ' A separate CChromosome is stored rather than the population member,
                            ' because that member's slot may be re-randomized just below.
                            matGoodRules(nStart) = New CChromosome()
                            matGoodRules(nStart).Initialize(matPopulation(i))
                            ' The first mnNoOfRules slots keep their chromosomes. Later slots
                            ' whose rule was stored are freed for new random rules.
                            If i > (mnNoOfRules - 1) Then
                                For j = 0 To nGenes - 1
                                    Call RandomizeGene(i, j, bLong, nGenes)
                                Next
                                matPopulation(i).Reset()
                            End If
                        End If
                    End If
                End If
            Next

            'Calculate number of KB rules
            nRules = 0
            If Not matGoodRules Is Nothing Then
                For i = 0 To UBound(matGoodRules)
                    nRules += 1
                    ' This is a hit-weighted mean fitness. For example, rules with fitness 2 over
                    ' 10 hits and fitness 5 over 30 hits give (20 + 150) / 40 = 4.25.
                    fWeightedProfitOrAPR += matGoodRules(i).Fitness * matGoodRules(i).Hits
                    nCurrentTotalHits += matGoodRules(i).Hits
                Next
            End If

            If nRules > 0 Then
                fWeightedProfitOrAPR /= nCurrentTotalHits
            Else
                fWeightedProfitOrAPR = 0
            End If


            'Write st new RulesExtract table to db.
            'This table  extracts and formats the most important information from the
            'Rules table.  The Rules table is just a single column table which stores
            'each chromosome as a string (there are thousands of chromes).
            'The RulesExtract table is used to literally extract the good rules which 
            'will be used in trading and simulation.
            If mnRulesFound = 0 And nRules <> 0 Then
                ' The table is created only when the first rules appear.
                Call CreateRulesTable(bLong, nGenes)
            End If

            'If the number of good rules is increased this generation
            'then update the RulesExtract table with the new rules information
            If nRules > mnRulesFound Then
                ' SaveRules receives the previous count, so it has to run before mnRulesFound is
                ' updated.
                Call SaveRules(bLong, mnRulesFound, nGenes)
            End If

            mnRulesFound = nRules
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sBugInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sBugInfo, False)
        End Try
        ' This returns 0 when there are no stored rules. After a logged exception it returns
        ' whatever had accumulated so far.
        Return fWeightedProfitOrAPR

    End Function

#End Region

#Region " GA Sub DiscretizeData "

    '***********************************************************************************************************
    'This takes a data set and discretizes it, based on the grid which we have
    'calculated for the particular KB
    '***********************************************************************************************************
    Public Sub DiscretizeData(ByVal lStartRec As Integer, ByVal lNumRec As Integer,
                                    ByVal afDataSet(,) As Single,
                                    ByRef anDiscreteData(,) As Integer,
                                    ByRef afBins(,) As Single,
                                    ByVal bLong As Boolean,
                                    ByVal nGenes As Integer,
                                    ByVal anSigTypes() As Integer)
        Dim sBugInfo As String = String.Empty
        Try
            ' Rows are sized up to lStartRec + lNumRec so that absolute record indices can be
            ' used. Rows before lStartRec stay 0.
            ReDim anDiscreteData(0 To lStartRec + lNumRec - 1, 0 To nGenes - 1)

            ' The grid for the requested side is loaded from the KB only if it has not been built
            ' yet.
            If (bLong = True And mafGridLong Is Nothing) Or (bLong = False And mafGridShort Is Nothing) Then
                Call LoadGrid(msName, nGenes, bLong)
            End If

            Dim afGrid(,) As Single
            Dim aType() As enuGeneType


            If bLong = True Then
                afGrid = mafGridLong
                aType = manTypeLong
            Else
                afGrid = mafGridShort
                aType = manTypeShort
            End If

            For i As Integer = lStartRec To lStartRec + lNumRec - 1
                Dim nGene As Integer = 0
                For j As Integer = 1 To mnNumGenes
                    ' anSigTypes is read from index 1. A type of 0 is used on both sides, 1 only
                    ' for long and 2 only for short. nGene counts only the genes that are used, so
                    ' it indexes the compacted grid and type arrays.
                    If anSigTypes(j) = 0 Or (bLong = True And anSigTypes(j) = 1) Or (bLong = False And anSigTypes(j) = 2) Then
                        anDiscreteData(i, nGene) = DiscretizeSample(aType(nGene), afDataSet(j, i), afGrid, nGene)
                        nGene = nGene + 1
                    End If
                Next
            Next
            ' afBins receives the same grid array, not a copy.
            afBins = afGrid

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sBugInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sBugInfo, False)
        End Try
    End Sub


#End Region ' GA DiscretizeData

#Region " GA function Rescale "

    Public Function RescaleDataSet(ByVal nNumGenes As Integer, ByVal lNumRecs As Long, ByRef afDiscreteData(,) As Single,
                                     ByVal bLong As Boolean) As Boolean
        Dim afGrid(,) As Single,
            afLowerBound() As Single,
            afUpperBound() As Single
        Dim i As Integer,
            j As Integer,
            k As Integer,
            l As Integer,
            nGene As Integer
        Dim anTally(,) As Integer
        Dim manType() As enuGeneType
        Dim nNumRecords As Integer
        Dim sBugInfo As String = String.Empty
        Try
            ReDim afLowerBound(0 To nNumGenes - 1)
            ReDim afUpperBound(0 To nNumGenes - 1)

            Try
                'Allocate for the nrows = num genes & num column = mndiscretization - 1 (as boundaries)
                ReDim afGrid(0 To nNumGenes - 1, 0 To mnDiscretization - 2)
                ' The grid has mnDiscretization - 1 boundaries per gene, giving mnDiscretization
                ' bins, 0 to mnDiscretization - 1.
                If bLong = True Then
                    ReDim mafGridLong(0 To nNumGenes - 1, 0 To mnDiscretization - 2)
                    manType = manTypeLong
                Else
                    ReDim mafGridShort(0 To nNumGenes - 1, 0 To mnDiscretization - 2)
                    manType = manTypeShort
                End If

                'Make the lookup array nrows = number of Genes (nNumGenes) and columns = mnDiscretization
                ReDim manLookUp(0 To nNumGenes - 1, 0 To mnDiscretization - 1)


                nNumRecords = 0

                ' The grids and the lookup table are already reallocated by this point, so an
                ' empty data set leaves them empty when False is returned.
                If lNumRecs = 0 Then
                    RescaleDataSet = False
                    Exit Function
                End If

                Dim fData() As Single
                Dim afData() As Single


                ReDim fData(0 To lNumRecs - 1)
                ReDim afData(0 To lNumRecs - 1)

                For j = 0 To nNumGenes - 1
                    'Rescale most genes, but don't rescale ON/OFF genes
                    If manType(j) = CGeneticAlgorithm.enuGeneType.enuContinuous Then
                        'sort the current data for the current gene

                        For i = 0 To lNumRecs - 1
                            afData(i) = afDiscreteData(j, i)
                        Next
                        ' Non-continuous genes keep an all-zero grid row. Their raw value is used
                        ' directly as the bin id, so it must lie from 0 to mnDiscretization - 1 or
                        ' the tally index fails.
                        Call Array.Sort(afData)

                        '******************************************************************************
                        'Set the upper and lower bound
                        '******************************************************************************
                        afLowerBound(j) = afData(CInt(nNumRecords / 100 * lNumRecs))
                        ' With nNumRecords at 0, the lower and upper bounds are the smallest and
                        ' largest values.
                        afUpperBound(j) = afData(CInt(((100 - nNumRecords) / 100 * lNumRecs)) - 1)

                        '******************************************************************************
                        'Take a steady slice of every gene for every row
                        '******************************************************************************
                        For i = 0 To mnDiscretization - 2
                            ' Each boundary is a sorted value at a fixed step. For example, 2000
                            ' records and 5 intervals give CInt(399) = 399, so the boundaries are
                            ' the values at sorted indices 399, 798, 1197 and 1596.
                            afGrid(j, i) = afData(CInt(lNumRecs / mnDiscretization - 1) * (i + 1))
                            If bLong = True Then
                                mafGridLong(j, i) = afGrid(j, i)
                            Else
                                mafGridShort(j, i) = afGrid(j, i)
                            End If

                        Next

                    End If

                Next j

                '******************************************************************************
                'Iterate through records and Columns
                'Calculate count of values that go into each desired bin in the Grid
                'This way we can cast the array to the right size after gridding, thereby reducing
                'The purely memory overhead of using the ArrayList specialized classes and such.
                '******************************************************************************
                ReDim anTally(0 To nNumGenes - 1, 0 To mnDiscretization - 1)
                ' The first pass only counts bin sizes so that the lookup lists can be allocated
                ' to their exact size.
                For i = 0 To lNumRecs - 1
                    'Columns i.e. Genes
                    For j = 0 To nNumGenes - 1
                        nGene = DiscretizeSample(manType(j), afDiscreteData(j, i), afGrid, j)
                        anTally(j, nGene) += 1
                    Next

                Next i


                '******************************************************************************
                'We can now allocate the look up table (ArrayList by definition) to keep exactly
                'that capacity
                '******************************************************************************
                For j = 0 To nNumGenes - 1
                    For k = 0 To mnDiscretization - 1
                        ' The tally pass sized each bin in advance, so each ArrayList is allocated
                        ' once at its exact size.
                        manLookUp(j, k) = New ArrayList(anTally(j, k))
                        manLookUp(j, k).Capacity = anTally(j, k)
                    Next
                Next j

                '******************************************************************************
                'Parse through the records a second time and populate the look up table, and
                'also make it easy to initially find (not as ). The look up table itself is not
                'used by the other algorithms (most of which are linear lookups, simultaneous 
                'averages, streaming stats calculations etc). Hence we are optimizing for
                'Space (readonly memory) ArrayList (look up table which is read only) versus
                'speed ( more expensive to parse on first reads) for every record in a dbase
                '******************************************************************************
                For i = 0 To lNumRecs - 1
                    'Normalize all the values of all the genes for each scan value
                    'We read one scan across all genes at a time, that way we can assign every scan's value to the right
                    'discretized bucket using the right functor based on its type (discrete, continuous, ONOFF etc)
                    'rescale all the data. Convert continuous values to the correct bucket from the bin grid (dimensions mNumGenes x mDiscretize)
                    For j = 0 To nNumGenes - 1
                        ' The value is overwritten in place with its bin id. Records are added in
                        ' ascending order, which the hit counting in CalculateFitness depends on.
                        l = DiscretizeSample(manType(j), afDiscreteData(j, i), afGrid, j) 'l is a bucketId in which we place the scan of the current gene (column) number
                        afDiscreteData(j, i) = l
                        manLookUp(j, l).Add(i) 'Read readonly and move on
                    Next

                Next i

                RescaleDataSet = True
            Catch ex As OutOfMemoryException
                ' After the message, the out-of-memory error is rethrown wrapped in a CException.
                MsgBox(TL("Try collecting fewer data samples (use a smaller data collection period and/or symbol list), " +
                            TL("or decreasing the number of genes or discretization intervals.")), MsgBoxStyle.Exclamation, TL("Insufficient memory"))
                Throw New CException(Err.Number, Err.Description, ex)
            End Try
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sBugInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sBugInfo, False)
        End Try
    End Function

    '********************************************************************************************
    'DiscretizeSample()
    'This function returns the correct discretized bin number for the sample's data value
    '********************************************************************************************
    Private Function DiscretizeSample(ByVal nType As enuGeneType, fDataSample As Single,
                                      afGrid(,) As Single, nGeneNumber As Integer) As Integer
        Dim j As Integer
        Dim nResult As Integer
        ' Values at or beyond the Single limits, which includes infinities, go to bin 0.
        If fDataSample <= Single.MinValue OrElse fDataSample >= Single.MaxValue Then
            Return 0
        End If
        'If the particular gene is CONTINUOUS, do an exhaustive lookup
        If nType = enuGeneType.enuContinuous Then
            'Do a Parzen value lookup for continuous values
            For j = 0 To mnDiscretization - 2
                ' A value equal to a boundary falls into the higher bin. For example, with
                ' boundaries 1, 2, 3 and 4, the value 0.5 goes to bin 0, 2 goes to bin 2 and 9
                ' goes to bin 4.
                If fDataSample < afGrid(nGeneNumber, j) Then
                    Exit For
                End If
            Next j
            ' When no boundary is above the sample, j ends at mnDiscretization - 1, the top bin. A
            ' NaN sample also ends here, because every comparison with NaN is false.
            nResult = j

        Else
            'All other genes are nonvarying and can be discretized as is/or already are.
            nResult = CInt(fDataSample)
        End If

        'Return the found bucket id
        Return nResult

    End Function
#End Region

    Public Sub DeleteKBs()
        Dim sBugInfo As String = String.Empty
        Try
            'Drop tables for long and short grids.
            Call DeleteGridTable(True)
            ' An exception in any drop skips every drop that follows it.
            Call DeleteGridTable(False)

            'Drop rules tables
            Call DeleteRulesTable(True)
            Call DeleteRulesTable(False)

            'Drop Info tables
            Call DeleteInfoTable(True)
            Call DeleteInfoTable(False)

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sBugInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sBugInfo, False)
        End Try
    End Sub

End Class
