' Logs a user on to the data service's gateway over one CConnection and turns the reply into a
' CLoginResult. Connect reads host:port from the INI, opens the connection, queues a login message
' and polls for the reply through WaitForReply, closing the connection if the logon fails after it
' opened. The result keeps a reference back to this object, so SetMessageDisplayed sends through
' the same connection until Disconnect clears it.
Option Strict Off
Option Explicit On

''' <summary>
''' The connection to the data service's gateway: it logs the user on (the user name and password
''' go TripleDES-encrypted) and answers with the distribution server to download from, the
''' user's entitlements and, at times, a message from the administrators. The gateway's address is
''' gsOmniDataINI [OmniData] GatewaySrv = host:port.
''' </summary>
Public Class CGatewayConn

    ''' <summary>What the gateway answered to a logon.</summary>
    Public Class CLoginResult

        Private ReadOnly moConn As CGatewayConn
        ''' <summary>
        ''' Filled only by CGatewayConn.Connect from numbered fields of the login reply; the
        ''' defaults keep a result that was never filled from holding Nothing.
        ''' </summary>
        Friend nClientCookie As Integer
        Friend sDistrHost As String = ""
        Friend nDistrPort As Integer
        Friend nServerCookie As Integer
        Friend asEntitlements() As String = New String() {}
        Friend bMustDisplayMsg As Boolean

        Public nMessageId As Integer
        Public sAdminMsgTitle As String = ""
        Public sAdminMsgText As String = ""

        Friend Sub New(ByVal oConn As CGatewayConn)
            moConn = oConn
        End Sub

        Public ReadOnly Property MustDisplayMsg() As Boolean
            Get
                Return bMustDisplayMsg
            End Get
        End Property

        ''' <summary>Tells the gateway the user has seen the administrators' message.</summary>
        Public Sub SetMessageDisplayed()
            ' Cleared before sending, so MustDisplayMsg turns False even when no connection is
            ' left to send on.
            bMustDisplayMsg = False
            moConn.SendMessageDisplayed(nMessageId)
        End Sub

        ''' <summary>True when the user is entitled to OmniScans for the country and type.</summary>
        Public Function IsEntitledForOmniScans(ByVal sCountry As String, ByVal nSymbolType As enuSymbolType) As Boolean
            ' Builds a key from the country and the numeric value of the type, so US and a type
            ' whose value is 1 give OmniScans:US:1, then looks for it among the entitlements,
            ' ignoring case; an empty list gives False.
            Dim sKey As String = String.Format("OmniScans:{0}:{1}", sCountry, CInt(nSymbolType))
            For Each sEntitlement As String In asEntitlements
                If String.Compare(sEntitlement, sKey, True) = 0 Then Return True
            Next
            Return False
        End Function

        Friend ReadOnly Property DistrHost() As String
            Get
                Return sDistrHost
            End Get
        End Property

        Friend ReadOnly Property DistrPort() As Integer
            Get
                Return nDistrPort
            End Get
        End Property

        Friend ReadOnly Property ServerCookie() As Integer
            Get
                Return nServerCookie
            End Get
        End Property

    End Class

    Private moConnection As CConnection
    Private msHost As String = ""

    ''' <summary>
    ''' Logs the user on to the gateway. A gateway that is down, refuses or does not know the user
    ''' raises a CNSException with the service's error code.
    ''' </summary>
    Public Sub Connect(ByVal nMode As modCommDataFeed.enuDataMode, ByVal sUser As String, ByVal sPassword As String, ByVal nTimeout As TimeSpan, ByRef oLoginResult As CLoginResult)
        Dim sSrv As String = LoadStringFromIni(gsOmniDataINI, "OmniData", "GatewaySrv", "")
        Dim nPort As Integer
        ' IndexOf <= 0 rejects a value with no colon and one that starts with it, such as :7001.
        ' The port is the text after the first colon, so a value with a second colon fails
        ' TryParse.
        If sSrv.IndexOf(":"c) <= 0 OrElse Not Integer.TryParse(sSrv.Substring(sSrv.IndexOf(":"c) + 1), nPort) Then
            Throw New CNSException(enuNSError.enuConfigError, "The OmniData gateway server is not set up (OmniData GatewaySrv).")
        End If
        msHost = sSrv.Substring(0, sSrv.IndexOf(":"c))

        Dim oAddress As Net.IPAddress = Nothing
        ' A literal IP address is used as is; a host name is resolved by DNS and its first address
        ' is taken.
        If Not Net.IPAddress.TryParse(msHost, oAddress) Then oAddress = Net.Dns.GetHostEntry(msHost).AddressList(0)

        ' Drops any earlier session first, so one object holds at most one connection.
        Disconnect()
        moConnection = New CConnection("Gateway", New Net.IPEndPoint(oAddress, nPort))
        ' Whole seconds, at least 1: a 0.5 s timeout gives 1 and a 30.4 s one gives 30.
        moConnection.ConnectTimeout = CInt(Math.Max(1, nTimeout.TotalSeconds))
        moConnection.Connect()

        Dim oOutput As New CBinaryData
        With oOutput
            .Type = modCommDataFeed.enuDataCommand.enuLogin
            .SetByteArray(1, EncryptTripleDES(sUser))
            .SetByteArray(2, EncryptTripleDES(sPassword))
            .SetString(3, VTUtility80.modAppUtils.GetProductName())
            .SetString(4, VTUtility80.modAppUtils.GetEXEVersion())
            .SetString(5, modCommDataFeed.OMNIDATA_PROTOCOL_VERSION.ToString)
            .SetByte(21, CByte(nMode))
        End With
        moConnection.QueueOutput(oOutput)

        Dim oInput As CBinaryData
        Try
            ' Any failure while waiting, whether a timeout, a lost connection or an error reply,
            ' closes the connection before rethrowing.
            oInput = WaitForReply(nTimeout)
        Catch
            Disconnect()
            Throw
        End Try
        ' Field 20 carries the service's error code. A refusal closes the connection and is raised
        ' with the code's text.
        Dim nError As enuNSError = CType(oInput.GetByte(20), enuNSError)
        If nError <> enuNSError.enuNoError Then
            Dim sText As String = CNSException.ErrorCodeToString(nError)
            Disconnect()
            Throw New CNSException(nError, String.Format("Logon into the gateway server failed: {0}", sText))
        End If

        ' The result is handed back only after a successful logon, so on any exception
        ' oLoginResult keeps what the caller passed in.
        oLoginResult = New CLoginResult(Me)
        With oLoginResult
            .nClientCookie = oInput.GetInt(8)
            .sDistrHost = oInput.GetString(30)
            .nDistrPort = oInput.GetInt(31)
            .nServerCookie = oInput.GetInt(12)
            .asEntitlements = oInput.GetStringArray(50)
            .nMessageId = oInput.GetInt(40)
            .sAdminMsgTitle = oInput.GetString(41)
            .sAdminMsgText = oInput.GetString(42)
            .bMustDisplayMsg = oInput.GetByte(43) <> 0
        End With
        Log("Logged on to the gateway server ({0}).", msHost)
    End Sub

    Private Function WaitForReply(ByVal nTimeout As TimeSpan) As CBinaryData
        ' Polls until a message arrives. An error reply becomes a CNSException with its code
        ' (field 1) and text (field 2), and any other message is returned. After an empty poll it
        ' checks the connection, then the deadline, then calls AcceptInput(250).
        Dim oInput As CBinaryData = Nothing
        ' The deadline is taken once from the local clock, so nTimeout bounds the whole wait, not
        ' each round.
        Dim dEnd As Date = Now.Add(nTimeout)
        Do
            moConnection.GetInput(oInput, True)
            If oInput IsNot Nothing Then
                If oInput.Type = modCommDataFeed.enuDataCommand.enuErrorReply Then
                    Throw New CNSException(CType(oInput.GetByte(1), enuNSError), oInput.GetString(2))
                End If
                Return oInput
            End If
            If Not moConnection.Connected Then Throw New CNSException(enuNSError.enuServerDisconnect, "Disconnected from the gateway server.")
            If Now > dEnd Then Throw New CNSException(enuNSError.enuTimeout, "Timeout: no answer from the gateway server.")
            moConnection.AcceptInput(250)
        Loop
    End Function

    Friend Sub SendMessageDisplayed(ByVal nMessageId As Integer)
        If moConnection Is Nothing Then Exit Sub
        Dim oOutput As New CBinaryData
        oOutput.Type = modCommDataFeed.enuDataCommand.enuMessageDisplayed
        oOutput.SetInt(1, nMessageId)
        moConnection.QueueOutput(oOutput)
        moConnection.FlushOutput()
    End Sub

    Public Sub Disconnect()
        If moConnection Is Nothing Then Exit Sub
        ' A logout is queued only on a live connection. moConnection is cleared either way, so a
        ' second call returns at once.
        If moConnection.Connected Then
            Dim oOutput As New CBinaryData
            oOutput.Type = modCommDataFeed.enuDataCommand.enuLogout
            moConnection.QueueOutput(oOutput)
        End If
        moConnection.Disconnect()
        moConnection = Nothing
    End Sub

End Class
