''' <summary>
''' The popup of a fired alert or a broker's message: a title, the message and an OK button. It
''' stays on top of the program until closed, or until its timeout (seconds, 0 for none) runs out.
''' </summary>
Public Class frmAlert
    Inherits Form

    Private lblMessage As New Label
    Private WithEvents cmdOK As New Button
    Private WithEvents tmrClose As New Timer

    Public Sub New()
        lblMessage.SetBounds(12, 12, 360, 100)
        cmdOK.Text = TL("OK")
        cmdOK.SetBounds(292, 120, 80, 26)
        Controls.Add(lblMessage)
        Controls.Add(cmdOK)
        AcceptButton = cmdOK
        ClientSize = New Size(384, 156)
        FormBorderStyle = FormBorderStyle.FixedToolWindow
        StartPosition = FormStartPosition.CenterScreen
        TopMost = True
        ShowInTaskbar = False
    End Sub

    ''' <summary>
    ''' Shows the alert without waiting for it to be read.
    ''' </summary>
    Public Sub ShowAlert(ByVal sTitle As String, ByVal sMessage As String, ByVal nTimeout As Integer)
        Text = sTitle
        lblMessage.Text = sMessage
        If nTimeout > 0 Then
            tmrClose.Interval = nTimeout * 1000
            tmrClose.Start()
        End If
        Show()
    End Sub

    ''' <summary>
    ''' Shows a message and waits until it is closed.
    ''' </summary>
    Public Sub ShowMessage(ByVal sTitle As String, ByVal sMessage As String)
        Text = sTitle
        lblMessage.Text = sMessage
        ShowDialog()
    End Sub

    Private Sub cmdOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdOK.Click
        Close()
    End Sub

    Private Sub tmrClose_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles tmrClose.Tick
        tmrClose.Stop()
        Close()
    End Sub

End Class
