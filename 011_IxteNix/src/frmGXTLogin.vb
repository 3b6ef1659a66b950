' Dialog that collects a user ID and password. A caller may pass a parent window handle to
' Initialize before showing it. OnLoad uses that handle to centre the dialog over the parent's
' client area, or over the screen when there is none. After the dialog closes, GetValues reads
' both fields.
Option Explicit On

Imports System.Drawing
Imports System.Windows.Forms

''' <summary>
''' Asks for the GXTrader user ID and password before the client connects. OK is only enabled
''' when both are filled in.
''' </summary>
Public Class frmGXTLogin
    Inherits Form

    Private lblUserID As New Label
    Private WithEvents txtUserID As New TextBox
    Private lblPassword As New Label
    Private WithEvents txtPassword As New TextBox
    Private cmdOK As New Button
    Private cmdCancel As New Button
    ''' <summary>
    ''' 0 means no parent. Only OnLoad reads this, so Initialize must be called before the dialog is
    ''' shown.
    ''' </summary>
    Private mnParentHandle As Integer

    Public Sub New()
        Me.Text = VCheck.modLocalize.TL("GXTrader Login")
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.ShowInTaskbar = False
        Me.ClientSize = New Size(320, 110)

        lblUserID.Text = VCheck.modLocalize.TL("User ID:")
        lblUserID.SetBounds(10, 14, 90, 20)
        txtUserID.SetBounds(105, 12, 200, 22)
        lblPassword.Text = VCheck.modLocalize.TL("Password:")
        lblPassword.SetBounds(10, 42, 90, 20)
        txtPassword.SetBounds(105, 40, 200, 22)
        txtPassword.UseSystemPasswordChar = True

        cmdOK.Text = VCheck.modLocalize.TL("OK")
        cmdOK.DialogResult = DialogResult.OK
        cmdOK.SetBounds(135, 74, 80, 26)
        ' Both fields start empty, so OK starts disabled; only Field_TextChanged turns it on.
        cmdOK.Enabled = False
        cmdCancel.Text = VCheck.modLocalize.TL("Cancel")
        cmdCancel.DialogResult = DialogResult.Cancel
        cmdCancel.SetBounds(225, 74, 80, 26)

        Me.Controls.AddRange(New Control() {lblUserID, txtUserID, lblPassword, txtPassword, cmdOK, cmdCancel})
        Me.AcceptButton = cmdOK
        Me.CancelButton = cmdCancel
    End Sub

    ''' <summary>
    ''' The window to show over: the dialog is centred on it, or on the screen when it is no
    ''' window of the program.
    ''' </summary>
    Public Sub Initialize(ByVal nParentHandle As Integer)
        mnParentHandle = nParentHandle
    End Sub

    Public Sub GetValues(ByRef sUserID As String, ByRef sPassword As String)
        ' The user ID is trimmed but the password is not, so spaces around a password are kept.
        sUserID = txtUserID.Text.Trim
        sPassword = txtPassword.Text
    End Sub

    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        Dim oParent As Control = Nothing

        ' FromHandle gives Nothing for a handle that is no control of this program, which leads to
        ' the screen-centre branch.
        If mnParentHandle <> 0 Then oParent = Control.FromHandle(New IntPtr(mnParentHandle))
        If oParent Is Nothing Then
            Me.StartPosition = FormStartPosition.CenterScreen
        Else
            Dim oBounds As Rectangle = oParent.RectangleToScreen(oParent.ClientRectangle)
            Me.StartPosition = FormStartPosition.Manual
            ' Example: parent client area at (100,100), size 800x600, dialog 330x140; left = 100 +
            ' 470\2 = 335, top = 100 + 460\2 = 330.
            Me.Location = New Point(oBounds.Left + (oBounds.Width - Me.Width) \ 2, oBounds.Top + (oBounds.Height - Me.Height) \ 2)
        End If
        MyBase.OnLoad(e)
    End Sub

    Private Sub Field_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles txtUserID.TextChanged, txtPassword.TextChanged
        ' A user ID of only spaces keeps OK disabled, but a password of only spaces enables it.
        cmdOK.Enabled = txtUserID.Text.Trim.Length > 0 AndAlso txtPassword.Text.Length > 0
    End Sub

End Class
