Option Strict Off
Option Explicit On

''' <summary>
''' An error of the data service: its code (enuNSError) and text. A connection error is often
''' wrapped in another exception on its way up, so IsNSException looks through inner exceptions.
''' </summary>
<Serializable()> _
Public Class CNSException
    Inherits ApplicationException

    Private ReadOnly mnErrorCode As enuNSError

    Public Sub New(ByVal nErrorCode As enuNSError)
        MyBase.New(ErrorCodeToString(nErrorCode))
        mnErrorCode = nErrorCode
    End Sub

    Public Sub New(ByVal nErrorCode As enuNSError, ByVal sMessage As String)
        MyBase.New(sMessage)
        mnErrorCode = nErrorCode
    End Sub

    ''' <summary>
    ''' An error raised from another one; it keeps the inner error's code when that is a service
    ''' error.
    ''' </summary>
    Public Sub New(ByVal sMessage As String, ByVal oInner As Exception)
        MyBase.New(sMessage, oInner)
        Dim oNS As CNSException = FindNSException(oInner)
        mnErrorCode = If(oNS Is Nothing, enuNSError.enuUnknown, oNS.ErrorCode)
    End Sub

    Public ReadOnly Property ErrorCode() As enuNSError
        Get
            Return mnErrorCode
        End Get
    End Property

    ''' <summary>
    ''' True when the exception or one it wraps is a service error with the code.
    ''' </summary>
    Public Shared Function IsNSException(ByVal oEx As Exception, ByVal nErrorCode As enuNSError) As Boolean
        Do While oEx IsNot Nothing
            If TypeOf oEx Is CNSException AndAlso CType(oEx, CNSException).ErrorCode = nErrorCode Then Return True
            oEx = oEx.InnerException
        Loop
        Return False
    End Function

    Private Shared Function FindNSException(ByVal oEx As Exception) As CNSException
        Do While oEx IsNot Nothing
            If TypeOf oEx Is CNSException Then Return CType(oEx, CNSException)
            oEx = oEx.InnerException
        Loop
        Return Nothing
    End Function

    Public Shared Function ErrorCodeToString(ByVal nErrorCode As enuNSError) As String
        Select Case nErrorCode
            Case enuNSError.enuNoError : Return "No error."
            Case enuNSError.enuNotInitialized : Return "Not initialized."
            Case enuNSError.enuUserAbort : Return "Cancelled by the user."
            Case enuNSError.enuServerNotAvailable : Return "The server is not available."
            Case enuNSError.enuDistrServerNotAvailable : Return "The distribution server is not available."
            Case enuNSError.enuHistServerNotAvailable : Return "The history server is not available."
            Case enuNSError.enuServerBusy : Return "The server is busy."
            Case enuNSError.enuInvalidUserPassword : Return "Invalid user name or password."
            Case enuNSError.enuInvalidCookie : Return "Invalid session."
            Case enuNSError.enuAccountViolation : Return "The account is already in use."
            Case enuNSError.enuAccessDenied : Return "Access denied."
            Case enuNSError.enuNotEntitled : Return "Not entitled to this data."
            Case enuNSError.enuInvalidSymbol : Return "Invalid symbol."
            Case enuNSError.enuTooManySymbols : Return "Too many symbols."
            Case enuNSError.enuTimeout : Return "Timeout."
            Case enuNSError.enuWinSock : Return "Network error."
            Case enuNSError.enuOutOfMemory : Return "Out of memory."
            Case enuNSError.enuSystemException : Return "System error."
            Case enuNSError.enuParsingError : Return "Parsing error."
            Case enuNSError.enuInvalidPC : Return "Invalid periodicity or compression."
            Case enuNSError.enuNoDataAvailable : Return "No data available."
            Case enuNSError.enuConfigError : Return "Configuration error."
            Case enuNSError.enuNotConnected : Return "Not connected."
            Case enuNSError.enuBadData : Return "Bad data."
            Case enuNSError.enuInvalidArgument : Return "Invalid argument."
            Case enuNSError.enuServerDisconnect : Return "Disconnected from the server."
            Case enuNSError.enuInternetError : Return "Internet error."
            Case enuNSError.enuRTScanServerNotAvailable : Return "The scan server is not available."
            Case Else : Return "Unknown error."
        End Select
    End Function

End Class

''' <summary>
''' The IAsyncResult of the data service's Begin/End calls: a wait handle set when the work is
''' done, the caller's callback and state, and the error the work ended with, which End raises.
''' </summary>
Public Class CNSAsyncResult
    Implements IAsyncResult

    Private ReadOnly moState As Object
    Private ReadOnly moCallback As AsyncCallback
    Private ReadOnly moEvent As New Threading.ManualResetEvent(False)
    Private mbCompleted As Boolean
    Private moException As Exception

    Public Sub New(ByVal oState As Object, ByVal oCallback As AsyncCallback)
        moState = oState
        moCallback = oCallback
    End Sub

    Public Property Exception() As Exception
        Get
            Return moException
        End Get
        Set(ByVal Value As Exception)
            moException = Value
        End Set
    End Property

    Public Sub SignalCompletion()
        mbCompleted = True
        moEvent.Set()
    End Sub

    Public Sub InvokeCallback()
        If moCallback IsNot Nothing Then moCallback(Me)
    End Sub

    ''' <summary>Raises the error the work ended with, if any.</summary>
    Public Sub CheckForError()
        If moException IsNot Nothing Then Throw moException
    End Sub

    Public ReadOnly Property AsyncState() As Object Implements IAsyncResult.AsyncState
        Get
            Return moState
        End Get
    End Property

    Public ReadOnly Property AsyncWaitHandle() As Threading.WaitHandle Implements IAsyncResult.AsyncWaitHandle
        Get
            Return moEvent
        End Get
    End Property

    Public ReadOnly Property CompletedSynchronously() As Boolean Implements IAsyncResult.CompletedSynchronously
        Get
            Return False
        End Get
    End Property

    Public ReadOnly Property IsCompleted() As Boolean Implements IAsyncResult.IsCompleted
        Get
            Return mbCompleted
        End Get
    End Property

