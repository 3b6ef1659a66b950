Option Explicit On

''' <summary>
''' Heartbeat (35=0). Sent when nothing else went out for the heartbeat interval, and in answer
''' to a test request, whose ID it then carries in tag 112.
''' </summary>
Public Class CMessage0_Heartbeat
    Inherits CMessage

    Public Sub New(ByVal nSendToType As enuSendTo, ByVal sSendTo As String, ByVal bTestRequestReply As Boolean, ByVal sTestReqID As String)
        MyBase.New(nSendToType, sSendTo, If(bTestRequestReply, Field("112", sTestReqID), ""))
    End Sub

    Friend Sub New(ByVal sMessage As String, ByVal bReceived As Boolean)
        MyBase.New(sMessage, bReceived)
    End Sub

    Public Overrides ReadOnly Property MsgType() As String
        Get
            Return "0"
        End Get
    End Property

    Public Overrides ReadOnly Property Name() As String
        Get
            Return "0-Heartbeat"
        End Get
    End Property

End Class
