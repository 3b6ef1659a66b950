''' <summary>
''' Asked when the user closes the main window while the ini option Options/ConfirmClose is on:
''' Yes closes the program, No keeps it open. "Do not ask again" turns the question off.
''' </summary>
Public Class frmConfirmClose
    Inherits VTBase80.frmBase

    Friend WithEvents lblMessage As System.Windows.Forms.Label
    Friend WithEvents chkDoNotAskAgain As System.Windows.Forms.CheckBox
    Friend WithEvents cmdYes As System.Windows.Forms.Button
    Friend WithEvents cmdNo As System.Windows.Forms.Button

    Public Sub New()
        MyBase.New()
        lblMessage = New System.Windows.Forms.Label
        chkDoNotAskAgain = New System.Windows.Forms.CheckBox
        cmdYes = New System.Windows.Forms.Button
        cmdNo = New System.Windows.Forms.Button
        SuspendLayout()
        lblMessage.Name = "lblMessage"
        chkDoNotAskAgain.Name = "chkDoNotAskAgain"
        cmdYes.Name = "cmdYes"
        cmdNo.Name = "cmdNo"
        lblMessage.SetBounds(12, 12, 300, 36)
        chkDoNotAskAgain.SetBounds(12, 52, 300, 20)
        cmdYes.SetBounds(156, 80, 75, 24)
        cmdYes.DialogResult = System.Windows.Forms.DialogResult.Yes
        cmdNo.SetBounds(237, 80, 75, 24)
        cmdNo.DialogResult = System.Windows.Forms.DialogResult.No
        Controls.AddRange(New System.Windows.Forms.Control() {lblMessage, chkDoNotAskAgain, cmdYes, cmdNo})
        AcceptButton = cmdYes
        CancelButton = cmdNo
        FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        MaximizeBox = False
        MinimizeBox = False
        ShowInTaskbar = False
        StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        ClientSize = New System.Drawing.Size(324, 114)
        Name = "frmConfirmClose"
        ResumeLayout(False)
    End Sub

    ''' <summary>
    ''' True when the user ticked "Do not ask again".
    ''' </summary>
    Public ReadOnly Property DoNotAskAgain() As Boolean
        Get
            Return chkDoNotAskAgain.Checked
        End Get
    End Property

    Protected Overrides Sub TranslateForm()
        Text = TL("Exit %1", Application.ProductName)
        lblMessage.Text = TL("Are you sure you want to exit %1?", Application.ProductName)
        chkDoNotAskAgain.Text = TL("&Do not ask again")
        cmdYes.Text = TL("&Yes")
        cmdNo.Text = TL("&No")
    End Sub

End Class
