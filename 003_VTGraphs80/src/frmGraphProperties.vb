''' <summary>
''' The properties of a graph drawn on the chart (its menu's Properties, a double click on it): its
''' colour, its line's style and, for a text, the text. OK applies them to the graph.
''' </summary>
Public Class frmGraphProperties
    Inherits Form

    ''' <summary>
    ''' cmdColor is declared WithEvents so that cmdColor_Click handles it. The chosen colour is held
    ''' only as lblColor's BackColor, and EditGraph reads it back from there after OK.
    ''' </summary>
    Friend WithEvents cmdColor As New Button
    Friend lblColor As New Label
    Friend cboStyle As New ComboBox
    Friend txtText As New TextBox
    Friend WithEvents cmdOK As New Button
    Friend cmdCancel As New Button
    ''' <summary>
    ''' One ColorDialog serves the whole form. It opens at the label's current colour each time.
    ''' </summary>
    Private ReadOnly moColors As New ColorDialog

    Public Sub New()
        Text = TL("Properties")
        FormBorderStyle = FormBorderStyle.FixedDialog
        MinimizeBox = False
        MaximizeBox = False
        ShowInTaskbar = False
        StartPosition = FormStartPosition.CenterParent
        ClientSize = New Size(260, 130)
        lblColor.SetBounds(12, 12, 60, 23)
        lblColor.BorderStyle = BorderStyle.FixedSingle
        cmdColor.SetBounds(80, 12, 80, 23)
        cmdColor.Text = TL("&Colour...")
        cboStyle.SetBounds(12, 44, 148, 23)
        cboStyle.DropDownStyle = ComboBoxStyle.DropDownList
        ' EditGraph maps between these items and enuLineStyle by position: SelectedIndex is set to
        ' CInt of the style and cast back after OK. Inserting or reordering an item therefore
        ' changes which style is saved.
        cboStyle.Items.AddRange(New Object() {TL("Solid"), TL("Dash"), TL("Dot"), TL("Dash Dot"), TL("Dash Dot Dot")})
        txtText.SetBounds(12, 74, 236, 23)
        cmdOK.SetBounds(92, 100, 75, 23)
        cmdOK.Text = TL("OK")
        cmdCancel.SetBounds(173, 100, 75, 23)
        cmdCancel.Text = TL("Cancel")
        ' Cancel closes the dialog through its own DialogResult. OK instead sets the form's
        ' DialogResult in cmdOK_Click.
        cmdCancel.DialogResult = DialogResult.Cancel
        Controls.AddRange(New Control() {lblColor, cmdColor, cboStyle, txtText, cmdOK, cmdCancel})
        AcceptButton = cmdOK
        CancelButton = cmdCancel
    End Sub

    ''' <summary>
    ''' Shows the graph's properties; True when OK applied them.
    ''' </summary>
    Public Function EditGraph(ByVal oGraph As CDrawTrendline, ByVal oOwner As IWin32Window) As Boolean
        Dim oText As CDrawText = TryCast(oGraph, CDrawText)
        ' The graph keeps its colour as an OLE integer (&HBBGGRR); FromOle here and ToOle after OK
        ' convert to and from a Color.
        lblColor.BackColor = ColorTranslator.FromOle(oGraph.Color)
        cboStyle.SelectedIndex = CInt(oGraph.LineStyle)
        ' The text box is shown only for a CDrawText. For any other graph it stays hidden and its
        ' contents are never read.
        txtText.Visible = oText IsNot Nothing
        If oText IsNot Nothing Then txtText.Text = oText.Text
        ' Any result other than OK, such as Cancel, Escape or closing the window, leaves the graph
        ' untouched. The setters below run only after OK, and each of them marks the graph dirty.
        If ShowDialog(oOwner) <> DialogResult.OK Then Return False
        oGraph.Color = ColorTranslator.ToOle(lblColor.BackColor)
        oGraph.LineStyle = CType(cboStyle.SelectedIndex, enuLineStyle)
        If oText IsNot Nothing Then oText.Text = txtText.Text
        Return True
    End Function

    Private Sub cmdColor_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdColor.Click
        moColors.Color = lblColor.BackColor
        If moColors.ShowDialog(Me) = DialogResult.OK Then lblColor.BackColor = moColors.Color
    End Sub

    Private Sub cmdOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdOK.Click
        ' Setting DialogResult on a modal form closes it and makes ShowDialog return OK.
        DialogResult = DialogResult.OK
    End Sub

End Class
