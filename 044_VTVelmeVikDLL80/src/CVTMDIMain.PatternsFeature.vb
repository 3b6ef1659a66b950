''' <summary>
''' View > Patterns Feature: while it is ticked, each chart window shows the patterns that the
''' pattern engine (009 CPatternManager, goPatternMgr) finds in the chart's bars. The engine analyses
''' them (AnalyzePatterns keeps the results by symbol and time frame, and runs only the finders the
''' licence allows) and plots them (PlotPatterns) on a plot of the chart (IOTSystemPlotEx of 039
''' CChart) at the profile's pattern strength, with the settings of Edit > Patterns. A chart that
''' opens or takes another symbol while it is ticked gets them too; unticked, the plots go.
''' </summary>
Partial Public Class CVTMDIMain

    ''' <summary>
    ''' The patterns plot of each chart window, by window id.
    ''' </summary>
    Private ReadOnly moPatternPlots As New Dictionary(Of Short, IOTSystemPlotEx)
    Private moPatternIndiLib As CIndicatorLibBase

    Private Sub TogglePatternsFeature()
        moUI.mnuViewPatternsFeatureChecked = Not moUI.mnuViewPatternsFeatureChecked
        For Each nWindowID As Short In New List(Of Short)(moChartViews.Keys)
            ShowChartPatterns(nWindowID)
        Next
    End Sub

    ''' <summary>
    ''' A chart window's patterns: plotted anew on its bars while the feature is ticked, else taken off.
    ''' </summary>
    Private Sub ShowChartPatterns(ByVal nWindowID As Short)
        Dim oView As CChartView = Nothing
        Dim oPlot As IOTSystemPlotEx = Nothing
        If Not moChartViews.TryGetValue(nWindowID, oView) Then Exit Sub
        Dim oGraphs As IOTGraphManager = CType(oView.Chart, IOTGraphManager)
        If moPatternPlots.TryGetValue(nWindowID, oPlot) Then
            oGraphs.DeleteSystemPlot(oPlot)
            moPatternPlots.Remove(nWindowID)
        End If

        Dim oDP As CNSDPBase = TryCast(CType(oView.Chart, IOTGraph).DataObject, CNSDPBase)
        If moUI.mnuViewPatternsFeatureChecked AndAlso goProfile IsNot Nothing AndAlso oDP IsNot Nothing AndAlso oDP.NumRec > 0 Then
            If moPatternIndiLib Is Nothing Then moPatternIndiLib = New VTIndi80.CIndicatorLib
            goPatternMgr.AnalyzePatterns(goProfile.Name, oDP, moPatternIndiLib, New CPatternInfo)
            oPlot = oGraphs.CreateSystemPlot(oDP, oDP.Periodicity, oDP.Compression, TL("Patterns"), "Patterns", enuPlotType.enuPlotTypePatterns, String.Empty, Nothing)
            goPatternMgr.PlotPatterns(goProfile.Name, oDP, moPatternIndiLib, oPlot, goOTProcessCallback.GetPatternPower(), Date.MinValue, Date.MinValue, String.Empty, String.Empty)
            moPatternPlots(nWindowID) = oPlot
        End If
        oView.Window.Invalidate()
    End Sub

End Class
