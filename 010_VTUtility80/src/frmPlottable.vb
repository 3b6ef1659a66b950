Imports VTBase80

''' <summary>
''' Edits a plottable: its parameter values (one box each) and its lines (colour, style, width),
''' as Initialize asks. OK takes the values into the plottable, unless a value is not a number or
''' the plottable finds its parameters invalid (ValidParameters): then its message is shown and the
''' dialog stays open with the plottable unchanged. Cancel changes nothing.
''' </summary>
Public Class frmPlottable
    Inherits VTBase80.frmBase

    Private moPlottable As CPlottableBase
    Private ReadOnly moRows As New TableLayoutPanel
    Private ReadOnly moButtons As New FlowLayoutPanel
    Private ReadOnly cmdOK As New Button
    Private ReadOnly cmdCancel As New Button
    Private ReadOnly dlgColor As New ColorDialog
    Private matxtParam() As TextBox = {}
    Private macmdColor() As Button = {}
    Private macboStyle() As ComboBox = {}
    Private manudWidth() As NumericUpDown = {}

    Public Sub New()
        MyBase.New()
        Me.Name = "frmPlottable"
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.ShowInTaskbar = False
        Me.StartPosition = FormStartPosition.CenterParent
        Me.AutoSize = True
        Me.AutoSizeMode = AutoSizeMode.GrowAndShrink

        moRows.Name = "tblSettings"
        moRows.AutoSize = True
        moRows.ColumnCount = 4
        moRows.Dock = DockStyle.Top
        moRows.Padding = New Padding(6)

        cmdOK.Name = "cmdOK"
        cmdOK.Text = "OK"
        cmdCancel.Name = "cmdCancel"
        cmdCancel.Text = "Cancel"
        cmdCancel.DialogResult = DialogResult.Cancel
        moButtons.Name = "fraButtons"
        moButtons.AutoSize = True
        moButtons.FlowDirection = FlowDirection.RightToLeft
        moButtons.Dock = DockStyle.Top
        moButtons.Controls.Add(cmdCancel)
        moButtons.Controls.Add(cmdOK)
        Me.Controls.Add(moButtons)
        Me.Controls.Add(moRows)
        Me.AcceptButton = cmdOK
        Me.CancelButton = cmdCancel
        AddHandler cmdOK.Click, AddressOf cmdOK_Click
    End Sub

    ''' <summary>
    ''' Shows the plottable's parameters (bParameters) and lines (bLines) for editing.
    ''' </summary>
    Public Sub Initialize(ByVal oPlottable As CPlottableBase, ByVal bParameters As Boolean, ByVal bLines As Boolean)
        Dim nIndex As Integer

        moPlottable = oPlottable
        Me.Text = TL("Settings for %1", oPlottable.Name)

        If bParameters Then
            ReDim matxtParam(oPlottable.NumParameters - 1)
            For nIndex = 0 To oPlottable.NumParameters - 1
                matxtParam(nIndex) = New TextBox With {.Name = "txtParam" & nIndex, .Text = oPlottable.ParameterValue(nIndex).ToString(), .Enabled = oPlottable.ParameterEditable(nIndex)}
                moRows.Controls.Add(New Label With {.Text = oPlottable.ParameterName(nIndex), .AutoSize = True, .Anchor = AnchorStyles.Left}, 0, moRows.RowCount)
                moRows.Controls.Add(matxtParam(nIndex), 1, moRows.RowCount)
                moRows.RowCount += 1
            Next
        End If

        If bLines Then
            ReDim macmdColor(oPlottable.NumLines - 1), macboStyle(oPlottable.NumLines - 1), manudWidth(oPlottable.NumLines - 1)
            For nIndex = 0 To oPlottable.NumLines - 1
                macmdColor(nIndex) = New Button With {.Name = "cmdColor" & nIndex, .BackColor = oPlottable.LineColor(nIndex), .Width = 40}
                AddHandler macmdColor(nIndex).Click, AddressOf cmdColor_Click
                macboStyle(nIndex) = New ComboBox With {.Name = "cboStyle" & nIndex, .DropDownStyle = ComboBoxStyle.DropDownList}
                macboStyle(nIndex).Items.AddRange(New Object() {TL("Solid"), TL("Dash"), TL("Dot"), TL("Dash Dot"), TL("Dash Dot Dot")})
                macboStyle(nIndex).SelectedIndex = CInt(oPlottable.LineStyle(nIndex))
                manudWidth(nIndex) = New NumericUpDown With {.Name = "nudWidth" & nIndex, .Minimum = 1, .Maximum = 10, .Width = 40, .Value = Math.Max(1, Math.Min(10, CInt(oPlottable.LineWidth(nIndex))))}
                moRows.Controls.Add(New Label With {.Text = TL("Line %1", CStr(nIndex + 1)), .AutoSize = True, .Anchor = AnchorStyles.Left}, 0, moRows.RowCount)
                moRows.Controls.Add(macmdColor(nIndex), 1, moRows.RowCount)
                moRows.Controls.Add(macboStyle(nIndex), 2, moRows.RowCount)
                moRows.Controls.Add(manudWidth(nIndex), 3, moRows.RowCount)
                moRows.RowCount += 1
            Next
        End If
    End Sub

    Private Sub cmdColor_Click(ByVal sender As Object, ByVal e As EventArgs)
        Dim cmdColor As Button = CType(sender, Button)

        dlgColor.Color = cmdColor.BackColor
        If dlgColor.ShowDialog(Me) = DialogResult.OK Then cmdColor.BackColor = dlgColor.Color
    End Sub

    Private Sub cmdOK_Click(ByVal sender As Object, ByVal e As EventArgs)
        Dim afOld(matxtParam.Length - 1) As Single
        Dim sError As String = String.Empty
        Dim nIndex As Integer

        For nIndex = 0 To matxtParam.Length - 1
            If Not IsNumeric(matxtParam(nIndex).Text) Then
                MsgBox(TL("%1 needs a numeric value.", moPlottable.ParameterName(nIndex)), MsgBoxStyle.Exclamation, Me.Text)
                Exit Sub
            End If
        Next
        For nIndex = 0 To matxtParam.Length - 1
            afOld(nIndex) = moPlottable.ParameterValue(nIndex)
            moPlottable.ParameterValue(nIndex) = CSng(matxtParam(nIndex).Text)
        Next
        If matxtParam.Length > 0 AndAlso Not moPlottable.ValidParameters(sError) Then
            For nIndex = 0 To matxtParam.Length - 1
                moPlottable.ParameterValue(nIndex) = afOld(nIndex)
            Next
            MsgBox(sError, MsgBoxStyle.Exclamation, Me.Text)
            Exit Sub
        End If

        For nIndex = 0 To macmdColor.Length - 1
            moPlottable.LineColor(nIndex) = macmdColor(nIndex).BackColor
            moPlottable.LineStyle(nIndex) = CType(macboStyle(nIndex).SelectedIndex, enuLineStyle)
            moPlottable.LineWidth(nIndex) = CShort(manudWidth(nIndex).Value)
        Next
        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub

End Class
