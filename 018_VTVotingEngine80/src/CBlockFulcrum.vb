Option Strict Off
Option Explicit On

Imports VTBase80

''' <summary>
''' A trade plans block whose plan trades the fulcrum: its orders are applied, drawn and stored as
''' those of any trade plan, under the block name "Fulcrum".
''' </summary>
Public Class CBlockFulcrum
    Inherits CBlockTradePlans

    Public Overrides Function Name() As String
        Return "Fulcrum"
    End Function

End Class
