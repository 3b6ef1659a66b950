''' <summary>
''' The program's process status (goProcess): the step a long job announces goes to the log, and
''' DoEvents keeps the windows answering while it works.
''' </summary>
Public Class CProcessStatus
    Implements IOTProcessStatus

    ''' <summary>
    ''' Starting at "" means the getter never returns Nothing before the first set.
    ''' </summary>
    Private msProcessMajor As String = ""

    Public Property ProcessMajor() As String Implements IOTProcessStatus.ProcessMajor
        Get
            Return msProcessMajor
        End Get
        Set(ByVal sValue As String)
            msProcessMajor = sValue
            ' The value is always stored, but an empty step is not logged.
            If sValue.Length > 0 Then Log("[Process] {0}", sValue)
        End Set
    End Property

    ''' <summary>
    ''' These only hold what the job sets; no percentage is shown or logged.
    ''' </summary>
    Public Property ProcessPercent() As Single Implements IOTProcessStatus.ProcessPercent
    Public Property ProcessMinorPercent() As Single Implements IOTProcessStatus.ProcessMinorPercent
    Public Property ProcessIsDone() As Boolean Implements IOTProcessStatus.ProcessIsDone
    Public Property ProcessIsCanceled() As Boolean Implements IOTProcessStatus.ProcessIsCanceled
    Public Property ProcessIsCancelable() As Boolean Implements IOTProcessStatus.ProcessIsCancelable
    Public Property GameSymbol() As String = "" Implements IOTProcessStatus.GameSymbol

    Public Sub ProcessError(ByVal sErrorMessage As String) Implements IOTProcessStatus.ProcessError
        Log("[Process] error: {0}", sErrorMessage)
    End Sub

    Public Sub CancelProcess() Implements IOTProcessStatus.CancelProcess
        ' Only the flag is set. The running job has to read ProcessIsCanceled to stop, and nothing
        ' here clears the flag again.
        ProcessIsCanceled = True
    End Sub

    Public Sub DoEvents(ByVal bPauseQueue As Boolean) Implements IOTProcessStatus.DoEvents
        ' bPauseQueue is not used. Pumping messages lets window events, and other callbacks, run
        ' in the middle of the caller's work.
        Application.DoEvents()
    End Sub

    Public Sub PauseQueue(ByVal bPause As Boolean) Implements IOTProcessStatus.PauseQueue
    End Sub
    Public Sub PauseDataServer(ByVal bPause As Boolean) Implements IOTProcessStatus.PauseDataServer
    End Sub
    Public Sub AnalyzeTime(ByVal nNumMiliSeconds As Integer) Implements IOTProcessStatus.AnalyzeTime
    End Sub
    Public Sub PatternsTime(ByVal nNumMiliSeconds As Integer) Implements IOTProcessStatus.PatternsTime
    End Sub
    Public Sub DebugStats(ByVal sStats As String) Implements IOTProcessStatus.DebugStats
    End Sub
    Public Sub RTTimeSinceLastUpdate(ByVal nNumSecond As Integer) Implements IOTProcessStatus.RTTimeSinceLastUpdate
    End Sub
End Class
