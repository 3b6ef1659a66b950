' Drives the Chart Options dialog against real chart templates. Each test gets a named template
' from a fresh template manager and opens frmChartOptions through CDialogDriver. The driver runs
' the test's steps in order while the dialog is up, records any messages, and returns once
' EditTemplate ends. Edits are checked on the template object straight after each step, and the
' saved result is read back from the configuration INI. Each test uses its own template name, so
' saved templates do not collide between tests.
Imports VTCore80

''' <summary>
''' Edit > Chart Options: the dialog shows a template's settings, applies a change at once (the
''' charts on the template see it), checks its fields and saves the template on Close.
''' </summary>
Public Class ChartOptionsTests
    Implements IDisposable

    ''' <summary>
    ''' Created for each test instance and disposed in Dispose, so the program settings are in place
    ''' for the whole test.
    ''' </summary>
    Private ReadOnly moSettings As New CProgramSettings

    ''' <summary>
    ''' A new CChartTemplateMgr on every call, so each test starts from the manager's own view of
    ''' the stored templates.
    ''' </summary>
    Private Shared Function Template(ByVal sName As String) As CChartTemplate
        Return New CChartTemplateMgr().GetTemplateEx(sName, True)
    End Function

    <Fact>
    Public Sub LoadsAppliesAndSavesTheTemplate()
        Dim oTemplate As CChartTemplate = Template("Options test")
        oTemplate.DisplayGrid = True
        oTemplate.TargetPercent(1) = 50
        ' Saving first means the dialog opens on stored values: the grid on and target 1 at 50.
        oTemplate.Save()
        Dim nRefreshed As Integer
        ' Counts Refreshed events, so the test can show that the charts on the template were told
        ' of the change.
        AddHandler oTemplate.Refreshed, Sub() nRefreshed += 1

        Dim bShownGrid As Boolean, sShownTarget As String = "", bGridAfterClick As Boolean = True
        Dim frm As New frmChartOptions
        Dim bApplied As Boolean
        Dim oDriver As New CDialogDriver(
            Sub()
                bShownGrid = frm.chkDisplayGrid.Checked
                sShownTarget = frm.txtTarget1.Text
                frm.chkDisplayGrid.Checked = False
                ' Read right after unchecking the box, before Close: a False here proves the
                ' change reached the template at once.
                bGridAfterClick = oTemplate.DisplayGrid
                frm.txtTarget1.Text = "75"
            End Sub,
            Sub() frm.cmdClose.PerformClick())
        ' Run returns after the second step's Close ends EditTemplate, and bApplied holds its
        ' result.
        oDriver.Run(frm, Sub() bApplied = frm.EditTemplate(oTemplate, Nothing))

        Assert.True(bShownGrid)
        Assert.Equal("50", sShownTarget)
        Assert.False(bGridAfterClick)
        Assert.True(bApplied)
        Assert.True(nRefreshed >= 1)
        Assert.Empty(oDriver.Messages)

        ' Saved: another program session (a new manager on the settings) reads the changes.
        Dim oSaved As CChartTemplate = Nothing
        ' Reads the "ChartTemplates" section of the configuration file directly, so the check does
        ' not depend on the in-memory template.
        Dim oIni As New VCheck.CIni(VTUtility80.modUtilityMain.goGlobals.ConfigDatabasePath, "ChartTemplates")
        Try
            oSaved = New CChartTemplate("Options test")
            oSaved.LoadFrom(oIni, "Template Options test")
        Finally
            ' Disposed in Finally, so the INI is released even when loading throws.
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
        ' Steps in order: an empty target and Close, then a visibility check and "abc" and Close,
        ' then "25" and Close. Only the last value is valid, so the dialog must survive the first
        ' two Closes.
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
        ' There is one message per rejected value, two in all, and both name target 1.
        Assert.Equal(2, oDriver.Messages.Count)
        Assert.All(oDriver.Messages, Sub(s) Assert.Contains("Please enter a valid value for target 1", s))
        Assert.True(bApplied)
        ' The valid 25 is the value that lands in the template.
        Assert.Equal(25.0F, oTemplate.TargetPercent(1))
        frm.Dispose()
    End Sub

    ''' <summary>
    ''' The tabs' own handlers: a colour button gives its colour, an indicator is duplicated and all
    ''' are turned off, a bad cycles value gives its message when left, and a colour chart rule is
    ''' added (its criteria typed, its colour picked); each goes into the template at once.
    ''' </summary>
    <Fact>
    Public Sub ItsButtonsAndBoxesApplyAtOnce()
        Dim oTemplate As CChartTemplate = Template("Handlers test")
        ' One exponential moving average plot is the indicator the duplicate button copies, giving
        ' the two plots checked at the end.
        oTemplate.AddPlot("VTIndi80.CExpMovAvg", enuPlotType.enuPlotTypeIndicator)
        Dim frm As New frmChartOptions
        Dim nCyclesAfterBad As Integer
        Dim oDriver As New CDialogDriver(
            Sub()
                frm.tabsMain.SelectedTab = frm.tabColors
                frm.lblColorGrid.BackColor = Color.Red
                ' The grid is expected to end up red, the label's colour before the click, with
                ' the dialog answered OK.
                frm.cmdColorGrid.PerformClick()
            End Sub,
            Sub()
                frm.tabsMain.SelectedTab = frm.tabIndicators
                frm.cmdDuplicateIndicator.PerformClick()
                frm.cmdAllIndicatorsOff.PerformClick()
                frm.tabsMain.SelectedTab = frm.tabTargets
                frm.txtCycles.Text = "x"
                frm.txtCycles.Focus()
                ' Moving focus away from the cycles box is what makes it check "x". That message
                ' is the second one the driver records.
                frm.txtATRPeriods.Focus()
            End Sub,
            Sub()
                ' Still 3, the template's value before the bad entry, so a rejected value never
                ' reaches the template.
                nCyclesAfterBad = oTemplate.Cycles
                frm.txtCycles.Text = "12"
                frm.txtATRPeriods.Focus()
                frm.tabsMain.SelectedTab = frm.tabColorCharts
                frm.cmdPaneAddRule.PerformClick()
            End Sub,
            Sub()
                ' The criteria box (the rule's colour dialog follows it).
                Dim oBox As Form = Application.OpenForms.Cast(Of Form).Last()
                oBox.Controls.OfType(Of TextBox).Single().Text = "Close > Open"
                oBox.Controls.OfType(Of Button).First().PerformClick()
            End Sub,
            Sub() frm.cmdClose.PerformClick())
        ' Every dialog the steps raise is answered OK, including the rule's colour dialog that
        ' follows the criteria box.
        oDriver.Answer = "OK"
        oDriver.Run(frm, Sub() frm.EditTemplate(oTemplate, Nothing))

        Assert.Equal(ColorTranslator.ToOle(Color.Red), oTemplate.Color("Grid"))
        Assert.Equal(2, oTemplate.NumPlots)
        Assert.False(oTemplate.Plot(0).Enabled OrElse oTemplate.Plot(1).Enabled)
        ' Both plots are off after All Indicators Off, and the duplicate counts as a second plot.
        Assert.Equal(3, nCyclesAfterBad)
        Assert.Equal(12, oTemplate.Cycles)
        Assert.Contains("Please enter a valid value for the cycles", oDriver.Messages(1))
        ' The typed criteria is stored as the first rule of the first area of the first colour
        ' chart.
        Assert.Equal("Close > Open", oTemplate.ColorChart(0).Area(0).Rule(0))
        frm.Dispose()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        moSettings.Dispose()
    End Sub
End Class
