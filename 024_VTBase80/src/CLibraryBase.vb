''' <summary>
''' The library object of a plug-in file: the loader creates the first one it finds in a file,
''' tells it the program's folder and log file, and hands it to that file's plottables.
''' </summary>
Public MustInherit Class CLibraryBase

    Private msAppPath As String

    ''' <summary>
    ''' The name shown when the library fails its licence check.
    ''' </summary>
    Public MustOverride ReadOnly Property Name() As String

    Public Property AppPath() As String
        Get
            Return msAppPath
        End Get
        Set(ByVal Value As String)
            msAppPath = Value
        End Set
    End Property

    ''' <summary>
    ''' The library logs its errors to the program's log file.
    ''' </summary>
    Public Overridable Sub InitError(ByVal sPath As String, ByVal sLogFileName As String)
        modOTError.InitError(sPath, sLogFileName)
    End Sub

    ''' <summary>
    ''' The Test menu's error handling test: error -1 (a solved bug) or -2 (an unsolved one) goes
    ''' through the library's handler into the program's log.
    ''' </summary>
    Public Sub TestErrorHandling(ByVal bErrorHasBeenSolved As Boolean)
        Dim sNativeInfo As String = String.Empty
        Try
            Err.Raise(CInt(IIf(bErrorHasBeenSolved, -1, -2)), Name & ".TestErrorHandling", "Testing error handling")
        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

End Class
