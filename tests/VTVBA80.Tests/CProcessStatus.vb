''' <summary>
''' The process status the program's core hands the libraries (goProcess); here it keeps the last
''' step a build announced.
''' </summary>
Public Class CProcessStatus
    Implements IOTProcessStatus

    ''' <summary>
    ''' Starts as an empty string rather than Nothing, so code that reads the step before any is
    ''' announced gets ""; each new step overwrites the last, so only the latest is kept.
    ''' </summary>
    Public Property ProcessMajor As String = "" Implements IOTProcessStatus.ProcessMajor
    ''' <summary>
    ''' The percentages and flags are plain stored values, with no range check and no link between
    ''' them.
    ''' </summary>
    Public Property ProcessPercent As Single Implements IOTProcessStatus.ProcessPercent
    Public Property ProcessMinorPercent As Single Implements IOTProcessStatus.ProcessMinorPercent
    Public Property ProcessIsDone As Boolean Implements IOTProcessStatus.ProcessIsDone
    ''' <summary>
    ''' Stays False unless set directly, since CancelProcess below leaves it untouched.
    ''' </summary>
    Public Property ProcessIsCanceled As Boolean Implements IOTProcessStatus.ProcessIsCanceled
    Public Property ProcessIsCancelable As Boolean Implements IOTProcessStatus.ProcessIsCancelable
    Public Property GameSymbol As String = "" Implements IOTProcessStatus.GameSymbol

    ''' <summary>
    ''' Error reports are dropped: nothing is stored or raised, so a failure shows only in the log
    ''' or the caller's result.
    ''' </summary>
    Public Sub ProcessError(ByVal sErrorMessage As String) Implements IOTProcessStatus.ProcessError
    End Sub
    Public Sub CancelProcess() Implements IOTProcessStatus.CancelProcess
    End Sub
    Public Sub PauseQueue(ByVal bPause As Boolean) Implements IOTProcessStatus.PauseQueue
    End Sub
    ''' <summary>
    ''' Code that yields through goProcess while working runs straight on, because nothing is pumped
    ''' here.
    ''' </summary>
    Public Sub DoEvents(ByVal bPauseQueue As Boolean) Implements IOTProcessStatus.DoEvents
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
