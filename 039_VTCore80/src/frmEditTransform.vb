''' <summary>
''' Edit > Transform: the world's transform (the process library's goTransform), the timeframe the
''' world shows and, when set, the date it stands at (the analysis then votes as of that date).
''' </summary>
<ComClass(frmEditTransformClassID, frmEditTransformInterfaceID)>
Public Class frmEditTransform
    Inherits VTBase80.frmBase

    Private ReadOnly lblTimeframe As New Label With {.Location = New Point(8, 12), .AutoSize = True}
    Private ReadOnly cmbTimeframe As New ComboBox With {.Location = New Point(110, 8), .Width = 150, .DropDownStyle = ComboBoxStyle.DropDownList}
    Private WithEvents chkOffset As New CheckBox With {.Location = New Point(8, 42), .AutoSize = True}
    Private ReadOnly dtpOffset As New DateTimePicker With {.Location = New Point(110, 40), .Width = 150, .Format = DateTimePickerFormat.Short}
    Private ReadOnly cmdOK As New Button With {.Location = New Point(98, 76), .DialogResult = DialogResult.OK}
    Private ReadOnly cmdCancel As New Button With {.Location = New Point(180, 76), .DialogResult = DialogResult.Cancel}

    ''' <summary>
    ''' This list is index-aligned with cmbTimeframe. The transform's own timeframe is placed at 0
    ''' when the profile lacks it.
    ''' </summary>
    Private ReadOnly mcolPeriods As New List(Of VTUtility80.CPeriod)

    Public Sub New()
        FormBorderStyle = FormBorderStyle.FixedDialog
        MaximizeBox = False
        MinimizeBox = False
        StartPosition = FormStartPosition.CenterParent
        ClientSize = New Size(268, 110)
        Controls.AddRange(New Control() {lblTimeframe, cmbTimeframe, chkOffset, dtpOffset, cmdOK, cmdCancel})
        AcceptButton = cmdOK
        CancelButton = cmdCancel
    End Sub

    Protected Overrides Sub TranslateForm()
        Text = TL("Transform")
        lblTimeframe.Text = TL("Timeframe:")
        chkOffset.Text = TL("As of:")
        cmdOK.Text = TL("&OK")
        cmdCancel.Text = TL("&Cancel")
    End Sub

    ''' <summary>
    ''' Shows the transform (the profile's timeframes to choose from, and its own); on OK it takes
    ''' the timeframe and date chosen. True on OK.
    ''' </summary>
    Public Function EditTransform(ByVal oTransform As VTProcess80.CTransform) As Boolean
        Dim aoPeriods() As VTUtility80.CPeriod = Nothing
        ' The list and combo are filled here without being cleared, so each instance is set up for
        ' one EditTransform call. When LoadPCs fails, only the transform's own timeframe is
        ' offered.
        If goGlobals.Utility.LoadPCs(aoPeriods) Then mcolPeriods.AddRange(aoPeriods)
        ' A match needs both periodicity and compression, so Minute 5 does not match Minute 15.
        Dim nIndex As Integer = mcolPeriods.FindIndex(Function(o) o.Periodicity = oTransform.Periodicity AndAlso o.Compression = oTransform.Compression)
        If nIndex < 0 Then
            ' Inserting at the front makes the transform's timeframe item 0, the one selected.
            mcolPeriods.Insert(0, New VTUtility80.CPeriod(oTransform.Periodicity, oTransform.Compression))
            nIndex = 0
        End If
        For Each oPeriod As VTUtility80.CPeriod In mcolPeriods
            cmbTimeframe.Items.Add(VTUtility80.CPeriod.GetDescription(oPeriod, VTUtility80.CPeriod.enuCPeriodDescription.enuNiceCaseTL))
        Next
        cmbTimeframe.SelectedIndex = nIndex
        chkOffset.Checked = oTransform.OffsetEnabled
        ' Nothing for a Date is Date.MinValue. When no offset date is stored, the picker keeps its
        ' own initial value.
        If oTransform.OffsetDate <> Nothing Then dtpOffset.Value = oTransform.OffsetDate
        ' The enabled state is set here because CheckedChanged does not fire when Checked keeps
        ' its value.
        dtpOffset.Enabled = chkOffset.Checked
        ' On Cancel, the transform is left untouched.
        If ShowDialog() <> DialogResult.OK Then Return False

        oTransform.Periodicity = mcolPeriods(cmbTimeframe.SelectedIndex).Periodicity
        oTransform.Compression = mcolPeriods(cmbTimeframe.SelectedIndex).Compression
        oTransform.OffsetEnabled = chkOffset.Checked
        ' Only the date part is kept; when the box is unchecked, Date.MinValue is stored.
        oTransform.OffsetDate = If(chkOffset.Checked, dtpOffset.Value.Date, Nothing)
        Return True
    End Function

    Private Sub chkOffset_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chkOffset.CheckedChanged
        ' The date can be picked only while "As of" is checked.
        dtpOffset.Enabled = chkOffset.Checked
    End Sub

End Class
