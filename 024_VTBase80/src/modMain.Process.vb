''' <summary>
''' The program's process status: the object that shows progress and pumps events while a long
''' job (a training run, an analysis) works. The program's core sets it at start.
''' </summary>
Partial Public Module modMain
    Public goProcess As IOTProcessStatus
End Module
