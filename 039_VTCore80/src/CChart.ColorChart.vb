''' <summary>
''' The chart and its template's colour chart: each bar (and volume bar) takes the colour of the
''' rule that holds on it.
''' </summary>
Partial Public Class CChart

    ' The colour of each record's bar and volume bar by the colour chart's rules, -1 where none holds.
    Private manRuleBarColors() As Integer
    Private manRuleVolumeColors() As Integer

    ''' <summary>
    ''' The bars' colours by the rules of the template's price and volume panes, for the records of
    ''' the chart's data.
    ''' </summary>
    Private Sub ApplyColorChart()
        manRuleBarColors = Nothing
        manRuleVolumeColors = Nothing
        If moTemplate Is Nothing OrElse moDP Is Nothing Then Exit Sub
        manRuleBarColors = moTemplate.ColorChart.BarColors(enuPCDChartZone.enuChartZonePricePlot, moDP)
        manRuleVolumeColors = moTemplate.ColorChart.BarColors(enuPCDChartZone.enuChartZoneVolumePlot, moDP)
    End Sub

    ''' <summary>
    ''' The colour of a record's rule (from anColors), else lColor.
    ''' </summary>
    Private Shared Function RuleColor(ByVal anColors() As Integer, ByVal nRec As Integer, ByVal lColor As Integer) As Integer
        If anColors Is Nothing OrElse nRec < 0 OrElse nRec >= anColors.Length OrElse anColors(nRec) < 0 Then Return lColor
        Return anColors(nRec)
    End Function

End Class
