' Wraps a TcpClient and the NetworkStream taken from it, for connecting, reading, writing and
' closing. The timeouts are set at construction, and CreateStream must run after connecting and
' before Write, Read or DataAvailable, which all use the stream field.
Imports System.Net.Sockets


Public Class CFixSocket

    Private Const SLEEPREAD As Integer = 5                                      ' delay in milliseconds
    Private Const SLEEPINTERNALREAD As Integer = 5                              ' delay in milliseconds
    Private Const SLEEPWRITE As Integer = 5                                     ' delay in milliseconds
    Private Const SLEEPCONNECT As Integer = 50                                  ' delay in milliseconds

    Private moSocket As TcpClient                               ' TCP Client
    Private moSocketStream As NetworkStream                     ' Socket Stream

    ''' <summary>
    ''' The timeouts are in milliseconds and apply to blocking writes and reads on the socket.
    ''' </summary>
    Friend Sub New(ByVal oTCPClient As TcpClient, ByVal nSocketSendTimeout As Integer, ByVal nSocketReceiveTimeout As Integer)
        moSocket = oTCPClient
        moSocket.SendTimeout = nSocketSendTimeout
        moSocket.ReceiveTimeout = nSocketReceiveTimeout
    End Sub

    Friend Sub CreateStream()
        moSocketStream = moSocket.GetStream()
    End Sub

    Friend Sub Connect(ByVal sIPAddress As String, ByVal nPort As Integer)
        moSocket.Connect(sIPAddress, nPort)
    End Sub

    ''' <summary>
    ''' Does nothing unless CreateStream has run; clearing the field makes a second Close a no-op.
    ''' </summary>
    Friend Sub Close()
        If moSocketStream IsNot Nothing Then
            moSocket.Close()
            moSocketStream.Close()
            moSocketStream.Dispose()
            moSocketStream = Nothing
        End If
    End Sub

    Friend Function Connected() As Boolean
        If (moSocket Is Nothing) OrElse (moSocket.Connected = False) Then
            Return (False)
        End If

        Return (True)
    End Function

    ''' <summary>
    ''' Gives the remote endpoint as address and port text, or an empty string when there is no
    ''' connected endpoint.
    ''' </summary>
    Friend Function RemoteIPAddress() As String
        If (moSocket IsNot Nothing) AndAlso (moSocket.Client IsNot Nothing) AndAlso (moSocket.Client.Connected = True) AndAlso (moSocket.Client.RemoteEndPoint IsNot Nothing) Then
            Return (moSocket.Client.RemoteEndPoint.ToString())
        End If

        Return ("")
    End Function

    ''' <summary>
    ''' Returns False rather than failing when no stream exists yet.
    ''' </summary>
    Friend Function DataAvailable() As Boolean
        If (moSocketStream Is Nothing) OrElse (moSocketStream.DataAvailable = False) Then
            Return (False)
        End If

        Return (True)
    End Function

    Friend Sub Write(ByVal abData() As Byte, ByVal nOffset As Integer, ByVal nSize As Integer)
        moSocketStream.Write(abData, nOffset, nSize)
    End Sub

    ''' <summary>
    ''' NetworkStream.Read may return fewer than nSize bytes; zero means the remote side closed.
    ''' </summary>
    Friend Function Read(ByVal abData() As Byte, ByVal nOffset As Integer, ByVal nSize As Integer) As Integer
        Read = moSocketStream.Read(abData, nOffset, nSize)
    End Function

End Class
