Option Explicit On

''' <summary>
''' Reject (35=3): a message was refused, the reason in tag 58 and the refused message's number
''' in tag 45. The server also rejects a logon this way.
''' </summary>
Public Class CMessage3_Reject
    Inherits CMessage

    Public Sub New(ByVal nSendToType As enuSendTo, ByVal sSendTo As String, ByVal sDetails As String, ByVal nRefSeqNumber As Integer, ByVal sUserID As String)
        MyBase.New(nSendToType, sSendTo, Field("45", CStr(nRefSeqNumber)) & Field("58", sDetails))
        UserID = sUserID
    End Sub

    Friend Sub New(ByVal sMessage As String, ByVal bReceived As Boolean)
        MyBase.New(sMessage, bReceived)
    End Sub

    Public Overrides ReadOnly Property MsgType() As String
        Get
            Return "3"
        End Get
    End Property

    Public Overrides ReadOnly Property Name() As String
        Get
            Return "3-Reject"
        End Get
    End Property

    Public ReadOnly Property Details() As String
        Get
            Return GetField("58")
        End Get
    End Property

End Class
