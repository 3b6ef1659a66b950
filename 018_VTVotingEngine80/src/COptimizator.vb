Option Strict On
Option Explicit On

Imports VTBase80

''' <summary>
''' The parameter search the stops block runs for its stops, entry and re-entry rules: every
''' combination of the parameters marked for optimizing, from their minimum to their maximum by
''' their increment (the others at their defaults), is handed to the block's optimizator callback,
''' the block's stops are applied to the signals, and the trades are scored by the aim asked for
''' (hit rate, APR, net profit, average per trade). The best combination comes back in afOpt; a
''' combination only replaces an earlier one when it scores higher, so the defaults win a tie.
''' </summary>
Friend NotInheritable Class COptimizator

    ''' <summary>The most combinations one search tries; the increments are widened past it.</summary>
    Friend Const MAX_TRIALS As Integer = 2000

    ''' <summary>The block's callback that puts one combination of parameters in force.</summary>
    Friend Delegate Function DelegateOptimizator(ByRef anSig() As Integer, ByRef nNumSig As Integer, ByVal oDP As CNSDPBase, ByVal nStartRec As Integer, _
                                                 ByVal nNumRec As Integer, ByVal oListArgs As SortedList, ByVal afParams() As Single) As Boolean

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Searches nNumParam parameters for oBlock (a stops block) on the records nStartRec to
    ''' nEndRec of oDP, with the signals anSig and scores anLongScore/anShortScore (which are not
    ''' changed). afOpt gets the best combination (the defaults when nothing trades). True when
    ''' some combination gave trades.
    ''' </summary>
    Friend Shared Function OptimizeMultiParams(ByVal oBlock As CStrategyBlockBase, ByVal bUseRepeatingSignals As Boolean, ByVal oDP As CNSDPBase, ByVal oSymbol As INSSymbol, _
                                               ByVal anSig() As Integer, ByVal anLongScore() As Short, ByVal anShortScore() As Short, ByVal nEndRec As Integer, _
                                               ByVal bAllTrades As Boolean, ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByVal nOptimizeBy As enuCalculationType, _
                                               ByVal abOptimize() As Boolean, ByVal afMin() As Single, ByVal afMax() As Single, ByVal afInc() As Single, ByVal afDef() As Single, _
                                               ByRef afOpt() As Single, ByVal nNumParam As Integer, ByVal delOptimizator As DelegateOptimizator, ByVal oListArgs As SortedList) As Boolean
        Dim afSteps()() As Single
        Dim anIndex() As Integer
        Dim afTrial() As Single
        Dim anTrial() As Integer
        Dim nNumSig As Integer
        Dim fScore As Single
        Dim fBest As Single = Single.NegativeInfinity
        Dim bTraded As Boolean
        Dim nParam As Integer
        Dim oStops As CBlockStops = TryCast(oBlock, CBlockStops)

        If nEndRec > oDP.NumRec - 1 Then nEndRec = oDP.NumRec - 1
        If anSig Is Nothing Or oStops Is Nothing Then Return False

        ' The values each parameter takes: one (its default) unless it is optimized.
        ReDim afSteps(nNumParam - 1)
        ReDim anIndex(nNumParam - 1)
        ReDim afTrial(nNumParam - 1)
        ReDim afOpt(Math.Max(nNumParam, If(afOpt Is Nothing, 0, afOpt.Length)) - 1)
        For nParam = 0 To nNumParam - 1
            afSteps(nParam) = ParameterSteps(abOptimize(nParam), afMin(nParam), afMax(nParam), afInc(nParam), afDef(nParam))
            afOpt(nParam) = afDef(nParam)
        Next nParam
        LimitTrials(afSteps)

        ' The defaults are tried first, so they stay unless something scores higher.
        Dim bDefaults As Boolean = True
        Do
            For nParam = 0 To nNumParam - 1
                If bDefaults Then
                    afTrial(nParam) = afDef(nParam)
                Else
                    afTrial(nParam) = afSteps(nParam)(anIndex(nParam))
                End If
            Next nParam

            anTrial = CType(anSig.Clone, Integer())
            nNumSig = anTrial.Length
            If delOptimizator.Invoke(anTrial, nNumSig, oDP, nStartRec, nNumRec, oListArgs, afTrial) Then
                If oStops.ApplyStops(oDP, anTrial, anLongScore, anShortScore, nNumSig, nStartRec, nEndRec, bUseRepeatingSignals, bAllTrades) Then
                    bTraded = True
                    fScore = Score(oDP, anTrial, nStartRec, nEndRec, nOptimizeBy)
                    If fScore > fBest Then
                        fBest = fScore
                        afTrial.CopyTo(afOpt, 0)
                    End If
                End If
            End If

            If bDefaults Then
                bDefaults = False
            ElseIf Not NextCombination(afSteps, anIndex) Then
                Exit Do
            End If
        Loop

        ' The callback is left with the best combination in force.
        anTrial = CType(anSig.Clone, Integer())
        nNumSig = anTrial.Length
        delOptimizator.Invoke(anTrial, nNumSig, oDP, nStartRec, nNumRec, oListArgs, CType(afOpt.Clone, Single()))
        Return bTraded
    End Function

    Private Shared Function ParameterSteps(ByVal bOptimize As Boolean, ByVal fMin As Single, ByVal fMax As Single, ByVal fInc As Single, ByVal fDef As Single) As Single()
        Dim colSteps As New List(Of Single)
        If Not bOptimize Or fInc <= 0 Or fMax < fMin Then Return New Single() {fDef}
        Dim nSteps As Integer = CInt(Math.Floor((fMax - fMin) / fInc + 0.000001)) + 1
        For nStep As Integer = 0 To nSteps - 1
            colSteps.Add(fMin + nStep * fInc)
        Next nStep
        Return colSteps.ToArray
    End Function

    ''' <summary>Thins the values of the widest parameters until the combinations are few enough.</summary>
    Private Shared Sub LimitTrials(ByVal afSteps()() As Single)
        Do
            Dim dTrials As Double = 1
            Dim nWidest As Integer = -1
            For nParam As Integer = 0 To afSteps.Length - 1
                dTrials *= afSteps(nParam).Length
                If nWidest < 0 OrElse afSteps(nParam).Length > afSteps(nWidest).Length Then nWidest = nParam
            Next nParam
            If dTrials <= MAX_TRIALS Or nWidest < 0 OrElse afSteps(nWidest).Length < 3 Then Exit Sub
            ' Every other value, keeping the last.
            Dim colThin As New List(Of Single)
            For nStep As Integer = 0 To afSteps(nWidest).Length - 1 Step 2
                colThin.Add(afSteps(nWidest)(nStep))
            Next nStep
            If colThin(colThin.Count - 1) <> afSteps(nWidest)(afSteps(nWidest).Length - 1) Then colThin.Add(afSteps(nWidest)(afSteps(nWidest).Length - 1))
            afSteps(nWidest) = colThin.ToArray
        Loop
    End Sub

    Private Shared Function NextCombination(ByVal afSteps()() As Single, ByVal anIndex() As Integer) As Boolean
        For nParam As Integer = 0 To anIndex.Length - 1
            anIndex(nParam) += 1
            If anIndex(nParam) < afSteps(nParam).Length Then Return True
            anIndex(nParam) = 0
        Next nParam
        Return False
    End Function

    ''' <summary>
    ''' The score of the trades the marked signals describe (an entry at the close of the bar with
    ''' the long or short entry mark, the exit at the close of the bar with the exit mark; a trade
    ''' still open ends at nEndRec): the share of winners, the compound annual return, the sum of
    ''' the returns, or their average.
    ''' </summary>
    Friend Shared Function Score(ByVal oDP As CNSDPBase, ByVal anSig() As Integer, ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByVal nOptimizeBy As enuCalculationType) As Single
        Dim colReturns As New List(Of Double)
        Dim nState As Integer   ' 1 long, -1 short
        Dim fEntry As Single
        Dim nRec As Integer

        For nRec = Math.Max(0, nStartRec) To Math.Min(nEndRec, anSig.Length - 1)
            Dim nSig As Integer = anSig(nRec)
            If nState = 1 And (nSig And enuSignal.ExitLong) <> 0 Then
                colReturns.Add(TradeReturn(True, fEntry, oDP.Close(nRec)))
                nState = 0
            ElseIf nState = -1 And (nSig And enuSignal.ExitShort) <> 0 Then
                colReturns.Add(TradeReturn(False, fEntry, oDP.Close(nRec)))
                nState = 0
            End If
            If nState = 0 Then
                If (nSig And enuSignal.EnterLong) <> 0 Then
                    nState = 1 : fEntry = oDP.Close(nRec)
                ElseIf (nSig And enuSignal.EnterShort) <> 0 Then
                    nState = -1 : fEntry = oDP.Close(nRec)
                End If
            End If
        Next nRec
        If nState <> 0 And nEndRec >= 0 And nEndRec < oDP.NumRec Then colReturns.Add(TradeReturn(nState = 1, fEntry, oDP.Close(nEndRec)))

        If colReturns.Count = 0 Then Return Single.NegativeInfinity
        Select Case nOptimizeBy
            Case enuCalculationType.enuCalculationTypeHitRate
                Return CSng(colReturns.FindAll(Function(d) d > 0).Count / colReturns.Count)
            Case enuCalculationType.enuCalculationTypeNetProfit
                Return CSng(colReturns.Sum)
            Case enuCalculationType.enuCalculationTypeAvgPerTrade
                Return CSng(colReturns.Average)
            Case Else
                Dim dGrowth As Double = 1
                For Each dReturn As Double In colReturns
                    dGrowth *= Math.Max(0, 1 + dReturn)
                Next dReturn
                Dim dYears As Double = (oDP.Date(Math.Min(nEndRec, oDP.NumRec - 1)) - oDP.Date(Math.Max(0, nStartRec))).TotalDays / 365.25
                If dYears <= 0 Then Return CSng(dGrowth - 1)
                Return CSng(Math.Pow(dGrowth, 1 / dYears) - 1)
        End Select
    End Function

    Private Shared Function TradeReturn(ByVal bLong As Boolean, ByVal fEntry As Single, ByVal fExit As Single) As Double
        If fEntry = 0 Then Return 0
        If bLong Then Return (fExit - fEntry) / fEntry
        Return (fEntry - fExit) / fEntry
    End Function

End Class
