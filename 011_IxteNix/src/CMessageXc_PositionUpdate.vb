' Wraps a received position update and builds its CGXTPosition once, in the constructor, from the
' message's XML. Every read of Position returns that same object, and no public constructor exists
' to build one for sending.
Option Explicit On

''' <summary>
''' Position update (35=Xc): a position that changed, as a Position element in tag 213.
''' </summary>
Public Class CMessageXc_PositionUpdate
    Inherits CMessage

    Private ReadOnly moPosition As CGXTPosition

    Friend Sub New(ByVal sMessage As String, ByVal bReceived As Boolean)
        MyBase.New(sMessage, bReceived)
        moPosition = New CGXTPosition(XmlData(), "", "", "")
    End Sub

    Public Overrides ReadOnly Property MsgType() As String
        Get
            Return "Xc"
        End Get
    End Property

    Public Overrides ReadOnly Property Name() As String
        Get
            Return "Xc-PositionUpdate"
        End Get
    End Property

    Public ReadOnly Property Position() As CGXTPosition
        Get
            Return moPosition
        End Get
    End Property

End Class
