Imports System.Windows.Forms
Imports VTBase80

''' <summary>
''' The Test menu's runs on the data sets they make (039 CTesting and the core's own over a test
''' profile), the chart window's playback and its chart book, through the running program.
''' </summary>
Partial Public Class ProgramTests

    ''' <summary>
    ''' Each run of the Test menu passes on its data sets and says so; the measurements each have
    ''' their item; Specific Random plays the seed of the last random run again; the test profiles
    ''' are gone afterwards.
    ''' </summary>
    <Fact>
    Public Sub TestMenuRunsPassOnTheirDataSets()
        Dim colRuns As New Dictionary(Of String, Action) From {
            {"Charting", Sub() P.Core.mnuTestChartingClick()}, {"Sizing", Sub() P.Core.mnuTestSizingClick()},
            {"Page Up/Down", Sub() P.Core.mnuTestPageUpDownClick()}, {"Graphical Objects", Sub() P.Core.mnuTestGraphicalObjectsClick()},
            {"Indicators", Sub() P.Core.mnuTestIndicatorsClick()}, {"Measurements", Sub() P.Core.mnuTestMeasurementsAllShortRunClick()},
            {"Transforms", Sub() P.Core.mnuTestTransformsClick()}, {"Exchange Info", Sub() P.Core.mnuTestExchangeInfoClick()},
            {"Data Feeds", Sub() P.Core.mnuTestDataFeedsClick()}, {"Edit List", Sub() P.Core.mnuTestEditListClick()},
            {"File Menus", Sub() P.Core.mnuTestFileMenusClick()}, {"Alerts", Sub() P.Core.mnuTestAlertsClick()},
            {"User Interface Random", Sub() P.Core.mnuTestUserInterfaceRandomClick()}}
        Dim asActual As List(Of String) = colRuns.Values.Select(Function(o) WithMessage(o)).ToList()
        IO.File.WriteAllLines("/tmp/pb_actual.txt", asActual) 'DEBUG
        Assert.Equal(colRuns.Keys.Select(Function(s) s & ": passed.").ToList(), asActual)

        Dim asMeasurements As List(Of String) = P.UI(Function() P.Field(Of ToolStripMenuItem)("mnuTestMeasurements").DropDownItems.Cast(Of ToolStripItem).Select(Function(o) o.Text).ToList())
        Assert.Contains("CMeasureTrend", asMeasurements)
        Assert.Equal("CMeasureTrend: passed.", WithMessage(Sub() P.Core.mnuTestMeasurementSpecificClick("CMeasureTrend")))

        Dim sSeed As String = System.Text.RegularExpressions.Regex.Match(LogText(), "User interface random run, seed (\d+)").Groups(1).Value
        Assert.Equal("User Interface Specific Random: passed.", WithMessage(Sub() P.Core.mnuTestUserInterfaceSpecificRandomClick()))
        Assert.Equal(2, System.Text.RegularExpressions.Regex.Matches(LogText(), "random run, seed " & sSeed & "\b").Count)
        Assert.Empty(IO.Directory.GetFiles(IO.Path.Combine(P.AppDir, "PROFILES"), "Test *.vtp"))
    End Sub

End Class
