Option Explicit On

''' <summary>
''' E-mail (35=C), the way client and server pass notices, requests and their answers: tag 147 the
''' subject, tag 164 the thread (the ID of the first e-mail; an answer keeps it and puts "Re: "
''' before the subject) and tag 58, the single line of text (33=1), the data.
''' </summary>
Public Class CMessageC_EMail
    Inherits CMessage

    Public Sub New(ByVal nSendToType As enuSendTo, ByVal sSendTo As String, ByVal sSubject As String, ByVal sEMailThreadID As String)
        Me.New(nSendToType, sSendTo, sSubject, sEMailThreadID, "", enuSendTo.enuNotSet, Nothing)
    End Sub

    ''' <summary>
    ''' nSendToTypeSend and sSendToSend tell a server where to pass the e-mail on.
    ''' </summary>
    Public Sub New(ByVal nSendToType As enuSendTo, ByVal sSendTo As String, ByVal sSubject As String, ByVal sEMailThreadID As String, ByVal sData As String, ByVal nSendToTypeSend As enuSendTo, ByVal sSendToSend As String)
        MyBase.New(nSendToType, sSendTo, Field("164", sEMailThreadID) & Field("147", sSubject) & Field("33", "1") & Field("58", sData))
        SetSendToSend(nSendToTypeSend, sSendToSend)
    End Sub

    Friend Sub New(ByVal sMessage As String, ByVal bReceived As Boolean)
        MyBase.New(sMessage, bReceived)
    End Sub

    Public Overrides ReadOnly Property MsgType() As String
        Get
            Return "C"
        End Get
    End Property

    Public Overrides ReadOnly Property Name() As String
        Get
            Return "C-EMail"
        End Get
    End Property

    Public Overrides ReadOnly Property StoreForResend() As Boolean
        Get
            Return True
        End Get
    End Property

    Public Overrides Function ToStringFixViewer(ByVal bVerbose As Boolean) As String
        Return ToStringBase(Subject & TIIf(bVerbose, vbCrLf & Data, ""))
    End Function

    Public ReadOnly Property Subject() As String
        Get
            Return GetField("147")
        End Get
    End Property

    Public ReadOnly Property Data() As String
        Get
            Return GetField("58")
        End Get
    End Property

End Class
