Option Explicit On

''' <summary>
''' Accounts (35=Xb), sent by the server after logon: the user's accounts with their positions and
''' orders of the day. The XML in tag 213 is an Accounts element holding one Account element for
''' each.
''' </summary>
Public Class CMessageXb_Accounts
    Inherits CMessage

    Private ReadOnly mcolAccounts As New Dictionary(Of String, CGXTAccount)

    Friend Sub New(ByVal sMessage As String, ByVal bReceived As Boolean)
        MyBase.New(sMessage, bReceived)
        Dim oAccount As CGXTAccount
        For Each oNode As System.Xml.XmlNode In XmlData().SelectNodes("Account")
            oAccount = New CGXTAccount(oNode)
            mcolAccounts(oAccount.AccountNumber) = oAccount
        Next
    End Sub

    Public Overrides ReadOnly Property MsgType() As String
        Get
            Return "Xb"
        End Get
    End Property

    Public Overrides ReadOnly Property Name() As String
        Get
            Return "Xb-Accounts"
        End Get
    End Property

    ''' <summary>
    ''' By account number.
    ''' </summary>
    Public ReadOnly Property Accounts() As Dictionary(Of String, CGXTAccount)
        Get
            Return mcolAccounts
        End Get
    End Property

End Class
