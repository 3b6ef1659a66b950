''' <summary>
''' The chart and its template: the template's options and plots applied to the chart, the chart
''' options dialog, the panes of the plots, and the plottables the chart menu offers.
''' </summary>
Partial Public Class CChart

    ' The template whose changes the chart follows.
    Private moHookedTemplate As CChartTemplate

    ''' <summary>
    ''' Takes the template's options (and with bPlots, or an update of the plots, its plots) and
    ''' draws the chart again when bRedraw.
    ''' </summary>
    Private Sub ApplyTemplate(ByVal bRedraw As Boolean, ByVal bPlots As Boolean, ByVal nUpdate As CChartTemplate.enuTemplateUpdate)
        If moTemplate Is Nothing Then Exit Sub

        If moHookedTemplate IsNot moTemplate Then
            If moHookedTemplate IsNot Nothing Then RemoveHandler moHookedTemplate.Refreshed, AddressOf Template_Refreshed
            AddHandler moTemplate.Refreshed, AddressOf Template_Refreshed
            moHookedTemplate = moTemplate
        End If

        If nUpdate <> CChartTemplate.enuTemplateUpdate.enuAllPlots Then
            With moTemplate
                mnChartType = .ChartType
                mbLogScale = .LogScale
                mbScaleAtLeft = .PriceScaleLeft
                mbDisplayGrid = .DisplayGrid
                mbShowVolumeData = .ShowVolume
                mbBacktestMarksVisible = .MarkBacktest
                mbForwardTestMarksVisible = .MarkForwardTest
                mbShowEntryDelays = .ShowEntryDelays
                mbShowExitDelays = .ShowExitDelays
                mbSignalsVisible = .PlotVotedSignals
                mlColorBackground = .Color("Background")
                mlColorRTStatsBackground = .Color("BackgroundStatistics")
                mlColorText = .Color("Text")
                mlColorTitle = .Color("TitleText")
                mlColorGrid = .Color("Grid")
                mlColorDivider = .Color("Divider")
                mlColorPriceUpBar = .Color("PriceUpBar")
                mlColorPriceDownBar = .Color("PriceDownBar")
                mlColorBarEdgeUp = .Color("BarEdgeUp")
                mlColorBarEdgeDown = .Color("BarEdgeDown")
                mlColorVolumeUp = .Color("VolumeUp")
                mlColorVolumeDown = .Color("VolumeDown")
                mlColorBTMarks = .Color("BTMarks")
                mlColorDataValuesBackground = .Color("DataValuesBackground")
                mlColorDataValuesText = .Color("DataValuesText")
                mlColorRTStatsText = .Color("RTStatsText")
                If moFont IsNot Nothing Then moFont.Dispose()
                moFont = .Font
                Dim colFields As New List(Of enuChartField)
                For i As Integer = 0 To CChartTemplate.NUM_RT_FIELDS - 1
                    If .RTField(i) <> enuChartField.enuChartFieldNone Then colFields.Add(.RTField(i))
                Next
                manRTFields = colFields.ToArray()
                mnNumRTFields = manRTFields.Length
            End With
        End If

        If bPlots Or nUpdate = CChartTemplate.enuTemplateUpdate.enuAllPlots Then
            ' The template's plots that are on replace those made from it; the patterns that the
            ' patterns feature plots on the chart stay.
            For Each oPlot As IOTSystemPlotEx In New List(Of IOTSystemPlotEx)(mcolPlots)
                If oPlot.PlotType <> enuPlotType.enuPlotTypePatterns Then IOTGraphManager_DeleteSystemPlot(oPlot)
            Next
            For i As Integer = 0 To moTemplate.NumPlots - 1
                Dim oTemplatePlot As CTemplatePlot = moTemplate.Plot(i)
                If Not oTemplatePlot.Enabled Then Continue For
                Dim oPlottable As CPlottableBase = CTemplatePlot.CreatePlottable(oTemplatePlot.ProgID)
                oTemplatePlot.GiveTo(oPlottable)
                Dim oPlot As CSystemPlot = CType(IOTGraphManager_CreateSystemPlot(moDP, mnPeriodicity, mnCompression, oTemplatePlot.Caption, oTemplatePlot.Name, oTemplatePlot.PlotType, oTemplatePlot.ProgID, oPlottable), CSystemPlot)
                oPlot.LineColor = oTemplatePlot.LineColor
                oPlot.LineStyle = oTemplatePlot.LineStyle
                oPlot.LineWidth = oTemplatePlot.LineWidth
            Next
            ' A template that plots stops shows the strategies' trades (their stops and plans).
            If moTemplate.ShowStops AndAlso goVote IsNot Nothing Then IOTGraphManager_CreateSystemPlot(moDP, mnPeriodicity, mnCompression, TL("Strategies"), "", enuPlotType.TradeSystemPlot, "", goVote)
        End If

        SetDirty("ApplyTemplate")
        If bRedraw AndAlso moPicture IsNot Nothing Then moPicture.Refresh()
    End Sub

    Private Sub Template_Refreshed(ByVal oTemplate As CChartTemplate)
        ApplyTemplate(True, True, CChartTemplate.enuTemplateUpdate.enuAll)
    End Sub

    ''' <summary>
    ''' The chart options dialog on the chart's template; True when the user applied changes.
    ''' </summary>
    Public Function EditChartOptions(ByVal oOwner As IWin32Window) As Boolean
        Dim oForm As New frmChartOptions
        Try
            Return oForm.EditTemplate(moTemplate, oOwner)
        Finally
            oForm.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Gives a pane the value range of its plots; across it spans the bars on screen.
    ''' </summary>
    Friend Sub SetPaneScale(ByVal nArea As enuChartArea, ByVal fMin As Single, ByVal fMax As Single)
        With matScales(enuChartArea.enuChartAreaPrice).tUserScale
            SetChartScale(nArea, True, False, .fOriginX, fMin, .fWidth, fMax - fMin)
        End With
        ' Its scale column takes the same range.
        Dim nScaleArea As Integer = nArea + (enuChartArea.enuChartAreaFullPlot1Scale - enuChartArea.enuChartAreaFullPlot1)
        If nArea >= enuChartArea.enuChartAreaFullPlot1 AndAlso nArea <= enuChartArea.enuChartAreaFullPlot16 Then
            SetChartScale(nScaleArea, True, False, 0, fMin, 1, fMax - fMin)
        End If
    End Sub

    ''' <summary>
    ''' The labels of a pane's values on its scale column (afTicks, with asText or the values
    ''' themselves) into a buffer in pixels.
    ''' </summary>
    Friend Sub DrawPaneScale(ByVal nArea As enuChartArea, ByVal nBuffer As Integer, ByVal afTicks() As Single, ByVal asText() As String, ByVal lColor As Integer)
        If nArea < enuChartArea.enuChartAreaFullPlot1 OrElse nArea > enuChartArea.enuChartAreaFullPlot16 Then Exit Sub
        Dim nScaleArea As enuChartArea = CType(nArea + (enuChartArea.enuChartAreaFullPlot1Scale - enuChartArea.enuChartAreaFullPlot1), enuChartArea)
        Dim fLeft, fTop, fRight, fBottom, fDevX, fDevY As Single
        Dim fTextHeight As Single = moPicture.TextHeight("0")
        GetAreaCoordinates(nScaleArea, fLeft, fTop, fRight, fBottom)
        moPicture.EnableBuffer(nBuffer, True, 0)
        For i As Integer = 0 To afTicks.Length - 1
            ConvertCoordinates(nScaleArea, True, 0, afTicks(i), fDevX, fDevY)
            Dim sLabel As String
            If asText IsNot Nothing AndAlso i < asText.Length Then
                sLabel = asText(i)
            Else
                sLabel = CUtility.FormatNumberEx(afTicks(i))
            End If
            moPicture.Text(sLabel, fLeft + 6 * mfOnePixelSizeX, Math.Max(fTop, Math.Min(fBottom - fTextHeight, fDevY - fTextHeight / 2)), 0, 0, lColor, moFont, enuTextFormat.enuTextFormatLeftTop)
        Next
    End Sub

