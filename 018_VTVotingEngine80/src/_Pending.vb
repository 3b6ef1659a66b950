' TEMPORARY scaffolding to reach body errors
Public Class CBlockVoting
  Public Enum enuVoteMethod
    enuBestRank
  End Enum
End Class
Public Class CBlockSystemRanking
  Public Enum enuOrderMethod
    enuTopScore
  End Enum
End Class
Public Class CStrategyMain
End Class
Public Class ctlAIEditor
End Class
Public Class CSecurity
End Class
Namespace Global.VTConsensusMatrixSolver80
Public Class CMatrix
  Public Enum enuTargetType
    a
  End Enum
End Class
End Namespace
Namespace Global.VTUtility80
Public Class ctlCurvePlot
End Class
End Namespace
