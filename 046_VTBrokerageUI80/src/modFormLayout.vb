''' <summary>
''' Building the broker dialogs in code: labelled fields down a column and an OK/Cancel row.
''' </summary>
Friend Module modFormLayout

    Friend Const ROW_HEIGHT As Integer = 26
    Friend Const LABEL_WIDTH As Integer = 130
    Friend Const FIELD_WIDTH As Integer = 200

    ''' <summary>
    ''' Puts a label and the control on row nRow of the form and returns the control.
    ''' </summary>
    Friend Function AddField(Of T As Control)(ByVal oForm As Control, ByVal nRow As Integer, ByVal sLabel As String, ByVal oControl As T) As T
        Dim oLabel As New Label

        oLabel.Text = sLabel
        oLabel.SetBounds(10, 12 + nRow * ROW_HEIGHT, LABEL_WIDTH, 20)
        oControl.SetBounds(15 + LABEL_WIDTH, 10 + nRow * ROW_HEIGHT, FIELD_WIDTH, 22)
        oForm.Controls.Add(oLabel)
        oForm.Controls.Add(oControl)
        Return oControl
    End Function

    ''' <summary>
    ''' A combo box that lists the values of an enum and can only take one of them.
    ''' </summary>
    Friend Function EnumCombo(ByVal aValues As Array) As ComboBox
        Dim oCombo As New ComboBox

        oCombo.DropDownStyle = ComboBoxStyle.DropDownList
        For Each oValue As Object In aValues
            oCombo.Items.Add(oValue)
        Next
        Return oCombo
    End Function

    ''' <summary>
    ''' Sizes the form as a dialog for nRows rows and adds OK and Cancel under them.
    ''' </summary>
    Friend Sub MakeDialog(ByVal oForm As Form, ByVal sTitle As String, ByVal nRows As Integer)
        Dim oOK As New Button
        Dim oCancel As New Button
        Dim nTop As Integer = 20 + nRows * ROW_HEIGHT

        oForm.Text = sTitle
        oForm.FormBorderStyle = FormBorderStyle.FixedDialog
        oForm.MaximizeBox = False
        oForm.MinimizeBox = False
        oForm.ShowInTaskbar = False
        oForm.StartPosition = FormStartPosition.CenterParent
        oForm.ClientSize = New Size(30 + LABEL_WIDTH + FIELD_WIDTH, nTop + 40)

        oOK.Text = TL("OK")
        oOK.Name = "cmdOK"
        oOK.DialogResult = DialogResult.OK
        oOK.SetBounds(oForm.ClientSize.Width - 180, nTop, 80, 26)
        oCancel.Text = TL("Cancel")
        oCancel.Name = "cmdCancel"
        oCancel.DialogResult = DialogResult.Cancel
        oCancel.SetBounds(oForm.ClientSize.Width - 90, nTop, 80, 26)
        oForm.Controls.Add(oOK)
        oForm.Controls.Add(oCancel)
        oForm.AcceptButton = oOK
        oForm.CancelButton = oCancel
    End Sub

    ''' <summary>
    ''' The number in a text box, or dDefault when it holds none.
    ''' </summary>
    Friend Function NumberOf(ByVal oText As TextBox, ByVal dDefault As Double) As Double
        Dim dValue As Double
        If Double.TryParse(oText.Text, dValue) Then Return dValue
        Return dDefault
    End Function

End Module
