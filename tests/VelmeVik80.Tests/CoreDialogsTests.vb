Imports System.IO
Imports System.Windows.Forms
Imports VTBase80

''' <summary>
''' The core's (039) dialogs from the program's menus: Tools > Options, Help > About and a new
''' strategy from the To-Do list's strategies (frmStrategyNew on a strategy template).
''' </summary>
Partial Public Class ProgramTests

    ''' <summary>
    ''' The analysis' chart speed is Tools > Options': the one kept at the start (vote line only by
    ''' default), "Analyze entire chart each time." (the analysis' Live) after OK.
    ''' </summary>
    <Fact>
    Public Sub ToolsOptionsChartSpeedIsTheAnalysisSpeed()
        Dim oGlobals As Object = P.Core.GetgoGlobals
        Assert.Equal(enuChartSpeed.ChartSpeedPoll, CType(oGlobals.ChartSpeed, enuChartSpeed))
        P.UI(Sub() P.Core.mnuFileNewClick(P.ProfilePath("ChartSpeed")))
        Try
            WithDialog(Sub() P.Core.mnuToolsOptionsClick(), "frmOptions",
                       Function(f)
                           Member(Of RadioButton)(f, "optChartSpeedAnalyzeEntireChart").Checked = True
                           Member(Of Button)(f, "cmdOK").PerformClick()
                           Return True
                       End Function)
            Assert.Equal(enuChartSpeed.Live, CType(oGlobals.ChartSpeed, enuChartSpeed))
        Finally
            Ini.SaveData("Options", "ChartSpeed", CInt(enuChartSpeed.ChartSpeedPoll))
            oGlobals.ChartSpeed = enuChartSpeed.ChartSpeedPoll
        End Try
    End Sub

    ''' <summary>
    ''' Tools > Options shows the internet timeout kept, refuses a bad one with its message and saves
    ''' a good one on OK; Help > About shows the product and the edition of the licence.
    ''' </summary>
    <Fact>
    Public Sub ToolsOptionsChecksAndSavesAndHelpAboutShowsTheProduct()
        Dim fOldTimeout As Single = Ini.LoadData("WEB", "InternetTimeout", 5.0!)
        ' The Tools menu works once a profile is open (the group signal settings are the profile's).
        P.UI(Sub() P.Core.mnuFileNewClick(P.ProfilePath("Options")))
        Try
            Ini.SaveData("WEB", "InternetTimeout", 9.0!)
            Dim sShown As String = ""
            Dim oOptions As Form = WithDialog(Sub() P.Core.mnuToolsOptionsClick(), "frmOptions",
                                              Function(f)
                                                  sShown = Member(Of TextBox)(f, "txtConnectTime").Text
                                                  Member(Of TextBox)(f, "txtConnectTime").Text = ""
                                                  Return f
                                              End Function)
            Assert.Equal("9", sShown)
            Assert.Contains("Please enter a valid timeout value", WithMessage(Sub() Member(Of Button)(oOptions, "cmdOK").PerformClick()))
            P.UI(Sub()
                     Member(Of TextBox)(oOptions, "txtConnectTime").Text = "12"
                     Member(Of Button)(oOptions, "cmdOK").PerformClick()
                 End Sub)
            Assert.Equal(12.0!, CSng(Ini.LoadData("WEB", "InternetTimeout", 0.0!)))
        Finally
            Ini.SaveData("WEB", "InternetTimeout", fOldTimeout)
        End Try

        Assert.Equal("VelmeVik 8.0", WithDialog(Sub() P.Core.mnuHelpAboutClick(), "frmAbout",
                                                Function(f)
                                                    Dim sProduct As String = Member(Of Label)(f, "lblProductName").Text
                                                    Member(Of Button)(f, "cmdOK").PerformClick()
                                                    Return sProduct
                                                End Function))
    End Sub

    ''' <summary>
    ''' New in the To-Do list's strategies offers the templates of AppPath\Strategies\Template,
    ''' refuses an empty name with its message, and makes the strategy of the name typed from the
    ''' template chosen (enabled, then opened in its editor).
    ''' </summary>
    <Fact>
    Public Sub ToDoListNewStrategyComesFromATemplate()
        Dim sTemplates As String = Path.Combine(P.AppDir, "Strategies", "Template")
        P.UI(Sub()
                 NewStrategy("Tmpl")
                 Directory.CreateDirectory(sTemplates)
                 File.Move(Path.Combine(P.AppDir, "Strategies", "Tmpl.ots"), Path.Combine(sTemplates, "Tmpl.ots"))
                 P.Core.mnuFileNewClick(P.ProfilePath("NewStrategy"))
             End Sub)
        Dim oList As Form = WithDialog(Sub() P.Field(Of ToolStripMenuItem)("mnuEditToDoList").PerformClick(), "frmToDoList", Function(f) f)
        Try
            Dim oSelector As Object = Member(Of Object)(oList, "ctlStrategySelector")
            Dim oNew As Form = WithDialog(Sub() Member(Of Button)(oSelector, "cmdNew").PerformClick(), "frmStrategyNew", Function(f) f)
            Assert.Equal("Tmpl", P.UI(Function() Member(Of ComboBox)(oNew, "cmbStrategyBase").Text))
            Assert.Equal("Enter a name for the new strategy.", WithMessage(Sub() Member(Of Button)(oNew, "cmdOK").PerformClick()))
            P.UI(Sub() Member(Of TextBox)(oNew, "txtStrategyName").Text = "Made New")
            WithDialog(Sub() Member(Of Button)(oNew, "cmdOK").PerformClick(), "frmBlockStops",
                       Function(f)
                           Member(Of Button)(f, "cmdCancel").PerformClick()
                           Return True
                       End Function)
            Assert.True(File.Exists(Path.Combine(P.AppDir, "Strategies", "Made New.ots")))
            Assert.True(P.UI(Function() CType(VTUtility80.modUtilityMain.goVote, VTVotingEngine80.CStrategyManager).IsStrategyEnabled("Made New")))
        Finally
            P.UI(Sub()
                     oList.Close()
                     CType(VTUtility80.modUtilityMain.goVote, VTVotingEngine80.CStrategyManager).DeleteStrategy("Made New")
                 End Sub)
            Directory.Delete(sTemplates, True)
        End Try
    End Sub

    ''' <summary>
    ''' The seasonality module the program made at its start shows a symbol's window; its Settings
    ''' show the module's values, refuse an empty threshold with their message and save a good one.
    ''' </summary>
    <Fact>
    Public Sub SeasonalityModuleSettingsCheckAndSave()
        Dim oModule As ISeasonalityModuleBase = CType(P.Core.GetgoGlobals, Object).goSeasonalityModule
        P.UI(Sub() oModule.ShowUI("SEA", "US", "NYSE", enuSymbolType.enuSymbolTypeStock))
        Dim oWindow As Form = P.UI(Function() Application.OpenForms.Cast(Of Form).Single(Function(f) f.GetType().Name = "frmSeasonality"))
        Try
            Dim sShown As String = ""
            Dim oSettings As Form = WithDialog(Sub() Member(Of Button)(oWindow, "cmdSettings").PerformClick(), "frmSeasonalitySettings",
                                               Function(f)
                                                   sShown = Member(Of TextBox)(f, "txtThresholdAvg").Text
                                                   Member(Of TextBox)(f, "txtThresholdAvg").Text = ""
                                                   Return f
                                               End Function)
            Assert.Equal("3.0", sShown)
            Assert.Contains("needs to be numeric", WithMessage(Sub() Member(Of Button)(oSettings, "cmdOK").PerformClick()))
            ' OK asks first whether the daily bars loaded should cover the years analysed (No here).
            Assert.Contains("not enough", WithDialog(Sub()
                                                         Member(Of TextBox)(oSettings, "txtThresholdAvg").Text = "4"
                                                         Member(Of Button)(oSettings, "cmdOK").PerformClick()
                                                     End Sub, "MessageBoxForm",
                                                     Function(oBox)
                                                         oBox.DialogResult = DialogResult.No
                                                         Return Member(Of String)(oBox, "msgbox_text")
                                                     End Function))
            Assert.Equal(0.04!, CSng(Ini.LoadData("SeasonalityModule", "ThresholdAvg", 0.0!)))
        Finally
            P.UI(Sub() oModule.Dispose())
            Ini.DeleteSection("SeasonalityModule")
        End Try
    End Sub

End Class
