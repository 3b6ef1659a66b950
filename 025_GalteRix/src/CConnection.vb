Option Strict Off
Option Explicit On

Imports System.IO
Imports System.Net
Imports System.Net.Sockets

''' <summary>
''' A TCP connection to a server of the data service. Messages (CBinaryData) are queued and sent
''' on FlushOutput; what the server sends is buffered by AcceptInput and taken off as whole
''' messages. A file comes as an enuFileTransfer message (name in field 1, zipped flag in 2, byte
''' count in 3) followed by that many raw bytes.
''' </summary>
Public Class CConnection

    Private Const FILE_CHUNK As Integer = 65536

    Private ReadOnly msName As String
    Private ReadOnly moEndPoint As IPEndPoint
    Private moClient As TcpClient
    Private moStream As NetworkStream
    Private ReadOnly moOutput As New List(Of Byte())
    Private mabInput(65535) As Byte
    Private mnInput As Integer

    Public Property KeepAlive() As Boolean
    ''' <summary>Seconds Connect waits for the server.</summary>
    Public Property ConnectTimeout() As Integer = 60

    Public Event FileReceiveProgress(ByVal oSender As Object, ByVal lTotalBytes As Long, ByVal lNumBytesTransfered As Long)

    Public Sub New(ByVal sName As String, ByVal oEndPoint As IPEndPoint)
        msName = sName
        moEndPoint = oEndPoint
    End Sub

    ''' <summary>Connects; a server that refuses or does not answer raises a service error.</summary>
    Public Sub Connect()
        moClient = New TcpClient(moEndPoint.AddressFamily)
        Dim oResult As IAsyncResult = moClient.BeginConnect(moEndPoint.Address, moEndPoint.Port, Nothing, Nothing)
        Try
            If Not oResult.AsyncWaitHandle.WaitOne(TimeSpan.FromSeconds(ConnectTimeout)) Then
                moClient.Close()
                Throw New CNSException(enuNSError.enuTimeout, String.Format("No answer from the server {0}.", moEndPoint))
            End If
            moClient.EndConnect(oResult)
        Catch ex As SocketException
            moClient.Close()
            Throw New CNSException(enuNSError.enuServerNotAvailable, String.Format("The server {0} is not available: {1}", moEndPoint, ex.Message))
        End Try
        If KeepAlive Then moClient.Client.SetSocketOption(SocketOptionLevel.Socket, SocketOptionName.KeepAlive, True)
        moStream = moClient.GetStream()
        mnInput = 0
    End Sub

    Public ReadOnly Property Connected() As Boolean
        Get
            Return moClient IsNot Nothing AndAlso moClient.Client IsNot Nothing AndAlso moClient.Connected
        End Get
    End Property

    Public Sub Disconnect()
        If moClient IsNot Nothing Then
            Try
                FlushOutput()
            Catch ex As IOException
            Catch ex As ObjectDisposedException
            End Try
            moClient.Close()
            moClient = Nothing
            moStream = Nothing
        End If
    End Sub

    Public Sub QueueOutput(ByVal oData As CBinaryData)
        SyncLock moOutput
            moOutput.Add(oData.ToBytes())
        End SyncLock
    End Sub

    Public Sub FlushOutput()
        If moStream Is Nothing Then Exit Sub
        SyncLock moOutput
            For Each abData As Byte() In moOutput
                moStream.Write(abData, 0, abData.Length)
            Next
            moOutput.Clear()
        End SyncLock
        moStream.Flush()
    End Sub

    ''' <summary>
    ''' Sends what is queued and buffers what the server sent, waiting up to nMilliseconds for
    ''' something to arrive. A server that closed the connection leaves it disconnected.
    ''' </summary>
    Public Sub AcceptInput(ByVal nMilliseconds As Integer)
        If moStream Is Nothing Then Exit Sub
        FlushOutput()
        If moClient.Client.Poll(nMilliseconds * 1000, SelectMode.SelectRead) Then
            If mnInput = mabInput.Length Then ReDim Preserve mabInput(mabInput.Length * 2 - 1)
            Dim nRead As Integer = moStream.Read(mabInput, mnInput, mabInput.Length - mnInput)
            If nRead = 0 Then
                moClient.Close()
                Exit Sub
            End If
            mnInput += nRead
        End If
    End Sub

    ''' <summary>True when a whole message is buffered.</summary>
    Public ReadOnly Property HasPendingCommData() As Boolean
        Get
            Return CBinaryData.FromBytes(mabInput, mnInput) IsNot Nothing
        End Get
    End Property

    ''' <summary>The first buffered message, taken off the buffer with bConsume.</summary>
    Public Sub GetInput(ByRef oInput As CBinaryData, ByVal bConsume As Boolean)
        oInput = CBinaryData.FromBytes(mabInput, mnInput)
        If oInput IsNot Nothing AndAlso bConsume Then Consume(oInput.Length)
    End Sub

    ''' <summary>The first message to arrive within the timeout, left in the buffer (Nothing if none).</summary>
    Public Sub PeekInput(ByVal nTimeout As TimeSpan, ByRef oInput As CBinaryData)
        Dim dEnd As Date = Now.Add(nTimeout)
        Do
            oInput = CBinaryData.FromBytes(mabInput, mnInput)
            If oInput IsNot Nothing OrElse Not Connected OrElse Now > dEnd Then Exit Sub
            AcceptInput(100)
        Loop
    End Sub

    Public Sub Consume(ByVal nBytes As Integer)
        Array.Copy(mabInput, nBytes, mabInput, 0, mnInput - nBytes)
        mnInput -= nBytes
    End Sub

    ''' <summary>
    ''' Receives the next file into sPath; sFileName and bZipped say what it was. Progress is
    ''' reported through FileReceiveProgress.
    ''' </summary>
    Public Sub ReceiveFile(ByVal sPath As String, ByVal nTimeout As TimeSpan, ByRef sFileName As String, ByRef bZipped As Boolean)
        Dim oHeader As CBinaryData = Nothing
        Dim dEnd As Date = Now.Add(nTimeout)
        Do
            GetInput(oHeader, True)
            If oHeader IsNot Nothing Then
                If oHeader.Type = modCommDataFeed.enuDataCommand.enuFileTransfer Then Exit Do
                If oHeader.Type = modCommDataFeed.enuDataCommand.enuErrorReply Then
                    Throw New CNSException(CType(oHeader.GetByte(1), enuNSError), oHeader.GetString(2))
                End If
                Continue Do
            End If
            If Not Connected Then Throw New CNSException(enuNSError.enuServerDisconnect, "Disconnected from the server during a file transfer.")
            If Now > dEnd Then Throw New CNSException(enuNSError.enuTimeout, "Timeout: the file did not arrive.")
            AcceptInput(1000)
        Loop

        sFileName = Path.GetFileName(oHeader.GetString(1))
        bZipped = oHeader.GetByte(2) <> 0
        Dim lSize As Long = oHeader.GetInt(3)
        Dim lReceived As Long

        Directory.CreateDirectory(sPath)
        Using oFile As FileStream = File.Create(Path.Combine(sPath, sFileName))
            ' Bytes already buffered come first.
            Dim nBuffered As Integer = CInt(Math.Min(mnInput, lSize))
            oFile.Write(mabInput, 0, nBuffered)
            Consume(nBuffered)
            lReceived = nBuffered
            Dim abChunk(FILE_CHUNK - 1) As Byte
            Do While lReceived < lSize
                If Now > dEnd Then Throw New CNSException(enuNSError.enuTimeout, "Timeout: the file transfer stopped.")
                Dim nRead As Integer = moStream.Read(abChunk, 0, CInt(Math.Min(FILE_CHUNK, lSize - lReceived)))
                If nRead = 0 Then Throw New CNSException(enuNSError.enuServerDisconnect, "Disconnected from the server during a file transfer.")
                oFile.Write(abChunk, 0, nRead)
                lReceived += nRead
                RaiseEvent FileReceiveProgress(Me, lSize, lReceived)
            Loop
        End Using
        RaiseEvent FileReceiveProgress(Me, lSize, lReceived)
    End Sub

End Class
