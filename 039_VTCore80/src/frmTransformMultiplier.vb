''' <summary>
''' The chart's Edit Transform Multiplier: the four multipliers of a transform (height, radius,
''' body and roof colour) in a CTransformMultiplier.
''' </summary>
<ComClass(frmTransformMultiplierClassID, frmTransformMultiplierInterfaceID)>
Public Class frmTransformMultiplier
    Inherits VTBase80.frmBase

    Private ReadOnly lblHeight As New Label With {.Location = New Point(8, 12), .AutoSize = True}
    Private ReadOnly txtHeight As New TextBox With {.Location = New Point(120, 8), .Width = 70}
    Private ReadOnly lblRadius As New Label With {.Location = New Point(8, 40), .AutoSize = True}
    Private ReadOnly txtRadius As New TextBox With {.Location = New Point(120, 36), .Width = 70}
    Private ReadOnly lblBodyColor As New Label With {.Location = New Point(8, 68), .AutoSize = True}
    Private ReadOnly txtBodyColor As New TextBox With {.Location = New Point(120, 64), .Width = 70}
    Private ReadOnly lblRoofColor As New Label With {.Location = New Point(8, 96), .AutoSize = True}
    Private ReadOnly txtRoofColor As New TextBox With {.Location = New Point(120, 92), .Width = 70}
    ''' <summary>
    ''' DialogResult stays None, so a click doesn't close the dialog by itself; cmdOK_Click sets OK
    ''' only once all four boxes hold numbers. Enter takes the same path because cmdOK is the
    ''' AcceptButton.
    ''' </summary>
    Private WithEvents cmdOK As New Button With {.Location = New Point(36, 126), .DialogResult = DialogResult.None}
    ''' <summary>
    ''' Cancel, or Esc through CancelButton, closes the dialog with DialogResult.Cancel, so
    ''' EditMultiplier returns False.
    ''' </summary>
    Private ReadOnly cmdCancel As New Button With {.Location = New Point(118, 126), .DialogResult = DialogResult.Cancel}

    Public Sub New()
        FormBorderStyle = FormBorderStyle.FixedDialog
        MaximizeBox = False
        MinimizeBox = False
        StartPosition = FormStartPosition.CenterParent
        ClientSize = New Size(200, 160)
        Controls.AddRange(New Control() {lblHeight, txtHeight, lblRadius, txtRadius, lblBodyColor, txtBodyColor, lblRoofColor, txtRoofColor, cmdOK, cmdCancel})
        AcceptButton = cmdOK
        CancelButton = cmdCancel
    End Sub

    Protected Overrides Sub TranslateForm()
        lblHeight.Text = TL("Height:")
        lblRadius.Text = TL("Radius:")
        lblBodyColor.Text = TL("Body colour:")
        lblRoofColor.Text = TL("Roof colour:")
        cmdOK.Text = TL("&OK")
        cmdCancel.Text = TL("&Cancel")
    End Sub

    ''' <summary>
    ''' Shows the transform's multipliers; on OK they go into oMultiplier. True when one changed.
    ''' </summary>
    Public Function EditMultiplier(ByVal oMultiplier As CTransformMultiplier) As Boolean
        Text = TL("Transform Multiplier - %1", oMultiplier.Transform)
        txtHeight.Text = oMultiplier.Height.ToString
        txtRadius.Text = oMultiplier.Radius.ToString
        txtBodyColor.Text = oMultiplier.BodyColor.ToString
        txtRoofColor.Text = oMultiplier.RoofColor.ToString
        ' Any result other than OK returns before the four assignments, which leaves oMultiplier
        ' untouched.
        If ShowDialog() <> DialogResult.OK Then Return False
        ' Each box's text already passed Single.TryParse in cmdOK_Click, since OK can't be set
        ' otherwise.
        oMultiplier.Height = CSng(txtHeight.Text)
        oMultiplier.Radius = CSng(txtRadius.Text)
        oMultiplier.BodyColor = CSng(txtBodyColor.Text)
        oMultiplier.RoofColor = CSng(txtRoofColor.Text)
        ' The result is whatever oMultiplier.Dirty reports after the four assignments; no value is
        ' compared here.
        Return oMultiplier.Dirty
    End Function

    ''' <summary>
    ''' A value that isn't a number gives its message and keeps the dialog open.
    ''' </summary>
    Private Sub cmdOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdOK.Click
        Dim fValue As Single
        ' The boxes are checked in this order, so the first bad one is reported and focused. For
        ' example, height "2" and radius "x" stop at the radius box, and the dialog stays open.
        For Each txtValue As TextBox In {txtHeight, txtRadius, txtBodyColor, txtRoofColor}
            If Not Single.TryParse(txtValue.Text, fValue) Then
                MsgBox(TL("Please enter a number for each multiplier."), MsgBoxStyle.Exclamation, TL("Invalid value"))
                txtValue.Focus()
                Exit Sub
            End If
        Next
        ' Setting DialogResult on the modal form closes it, and ShowDialog in EditMultiplier then
        ' returns OK.
        DialogResult = DialogResult.OK
    End Sub

End Class
