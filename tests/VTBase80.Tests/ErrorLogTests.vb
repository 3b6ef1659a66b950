' Checks the shared error log. An exception caught through the native-exception filter is logged
' with its message and type, and a filtered type is neither logged nor flagged. ResetError then
' clears the flag.
Imports VTBase80

''' <summary>
''' Classes in the Error log collection share the module-level log state, and xUnit runs tests in
''' one collection one after another rather than in parallel.
''' </summary>
<Collection("Error log")>
Public Class ErrorLogTests
    ''' A handler of the program's own shape catches under Mono and writes to the log file that InitError named.
    <Fact>
    Public Sub ErrorInHandlerIsCaughtAndLogged()
        ' A fresh folder for each test keeps one test's log file out of another's assertions.
        Dim sDir As String = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid.ToString("N"))
        IO.Directory.CreateDirectory(sDir)
        modOTError.InitError(sDir, "Test.Log")
        Dim sNativeInfo As String = ""
        Try
            Throw New InvalidOperationException("boom")
        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & sNativeInfo, False)
        End Try
        Assert.True(modOTError.ErrorOccurred())
        Dim sLog As String = IO.File.ReadAllText(IO.Path.Combine(sDir, "Test.Log"))
        Assert.Contains("boom", sLog)
        Assert.Contains("InvalidOperationException", sLog)
    End Sub

    Private Class FilteredException
        Inherits Exception
    End Class

    ''' An exception type registered with AddFilterException is neither logged nor flagged; ResetError clears the flag.
    <Fact>
    Public Sub FilteredExceptionIsNotLoggedAndResetErrorClears()
        Dim sDir As String = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid.ToString("N"))
        IO.Directory.CreateDirectory(sDir)
        modOTError.InitError(sDir, "Filter.Log")
        modOTError.AddFilterException(GetType(FilteredException).FullName)
        modOTError.LogError(New FilteredException, 5, "filtered", "", False)
        Assert.False(modOTError.ErrorOccurred())
        ' The test expects no file at all after the filtered call, which the flag check alone
        ' would not show.
        Assert.False(IO.File.Exists(IO.Path.Combine(sDir, "Filter.Log")))
        modOTError.LogError(New InvalidOperationException, 5, "kept", "", False)
        Assert.True(modOTError.ErrorOccurred())
        modOTError.ResetError()
        Assert.False(modOTError.ErrorOccurred())
    End Sub
End Class
