''' <summary>
''' The program's error log: every library's handlers write here through LogError, into the log
''' file that InitError names (under the application's folder).
''' </summary>
Public Module modOTError
    ''' <summary>
    ''' Log writes nothing while this is empty, so anything logged before InitError is dropped.
    ''' </summary>
    Private msLogFile As String = ""
    Private mbErrorOccurred As Boolean
    Private ReadOnly moLock As New Object
    ''' <summary>
    ''' Maps an exception's full type name to an error number. A number of 0 suppresses every error
    ''' of that type. moLock guards it.
    ''' </summary>
    Private ReadOnly moFilterExceptions As New Dictionary(Of String, Integer)

    Public Sub InitError(ByVal sPath As String, ByVal sLogFileName As String)
        ' For example, InitError("", "") gives the base folder joined with VelmeVik.Log.
        If String.IsNullOrEmpty(sLogFileName) Then sLogFileName = "VelmeVik.Log"
        If String.IsNullOrEmpty(sPath) Then sPath = AppDomain.CurrentDomain.BaseDirectory
        msLogFile = System.IO.Path.Combine(sPath, sLogFileName)
        mbErrorOccurred = False
    End Sub

    Public ReadOnly Property LogFile() As String
        Get
            Return msLogFile
        End Get
    End Property

    ''' <summary>Exception filter: with no native pointer to read, it leaves sNativeInfo as the
    ''' thread's stack and lets the handler catch.</summary>
    Public Function FilterNativeException(ByVal pExceptionPointers As IntPtr, ByRef sNativeInfo As String) As Boolean
        ' For IntPtr.Zero, which every shown caller passes, sNativeInfo becomes empty. Returning
        ' True makes each Catch ... When that calls this filter catch.
        If pExceptionPointers = IntPtr.Zero Then sNativeInfo = "" Else sNativeInfo = pExceptionPointers.ToString
        Return True
    End Function

    Public Sub AddFilterException(ByVal sExceptionTypeName As String, Optional ByVal nErrorNr As Integer = 0)
        SyncLock moLock
            ' Setting by index replaces an earlier entry, so the last number registered for a type
            ' wins.
            moFilterExceptions(sExceptionTypeName) = nErrorNr
        End SyncLock
    End Sub

    Public Sub LogError(ByVal ex As Exception, ByVal nErrNum As Integer, ByVal sErrPrompt As String, ByVal sNewStack As String, Optional ByVal bShowMessage As Boolean = False)
        Dim sType As String = If(ex Is Nothing, "", ex.GetType.FullName)
        SyncLock moLock
            ' For example, an entry of ("System.IO.IOException", 53) suppresses only error 53 of
            ' that type. A Nothing exception gives an empty type name and is never suppressed.
            If sType.Length > 0 AndAlso moFilterExceptions.ContainsKey(sType) AndAlso (moFilterExceptions(sType) = 0 OrElse moFilterExceptions(sType) = nErrNum) Then Exit Sub
        End SyncLock
        ' Suppressed errors returned above, so they neither set this flag nor reach the log.
        mbErrorOccurred = True
        Log(String.Format("ERROR {0}: {1} ({2}){3}{4}", nErrNum, sErrPrompt, sType, vbNewLine, sNewStack))
        If bShowMessage Then MsgBox(sErrPrompt, MsgBoxStyle.Exclamation)
    End Sub

    Public Sub LogError(ByVal ex As Exception, ByVal nErrNum As Integer, ByVal sErrPrompt As String, ByVal bShowMessage As Boolean)
        LogError(ex, nErrNum, sErrPrompt, If(ex Is Nothing, "", ex.StackTrace), bShowMessage)
    End Sub

    Public Sub LogError(ByVal ex As Exception, ByVal sErrPrompt As String)
        ' The number comes from the Visual Basic Err object's current state, not from ex.
        LogError(ex, Err.Number, sErrPrompt, If(ex Is Nothing, "", ex.StackTrace), False)
    End Sub

    Public Sub LogError(ByVal oErr As ErrObject, ByVal sSource As String)
        ' The stack is passed empty. GetException still supplies the type used for filtering.
        LogError(oErr.GetException, oErr.Number, sSource & ": " & oErr.Description, "", False)
    End Sub

    Public Sub LogException(ByVal ex As Exception, ByVal bShowMessage As Boolean)
        ' An invoked handler's exception is told by its own cause.
        If TypeOf ex Is Reflection.TargetInvocationException AndAlso ex.InnerException IsNot Nothing Then ex = ex.InnerException
        ' ex must not be Nothing here, since its Message and StackTrace are read directly.
        LogError(ex, Err.Number, ex.Message, ex.StackTrace, bShowMessage)
    End Sub

    Public Sub Log(ByVal sFormat As String, ByVal ParamArray aoArgs() As Object)
        ' With no arguments the text is written as is, so braces in it need no escaping.
        Dim sMsg As String = If(aoArgs Is Nothing OrElse aoArgs.Length = 0, sFormat, String.Format(sFormat, aoArgs))
        If msLogFile.Length = 0 Then Exit Sub
        SyncLock moLock
            ' The lock keeps appends from different threads from interleaving lines.
            System.IO.File.AppendAllText(msLogFile, Now.ToString("yyyy-MM-dd HH:mm:ss") & " " & sMsg & vbNewLine)
        End SyncLock
    End Sub

    Public Sub TraceInfo(ByVal sFormat As String, ByVal ParamArray aoArgs() As Object)
        ' Trace levels are not filtered; both write to the same log as Log.
        Log(sFormat, aoArgs)
    End Sub

    Public Sub TraceVerbose(ByVal sFormat As String, ByVal ParamArray aoArgs() As Object)
        Log(sFormat, aoArgs)
    End Sub

    Public Function ErrorOccurred() As Boolean
        Return mbErrorOccurred
    End Function

    ''' <summary>
    ''' Passing False here has the same effect as ResetError. InitError also clears the flag.
    ''' </summary>
    Public Sub SetErrorOccurred(ByVal bValue As Boolean)
        mbErrorOccurred = bValue
    End Sub

    Public Sub ResetError()
        mbErrorOccurred = False
    End Sub
End Module
