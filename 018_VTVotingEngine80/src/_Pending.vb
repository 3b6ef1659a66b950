' TEMPORARY scaffolding to reach body errors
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
