Option Strict Off
Option Explicit On

Imports VTBase80

Partial Public Class CStrategyManager

    ''' <summary>
    ''' The manager's own settings and results are kept under this ID in the profile.
    ''' </summary>
    Friend Const STRATEGY_MANAGER_ID As String = "VotingEngine"

    ''' <summary>
    ''' An empty manager: no strategies, no periods, and its ranking, voting and stops blocks with
    ''' their default settings until LoadSettings.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        msUniqueID = STRATEGY_MANAGER_ID
        mcolStrategies = New SortedList
        mcolPeriods = New SortedList
        moRanking = New CBlockSystemRanking
        moRanking.UniqueID = STRATEGY_MANAGER_ID & "_Ranking"
        moVote = New CBlockVoting
        moVote.UniqueID = STRATEGY_MANAGER_ID & "_Voting"
        moStops = New CBlockStops
        moStops.UniqueID = STRATEGY_MANAGER_ID & "_Stops"
        matSymbols = New tSymbol() {}
    End Sub

End Class
