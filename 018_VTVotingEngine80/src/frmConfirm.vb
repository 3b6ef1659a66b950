Option Strict On
Option Explicit On

Imports VTBase80

''' <summary>
''' A Yes/No question with a "Show this message again" box: ShowDialog answers Yes or No, and
''' GetValues gives whether to show it again.
''' </summary>
Public Class frmConfirm
    Inherits VTBase80.frmBase

    Friend lblMessage As New Label
    Friend lblQuestion As New Label
    Friend chkShow As New CheckBox
    Friend cmdYes As New Button
    Friend cmdNo As New Button

    Public Sub New()
        MyBase.New()
        FormBorderStyle = FormBorderStyle.FixedDialog
        MaximizeBox = False
        MinimizeBox = False
        ShowInTaskbar = False
        StartPosition = FormStartPosition.CenterParent
        ClientSize = New Size(380, 150)
        lblMessage.SetBounds(12, 10, 356, 56)
        lblQuestion.SetBounds(12, 70, 356, 20)
        chkShow.SetBounds(12, 118, 200, 22)
        chkShow.Checked = True
        cmdYes.SetBounds(212, 116, 75, 25)
        cmdYes.DialogResult = DialogResult.Yes
        cmdNo.SetBounds(293, 116, 75, 25)
        cmdNo.DialogResult = DialogResult.No
        AcceptButton = cmdYes
        CancelButton = cmdNo
        Controls.AddRange(New Control() {lblMessage, lblQuestion, chkShow, cmdYes, cmdNo})
    End Sub

    Protected Overrides Sub TranslateForm()
        chkShow.Text = TL("Show this message again")
        cmdYes.Text = TL("Yes")
        cmdNo.Text = TL("No")
    End Sub

    ''' <summary>The title, the message and the question asked.</summary>
    Public Sub Initialize(ByVal sTitle As String, ByVal sMessage As String, ByVal sQuestion As String)
        Text = sTitle
        lblMessage.Text = sMessage
        lblQuestion.Text = sQuestion
    End Sub

    ''' <summary>bShow: whether the message should be shown next time.</summary>
    Public Sub GetValues(ByRef bShow As Boolean)
        bShow = chkShow.Checked
    End Sub

End Class