End Class

''' <summary>
''' A named worker thread of the data service. It runs its procedure once, with the state
''' CThreadPool.AddThread hands it when it takes one.
''' </summary>
Public Class CThread

    Private ReadOnly msName As String
    Private ReadOnly moProc As Threading.ThreadStart
    Private ReadOnly moParamProc As Threading.ParameterizedThreadStart
    Private moThread As Threading.Thread

    Public Sub New(ByVal sOwner As String, ByVal sName As String, ByVal oProc As Threading.ThreadStart, ByVal bBackground As Boolean)
        msName = sName
        moProc = oProc
        moThread = New Threading.Thread(oProc)
        moThread.IsBackground = bBackground
        moThread.Name = sName
    End Sub

    Public Sub New(ByVal sOwner As String, ByVal sName As String, ByVal oProc As Threading.ParameterizedThreadStart, ByVal bBackground As Boolean)
        msName = sName
        moParamProc = oProc
        moThread = New Threading.Thread(oProc)
        moThread.IsBackground = bBackground
        moThread.Name = sName
    End Sub

    Public ReadOnly Property Thread() As Threading.Thread
        Get
            Return moThread
        End Get
    End Property

    Friend Sub Start(ByVal oState As Object)
        If moParamProc IsNot Nothing Then
            moThread.Start(oState)
        Else
            moThread.Start()
        End If
    End Sub

    ''' <summary>Ends the thread (it sees a ThreadAbortException) unless it is the caller's own.</summary>
    Public Sub StopThread()
        If moThread Is Nothing OrElse moThread Is Threading.Thread.CurrentThread Then Exit Sub
        If moThread.IsAlive Then
            Try
                moThread.Abort()
            Catch ex As Threading.ThreadStateException
            End Try
        End If
    End Sub

    Public Sub Sleep(ByVal nMilliseconds As Integer)
        Threading.Thread.Sleep(nMilliseconds)
    End Sub

End Class

''' <summary>
''' The data service's running worker threads.
''' </summary>
Public Class CThreadPool

    Private Shared ReadOnly mcolThreads As New List(Of CThread)
    Private Shared mnLastErrNumber As Integer

    ''' <summary>The error number the last failed transfer left (0 when none).</summary>
    Public Shared Property LastErrNumber() As Integer
        Get
            Return mnLastErrNumber
        End Get
        Set(ByVal Value As Integer)
            mnLastErrNumber = Value
        End Set
    End Property

    Public Shared Sub AddThread(ByVal oThread As CThread, Optional ByVal oState As Object = Nothing)
        SyncLock mcolThreads
            mcolThreads.Add(oThread)
        End SyncLock
        oThread.Start(oState)
    End Sub

    Public Shared Sub RemoveThread(ByVal oThread As CThread)
        SyncLock mcolThreads
            mcolThreads.Remove(oThread)
        End SyncLock
    End Sub

End Class

''' <summary>
''' A named lock with a timeout; the distribution connection holds one for its requests.
''' </summary>
Public Class CNSLock

    Private ReadOnly msName As String
    Private ReadOnly mnTimeout As Integer

    Public Sub New(ByVal sOwner As String, ByVal sName As String, ByVal nTimeoutMilliseconds As Integer)
        msName = sName
        mnTimeout = nTimeoutMilliseconds
    End Sub

End Class
