''' <summary>
''' Supplies the log file name as a bare name with no folder.
''' </summary>
Module modMain

    Public Const LOG_FILE As String = "VelmeVik.log"
End Module
