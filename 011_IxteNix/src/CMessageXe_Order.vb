Option Explicit On

''' <summary>
''' Order (35=Xe): an order the server reports on its own, such as the new order of a replace or an
''' order placed elsewhere for the account, as an Order element in tag 213.
''' </summary>
Public Class CMessageXe_Order
    Inherits CMessage

    Private ReadOnly moOrder As CGXTOrder

    Friend Sub New(ByVal sMessage As String, ByVal bReceived As Boolean)
        MyBase.New(sMessage, bReceived)
        moOrder = New CGXTOrder(XmlData())
    End Sub

    Public Overrides ReadOnly Property MsgType() As String
        Get
            Return "Xe"
        End Get
    End Property

    Public Overrides ReadOnly Property Name() As String
        Get
            Return "Xe-Order"
        End Get
    End Property

    Public ReadOnly Property Order() As CGXTOrder
        Get
            Return moOrder
        End Get
    End Property

End Class
