''' <summary>
''' Remote control of the program for the walk-forward build (registered on the "VT80-Channel"
''' Remoting channel when the program starts with /AutoBuild): the build asks for the program's
''' state, runs its smoke and full tests and closes it. Each call goes to the core.
''' </summary>
<ComClass(CCtrlWalkForwardClassID, CCtrlWalkForwardInterfaceID)> _
Public Class CCtrlWalkForward
    Inherits MarshalByRefObject
    Implements VTBase80.IVTWalkForward

    Public Sub VTStatus(ByRef bInitialized As Boolean, ByRef bExiting As Boolean) Implements VTBase80.IVTWalkForward.VTStatus
        goConverted.VTStatus(bInitialized, bExiting)
    End Sub

    Public Sub CloseVT(ByVal nMethod As VTBase80.enumShutdownMethod) Implements VTBase80.IVTWalkForward.CloseVT
        goConverted.CloseVT(nMethod)
    End Sub

    Public Function RunSmokeTest(ByRef sDiagnosticMsg As String, ByRef fTotalRunTime As Single) As Boolean Implements VTBase80.IVTWalkForward.RunSmokeTest
        Return goConverted.RunSmokeTest(sDiagnosticMsg, fTotalRunTime)
    End Function

    Public Function RunFullTest(ByRef sDiagnosticMsg As String, ByRef fTotalRunTime As Single, ByRef sCulpritsEmails As String) As Boolean Implements VTBase80.IVTWalkForward.RunFullTest
        Return goConverted.RunFullTest(sDiagnosticMsg, fTotalRunTime, sCulpritsEmails)
    End Function

End Class