#Region "Chart menu"

    ''' <summary>
    ''' A menu of the plottables of a kind found in the program's parts (the classes that inherit
    ''' oBaseType) and, for indicators, the voting engine's script indicators, keyed sKey plus
    ''' the class name (ProgID).
    ''' </summary>
    Private Function CreatePlottablesMenu(ByVal sCaption As String, ByVal sKey As String, ByVal oBaseType As Type) As CMenuItem
        Dim oMenu As New CMenuItem
        Dim colNames As SortedList = frmChartOptions.FindPlottables(oBaseType)
        ' The script indicators are the voting engine's (VBAIndicator.Name), not compiled classes.
        If oBaseType Is GetType(CIndicatorBase) AndAlso VTVotingEngine80.modSDK.gcolAllIndicators IsNot Nothing Then
            For Each oPair As DictionaryEntry In VTVotingEngine80.modSDK.gcolAllIndicators
                If CStr(oPair.Value).StartsWith(VTVBA80.CIDE.VBAINDICATORID) Then colNames(oPair.Key) = oPair.Value
            Next
        End If
        oMenu.Initialize(sCaption, sKey, False)
        For Each oPair As DictionaryEntry In colNames
            oMenu.AddItem(CStr(oPair.Key), sKey & "|" & CStr(oPair.Value), False)
        Next
        oMenu.Enabled = colNames.Count > 0
        Return oMenu
    End Function

    Private Function CreateIndicatorsMenu(ByVal sCaption As String, ByVal sKey As String) As CMenuItem
        Return CreatePlottablesMenu(sCaption, sKey, GetType(CIndicatorBase))
    End Function

    Private Function CreateSystemsMenu(ByVal sCaption As String, ByVal sKey As String) As CMenuItem
        Return CreatePlottablesMenu(sCaption, sKey, GetType(CSystemBase))
    End Function

    Private Function CreateMeasurementsMenu(ByVal sCaption As String, ByVal sKey As String) As CMenuItem
        Return CreatePlottablesMenu(sCaption, sKey, GetType(CMeasurementBase))
    End Function

    ''' <summary>
    ''' The saved templates, the chart's own checked.
    ''' </summary>
    Private Function CreateTemplateApplyMenu(ByVal oChart As CChart, ByVal sCaption As String, ByVal sKey As String) As CMenuItem
        Dim oMenu As New CMenuItem
        oMenu.Initialize(sCaption, sKey, False)
        For Each sName As String In goChartTemplateMgr.GetTemplateNames()
            oMenu.AddItem(sName, sKey & "|" & sName, oChart.moTemplate IsNot Nothing AndAlso String.Equals(oChart.moTemplate.Name, sName, StringComparison.OrdinalIgnoreCase))
        Next
        Return oMenu
    End Function

#End Region

End Class
