''' <summary>
''' Asks for a time frame to add: its periodicity and compression, the bars to load, and whether
''' the strategies analyze it (chkVote, hidden by callers that do not ask).
''' </summary>
<ComClass(frmDataPeriodsAddClassID, frmDataPeriodsAddInterfaceID)>
Public Class frmDataPeriodsAdd
    Inherits VTBase80.frmBase

    ''' <summary>
    ''' The order of this array is the order of cmbPeriodicity's items. The constructor adds one
    ''' description per entry, and GetPeriod maps the selected index straight back through this
    ''' array, so the two must stay aligned. Inserting an entry shifts every index after it.
    ''' </summary>
    Private Shared ReadOnly manPeriodicities() As enuPeriodicity = {enuPeriodicity.Tick, enuPeriodicity.Minute, enuPeriodicity.Daily, enuPeriodicity.Weekly, enuPeriodicity.Monthly, enuPeriodicity.Quarterly, enuPeriodicity.Yearly}

    Private ReadOnly lblPeriodicity As New Label With {.Location = New Point(8, 12), .AutoSize = True}
    Private ReadOnly cmbPeriodicity As New ComboBox With {.Location = New Point(120, 8), .Width = 140, .DropDownStyle = ComboBoxStyle.DropDownList}
    Private ReadOnly lblCompression As New Label With {.Location = New Point(8, 42), .AutoSize = True}
    Private ReadOnly txtCompression As New TextBox With {.Location = New Point(120, 38), .Width = 60, .Text = "1"}
    Private ReadOnly lblBars As New Label With {.Location = New Point(8, 72), .AutoSize = True}
    Private ReadOnly txtBars As New TextBox With {.Location = New Point(120, 68), .Width = 60, .Text = "500"}
    Friend ReadOnly chkVote As New CheckBox With {.Location = New Point(8, 98), .AutoSize = True}
    ''' <summary>
    ''' With DialogResult None, a click does not close the dialog by itself. cmdOK_Click sets OK
    ''' only after both fields pass, and because this is the AcceptButton, Enter goes through the
    ''' same checks.
    ''' </summary>
    Private WithEvents cmdOK As New Button With {.Location = New Point(104, 128), .DialogResult = DialogResult.None}
    Private ReadOnly cmdCancel As New Button With {.Location = New Point(186, 128), .DialogResult = DialogResult.Cancel}

    Public Sub New()
        FormBorderStyle = FormBorderStyle.FixedDialog
        MaximizeBox = False
        MinimizeBox = False
        StartPosition = FormStartPosition.CenterParent
        ClientSize = New Size(272, 162)
        Controls.AddRange(New Control() {lblPeriodicity, cmbPeriodicity, lblCompression, txtCompression, lblBars, txtBars, chkVote, cmdOK, cmdCancel})
        AcceptButton = cmdOK
        CancelButton = cmdCancel
        ' Each description is built with compression 1, so the combo lists plain periodicities.
        ' The compression typed below is applied only when GetPeriod builds the CPeriod.
        For Each nPeriodicity As enuPeriodicity In manPeriodicities
            cmbPeriodicity.Items.Add(VTUtility80.CPeriod.GetDescription(nPeriodicity, 1, VTUtility80.CPeriod.enuCPeriodDescription.enuNiceCaseTL))
        Next
        ' Daily is found by its position in the array rather than a fixed index, so the default
        ' stays right if the array order changes.
        cmbPeriodicity.SelectedIndex = Array.IndexOf(manPeriodicities, enuPeriodicity.Daily)
    End Sub

    Protected Overrides Sub TranslateForm()
        Text = TL("Add Timeframe")
        lblPeriodicity.Text = TL("Periodicity:")
        lblCompression.Text = TL("Compression:")
        lblBars.Text = TL("Bars to load:")
        chkVote.Text = TL("Analyze strategies")
        cmdOK.Text = TL("&OK")
        cmdCancel.Text = TL("&Cancel")
    End Sub

    ''' <summary>
    ''' Shows the dialog; on OK gives the time frame, the bars to load and the strategies choice.
    ''' </summary>
    Public Function GetPeriod(ByRef oPeriod As VTUtility80.CPeriod, ByRef nBarsLoaded As Integer, ByRef bStrategies As Boolean) As Boolean
        If ShowDialog() <> DialogResult.OK Then Return False
        ' These conversions rely on cmdOK_Click having accepted both texts. Compression was
        ' limited to 1 through Short.MaxValue, so CShort cannot overflow: for example, 32768 is
        ' refused there before it can reach this line.
        oPeriod = New VTUtility80.CPeriod(manPeriodicities(cmbPeriodicity.SelectedIndex), CShort(txtCompression.Text))
        nBarsLoaded = CInt(txtBars.Text)
        bStrategies = chkVote.Checked
        Return True
    End Function

    ''' <summary>
    ''' An empty or bad compression or bar count gives its message and keeps the dialog open.
    ''' </summary>
    Private Sub cmdOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdOK.Click
        Dim nValue As Integer
        ' The upper bound matches the CShort in GetPeriod. Empty text, non-numbers, 0 and
        ' negatives all fail here, and Exit Sub leaves DialogResult as None so the dialog stays
        ' open.
        If Not Integer.TryParse(txtCompression.Text, nValue) OrElse nValue < 1 OrElse nValue > Short.MaxValue Then
            MsgBox(TL("Please enter a compression of 1 or more."), MsgBoxStyle.Exclamation, TL("Invalid value"))
            Exit Sub
        End If
        ' Only a lower bound applies, so any Integer from 1 up is accepted. GetPeriod later
        ' converts the same text again with CInt.
        If Not Integer.TryParse(txtBars.Text, nValue) OrElse nValue < 1 Then
            MsgBox(TL("Please enter the number of bars to load (1 or more)."), MsgBoxStyle.Exclamation, TL("Invalid value"))
            Exit Sub
        End If
        ' Setting DialogResult closes the modal dialog, and ShowDialog in GetPeriod then returns
        ' OK.
        DialogResult = DialogResult.OK
    End Sub

End Class
