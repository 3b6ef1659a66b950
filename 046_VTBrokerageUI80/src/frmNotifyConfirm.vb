''' <summary>
''' The window in which a paper account asks the user to confirm an order notification.
''' </summary>
Public Class frmNotifyConfirm
    Inherits Form

    Public Sub New()
        MakeDialog(Me, TL("Confirm Notification"), 2)
    End Sub

End Class
