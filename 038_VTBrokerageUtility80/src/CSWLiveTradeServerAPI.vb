Imports System.IO
Imports System.Net.Sockets
Imports System.Threading
Imports VTBase80

''' <summary>
''' The link to the Elite trade server, which manages the accounts a user enables for Elite
''' trading. It speaks a line protocol over TCP: "LOGIN id password" answered by "OK" or
''' "DENIED reason", then "ACCOUNTS broker account|account... tradeid,tradeid..." whenever the
''' managed accounts change. The server's address is "host:port". When the connection opens or
''' is lost, the owner is told on the thread of the synchronising form.
''' </summary>
Public Class CSWLiveTradeServerAPI
    Implements IDisposable

    Public Delegate Sub DelegateRelayConnection(ByVal bConnected As Boolean)

    Private Const CONNECT_TIMEOUT As Integer = 10000

    Private mdlgRelayConnection As DelegateRelayConnection
    Private moThreadSynch As frmThreadSynch
    Private moClient As TcpClient
    Private moReader As StreamReader
    Private moWriter As StreamWriter
    Private moReaderThread As Thread
    Private mbConnected As Boolean
    Private ReadOnly moLock As New Object

    Public Sub New(ByVal dlgRelayConnection As DelegateRelayConnection, ByVal oThreadSynch As frmThreadSynch)
        mdlgRelayConnection = dlgRelayConnection
        moThreadSynch = oThreadSynch
    End Sub

    ''' <summary>
    ''' Connects and logs on. False when the address is malformed, the server cannot be
    ''' reached or it refuses the login.
    ''' </summary>
    Public Function Connect(ByVal sAddress As String, ByVal sID As String, ByVal sPassword As String) As Boolean
        Dim asParts() As String = sAddress.Split(":"c)
        Dim nPort As Integer
        Dim sReply As String

        If asParts.Length <> 2 OrElse Not Integer.TryParse(asParts(1), nPort) Then Return False

        Disconnect()
        Try
            moClient = New TcpClient
            If Not moClient.ConnectAsync(asParts(0), nPort).Wait(CONNECT_TIMEOUT) Then
                Disconnect()
                Return False
            End If
            moReader = New StreamReader(moClient.GetStream())
            moWriter = New StreamWriter(moClient.GetStream())
            moWriter.AutoFlush = True
            moWriter.WriteLine("LOGIN " & sID & " " & sPassword)
            sReply = moReader.ReadLine()
        Catch ex As Exception When TypeOf ex Is SocketException OrElse TypeOf ex Is IOException OrElse TypeOf ex Is AggregateException
            CLogUtils.LogIt("Elite trade server: " & ex.Message, CLogUtils.enuLogFrequency.CriticalInfo)
            Disconnect()
            Return False
        End Try

        If sReply Is Nothing OrElse sReply <> "OK" Then
            CLogUtils.LogIt("Elite trade server refused the login: " & sReply, CLogUtils.enuLogFrequency.CriticalInfo)
            Disconnect()
            Return False
        End If

        mbConnected = True
        moReaderThread = New Thread(AddressOf ReadLoop)
        moReaderThread.IsBackground = True
        moReaderThread.Start()
        Relay(True)
        Return True
    End Function

    ''' <summary>
    ''' Tells the server which of the broker's accounts it manages and which trades they hold.
    ''' </summary>
    Public Sub UpdateManagedAccounts(ByVal sBroker As String, ByVal colAccounts As List(Of String), ByVal colTradeIDs As List(Of Long))
        If Not mbConnected Then Exit Sub
        SyncLock moLock
            moWriter.WriteLine("ACCOUNTS " & sBroker.Replace(" ", "_") & " " & String.Join("|", colAccounts.ToArray()) & " " & String.Join(",", colTradeIDs.ConvertAll(Function(nID) nID.ToString()).ToArray()))
        End SyncLock
    End Sub

    Public ReadOnly Property Connected() As Boolean
        Get
            Return mbConnected
        End Get
    End Property

    Public Sub Disconnect()
        Dim bWasConnected As Boolean = mbConnected

        mbConnected = False
        If moClient IsNot Nothing Then
            moClient.Close()
            moClient = Nothing
        End If
        moReader = Nothing
        moWriter = Nothing
        If bWasConnected Then Relay(False)
    End Sub

    ''' <summary>
    ''' Waits for the server to close the connection.
    ''' </summary>
    Private Sub ReadLoop()
        Dim oReader As StreamReader = moReader
        Try
            Do While oReader IsNot Nothing AndAlso oReader.ReadLine() IsNot Nothing
            Loop
        Catch ex As Exception When TypeOf ex Is IOException OrElse TypeOf ex Is ObjectDisposedException
        End Try
        If mbConnected Then Disconnect()
    End Sub

    Private Sub Relay(ByVal bConnected As Boolean)
        If mdlgRelayConnection Is Nothing Then Exit Sub
        If moThreadSynch IsNot Nothing AndAlso moThreadSynch.InvokeRequired Then
            moThreadSynch.BeginInvoke(mdlgRelayConnection, bConnected)
        Else
            mdlgRelayConnection(bConnected)
        End If
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        mdlgRelayConnection = Nothing
        Disconnect()
    End Sub

End Class
