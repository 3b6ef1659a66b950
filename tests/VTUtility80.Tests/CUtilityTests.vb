Public Class CUtilityTests
    ''' The program refuses to start while another process runs it: under Mono that process is named
    ''' after the runtime and only its command line names the program (here the test assembly's name).
    <Fact>
    Public Sub PrevInstanceSeesAnotherProcessRunningTheProgram()
        Dim oUtility As New VTUtility80.CUtility
        Assert.False(oUtility.PrevInstance())
        Dim sProgram As String = IO.Path.GetFileNameWithoutExtension(GetType(CUtilityTests).Assembly.Location) & ".exe"
        Using oOther As Process = Process.Start(New ProcessStartInfo("bash", "-c ""exec -a /tmp/" & sProgram & " sleep 30""") With {.UseShellExecute = False})
            Threading.Thread.Sleep(500)
            Try
                Assert.True(oUtility.PrevInstance())
            Finally
                oOther.Kill()
            End Try
        End Using
    End Sub
End Class
