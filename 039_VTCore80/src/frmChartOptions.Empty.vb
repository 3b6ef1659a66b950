Option Explicit On

Imports VTCore80.Mediator.ComponentEnums
Imports ST = VTPatternEngine80.ST
Imports VTGraphs80.Constants
Imports VTPatternEngine80
Imports VTBase80
Imports VTVotingEngine80
Imports VTPatternEngine80.modPattern
Imports ADODB
Imports VTBase80.modEDS


Partial Friend Class frmChartOptions
  Inherits frmBase




#Region "ColorCharts"

#End Region 'ColorCharts


End Class
