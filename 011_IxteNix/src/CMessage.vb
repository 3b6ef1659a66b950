Option Explicit On

Imports VTBase80.modOTError

''' <summary>
''' One FIX message. A message built here holds only its body, the fields after the standard
''' header, which CFixConnection.SendMsg writes in front of it with the sequence number. A message
''' read from the socket holds the whole text, header and trailer included. GetField reads a field
''' of either kind.
''' </summary>
Public MustInherit Class CMessage

    ''' <summary>
    ''' Where a message goes. The number is what CFixConnection.SendMsg writes in tag 9751.
    ''' </summary>
    Public Enum enuSendTo
        enuNotSet = 0
        enuConnection = 1
        enuAccount = 2
        enuServer = 3
    End Enum

    Public Enum enuTCPDirection
        enuNotSet = 0
        enuRCVD = 1
        enuSEND = 2
        enuSENDFAILED = 3
        enuException = 4
    End Enum

    Private ReadOnly msMessage As String
    Private mcolFields As List(Of KeyValuePair(Of String, String))
    Private mnSendToType As enuSendTo
    Private msSendTo As String
    Private mnSendToTypeSend As enuSendTo
    Private msSendToSend As String
    Private msUserID As String = ""
    Private mnSendSeqNumber As Integer
    Private ReadOnly msOrigSendingTime As String
    Private mdTCPTime As Date

    ''' <summary>
    ''' A message to send. sMessageCustom is the body, each field ended by Chr(1).
    ''' </summary>
    Protected Sub New(ByVal nSendToType As enuSendTo, ByVal sSendTo As String, ByVal sMessageCustom As String)
        mnSendToType = nSendToType
        msSendTo = sSendTo
        msMessage = sMessageCustom
        ' Resends write this in tag 122, the time the message was first made and sent.
        msOrigSendingTime = Format(Now.ToUniversalTime, "yyyyMMdd-HH:mm:ss")
    End Sub

    ''' <summary>
    ''' A message read from the socket (bReceived True) or from a log, which holds the same
    ''' text. Tags 9751 and 9752 give where the sender addressed it.
    ''' </summary>
    Protected Sub New(ByVal sMessage As String, ByVal bReceived As Boolean)
        msMessage = sMessage
        If GetField("9751").Length > 0 Then
            mnSendToType = CType(CInt(GetField("9751")), enuSendTo)
            msSendTo = GetField("9752")
        End If
        msOrigSendingTime = GetField("122", GetField("52"))
    End Sub

    ''' <summary>
    ''' Makes the message object for a message type read from the socket. An unknown type throws.
    ''' </summary>
    Public Shared Function GetMsgObj(ByVal sMsgType As String, ByVal sMessage As String, ByVal bReceived As Boolean) As CMessage
        Select Case sMsgType
            Case "0" : Return New CMessage0_Heartbeat(sMessage, bReceived)
            Case "1" : Return New CMessage1_TestRequest(sMessage, bReceived)
            Case "2" : Return New CMessage2_ResendRequest(sMessage, bReceived)
            Case "3" : Return New CMessage3_Reject(sMessage, bReceived)
            Case "4" : Return New CMessage4_SequenceReset(sMessage, bReceived)
            Case "5" : Return New CMessage5_Logout(sMessage, bReceived)
            Case "8" : Return New CMessage8_ExecutionReport(sMessage, bReceived)
            Case "9" : Return New CMessage9_OrderCancelReject(sMessage, bReceived)
            Case "A" : Return New CMessageA_Logon(sMessage, bReceived)
            Case "C" : Return New CMessageC_EMail(sMessage, bReceived)
            Case "D" : Return New CMessageD_OrderSingle(sMessage, bReceived)
            Case "F" : Return New CMessageF_OrderCancel(sMessage, bReceived)
            Case "G" : Return New CMessageG_OrderCancelReplace(sMessage, bReceived)
            Case "Xa" : Return New CMessageXa_Routes(sMessage, bReceived)
            Case "Xb" : Return New CMessageXb_Accounts(sMessage, bReceived)
            Case "Xc" : Return New CMessageXc_PositionUpdate(sMessage, bReceived)
            Case "Xd" : Return New CMessageXd_AccountUpdate(sMessage, bReceived)
            Case "Xe" : Return New CMessageXe_Order(sMessage, bReceived)
            Case Else
                Throw New ArgumentException("Unknown message type: " & sMsgType)
        End Select
    End Function

    ''' <summary>
    ''' One log line: local time, direction, user, account, remote address and text, split by "|".
    ''' The FIX field separator Chr(1) shows as "|" too.
    ''' </summary>
    Public Shared Function FormatMessage(ByVal nDirection As enuTCPDirection, ByVal dTime As Date, ByVal sUserID As String, ByVal sAccount As String, ByVal sIPAddress As String, ByVal sText As String) As String
        Dim sDirection As String
        Select Case nDirection
            Case enuTCPDirection.enuRCVD : sDirection = "RCVD"
            Case enuTCPDirection.enuSEND : sDirection = "SEND"
            Case enuTCPDirection.enuSENDFAILED : sDirection = "SENDFAILED"
            Case enuTCPDirection.enuException : sDirection = "EXCEPTION"
            Case Else : sDirection = ""
        End Select
        Return Format(dTime, "yyyy-MM-dd HH:mm:ss.fff") & "|" & sDirection & "|" & sUserID & "|" & sAccount & "|" & sIPAddress & "|" & If(sText, "").Replace(Chr(1), "|")
    End Function

    Public MustOverride ReadOnly Property MsgType() As String

    Public MustOverride ReadOnly Property Name() As String

    ''' <summary>
    ''' Kept in the connection's history after sending, so a resend request can send it again.
    ''' Session messages are not; a gap fill stands for them.
    ''' </summary>
    Public Overridable ReadOnly Property StoreForResend() As Boolean
        Get
            Return False
        End Get
    End Property

    ''' <summary>
    ''' A possible duplicate (43=Y) of this kind is processed once more if its key was not seen.
    ''' </summary>
    Public Overridable ReadOnly Property ReProcessPossibleDupes() As Boolean
        Get
            Return False
        End Get
    End Property

    Public Overridable Function UniquePossibleDupeKey() As String
        Return MsgType & "-" & Account & "-" & GetField("34")
    End Function

    Public Overridable ReadOnly Property LogInMainAccountFile() As Boolean
        Get
            Return False
        End Get
    End Property

    Public Overridable ReadOnly Property LogForOATS() As Boolean
        Get
            Return False
        End Get
    End Property

    Public Overrides Function ToString() As String
        Return ToStringBase(Message.Replace(Chr(1), "|"))
    End Function

    Public Overridable Function ToStringFixViewer(ByVal bVerbose As Boolean) As String
        Return ToStringBase(If(bVerbose, Message.Replace(Chr(1), "|"), ""))
    End Function

    Protected Function ToStringBase(ByVal sText As String) As String
        Return Name & ": " & sText
    End Function

    ''' <summary>
    ''' The first value of the tag, or "" when the message has none.
    ''' </summary>
    Public Function GetField(ByVal sTag As String) As String
        Return GetField(sTag, 0, "")
    End Function

    Public Function GetField(ByVal sTag As String, ByVal sDefault As String) As String
        Return GetField(sTag, 0, sDefault)
    End Function

    ''' <summary>
    ''' The value of the tag's occurrence nOccurrence (from 0), as in a repeating group where the
    ''' tag stands once for each entry; sDefault when there are fewer.
    ''' </summary>
    Public Function GetField(ByVal sTag As String, ByVal nOccurrence As Integer, ByVal sDefault As String) As String
        Dim sError As String = String.Empty
        Try
            Dim nFound As Integer = 0
            For Each oField As KeyValuePair(Of String, String) In Fields()
                If oField.Key = sTag Then
                    If nFound = nOccurrence Then Return oField.Value
                    nFound += 1
                End If
            Next
            Return sDefault
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sError)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError, False)
        End Try
    End Function

    ''' <summary>
    ''' The message split into tag=value pairs, once.
    ''' </summary>
    Private Function Fields() As List(Of KeyValuePair(Of String, String))
        Dim nEqual As Integer
        If mcolFields Is Nothing Then
            Dim colFields As New List(Of KeyValuePair(Of String, String))
            For Each sField As String In If(msMessage, "").Split(Chr(1))
                nEqual = sField.IndexOf("="c)
                If nEqual > 0 Then
                    colFields.Add(New KeyValuePair(Of String, String)(sField.Substring(0, nEqual), sField.Substring(nEqual + 1)))
                End If
            Next
            mcolFields = colFields
        End If
        Return mcolFields
    End Function

    ''' <summary>
    ''' The text: the body of a built message, the whole message of a received one.
    ''' </summary>
    Public ReadOnly Property Message() As String
        Get
            Return msMessage
        End Get
    End Property

    ''' <summary>
    ''' What SendMsg writes after the header.
    ''' </summary>
    Public ReadOnly Property MessageCustom() As String
        Get
            Return msMessage
        End Get
    End Property

    Public ReadOnly Property Account() As String
        Get
            Return GetField("1")
        End Get
    End Property

    ''' <summary>
    ''' The program's user the message is for or from; a received message gets its tag 9753.
    ''' </summary>
    Public Property UserID() As String
        Get
            Return msUserID
        End Get
        Set(ByVal value As String)
            msUserID = value
        End Set
    End Property

    Public ReadOnly Property GXTraderUserID() As String
        Get
            Return GetField("9753")
        End Get
    End Property

    Public ReadOnly Property RcvdSeqNumber() As Integer
        Get
            Return CInt(GetField("34", "0"))
        End Get
    End Property

    Public Property SendSeqNumber() As Integer
        Get
            Return mnSendSeqNumber
        End Get
        Set(ByVal value As Integer)
            mnSendSeqNumber = value
        End Set
    End Property

    Public ReadOnly Property OrigSendingTime() As String
        Get
            Return msOrigSendingTime
        End Get
    End Property

    Public ReadOnly Property PosDuplicate() As Boolean
        Get
            Return GetField("43") = "Y"
        End Get
    End Property

    Public Property TCPTime() As Date
        Get
            Return mdTCPTime
        End Get
        Set(ByVal value As Date)
            mdTCPTime = value
        End Set
    End Property

    Public ReadOnly Property SendToType() As enuSendTo
        Get
            Return mnSendToType
        End Get
    End Property

    Public ReadOnly Property SendTo() As String
        Get
            Return msSendTo
        End Get
    End Property

    Public Sub SetSendTo(ByVal nSendToType As enuSendTo, ByVal sSendTo As String)
        mnSendToType = nSendToType
        msSendTo = sSendTo
    End Sub

    ''' <summary>
    ''' Where a message sent to a server is to be passed on; Nothing when it is for that server.
    ''' </summary>
    Public ReadOnly Property SendToTypeSend() As enuSendTo
        Get
            Return mnSendToTypeSend
        End Get
    End Property

    Public ReadOnly Property SendToSend() As String
        Get
            Return msSendToSend
        End Get
    End Property

    Protected Sub SetSendToSend(ByVal nSendToType As enuSendTo, ByVal sSendTo As String)
        mnSendToTypeSend = nSendToType
        msSendToSend = sSendTo
    End Sub

    ''' <summary>
    ''' A field for a body: tag=value and the separator.
    ''' </summary>
    Protected Shared Function Field(ByVal sTag As String, ByVal sValue As String) As String
        Return sTag & "=" & sValue & Chr(1)
    End Function

    ''' <summary>
    ''' The XML document a message carries in tag 213 (XmlData), its top element. No resolver is
    ''' set, so no DTD or outside entity in the server's text is fetched.
    ''' </summary>
    Protected Function XmlData() As System.Xml.XmlElement
        Dim oDoc As New System.Xml.XmlDocument
        oDoc.XmlResolver = Nothing
        oDoc.LoadXml(GetField("213"))
        Return oDoc.DocumentElement
    End Function

End Class
