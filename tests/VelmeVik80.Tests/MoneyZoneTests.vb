Imports System.Windows.Forms
Imports VTBase80

''' <summary>
''' Tools > MoneyZone, as it runs once its licence check has passed (here the check refuses, see
''' ToolsSwitchTheGeometryServerMeasureTheChartsAndKeepMoneyZoneLicensed).
''' </summary>
Partial Public Class ProgramTests

    ''' <summary>
    ''' The Money Zone indicator goes on the open chart's template and the chart plots it on its bars:
    ''' on the last bar the zone of the 20 daily bars before it (lows 118 to highs 139).
    ''' </summary>
    <Fact>
    Public Sub MoneyZoneGoesOnTheOpenChart()
        Dim oWindow As Form = ChartSymbol("ChartMoneyZone", "MZC", 40)
        Dim oChart As Object = P.UI(Function() Member(Of Object)(Member(Of IDictionary)(P.Core, "moChartViews").Values.Cast(Of Object).Single(Function(o) Member(Of Control)(o, "Window") Is oWindow), "Chart"))
        Dim oTemplate As Object = P.UI(Function() oChart.Template)
        Try
            P.UI(Sub() P.Core.GetType().GetMethod("ShowMoneyZone", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(P.Core, Nothing))
            ChartImage(oWindow)
            Assert.Equal("VTMoneyZone80.CMoneyZone", oTemplate.Plot(oTemplate.NumPlots - 1).ProgID)
            Dim afUpper() As Single = Nothing, afLower() As Single = Nothing
            P.UI(Function()
                     Dim oPlot As IOTSystemPlotEx = Member(Of List(Of IOTSystemPlotEx))(oChart, "mcolPlots").Single(Function(o) o.ProgID = "VTMoneyZone80.CMoneyZone")
                     Return oPlot.GetChild().GetEntryFilterData(oPlot.DP, Nothing, afUpper, afLower, False)
                 End Function)
            Assert.Equal(40, afUpper.Length)
            Assert.InRange(afLower(39), 118.0F, afUpper(39) - 1)
            Assert.InRange(afUpper(39), afLower(39) + 1, 139.0F)
            Assert.Equal(0.0F, afUpper(38))
        Finally
            P.UI(Sub()
                     If oTemplate.Plot(oTemplate.NumPlots - 1).ProgID = "VTMoneyZone80.CMoneyZone" Then oTemplate.DeletePlot(oTemplate.NumPlots - 1)
                     oTemplate.Save()
                 End Sub)
            CloseCharts()
        End Try
    End Sub

End Class
