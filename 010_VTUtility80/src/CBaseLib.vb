''' <summary>
''' The base library's entry object: the program starts the error log through it.
''' </summary>
Public Class CBaseLib

    ''' <summary>
    ''' Starts the error log sLogFileName in sPath. The two notify objects, when given, are the
    ''' caller's; the log itself needs neither.
    ''' </summary>
    Public Sub InitError(ByVal sPath As String, ByVal sLogFileName As String, ByVal oErrorNotify As Object, ByVal oTraceNotify As Object)
        VTBase80.modOTError.InitError(sPath, sLogFileName)
    End Sub

End Class
