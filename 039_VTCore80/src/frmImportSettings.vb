''' <summary>
''' Tools > Import Prior Settings: the settings of an earlier VelmeVik installed on this computer
''' (the INI table of its VelmeVik.otd, the store this version keeps its own settings in) are
''' copied, section by section, over the program's settings (goGlobals.goIni). The earlier
''' products are found as the File menu finds their maps (InstallPath); another folder may be typed.
''' </summary>
<ComClass(frmImportSettingsClassId, frmImportSettingsInterfaceId)>
Public Class frmImportSettings
    Inherits VTBase80.frmBase

    Private Const SETTINGS_DB As String = "VelmeVik.otd"
    Private Const SETTINGS_TABLE As String = "INI"
    Private Shared ReadOnly masPriorProducts() As String = {"VelmeVik70", "VelmeVik50", "VelmeVik40", "VelmeVik30", "VelmeVik"}

    Private ReadOnly lblFolder As New Label With {.Location = New Point(8, 12), .AutoSize = True}
    Friend ReadOnly cmbFolder As New ComboBox With {.Location = New Point(8, 32), .Width = 360}
    Private WithEvents cmdOK As New Button With {.Location = New Point(206, 66), .DialogResult = DialogResult.None}
    Private ReadOnly cmdCancel As New Button With {.Location = New Point(288, 66), .DialogResult = DialogResult.Cancel}

    Public Sub New()
        FormBorderStyle = FormBorderStyle.FixedDialog
        MaximizeBox = False
        MinimizeBox = False
        StartPosition = FormStartPosition.CenterParent
        ClientSize = New Size(376, 100)
        Controls.AddRange(New Control() {lblFolder, cmbFolder, cmdOK, cmdCancel})
        AcceptButton = cmdOK
        CancelButton = cmdCancel
        For Each sProduct As String In masPriorProducts
            Dim sPath As String = InstallPath(sProduct).Trim
            If sPath.Length > 0 AndAlso IO.File.Exists(IO.Path.Combine(sPath, SETTINGS_DB)) Then cmbFolder.Items.Add(sPath)
        Next
        If cmbFolder.Items.Count > 0 Then cmbFolder.SelectedIndex = 0
    End Sub

    Protected Overrides Sub TranslateForm()
        Text = TL("Import Prior Settings")
        lblFolder.Text = TL("Folder of the earlier version:")
        cmdOK.Text = TL("&Import")
        cmdCancel.Text = TL("&Cancel")
    End Sub

    ''' <summary>
    ''' Shows the dialog; on Import copies the earlier version's settings over the program's. The
    ''' number of sections imported (0 when cancelled).
    ''' </summary>
    Public Function ShowMe(ByVal oOwner As IWin32Window) As Integer
        If ShowDialog(oOwner) <> DialogResult.OK Then Return 0
        Dim sSettings As String = SettingsFile()
        Dim oPrior As New CIni(sSettings, SETTINGS_TABLE)
        Dim oSections As New SortedList
        oPrior.GetItemListSectionStartWith("", oSections)
        oPrior.Dispose()
        For Each sSection As String In oSections.Keys
            goGlobals.goIni.CopySection(sSettings, sSection, sSection)
        Next
        Log("Imported {0} sections of settings from {1}", oSections.Count, sSettings)
        Return oSections.Count
    End Function

    Private Function SettingsFile() As String
        Return IO.Path.Combine(cmbFolder.Text.Trim, SETTINGS_DB)
    End Function

    ''' <summary>
    ''' A folder without an earlier version's settings gives its message and keeps the dialog open.
    ''' </summary>
    Private Sub cmdOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdOK.Click
        If cmbFolder.Text.Trim.Length = 0 OrElse Not IO.File.Exists(SettingsFile()) Then
            MsgBox(TL("No settings of an earlier version were found in '%1'.", cmbFolder.Text.Trim), MsgBoxStyle.Exclamation, TL("Import Prior Settings"))
            Exit Sub
        End If
        DialogResult = DialogResult.OK
    End Sub

End Class
