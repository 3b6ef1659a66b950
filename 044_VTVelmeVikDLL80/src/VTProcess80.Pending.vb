' The data server of 020 VTProcess80 (VTProcess80.modMain.goDataServer, class CDataServer), which
' the program (022) names and no part holds yet. It stands here, in its own namespace, until 020
' compiles; then it moves there (and leaves this file).
Namespace Global.VTProcess80

    Public Module modMain
        Public goDataServer As New CDataServer
    End Module

    ''' <summary>
    ''' Hands out the real-time data; View > All Sessions switches it between the regular session
    ''' and all sessions (extended hours).
    ''' </summary>
    Public Class CDataServer

        Private mbAllSessions As Boolean

        Public ReadOnly Property AllSessions() As Boolean
            Get
                Return mbAllSessions
            End Get
        End Property

        Public Sub UpdateAllSessions(ByVal bAllSessions As Boolean)
            mbAllSessions = bAllSessions
        End Sub

    End Class

End Namespace
