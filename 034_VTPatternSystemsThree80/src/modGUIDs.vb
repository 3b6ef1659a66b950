' Holds the assembly's fixed identifier string as a module-wide constant.
Option Strict On
Option Explicit On

Imports VTPatternsThree80

Friend Module modGUIDs

    Friend Const ASSEMBLY_GUID As String = "DDF49F21-6FDD-4757-849A-069237BDD80F"

End Module
