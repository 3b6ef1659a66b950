' Builds a logout to send, with optional text, or wraps a received one, and reports through
' LogInMainAccountFile the choice made when it was built.
Option Explicit On

''' <summary>
''' Logout (35=5), with an optional reason in tag 58.
''' </summary>
Public Class CMessage5_Logout
    Inherits CMessage

    ''' <summary>
    ''' Set only by the four-argument constructor; the short constructor and the received one leave
    ''' it False.
    ''' </summary>
    Private ReadOnly mbLogInMainAccountFile As Boolean

    Public Sub New(ByVal nSendToType As enuSendTo, ByVal sSendTo As String)
        Me.New(nSendToType, sSendTo, "", False)
    End Sub

    ''' <summary>
    ''' bLogInMainAccountFile puts the logout in the account's main log file too.
    ''' </summary>
    Public Sub New(ByVal nSendToType As enuSendTo, ByVal sSendTo As String, ByVal sText As String, ByVal bLogInMainAccountFile As Boolean)
        ' Empty text adds no tag 58 at all. A Nothing text throws here, because Length is read
        ' before the check.
        MyBase.New(nSendToType, sSendTo, If(sText.Length > 0, Field("58", sText), ""))
        mbLogInMainAccountFile = bLogInMainAccountFile
    End Sub

    Friend Sub New(ByVal sMessage As String, ByVal bReceived As Boolean)
        MyBase.New(sMessage, bReceived)
    End Sub

    Public Overrides ReadOnly Property MsgType() As String
        Get
            Return "5"
        End Get
    End Property

    Public Overrides ReadOnly Property Name() As String
        Get
            Return "5-Logout"
        End Get
    End Property

    Public Overrides ReadOnly Property LogInMainAccountFile() As Boolean
        Get
            Return mbLogInMainAccountFile
        End Get
    End Property

End Class
