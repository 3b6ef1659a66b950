' Drives three settings menus of the running program and checks their effect on stored settings
' and live objects. SetDataLogOn fills and accepts the data settings dialog through WithDialog;
' the log-on test calls it twice, first with a user and then in Finally with empty values, so
' later tests find no stored log-on. The prior-settings test builds an earlier version's settings
' database in the program folder and imports it through its dialog. The popup test switches a
' stored option on and back off, and checks that the option chain is refused.
Imports System.IO
Imports System.Windows.Forms

''' <summary>
''' The settings menus through the running program: Edit > Data Settings, Tools > Import Prior
''' Settings, and the chart popup's geometry server and option chain items.
''' </summary>
Partial Public Class ProgramTests

    ''' <summary>The data settings dialog answered with a user id and password.</summary>
    Private Sub SetDataLogOn(ByVal sUserID As String, ByVal sPassword As String)
        WithDialog(Sub() P.Core.mnuEditDataSettingsClick(), "frmDataSettings",
                   Function(oDialog)
                       Member(Of TextBox)(oDialog, "txtUserID").Text = sUserID
                       Member(Of TextBox)(oDialog, "txtPassword").Text = sPassword
                       ' Setting DialogResult to OK closes the modal dialog as accepted, so the
                       ' menu handler stores the two values as if OK were pressed.
                       oDialog.DialogResult = DialogResult.OK
                       Return True
                   End Function)
    End Sub

    <Fact>
    Public Sub EditDataSettingsGiveTheBatchDownloadItsLogOn()
        Dim sIni As String = GalteRix.GetDalrizaIniFile()
        ' Taken before the dialog runs, so the asserts below show that the change reaches this
        ' existing download object at once.
        Dim oDownload As Object = CType(P.Core.GetgoGlobals, Object).goOmniDataBatchDownload
        Try
            SetDataLogOn("trader", "secret")
            ' Stored encrypted, and the batch download logs on with them at once.
            Dim sStored As String = VCheck.CIni.LoadStringFromIni(sIni, "OmniData", "UserID", "")
            ' The stored id must differ from the plain text yet decrypt back to it: it is kept as
            ' Base64 of the TripleDES-encrypted value.
            Assert.NotEqual("trader", sStored)
            Assert.Equal("trader", GalteRix.DecryptTripleDES(Convert.FromBase64String(sStored)))
            Assert.Equal("trader", Member(Of String)(oDownload, "msUser"))
            Assert.Equal("secret", Member(Of String)(oDownload, "msPassword"))
        Finally
            ' Runs even when an assert fails, so the log-on is always cleared; the checks after
            ' End Try confirm the clear reached both the ini and the download.
            SetDataLogOn("", "")
        End Try
        ' With "?" as the default, this passes only if a UserID entry is read back empty.
        Assert.Equal("", VCheck.CIni.LoadStringFromIni(sIni, "OmniData", "UserID", "?"))
        Assert.Equal("", Member(Of String)(oDownload, "msUser"))
    End Sub

    <Fact>
    Public Sub ToolsImportPriorSettingsCopiesAnEarlierVersionsSettings()
        ' An earlier version's folder is made under the program folder, holding a settings
        ' database with one test section of two values.
        Dim sPrior As String = Path.Combine(P.AppDir, "VelmeVik70")
        Directory.CreateDirectory(sPrior)
        Dim sFile As String = Path.Combine(sPrior, "VelmeVik.otd")
        ' CreateDatabase makes an empty database file with this locale; it is closed at once so
        ' CIni can open it.
        VCheck.modGlobals.goDBEngine.CreateDatabase(sFile, ";LANGID=0x0409;CP=1252;COUNTRY=0").Close()
        Dim oPrior As New VCheck.CIni(sFile, "INI")
        oPrior.SaveData("PriorTest", "Folder", "Maps70")
        oPrior.SaveData("PriorTest", "Bars", 300)
        oPrior.Dispose()
        Try
            WithDialog(Sub() P.Core.mnuToolsImportPriorSettingsClick(), "frmImportSettings",
                       Function(oDialog)
                           Member(Of ComboBox)(oDialog, "cmbFolder").Text = sPrior
                           Member(Of Button)(oDialog, "cmdOK").PerformClick()
                           Return True
                       End Function)
            ' The test waits for the import's log line naming the source file before it reads the
            ' copied values.
            WaitForLog("sections of settings from " & sFile)
            Assert.Equal("Maps70", Ini.LoadData("PriorTest", "Folder", ""))
            Assert.Equal(300, Ini.LoadData("PriorTest", "Bars", 0))
        Finally
            ' The imported section is deleted even when an assert fails, so later tests see no
            ' PriorTest settings.
            Ini.DeleteSection("PriorTest")
        End Try
    End Sub

    <Fact>
    Public Sub ChartPopupSwitchesTheGeometryServerAndKeepsTheOptionChainLicensed()
        P.UI(Sub() P.Core.mnuPopupLeadingIndicatorEnableGeometryServerClick())
        ' Each LoadData default is the opposite of the expected value, so a missing key fails the
        ' assert as well.
        Assert.True(Ini.LoadData("Options", "GeometryServer", False))
        Assert.True(P.UI(Function() P.Field(Of ToolStripMenuItem)("mnuPopupLeadingIndicatorDisableGeometryServer").Available))
        P.UI(Sub() P.Core.mnuPopupLeadingIndicatorDisableGeometryServerClick())
        Assert.False(Ini.LoadData("Options", "GeometryServer", True))

        ' The option chain is the options module's, which is not licensed here.
        Assert.Equal("The options module is not licensed on this computer.", WithMessage(Sub() P.Core.mnuPopupViewOptionChainClick()))
        ' After the refusal, no window titled Option Chain may be open.
        Assert.False(P.UI(Function() Application.OpenForms.Cast(Of Form).Any(Function(f) f.Text.StartsWith("Option Chain"))))
    End Sub

End Class
