Option Strict Off
Option Explicit On

Imports VTBase80

Partial Public Class CBlockTradePlans

    Private Const msMODULE_NAME As String = "CBlockTradePlans"

    ''' <summary>
    ''' A block with no template yet, working with the program's trade plan manager, entering both
    ''' sides until its settings say otherwise.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        moVote = New CBlockVoting
        moTradePlanMgr = goTradePlanManager
        mnEntryType = ITradePlan.enuEntryType.clEnterBoth
    End Sub

End Class
