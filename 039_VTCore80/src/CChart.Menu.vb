''' <summary>
''' The chart menu's commands inside the chart: a pane inserted (the next hidden pane shown, empty,
''' where the next indicator goes), a pane removed (the selected plot's, else the last one) with
''' its plots taken off the template, the panes sized equal; Add Color Chart, the chart options
''' on their Color Charts tab.
''' </summary>
Partial Public Class CChart

    Public Function EditColorCharts(ByVal oOwner As IWin32Window) As Boolean
        Using oForm As New frmChartOptions
            oForm.tabsMain.SelectedTab = oForm.tabColorCharts
            Return oForm.EditTemplate(moTemplate, oOwner)
        End Using
    End Function

    Public Sub InsertPane()
        For nArea As Integer = enuChartArea.enuChartAreaFullPlot1 To enuChartArea.enuChartAreaFullPlot16
            If Not matPlotInfo(nArea).bVisible Then
                matPlotInfo(nArea).bVisible = True
                matPlotInfo(nArea).fHeightPercent = 1.0! / (mnNumFullPlots + 5)
                FixFullPlotSize(mfTotalUsableHeight)
                SetDirty("InsertPane")
                Exit Sub
            End If
        Next
    End Sub

    Public Sub RemovePane()
        Dim nArea As Integer = -1
        If SelectedPlot IsNot Nothing Then nArea = SelectedPlot.PlotArea
        If nArea < enuChartArea.enuChartAreaFullPlot1 OrElse nArea > enuChartArea.enuChartAreaFullPlot16 Then
            nArea = Enumerable.Range(enuChartArea.enuChartAreaFullPlot1, 16).LastOrDefault(Function(i) matPlotInfo(i).bVisible)
            If nArea = 0 Then Exit Sub
        End If
        Dim colPlots As List(Of IOTSystemPlotEx) = mcolPlots.Where(Function(o) o.PlotArea = nArea).ToList()
        If colPlots.Count = 0 Then
            matPlotInfo(nArea).bVisible = False
            matPlotInfo(nArea).fHeightPercent = 0
            FixFullPlotSize(mfTotalUsableHeight)
            SetDirty("RemovePane")
            Exit Sub
        End If
        For Each oPlot As IOTSystemPlotEx In colPlots
            RemoveTemplatePlot(oPlot)
        Next
        moTemplate.Refresh()
        moTemplate.Save()
    End Sub

    Public Sub SizePanesEqual()
        Dim colPanes As List(Of Integer) = Enumerable.Range(enuChartArea.enuChartAreaFullPlot1, 16).Where(Function(i) matPlotInfo(i).bVisible).ToList()
        If colPanes.Count = 0 Then Exit Sub
        Dim fShare As Single = colPanes.Sum(Function(i) matPlotInfo(i).fHeightPercent) / colPanes.Count
        For Each nArea As Integer In colPanes
            matPlotInfo(nArea).fHeightPercent = fShare
        Next
        FixFullPlotSize(mfTotalUsableHeight)
        SetDirty("SizePanesEqual")
    End Sub

End Class
