''' <summary>
''' What CSecurity hands to the handlers of its Authorize events, one per licence check: the
''' challenge bytes of that check and whether it was authorized. Nothing in this class authorizes
''' a check; Authorized stays False unless the licence handling grants it.
''' </summary>
Public Class CSecurityDescriptor

    Private ReadOnly mabKey() As Byte
    Private mbAuthorized As Boolean

    Public Sub New(ByVal abKey() As Byte)
        mabKey = abKey
    End Sub

    Public ReadOnly Property Key() As Byte()
        Get
            Return mabKey
        End Get
    End Property

    Public Function Authorized() As Boolean
        Return mbAuthorized
    End Function

End Class
