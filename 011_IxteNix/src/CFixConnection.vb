' Runs one FIX session over a CFixSocket. Outgoing messages are framed with the FIX header, body
' length and checksum, queued as byte buffers in moToSocket, and written out. Incoming bytes are
' read one message at a time, checked against the expected header and checksum, parsed into
' CMessage objects and queued in moFromSocket for the dispatcher, which drains them through
' ReadMsg. DoTransfer is the single worker pass that writes and then reads; Disconnect only raises
' a flag, and that pass does the teardown after a last write and read. Optional AES encryption
' wraps each message, and the AES key is handed to the peer RSA-encrypted. Every queue and shared
' field has its own ReaderWriterLockSlim, and moSocketStreamLock serialises all socket reads and
' writes.
Imports System.Threading
Imports System.Net
Imports System.Net.Sockets
Imports System.Security.Cryptography
Imports System.Runtime.InteropServices.Marshal
Imports VTUtility80.modUtility
Imports VTBase80.modOTError

Public Class CFixConnection

    '===========================
    'Initialization information
    '===========================
    ' Maximum queue capacity for message sending
    Private Const INITIALQUEUECAPACITY As Integer = 100

    ' SocketException sleep amount
    Private Const SOCKETEXCEPTIONSLEEPAMOUNT As Integer = 250 'miliseconds

    ' Constants
    Private ReadOnly FIXVERSION As String
    ''' <summary>
    ''' Fixed session identity, set once in New. The first four values go into every non-Silverlight
    ''' header as FIX tags 56, 49, 50 and 115 (TargetCompID, SenderCompID, SenderSubID,
    ''' OnBehalfOfCompID). CANADACLIENTID is sent only as tag 109 on Nexa order, cancel and
    ''' cancel/replace messages.
    ''' </summary>
    Private ReadOnly TARGETCOMPID As String
    Private ReadOnly SENDERCOMPANYID As String
    Private ReadOnly SENDERSUBID As String
    Private ReadOnly ONBEHALFOFCOMPID As String
    Private ReadOnly CANADACLIENTID As String

    ''' <summary>
    ''' Besides labelling log entries, this value selects the Nexa-specific behaviour:
    ''' IsNexaConnection compares it with "NEXACONNECT".
    ''' </summary>
    Private ReadOnly msConfigName As String

    ' Server-based connection type
    Private ReadOnly mnDoType As CFixServer.enuDoType

    ' Policy Silverlight port
    Private ReadOnly mbPolicySilverlight As Boolean

    ' Master FIX Connection
    Private ReadOnly mbMaster As Boolean

    ' Include UserID in MSG
    Private ReadOnly mbIncludeUserID As Boolean

    ' Trace level - 0=none, 1=fatal, 2=error, 3=all
    Private mnTraceLevel As Integer

    'FIXServer Log object
    Private moLog As CFixServer

    'OATS (Order Audit Trail System) log object
    Private moOATSLog As CFixServer

    ' Skip sending the message
    Private mbSkipSendingMessage As Boolean

    '============================================================================================================================
    'Singular Connection (used for both listeniing and connecting). Used for both master and Nexa (ConncetID is only used by Nexa)
    '============================================================================================================================
    ' Connection ID
    Private msConnectionID As String


    '===========================
    'TCP Stream Information
    '===========================
    ' TCPClient (socket) object
    Private moSocket As CFixSocket
    ''' <summary>
    ''' Guards moSocket and the SSL flags. Each outgoing chunk and each whole incoming message take
    ''' it in write mode, so reads and writes on the stream never interleave. Availability checks
    ''' take only the read lock, and HasWork gives up at once if the lock is busy.
    ''' </summary>
    Private moSocketStreamLock As New ReaderWriterLockSlim

    ' Remote IP address
    Private msRemoteIPAddress As String

    '===========================
    'Send Information
    '===========================
    ' Current send sequence number - this gets incremeted once per each message
    Private mnSendSeqNumber As Integer
    ''' <summary>
    ''' SendMsg holds this in write mode from the moment it assigns the sequence number until the
    ''' work item is in moToSocket. That keeps the queue order equal to the sequence-number order.
    ''' The SendSeqNumber setter takes the same lock, so a reset cannot fall between numbering and
    ''' queueing.
    ''' </summary>
    Private moSendSeqNumberLock As New ReaderWriterLockSlim

    '===========================
    'Read Information
    '===========================
    ' Connected
    Private mbConnected As Boolean

    ' Logged in
    Private mbLoggedIn As Boolean
    ''' <summary>
    ''' Set by Disconnect and read and cleared by DoTransfer. No lock is taken, so the teardown
    ''' happens on the next DoTransfer pass, not at the time of the call.
    ''' </summary>
    Private mbDoDisconnect As Boolean

    ' Current read sequence number - this will be incremeted once per each message
    Private mnReadSeqNumber As Integer

    ' GXTraderUserID associated with this connection - only used for Nexa
    Private msGXTraderUserID As String = ""

    ' Timing information
    Private mdLastMsgSend As Date = Now()
    ''' <summary>
    ''' Updated under moLastMsgReceivedLock when ReadMsg hands a message to the dispatcher, so it
    ''' marks dispatch time rather than the time the bytes arrived. Connect resets it without the
    ''' lock.
    ''' </summary>
    Private mdLastMsgReceived As Date = Now()
    Private moLastMsgReceivedLock As New ReaderWriterLockSlim

    '===========================
    'Processing of data in/out
    '===========================

    Private mbDispatched As Boolean
    ''' <summary>
    ''' DoTransfer sets the flag back to False in its Finally block, so it is cleared even when the
    ''' pass throws.
    ''' </summary>
    Private moDispatchedLock As New ReaderWriterLockSlim

    'Messages read from socket are then processed
    Private moFromSocket As New Queue(Of CMessage)
    ''' <summary>
    ''' Entries may be Nothing. ReadFromSocket enqueues whenever data was available, even when
    ''' framing or parsing failed, and ReadMsg passes such entries through as Nothing.
    ''' </summary>
    Private moFromSocketLock As New ReaderWriterLockSlim
    ' Messages to write to socket
    Private moToSocket As New Queue(Of CFixWorkMsg)
    ''' <summary>
    ''' Holds fully framed byte buffers, not yet encrypted, that wait for WriteToSocket.
    ''' InternalDisconnect clears it, so buffers not yet written when a disconnect is processed are
    ''' discarded.
    ''' </summary>
    Private moToSocketLock As New ReaderWriterLockSlim

    '===========================
    'Message Logs
    '===========================

    ' Queue contains outgoing messages: 
    ' This queue is populated by external objects - these messages will be written to the socket.
    Friend moSendQueue As Queue(Of CMessage)
    ''' <summary>
    ''' Guards moSendQueue. AddMsgToSend sets moSendSignal after enqueuing; as an AutoResetEvent it
    ''' releases one waiting thread per Set and then resets itself.
    ''' </summary>
    Friend moSendLock As New ReaderWriterLockSlim
    Friend moSendSignal As New AutoResetEvent(False)

    ' Historical messages
    Friend moHistoricalMessages As List(Of CMessage)

    'Processed messages stores what has been processed. It is used to reject resubmits after FIX reconnection.
    '  Stores time of message as long integer
    '  Held as a SortedList, which is a sorted hashed array of KEY-VALUE Pairs
    '     These kv pairs are sorted by the keys
    Private moProcessedMessage As SortedList(Of String, CMessage)

    ''' <summary>
    ''' Chooses the extra resend tags that the public SendMsg overload adds: 43=Y for any non-new
    ''' status, 97=Y also for an application resend, and 122 (original sending time) also for a
    ''' resend request.
    ''' </summary>
    Friend Enum enuMsgStatus
        enuNew
        enuResendRequest
        enuApplicationResend
    End Enum

    ''' <summary>
    ''' Generates a fresh AES key and IV before storing anything, so GetSSLKey and EncryptData have
    ''' a key from the start. The queue and list sizes below are only initial capacities, not
    ''' limits.
    ''' </summary>
    Friend Sub New(ByVal sFIXVERSION As String, ByVal sTARGETCOMPID As String, ByVal sSENDERCOMPANYID As String, ByVal sSENDERSUBID As String, ByVal sONBEHALFOFCOMPID As String, ByVal sCANADACLIENTID As String, ByVal sConnectionID As String, ByVal sConfigName As String, ByVal nDoType As CFixServer.enuDoType, ByVal bPolicySilverlight As Boolean, ByVal bMaster As Boolean, ByVal bIncludeUserID As Boolean, ByVal nTraceLevel As Integer, ByVal oLog As CFixServer, ByVal oOATSLog As CFixServer)
        InitializeSSL()

        FIXVERSION = sFIXVERSION
        TARGETCOMPID = sTARGETCOMPID
        SENDERCOMPANYID = sSENDERCOMPANYID
        SENDERSUBID = sSENDERSUBID
        ONBEHALFOFCOMPID = sONBEHALFOFCOMPID
        CANADACLIENTID = sCANADACLIENTID
        msConnectionID = sConnectionID
        msConfigName = sConfigName
        mnDoType = nDoType
        mbPolicySilverlight = bPolicySilverlight
        mbMaster = bMaster
        mbIncludeUserID = bIncludeUserID
        mnTraceLevel = nTraceLevel

        moLog = oLog
        moOATSLog = oOATSLog
        moSendQueue = New Queue(Of CMessage)(INITIALQUEUECAPACITY)
        moHistoricalMessages = New List(Of CMessage)(1000)
        moProcessedMessage = New SortedList(Of String, CMessage)(1000)
    End Sub

    ' Public: used by outside world to add messages to the list
    Public Sub AddMsgToSend(ByVal oMsg As CMessage)
        Dim sError As String = String.Empty

        Try

            'Validate state
            If (oMsg Is Nothing) Then
                Return
            End If
            ' Accepted combinations: Account or Connection routing with a non-empty SendTo, or
            ' Server routing with any SendTo. Every other case throws; the exception reaches the
            ' Catch below, subject to its FilterNativeException filter.
            If Not ((((oMsg.SendToType = CMessage.enuSendTo.enuAccount OrElse oMsg.SendToType = CMessage.enuSendTo.enuConnection) AndAlso (oMsg.SendTo IsNot Nothing AndAlso oMsg.SendTo.Length > 0)) OrElse oMsg.SendToType = CMessage.enuSendTo.enuServer)) Then
                Throw New ArgumentException("Invalid SendTo passed in!")
            End If

            'Synchronize access to outgoing queue
            Dim bHasLock As Boolean
            ' The lock is entered only if this thread does not already hold it in write mode. A
            ' ReaderWriterLockSlim created with the default no-recursion policy throws
            ' LockRecursionException on re-entry, and bHasLock makes sure only the thread that
            ' entered the lock releases it.
            If Not moSendLock.IsWriteLockHeld() Then
                bHasLock = True
                moSendLock.EnterWriteLock()
            End If
            Try
                moSendQueue.Enqueue(oMsg)
            Finally
                If bHasLock Then
                    moSendLock.ExitWriteLock()
                End If
            End Try

            'Signal event to let handler take over writing
            moSendSignal.Set()
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sError)
            ' Logs the failure with the managed stack trace and the native details filled into
            ' sError by the filter. The exception is not rethrown, so the caller does not learn
            ' that the message was not queued.
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sError, False)
        End Try
    End Sub

    ' Friend: used by the server to retrieve a message from the stream for dispatching
    Friend Function ReadMsg() As CMessage
        ' Queue.Dequeue throws InvalidOperationException when the queue is empty, so check
        ' DataAvailable before calling. An entry that is Nothing returns early, and
        ' mdLastMsgReceived is then left unchanged.
        Dim oMsg As CMessage = Nothing

        moFromSocketLock.EnterWriteLock()
        Try
            oMsg = moFromSocket.Dequeue
            If oMsg Is Nothing Then
                Return Nothing
            End If
        Finally
            moFromSocketLock.ExitWriteLock()
        End Try

        ' Refreshes the receive timestamp only after a real message has been taken off the queue.
        moLastMsgReceivedLock.EnterWriteLock()
        Try
            mdLastMsgReceived = Date.Now
        Finally
            moLastMsgReceivedLock.ExitWriteLock()
        End Try

        Return oMsg
    End Function

    ''' <summary>
    ''' Builds the resend tags and passes them on as the custom FIX prefix. For example,
    ''' enuResendRequest with sOrigSendingTime "T" gives "43=Y&lt;SOH&gt;122=T&lt;SOH&gt;",
    ''' enuApplicationResend gives "43=Y&lt;SOH&gt;97=Y&lt;SOH&gt;", and enuNew gives an empty
    ''' string.
    ''' </summary>
    Friend Sub SendMsg(ByVal oMsg As CMessage, ByVal nStatus As enuMsgStatus, ByVal sOrigSendingTime As String)
        Dim sCustomFIX As String

        sCustomFIX = TIIf(nStatus <> enuMsgStatus.enuNew, "43=Y" & Chr(1), "") & _
            TIIf(nStatus = enuMsgStatus.enuApplicationResend, "97=Y" & Chr(1), "") & _
            TIIf(nStatus = enuMsgStatus.enuResendRequest, "122=" & sOrigSendingTime & Chr(1), "")
        SendMsg(oMsg, sCustomFIX)
    End Sub

    Friend Sub SendMsg(ByVal oMsg As CMessage)
        SendMsg(oMsg, "")
    End Sub

    ''' <summary>
    ''' Frames one message and queues it for WriteToSocket. Custom tags are added in this order: the
    ''' caller's prefix, then user id 9753, then the routing tags 9751/9752 (non-Nexa only), then
    ''' the client id 109 (Nexa orders only), then the message's own MessageCustom body.
    ''' </summary>
    Private Sub SendMsg(ByVal oMsg As CMessage, ByVal sCustomFIX As String)
        Dim abData() As Byte

        If oMsg Is Nothing Then
            Return
        End If

        'Update last msg send information
        mdLastMsgSend = Now

        ' User id tag 9753 is added only when the connection was created with bIncludeUserID and
        ' the message carries a non-empty UserID.
        If mbIncludeUserID Then
            If oMsg.UserID IsNot Nothing AndAlso oMsg.UserID.Length > 0 Then
                sCustomFIX &= "9753=" & oMsg.UserID & Chr(1)
            End If
        End If

        'messages to an account or connection id are tagged with the user destination...
        'CFE TCP does not support user destination.
        If oMsg.SendToType = CMessage.enuSendTo.enuAccount OrElse oMsg.SendToType = CMessage.enuSendTo.enuConnection Then
            ' Non-Nexa peers get the routing type as its integer enum value in 9751 and the target
            ' in 9752; Nexa connections never receive these tags.
            If Not IsNexaConnection() Then
                sCustomFIX = sCustomFIX & "9751=" & CInt(oMsg.SendToType) & Chr(1) & "9752=" & oMsg.SendTo & Chr(1)
            End If
        End If

        'Client ID for Nexa connection
        If IsNexaConnection() Then
            ' Only order, cancel and cancel/replace messages get the client id; the same three
            ' types are flagged as orderflow when queued below.
            If TypeOf oMsg Is CMessageD_OrderSingle OrElse TypeOf oMsg Is CMessageF_OrderCancel OrElse TypeOf oMsg Is CMessageG_OrderCancelReplace Then
                sCustomFIX &= "109=" & CANADACLIENTID & Chr(1)
            End If
        End If

        Dim sMessageCustom As String
        If IsNexaConnection() Then
            ' On Nexa connections, any 9751–9757 fields already present in the message body are
            ' stripped, so only tags added by this method reach the peer.
            sMessageCustom = RemoveAllCustomTags(oMsg.MessageCustom)
        Else
            sMessageCustom = oMsg.MessageCustom
        End If


        moSendSeqNumberLock.EnterWriteLock()

        Try
            'Construct message header
            oMsg.SendSeqNumber = mnSendSeqNumber
            mnSendSeqNumber += 1

            Dim sData As String
            Dim sChecksum As String
            Dim nLength As Integer

            ' Silverlight mode sends the message text unchanged, with no FIX header or checksum.
            ' ASCII encodes one byte per character, so the buffer is exactly the string length.
            If mbPolicySilverlight Then
                sData = oMsg.Message
                ReDim abData(sData.Length - 1)
                nLength = StringToBytes(sData, abData, 0)
                sChecksum = ""
            Else
                ' Header fields in fixed order: 35 type, 34 sequence, 49/50/56 identities, 52 UTC
                ' sending time to the second, 115, then the custom tags and the body. The body is
                ' appended as is, so MessageCustom must supply its own field delimiters.
                sData = "35=" & oMsg.MsgType & Chr(1) & _
                "34=" & oMsg.SendSeqNumber & Chr(1) & _
                "49=" & SENDERCOMPANYID & Chr(1) & _
                "50=" & SENDERSUBID & Chr(1) & _
                "56=" & TARGETCOMPID & Chr(1) & _
                "52=" & Format(DateAndTime.Now.ToUniversalTime, "yyyyMMdd-HH:mm:ss") & _
                Chr(1) & "115=" & ONBEHALFOFCOMPID & Chr(1) & _
                sCustomFIX & sMessageCustom

                ' Tag 9 holds the character count of everything built so far, which is the FIX
                ' body length. For example, a 120-character body gives
                ' "8=FIX.<version><SOH>9=120<SOH>" in front of it.
                sData = "8=FIX." & FIXVERSION & Chr(1) & "9=" & sData.Length & Chr(1) & sData

                ' The extra 7 bytes hold the trailer "10=nnn" plus its SOH exactly, so the array
                ' is full after both writes.
                ReDim abData(sData.Length + 7 - 1) 'Changed 32 to 7 because the checksum is not 0<=r<=31!
                nLength = StringToBytes(sData, abData, 0)
                ' The checksum covers every byte written so far, taken modulo 256 and zero-padded
                ' to three digits; a sum of 65 becomes "10=065".
                Dim nCheckSum As Integer = CalculateCheckSum(abData, nLength)
                sChecksum = "10=" & Format(nCheckSum, "000") & Chr(1)
                nLength += StringToBytes(sChecksum, abData, nLength)
            End If


            'If requested
            If mnTraceLevel = 3 Then
            End If
            If mnTraceLevel = 4 Then
            End If

            'Put message in the outgoing socket queue
            If Not mbSkipSendingMessage Then
                moToSocketLock.EnterWriteLock()
                Try
                    ' The orderflow flag is true for the same order, cancel and cancel/replace
                    ' types. WriteToSocket uses it to hold back Nexa orderflow until login.
                    moToSocket.Enqueue(New CFixWorkMsg(abData, oMsg.Account, oMsg.UserID, oMsg.LogInMainAccountFile, (TypeOf oMsg Is CMessageD_OrderSingle OrElse TypeOf oMsg Is CMessageF_OrderCancel OrElse TypeOf oMsg Is CMessageG_OrderCancelReplace), oMsg))
                Finally
                    moToSocketLock.ExitWriteLock()
                End Try

            End If
        Finally
            moSendSeqNumberLock.ExitWriteLock()
        End Try
    End Sub

    ''' <summary>
    ''' Returns the number of bytes written. ASCII encoding turns any non-ASCII character into '?',
    ''' and the call throws if abBytes lacks room from nIndex onward.
    ''' </summary>
    Private Shared Function StringToBytes(ByVal sData As String, ByVal abBytes() As Byte, ByVal nIndex As Integer) As Integer
        Return System.Text.Encoding.ASCII.GetBytes(sData, 0, sData.Length, abBytes, nIndex)
    End Function

    Private Shared Function BytesToString(ByVal abBytes() As Byte, ByVal nIndex As Integer, ByVal nLength As Integer) As String
        Return System.Text.Encoding.ASCII.GetString(abBytes, nIndex, nLength)
    End Function

    'Nexa connection uses "9751" to "9757" tags as internal tags to the Nexa DLL.
    'For security reasons, we must remove any instances of these tags when they appear in the message custom string.
    Private Function RemoveAllCustomTags(ByVal sMessage As String) As String
        ' Each tag is searched as SOH + tag + "=", so only fields preceded by an SOH delimiter
        ' match.
        Dim saAllTags() As String = New String() {"9751", "9752", "9753", "9754", "9755", "9756", "9757"}
        Dim nPosition As Integer
        Dim nEndPosition As Integer

        For nIndex As Integer = 0 To saAllTags.Length - 1
            nPosition = InStr(1, sMessage, Chr(1) & saAllTags(nIndex) & "=", CompareMethod.Binary)

            ' InStr gives the 1-based position of the SOH, which as a 0-based Remove index points
            ' at the tag's first digit. Removal therefore runs through the field's trailing SOH
            ' and keeps the leading one. Example: "A<SOH>9752=X<SOH>B" becomes "A<SOH>B". Each
            ' pass searches again from the start until the tag no longer appears.
            Do While nPosition > 0
                nEndPosition = InStr(nPosition + 1, sMessage, Chr(1), CompareMethod.Binary)
                ' With no closing SOH the field runs to the end of the string; "A<SOH>9752=X"
                ' becomes "A<SOH>".
                If nEndPosition = 0 Then nEndPosition = sMessage.Length
                sMessage = sMessage.Remove(nPosition, nEndPosition - nPosition)
                nPosition = InStr(1, sMessage, Chr(1) & saAllTags(nIndex) & "=", CompareMethod.Binary)
            Loop
        Next

        Return sMessage
    End Function

    Private Function IsNexaConnection() As Boolean
        Return (msConfigName = "NEXACONNECT")
    End Function

    ''' <summary>
    ''' Empties the history list and logs the clearing against the current remote address. The
    ''' processed-message set is left unchanged.
    ''' </summary>
    Friend Sub ClearHistoricalMessages()
        moHistoricalMessages.Clear()
        If Not moLog Is Nothing Then
            moLog.AddMsgToLog("", CMessage.FormatMessage(CMessage.enuTCPDirection.enuNotSet, Now(), "", "", RemoteIPAddress, "Clearing history queue."), False)
        End If
    End Sub
    Friend Sub ClearProcessedMessages()
        moProcessedMessage.Clear()
    End Sub

    ''' <summary>
    ''' Records the message's duplicate key with a Nothing value; only key membership is used.
    ''' Repeated keys are ignored, so adding the same message twice is harmless.
    ''' </summary>
    Friend Sub AddProcessedMsg(ByVal oMsg As CMessage)
        Dim sKey As String = oMsg.UniquePossibleDupeKey()
        If Not moProcessedMessage.ContainsKey(sKey) Then
            moProcessedMessage.Add(sKey, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' A message counts as already processed when another message with the same
    ''' UniquePossibleDupeKey was added through AddProcessedMsg since the last
    ''' ClearProcessedMessages.
    ''' </summary>
    Friend Function MsgHasBeenProcessed(ByVal oMsg As CMessage) As Boolean
        Return (moProcessedMessage.ContainsKey(oMsg.UniquePossibleDupeKey))
    End Function

    ''' <summary>
    ''' Drops the peer's RSA key and the secure flag, then generates a new AES key and IV, so each
    ''' connection attempt uses fresh key material. moSocket must already be assigned through the
    ''' Socket property. mbConnected is not set here.
    ''' </summary>
    Friend Sub Connect(ByVal sIPAddress As String, ByVal nPort As Integer)
        ResetSSL()
        InitializeSSL()

        'Reset timing information
        mdLastMsgReceived = Now

        moSocket.Connect(sIPAddress, nPort)
    End Sub

    ''' <summary>
    ''' Only requests the disconnect. The socket stays open until the next DoTransfer pass has
    ''' flushed what it can and called InternalDisconnect.
    ''' </summary>
    Friend Sub Disconnect()
        mbDoDisconnect = True
    End Sub

    ''' <summary>
    ''' Tears down in order: log, close and release the socket, clear the SSL state and the
    ''' connected and logged-in flags under the stream lock, then empty both socket queues.
    ''' moSendQueue, the history list and the processed-message set are left as they are.
    ''' </summary>
    Private Sub InternalDisconnect()
        If Not moLog Is Nothing Then
            moLog.AddMsgToLog("", CMessage.FormatMessage(CMessage.enuTCPDirection.enuNotSet, Now(), "", "", msRemoteIPAddress, "DISCONNECT"), False)
        End If

        'Clear socket information
        moSocketStreamLock.EnterWriteLock()
        Try
            If Not moSocket Is Nothing Then
                moSocket.Close()
                moSocket = Nothing
            End If

            ' Reset SSL information
            mbSecureSSL = False
            mabPublicKey = Nothing


            'Clear connection flags
            mbConnected = False
            mbLoggedIn = False
        Finally
            moSocketStreamLock.ExitWriteLock()
        End Try

        'Clear bufers
        moFromSocketLock.EnterWriteLock()
        Try
            moFromSocket.Clear()
        Finally
            moFromSocketLock.ExitWriteLock()
        End Try
        moToSocketLock.EnterWriteLock()
        Try
            moToSocket.Clear()
        Finally
            moToSocketLock.ExitWriteLock()
        End Try
    End Sub

    ''' <summary>
    ''' Reports whether a DoTransfer pass would do anything: queued outbound bytes, a pending
    ''' disconnect, or unread data on the socket. When another thread holds the stream lock,
    ''' TryEnterReadLock(0) fails at once and the method returns False without waiting.
    ''' </summary>
    Friend Function HasWork() As Boolean
        Dim bLockTaken As Boolean

        'First, check any pending work from our internal queue
        moToSocketLock.EnterReadLock()
        Try
            If moToSocket.Count > 0 Then Return True
            If mbDoDisconnect Then Return True
        Finally
            moToSocketLock.ExitReadLock()
        End Try

        'Secondly, check the socket for data
        bLockTaken = moSocketStreamLock.TryEnterReadLock(0)
        If Not bLockTaken Then Return False

        Try
            ' A socket that throws while checking availability is treated as having no work; the
            ' Finally block still releases the read lock.
            If Not moSocket Is Nothing AndAlso moSocket.DataAvailable() Then Return True
        Catch ex As Exception
            Return False

        Finally
            moSocketStreamLock.ExitReadLock()
        End Try

        Return False
    End Function

    Friend Property Dispatched() As Boolean
        Get
            moDispatchedLock.EnterReadLock()
            Try
                Return mbDispatched
            Finally
                moDispatchedLock.ExitReadLock()
            End Try
        End Get
        Set(ByVal Value As Boolean)
            moDispatchedLock.EnterWriteLock()
            Try
                mbDispatched = Value
            Finally
                moDispatchedLock.ExitWriteLock()
            End Try
        End Set
    End Property

    ''' <summary>
    ''' One worker pass; oState is not used. Writing comes first so queued outbound data leaves
    ''' before new input is read. When a disconnect was requested, a second write and read pass runs
    ''' before teardown so final messages still go out and arriving ones are still queued.
    ''' </summary>
    Friend Sub DoTransfer(ByVal oState As Object)
        Try
            'Each time our thread is used, we try to do as much as we can with it:

            'We should first start by writing to the socket, because we want to move data as close to the server as possible
            WriteToSocket()

            'Secondly, write new data to our buffer which will be processed by the higher dispatch thread
            ReadFromSocket()

            If mbDoDisconnect Then
                mbDoDisconnect = False

                'Write any final messages to the socket
                WriteToSocket()

                'Process any pending messages
                ReadFromSocket()

                'Disconnect
                InternalDisconnect()
            End If

        Catch ex As Exception
            If Not moLog Is Nothing Then
                moLog.AddMsgToLog(ex, "", msConfigName, True, False)
            End If
        Finally
            ' Cleared in Finally so that a pass that threw still lets the connection be scheduled
            ' again.
            Dispatched = False
        End Try
    End Sub

    ' Writes any data in the output queue to the socket if the socket is open
    Private Sub WriteToSocket()
        Dim oData As CFixWorkMsg
        Dim bIsOrderflowMsg As Boolean = True

Resend:

        If moSocket Is Nothing Then Return
        If Not mbConnected Then Return

        oData = Nothing
        moToSocketLock.EnterWriteLock()
        Try
            If moToSocket.Count > 0 Then
                oData = moToSocket.Dequeue
            End If
        Finally
            moToSocketLock.ExitWriteLock()
        End Try

        If oData Is Nothing Then Return

        Dim sLog As String

        'First, handle write ordering

        If IsNexaConnection() AndAlso oData.IsOrderFlow AndAlso Not mbLoggedIn Then
            'We are dealing with orderflow and are writing one message at a time while guaranteeing write ordering.
            'We need a logon response message before we are allowed to write any orderflow, so drop this msg here.
            bIsOrderflowMsg = False

        Else
            bIsOrderflowMsg = True

            Dim abData() As Byte

            'If the connection is SSL, encrypt
            If SecureSSL Then
                ' Each message is encrypted separately, with a new IV generated inside
                ' EncryptData.
                abData = EncryptData(oData.DataBytes)
            Else
                abData = oData.DataBytes
            End If

            Dim nNumBytes As Integer = abData.Length
            Dim nIndex As Integer = 0

            ' Writes in chunks of at most 8192 bytes; a 20000-byte buffer goes out as 8192, 8192
            ' and 3616. A write failure sets mbConnected to False, which ends the loop after the
            ' indexes advance.
            Do
                moSocketStreamLock.EnterWriteLock()
                Try
                    moSocket.Write(abData, nIndex, TIIf(nNumBytes > 8192, 8192, nNumBytes))
                Catch ex As Exception
                    If Not moLog Is Nothing Then
                        ' The last flag differs only for multi-client listener connections, so
                        ' their socket failures are logged differently from those of other
                        ' connection types.
                        moLog.AddMsgToLog(ex, "", msConfigName, Not (mnDoType = CFixServer.enuDoType.enuTCPListenMulti), False)
                    End If
                    mbConnected = False

                    'Sleep to prevent 100% CPU usage on this failed connection
                    If (mnDoType = CFixServer.enuDoType.enuTCPConnect) Then
                        Thread.Sleep(SOCKETEXCEPTIONSLEEPAMOUNT)
                    End If
                Finally
                    moSocketStreamLock.ExitWriteLock()
                End Try
                nIndex += TIIf(nNumBytes > 8192, 8192, nNumBytes)
                nNumBytes -= TIIf(nNumBytes > 8192, 8192, nNumBytes)
            Loop Until Not mbConnected OrElse nNumBytes <= 0
        End If

        'Log that data
        If Not moLog Is Nothing Then
            'Get string version of datd
            sLog = BytesToString(oData.DataBytes, 0, oData.DataBytes.Length)

            'Log the message
            If Not mbConnected Then
                moLog.AddMsgToLog(oData.Account, CMessage.FormatMessage(CMessage.enuTCPDirection.enuSENDFAILED, Date.Now(), oData.UserID, oData.Account, msRemoteIPAddress, "(NotConnected) " & sLog), oData.LogInMainAccountFile)

            ElseIf Not bIsOrderflowMsg Then
                moLog.AddMsgToLog(oData.Account, CMessage.FormatMessage(CMessage.enuTCPDirection.enuSENDFAILED, Date.Now(), oData.UserID, oData.Account, msRemoteIPAddress, "(OrderflowDisallowedPriorToLogon) " & sLog), oData.LogInMainAccountFile)

            Else
                If moOATSLog IsNot Nothing AndAlso oData.Msg.LogForOATS Then
                    moOATSLog.AddMsgToLog(oData.Account, CMessage.FormatMessage(CMessage.enuTCPDirection.enuSEND, Date.Now(), oData.UserID, oData.Account, msRemoteIPAddress, sLog), False)
                End If
                moLog.AddMsgToLog(oData.Account, CMessage.FormatMessage(CMessage.enuTCPDirection.enuSEND, Date.Now(), oData.UserID, oData.Account, msRemoteIPAddress, sLog), oData.LogInMainAccountFile)

            End If
        End If


        ' Continues with the next queued buffer only while the connection and socket are still up.
        If mbConnected AndAlso Not oData Is Nothing AndAlso Not moSocket Is Nothing AndAlso moSocket.Connected Then
            GoTo Resend
        End If
    End Sub


    ' Reads data from the socket and places it into a message to be dispatched
    Private Sub ReadFromSocket()
        Dim nReadLength As Integer
        Dim abData() As Byte
        Dim nMsgLength As Integer
        Dim sMessageType As String = ""
        Dim bDataAvailable As Boolean
        Dim nSumI As Integer
        Dim oMsg As CMessage
        Dim nIgnoreBytes As Integer
        Dim sMsgHeader As String
        Dim dTCPTime As Date
        Dim dTimeoutTimestamp As Date
        Dim nTotalBytes As Integer
        Dim nBytesToRead As Integer
        Dim nHeaderLength As Integer
        Dim nTotalBytesInMsg As Integer
        Dim nChunkLength As Integer
        Dim sString As String

Retry:

        If moSocket Is Nothing Then Return
        If Not moSocket.Connected Then Return
        If Not mbConnected Then Return

        'Check whether data from socket is available
        oMsg = Nothing
        ' Availability is checked under the read lock only; the write lock is taken for the actual
        ' read.
        moSocketStreamLock.EnterReadLock()
        Try
            bDataAvailable = moSocket.DataAvailable()
        Catch ex As Exception
            bDataAvailable = False
        Finally
            moSocketStreamLock.ExitReadLock()
        End Try

        If bDataAvailable Then
            moSocketStreamLock.EnterWriteLock()
            Try
                'Set basic information
                nReadLength = 0
                nTotalBytes = 0

                ' DetermineMsgLength needs more than three SOH-separated parts, so the first 28
                ' bytes must hold the 8, 9 and 35 fields and at least three delimiters.
                If mbPolicySilverlight Then
                    nHeaderLength = 22 '<policy-file-request/>\0
                Else
                    nHeaderLength = 28
                End If

                ' The array gets nHeaderLength + 1 elements. The body loop below resizes it to
                ' exactly the bytes read whenever a chunk would not fit, so abData.Length later
                ' equals the full message length.
                ReDim abData(nHeaderLength)

                'Read initial msg header
                dTimeoutTimestamp = Now
                ' Keeps reading until the header is complete. The 60-second limit counts from the
                ' last time bytes arrived, so a slow but active peer is not cut off. When a read
                ' returns nothing and nothing is pending, the loop sleeps 50 ms instead of
                ' spinning.
                Do
                    nReadLength = moSocket.Read(abData, nTotalBytes, nHeaderLength - nTotalBytes)
                    nTotalBytes += nReadLength
                    If nReadLength = 0 AndAlso nTotalBytes < nHeaderLength Then
                        If Not moSocket.DataAvailable Then
                            System.Threading.Thread.Sleep(50)
                        End If
                    End If
                    If nReadLength > 0 Then
                        dTimeoutTimestamp = Now
                    End If
                Loop While nTotalBytes < nHeaderLength AndAlso dTimeoutTimestamp.AddSeconds(60) > Now

                nBytesToRead = nTotalBytes

                'Check for silverlight policy request. Update bytes to read to be correct.
                If abData(2) = AscW("S"c) AndAlso _
                    abData(3) = AscW("S"c) AndAlso _
                    abData(4) = AscW("L"c) AndAlso _
                    abData(0) = AscW("8"c) AndAlso _
                    abData(1) = AscW("="c) Then

                    ' The upper bound leaves room for the three bytes read after each SOH.
                    For nIndex As Integer = 0 To nTotalBytes - 3
                        If abData(nIndex) = &H1 Then
                            If abData(nIndex + 1) = AscW("5"c) AndAlso _
                                abData(nIndex + 2) = AscW("8"c) AndAlso _
                                abData(nIndex + 3) = AscW("="c) Then
                                nBytesToRead = nIndex + 4
                                Exit For
                            End If
                        End If
                    Next
                End If

                'Create string based on what data was read.
                sString = BytesToString(abData, 0, nBytesToRead)

                ' A Silverlight request is wrapped whole as a logon message for this connection
                ' and queued directly. It skips length, header and checksum checks and is not
                ' logged here.
                If mbPolicySilverlight Then
                    'Silverlight does not have a basic header, so no bytes to ignore
                    oMsg = New CMessageA_Logon(CMessage.enuSendTo.enuConnection, ConnectionID, False, 0, sString)
                    oMsg.TCPTime = dTCPTime
                Else
                    'Get message length information

                    'Get message length
                    DetermineMsgLength(sString, nMsgLength, sMessageType, nIgnoreBytes)

                    'Get full length of bytes to read
                    nTotalBytesInMsg = (nMsgLength - (nTotalBytes - nIgnoreBytes)) + 7


                    ' A negative count means the declared body length is shorter than what the
                    ' header prefix already holds.
                    If nTotalBytesInMsg < 0 Then
                        Throw New Exception("Invalid data read: MsgLength: " & nMsgLength)
                    End If

                    'Read the full body of the message from the stream into the byte array,
                    're-dimensioning the array as the data arrives
                    dTimeoutTimestamp = Now
                    ' Reads the remainder in chunks of at most 8192 bytes, growing the array to
                    ' fit each chunk. It uses the same 50 ms back-off and the same 60-second limit
                    ' since the last progress as the header loop.
                    Do
                        nChunkLength = Math.Min(8192, nTotalBytesInMsg)
                        If nTotalBytes + nChunkLength > abData.Length Then
                            ReDim Preserve abData(nTotalBytes + nChunkLength - 1)
                        End If
                        nReadLength = moSocket.Read(abData, nTotalBytes, nChunkLength)
                        nTotalBytes += nReadLength
                        nTotalBytesInMsg -= nReadLength
                        If nReadLength = 0 AndAlso nTotalBytesInMsg > 0 Then
                            If Not moSocket.DataAvailable() Then
                                System.Threading.Thread.Sleep(50)
                            End If
                        End If
                        If nReadLength > 0 Then
                            dTimeoutTimestamp = Now
                        End If
                    Loop While nTotalBytesInMsg > 0 AndAlso dTimeoutTimestamp.AddSeconds(60) > Now

                    'Store TCP time for response time statistics
                    dTCPTime = Now

                    'Decrypt?
                    If sString.StartsWith("8=SSL") Then
                        ' DecryptData returns only the plaintext FIX message. The length and type
                        ' are then worked out again from its first bytes, so the header and
                        ' checksum checks below run on the decrypted message.
                        abData = DecryptData(abData)

                        'Reset basic header information
                        sString = BytesToString(abData, 0, nHeaderLength)

                        'Reset message length info based on decrypted data
                        DetermineMsgLength(sString, nMsgLength, sMessageType, nIgnoreBytes)
                    End If

                    'Make sure that the message we built is correct

                    'Rebuild complete string
                    sString = BytesToString(abData, 0, abData.Length) 'use abData.Length instad of nTotalBytes so encrypted messages work

                    If mnTraceLevel = 4 Then
                        If sString.Length > 0 AndAlso sString.Length < 2500 Then
                        End If
                        If sString.Length >= 2500 Then
                        End If
                    End If

                    ' The message must start with exactly this prefix, built from the configured
                    ' version and the parsed length and type. Any difference, including a message
                    ' shorter than the prefix, ends in the Catch below.
                    sMsgHeader = "8=FIX." & FIXVERSION & Chr(1) & "9=" & nMsgLength & Chr(1) & "35=" & sMessageType & Chr(1)
                    If StrComp(sString.Substring(0, sMsgHeader.Length), sMsgHeader, CompareMethod.Binary) <> 0 Then
                        Throw New Exception("Invalid Data Received; header incorrect: " & sString)
                    End If

                    'Check checksum
                    nSumI = CalculateCheckSum(abData, abData.Length - 7)
                    If Not sString.EndsWith(Chr(1) & "10=" & Format(nSumI, "000") & Chr(1)) Then
                        Throw New Exception("Invalid Data Received; checksum incorrect: " & sString)
                    End If

                    ' A parse failure is only logged. oMsg stays Nothing and is still enqueued
                    ' below.
                    Try
                        oMsg = CMessage.GetMsgObj(sMessageType, sString, True)
                    Catch ex As Exception
                        If Not moLog Is Nothing Then
                            moLog.AddMsgToLog(ex, sString, msConfigName, True, False)
                        End If
                    End Try

                    'Add message to queue to dispatch
                    If Not oMsg Is Nothing Then
                        oMsg.TCPTime = dTCPTime

                        ' On a multi-client listener, the user id comes from this connection and
                        ' replies are routed back to its connection id. Otherwise the user id is
                        ' taken from the message itself.
                        If mnDoType = CFixServer.enuDoType.enuTCPListenMulti Then
                            oMsg.UserID = msGXTraderUserID
                            oMsg.SetSendTo(CMessage.enuSendTo.enuConnection, msConnectionID)
                        Else
                            oMsg.UserID = oMsg.GXTraderUserID
                        End If

                        'Log incoming message
                        If Not moLog Is Nothing Then
                            moLog.AddMsgToLog(oMsg.Account, CMessage.FormatMessage(CMessage.enuTCPDirection.enuRCVD, oMsg.TCPTime, oMsg.UserID, oMsg.Account, msRemoteIPAddress, oMsg.Message), oMsg.LogInMainAccountFile, TypeOf oMsg Is CMessageA_Logon, oMsg.GXTraderUserID)
                        End If

                        If moOATSLog IsNot Nothing AndAlso oMsg.LogForOATS Then
                            moOATSLog.AddMsgToLog(oMsg.Account, CMessage.FormatMessage(CMessage.enuTCPDirection.enuRCVD, oMsg.TCPTime, oMsg.UserID, oMsg.Account, msRemoteIPAddress, oMsg.Message), False)
                        End If

                        If mnTraceLevel = 3 Then
                        End If

                    End If

                End If

            Catch ex As Exception
                If Not moLog Is Nothing Then
                    moLog.AddMsgToLog(ex, "", msConfigName, Not (mnDoType = CFixServer.enuDoType.enuTCPListenMulti), False)
                End If
                mbConnected = False

                'Sleep to prevent 100% CPU usage on this failed connection
                If (mnDoType = CFixServer.enuDoType.enuTCPConnect) Then
                    Thread.Sleep(SOCKETEXCEPTIONSLEEPAMOUNT)
                End If

            Finally
                moSocketStreamLock.ExitWriteLock()
            End Try

            'Insert message in the from socket queue
            moFromSocketLock.EnterWriteLock()
            Try
                moFromSocket.Enqueue(oMsg)
            Finally
                moFromSocketLock.ExitWriteLock()
            End Try
        End If

        'Macro way of resubmitting
        If mbConnected AndAlso bDataAvailable AndAlso Not moSocket Is Nothing AndAlso moSocket.Connected Then
            GoTo Retry
        End If
    End Sub

    ''' <summary>
    ''' Parses the SOH-split header prefix. Part 1 must be "9=" followed by a non-negative integer,
    ''' and part 2 must be "35=" followed by the type; part 0 is not checked. nNumBytesIgnore is the
    ''' length of the first two fields plus their delimiters, which is where FIX body-length
    ''' counting begins.
    ''' </summary>
    Private Sub DetermineMsgLength(ByVal sData As String, ByRef nMsgLength As Integer, ByRef sMessageType As String, ByRef nNumBytesIgnore As Integer)
        Dim sParts() As String
        Dim sSubParts() As String

        nMsgLength = 0
        sMessageType = ""
        nNumBytesIgnore = 0

        'Split into parts
        sParts = sData.Split(Chr(1))

        If sParts.Length > 3 Then
            'Check message length
            sSubParts = sParts(1).Split("="c)
            If sSubParts.Length = 2 AndAlso sSubParts(0) = "9" AndAlso Integer.TryParse(sSubParts(1), nMsgLength) AndAlso nMsgLength >= 0 Then
                'This is good
            Else
                Throw New Exception("Invalid data read: MsgLength: " & sParts(1))
            End If

            'Check Message Type
            sSubParts = sParts(2).Split("="c)
            If sSubParts.Length = 2 AndAlso sSubParts(0) = "35" Then
                sMessageType = sSubParts(1)
            Else
                Throw New Exception("Invalid data read: MsgType: " & sParts(2))
            End If

            ' Example: "8=FIX.4.2" and "9=65" give 9 + 1 + 4 + 1 = 15 bytes that do not count
            ' toward the body length.
            nNumBytesIgnore = sParts(0).Length + 1 + sParts(1).Length + 1
        Else
            Throw New Exception("Invalid data read: header: " & sData)
        End If

    End Sub

    ''' <summary>
    ''' Adds the first nNumBytes bytes and takes the sum modulo 256, which gives the standard FIX
    ''' checksum. For example, bytes 65, 66 and 1 give 132.
    ''' </summary>
    Private Function CalculateCheckSum(ByVal abData() As Byte, ByVal nNumBytes As Integer) As Integer
        Dim nSumI As Integer = 0
        Dim nSumR As Integer

        For nIndex As Integer = nSumI To nNumBytes - 1
            nSumR += abData(nIndex)
        Next

        nSumR = nSumR Mod 256

        Return nSumR
    End Function

#Region "SSL Functions and Attributes"
    Private msEncryptionMethod As String = "RSA"
    ''' <summary>
    ''' RSA public key of the peer as a CSP blob, imported by GetSSLKey. ResetSSL and
    ''' InternalDisconnect clear it.
    ''' </summary>
    Private mabPublicKey() As Byte
    Private Const mnAESKEYSIZE As Integer = 256
    ''' <summary>
    ''' The single AES instance per connection attempt; its key is replaced only by InitializeSSL.
    ''' EncryptData generates a new IV for each outgoing message and DecryptData loads the IV
    ''' carried in tag 58, so the current IV is always the one of the last message handled.
    ''' </summary>
    Private moAES As AesManaged

    Friend Property RSAEncryptionMethod() As String
        Get
            Return msEncryptionMethod
        End Get
        Set(ByVal value As String)
            msEncryptionMethod = value
        End Set
    End Property
    Friend Property RSAPublicKey() As Byte()
        Get
            Return mabPublicKey
        End Get
        Set(ByVal value As Byte())
            mabPublicKey = value
        End Set
    End Property

    ''' <summary>
    ''' Creates a 256-bit AES key with a random IV. Connect calls this again after ResetSSL, so a
    ''' reconnect never reuses the earlier key.
    ''' </summary>
    Private Sub InitializeSSL()
        moAES = New AesManaged
        moAES.KeySize = mnAESKEYSIZE
        moAES.GenerateKey()
        moAES.GenerateIV()
    End Sub

    ''' <summary>
    ''' Clears only the peer key and the secure flag; the AES key stays until InitializeSSL runs.
    ''' </summary>
    Friend Sub ResetSSL()
        mabPublicKey = Nothing
        mbSecureSSL = False
    End Sub

    ''' <summary>
    ''' When True, WriteToSocket encrypts every outgoing buffer. Incoming decryption does not depend
    ''' on this flag; it is chosen by the "8=SSL" header.
    ''' </summary>
    Friend Property SecureSSL() As Boolean
        Get
            Return mbSecureSSL
        End Get
        Set(ByVal value As Boolean)
            mbSecureSSL = value
        End Set
    End Property
    Private mbSecureSSL As Boolean

    ''' <summary>
    ''' Imports the peer's RSA public key blob, encrypts this connection's AES key with OAEP padding
    ''' (the True argument), and returns it as "AES256:" plus Base64. RSAPublicKey must be set
    ''' first, or the import fails.
    ''' </summary>
    Friend Function GetSSLKey() As String
        Dim RSAProvider As System.Security.Cryptography.RSACryptoServiceProvider = New System.Security.Cryptography.RSACryptoServiceProvider
        Dim abEncryptedAESKey As Byte()

        RSAProvider.ImportCspBlob(mabPublicKey)
        abEncryptedAESKey = RSAProvider.Encrypt(Me.moAES.Key, True)
        Return "AES" & mnAESKEYSIZE & ":" & Convert.ToBase64String(abEncryptedAESKey)
    End Function

    ''' <summary>
    ''' Output layout: "8=SSL256&lt;SOH&gt;9=n&lt;SOH&gt;35=C&lt;SOH&gt;58=&lt;Base64
    ''' IV&gt;&lt;SOH&gt;9757=", then the ciphertext, then "&lt;SOH&gt;10=000&lt;SOH&gt;". The 9
    ''' value is the ciphertext length plus the "35=C…9757=" part plus 1 for the SOH before 10; for
    ''' a 40-character part and 128 ciphertext bytes that is 169.
    ''' </summary>
    Private Function EncryptData(ByVal abData() As Byte) As Byte()
        moAES.GenerateIV()
        Dim abEncryptedData() As Byte
        Dim sHeader As String
        Dim sChecksum As String

        Using oMsMessage As New System.IO.MemoryStream

            'Encrypt FIX message into temp stream
            Using oCSEncrypt As New CryptoStream(oMsMessage, Me.moAES.CreateEncryptor, CryptoStreamMode.Write)
                oCSEncrypt.Write(abData, 0, abData.Length)
                oCSEncrypt.FlushFinalBlock()

                'Add ending tags.
                'Tag 9757=Data is unencrypted from this point on in the message. The data indicaated by tag 95 is not encrypted.
                'Tag 95=Length of tag 96
                'Tag 96=Encrypted data. This field is encrypted such that the entire FIX message preceding this field is inputted as if it were a stream of encryption. (base64 encoded)
                sHeader = "35=C" & Chr(1) & "58=" & Convert.ToBase64String(moAES.IV) & Chr(1) & "9757="
                ' The outer trailer always carries 000; ReadFromSocket checks the checksum only on
                ' the decrypted message.
                sHeader = "8=SSL" & mnAESKEYSIZE & Chr(1) & "9=" & oMsMessage.Length + sHeader.Length + 1 & Chr(1) & sHeader
                sChecksum = Chr(1) & "10=000" & Chr(1)

                'Write final message
                Using oEncryptedFinalStream As New System.IO.MemoryStream
                    ' The header is pure ASCII, so its character count equals its UTF-8 byte
                    ' count.
                    oEncryptedFinalStream.Write(System.Text.Encoding.UTF8.GetBytes(sHeader), 0, sHeader.Length)
                    oEncryptedFinalStream.Write(oMsMessage.ToArray, 0, CInt(oMsMessage.Length))
                    oEncryptedFinalStream.Write(System.Text.Encoding.UTF8.GetBytes(sChecksum), 0, sChecksum.Length)
                    abEncryptedData = oEncryptedFinalStream.ToArray
                End Using
            End Using
        End Using

        Return abEncryptedData
    End Function

    ''' <summary>
    ''' Finds the Base64 IV after "&lt;SOH&gt;58=" and the ciphertext start after
    ''' "&lt;SOH&gt;9757=", both of which must fall within the first 65 bytes. It then decrypts with
    ''' this connection's own AES key. On a caught error it logs and returns Nothing.
    ''' </summary>
    Public Function DecryptData(ByVal abDataToDecrypt() As Byte) As Byte()
        Dim sError As String = String.Empty
        Try
            Dim abDecryptedData() As Byte
            Dim nIndex As Integer
            Dim nIndex2 As Integer
            Dim sFirstPartOfFixMsg As String
            Dim sBase64String As String

            'Extract first IV.
            sFirstPartOfFixMsg = BytesToString(abDataToDecrypt, 0, 65)
            nIndex = InStr(sFirstPartOfFixMsg, Chr(1) & "58=", CompareMethod.Binary)
            ' InStr is 1-based, so adding 3 to the SOH position gives, as a 0-based index, the
            ' first IV character. The substring length nIndex2 - nIndex - 1 then covers the IV up
            ' to the next SOH.
            nIndex = nIndex + 3
            nIndex2 = InStr(nIndex, sFirstPartOfFixMsg, Chr(1), CompareMethod.Binary)
            sBase64String = sFirstPartOfFixMsg.Substring(nIndex, nIndex2 - nIndex - 1)

            moAES.IV = Convert.FromBase64String(sBase64String)
            nIndex = InStr(nIndex2, sFirstPartOfFixMsg, Chr(1) & "9757=", CompareMethod.Binary)
            ' By the same 1-based to 0-based shift, adding 5 to the marker's position gives the
            ' index of the first ciphertext byte.
            nIndex = nIndex + 5

            'Setup decryption stream
            Using oMsDecrypted = New System.IO.MemoryStream
                Using oCsDecrypt As New CryptoStream(oMsDecrypted, Me.moAES.CreateDecryptor, CryptoStreamMode.Write)
                    ' The ciphertext length is Length - nIndex - 8, which excludes the 8-byte
                    ' "<SOH>10=000<SOH>" trailer.
                    oCsDecrypt.Write(abDataToDecrypt, nIndex, abDataToDecrypt.Length - 9 - nIndex + 1)
                    oCsDecrypt.FlushFinalBlock()

                    'Return final unencrypted fix message
                    abDecryptedData = oMsDecrypted.ToArray
                    Return abDecryptedData
                End Using
            End Using

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sError)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sError, False)
        End Try

    End Function

#End Region

#Region "Property Accessors"

    Public ReadOnly Property ConnectionID() As String
        Get
            Dim sError As String = String.Empty

            Try
                Return msConnectionID
            Catch ex As Exception When FilterNativeException(IntPtr.Zero, sError)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sError, False)
            End Try
        End Get
    End Property


    ''' <summary>
    ''' Setting the socket also stores the remote address once. RemoteIPAddress keeps that value
    ''' until the socket is assigned again.
    ''' </summary>
    Public Property Socket() As CFixSocket
        Get
            Dim sError As String = String.Empty

            Try
                Return moSocket
            Catch ex As Exception When FilterNativeException(IntPtr.Zero, sError)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sError, False)
            End Try
        End Get
        Set(ByVal Value As CFixSocket)
            moSocket = Value
            msRemoteIPAddress = GetRemoteIPAddress()
        End Set
    End Property

    ''' <summary>
    ''' Reports whether the dispatch queue has entries, not whether the socket has bytes; entries
    ''' that are Nothing count too.
    ''' </summary>
    Public ReadOnly Property DataAvailable() As Boolean
        Get
            Dim sError As String = String.Empty

            Try
                moFromSocketLock.EnterReadLock()
                Try
                    Return moFromSocket.Count > 0
                Finally
                    moFromSocketLock.ExitReadLock()
                End Try
            Catch ex As Exception When FilterNativeException(IntPtr.Zero, sError)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sError, False)
            End Try
        End Get
    End Property


    Public ReadOnly Property RemoteIPAddress() As String
        Get
            Dim sError As String = String.Empty

            Try
                Return msRemoteIPAddress
            Catch ex As Exception When FilterNativeException(IntPtr.Zero, sError)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sError, False)
            End Try
        End Get
    End Property

    Private Function GetRemoteIPAddress() As String
        'Exceptions thrown if transport endpoint is not connected
        If Not moSocket Is Nothing Then
            Return moSocket.RemoteIPAddress()
        End If

        Return ""
    End Function

    ''' <summary>
    ''' Connect does not set this flag. WriteToSocket and ReadFromSocket do nothing while it is
    ''' False, and they clear it after a socket failure.
    ''' </summary>
    Public Property Connected() As Boolean
        Get
            Dim sError As String = String.Empty

            Try
                Return mbConnected
            Catch ex As Exception When FilterNativeException(IntPtr.Zero, sError)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sError, False)
            End Try
        End Get
        Set(ByVal Value As Boolean)
            mbConnected = Value
        End Set
    End Property


    ''' <summary>
    ''' On Nexa connections, orderflow written while this is False is dropped rather than sent.
    ''' </summary>
    Public Property LoggedIn() As Boolean
        Get
            Dim sError As String = String.Empty

            Try
                Return mbLoggedIn
            Catch ex As Exception When FilterNativeException(IntPtr.Zero, sError)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sError, False)
            End Try
        End Get
        Set(ByVal Value As Boolean)
            mbLoggedIn = Value
        End Set
    End Property

    ''' <summary>
    ''' Only stored here; ReadFromSocket does not advance it.
    ''' </summary>
    Public Property ReadSeqNumber() As Integer
        Get
            Dim sError As String = String.Empty

            Try
                Return mnReadSeqNumber
            Catch ex As Exception When FilterNativeException(IntPtr.Zero, sError)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sError, False)
            End Try
        End Get
        Set(ByVal Value As Integer)
            mnReadSeqNumber = Value
        End Set
    End Property

    Public Property SendSeqNumber() As Integer
        Get
            Dim sError As String = String.Empty

            Try
                'The sequence read/write lock is taken every time a message is sent.
                moSendSeqNumberLock.EnterReadLock()
                Try
                    Return mnSendSeqNumber
                Finally
                    moSendSeqNumberLock.ExitReadLock()
                End Try

            Catch ex As Exception When FilterNativeException(IntPtr.Zero, sError)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sError, False)
            End Try
        End Get
        Set(ByVal Value As Integer)
            moSendSeqNumberLock.EnterWriteLock()
            Try
                mnSendSeqNumber = Value
            Finally
                moSendSeqNumberLock.ExitWriteLock()
            End Try
        End Set
    End Property

    ''' <summary>
    ''' SendMsg sets this before framing, so it records when a message was queued, even when
    ''' SkipSendingMessage keeps it off the wire.
    ''' </summary>
    Public ReadOnly Property LastMsgSend() As Date
        Get
            Dim sError As String = String.Empty

            Try
                Return mdLastMsgSend
            Catch ex As Exception When FilterNativeException(IntPtr.Zero, sError)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sError, False)
            End Try
        End Get
    End Property


    Public ReadOnly Property LastMsgReceived() As Date
        Get
            Dim sError As String = String.Empty

            Try
                Try
                    moLastMsgReceivedLock.EnterReadLock()
                    Return mdLastMsgReceived
                Finally
                    moLastMsgReceivedLock.ExitReadLock()
                End Try
            Catch ex As Exception When FilterNativeException(IntPtr.Zero, sError)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sError, False)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Only multi-client listener connections use this value, stamping it as the UserID of every
    ''' incoming message.
    ''' </summary>
    Public Property GXTraderUserID() As String
        Get
            Dim sError As String = String.Empty

            Try
                Return msGXTraderUserID
            Catch ex As Exception When FilterNativeException(IntPtr.Zero, sError)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sError, False)
            End Try
        End Get
        Set(ByVal Value As String)
            msGXTraderUserID = Value
        End Set
    End Property

    ''' <summary>
    ''' While True, SendMsg still numbers messages but does not queue them for the socket.
    ''' </summary>
    Public Property SkipSendingMessage() As Boolean
        Get
            Dim sError As String = String.Empty

            Try
                Return mbSkipSendingMessage
            Catch ex As Exception When FilterNativeException(IntPtr.Zero, sError)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sError, False)
            End Try
        End Get
        Set(ByVal Value As Boolean)
            mbSkipSendingMessage = Value
        End Set
    End Property

#End Region
End Class
