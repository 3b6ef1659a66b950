' Runs the Options dialog against a fresh settings database, with mocks for the world, the data
' server and the batch download, and drives it with CDialogDriver through one bad entry and then
' one good one. The constructor seeds the ini and the world's mock before the form is built, so
' the first step reads exactly what the form loaded from them. The assertions afterwards check
' both what was shown and where OK wrote.
Imports Moq
Imports VTCore80
Imports VTUtility80

''' <summary>
''' Tools > Options: the dialog shows the program's settings, refuses a bad number with the
''' field's message and saves on OK (to the settings, the group trader settings of the world and
''' the data server).
''' </summary>
Public Class OptionsTests
    Implements IDisposable

    Private ReadOnly moSettings As New CProgramSettings
    Private ReadOnly moWorld As New Mock(Of IWorld)
    Private ReadOnly moDataServer As New Mock(Of IDataServer)

    ''' <summary>
    ''' Matches the signature of LoadGroupTraderSettings, including its ByRef argument, so the Moq
    ''' callback can set fields of the structure the caller passes by reference.
    ''' </summary>
    Private Delegate Sub GroupTraderSettings(ByVal bETF As Boolean, ByRef tSettings As TypeGroupTraderSettings)

    Public Sub New()
        ' The world's group trader settings: signals by consensus of 60% over 5 bars.
        moWorld.Setup(Sub(o) o.LoadGroupTraderSettings(It.IsAny(Of Boolean)(), It.Ref(Of TypeGroupTraderSettings).IsAny)).Callback(
            New GroupTraderSettings(Sub(bETF As Boolean, ByRef tSettings As TypeGroupTraderSettings)
                                        tSettings.nLoopBack = 5
                                        tSettings.fPercentage = 0.6!
                                    End Sub))
        modUtilityMain.goWorld = moWorld.Object
        modUtilityMain.goIDataServer = moDataServer.Object
        modUtilityMain.goOmniDataBatchDownload = New Mock(Of IOmniDataBatchDownload)().Object
        ' These seeded values are what the dialog must show: the timeout 7 comes back as the text
        ' "7", and ConfirmClose starts unchecked. After OK the test expects 12 and True here.
        modUtilityMain.goGlobals.goIni.SaveData("WEB", "InternetTimeout", 7.0!)
        modUtilityMain.goGlobals.goIni.SaveData("Options", "ConfirmClose", False)
    End Sub

    <Fact>
    Public Sub ShowsChecksAndSavesTheOptions()
        Dim frm As New frmOptions
        Dim sTimeout As String = "", sPercent As String = "", bConfirmClose As Boolean = True, bOpenAfterBadValue As Boolean
        Dim oDriver As New CDialogDriver(
            Sub()
                sTimeout = frm.txtConnectTime.Text
                sPercent = frm.txtPercent.Text
                bConfirmClose = frm.chkConfirmClose.Checked
                ' A non-numeric timeout makes the first OK fail its check, so a message box opens
                ' and the form stays visible for the next step.
                frm.txtConnectTime.Text = "abc"
            End Sub,
            Sub() frm.cmdOK.PerformClick(),
            Sub()
                bOpenAfterBadValue = frm.Visible
                frm.txtConnectTime.Text = "12"
                frm.chkConfirmClose.Checked = True
            End Sub,
            Sub() frm.cmdOK.PerformClick())
#Disable Warning BC40000
        ' ShowVB6 returns only when the form closes, which is why the steps run from the driver's
        ' timer.
        oDriver.Run(frm, Sub() frm.ShowVB6())
#Enable Warning BC40000

        Assert.Equal("7", sTimeout)
        Assert.Equal("60", sPercent)
        Assert.False(bConfirmClose)
        Assert.True(bOpenAfterBadValue)
        Assert.True(oDriver.Messages.Count = 1, String.Join(" // ", oDriver.Messages))
        Assert.Contains("Please enter a valid timeout value", oDriver.Messages(0))
        Assert.Equal(DialogResult.OK, frm.DialogResult)
        Assert.Equal(12.0!, CSng(modUtilityMain.goGlobals.goIni.LoadData("WEB", "InternetTimeout", 0.0!)))
        Assert.True(CBool(modUtilityMain.goGlobals.goIni.LoadData("Options", "ConfirmClose", False)))
        Assert.Contains(moWorld.Invocations, Function(i) i.Method.Name = "SaveGroupTraderSettings")
        moDataServer.VerifySet(Sub(o) o.UIDetectorFeatureEnabled = It.IsAny(Of Boolean)())
        frm.Dispose()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        moSettings.Dispose()
    End Sub
End Class
