Imports System.IO

''' <summary>
''' A program folder under the temp folder, laid out as the program's build lays it out: the voting
''' engine's own plug-ins in Dlls\, the plug-in libraries in Plugins\ (copied from the test's
''' output). The voting engine's globals point at it while a test runs.
''' </summary>
Public Class CEngineFolder
    Implements IDisposable

    Public ReadOnly AppPath As String
    Public ReadOnly Security As VTBrokerageEngine80.CSecurity

    Public Sub New(ByVal bPlugins As Boolean)
        Dim sBin As String = AppDomain.CurrentDomain.BaseDirectory
        AppPath = Path.Combine(Path.GetTempPath(), "VTVotingEngine80.Tests." & Guid.NewGuid.ToString("N"))
        Directory.CreateDirectory(Path.Combine(AppPath, "Dlls"))
        For Each sDll As String In {"VTIndicators80.dll", "VTStops80.dll", "VTSystems80.dll", "VTMeasure80.dll", "VTVotingEngine80.dll"}
            File.Copy(Path.Combine(sBin, sDll), Path.Combine(AppPath, "Dlls", sDll))
        Next
        If bPlugins Then
            Directory.CreateDirectory(Path.Combine(AppPath, "Plugins"))
            For Each sDll As String In Directory.GetFiles(sBin, "*.nsl.dll")
                File.Copy(sDll, Path.Combine(AppPath, "Plugins", Path.GetFileName(sDll)))
            Next
        End If

        VCheck.modGlobals.gsAppPath = AppPath
        modOTError.InitError(AppPath, "VotingEngine.Log")
        goProcess = New CProcessStatus
        Security = New VTBrokerageEngine80.CSecurity
        Security.Initialize()
        VTVotingEngine80.modMain.goSecurity = Security
    End Sub

    ''' <summary>The program folder's path with Windows separators, as the engine writes paths.</summary>
    Public ReadOnly Property WinAppPath() As String
        Get
            Return AppPath
        End Get
    End Property

    Public Function LogText() As String
        Dim sLog As String = Path.Combine(AppPath, "VotingEngine.Log")
        Return If(File.Exists(sLog), File.ReadAllText(sLog), "")
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        VCheck.modGlobals.gsAppPath = Nothing
        Try
            Directory.Delete(AppPath, True)
        Catch ex As IOException
        End Try
    End Sub

End Class
