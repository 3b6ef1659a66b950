' Keeps one proxy configuration in memory and stores it in a section of a settings object. Load
' reads the four values. When a value is absent, it falls back to no proxy, an empty host and
' user, and port 0. EditSettings builds a modal dialog from the current fields. Only on OK does it
' copy the edited values back and write all four to the same section. Calling Load first makes the
' dialog show the stored values.
Option Strict Off
Option Explicit On

''' <summary>
''' The proxy the data service's connections go through: whether one is used, its host and port
''' and its user, kept in a section of the data settings. EditSettings lets the user change them.
''' </summary>
Public Class CProxySettings

    Private mbUseProxy As Boolean
    Private msHost As String = ""
    Private mnPort As Integer
    Private msUser As String = ""

    Public Sub Load(ByVal oIni As VCheck.CIni, ByVal sSection As String)
        mbUseProxy = oIni.LoadData(sSection, "UseProxy", False)
        msHost = oIni.LoadData(sSection, "Host", "")
        mnPort = oIni.LoadData(sSection, "Port", 0)
        msUser = oIni.LoadData(sSection, "User", "")
    End Sub

    ''' <summary>Shows the settings; OK saves them into the section.</summary>
    Public Sub EditSettings(ByVal oIni As VCheck.CIni, ByVal sSection As String)
        Using oForm As New Form
            Dim chkUse As New CheckBox With {.Text = TL("Use a proxy server"), .Checked = mbUseProxy, .Left = 12, .Top = 12, .Width = 260}
            Dim txtHost As New TextBox With {.Text = msHost, .Left = 90, .Top = 42, .Width = 180}
            ' Port 0 stands for unset, so it shows as an empty box rather than as "0".
            Dim txtPort As New TextBox With {.Text = If(mnPort = 0, "", mnPort.ToString()), .Left = 90, .Top = 72, .Width = 60}
            Dim txtUser As New TextBox With {.Text = msUser, .Left = 90, .Top = 102, .Width = 180}
            Dim cmdOK As New Button With {.Text = TL("OK"), .DialogResult = DialogResult.OK, .Left = 110, .Top = 140}
            Dim cmdCancel As New Button With {.Text = TL("Cancel"), .DialogResult = DialogResult.Cancel, .Left = 195, .Top = 140}
            oForm.Text = TL("Proxy Settings")
            oForm.FormBorderStyle = FormBorderStyle.FixedDialog
            oForm.ClientSize = New Size(290, 175)
            oForm.Controls.AddRange(New Control() {chkUse, New Label With {.Text = TL("Host:"), .Left = 12, .Top = 45, .Width = 70}, txtHost, _
                New Label With {.Text = TL("Port:"), .Left = 12, .Top = 75, .Width = 70}, txtPort, _
                New Label With {.Text = TL("User:"), .Left = 12, .Top = 105, .Width = 70}, txtUser, cmdOK, cmdCancel})
            oForm.AcceptButton = cmdOK
            oForm.CancelButton = cmdCancel
            ' Cancel or closing the dialog leaves both the fields and the section untouched,
            ' because Exit Sub skips the copy-back and the saves; Using still disposes the form.
            If oForm.ShowDialog() <> DialogResult.OK Then Exit Sub
            mbUseProxy = chkUse.Checked
            msHost = txtHost.Text.Trim
            ' Val reads the leading number and ignores the rest, so "8080x" gives 8080, and empty
            ' or non-numeric text gives 0.
            mnPort = CInt(Val(txtPort.Text))
            msUser = txtUser.Text.Trim
        End Using
        ' The saves run after the form is disposed and need only the fields, which already hold
        ' the edited values.
        oIni.SaveData(sSection, "UseProxy", mbUseProxy)
        oIni.SaveData(sSection, "Host", msHost)
        oIni.SaveData(sSection, "Port", mnPort)
        oIni.SaveData(sSection, "User", msUser)
    End Sub

End Class
