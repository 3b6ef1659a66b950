Option Strict Off
Option Explicit On

Namespace Data

    ''' <summary>
    ''' A setup the program runs beside itself: the setup program with its command line, for the
    ''' modules the licence allows (the full futures data, or only its history).
    ''' </summary>
    Friend Class clsInstallerSidebySide

        Private ReadOnly msCommandLine As String
        Private ReadOnly mbFull As Boolean
        Private ReadOnly mbModule As Boolean

        Public Sub New(ByVal sCommandLine As String, ByVal bFull As Boolean)
            Me.New(sCommandLine, bFull, bFull)
        End Sub

        Public Sub New(ByVal sCommandLine As String, ByVal bFull As Boolean, ByVal bModule As Boolean)
            msCommandLine = sCommandLine
            mbFull = bFull
            mbModule = bModule
        End Sub

        ''' <summary>
        ''' Runs the setup program with the command line and waits for it; True when it ended
        ''' without an error.
        ''' </summary>
        Public Function Install(ByVal sSetupProgram As String) As Boolean
            If Not IO.File.Exists(sSetupProgram) Then
                Log("Setup program {0} not found.", sSetupProgram)
                Return False
            End If
            Using oProcess As Process = Process.Start(sSetupProgram, msCommandLine)
                oProcess.WaitForExit()
                Return oProcess.ExitCode = 0
            End Using
        End Function

    End Class

End Namespace
