Option Strict On

Partial Class frmBlockGA

    Private mbBlockReadOnly As Boolean

    ''' <summary>True shows the block's settings without letting them change (OK then cancels).</summary>
    Public Property BlockReadOnly() As Boolean
        Get
            Return mbBlockReadOnly
        End Get
        Set(ByVal value As Boolean)
            mbBlockReadOnly = value
        End Set
    End Property

End Class
