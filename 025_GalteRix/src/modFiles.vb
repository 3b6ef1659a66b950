Option Strict Off
Option Explicit On

''' <summary>Where the program's setup programs are downloaded to (the Downloads folder).</summary>
Public Module modFiles

    ''' <summary>The program's setup: the full one, or the update.</summary>
    Public Function FullSetupSource(ByVal bFull As Boolean) As String
        Return IO.Path.Combine(IO.Path.Combine(AppPath, "Downloads"), If(bFull, "Setup.exe", "SetupUpdate.exe"))
    End Function

    ''' <summary>The futures data setup: the full history, or the update.</summary>
    Public Function FullFuturesUpdateSource(ByVal bFull As Boolean) As String
        Return IO.Path.Combine(IO.Path.Combine(AppPath, "Downloads"), If(bFull, "FuturesFull.exe", "FuturesUpdate.exe"))
    End Function

End Module
