' PreInit takes the application path and raw command-line text; LaunchVT takes an IVTEXE and
' returns Boolean.
Imports System.Runtime.InteropServices

<Guid("D60C565D-B44C-4AB6-BCA8-4F9C3C05F135")> _
Public Interface IVTLaunch

    Sub PreInit(ByVal sAppPath As String, ByVal sCommandArgs As String)
    Function LaunchVT(ByVal oLib As IVTEXE) As Boolean

End Interface
