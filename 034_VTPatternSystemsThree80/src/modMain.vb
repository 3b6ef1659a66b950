' Defines project-wide constants: the log file name plus the project's display name, short name,
' namespace and strong-name key file path.
Option Strict On
Option Explicit On

Imports VTPatternsThree80

Friend Module modMain
    ' Name of the log file
    Public Const LOGFILE As String = "ot.log"

    Friend Const PROJECT_NAME As String = "Pattern Systems 3 Library"
    Friend Const PROJECT_NAME_SHORT As String = "PatternSystemsThree"
    Friend Const PROJECT_NAMESPACE As String = "VTPatternSystemsThree80"
    Friend Const PROJECT_ASSEMBLY_KEY As String = "U:\VB60\Dlls\PatternSystemsThree.snk"

End Module
