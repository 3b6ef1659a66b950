''' <summary>
''' The chart options dialog on a template (Edit > Chart Options, or a chart's settings): every
''' control shows the template's value when the dialog opens; a change in a check box, colour,
''' font or list applies at once (the charts that use the template show it); the text boxes apply
''' when they are left (a bad value gives its message); Close applies the rest, saves the template
''' and closes.
''' </summary>
Partial Friend Class frmChartOptions

    Private Shared ReadOnly masColorSchemes() As String = {"Light", "Dark", "Custom"}

    ' Template-plot index behind each row of the indicators and systems grids.
    Private Const COL_ON As String = "On"
    ''' <summary>
    ''' The three names are the columns of both tables that NewPlotsTable builds, and
    ''' PlotOn_ColumnChanged reacts only to edits of the On column.
    ''' </summary>
    Private Const COL_PLOT As String = "Plot"
    Private Const COL_INDEX As String = "Index"

    ''' <summary>
    ''' Only cmdClose_Click in this code sets it to True, after ApplyRest succeeded and the template
    ''' was saved. Closing the window any other way leaves it False, even though the live handlers
    ''' have already written their changes into moTemplate.
    ''' </summary>
    Private mbApplied As Boolean

    ''' <summary>
    ''' The template the dialog edits (another one when the user picks it or saves a copy).
    ''' </summary>
    Friend ReadOnly Property Template() As CChartTemplate
        Get
            Return moTemplate
        End Get
    End Property

    ''' <summary>
    ''' Shows the dialog on a template. True when the user closed it with the changes applied and
    ''' saved (the template is then Template).
    ''' </summary>
    Friend Function EditTemplate(ByVal oTemplate As CChartTemplate, ByVal oOwner As IWin32Window) As Boolean
        ' This must be set before LoadTemplate, which reads every control value from moTemplate.
        moTemplate = oTemplate
        ' It is reset on each call, so a reused dialog does not report a Close from an earlier
        ' session.
        mbApplied = False
        ' Close (also the cancel button, Esc) checks the fields before it closes the dialog
        ' itself; a DialogResult of its own would close it even after a bad value.
        cmdClose.DialogResult = DialogResult.None
        ' The controls are filled before the dialog is shown. LoadTemplate holds mbInit so that no
        ' change handler writes the loaded values back into the template.
        LoadTemplate()
        If oOwner Is Nothing Then
            ' ShowDialog blocks until the form closes, for example through Close() in
            ' cmdClose_Click. Only then is mbApplied read and returned.
            ShowDialog()
        Else
            ShowDialog(oOwner)
        End If
        Return mbApplied
    End Function

    ''' <summary>
    ''' Sets the caption through TL and leaves the trades tab texts to TranslateForm_TradesTab.
    ''' </summary>
    Protected Overrides Sub TranslateForm()
        Me.Text = TL("Chart Options")
        TranslateForm_TradesTab()
    End Sub

#Region "Loading"

    ''' <summary>
    ''' Every control shows the template's value.
    ''' </summary>
    Private Sub LoadTemplate()
        ' While mbInit is True, every change handler and ApplyTemplate return at once, so setting
        ' the controls below writes nothing back. The Finally resets it even if loading throws;
        ' otherwise every handler would stay silent.
        mbInit = True
        Try
            ' The lists are filled only once. LoadTemplate runs again after Save As and after a
            ' template pick, and refilling would duplicate the items.
            If cmbChartStyle.Items.Count = 0 Then
                cmbChartStyle.Items.AddRange(New Object() {TL("Bar"), TL("Candlestick"), TL("Line")})
                cmbColorScheme.Items.AddRange(New Object() {TL("Light"), TL("Dark"), TL("Custom")})
                cmbTargetMethod.Items.AddRange(New Object() {TL("Average True Range"), TL("Pivots"), TL("Cycles")})
                For Each oCombo As ComboBox In FieldCombos()
                    oCombo.Items.Clear()
                    oCombo.Items.Add(TL("(none)"))
                    For nField As Integer = enuChartField.enuChartFieldOpen To enuChartField.enuChartFieldBid
                        ' Removing the prefix from the member name shows enuChartFieldOpen as
                        ' "Open".
                        oCombo.Items.Add(CType(nField, enuChartField).ToString().Replace("enuChartField", ""))
                    Next
                Next
            End If

            With moTemplate
                ' Mod 3 keeps the index within the three items. ApplyRest turns the index back
                ' into eCandleStick for 1, ePoint_End for 2 and the bar type for anything else.
                cmbChartStyle.SelectedIndex = CInt(.ChartType) Mod 3
                chkLogScale.Checked = .LogScale
                chkPriceScalePosition.Checked = .PriceScaleLeft
                chkDisplayGrid.Checked = .DisplayGrid
                chkShowVolume.Checked = .ShowVolume
                chkMarkBacktest.Checked = .MarkBacktest
                chkMarkForwardTest.Checked = .MarkForwardTest
                ' FindStringExact gives -1 when no item reads "<offset> pixels", and Math.Max then
                ' selects the first item instead. For example, an offset of 7 with no "7 pixels"
                ' item shows index 0, but under mbInit the template keeps 7 until the user picks
                ' an item.
                cmbDateScaleOffset.SelectedIndex = Math.Max(0, cmbDateScaleOffset.FindStringExact(.DateScaleOffset & " pixels"))
                lblFontDisplay.Text = .Font.Name & ", " & .Font.SizeInPoints
                lblChevronFontDisplay.Text = .ChevronFont.Name & ", " & .ChevronFont.SizeInPoints
                ' The default template's name is compared without case, as the template tree does.
                chkDefaultTemplate.Checked = String.Equals(goChartTemplateMgr.GetDefaultTemplate(), .Name, StringComparison.OrdinalIgnoreCase)
                ' The scheme list always opens on Custom, whatever the colours are. Light and Dark
                ' act only when the user picks them.
                cmbColorScheme.SelectedIndex = 2
                For Each oPair As KeyValuePair(Of String, Label) In ColorLabels()
                    ' The template keeps colours as OLE integers. PickColor and
                    ' cmbColorScheme_SelectedIndexChanged convert them the same way, so a label
                    ' always shows the stored colour.
                    oPair.Value.BackColor = ColorTranslator.FromOle(.Color(oPair.Key))
                Next

                Dim colCombos As List(Of ComboBox) = FieldCombos()
                For i As Integer = 0 To colCombos.Count - 1
                    ' Slot i pairs with RTField(i), and +1 skips "(none)". A field stored as -1,
                    ' which is what ApplyRest writes for "(none)", therefore loads as index 0.
                    colCombos(i).SelectedIndex = CInt(.RTField(i)) + 1
                Next

                ' Targets are numbered 1 to 3, not from 0.
                chkTarget1.Checked = .Target(1)
                chkTarget2.Checked = .Target(2)
                chkTarget3.Checked = .Target(3)
                txtTarget1.Text = CStr(.TargetPercent(1))
                txtTarget2.Text = CStr(.TargetPercent(2))
                txtTarget3.Text = CStr(.TargetPercent(3))
                ' Math.Min clamps a method beyond the list to the last item. For example, a
                ' TargetMethod of 5 shows index 2.
                cmbTargetMethod.SelectedIndex = Math.Min(.TargetMethod, cmbTargetMethod.Items.Count - 1)
                chkPlotCycles.Checked = .PlotCycles
                chkPlotCycleProjection.Checked = .PlotCycleProjection
                ' Both option buttons are set explicitly so the group shows AllCycles either way.
                optAllCycles.Checked = .AllCycles
                optDirectionalCycles.Checked = Not .AllCycles
                chkPlotRuleOfEigths.Checked = .PlotRuleOfEights
                chkPlotWithStopLevels.Checked = .PlotWithStopLevels
                chkShowTimeProjection.Checked = .ShowTimeProjection
                txtCycles.Text = CStr(.Cycles)
                txtATRPeriods.Text = CStr(.ATRPeriods)
                txtPivotSensitivity.Text = CStr(.PivotSensitivity)
                txtLossNumerator.Text = CStr(.LossNumerator)
                txtLossDenominator.Text = CStr(.LossDenominator)
                txtVerticalProjection.Text = CStr(.VerticalProjection)
                txtHorizontalProjection.Text = CStr(.HorizontalProjection)
                ' The four comparisons check exactly one option only when TargetMode is one of
                ' these values. ApplyRest reads the options back in the order Auto, Short, Long,
                ' and falls back to None.
                optDTNone.Checked = .TargetMode = enuTargetMode.enuNone
                optDTAuto.Checked = .TargetMode = enuTargetMode.enuAuto
                optDTShort.Checked = .TargetMode = enuTargetMode.enuShort
                optDTLong.Checked = .TargetMode = enuTargetMode.enuLong
            End With

            ' Each loader below builds its tables again from moTemplate, so a reload after Save As
            ' or a template pick shows the new template's plots and panes.
            LoadTemplatesTree()
            LoadPlots()
            LoadPanes()
            ' Every assembly loaded at the time is scanned again on each load, so a stop class
            ' loaded later appears on the next load.
            mcolAllStops = FindPlottables(GetType(CStopBase))
            ' The grid wrapper is created only once per dialog, so moGridStops stays the single
            ' source of the SelectionChanged event that its handler listens to.
            If moGridStops Is Nothing Then moGridStops = New VTUtility80.CGrid(tdbStops, VTUtility80.CGrid.enuMultiSelect.enuMultiSelectSimple, False)
            InitTradesTab(goGlobals.goIni)
            tdbStops.DataSource = mdtStops
        Finally
            mbInit = False
        End Try
    End Sub

    ''' <summary>
    ''' The statistic field combos in slot order (cmbField01 to cmbField14).
    ''' </summary>
    Private Function FieldCombos() As List(Of ComboBox)
        ' The order is the slot order that both LoadTemplate and ApplyRest index by. A new list is
        ' built on each call.
        Return New List(Of ComboBox) From {cmbField01, cmbField02, cmbField03, cmbField04, cmbField05, cmbField06, cmbField07, cmbField08, cmbField09, cmbField10, cmbField11, cmbField12, cmbField13, cmbField14}
    End Function

    ''' <summary>
    ''' The colour labels by the template colour they show.
    ''' </summary>
    Private Function ColorLabels() As Dictionary(Of String, Label)
        ' The keys are the names passed to moTemplate.Color. PickColor and the scheme handler
        ' index this dictionary by name, so a colour name without a key here throws
        ' KeyNotFoundException.
        Return New Dictionary(Of String, Label) From {
            {"Background", lblColorBackground}, {"BackgroundStatistics", lblColorBackgroundStatistics}, {"Text", lblColorText},
            {"TitleText", lblColorTitleText}, {"Grid", lblColorGrid}, {"Divider", lblColorDivider}, {"PriceUpBar", lblColorPriceUpBar},
            {"PriceDownBar", lblColorPriceDownBar}, {"BarEdgeUp", lblColorBarEdgeUp}, {"BarEdgeDown", lblColorBarEdgeDown},
            {"VolumeUp", lblColorVolumeUp}, {"VolumeDown", lblColorVolumeDown}, {"BTMarks", lblColorBTMarks},
            {"DataValuesBackground", lblColorDataValuesBackground}, {"DataValuesText", lblColorDataValuesText},
            {"RTStatsText", lblColorRTStatsText}, {"TPMarkersStrategies", lblColorTPMarkersStrategies},
            {"TPMarkersBrokerage", lblColorTPMarkersBrokerage}, {"GainCurve", lblColorGainCurve}, {"LossCurve", lblColorLossCurve},
            {"BreakevenCurve", lblColorBreakevenCurve}, {"MultiPriceUpBar", lblMultiColorPriceUpBar},
            {"MultiPriceDownBar", lblMultiColorPriceDownBar}, {"MultiBarEdgeUp", lblMultiColorBarEdgeUp}, {"MultiBarEdgeDown", lblMultiColorBarEdgeDown}}
    End Function

    ''' <summary>
    ''' The saved templates under one node, the edited one selected.
    ''' </summary>
    Private Sub LoadTemplatesTree()
        ' LoadTemplatesTree runs only inside LoadTemplate, under mbInit. Setting SelectedNode
        ' raises AfterSelect, and cmbTemplates_AfterSelect ignores it there.
        cmbTemplates.Nodes.Clear()
        Dim oRoot As TreeNode = cmbTemplates.Nodes.Add(TL("Templates"))
        For Each sName As String In goChartTemplateMgr.GetTemplateNames()
            Dim oNode As TreeNode = oRoot.Nodes.Add(sName)
            ' Names are matched without case. When several saved names match, the last one stays
            ' selected.
            If String.Equals(sName, moTemplate.Name, StringComparison.OrdinalIgnoreCase) Then cmbTemplates.SelectedNode = oNode
        Next
        ' A template whose name is not among the saved ones still appears, as an extra node under
        ' the root, and is selected.
        If cmbTemplates.SelectedNode Is Nothing Then cmbTemplates.SelectedNode = oRoot.Nodes.Add(moTemplate.Name)
    End Sub

    ''' <summary>
    ''' The template's indicators and systems in their grids, each with its on box.
    ''' </summary>
    Private Sub LoadPlots()
        ' New tables are built on every call, so rows of plots removed or duplicated since the
        ' last load cannot linger.
        mdtIndicators = NewPlotsTable()
        mdtSystems = NewPlotsTable()
        ' Only indicator and system plots are listed, and each row keeps i, its position in the
        ' template. For example, plots [indicator, system, indicator] give indicator rows with
        ' indexes 0 and 2 and a system row with index 1.
        For i As Integer = 0 To moTemplate.NumPlots - 1
            Dim oPlot As CTemplatePlot = moTemplate.Plot(i)
            Select Case oPlot.PlotType
                Case enuPlotType.enuPlotTypeIndicator
                    mdtIndicators.Rows.Add(oPlot.Enabled, oPlot.Caption, i)
                Case enuPlotType.enuPlotTypeSystem
                    mdtSystems.Rows.Add(oPlot.Enabled, oPlot.Caption, i)
            End Select
        Next
        tdbIndicators.DataSource = mdtIndicators
        tdbSystems.DataSource = mdtSystems
        ' Like the stops wrapper, each grid wrapper is created only the first time. Later loads
        ' only rebind DataSource.
        If moGridIndicators Is Nothing Then moGridIndicators = New VTUtility80.CGrid(tdbIndicators, VTUtility80.CGrid.enuMultiSelect.enuMultiSelectSimple, False)
        If moGridSystems Is Nothing Then moGridSystems = New VTUtility80.CGrid(tdbSystems, VTUtility80.CGrid.enuMultiSelect.enuMultiSelectSimple, False)
        ' The handlers are attached after the rows are added. Because each call creates new
        ' tables, each table gets exactly one handler.
        AddHandler mdtIndicators.ColumnChanged, AddressOf PlotOn_ColumnChanged
        AddHandler mdtSystems.ColumnChanged, AddressOf PlotOn_ColumnChanged
    End Sub

    Private Shared Function NewPlotsTable() As DataTable
        Dim dtPlots As New DataTable
        ' Rows.Add in LoadPlots passes its values by position, so the columns must stay in the
        ' order On, Plot, Index.
        dtPlots.Columns.Add(COL_ON, GetType(Boolean))
        dtPlots.Columns.Add(COL_PLOT, GetType(String))
        dtPlots.Columns.Add(COL_INDEX, GetType(Integer))
        Return dtPlots
    End Function

    ''' <summary>
    ''' The colour chart rules: a title row a pane, an area row an area, then its rules.
    ''' </summary>
    Private Sub LoadPanes()
        ' The table is rebuilt on each call. The values in the Rows.Add calls below are
        ' positional, in the order Pane, Area, Criteria Rule, Symbol, Row Type, Priority, Color,
        ' Chart Zone.
        mdtPanes = New DataTable
        For Each sColumn As String In New String() {"Pane", "Area", "Criteria Rule", "Symbol", "Row Type"}
            mdtPanes.Columns.Add(sColumn, GetType(String))
        Next
        mdtPanes.Columns.Add("Priority", GetType(Integer))
        mdtPanes.Columns.Add("Color", GetType(Integer))
        mdtPanes.Columns.Add("Chart Zone", GetType(Integer))
        ' For example, a pane with one area holding two rules gives four rows: the pane title, the
        ' area title, and one row per rule.
        For nPane As Integer = 0 To moTemplate.ColorChart.NumPanes - 1
            Dim oPane As CColorPane = moTemplate.ColorChart(nPane)
            ' Title rows leave Area and Priority empty. RowRule reads an empty Priority as 0,
            ' which marks a row that holds no rule.
            mdtPanes.Rows.Add(oPane.Title, Nothing, Nothing, Nothing, ROW_TYPE_PANE_TITLE, Nothing, Nothing, CInt(oPane.ChartZone))
            For nArea As Integer = 0 To oPane.NumAreas - 1
                Dim oArea As CColorPaneArea = oPane.Area(nArea)
                ' Area title rows also leave Priority empty, so they count as rule-less rows as
                ' well.
                mdtPanes.Rows.Add(oPane.Title, oArea.Area, Nothing, Nothing, ROW_TYPE_AREA_TITLE, Nothing, Nothing, CInt(oPane.ChartZone))
                For nRule As Integer = 0 To oArea.NumRules - 1
                    ' The Priority column takes oArea.ColorRule(nRule) and the Color column takes
                    ' RuleColor(nRule). Every row carries the pane's chart zone, so RowRule can
                    ' find the pane from any row.
                    mdtPanes.Rows.Add(oPane.Title, oArea.Area, oArea.Rule(nRule), oArea.RuleSymbol(nRule), ROW_TYPE_DATA, oArea.ColorRule(nRule), oArea.RuleColor(nRule), CInt(oPane.ChartZone))
                Next
            Next
        Next
        tdbPanes.DataSource = mdtPanes
        If moGridPanes Is Nothing Then moGridPanes = New VTUtility80.CGrid(tdbPanes, VTUtility80.CGrid.enuMultiSelect.enuMultiSelectSimple, False)
    End Sub

    ''' <summary>
    ''' The plottables of a kind found in the program's parts, by name (their ProgIDs).
    ''' </summary>
    Friend Shared Function FindPlottables(ByVal oBaseType As Type) As SortedList
        ' Keys ignore case. A second type with the same trimmed name overwrites the first, so the
        ' last one found wins.
        Dim colPlottables As New SortedList(StringComparer.OrdinalIgnoreCase)
        For Each oAssembly As Reflection.Assembly In AppDomain.CurrentDomain.GetAssemblies()
            Dim aoTypes() As Type
            Try
                ' GetTypes fails as a whole when some types of an assembly cannot load.
                aoTypes = oAssembly.GetTypes()
            Catch ex As Reflection.ReflectionTypeLoadException
                ' The exception's Types array holds Nothing for each type that failed, so only the
                ' types that did load are kept.
                aoTypes = ex.Types.Where(Function(o) o IsNot Nothing).ToArray()
            End Try
            For Each oType As Type In aoTypes
                ' Only concrete public classes that derive from oBaseType and have a parameterless
                ' constructor qualify, the kinds of type that can be created from their name
                ' alone.
                If oType.IsClass AndAlso Not oType.IsAbstract AndAlso oType.IsPublic AndAlso oBaseType.IsAssignableFrom(oType) AndAlso oType.GetConstructor(Type.EmptyTypes) IsNot Nothing Then
                    ' TrimStart removes every leading "C", so CStopFixed is listed as StopFixed
                    ' and is mapped to its full type name.
                    colPlottables(oType.Name.TrimStart("C"c)) = oType.FullName
                End If
            Next
        Next
        Return colPlottables
    End Function

#End Region

#Region "Applying"

    ''' <summary>
    ''' The charts that use the template show it as it is now.
    ''' </summary>
    Private Sub ApplyTemplate()
        ' Handlers can run while LoadTemplate or a reload is setting controls, and nothing must be
        ' redrawn then.
        If mbInit Then Exit Sub
        ' Refresh runs only when the template reports itself Dirty, so a change that left it clean
        ' redraws nothing.
        If moTemplate.Dirty Then moTemplate.Refresh()
    End Sub

    ''' <summary>
    ''' Reads a number from a text box; an empty or bad one (or one below fMin) gives the form's
    ''' message, puts the focus back and returns False.
    ''' </summary>
    Private Function ReadNumber(ByVal txtBox As TextBox, ByVal sName As String, ByVal fMin As Single, ByRef fValue As Single) As Boolean
        ' Text is parsed after trimming, and empty text fails to parse. For example, with fMin 0,
        ' both "abc" and "-1" are rejected and "2.5" gives 2.5.
        If Not Single.TryParse(txtBox.Text.Trim(), fValue) OrElse fValue < fMin Then
            MsgBox(TL("Please enter a valid value for %1 (a number of %2 or more).", sName, fMin), MsgBoxStyle.Exclamation, TL("Invalid value"))
            ' The focus returns to the box with the bad value, and the False result makes the
            ' caller stop.
            txtBox.Focus()
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' The controls that apply on Close: chart style, statistics, targets, projections and the
    ''' dynamic target. False (with the field's message) when a value is not valid.
    ''' </summary>
    Private Function ApplyRest() As Boolean
        ' Fields are written one by one, so a bad value leaves the fields before it already in the
        ' template while the fields after it keep their old values.
        Dim fValue As Single
        With moTemplate
            .ChartType = CType(IIf(cmbChartStyle.SelectedIndex = 1, enuChartType.eCandleStick, IIf(cmbChartStyle.SelectedIndex = 2, enuChartType.ePoint_End, enuChartType.enuChartTypeBar)), enuChartType)
            Dim colCombos As List(Of ComboBox) = FieldCombos()
            For i As Integer = 0 To colCombos.Count - 1
                ' "(none)" at index 0 is stored as -1, which LoadTemplate turns back into index 0.
                .RTField(i) = CType(colCombos(i).SelectedIndex - 1, enuChartField)
            Next
            Dim atTargets() As TextBox = {txtTarget1, txtTarget2, txtTarget3}
            For nTarget As Integer = 1 To 3
                ' Each target percentage must be 0 or more. The box is checked even when its
                ' target is off and the box is disabled.
                If Not ReadNumber(atTargets(nTarget - 1), TL("target %1", nTarget), 0, fValue) Then Return False
                .TargetPercent(nTarget) = fValue
            Next
            If Not ReadNumber(txtVerticalProjection, TL("the vertical projection"), 0, fValue) Then Return False
            .VerticalProjection = fValue
            If Not ReadNumber(txtHorizontalProjection, TL("the horizontal projection"), 0, fValue) Then Return False
            .HorizontalProjection = fValue
            ' These five boxes take numbers of 1 or more through ApplyTargetSetting, the same path
            ' their Leave handler uses.
            For Each txtBox As TextBox In New TextBox() {txtCycles, txtATRPeriods, txtPivotSensitivity, txtLossNumerator, txtLossDenominator}
                If Not ApplyTargetSetting(txtBox) Then Return False
            Next
            ' When no method is selected, method 0 is stored.
            .TargetMethod = Math.Max(0, cmbTargetMethod.SelectedIndex)
            ' The options are tested in the order Auto, Short, Long. When none is checked, the
            ' mode is None.
            .TargetMode = CType(IIf(optDTAuto.Checked, enuTargetMode.enuAuto, IIf(optDTShort.Checked, enuTargetMode.enuShort, IIf(optDTLong.Checked, enuTargetMode.enuLong, enuTargetMode.enuNone))), enuTargetMode)
        End With
        UpdateTradesTab()
        Return True
    End Function

    ''' <summary>
    ''' Applies everything, saves the template (and makes it the default one when asked) and
    ''' closes; a bad value keeps the dialog open.
    ''' </summary>
    Private Sub cmdClose_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdClose.Click
        ' Exiting before Close keeps the dialog open on a bad value. ReadNumber has already shown
        ' the message and moved the focus.
        If Not ApplyRest() Then Exit Sub
        ' This refresh always runs, unlike ApplyTemplate, which needs Dirty, so the charts show
        ' the fields applied just now.
        moTemplate.Refresh()
        moTemplate.Save()
        ' The default is set only when the box is checked. Unchecking it does not clear the
        ' default here.
        If chkDefaultTemplate.Checked Then goChartTemplateMgr.SetDefaultTemplate(moTemplate.Name)
        mbApplied = True
        Close()
    End Sub

    ''' <summary>
    ''' Saves a copy of the template under a new name and edits the copy.
    ''' </summary>
    Private Sub cmdSaveAs_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdSaveAs.Click
        ' InputBox returns an empty string on Cancel, and Trim keeps it empty, so Cancel and a
        ' blank name both end the sub.
        Dim sName As String = InputBox(TL("Name of the new template:"), TL("Save Template As"), moTemplate.Name).Trim()
        If sName.Length = 0 Then Exit Sub
        ' The controls are applied first so the copy carries the values shown. A bad value stops
        ' before anything is copied.
        If Not ApplyRest() Then Exit Sub
        ' From here on the dialog edits the object the manager returns, and the Template property
        ' exposes that object.
        moTemplate = goChartTemplateMgr.SaveTemplateAs(moTemplate, sName)
        ' Reloading shows the copy in every control and selects its new node in the tree.
        LoadTemplate()
    End Sub

    ''' <summary>
    ''' Another template picked in the list is edited (the one edited so far keeps its changes).
    ''' </summary>
    Private Sub cmbTemplates_AfterSelect(ByVal sender As Object, ByVal e As TreeViewEventArgs) Handles cmbTemplates.AfterSelect
        ' mbInit skips the selection that LoadTemplatesTree makes itself. Reselecting the edited
        ' template's own node also does nothing.
        If mbInit OrElse String.Equals(e.Node.Text, moTemplate.Name, StringComparison.OrdinalIgnoreCase) Then Exit Sub
        Dim oTemplate As CChartTemplate = goChartTemplateMgr.GetTemplateEx(e.Node.Text, False)
        ' When the manager returns Nothing for the node's text, editing stays on the current
        ' template.
        If oTemplate Is Nothing Then Exit Sub
        ' The current template is applied and saved before the switch, so its changes are kept. A
        ' bad value stops the switch.
        If Not ApplyRest() Then Exit Sub
        moTemplate.Save()
        moTemplate = oTemplate
        LoadTemplate()
    End Sub

#End Region

#Region "Chart tab"

    Private Sub chkDisplayGrid_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chkDisplayGrid.CheckedChanged
        ' Each check box handler in these tabs follows this pattern: it returns during loading,
        ' writes its one template property, then redraws through ApplyTemplate.
        If mbInit Then Exit Sub
        moTemplate.DisplayGrid = chkDisplayGrid.Checked
        ApplyTemplate()
    End Sub

    Private Sub chkLogScale_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chkLogScale.CheckedChanged
        If mbInit Then Exit Sub
        moTemplate.LogScale = chkLogScale.Checked
        ApplyTemplate()
    End Sub

    Private Sub chkMarkBacktest_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chkMarkBacktest.CheckedChanged
        If mbInit Then Exit Sub
        moTemplate.MarkBacktest = chkMarkBacktest.Checked
        ApplyTemplate()
    End Sub

    Private Sub chkMarkForwardTest_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chkMarkForwardTest.CheckedChanged
        If mbInit Then Exit Sub
        moTemplate.MarkForwardTest = chkMarkForwardTest.Checked
        ApplyTemplate()
    End Sub

    Private Sub chkPriceScalePosition_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chkPriceScalePosition.CheckedChanged
        If mbInit Then Exit Sub
        moTemplate.PriceScaleLeft = chkPriceScalePosition.Checked
        ApplyTemplate()
    End Sub

    Private Sub chkShowVolume_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chkShowVolume.CheckedChanged
        If mbInit Then Exit Sub
        moTemplate.ShowVolume = chkShowVolume.Checked
        ApplyTemplate()
    End Sub

    ''' <summary>
    ''' The custom chart margin, from the list's "n pixels".
    ''' </summary>
    Private Sub cmbDateScaleOffset_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cmbDateScaleOffset.SelectedIndexChanged
        ' An index of -1 means nothing is selected, and there is nothing to read.
        If mbInit OrElse cmbDateScaleOffset.SelectedIndex < 0 Then Exit Sub
        ' Val reads the leading number of the item text. For example, "12 pixels" gives 12.
        moTemplate.DateScaleOffset = CInt(Val(CStr(cmbDateScaleOffset.SelectedItem)))
        ApplyTemplate()
    End Sub

    Private Sub cmdFont_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdFont.Click
        ' The font dialog starts from the template's font. Cancel leaves the template and label
        ' untouched.
        FontDialog1.Font = moTemplate.Font
        If FontDialog1.ShowDialog(Me) <> DialogResult.OK Then Exit Sub
        moTemplate.Font = FontDialog1.Font
        ' The label uses the same "name, size" format as LoadTemplate, for example "Arial, 9".
        lblFontDisplay.Text = FontDialog1.Font.Name & ", " & FontDialog1.Font.SizeInPoints
        ApplyTemplate()
    End Sub

    Private Sub cmdChevronFont_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdChevronFont.Click
        FontDialog1.Font = moTemplate.ChevronFont
        If FontDialog1.ShowDialog(Me) <> DialogResult.OK Then Exit Sub
        moTemplate.ChevronFont = FontDialog1.Font
        lblChevronFontDisplay.Text = FontDialog1.Font.Name & ", " & FontDialog1.Font.SizeInPoints
        ApplyTemplate()
    End Sub

#End Region

#Region "Colors tab"

    ''' <summary>
    ''' Picks the colour of sName (starting from the one shown); it applies at once and the colours
    ''' become the custom scheme.
    ''' </summary>
    Private Sub PickColor(ByVal sName As String)
        ' sName must be a key of ColorLabels; the label's colour is both where the picker starts
        ' and where it shows its result.
        Dim oLabel As Label = ColorLabels()(sName)
        ColorDialog1.Color = oLabel.BackColor
        If ColorDialog1.ShowDialog(Me) <> DialogResult.OK Then Exit Sub
        oLabel.BackColor = ColorDialog1.Color
        ' The template is given the colour as an OLE integer, matching FromOle in LoadTemplate.
        moTemplate.Color(sName) = ColorTranslator.ToOle(ColorDialog1.Color)
        ' With mbInit set, the list's move to Custom does not run
        ' cmbColorScheme_SelectedIndexChanged.
        mbInit = True
        cmbColorScheme.SelectedIndex = 2
        ' mbInit must be False again before ApplyTemplate, which returns at once while mbInit is
        ' set.
        mbInit = False
        ApplyTemplate()
    End Sub

    Private Sub cmdColorBTMarks_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdColorBTMarks.Click
        PickColor("BTMarks")
    End Sub

    Private Sub cmdColorBackground_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdColorBackground.Click
        PickColor("Background")
    End Sub

    Private Sub cmdColorBackgroundStatistics_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdColorBackgroundStatistics.Click
        PickColor("BackgroundStatistics")
    End Sub

    Private Sub cmdColorBarEdgeDown_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdColorBarEdgeDown.Click
        PickColor("BarEdgeDown")
    End Sub

    Private Sub cmdColorBarEdgeUp_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdColorBarEdgeUp.Click
        PickColor("BarEdgeUp")
    End Sub

    Private Sub cmdColorBreakevenCurve_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdColorBreakevenCurve.Click
        PickColor("BreakevenCurve")
    End Sub

    Private Sub cmdColorDataValuesBackground_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdColorDataValuesBackground.Click
        PickColor("DataValuesBackground")
    End Sub

    Private Sub cmdColorDataValuesText_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdColorDataValuesText.Click
        PickColor("DataValuesText")
    End Sub

    Private Sub cmdColorDivider_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdColorDivider.Click
        PickColor("Divider")
    End Sub

    Private Sub cmdColorGainCurve_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdColorGainCurve.Click
        PickColor("GainCurve")
    End Sub

    Private Sub cmdColorGrid_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdColorGrid.Click
        PickColor("Grid")
    End Sub

    Private Sub cmdColorLossCurve_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdColorLossCurve.Click
        PickColor("LossCurve")
    End Sub

    Private Sub cmdColorPriceDownBar_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdColorPriceDownBar.Click
        PickColor("PriceDownBar")
    End Sub

    Private Sub cmdColorPriceUpBar_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdColorPriceUpBar.Click
        PickColor("PriceUpBar")
    End Sub

    Private Sub cmdColorRTStatsText_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdColorRTStatsText.Click
        PickColor("RTStatsText")
    End Sub

    Private Sub cmdColorTPMarkersBrokerage_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdColorTPMarkersBrokerage.Click
        PickColor("TPMarkersBrokerage")
    End Sub

    Private Sub cmdColorTPMarkersStrategies_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdColorTPMarkersStrategies.Click
        PickColor("TPMarkersStrategies")
    End Sub

    Private Sub cmdColorText_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdColorText.Click
        PickColor("Text")
    End Sub

    Private Sub cmdColorTitleText_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdColorTitleText.Click
        PickColor("TitleText")
    End Sub

    Private Sub cmdColorVolumeDown_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdColorVolumeDown.Click
        PickColor("VolumeDown")
    End Sub

    Private Sub cmdColorVolumeUp_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdColorVolumeUp.Click
        PickColor("VolumeUp")
    End Sub

    Private Sub cmdMultiColorBarEdgeDown_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdMultiColorBarEdgeDown.Click
        PickColor("MultiBarEdgeDown")
    End Sub

    Private Sub cmdMultiColorBarEdgeUp_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdMultiColorBarEdgeUp.Click
        PickColor("MultiBarEdgeUp")
    End Sub

    Private Sub cmdMultiColorPriceDownBar_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdMultiColorPriceDownBar.Click
        PickColor("MultiPriceDownBar")
    End Sub

    Private Sub cmdMultiColorPriceUpBar_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdMultiColorPriceUpBar.Click
        PickColor("MultiPriceUpBar")
    End Sub

    ''' <summary>
    ''' A scheme gives its colours (Light: the template defaults, Dark: light on black); Custom
    ''' keeps the colours as they are.
    ''' </summary>
    Private Sub cmbColorScheme_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cmbColorScheme.SelectedIndexChanged
        ' Custom (index 2) and no selection (-1) leave the colours as they are.
        If mbInit OrElse cmbColorScheme.SelectedIndex < 0 OrElse cmbColorScheme.SelectedIndex = 2 Then Exit Sub
        ' True is passed for Dark (index 1) and False for Light (index 0).
        moTemplate.ApplyColorScheme(cmbColorScheme.SelectedIndex = 1)
        Dim colLabels As Dictionary(Of String, Label) = ColorLabels()
        ' Every label is refreshed from the template after the scheme is applied, so labels and
        ' template agree. Each name in ColorNames must be a key of ColorLabels.
        For Each sName As String In CChartTemplate.ColorNames
            colLabels(sName).BackColor = ColorTranslator.FromOle(moTemplate.Color(sName))
        Next
        ApplyTemplate()
    End Sub

    ''' <summary>
    ''' The colours of the scheme shown become the custom ones, to be changed one by one.
    ''' </summary>
    Private Sub cmdCopyToCustom_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdCopyToCustom.Click
        ' The colours already in the template and on the labels stay as they are. The list just
        ' moves to Custom without running its handler, so later picks change those colours.
        mbInit = True
        cmbColorScheme.SelectedIndex = 2
        mbInit = False
    End Sub

#End Region

#Region "Indicators and systems tabs"

    ''' <summary>
    ''' An on box of the indicators or systems grid turns its plot on or off.
    ''' </summary>
    Private Sub PlotOn_ColumnChanged(ByVal sender As Object, ByVal e As DataColumnChangeEventArgs)
        ' ColumnChanged fires for an edit of any column, but only the On box turns a plot on or
        ' off. mbInit also silences this handler while SetAllPlots writes the column.
        If mbInit OrElse e.Column.ColumnName <> COL_ON Then Exit Sub
        ' The row's Index column gives the plot's position in the template, and ProposedValue
        ' holds the box's new state.
        moTemplate.EnablePlot(CInt(e.Row(COL_INDEX)), CBool(e.ProposedValue))
        ApplyTemplate()
    End Sub

    ''' <summary>
    ''' The template plot of the grid's selected row (-1 when none is selected).
    ''' </summary>
    Private Shared Function SelectedPlotIndex(ByVal oGrid As C1.Win.C1TrueDBGrid.C1TrueDBGrid, ByVal dtPlots As DataTable) As Integer
        ' Without selected rows, the grid's current row is used when it lies within the table. For
        ' example, with three rows and Row = 2, the Index of the third row is returned.
        If oGrid.SelectedRows.Count = 0 Then
            If oGrid.Row < 0 OrElse oGrid.Row >= dtPlots.Rows.Count Then Return -1
            Return CInt(dtPlots.Rows(oGrid.Row)(COL_INDEX))
        End If
        Return CInt(dtPlots.Rows(oGrid.SelectedRows(0))(COL_INDEX))
    End Function

    Private Sub SetAllPlots(ByVal dtPlots As DataTable, ByVal bOn As Boolean)
        ' mbInit stops PlotOn_ColumnChanged from running for each row written. The loop calls
        ' EnablePlot itself, and one ApplyTemplate redraws at the end.
        mbInit = True
        For Each drPlot As DataRow In dtPlots.Rows
            drPlot(COL_ON) = bOn
            moTemplate.EnablePlot(CInt(drPlot(COL_INDEX)), bOn)
        Next
        mbInit = False
        ApplyTemplate()
    End Sub

    Private Sub cmdAllIndicatorsOff_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdAllIndicatorsOff.Click
        SetAllPlots(mdtIndicators, False)
    End Sub

    Private Sub cmdAllSystemsOff_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdAllSystemsOff.Click
        SetAllPlots(mdtSystems, False)
    End Sub

    Private Sub DuplicatePlot(ByVal oGrid As C1.Win.C1TrueDBGrid.C1TrueDBGrid, ByVal dtPlots As DataTable)
        Dim nPlot As Integer = SelectedPlotIndex(oGrid, dtPlots)
        If nPlot < 0 Then
            MsgBox(TL("Please select the plot to duplicate."), MsgBoxStyle.Exclamation, TL("Duplicate"))
            Exit Sub
        End If
        ' After the template duplicates the plot, the grids are rebuilt under mbInit so they list
        ' the new plot with its template index.
        moTemplate.DuplicatePlot(nPlot)
        mbInit = True
        LoadPlots()
        mbInit = False
        ApplyTemplate()
    End Sub

    Private Sub cmdDuplicateIndicator_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdDuplicateIndicator.Click
        DuplicatePlot(tdbIndicators, mdtIndicators)
    End Sub

    Private Sub cmdDuplicateSystem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdDuplicateSystem.Click
        DuplicatePlot(tdbSystems, mdtSystems)
    End Sub

    ''' <summary>
    ''' The parameters of the selected plot (its settings dialog); OK keeps them in the template.
    ''' </summary>
    Private Sub EditPlot(ByVal oGrid As C1.Win.C1TrueDBGrid.C1TrueDBGrid, ByVal dtPlots As DataTable)
        Dim nPlot As Integer = SelectedPlotIndex(oGrid, dtPlots)
        If nPlot < 0 Then Exit Sub
        Dim oTemplatePlot As CTemplatePlot = moTemplate.Plot(nPlot)
        ' A new plottable is created from the plot's ProgID and given the plot's settings, so the
        ' settings dialog edits that object rather than the template itself.
        Dim oPlottable As CPlottableBase = CTemplatePlot.CreatePlottable(oTemplatePlot.ProgID)
        oTemplatePlot.GiveTo(oPlottable)
        Using oDialog As New frmPlottableSettings
            oDialog.Initialize(oPlottable, oTemplatePlot.ProgID)
            ' Leaving the Using block disposes the dialog. When the dialog reports no OK, the
            ' template is left unchanged.
            If Not oDialog.ShowSettingsForm() Then Exit Sub
        End Using
        ' The edited plottable is written back into the template at the same index, and the grids
        ' are reloaded from the template.
        moTemplate.UpdatePlot(nPlot, oPlottable)
        mbInit = True
        LoadPlots()
        mbInit = False
        ApplyTemplate()
    End Sub

    Private Sub cmdEditIndicator_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdEditIndicator.Click, tdbIndicators.DoubleClick
        EditPlot(tdbIndicators, mdtIndicators)
    End Sub

    Private Sub cmdEditSystem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdEditSystem.Click, tdbSystems.DoubleClick
        EditPlot(tdbSystems, mdtSystems)
    End Sub

#End Region

#Region "Trades tab"

    Private Sub cmdEditStop_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdEditStop.Click, tdbStops.DoubleClick
        EditStop()
    End Sub

    ''' <summary>
    ''' A selection change in the stops grid brings the trades tab up to date.
    ''' </summary>
    Private Sub moGridStops_SelectionChanged() Handles moGridStops.SelectionChanged
        UpdateTradesTab()
    End Sub

    Private Sub cmdEditFulcrum_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdEditFulcrum.Click
        EditFulcrum()
    End Sub

#End Region

#Region "Targets tab"

    ''' <summary>
    ''' One handler serves all three boxes, so all three targets are written each time. Each target
    ''' text box is enabled only while its target is on.
    ''' </summary>
    Private Sub chkTarget_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chkTarget1.CheckedChanged, chkTarget2.CheckedChanged, chkTarget3.CheckedChanged
        If mbInit Then Exit Sub
        moTemplate.Target(1) = chkTarget1.Checked
        moTemplate.Target(2) = chkTarget2.Checked
        moTemplate.Target(3) = chkTarget3.Checked
        txtTarget1.Enabled = chkTarget1.Checked
        txtTarget2.Enabled = chkTarget2.Checked
        txtTarget3.Enabled = chkTarget3.Checked
        ApplyTemplate()
    End Sub

    Private Sub chkPlotCycles_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chkPlotCycles.CheckedChanged
        If mbInit Then Exit Sub
        moTemplate.PlotCycles = chkPlotCycles.Checked
        ApplyTemplate()
    End Sub

    Private Sub chkPlotCycleProjection_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chkPlotCycleProjection.CheckedChanged
        If mbInit Then Exit Sub
        moTemplate.PlotCycleProjection = chkPlotCycleProjection.Checked
        ApplyTemplate()
    End Sub

    Private Sub optCycles_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles optAllCycles.CheckedChanged, optDirectionalCycles.CheckedChanged
        ' Switching options raises CheckedChanged for both the button turning off and the one
        ' turning on. Only the checked sender goes on, so each switch writes AllCycles once.
        If mbInit OrElse Not CType(sender, RadioButton).Checked Then Exit Sub
        moTemplate.AllCycles = optAllCycles.Checked
        ApplyTemplate()
    End Sub

    Private Sub chkPlotRuleOfEigths_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chkPlotRuleOfEigths.CheckedChanged
        If mbInit Then Exit Sub
        moTemplate.PlotRuleOfEights = chkPlotRuleOfEigths.Checked
        ApplyTemplate()
    End Sub

    Private Sub chkPlotWithStopLevels_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chkPlotWithStopLevels.CheckedChanged
        If mbInit Then Exit Sub
        moTemplate.PlotWithStopLevels = chkPlotWithStopLevels.Checked
        ApplyTemplate()
    End Sub

    Private Sub chkShowTimeProjection_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chkShowTimeProjection.CheckedChanged
        If mbInit Then Exit Sub
        moTemplate.ShowTimeProjection = chkShowTimeProjection.Checked
        ApplyTemplate()
    End Sub

    ''' <summary>
    ''' A target setting typed in a box (cycles, ATR periods, pivot sensitivity and the stop loss
    ''' ratio, all numbers of 1 or more) goes into the template; a bad one gives its message.
    ''' </summary>
    Private Function ApplyTargetSetting(ByVal txtBox As TextBox) As Boolean
        Dim fValue As Single
        ' The box is identified by reference. Any box other than the first three, the numerator
        ' and the denominator alike, is named "the stop loss ratio" in the message.
        Dim sName As String = CStr(IIf(txtBox Is txtCycles, TL("the cycles"), IIf(txtBox Is txtATRPeriods, TL("the ATR periods"), IIf(txtBox Is txtPivotSensitivity, TL("the pivot sensitivity"), TL("the stop loss ratio")))))
        ' Each of these settings must be at least 1. For example, "0" cycles is rejected, while
        ' "2.6" passes and CInt stores 3.
        If Not ReadNumber(txtBox, sName, 1, fValue) Then Return False
        If txtBox Is txtCycles Then
            moTemplate.Cycles = CInt(fValue)
        ElseIf txtBox Is txtATRPeriods Then
            moTemplate.ATRPeriods = CInt(fValue)
        ElseIf txtBox Is txtPivotSensitivity Then
            moTemplate.PivotSensitivity = fValue
        ElseIf txtBox Is txtLossNumerator Then
            moTemplate.LossNumerator = CInt(fValue)
        Else
            ' The Else branch takes every box not matched above, which is the denominator among
            ' the five boxes used.
            moTemplate.LossDenominator = CInt(fValue)
        End If
        Return True
    End Function

    Private Sub txtTargetSetting_Leave(ByVal sender As Object, ByVal e As EventArgs) Handles txtATRPeriods.Leave, txtCycles.Leave, txtLossDenominator.Leave, txtLossNumerator.Leave, txtPivotSensitivity.Leave
        If mbInit Then Exit Sub
        ' The charts are redrawn only when the value was valid. A bad value shows its message, and
        ' the focus goes back to the box.
        If ApplyTargetSetting(CType(sender, TextBox)) Then ApplyTemplate()
    End Sub

#End Region

#Region "Color charts tab"

    ''' <summary>
    ''' The pane, area and priority of a row of the panes grid (priority 0 on a title row).
    ''' </summary>
    Private Function RowRule(ByVal nRow As Integer, ByRef nZone As enuPCDChartZone, ByRef sArea As String, ByRef nPriority As Integer) As Boolean
        ' A row outside the table returns False and leaves the ByRef values as the caller set
        ' them.
        If nRow < 0 OrElse nRow >= mdtPanes.Rows.Count Then Return False
        Dim drRow As DataRow = mdtPanes.Rows(nRow)
        nZone = CType(CInt(drRow("Chart Zone")), enuPCDChartZone)
        ' A title row has no area and gets an empty string here, which the fallback below fills.
        sArea = CStr(VTUtility80.modDBUtils.ScreenForNull(drRow("Area"), ""))
        nPriority = CInt(VTUtility80.modDBUtils.ScreenForNull(drRow("Priority"), 0))
        ' A title row falls back to the first area of its zone's pane.
        If sArea.Length = 0 Then sArea = moTemplate.ColorChart(PaneIndexOf(nZone)).Area(0).Area
        Return True
    End Function

    Private Function PaneIndexOf(ByVal nZone As enuPCDChartZone) As Integer
        For i As Integer = 0 To moTemplate.ColorChart.NumPanes - 1
            If moTemplate.ColorChart(i).ChartZone = nZone Then Return i
        Next
        ' A zone that no pane has falls back to the first pane.
        Return 0
    End Function

    ''' <summary>
    ''' Adds a rule (on a title row, or with bAdd) or edits the rule of row nRow: its criteria
    ''' (sRule to start from) and its colour. An empty criteria gives the form's message.
    ''' </summary>
    Private Sub AddEditRule(ByVal nRow As Integer, ByVal bAdd As Boolean, ByVal sRule As String)
        ' These defaults are used when no row is selected: the price plot zone, the first area of
        ' the first pane, and the colour the picker starts from.
        Dim nZone As enuPCDChartZone = enuPCDChartZone.enuChartZonePricePlot
        Dim sArea As String = moTemplate.ColorChart(0).Area(0).Area
        Dim nPriority As Integer
        Dim nColor As Integer = &HFF0000
        Dim sSymbol As String = String.Empty

        ' With no valid row, the priority is 0, so a rule is added with the defaults above.
        If Not RowRule(nRow, nZone, sArea, nPriority) Then nPriority = 0
        ' A title or area row holds no rule to edit, so Edit and double-click add a rule to that
        ' pane or area instead.
        If nPriority = 0 Then bAdd = True
        If Not bAdd Then
            Dim drRow As DataRow = mdtPanes.Rows(nRow)
            ' Both rule buttons pass an empty sRule, so editing starts from the row's current
            ' criteria.
            If sRule.Length = 0 Then sRule = CStr(drRow("Criteria Rule"))
            nColor = CInt(drRow("Color"))
            sSymbol = CStr(VTUtility80.modDBUtils.ScreenForNull(drRow("Symbol"), ""))
        End If

        ' Cancel also returns an empty string, so it shows the same message as blank criteria.
        sRule = InputBox(TL("Criteria of the rule (bars where it holds take its colour):"), TL("Color Chart Rule"), sRule).Trim()
        If sRule.Length = 0 Then
            MsgBox(TL("Please enter the criteria of the rule."), MsgBoxStyle.Exclamation, TL("Color Chart Rule"))
            Exit Sub
        End If
        ColorDialog1.Color = ColorTranslator.FromOle(nColor)
        ' Cancelling the colour picker drops the whole add or edit.
        If ColorDialog1.ShowDialog(Me) <> DialogResult.OK Then Exit Sub
        nColor = ColorTranslator.ToOle(ColorDialog1.Color)

        If bAdd Then
            moTemplate.ColorChart.AddColorChartRule(nZone, sArea, sRule, nColor, sSymbol)
        Else
            moTemplate.ColorChart.EditColorChartRule(nZone, sArea, nPriority, sRule, nColor, sSymbol)
        End If
        ' The panes table is rebuilt so the new or changed rule appears in its place.
        LoadPanes()
        ApplyTemplate()
    End Sub

    Private Function SelectedPaneRow() As Integer
        ' The first selected row is used; without a selection, the grid's current row is used.
        If tdbPanes.SelectedRows.Count > 0 Then Return tdbPanes.SelectedRows(0)
        Return tdbPanes.Row
    End Function

    ''' <summary>
    ''' The rule buttons (edit, delete, move) work on a selected rule row, as the grid's popup does.
    ''' </summary>
    Private Sub moGridPanes_SelectionChanged() Handles moGridPanes.SelectionChanged
        Dim nZone As enuPCDChartZone
        Dim sArea As String = String.Empty
        Dim nPriority As Integer
        ' The rule buttons are enabled only when a row is selected and it carries a rule, which
        ' means a priority above 0.
        Dim bRule As Boolean = tdbPanes.SelectedRows.Count > 0 AndAlso RowRule(tdbPanes.SelectedRows(0), nZone, sArea, nPriority) AndAlso nPriority > 0
        For Each cmdRule As Button In New Button() {cmdPaneEditRule, cmdPaneDeleteRule, cmdPaneMoveUpRule, cmdPaneMoveDownRule}
            cmdRule.Enabled = bRule
        Next
    End Sub

    Private Sub cmdPaneAddRule_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdPaneAddRule.Click, muiAddColorChartRule.Click
        ' The selected row only chooses the pane and area that the new rule goes into.
        AddEditRule(SelectedPaneRow(), True, String.Empty)
    End Sub

    Private Sub cmdPaneEditRule_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdPaneEditRule.Click, muiEditColorChartRule.Click, tdbPanes.DoubleClick
        AddEditRule(SelectedPaneRow(), False, String.Empty)
    End Sub

    ''' <summary>
    ''' Moves the selected rule up (a higher priority) or down; the template's event swaps the rows.
    ''' </summary>
    Private Sub MoveRule(ByVal bUp As Boolean)
        Dim nZone As enuPCDChartZone
        Dim sArea As String = String.Empty
        Dim nPriority As Integer
        Dim nRow As Integer = SelectedPaneRow()
        ' Nothing happens when no row is found or the row is a title or area row.
        If Not RowRule(nRow, nZone, sArea, nPriority) OrElse nPriority = 0 Then Exit Sub
        ' The selection is moved only when the template reports that the rule moved. It follows
        ' the rule, so a rule on row 5 moved up leaves row 4 selected.
        If moTemplate.ColorChart.MoveColorChartRule(nZone, sArea, nPriority, bUp) Then
            moGridPanes.SelectRow(CInt(IIf(bUp, nRow - 1, nRow + 1)))
            ApplyTemplate()
        End If
    End Sub

    Private Sub cmdPaneMoveUpRule_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdPaneMoveUpRule.Click, muiMoveUpColorChartRule.Click
        MoveRule(True)
    End Sub

    Private Sub cmdPaneMoveDownRule_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdPaneMoveDownRule.Click, muiMoveDownColorChartRule.Click
        MoveRule(False)
    End Sub

#End Region

End Class
