''' <summary>
''' Base of the program's user controls. Such a control is not put on its form by the designer: the
''' form holds a hidden label as placeholder, and SetControlSize puts the control where the label
''' stands. The control translates its captions (TranslateForm) when it loads.
''' </summary>
Public Class ctlBase
    Inherits System.Windows.Forms.UserControl

    Protected Overridable Sub TranslateForm()
    End Sub

    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        TranslateForm()
        MyBase.OnLoad(e)
    End Sub

    ''' <summary>
    ''' Takes the placeholder's place: same parent, bounds, docking, anchoring and tab order.
    ''' </summary>
    Public Sub SetControlSize(ByVal oPlaceholder As System.Windows.Forms.Control)
        Parent = oPlaceholder.Parent
        Bounds = oPlaceholder.Bounds
        Dock = oPlaceholder.Dock
        Anchor = oPlaceholder.Anchor
        TabIndex = oPlaceholder.TabIndex
        Visible = True
        BringToFront()
    End Sub

End Class
