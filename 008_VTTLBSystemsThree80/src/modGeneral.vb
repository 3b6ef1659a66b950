''' <summary>
''' Holds a shared INSMouse field, Nothing until assigned, and a trace file name.
''' </summary>
Friend Module modGeneral

    Friend goMouse As VTBase80.INSMouse
    Public Const VBTRACETXTFILE As String = "SystemTLB3.txt"

End Module
