Imports System.Threading
Imports System.Net
Imports System.Net.Sockets
Imports System.Runtime.InteropServices
Imports VTBase80.modOTLib
Imports VTBase80.modOTError
Imports VTUtility80.modUtilityMain

Partial Public Class CFixServer
    ''' <summary>
    ''' This is only the starting capacity; the queues grow past it as needed.
    ''' </summary>
    Private Const INITIALQUEUECAPACITY As Integer = 1000

    Private ROOTLOGPATH As String
    Private ROOTPATH As String
    Private ACCOUNTBACKUP_ROOTPATH As String
    Private FIXIP As String
    Private manFIXPORT As Integer()
    Private Const SILVERLIGHTPOLICYPORT As Integer = 943
    Private Const SILVERLIGHTPOLICYREQUEST As String = "<policy-file-request/>"

    Private ReadOnly mnDOTYPE As enuDoType
    Private ReadOnly msServerPassword As String
    Private ReadOnly HEARTBEATINTERVAL As Integer
    Private ReadOnly FIXVERSION As String
    Private ReadOnly TARGETCOMPID As String
    Private ReadOnly SENDERCOMPANYID As String
    Private ReadOnly SENDERSUBID As String
    Private ReadOnly ONBEHALFOFCOMPID As String
    Private ReadOnly CANADACLIENTID As String
    Private ReadOnly PASSWORD As String
    Private ReadOnly msDSN As String
    Private ReadOnly mbMaster As Boolean
    Private ReadOnly mbDEMO As Boolean
    Private ReadOnly masOFFICECODES As String()

    Private ReadOnly mbIncludeUserID As Boolean

    Private ReadOnly msRTDataUserName As String
    Private ReadOnly msRTDataPassword As String
    Private ReadOnly msConfigName As String
    Private ReadOnly mnTRADERCHECKINTERVAL As Integer
    Private ReadOnly mnMARGINCHECKINTERVAL As Integer
    Private ReadOnly mnRTCHECKINTERVAL As Integer
    Private ReadOnly mnHUNGORDERCHECKINTERVAL As Integer
    Private ReadOnly mnHUNGORDERCHECKDETECTION As Integer
    Private ReadOnly mnGATEWAYINTERVAL As Integer
    Private ReadOnly NEXARESETHOUR_START As Integer
    Private ReadOnly NEXARESETMINUTE_START As Integer
    Private ReadOnly NEXARESETHOUR_END As Integer
    Private ReadOnly NEXARESETMINUTE_END As Integer
    Private ReadOnly mnSocketReceiveTimeout As Integer
    Private ReadOnly mnSocketSendTimeout As Integer
    Private msWelcomeMessage As String
    Private moOATSCutOff As TimeSpan
    Private mbOATSUploadEnabled As Boolean

    Private msGatewayResponsePath As String

    Private mdStarted As DateTime

    Private moGatewayLock As ReaderWriterLockSlim
    Private mbGatewayResponse_Available As Boolean
    Private msGatewayResponse_IPAddress As String
    Private mnGatewayResponse_Port As Integer
    Private msGatewayResponse_Msg As String

    Private mnTraceLevel As Integer
    Private moThread As Thread
    Private moThreadTransfer As Thread
    Private moThreadListen As Thread
    Private moThreadCleanup As Thread
    Private mbAllowConnect As Boolean
    Private mbExit As Boolean
    Private msUserID As String
    Private msPassword As String
    Private mbRepLogin As Boolean

    Private msSilverLightPolicy As String
    Private mnLastConnectionID As Integer
    Private moLockConnections As ReaderWriterLockSlim
    Private mcolConnections As SortedList(Of String, CFixConnection)
    Private moLog As CFixServer
    Private moOATSLog As CFixServer

    Private moRcvdQueue As Queue(Of CMessage)
    Private moRcvdLock As ReaderWriterLockSlim
    Private moRcvdSignal As AutoResetEvent
    Private moTransferQueue As Queue(Of CMessage)
    Private moTransferLock As ReaderWriterLockSlim
    Private moTransferSignal As AutoResetEvent
    Private moLogQueue As Queue(Of CFixLogMessage)
    Private moLogLock As ReaderWriterLockSlim
    Private moLogSignal As AutoResetEvent
    Private moFileLogQueue As Queue(Of CFixLogMessage)
    Private msLogDir As String
    Private mnLogType As enuLogType
    Private mbFileLog As Boolean
    Private mlHistID As Long
    Private mbSkipSendingMessage As Boolean

    Private mdLastNightlyProcess As DateTime
    Private mdLastRTReset As DateTime

    'speed test
    Private mdMessageLoopWorst As TimeSpan
    Private madMessageLoopSpeed As TimeSpan()
    Private mdListenForNewConnectionsSpeedWorst As TimeSpan
    Private mdListenForNewConnectionsSpeed As TimeSpan
    Private mdSpeedReadFixMsgWorst As TimeSpan
    Private mdSpeedReadFixMsg As TimeSpan
    Private mdSpeedSendFixMsgWorst As TimeSpan
    Private mdSpeedSendFixMsg As TimeSpan
    Private mdHungOrderSpeedWorst As TimeSpan
    Private mdHungOrderSpeed As TimeSpan
    Private mdReLoadTradersSpeedWorst As TimeSpan
    Private mdReLoadTradersSpeed As TimeSpan
    Private mdRTUpdateSpeedWorst As TimeSpan
    Private mdRTUpdateSpeed As TimeSpan

    Private mnNumMessagesToLogMax As Integer
    Private mnNumMessagesToLog As Integer
    Private ReadOnly mbLoadSeqNumbers As Boolean

    ''' <summary>
    ''' sConfigName names the instance and its kind: LOGSERVER writes to files the log lines that
    ''' other instances queue (sRootLogPath, sLogDir); any other name connects to the FIX server at
    ''' sFIXIP:nFIXPort and logs on as sUserID (NEXACONNECT is the counterparty's connection, kept
    ''' up in its trading hours). bFileLog gives the connection such a log. bLoadSeqNumbers starts
    ''' the session from the sequence numbers saved in sRootPath\Database\. The session's own
    ''' values are read from sRootPath\FIXServer.ini, section sConfigName: FIXVersion (4.2),
    ''' SenderCompID (GXTRADER), SenderSubID (the user), TargetCompID (the configuration's name),
    ''' OnBehalfOfCompID, Password (the session's) and HeartbeatInterval (30 seconds).
    ''' </summary>
    Public Sub New(ByVal sConfigName As String, ByVal sRootPath As String, ByVal sRootLogPath As String, ByVal sLogDir As String, ByVal bFileLog As Boolean, ByVal sFIXIP As String, ByVal nFIXPort As Integer, ByVal sUserID As String, ByVal sPassword As String, ByVal bRepLogin As Boolean, ByVal bLoadSeqNumbers As Boolean)
        Dim sIniFile As String = sRootPath & "FIXServer.ini"

        msConfigName = sConfigName
        ROOTPATH = sRootPath
        ROOTLOGPATH = sRootLogPath
        msLogDir = sLogDir
        mbFileLog = bFileLog
        FIXIP = sFIXIP
        manFIXPORT = New Integer() {nFIXPort}
        mbLoadSeqNumbers = bLoadSeqNumbers
        If sConfigName = "LOGSERVER" Then
            mnDOTYPE = enuDoType.enuFileLog
        Else
            mnDOTYPE = enuDoType.enuTCPConnect
        End If

        FIXVERSION = VCheck.CIni.LoadStringFromIni(sIniFile, sConfigName, "FIXVersion", "4.2")
        SENDERCOMPANYID = VCheck.CIni.LoadStringFromIni(sIniFile, sConfigName, "SenderCompID", "GXTRADER")
        SENDERSUBID = VCheck.CIni.LoadStringFromIni(sIniFile, sConfigName, "SenderSubID", If(sUserID, ""))
        TARGETCOMPID = VCheck.CIni.LoadStringFromIni(sIniFile, sConfigName, "TargetCompID", sConfigName)
        ONBEHALFOFCOMPID = VCheck.CIni.LoadStringFromIni(sIniFile, sConfigName, "OnBehalfOfCompID", "")
        PASSWORD = VCheck.CIni.LoadStringFromIni(sIniFile, sConfigName, "Password", "")
        HEARTBEATINTERVAL = CInt(VCheck.CIni.LoadStringFromIni(sIniFile, sConfigName, "HeartbeatInterval", "30"))
        CANADACLIENTID = ""
        mnSocketSendTimeout = 10000
        mnSocketReceiveTimeout = 60000

        mdStarted = Now
        mbAllowConnect = True
        moLockConnections = New ReaderWriterLockSlim
        mcolConnections = New SortedList(Of String, CFixConnection)
        moRcvdLock = New ReaderWriterLockSlim
        moRcvdSignal = New AutoResetEvent(False)
        moLogLock = New ReaderWriterLockSlim
        moLogSignal = New AutoResetEvent(False)
        madMessageLoopSpeed = New TimeSpan(9) {}

        Init(sUserID, sPassword, bRepLogin, bLoadSeqNumbers)
    End Sub

    Private Sub Init(ByVal sUserID As String, ByVal sPassword As String, ByVal bRepLogin As Boolean, ByVal bLoadSeqNumbers As Boolean)
        Dim oUserTB As DAO.Recordset
        Dim sDatabaseFile As String
        Dim dToday As DateTime
        Dim dTimeOfDay As DateTime = #1/1/1970#
        Dim bAllReset As Boolean
        Dim dFrom As DateTime = #1/1/1970#
        Dim dTo As DateTime = #1/1/1970#
        Dim sAccount As String = ""
        Dim nStoreIDStart As Integer, nStoreIDEnd As Integer

        ''initialize values
        msUserID = sUserID
        msPassword = sPassword
        mbRepLogin = bRepLogin

        ''initialize the randomness
        Randomize()

        'establish log
        If mnDOTYPE = enuDoType.enuTCPConnect Or mnDOTYPE = enuDoType.enuTCPListenMulti Or mnDOTYPE = enuDoType.enuTCPListenSingle Or mnDOTYPE = enuDoType.enuTCPGateway Then
            If mbFileLog Then
                ' A separate CFixServer instance does the logging. Callers only enqueue lines, so
                ' disk writes happen off the message loop.
                moLog = New CFixServer("LOGSERVER", ROOTPATH, ROOTLOGPATH, msLogDir, False, Nothing, 0, Nothing, Nothing, False, True)
                moLog.LogDirectory = msLogDir
                moLog.LogType = enuLogType.enuClient
                ' An OATS log is kept only by a master single listener (OATS_Client) or by the
                ' Nexa connection (OATS_NEXA).
                If mnDOTYPE = enuDoType.enuTCPListenSingle AndAlso mbMaster Then
                    moOATSLog = New CFixServer("LOGSERVER", ROOTPATH, ROOTLOGPATH, "OATS_Client\", False, Nothing, 0, Nothing, Nothing, False, True)
                    moOATSLog.LogType = enuLogType.enuOATS
                    moOATSLog.LogDirectory = "OATS_Client\"
                ElseIf IsNexaConnection() Then
                    moOATSLog = New CFixServer("LOGSERVER", ROOTPATH, ROOTLOGPATH, "OATS_NEXA\", False, Nothing, 0, Nothing, Nothing, False, True)
                    moOATSLog.LogType = enuLogType.enuOATS
                    moOATSLog.LogDirectory = "OATS_NEXA\"
                End If
            End If
        End If

        'initialize queue
        moRcvdQueue = New Queue(Of CMessage)(INITIALQUEUECAPACITY)
        ' The transfer thread is created here but only started by ConnectQueue, once the queue it
        ' drains has been supplied.
        moThreadTransfer = New Thread(AddressOf DoMessageTransfer)
        moThreadTransfer.Name = msConfigName & "_Transfer"

        'initialize connection
        If mnDOTYPE = enuDoType.enuNone Then
            Throw New ArgumentException("enuDoType.enuNone is an invalid configuration!")
        ElseIf mnDOTYPE = enuDoType.enuFileLog Then
            moLogQueue = New Queue(Of CFixLogMessage)(INITIALQUEUECAPACITY)
            If Not System.IO.Directory.Exists(ROOTLOGPATH) Then
                System.IO.Directory.CreateDirectory(ROOTLOGPATH)
            End If
            moFileLogQueue = New Queue(Of CFixLogMessage)(INITIALQUEUECAPACITY)
            moThread = New Thread(AddressOf DoFileLog)
            moThread.Name = msConfigName & "_FileLog"
            moThread.Start()
        ElseIf mnDOTYPE = enuDoType.enuTCPConnect Or mnDOTYPE = enuDoType.enuTCPListenMulti Or mnDOTYPE = enuDoType.enuTCPListenSingle Or mnDOTYPE = enuDoType.enuTCPGateway Then
            moThread = New Thread(AddressOf DoMessageLoop)
            moThread.Name = msConfigName & "_MessageLoop"
            moThread.Start()
        End If

    End Sub

    Public Sub ConnectQueue(ByVal oTransferQueue As Queue(Of CMessage), ByVal oTransferLock As ReaderWriterLockSlim, ByVal oTransferSignal As AutoResetEvent)
        Dim sLoc As String = String.Empty
        Try
            moTransferQueue = oTransferQueue
            moTransferLock = oTransferLock
            moTransferSignal = oTransferSignal
            ' Thread.Start throws if called twice, so ConnectQueue can only be used once per
            ' instance.
            moThreadTransfer.Start()
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sLoc)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sLoc, False)
        End Try
    End Sub

    Public Property RcvdQueue() As Queue(Of CMessage)
        Get
            Dim sLoc As String = String.Empty
            Try
                Return moRcvdQueue
            Catch ex As Exception When FilterNativeException(IntPtr.Zero, sLoc)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sLoc, False)
            End Try
        End Get
        Set(ByVal value As Queue(Of CMessage))
            moRcvdQueue = value
        End Set
    End Property

    Public ReadOnly Property RcvdLock() As ReaderWriterLockSlim
        Get
            Dim sLoc As String = String.Empty
            Try
                Return moRcvdLock
            Catch ex As Exception When FilterNativeException(IntPtr.Zero, sLoc)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sLoc, False)
            End Try
        End Get
    End Property

    Friend ReadOnly Property RcvdSignal() As AutoResetEvent
        Get
            Return moRcvdSignal
        End Get
    End Property

    Public ReadOnly Property Connection() As CFixConnection
        Get
            Dim sLoc As String = String.Empty
            Try
                If mnDOTYPE = enuDoType.enuTCPConnect Or mnDOTYPE = enuDoType.enuTCPListenSingle Then
                    moLockConnections.EnterReadLock()
                    Try
                        If mcolConnections.Count = 0 Then
                            Return Nothing
                        Else
                            ' Single-connection types hold at most one entry, so the first key is
                            ' the connection.
                            Return mcolConnections.Item(mcolConnections.Keys(0))
                        End If
                    Finally
                        moLockConnections.ExitReadLock()
                    End Try
                Else
                    Throw New Exception("Connection Property can only be used for DoTypes TCPConnect and TCPListenSignle")
                End If
            Catch ex As Exception When FilterNativeException(IntPtr.Zero, sLoc)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sLoc, False)
            End Try
        End Get
    End Property

    Private Sub DoMessageTransfer()
        Dim bWork As Boolean
        Dim oMsg As CMessage
        Dim oQueue As Queue(Of CMessage)

        Do

            Try

                'do we have any work to do?
                moTransferLock.EnterReadLock()
                Try
                    bWork = moTransferQueue.Count > 0
                    If Not bWork Then
                        ' The signal is reset only while the queue is seen empty under the lock. A
                        ' Set made after this still ends the wait below early.
                        moTransferSignal.Reset()
                    End If
                Finally
                    moTransferLock.ExitReadLock()
                End Try

                If bWork Then

                    'perform work, creating Connection level queue
                    moTransferLock.EnterWriteLock()
                    Try
                        ' The pending messages are copied and the shared queue cleared under the
                        ' write lock. Broadcasting then runs without the lock, so producers are
                        ' not held up.
                        oQueue = New Queue(Of CMessage)(moTransferQueue)
                        moTransferQueue.Clear()
                    Finally
                        moTransferLock.ExitWriteLock()
                    End Try

                    'transfer to connection level queue
                    Do While oQueue.Count > 0
                        'remove msg
                        oMsg = oQueue.Dequeue()

                        BroadcastMessage(oMsg)
                    Loop
                End If

                'wait for a signicantly small amount of time to allow new work to occur.
                'that way, we minimize server round trip communication timings/delays
                moTransferSignal.WaitOne(25)

            Catch ex As Exception
                'continue execution!
                If moLog IsNot Nothing Then
                    moLog.AddMsgToLog(ex, "", msConfigName, True, False)
                End If
            End Try


        Loop Until mbExit

    End Sub

    Private Sub DoMessageLoop()
        Dim i As Integer = Now.Minute Mod 10
        Dim oRemoteIPAdd As IPAddress = Nothing
        Dim dStarted As DateTime
        Dim dLastTraderCheck As DateTime = Now
        ' Setting the last margin check this far back makes the first check fall due 10 seconds
        ' after start. For example, with a 60-second interval it is placed 50 seconds in the past.
        Dim dLastMarginCheck As DateTime = Now.AddSeconds(10 - mnMARGINCHECKINTERVAL)
        Dim dLastRTCheck As DateTime = Now
        Dim dLastHungOrderCheck As DateTime = Now
        Dim dLastBackupCheck As DateTime = Now
        Dim dLastOATSUpload As DateTime = #1/1/1753#
        Dim dLastGatewayCheck As DateTime = #1/1/1753#
        Dim oConnection As CFixConnection
        Dim colConnections As List(Of CFixConnection)
        Dim oClient As TcpClient
        Dim oNetStream As NetworkStream
        dStarted = Now()

        Try

            'establish initial connection for client connections
            If mnDOTYPE = enuDoType.enuTCPConnect Or mnDOTYPE = enuDoType.enuTCPListenSingle Then
                oConnection = New CFixConnection(FIXVERSION, TARGETCOMPID, SENDERCOMPANYID, SENDERSUBID, ONBEHALFOFCOMPID, CANADACLIENTID, mnLastConnectionID.ToString, msConfigName, mnDOTYPE, False, mbMaster, mbIncludeUserID, mnTraceLevel, moLog, moOATSLog)
                moLockConnections.EnterWriteLock()
                Try
                    mcolConnections.Add(oConnection.ConnectionID, oConnection)
                Finally
                    moLockConnections.ExitWriteLock()
                End Try
                If mbLoadSeqNumbers Then
                    LoadSeqNumbers(oConnection)
                End If
            ElseIf mnDOTYPE = enuDoType.enuTCPListenMulti Then
            ElseIf mnDOTYPE = enuDoType.enuTCPGateway Then
            End If


            Do

                dStarted = Now
                Try

                    'detect any new connections!
                    moLockConnections.EnterReadLock()
                    Try
                        ' A snapshot of the connections is taken, so the lock is not held during
                        ' network I/O. Connections added meanwhile are picked up on the next pass.
                        colConnections = New List(Of CFixConnection)(mcolConnections.Values)
                    Finally
                        moLockConnections.ExitReadLock()
                    End Try

                    For Each oConnection In colConnections

                        Try

                            If IsNexaConnection() Then
                                ' A Nexa connection is only kept up between 06:55 and 19:35.
                                ' Outside that window it is disconnected and its sequence numbers
                                ' go back to 1.
                                If Now.TimeOfDay > New TimeSpan(6, 55, 0) AndAlso Now.TimeOfDay < New TimeSpan(19, 35, 0) Then
                                    If Not Connected(oConnection) Then
                                        Connect(oConnection)
                                    Else
                                        'continue normal processing
                                    End If
                                Else
                                    If Connected(oConnection) Then
                                        oConnection.Disconnect()
                                    End If
                                    'reset send Sequence number to 1
                                    If oConnection.SendSeqNumber > 1 OrElse oConnection.ReadSeqNumber > 1 Then
                                        If moLog IsNot Nothing Then
                                            moLog.AddMsgToLog("", CMessage.FormatMessage(CMessage.enuTCPDirection.enuRCVD, Now, "", "", oConnection.RemoteIPAddress, "Sequence RESET to 1"), False)
                                        End If
                                        oConnection.SendSeqNumber = 1
                                        oConnection.ReadSeqNumber = 1
                                        oConnection.ClearHistoricalMessages()
                                    End If
                                    'make sure we are not handling any orders in the transfer queue.  throw these away.
                                    If moTransferLock IsNot Nothing Then
                                        moTransferLock.EnterWriteLock()
                                        Try
                                            If moTransferQueue IsNot Nothing Then
                                                moTransferQueue.Clear()
                                            End If
                                        Finally
                                            moTransferLock.ExitWriteLock()
                                        End Try
                                    End If
                                End If
                            Else 'not Nexa connection
                                If Not Connected(oConnection) Then
                                    'do we need to send a Logout?
                                    If oConnection.LoggedIn AndAlso mbAllowConnect Then
                                        'send logout to Client
                                        AddToTransferQueue(New CMessage5_Logout(CMessage.enuSendTo.enuServer, "", "", False))

                                        'set up so that we exit trading
                                        mbExit = True
                                        GoTo CleanupAllConnections
                                    Else
                                        'will log in
                                        Connect(oConnection)
                                    End If
                                Else
                                    'nothing to do here, continue with normal processing
                                End If

                            End If

                            If Connected(oConnection) Then

                                'do cyclical tasks
                                If mbMaster AndAlso oConnection.LoggedIn AndAlso mnDOTYPE <> enuDoType.enuTCPConnect AndAlso mnDOTYPE = enuDoType.enuTCPListenSingle Then

                                    'send real-time data (server->client)
                                    SendRTUpdates()

                                End If

                                'send Send Q
                                SendAllMessages(oConnection)

                                'read received msgs
                                ReadAllMessages(oConnection)

                                'log last message time
                                If oConnection.LastMsgReceived < Now.AddSeconds(-((2 * HEARTBEATINTERVAL) + 2)) Then
                                    'we have goofed up!
                                    oConnection.Disconnect()
                                End If

                            End If

                            'assign this connection to be dispatched
                            If oConnection.Dispatched = False AndAlso oConnection.HasWork Then
                                oConnection.Dispatched = True
                                ThreadPool.QueueUserWorkItem(New WaitCallback(AddressOf oConnection.DoTransfer))
                            End If


                        Catch ex As Exception
                            If moLog IsNot Nothing Then
                                moLog.AddMsgToLog(ex, "", msConfigName, (mnDOTYPE = enuDoType.enuTCPConnect Or mnDOTYPE = enuDoType.enuTCPListenSingle), False)
                            End If

                            'assume that we have a null connection
                            oConnection.Connected = False

                            'throttle down the reconnect if we are a single user type
                            If mnDOTYPE = enuDoType.enuTCPConnect Then
                                Thread.Sleep(250)
                            End If

                        End Try

                    Next

                    'give the OS a break
                    Thread.Sleep(1)

                Catch ex As Exception
                    If moLog IsNot Nothing Then
                        moLog.AddMsgToLog(ex, "", msConfigName, True, False)
                    End If

                    'give CPU a break
                    Thread.Sleep(100)

                End Try

                'update timing diagnostics
                i = (i + 1) Mod madMessageLoopSpeed.Length
                madMessageLoopSpeed(i) = Now.Subtract(dStarted)
                If madMessageLoopSpeed(i) > mdMessageLoopWorst Then
                    mdMessageLoopWorst = madMessageLoopSpeed(i)
                End If

                'end of main loop
            Loop Until mbExit

CleanupAllConnections:
            'cleanup all connection(s)
            'send logout msg (if necessary)
            'close all connection(s)
            'commit final message

            Try
                moLockConnections.EnterReadLock()
                Try
                    colConnections = New List(Of CFixConnection)(mcolConnections.Values)
                Finally
                    moLockConnections.ExitReadLock()
                End Try

                ' On exit, a logout is attempted for each connected session. Sequence numbers are
                ' saved even if the logout fails.
                For Each oConnection In colConnections
                    If oConnection.Connected Then
                        Try
                            oConnection.SendMsg(New CMessage5_Logout(CMessage.enuSendTo.enuConnection, oConnection.ConnectionID))
                        Catch ex As Exception
                            'I need to keep going here, Catch/Ignore any errors
                        End Try
                    End If
                    'make sure to save the connection State on the way out
                    SaveSeqNumbers(oConnection)
                Next
            Catch ex As Exception
                'throw away we have already exited and stopped the thread. Nothing to do
            End Try

            If moLog IsNot Nothing Then
                moLog.Shutdown(False)
            End If

        Catch ex As Exception

        End Try
    End Sub

    Private Sub SendAllMessages(ByVal oConnection As CFixConnection)
        Dim dStarted As DateTime = Now
        Dim bData As Boolean
        Dim oMsgA As CMessageA_Logon
        Dim oMsg As CMessage = Nothing
        Dim oMsgXe_Order As CMessageXe_Order = Nothing
        Dim oMsgEMail As CMessageC_EMail = Nothing
        Dim oCGXAccount As CGXTAccount = Nothing
        Dim oMsgA_AccountList As CGXTAccount()
        Dim oMsgSession As CMessage = Nothing
        Dim oMsgXb As CMessageXb_Accounts

        'Get the top Msg on the SendQueue.  We must peek since we only want to 
        'remove from the queue after we have sent the msg
        oConnection.moSendLock.EnterReadLock()
        Try
            If oConnection.moSendQueue.Count > 0 Then
                If oConnection.Connected Then

                    ' The message is only peeked here. It leaves the queue in the Finally below,
                    ' after the send attempt.
                    oMsg = oConnection.moSendQueue.Peek()
                    bData = True
                End If
            End If
        Finally
            oConnection.moSendLock.ExitReadLock()
        End Try

        'send the msg to the TCP connection to the Client
        If bData Then

            'was the msg handled in the above code?
            If oMsg Is Nothing Then
                oConnection.moSendLock.EnterWriteLock()
                Try
                    oMsg = oConnection.moSendQueue.Dequeue()
                Finally
                    oConnection.moSendLock.ExitWriteLock()
                End Try
            Else
                Try

                    'send the msg to the TCP connection to the Client
                    If mbMaster = True Then
                        'ExecutionReports and OrderCancelRejects skip the EMail processing
                        If TypeOf oMsg Is CMessage8_ExecutionReport Then
                            GoTo CheckSend
                        ElseIf TypeOf oMsg Is CMessage9_OrderCancelReject Then
                            GoTo CheckSend
                        End If
                    End If

                    If TypeOf oMsg Is CMessageC_EMail Then
                        ProcessEMailMsg(oConnection, DirectCast(oMsg, CMessageC_EMail))
                    End If

CheckSend:
                    'dont send unless desired
                    If TypeOf oMsg Is CMessageC_EMail AndAlso mbMaster AndAlso mnDOTYPE = enuDoType.enuTCPListenSingle Then
                        If Not DirectCast(oMsg, CMessageC_EMail).Subject.ToUpper().StartsWith("RE: GXT ") AndAlso Not DirectCast(oMsg, CMessageC_EMail).Subject.ToUpper().StartsWith("GXT ") Then
                            GoTo CleanUp
                        End If
                    End If
                    'dont send unless desired
                    If TypeOf oMsg Is CMessageC_EMail AndAlso IsNexaConnection() Then
                        If DirectCast(oMsg, CMessageC_EMail).Subject.ToUpper().StartsWith("GXT ") Then
                            GoTo CleanUp
                        End If
                    End If
                    oConnection.SendMsg(oMsg)

CleanUp:

                Finally

                    'even though there may have been an exception on SendMsg() up above
                    'we should still remove the file from the sendqueue
                    'this is just an exception to the FIX message, we don't need to 
                    'try and resend this FIX message.

                    'move the message off of the SendQueue into the historical list for 
                    'possible resend request

                    'remove message from send queue
                    oConnection.moSendLock.EnterWriteLock()
                    Try
                        oMsg = oConnection.moSendQueue.Dequeue()
                        If oConnection.moSendQueue.Count = 0 Then
                            oConnection.moSendSignal.Reset()
                        End If
                    Finally
                        oConnection.moSendLock.ExitWriteLock()
                    End Try

                    'If the msg was stealth then do not add to the sequence list
                    If oMsg.StoreForResend Then

                        'add sent msg to the history
                        'must append because the only time that these get re-ordered is a ResetSequence
                        oConnection.moHistoricalMessages.Add(oMsg)

                    End If

                End Try
            End If

        ElseIf oConnection.LoggedIn Then
            ' Heartbeats are only sent when the send queue is empty and no message has gone out
            ' for HEARTBEATINTERVAL seconds.
            If Now > oConnection.LastMsgSend.AddSeconds(HEARTBEATINTERVAL) Then
                oConnection.SendMsg(New CMessage0_Heartbeat(CMessage.enuSendTo.enuConnection, oConnection.ConnectionID, False, ""))
            End If
        End If

        mdSpeedSendFixMsg = Now.Subtract(dStarted)
        If mdSpeedSendFixMsg > mdSpeedSendFixMsgWorst Then
            mdSpeedSendFixMsgWorst = mdSpeedSendFixMsg
        End If

    End Sub

    Private Sub BroadcastMessage(ByVal oMsg As CMessage)
        Dim oConnection As CFixConnection
        Dim colConnections As List(Of CFixConnection) = Nothing
        Dim bProcessed As Boolean
        Dim oMsgEMail As CMessageC_EMail
        Dim sError As String = ""

        'sanity check
        If oMsg Is Nothing Then Exit Sub

        ''convert to a specific FIX connection if we are sending to a connection
        If oMsg.SendToType = CMessage.enuSendTo.enuServer AndAlso mnDOTYPE = enuDoType.enuTCPListenMulti AndAlso oMsg.SendToSend() IsNot Nothing Then
            oMsg.SetSendTo(oMsg.SendToTypeSend, oMsg.SendToSend())
        End If

        ' Single-connection types hand every message to their one connection, whatever its target.
        If mnDOTYPE = enuDoType.enuTCPListenSingle OrElse mnDOTYPE = enuDoType.enuTCPConnect Then
            Connection.AddMsgToSend(oMsg)
        ElseIf mnDOTYPE = enuDoType.enuTCPListenMulti AndAlso oMsg.SendToType = CMessage.enuSendTo.enuConnection Then
            'retrieve the Connection object
            moLockConnections.EnterReadLock()
            Try
                If mcolConnections.ContainsKey(oMsg.SendTo) Then
                    oConnection = mcolConnections.Item(oMsg.SendTo)
                Else
                    oConnection = Nothing
                End If
            Finally
                moLockConnections.ExitReadLock()
            End Try

            'we are going to send this message to a specific connection
            If oConnection IsNot Nothing Then
                oConnection.AddMsgToSend(oMsg)
            End If

        ElseIf mnDOTYPE = enuDoType.enuTCPListenMulti AndAlso oMsg.SendToType = CMessage.enuSendTo.enuAccount Then
            'this is an XYZ message, we will not forward these messages
        ElseIf oMsg.SendToType = CMessage.enuSendTo.enuServer AndAlso oMsg.SendToSend = msConfigName Then
            'this message is to be handled by this instance of the server
            'execute the message directly
            If TypeOf oMsg Is CMessageC_EMail Then

                oMsgEMail = DirectCast(oMsg, CMessageC_EMail)
                ' Messages for this server are only acted on when they are e-mails whose subject
                ' starts with "GXT ADMIN", in any case.
                If oMsgEMail.Subject.StartsWith("GXT ADMIN", StringComparison.CurrentCultureIgnoreCase) Then
                    'check for and handle Admin EMail message
                    ProcessEMailMsg(Nothing, oMsgEMail)
                End If
            End If
        Else

            'ASSERTION FAILED!
            Throw New Exception("BroadcastMessage called for invalid DoType(" & mnDOTYPE & ") and SendToType(" & oMsg.SendToType & "): " & vbCrLf & oMsg.Name & ": " & oMsg.Message)
        End If


    End Sub

    Private Sub AddToTransferQueue(ByVal oMsg As CMessage)
        'add logoff message to the local receive queue for processing (it will be forwarded to the client and other servers)
        moRcvdLock.EnterWriteLock()
        Try
            moRcvdQueue.Enqueue(oMsg)
        Finally
            moRcvdLock.ExitWriteLock()
        End Try
        moRcvdSignal.Set()
    End Sub

    Private Sub SendRTUpdates()

    End Sub

    Private Sub ReadAllMessages(ByVal oConnection As CFixConnection)
        Dim dStarted As DateTime = Now
        Dim oMsg As CMessage

        'process any received messages
        Do While oConnection.DataAvailable
            'Read msg in
            oMsg = oConnection.ReadMsg()

            'process msg-code
            ProcessMessage(oConnection, oMsg)
        Loop

        mdSpeedReadFixMsg = Now.Subtract(dStarted)
        If mdSpeedReadFixMsg > mdSpeedReadFixMsgWorst Then
            mdSpeedReadFixMsgWorst = mdSpeedReadFixMsg
        End If
    End Sub

    Private Sub ProcessMessage(ByVal oConnection As CFixConnection, ByVal oMsg As CMessage)
        Dim bProcess As Boolean
        Dim oMsgA As CMessageA_Logon
        Dim oMsgXe_Order As CMessageXe_Order = Nothing
        Dim oMsgEMail As CMessageC_EMail = Nothing
        Dim oCGXAccount As CGXTAccount = Nothing
        Dim oMsgA_AccountList As CGXTAccount()
        Dim oMsgSession As CMessage
        Dim oMsgXb As CMessageXb_Accounts
        Dim bResetSequence As Boolean = False
        Dim bResendRequest As Boolean
        Dim bFound As Boolean
        Dim i_sel As Integer
        Dim nStartSeq As Integer
        Dim nEndSeq As Integer
        Dim nOldSendSeq As Integer
        Dim oMsgResend As CMessage2_ResendRequest
        Dim sError As String = ""
        Dim i As Integer

        'sanity check
        If oMsg Is Nothing Then Exit Sub

        'process msg-sequence number
        If oMsg.RcvdSeqNumber < oConnection.ReadSeqNumber AndAlso oMsg.RcvdSeqNumber = 1 AndAlso mnDOTYPE = enuDoType.enuTCPConnect Then
            'PATCH to deal with the counterparty's system of resetting sequence number to 1, when in reality it is asking to NOT reset sequence number
            If moLog IsNot Nothing Then
                moLog.AddMsgToLog(oMsg.Account, CMessage.FormatMessage(CMessage.enuTCPDirection.enuRCVD, Now, oMsg.UserID, oMsg.Account, oConnection.RemoteIPAddress, "Sequence RESET to 1"), False)
            End If
            oConnection.ReadSeqNumber = 1
            oConnection.SendSeqNumber = 1
            oConnection.ClearHistoricalMessages()
            bResetSequence = True
        End If
        ' nOldSendSeq holds the read number expected before this message; ReadSeqNumber is raised
        ' now and lowered again below where the message must not count. For example, with 10
        ' expected, receiving 10 leaves 11 expected, while receiving 12 sends a resend request and
        ' keeps 10 expected.
        nOldSendSeq = oConnection.ReadSeqNumber
        oConnection.ReadSeqNumber += 1

        'process msg, based upon type
        If TypeOf oMsg Is CMessageA_Logon Then
            oMsgA = DirectCast(oMsg, CMessageA_Logon)
            If mnDOTYPE = enuDoType.enuTCPListenSingle Or mnDOTYPE = enuDoType.enuTCPListenMulti Then
                ''server->client connection

            ElseIf mnDOTYPE = enuDoType.enuTCPGateway Then
                ''server->server connection

            ElseIf mnDOTYPE = enuDoType.enuTCPConnect Then
                ''client->server connection

                'reset sequence numbers
                If oMsgA.ResetSeqNumbers Then
                    ' After a reset, the logon exchange itself used number 1 in each direction, so
                    ' the next expected and next sent numbers are both 2.
                    oConnection.ReadSeqNumber = 2
                    oConnection.SendSeqNumber = 2
                    oConnection.ClearHistoricalMessages()
                End If

                'set that we are logged in
                oConnection.LoggedIn = True

                'client->server connection
                'request a heartbeat be sent back from the server
                oConnection.SendMsg(New CMessage1_TestRequest(CMessage.enuSendTo.enuConnection, oConnection.ConnectionID, msConfigName))

                'no need to send server logon msg, done already

                'resend request
                If Not oMsgA.ResetSeqNumbers Then
                    'is the sequence number too high
                    If oMsgA.RcvdSeqNumber > nOldSendSeq Then

                        'send resend request to capture msgs that were missed during the MTS connection timeout
                        oConnection.SendMsg(New CMessage2_ResendRequest(CMessage.enuSendTo.enuConnection, oConnection.ConnectionID, nOldSendSeq, oMsg.RcvdSeqNumber - 1))

                        'skip over this gap in sequence
                        nOldSendSeq = oMsgA.RcvdSeqNumber
                        oConnection.ReadSeqNumber = nOldSendSeq + 1

                    End If
                End If

            End If

            'broadcast to all Send Queues
            AddToTransferQueue(oMsg)

        ElseIf (mnDOTYPE = enuDoType.enuTCPListenSingle And Not oConnection.LoggedIn) OrElse (mnDOTYPE = enuDoType.enuTCPListenMulti And Not oConnection.LoggedIn) Then
            'if you havn't logged in yet then you should only accept logon messages and nothing else!
            oConnection.SendMsg(New CMessage3_Reject(CMessage.enuSendTo.enuConnection, oConnection.ConnectionID, "Not logged in.", 0, oMsg.UserID))
            oConnection.Disconnect()
        ElseIf Not bResetSequence AndAlso oMsg.RcvdSeqNumber < nOldSendSeq Then
            'check to assure that sequence number is correct

            If oMsg.PosDuplicate Then
                'it is ok for a possible duplicate message (PossDup=Y) to be received with the sequence off
                oConnection.ReadSeqNumber -= 1
                If oMsg.ReProcessPossibleDupes AndAlso Not oConnection.MsgHasBeenProcessed(oMsg) Then
                    If moLog IsNot Nothing Then
                        moLog.AddMsgToLog(oMsg.Account, CMessage.FormatMessage(CMessage.enuTCPDirection.enuRCVD, Now, oMsg.UserID, oMsg.Account, oConnection.RemoteIPAddress, "Received possible DUPE (43=Y). Process msg (" & oMsg.UniquePossibleDupeKey & ")."), oMsg.LogInMainAccountFile)
                    End If
                    bProcess = True
                ElseIf moLog IsNot Nothing Then
                    moLog.AddMsgToLog(oMsg.Account, CMessage.FormatMessage(CMessage.enuTCPDirection.enuRCVD, Now, oMsg.UserID, oMsg.Account, oConnection.RemoteIPAddress, "Received possible DUPE (43=Y). Ignoring msg (" & oMsg.UniquePossibleDupeKey & ")."), oMsg.LogInMainAccountFile)
                End If
            Else
                If moLog IsNot Nothing Then
                    moLog.AddMsgToLog(oMsg.Account, CMessage.FormatMessage(CMessage.enuTCPDirection.enuRCVD, Now, oMsg.UserID, oMsg.Account, oConnection.RemoteIPAddress, "Received invalid read sequence number (fatal): " & oMsg.RcvdSeqNumber & " < " & nOldSendSeq), False)
                End If
                EMail(msConfigName & " Received invalid read sequence number (fatal)", "Received invalid read sequence number (fatal): " & oMsg.RcvdSeqNumber & " < " & nOldSendSeq, True, "")
                oConnection.Disconnect()
            End If

        ElseIf Not bResetSequence AndAlso oMsg.RcvdSeqNumber > nOldSendSeq Then
            'if the current msg is not the expected msg then resend request
            If moLog IsNot Nothing Then
                moLog.AddMsgToLog(oMsg.Account, CMessage.FormatMessage(CMessage.enuTCPDirection.enuRCVD, Now, oMsg.UserID, oMsg.Account, oConnection.RemoteIPAddress, "Sequence MISMATCH. Received: " & oMsg.RcvdSeqNumber & " expected: " & nOldSendSeq), False)
            End If

            'send a msg for all msgs since the last message that we got and the message that was missing
            oConnection.SendMsg(New CMessage2_ResendRequest(CMessage.enuSendTo.enuConnection, oConnection.ConnectionID, nOldSendSeq, oMsg.RcvdSeqNumber))
            ' The out-of-order message is not consumed, so the expected number stays where it was
            ' until the requested messages arrive.
            oConnection.ReadSeqNumber -= 1

        Else
            'process the current message, everything seems fine
            bProcess = True
        End If

        'do in line processing of messages
        If oMsg.ReProcessPossibleDupes Then
            oConnection.AddProcessedMsg(oMsg)
        End If

        If bProcess Then

            'heartbeat
            If TypeOf oMsg Is CMessage0_Heartbeat Then

                'test request
            ElseIf TypeOf oMsg Is CMessage1_TestRequest Then
                ' The heartbeat answers the test request by echoing its ID.
                oConnection.SendMsg(New CMessage0_Heartbeat(CMessage.enuSendTo.enuConnection, oConnection.ConnectionID, True, DirectCast(oMsg, CMessage1_TestRequest).MsgId))

                'resend request
            ElseIf TypeOf oMsg Is CMessage2_ResendRequest Then

                oMsgResend = DirectCast(oMsg, CMessage2_ResendRequest)
                ' The current send number is saved because resending reuses the original numbers.
                ' It is put back once the replay is done.
                nOldSendSeq = oConnection.SendSeqNumber
                nStartSeq = oMsgResend.SeqenceIDStart
                nEndSeq = oMsgResend.SeqenceIDEnd

                'use the current sequence number
                If nEndSeq = 0 Then
                    nEndSeq = oConnection.SendSeqNumber
                End If

                'what if the send sequence is only 1 below the SendSeqNumber
                'this could happen if we increment the SendSeqNumber in CTalker for an order reject message.
                If nEndSeq = oConnection.SendSeqNumber - 1 Then
                    nEndSeq = oConnection.SendSeqNumber
                End If

                'Sanity check!!!
                'protect against a dos attack
                bResendRequest = True
                ' Outside the Nexa session, a request covering more than 50 messages replays none
                ' of them. The only reply is the gap fill below, up to the end number.
                If IsNexaConnection() = False AndAlso nEndSeq - nStartSeq > 50 Then
                    bResendRequest = False
                    EMail("Rcvd: INVALID ResendRequest (too many messages to resend): " & nStartSeq & " -> " & nEndSeq, oMsgResend.ToStringFixViewer(True) & vbCrLf & "Ignoring, just sending last msg", True, "")
                End If

                'resend all of the messages since the last time
                oConnection.SendSeqNumber = nStartSeq
                If bResendRequest Then
                    ' The history is kept in send order, so numbers rise through the list and the
                    ' loop can stop at the first one past the end.
                    For i_sel = 0 To oConnection.moHistoricalMessages.Count - 1
                        oMsg = oConnection.moHistoricalMessages.Item(i_sel)
                        If oMsg.SendSeqNumber >= nStartSeq AndAlso oMsg.SendSeqNumber <= nEndSeq Then

                            'must force the sequence ID to be consequitive
                            If oMsg.SendSeqNumber > oConnection.SendSeqNumber Then
                                'send sequence reset msg so that the Client should update its sequence number to the correct number
                                oConnection.SendMsg(New CMessage4_SequenceReset(CMessage.enuSendTo.enuConnection, oConnection.ConnectionID, True, oMsg.SendSeqNumber), CFixConnection.enuMsgStatus.enuResendRequest, Format(Now.ToUniversalTime, "yyyyMMdd-HH:mm:ss"))
                                oConnection.SendSeqNumber = oMsg.SendSeqNumber
                            End If

                            'send the resend FIX msg to the Client (re-send the original FIX message)
                            oConnection.SendMsg(oMsg, CFixConnection.enuMsgStatus.enuResendRequest, oMsg.OrigSendingTime)

                        ElseIf oMsg.SendSeqNumber > nEndSeq Then
                            Exit For
                        End If
                    Next
                End If
                ' Messages between the last one resent and the end are covered by a final gap
                ' fill. The same happens when the request was refused above.
                If oConnection.SendSeqNumber < nEndSeq Then
                    oConnection.SendMsg(New CMessage4_SequenceReset(CMessage.enuSendTo.enuConnection, oConnection.ConnectionID, True, nEndSeq), CFixConnection.enuMsgStatus.enuResendRequest, Format(Now.ToUniversalTime, "yyyyMMdd-HH:mm:ss"))
                    oConnection.SendSeqNumber = nEndSeq
                End If
                oConnection.SendSeqNumber = nOldSendSeq

                'sequence reset
            ElseIf TypeOf oMsg Is CMessage4_SequenceReset Then
                ' Both gap-fill and reset-mode resets move the expected read number.
                oConnection.ReadSeqNumber = DirectCast(oMsg, CMessage4_SequenceReset).NewSeqNumber

                'logout
            ElseIf TypeOf oMsg Is CMessage5_Logout Then

                'add logoff message to the local receive queue for processing (it will be forwarded to the client and other servers)
                AddToTransferQueue(oMsg)

                'executed message
            ElseIf TypeOf oMsg Is CMessage8_ExecutionReport OrElse TypeOf oMsg Is CMessage9_OrderCancelReject Then

                AddToTransferQueue(oMsg)

            ElseIf TypeOf oMsg Is CMessageD_OrderSingle OrElse TypeOf oMsg Is CMessageF_OrderCancel OrElse TypeOf oMsg Is CMessageG_OrderCancelReplace Then

                'broadcast message only if LOCAL changes are made and if the message is a change to an order

                DoProcessMessage(New CFixWorkMsg(oConnection, oMsg))

                'add the EMail message to the local receive queue for processing
            ElseIf TypeOf oMsg Is CMessageC_EMail Then

                DoProcessMessage(New CFixWorkMsg(oConnection, oMsg))

            ElseIf TypeOf oMsg Is CMessage3_Reject Then

                'add Reject message to the local receive queue for processing (it will be forwarded to the client)
                AddToTransferQueue(oMsg)
            ElseIf TypeOf oMsg Is CMessageXa_Routes OrElse TypeOf oMsg Is CMessageXb_Accounts OrElse TypeOf oMsg Is CMessageXc_PositionUpdate OrElse TypeOf oMsg Is CMessageXd_AccountUpdate Then

                'add XML message to the local receive queue for processing (it will be forwarded to the client and other servers)
                AddToTransferQueue(oMsg)

            ElseIf TypeOf oMsg Is CMessageXe_Order Then

                'add CMessageXe_Order message to the local receive queue for processing (it will be forwarded to the client and other servers)
                AddToTransferQueue(oMsg)
            Else
                'ASSERTION FAILED!
                Throw New ArgumentException("Unhandled message type: " & oMsg.Name)

            End If
        End If

    End Sub

    Private Sub DoProcessMessage(ByVal oData As Object)
        Dim oConnection As CFixConnection = DirectCast(oData, CFixWorkMsg).Connection
        Dim oMsg As CMessage = DirectCast(oData, CFixWorkMsg).Msg
        Dim dStarted As DateTime = Now
        Dim oMsgA As CMessageA_Logon = Nothing
        Dim oMsgXe_Order As CMessageXe_Order = Nothing
        Dim oMsgEMail As CMessageC_EMail = Nothing
        Dim oCGXAccount As CGXTAccount = Nothing
        Dim oMsgSession As CMessage = Nothing
        Dim oMsgXa As CMessageXa_Routes = Nothing
        Dim oMsgXb As CMessageXb_Accounts = Nothing
        Dim bRoute As Boolean

        Dim bBroadcast As Boolean
        Dim bExec As Boolean
        Dim bOK As Boolean
        Dim sError As String
        Dim bBrokerDirected As Boolean
        Dim bOrderApproved As Boolean
        Dim oParentMain As IxteNix.CMessageXe_Order


        Try

            'Message D, F, G
            'validate msg, enter msgs in History Table, execute orders, AffirmCheck

            If TypeOf oMsg Is CMessageA_Logon Then
                'ignore all a messages


            ElseIf TypeOf oMsg Is CMessageD_OrderSingle OrElse TypeOf oMsg Is CMessageF_OrderCancel OrElse TypeOf oMsg Is CMessageG_OrderCancelReplace Then

                bBroadcast = mbMaster


                'messages are never processed, just forwarded to the GXT Cipher for processing
                If bExec = False Then
                    'forward all received FIX msgs (3, D, F, G) to the Client
                    AddToTransferQueue(oMsg)
                End If

                'NO MORE TO DO HERE

            ElseIf TypeOf oMsg Is CMessageC_EMail Then
                ProcessEMailMsg(oConnection, DirectCast(oMsg, CMessageC_EMail))

                'add the EMail message to the local receive queue for processing
                AddToTransferQueue(oMsg)

            Else

                'ASSERTION FAILED
                Throw New ArgumentException("Unhandled message type: " & oMsg.Name)

            End If

        Catch ex As Exception
            If moLog IsNot Nothing Then
                moLog.AddMsgToLog(ex, oMsg.Message, msConfigName, True, True)
            End If

        End Try
    End Sub

    ''' <summary>
    ''' Position lookup order: the symbol's position if it holds the order (or no order ID is
    ''' given), then any position holding the order, then the symbol's position, then a new one. An
    ''' empty symbol with no match returns Nothing.
    ''' </summary>
    Private Function FindPosition(ByVal oAccount As CGXTAccount, ByVal sSymbol As String, ByVal sSecurityType As String, ByVal sOrderID As String) As CGXTPosition
        'Return exact Position
        If oAccount.PositionExists(sSymbol) Then
            FindPosition = oAccount.Position(sSymbol)
            If sOrderID.Length > 0 Then
                If FindPosition.OrderExists(sOrderID) Then
                    Exit Function
                End If
            Else
                Exit Function
            End If
        End If

        'return Position with OrderID
        If sOrderID.Length > 0 Then
            For Each oPos As CGXTPosition In oAccount.Positions.Values
                If oPos.OrderExists(sOrderID) Then
                    Return oPos
                End If
            Next
        End If

        'return the unblocked Position
        If oAccount.PositionExists(sSymbol) Then
            Return oAccount.Position(sSymbol)
        End If

        'no blocked Position found, create new Position
        If sSymbol.Length > 0 Then
            'missing SecurityType, attempt to determine
            If sSecurityType.Length = 0 Then
                sSecurityType = DetermineSecurityType(sSymbol)
            End If
            ' New positions get the ID "<symbol>-<counter>", for example "IBM-7", and the counter
            ' then moves on by one.
            FindPosition = New CGXTPosition(oAccount.OfficeCode, oAccount.CorrespondentCode, oAccount.AccountNumber, "", oAccount.CurrencyCode, sSymbol, sSecurityType, sSymbol & "-" & mlHistID)
            mlHistID += 1
            oAccount.AddPosition(FindPosition)
        Else
            FindPosition = Nothing
        End If

        'DONE!
    End Function

    Private Sub ProcessEMailMsg(ByVal oConnection As CFixConnection, ByVal oMsg As CMessageC_EMail)

    End Sub

    Private Function IsNexaConnection() As Boolean
        ' This is an exact, case-sensitive match on the configuration name.
        Return msConfigName = "NEXACONNECT"
    End Function

    ''' <summary>
    ''' Multi-listener and file-log instances always count as connected, so they are never
    ''' reconnected.
    ''' </summary>
    Private Function Connected(ByVal oConnection As CFixConnection) As Boolean
        If mnDOTYPE <> enuDoType.enuTCPListenMulti AndAlso mnDOTYPE <> enuDoType.enuFileLog Then
            If Not oConnection.Connected OrElse oConnection.Socket Is Nothing OrElse Not oConnection.Socket.Connected Then
                Return False
            End If
        End If
        Return True
    End Function

    Private Function Connect(ByVal oConnection As CFixConnection) As Boolean
        Dim oRemoteIPAdd As IPAddress = Nothing
        Dim bResetSequence As Boolean
        Dim bArbitrationRequired As Boolean

        If Not mbAllowConnect Then GoTo Connect_Exit

        'clean up any old connections. Shouldn't be necessary, but just in case
        If oConnection.Connected Then
            oConnection.Disconnect()
        End If

        If mnDOTYPE = enuDoType.enuTCPListenSingle Then

            'do nothing here, we should be waiting for for a connecting service to establish connection


            'SHOULD NEVER GET TO THIS CODE IF IT IS A TCPLISTENMULTI
        ElseIf mnDOTYPE = enuDoType.enuTCPConnect Then

            'attempt to create a new connection to a server
            Dim oClient As New TcpClient
            oConnection.Socket = New CFixSocket(oClient, mnSocketSendTimeout, mnSocketReceiveTimeout)

            'connect message case 
            If mnTraceLevel = 4 Then
            End If

            ' Only the first configured port is used for outbound connections.
            oConnection.Connect(FIXIP, manFIXPORT(0))

            If mnTraceLevel = 4 Then
            End If

            'ensure that the connection is good
            'AcceptTcpClient is a synchronized call and therefore should be exited when the connection is broken
            If oConnection.Socket Is Nothing OrElse Not oConnection.Socket.Connected Then

                'throw away this failed connection
                oConnection.Socket = Nothing

                'ASSERTION FAILED!
                Return False
            Else

                'Establish Stream
                oConnection.Socket.CreateStream()

                ' A send number of 0 means none were loaded, so the session starts from 1.
                If oConnection.SendSeqNumber = 0 Then
                    bResetSequence = True
                End If

                'skip any logon to Nexa, management reset the connection. 
                If IsNexaConnection() Then
                    If Now.TimeOfDay > New TimeSpan(NEXARESETHOUR_START, NEXARESETMINUTE_START, 0) AndAlso Now.TimeOfDay < New TimeSpan(NEXARESETHOUR_END, NEXARESETMINUTE_END, 59) Then
                        bResetSequence = True
                    End If
                Else
                    bResetSequence = True
                End If
                If bResetSequence Then
                    'reset sequence numbers for the start of day
                    oConnection.SendSeqNumber = 1
                    oConnection.ReadSeqNumber = 1
                    oConnection.ClearHistoricalMessages()
                End If

                ' Without a password the logon goes out at once. With one, an "Encryption" e-mail
                ' is sent first, and the logon only follows from ReceivedEncryptionConfirmation.
                If msPassword.Length = 0 Then
                    'send LOGON message to the Cipher(server).  No encryption.
                    SendLogonMsg(oConnection, "", bResetSequence)
                Else
                    'send EMail msg "Encryption", request encryption of the password and userID
                    'Nexa does not support password encryption!  Must use stronger authentication process.
                    'the connection will be accepted only from specified IPs (by configuration).  This greatly reduces the chance 
                    'of Cipher being spoofed and accepting logon requests and receiving SOD information.
                    oConnection.SendMsg(New CMessageC_EMail(CMessage.enuSendTo.enuConnection, oConnection.ConnectionID, "Encryption", Now.ToString))
                End If

                'the connection has been established!
                oConnection.Connected = True

                Return True
            End If
        End If

