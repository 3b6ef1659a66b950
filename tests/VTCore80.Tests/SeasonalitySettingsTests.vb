' Tests the seasonality settings dialog against a CSeasonalityModule initialised from seeded ini
' values, with a trade period manager mock standing in for bar counts. Each test builds the form,
' runs it under CDialogDriver and then reads the module and the ini to see what OK applied.
Imports Moq
Imports VTCore80
Imports VTUtility80

''' <summary>
''' The seasonality window's Settings: the dialog shows the module's settings, refuses a bad
''' threshold or year range with its message and on OK gives them to the module, which saves them.
''' </summary>
Public Class SeasonalitySettingsTests
    Implements IDisposable

    Private ReadOnly moSettings As New CProgramSettings
    Private ReadOnly moModule As New CSeasonalityModule

    Public Sub New()
        ' Daily bars of the default market: few enough that the load limit needs no raise.
        Dim oTP As New Mock(Of INSTradePeriodPC)
        ' Any pair of dates answers 100 bars, and DefaultTP returns this period for any
        ' periodicity and compression.
        oTP.Setup(Function(o) o.NumTradeBarsBetween(It.IsAny(Of Date)(), It.IsAny(Of Date)())).Returns(100)
        Dim oTPMgr As New Mock(Of ITradePeriodMgr)
        oTPMgr.Setup(Function(o) o.DefaultTP(It.IsAny(Of enuPeriodicity)(), It.IsAny(Of Short)())).Returns(oTP.Object)
        modUtilityMain.goTradePeriodMgr = oTPMgr.Object
        modUtilityMain.goGlobals.LimitBarsDaily = 2000
        ' The stored 0.025 is shown as "2.5", and typing "5" ends as 0.05 in the module, so the
        ' form converts between a fraction and a percent in both directions.
        modUtilityMain.goGlobals.goIni.SaveData("SeasonalityModule", "ThresholdAvg", 0.025!)
        modUtilityMain.goGlobals.goIni.SaveData("SeasonalityModule", "YearStart", 1995)
        ' The module loads the seeded values here and is then published in goGlobals, where the
        ' form is expected to find it.
        moModule.Initialize(0, True)
        modUtilityMain.goGlobals.goSeasonalityModule = moModule
    End Sub

    <Fact>
    Public Sub ShowsChecksAndAppliesTheSettings()
        Dim frm As New frmSeasonalitySettings
        Dim sThreshold As String = "", sYearStart As String = ""
        Dim oDriver As New CDialogDriver(
            Sub()
                sThreshold = frm.txtThresholdAvg.Text
                sYearStart = frm.cmbYearStart.Text
                ' Three bad entries come in turn, each followed by an OK that opens one message: a
                ' non-numeric threshold, then a start year of 1960, which is before 1971, then a
                ' start of 2012 after an end of 2010.
                frm.txtThresholdAvg.Text = "high"
            End Sub,
            Sub() frm.cmdOK.PerformClick(),
            Sub()
                frm.txtThresholdAvg.Text = "5"
                frm.cmbYearStart.Text = "1960"
            End Sub,
            Sub() frm.cmdOK.PerformClick(),
            Sub()
                frm.cmbYearStart.Text = "2012"
                frm.cmbYearEnd.Text = "2010"
            End Sub,
            Sub() frm.cmdOK.PerformClick(),
            Sub() frm.cmbYearStart.Text = "2000",
            Sub() frm.cmdOK.PerformClick())
        ' bReload is passed by reference, and the test expects True after the threshold and year
        ' changes.
        Dim bReload As Boolean, bApplied As Boolean
        oDriver.Run(frm, Sub() bApplied = frm.ShowUI(bReload))

        Assert.Equal("2.5", sThreshold)
        Assert.Equal("1995", sYearStart)
        Assert.True(oDriver.Messages.Count = 3, String.Join(" // ", oDriver.Messages))
        Assert.Contains("The 'Threshold for Average' value needs to be numeric!", oDriver.Messages(0))
        Assert.Contains("'Start Year' cannot be before 1971!", oDriver.Messages(1))
        Assert.Contains("The 'Start Year' Needs to be less than 'End Year'!", oDriver.Messages(2))
        Assert.True(bApplied)
        Assert.True(bReload)
        Assert.Equal(0.05!, moModule.ThresholdAvg)
        Assert.Equal(2000, moModule.YearStart)
        Assert.Equal(2010, moModule.YearEnd)
        Assert.Equal(2000, CInt(modUtilityMain.goGlobals.goIni.LoadData("SeasonalityModule", "YearStart", 0)))
        frm.Dispose()
    End Sub

    ''' A directional threshold of a fractional percent comes back unchanged when OK is pressed
    ''' without an edit.
    <Fact>
    Public Sub OKKeepsAFractionalDirectionalThreshold()
        ' This is set after Initialize so the form shows it; the assertion checks that reading it
        ' into the form and back on OK loses none of its fraction.
        moModule.ThresholdDirectional = 0.625!
        Dim frm As New frmSeasonalitySettings
        Dim oDriver As New CDialogDriver(Sub() frm.cmdOK.PerformClick())
        Dim bReload As Boolean
        oDriver.Run(frm, Sub() frm.ShowUI(bReload))
        Assert.Equal(0.625!, moModule.ThresholdDirectional)
        frm.Dispose()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        moSettings.Dispose()
    End Sub
End Class
