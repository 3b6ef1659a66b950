Option Explicit On

''' <summary>
''' Test request (35=1): asks the other side for a heartbeat that carries back the ID in tag 112.
''' </summary>
Public Class CMessage1_TestRequest
    Inherits CMessage

    Public Sub New(ByVal nSendToType As enuSendTo, ByVal sSendTo As String, ByVal sTestReqID As String)
        MyBase.New(nSendToType, sSendTo, Field("112", sTestReqID))
    End Sub

    Friend Sub New(ByVal sMessage As String, ByVal bReceived As Boolean)
        MyBase.New(sMessage, bReceived)
    End Sub

    Public Overrides ReadOnly Property MsgType() As String
        Get
            Return "1"
        End Get
    End Property

    Public Overrides ReadOnly Property Name() As String
        Get
            Return "1-TestRequest"
        End Get
    End Property

    Public ReadOnly Property MsgId() As String
        Get
            Return GetField("112")
        End Get
    End Property

End Class
