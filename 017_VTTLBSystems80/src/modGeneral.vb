''' <summary>
''' Shares one assembly-wide mouse field and a trace file name constant.
''' </summary>
Module modGeneral


#Region "Common TLB Interfaces"
    Friend goMouse As VTBase80.INSMouse
#End Region

#Region "Debug Trace File"
    Public Const VBTRACETXTFILE As String = "SystemTLB.txt"
#End Region

End Module
