''' <summary>
''' A symbol type whose OmniData history isn't installed: the program offers to download and
''' install it (frmDownloadInstallData).
''' </summary>
<Collection("OmniData")>
Public Class InstallTests

    ''' <summary>
    ''' Fixture shared by every test in the OmniData collection; its folder supplies the program
    ''' root that the download is initialized on.
    ''' </summary>
    Private ReadOnly moFixture As COmniDataFixture

    Public Sub New(ByVal oFixture As COmniDataFixture)
        moFixture = oFixture
    End Sub

    <Fact>
    Public Sub MissingHistoryIsOfferedForInstallUntilTheUserAsksNotAgain()
        Dim sOffer As String = Nothing
        Dim oTimer As New System.Windows.Forms.Timer With {.Interval = 100}
        ' The offer dialog opens during InitializeSymbolType on this thread, so a WinForms timer,
        ' which ticks through that dialog's message loop, is what answers it: it saves the
        ' message, ticks "don't ask again", picks No and presses OK so the call can return.
        AddHandler oTimer.Tick, Sub()
                                    For Each oForm As System.Windows.Forms.Form In System.Windows.Forms.Application.OpenForms
                                        Dim oOffer As frmDownloadInstallData = TryCast(oForm, frmDownloadInstallData)
                                        If oOffer IsNot Nothing Then
                                            ' Stopped before answering so a later tick can't act
                                            ' on the dialog a second time.
                                            oTimer.Stop()
                                            sOffer = oOffer.lblMessage.Text
                                            oOffer.chkDontAskAgain.Checked = True
                                            oOffer.optNo.Checked = True
                                            oOffer.cmdOK.PerformClick()
                                            Exit For
                                        End If
                                    Next
                                End Sub
        oTimer.Start()

        Dim oDownload As New CBatchDownload
        oDownload.Initialize(moFixture.Folder.RootPath, "", "", False)
        oDownload.InitializeSymbolType(enuSymbolType.enuSymbolTypeFund, False)
        oTimer.Dispose()

        Assert.Contains("don't have OmniData history installed", sOffer)
        ' Ticking the box is what writes DontAskToInstall as True under OmniData in the program
        ' INI, so the offer isn't repeated.
        Assert.True(CIni.LoadStringBooleanFromIni(modNSDataMain.gsDalrizaINI, "OmniData", "DontAskToInstall", False))
    End Sub

End Class
