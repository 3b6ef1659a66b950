Imports VTCore80

''' <summary>
''' Edit > Chart Options: the dialog shows a template's settings, applies a change at once (the
''' charts on the template see it), checks its fields and saves the template on Close.
''' </summary>
Public Class ChartOptionsTests
    Implements IDisposable

    Private ReadOnly moSettings As New CProgramSettings

    Private Shared Function Template(ByVal sName As String) As CChartTemplate
        Return New CChartTemplateMgr().GetTemplateEx(sName, True)
    End Function

    <Fact>
    Public Sub LoadsAppliesAndSavesTheTemplate()
        Dim oTemplate As CChartTemplate = Template("Options test")
        oTemplate.DisplayGrid = True
        oTemplate.TargetPercent(1) = 50
        oTemplate.Save()
        Dim nRefreshed As Integer
        AddHandler oTemplate.Refreshed, Sub() nRefreshed += 1

        Dim bShownGrid As Boolean, sShownTarget As String = "", bGridAfterClick As Boolean = True
        Dim frm As New frmChartOptions
        Dim bApplied As Boolean
        Dim oDriver As New CDialogDriver(
            Sub()
                bShownGrid = frm.chkDisplayGrid.Checked
                sShownTarget = frm.txtTarget1.Text
                frm.chkDisplayGrid.Checked = False
                bGridAfterClick = oTemplate.DisplayGrid
                frm.txtTarget1.Text = "75"
            End Sub,
            Sub() frm.cmdClose.PerformClick())
        oDriver.Run(frm, Sub() bApplied = frm.EditTemplate(oTemplate, Nothing))

        Assert.True(bShownGrid)
        Assert.Equal("50", sShownTarget)
        Assert.False(bGridAfterClick)
        Assert.True(bApplied)
        Assert.True(nRefreshed >= 1)
        Assert.Empty(oDriver.Messages)

        ' Saved: another program session (a new manager on the settings) reads the changes.
        Dim oSaved As CChartTemplate = Nothing
        Dim oIni As New VCheck.CIni(VTUtility80.modUtilityMain.goGlobals.ConfigDatabasePath, "ChartTemplates")
        Try
            oSaved = New CChartTemplate("Options test")
            oSaved.LoadFrom(oIni, "Template Options test")
        Finally
            oIni.Dispose()
        End Try
        Assert.False(oSaved.DisplayGrid)
        Assert.Equal(75.0F, oSaved.TargetPercent(1))
        frm.Dispose()
    End Sub

    <Fact>
    Public Sub AnEmptyOrBadTargetGivesTheFormsMessage()
        Dim oTemplate As CChartTemplate = Template("Bad field test")
        Dim frm As New frmChartOptions
        Dim bApplied As Boolean
        Dim bStillOpen As Boolean
        Dim oDriver As New CDialogDriver(
            Sub() frm.txtTarget1.Text = "",
            Sub() frm.cmdClose.PerformClick(),
            Sub()
                bStillOpen = frm.Visible
                frm.txtTarget1.Text = "abc"
            End Sub,
            Sub() frm.cmdClose.PerformClick(),
            Sub() frm.txtTarget1.Text = "25",
            Sub() frm.cmdClose.PerformClick())
        oDriver.Run(frm, Sub() bApplied = frm.EditTemplate(oTemplate, Nothing))

        Assert.True(bStillOpen, "closed after a bad value")
        Assert.Equal(2, oDriver.Messages.Count)
        Assert.All(oDriver.Messages, Sub(s) Assert.Contains("Please enter a valid value for target 1", s))
        Assert.True(bApplied)
        Assert.Equal(25.0F, oTemplate.TargetPercent(1))
        frm.Dispose()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        moSettings.Dispose()
    End Sub
End Class
