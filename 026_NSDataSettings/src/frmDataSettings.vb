''' <summary>
''' Edit > Data Settings: the OmniData settings of the product's settings file (GalteRix
''' GetDalrizaIniFile, section OmniData): the folder of the data (Path) and the user id and
''' password the data service takes (UserID, Password, TripleDES as Base64), which the batch
''' download logs on with ("set the OmniData user id and password into your data settings").
''' </summary>
Public Class frmDataSettings
    Inherits Form

    Private Const INI_SECT_OMNIDATA As String = "OmniData"

    Friend txtPath As New TextBox With {.Left = 100, .Top = 12, .Width = 260}
    Friend txtUserID As New TextBox With {.Left = 100, .Top = 42, .Width = 160}
    Friend txtPassword As New TextBox With {.Left = 100, .Top = 72, .Width = 160, .UseSystemPasswordChar = True}

    Public Sub New()
        Dim cmdOK As New Button With {.Text = TL("OK"), .DialogResult = DialogResult.OK, .Left = 200, .Top = 110}
        Dim cmdCancel As New Button With {.Text = TL("Cancel"), .DialogResult = DialogResult.Cancel, .Left = 285, .Top = 110}
        Text = TL("Data Settings")
        FormBorderStyle = FormBorderStyle.FixedDialog
        ShowInTaskbar = False
        ClientSize = New Size(375, 145)
        Controls.AddRange(New Control() {New Label With {.Text = TL("Data folder:"), .Left = 12, .Top = 15, .Width = 85}, txtPath,
            New Label With {.Text = TL("User ID:"), .Left = 12, .Top = 45, .Width = 85}, txtUserID,
            New Label With {.Text = TL("Password:"), .Left = 12, .Top = 75, .Width = 85}, txtPassword, cmdOK, cmdCancel})
        AcceptButton = cmdOK
        CancelButton = cmdCancel
    End Sub

    ''' <summary>
    ''' Shows the settings (the data folder sDefaultPath while none is set) and saves them on OK;
    ''' True when saved. An empty folder keeps sDefaultPath.
    ''' </summary>
    Public Function ShowMe(ByVal oOwner As IWin32Window, ByVal sDefaultPath As String) As Boolean
        Dim sIni As String = GalteRix.GetDalrizaIniFile()
        txtPath.Text = CIni.LoadStringFromIni(sIni, INI_SECT_OMNIDATA, "Path", sDefaultPath)
        txtUserID.Text = LoadCredential(sIni, "UserID")
        txtPassword.Text = LoadCredential(sIni, "Password")
        If ShowDialog(oOwner) <> DialogResult.OK Then Return False

        CIni.SaveStringToIni(sIni, INI_SECT_OMNIDATA, "Path", If(txtPath.Text.Trim.Length = 0, sDefaultPath, txtPath.Text.Trim))
        SaveCredential(sIni, "UserID", txtUserID.Text.Trim)
        SaveCredential(sIni, "Password", txtPassword.Text)
        Return True
    End Function

    Private Shared Function LoadCredential(ByVal sIni As String, ByVal sKey As String) As String
        Dim sStored As String = CIni.LoadStringFromIni(sIni, INI_SECT_OMNIDATA, sKey, "")
        If sStored.Length = 0 Then Return ""
        Return GalteRix.DecryptTripleDES(Convert.FromBase64String(sStored))
    End Function

    ''' <summary>A credential is stored encrypted; an empty one as "".</summary>
    Private Shared Sub SaveCredential(ByVal sIni As String, ByVal sKey As String, ByVal sValue As String)
        CIni.SaveStringToIni(sIni, INI_SECT_OMNIDATA, sKey, If(sValue.Length = 0, "", Convert.ToBase64String(GalteRix.EncryptTripleDES(sValue))))
    End Sub

End Class
