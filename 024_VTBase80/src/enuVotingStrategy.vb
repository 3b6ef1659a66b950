' Lists the voting strategies, from the classic system through systems-only and three ARM2
' variants, numbered implicitly from 0.
Imports VB = Microsoft.VisualBasic

'--------------------------------------------------------------------------------------------------
<Global.System.Runtime.InteropServices.Guid("241CFED4-22DC-4210-B509-45AA532495D0")> Public Enum enuVotingStrategy
    ''' <summary>
    ''' Value 0, so a zero-initialised field selects the classic strategy.
    ''' </summary>
    enuVotingStrategyClassicOT ' The classic Classic system.
    enuVotingStrategySystemsOnly
    enuVotingStrategyARM2R2
    enuVotingStrategyARM2R3
    enuVotingStrategyARM2R4
End Enum
'--------------------------------------------------------------------------------------------------
