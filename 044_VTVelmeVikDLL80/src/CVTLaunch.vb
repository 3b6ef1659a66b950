''' <summary>
''' The launcher that the program (mdiMain) creates by its ProgId: PreInit takes the program's folder
''' and command line, LaunchVT creates the core, hands it to the program (IVTEXE.Init), takes the main
''' window back (IVTEXE.CreateMainForm) and starts the core on it.
''' </summary>
<System.Runtime.InteropServices.ProgId("VTVelmeVikDLL80.CVTLaunch")> _
Public Class CVTLaunch
    Implements IVTLaunch

    Private msAppPath As String = String.Empty
    Private msCommandArgs As String = String.Empty

    Public Sub PreInit(ByVal sAppPath As String, ByVal sCommandArgs As String) Implements IVTLaunch.PreInit
        msAppPath = sAppPath
        msCommandArgs = sCommandArgs
    End Sub

    ''' <summary>
    ''' False when the core could not start; the program then closes.
    ''' </summary>
    Public Function LaunchVT(ByVal oLib As IVTEXE) As Boolean Implements IVTLaunch.LaunchVT
        Dim sNativeInfo As String = String.Empty

        Try
            Dim oCore As New CVTMDIMain(msAppPath, msCommandArgs)

            ' Joins the program to the core: every handler of mdiMain forwards to it from now on.
            oLib.Init(oCore)

            Return oCore.Start(oLib.CreateMainForm())

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, True)
        End Try
        Return False
    End Function

End Class
