Imports System.IO

''' <summary>
''' CProcessLib's error handling: InitError names the log, TestErrorHandling logs a test error that
''' ErrorOccurred then reports until ResetError.
''' </summary>
Public Class ProcessLibTests

    <Fact>
    Public Sub TestErrorIsLoggedReportedAndReset()
        ProcessEnv.Start()
        Dim oLib As New CProcessLib
        Dim sLog As String = Path.Combine(ProcessEnv.Dir, "ErrorTest.Log")
        Try
            oLib.InitError(ProcessEnv.Dir, "ErrorTest.Log")
            Assert.False(oLib.ErrorOccurred())

            oLib.TestErrorHandling(False)
            Assert.True(oLib.ErrorOccurred())
            Assert.Contains("ERROR -2: Testing error handling", File.ReadAllText(sLog))

            oLib.ResetError()
            Assert.False(oLib.ErrorOccurred())

            oLib.TestErrorHandling(True)
            Assert.Contains("ERROR -1: Testing error handling", File.ReadAllText(sLog))
        Finally
            oLib.InitError(ProcessEnv.Dir, "VTProcess80.Tests.Log")
            oLib.ResetError()
        End Try
    End Sub

End Class
