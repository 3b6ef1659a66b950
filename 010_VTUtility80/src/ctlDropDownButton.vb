''' <summary>
''' A button with a drop-down arrow beside it: a click on the button raises Click, a click on the
''' arrow raises DropdownClick (the owner fills the context menu and calls ShowContextMenu).
''' </summary>
Public Class ctlDropDownButton
    Inherits UserControl

    Private Const ARROW_WIDTH As Integer = 16

    Private WithEvents moButton As Button
    Private WithEvents moArrow As Button

    Public Event DropdownClick As EventHandler

    Public Sub New()
        moButton = New Button With {.Dock = DockStyle.Fill, .FlatStyle = FlatStyle.System}
        moArrow = New Button With {.Dock = DockStyle.Right, .Width = ARROW_WIDTH, .Text = "v", .FlatStyle = FlatStyle.System}
        Controls.Add(moButton)
        Controls.Add(moArrow)
    End Sub

    ''' <summary>
    ''' The text of the button.
    ''' </summary>
    Public Property ButtonText() As String
        Get
            Return moButton.Text
        End Get
        Set(ByVal Value As String)
            moButton.Text = Value
        End Set
    End Property

    Public Property TextAlign() As ContentAlignment
        Get
            Return moButton.TextAlign
        End Get
        Set(ByVal Value As ContentAlignment)
            moButton.TextAlign = Value
        End Set
    End Property

    ''' <summary>
    ''' Shows the control's context menu under it.
    ''' </summary>
    Public Sub ShowContextMenu()
        If ContextMenu IsNot Nothing Then ContextMenu.Show(Me, New Point(0, Height))
    End Sub

    Private Sub moButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles moButton.Click
        OnClick(e)
    End Sub

    Private Sub moArrow_Click(ByVal sender As Object, ByVal e As EventArgs) Handles moArrow.Click
        RaiseEvent DropdownClick(Me, e)
    End Sub

End Class