Connect_Exit:
        Return False
    End Function

    Public Sub ReceivedEncryption(ByVal oMsgEMail As CMessageC_EMail)
        Dim sLoc As String = String.Empty
        Try
            Dim sData() As String
            ' The data is expected as "<method>:<base64 public key>". The reply carries the key
            ' returned by GetSSLKey.
            Dim sEncryptionMethod As String = oMsgEMail.Data
            sData = sEncryptionMethod.Split(":"c)
            Connection.RSAEncryptionMethod = sData(0)
            Connection.RSAPublicKey = Convert.FromBase64String(sData(1))
            Dim SSLKey As String = Connection.GetSSLKey()
            Connection.SendMsg(New CMessageC_EMail(CMessage.enuSendTo.enuConnection, Connection.ConnectionID, "EncryptionKey", Now.ToString, SSLKey, CMessage.enuSendTo.enuNotSet, ""))
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sLoc)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sLoc, False)
        End Try
    End Sub

    Public Sub ReceivedEncryptionConfirmation(ByVal oMsgEMail As CMessageC_EMail, ByVal sClientComputerName As String)
        Dim sLoc As String = String.Empty
        Try
            Connection.SecureSSL = True
            SendLogonMsg(Connection, sClientComputerName, False)
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sLoc)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sLoc, False)
        End Try

    End Sub

    Private Sub SendLogonMsg(ByVal oConnection As CFixConnection, ByVal sClientComputerName As String, ByVal bResetSequenceNumbers As Boolean)
        Dim nBuildNumber As Integer
        Dim sProductName As String = ""
        Dim sBuildTime As String = ""

        sProductName = My.Application.Info.ProductName
        sBuildTime = ""

        nBuildNumber = goGlobals.REVISION
        ' An empty computer name falls back to this machine's name.
        If sClientComputerName = "" Then
            sClientComputerName = My.Computer.Name
        End If
        oConnection.SendMsg(New CMessageA_Logon(CMessage.enuSendTo.enuConnection, oConnection.ConnectionID, PASSWORD, msUserID, msPassword, bResetSequenceNumbers, HEARTBEATINTERVAL, sProductName, sBuildTime, sClientComputerName, nBuildNumber, oConnection.RSAPublicKey))

        'the connection has been established!
        oConnection.Connected = True
    End Sub

    Public ReadOnly Property ConfigName() As String
        Get
            Dim sLoc As String = String.Empty
            Try
                Return msConfigName
            Catch ex As Exception When FilterNativeException(IntPtr.Zero, sLoc)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sLoc, False)
            End Try
        End Get
    End Property

    Public ReadOnly Property FIXIPAddress() As String
        Get
            Dim sLoc As String = String.Empty
            Try
                Return FIXIP
            Catch ex As Exception When FilterNativeException(IntPtr.Zero, sLoc)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sLoc, False)
            End Try
        End Get
    End Property

    Public Sub Shutdown(ByVal bSendLogout As Boolean)
        Dim sLoc As String = String.Empty
        Try

            ' Connecting is disabled first so the message loop does not reconnect the session
            ' being closed.
            mbAllowConnect = False
            If mnDOTYPE = enuDoType.enuTCPConnect Or mnDOTYPE = enuDoType.enuTCPListenSingle Then
                With Connection
                    If bSendLogout AndAlso .Connected Then
                        .SendMsg(New CMessage5_Logout(CMessage.enuSendTo.enuConnection, .ConnectionID, "", False))
                    End If
                    SaveSeqNumbers(Connection)
                    .Disconnect()
                End With
            End If

            'give CPU some time to react!
            Thread.Sleep(250)

            ' The exit flag is set after the pause, which gives the logout time to leave before
            ' the loops stop.
            mbExit = True
            If moOATSLog IsNot Nothing Then
                moOATSLog.Shutdown(False)
            End If


        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sLoc)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sLoc, False)
        End Try
    End Sub

    ''' <summary>
    ''' The file is ROOTPATH\Database\&lt;config name&gt;.txt and holds "send|read", for example
    ''' "15|12". It is overwritten on each save.
    ''' </summary>
    Private Sub SaveSeqNumbers(ByVal oConnection As CFixConnection)
        Dim hFile As Integer
        Dim sDBFile As String

        'save to the Database directory
        sDBFile = ROOTPATH & "Database\"
        If Not System.IO.Directory.Exists(sDBFile) Then
            System.IO.Directory.CreateDirectory(sDBFile)
        End If
        sDBFile = sDBFile & msConfigName & ".txt"

        'save the filename information
        System.IO.File.WriteAllText(sDBFile, oConnection.SendSeqNumber & "|" & oConnection.ReadSeqNumber)
    End Sub

    ''' <summary>
    ''' Reads back what SaveSeqNumbers wrote; without a file the numbers stay as they are.
    ''' </summary>
    Private Sub LoadSeqNumbers(ByVal oConnection As CFixConnection)
        Dim sDBFile As String = ROOTPATH & "Database\" & msConfigName & ".txt"
        Dim asNumbers() As String

        If System.IO.File.Exists(sDBFile) Then
            asNumbers = System.IO.File.ReadAllText(sDBFile).Split("|"c)
            oConnection.SendSeqNumber = CInt(asNumbers(0))
            oConnection.ReadSeqNumber = CInt(asNumbers(1))
        End If
    End Sub

    Friend ReadOnly Property DoType() As enuDoType
        Get
            Return mnDOTYPE
        End Get
    End Property

    Public Shared Function DetermineSecurityType(ByVal sSymbol As String) As String
        Dim sLoc As String = String.Empty
        Try
            ' Symbols of 21 characters or more are typed "OPT"; all shorter ones are typed "CS".
            If sSymbol.Length >= 21 Then 'this is the equivelant of a LOMAC (12) symbol that was truncated to 21 chars (consistent with new ModifiedCusip field)
                Return "OPT"
            Else
                Return "CS"
            End If
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sLoc)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sLoc, False)
        End Try
    End Function

    Public Sub AddMsgToLog(ByVal sAccount As String, ByVal sData As String, ByVal bLogAlsoInMainFile As Boolean)
        Dim sLoc As String = String.Empty
        Try
            AddMsgToLog(sAccount, sData, bLogAlsoInMainFile, False, "")
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sLoc)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sLoc, False)
        End Try
    End Sub

    Public Sub AddMsgToLog(ByVal sAccount As String, ByVal sData As String, ByVal bLogAlsoInMainFile As Boolean, ByVal bLogonMsg As Boolean, ByVal sGXTraderUserID As String)
        Dim sLoc As String = String.Empty
        Try
            moLogLock.EnterWriteLock()
            Try
                moLogQueue.Enqueue(New CFixLogMessage(sAccount, sData, bLogAlsoInMainFile, bLogonMsg, sGXTraderUserID))
            Finally
                moLogLock.ExitWriteLock()
            End Try
            moLogSignal.Set()
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sLoc)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sLoc, False)
        End Try
    End Sub

    Public Sub AddMsgToLog(ByVal oException As Exception, ByVal sOtherDetail As String, ByVal sConfigName As String, ByVal bEMail As Boolean, ByVal bLogAlsoInMainFile As Boolean)
        Dim sLoc As String = String.Empty
        Try
            Static dLastExceptionEMail As DateTime = #1/1/1970#

            moLogLock.EnterWriteLock()
            Try

                moLogQueue.Enqueue(New CFixLogMessage("", CMessage.FormatMessage(CMessage.enuTCPDirection.enuException, Now, "", "", "", oException.ToString.Replace(vbCrLf, "|")) & "|OtherDetails: " & sOtherDetail, bLogAlsoInMainFile, False, ""))
                ' Exception e-mails from this instance are limited to one per minute. Every
                ' exception is still queued to the log.
                If bEMail AndAlso Now > dLastExceptionEMail.AddMinutes(1) Then
                    dLastExceptionEMail = Now
                    EMail(sConfigName & " Exception: " & oException.GetType.ToString, oException.ToString & vbCrLf & sOtherDetail, True, "")
                End If

            Finally
                moLogLock.ExitWriteLock()
            End Try
            moLogSignal.Set()
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sLoc)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sLoc, False)
        End Try
    End Sub

    Private Sub DoFileLog()
        Static dLastLogDate As DateTime
        Dim bWork As Boolean
        Dim oMsg As CFixLogMessage
        Dim oQueue As Queue(Of CFixLogMessage)
        Dim sFileName As String
        Dim sPath As String
        Dim dNow As DateTime

        Do

            Try

                'do we have any work to do?

                If bWork Then

                    'perform work, creating Connection level queue
                    moLogLock.EnterWriteLock()
                    Try
                        mnNumMessagesToLog = moLogQueue.Count
                        If mnNumMessagesToLog > mnNumMessagesToLogMax Then mnNumMessagesToLogMax = mnNumMessagesToLog
                        ' The two queues are swapped under the lock, so writers keep adding to an
                        ' empty queue while this thread drains the other one without holding the
                        ' lock. The drained queue is always empty again before the next swap.
                        oQueue = moLogQueue
                        moLogQueue = moFileLogQueue
                        moFileLogQueue = oQueue
                        ' The signal is reset inside the lock, so a Set from an enqueue that
                        ' follows the swap is not lost.
                        moLogSignal.Reset()
                    Finally
                        moLogLock.ExitWriteLock()
                    End Try

                    'perform work
                    Do While moFileLogQueue.Count > 0
                        'remove msg
                        oMsg = moFileLogQueue.Dequeue()

                        'save msgs
                        dNow = Now()
                        ' OATS entries written at or after the cutoff time go to the next day's
                        ' folder and file. For example, with a 16:00 cutoff, an entry at 17:30 is
                        ' filed under the following day.
                        If mnLogType = enuLogType.enuOATS AndAlso dNow.TimeOfDay >= moOATSCutOff Then
                            dNow = dNow.AddDays(1)
                        End If
                        sPath = ROOTLOGPATH & Format(dNow, "yyyy") & "\" & Format(dNow, "MM") & "\" & Format(dNow, "dd") & "\" & msLogDir
                        ' The folder check runs only when the date differs from the previous
                        ' write's date, so the file system is not probed for every message.
                        If dLastLogDate.Date <> dNow.Date AndAlso Not System.IO.Directory.Exists(sPath) Then
                            System.IO.Directory.CreateDirectory(sPath)
                        End If
                        dLastLogDate = dNow
                        ' FIX server logs write each account line to <account>_FULL always, and to
                        ' <account> only when it is marked for the main file. The same split
                        ' applies to GENERAL and GENERAL_FULL. Logon lines also go to LOGONS, or
                        ' to LOGONS104 for user name "104".
                        If mnLogType = enuLogType.enuFIXServer Then
                            'enuServer type is only used for FIX msg history
                            If oMsg.Account IsNot Nothing AndAlso oMsg.Account.Length > 0 Then
                                sFileName = oMsg.Account
                                'add msg to account log
                                If oMsg.LogInMainFile Then
                                    AppendToFile(sPath, sFileName, oMsg.Message)
                                End If
                                AppendToFile(sPath, sFileName & "_FULL", oMsg.Message)
                            End If
                            If oMsg.LogInMainFile Then
                                AppendToFile(sPath, "GENERAL", oMsg.Message)
                            End If
                            AppendToFile(sPath, "GENERAL_FULL", oMsg.Message)
                            If oMsg.LogonMsg Then
                                If oMsg.GXTraderUserName = "104" Then
                                    AppendToFile(sPath, "LOGONS104", oMsg.Message)
                                Else
                                    AppendToFile(sPath, "LOGONS", oMsg.Message)
                                End If
                            End If
                        ElseIf mnLogType = enuLogType.enuOATS Then
                            ' The OATS file name is the log directory without backslashes, an
                            ' underscore, and the day as yyyyMMdd.
                            AppendToFile(sPath, msLogDir.Replace("\", "") & "_" & Format(dNow, "yyyyMMdd"), oMsg.Message)
                        ElseIf mnLogType = enuLogType.enuClient Then
                            'Client writes an account's msgs marked for the main file to that account's log, and
                            'every msg without an account (session msgs, exceptions, sequence resets) to GENERAL
                            If oMsg.Account IsNot Nothing AndAlso oMsg.Account.Length > 0 Then
                                If oMsg.LogInMainFile Then
                                    AppendToFile(sPath, oMsg.Account, oMsg.Message)
                                End If
                            Else
                                AppendToFile(sPath, "GENERAL", oMsg.Message)
                            End If
                        End If
                    Loop
                End If

                'wait for a signicantly small amount of time to allow new work to occur.
                'that way, we minimize server round trip communication timings/delays
                bWork = moLogSignal.WaitOne(100)

            Catch ex As Exception
                'continue execution!
                If moLog IsNot Nothing Then
                    AddMsgToLog(ex, "", msConfigName, True, False)
                End If
                Thread.Sleep(100)
            End Try


        Loop Until mbExit

    End Sub

    Private Sub AppendToFile(ByVal sPath As String, ByVal sFileName As String, ByVal sMessage As String)
        System.IO.File.AppendAllText(sPath & sFileName & ".log", sMessage & vbCrLf)


        'check to see if the file is over 10MB and then create a new file in a different directory
        Dim i As Integer
        Dim oFInfo As System.IO.FileInfo
        Try
            oFInfo = New System.IO.FileInfo(sPath & sFileName & ".log")
            ' Past 10,000,000 bytes, the file is renamed to the first unused numbered name. For
            ' example, GENERAL.log becomes GENERAL_3.log when _1 and _2 exist. The next append
            ' then starts a fresh GENERAL.log.
            If oFInfo.Length > 10000000 Then
                i = 0
                Do
                    i += 1
                Loop While System.IO.File.Exists(String.Concat(sPath, sFileName, "_", i, ".log"))
                System.IO.Directory.Move(sPath & sFileName & ".log", String.Concat(sPath, sFileName, "_", i, ".log"))
            End If
        Catch ex As Exception
            If moLog IsNot Nothing Then
                moLog.AddMsgToLog(ex, "", msConfigName, True, False)
            End If
        End Try

    End Sub

    Friend ReadOnly Property NumMessagesToLogMax() As Integer
        Get
            Return mnNumMessagesToLogMax
        End Get
    End Property

    Friend ReadOnly Property NumMessagesToLog() As Integer
        Get
            Return mnNumMessagesToLog
        End Get
    End Property

    Public Property LogType() As enuLogType
        Get
            Dim sLoc As String = String.Empty
            Try
                Return mnLogType
            Catch ex As Exception When FilterNativeException(IntPtr.Zero, sLoc)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sLoc, False)
            End Try
        End Get
        Set(ByVal value As enuLogType)
            mnLogType = value
        End Set
    End Property

    Public Property LogDirectory() As String
        Get
            Dim sLoc As String = String.Empty
            Try
                Return msLogDir
            Catch ex As Exception When FilterNativeException(IntPtr.Zero, sLoc)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sLoc, False)
            End Try
        End Get
        Set(ByVal value As String)
            msLogDir = value
        End Set
    End Property

    Public Sub EMail(ByVal sSubject As String, ByVal sBody As String, ByVal bHighPriority As Boolean, ByVal sSendToGroup As String)
        Dim sLoc As String = String.Empty
        Try
            'no implementation for Server EMail
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sLoc)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sLoc, False)
        End Try
    End Sub

    Public Enum enuCreationSource
        enuFixMessage = 0
        enuSOD = 1
        enuMTS = 2
    End Enum

    Friend Enum enuDoType
        enuNone = 0
        enuTCPConnect = 1
        enuTCPListenSingle = 2
        enuTCPListenMulti = 3
        enuFileLog = 4
        enuTCPGateway = 5
    End Enum

    Public Enum enuLogType
        enuFIXServer = 0
        enuOATS = 1
        enuClient = 2
    End Enum

    Public Property SkipSendingMessage() As Boolean
        Get
            Dim sLoc As String = String.Empty
            Try
                Return mbSkipSendingMessage
            Catch ex As Exception When FilterNativeException(IntPtr.Zero, sLoc)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sLoc, False)
            End Try
        End Get
        Set(ByVal value As Boolean)
            mbSkipSendingMessage = value
        End Set
    End Property

End Class
