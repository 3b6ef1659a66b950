' Declares a status sink for long work. The region's members carry error text, a major caption,
' overall and minor percents as Single, done, canceled and cancelable flags, and a cancel request.
' The remaining members pause the queue or the data server and report timings in milliseconds and
' seconds.
Option Explicit On
Imports Microsoft.VisualBasic
Imports System.Runtime.InteropServices

<Guid("2567C61A-C1A9-42F5-AFC2-D0F3BB916214")> _
Public Interface IOTProcessStatus
#Region "<< Required property and methods for taking control of Logon/Update window >>"
    Sub ProcessError(ByVal sErrorMessage As String)
    Property ProcessMajor() As String
    Property ProcessPercent() As Single
    Property ProcessMinorPercent() As Single
    Property ProcessIsDone() As Boolean
    Property ProcessIsCanceled() As Boolean
    Property ProcessIsCancelable() As Boolean
    Sub CancelProcess()
#End Region
    Property GameSymbol() As String
    Sub PauseQueue(ByVal bPause As Boolean)
    Sub DoEvents(ByVal bPauseQueue As Boolean)
    Sub PauseDataServer(ByVal bPause As Boolean)
    Sub AnalyzeTime(ByVal nNumMiliSeconds As Integer)
    Sub PatternsTime(ByVal nNumMiliSeconds As Integer)
    Sub DebugStats(ByVal sStats As String)
    Sub RTTimeSinceLastUpdate(ByVal nNumSecond As Integer)
End Interface
