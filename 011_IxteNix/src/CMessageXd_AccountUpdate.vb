Option Explicit On

''' <summary>
''' Account update (35=Xd): an account whose balances changed, as an Account element in tag 213.
''' </summary>
Public Class CMessageXd_AccountUpdate
    Inherits CMessage

    Private ReadOnly moAccount As CGXTAccount

    Friend Sub New(ByVal sMessage As String, ByVal bReceived As Boolean)
        MyBase.New(sMessage, bReceived)
        moAccount = New CGXTAccount(XmlData())
    End Sub

    Public Overrides ReadOnly Property MsgType() As String
        Get
            Return "Xd"
        End Get
    End Property

    Public Overrides ReadOnly Property Name() As String
        Get
            Return "Xd-AccountUpdate"
        End Get
    End Property

    Public ReadOnly Property AccountObject() As CGXTAccount
        Get
            Return moAccount
        End Get
    End Property

End Class
