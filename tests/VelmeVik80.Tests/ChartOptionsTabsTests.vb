Imports System.Drawing
Imports System.Windows.Forms

''' <summary>
''' Edit > Chart Options through the running program: the settings of its tabs reach the dialog's
''' buttons and the chart.
''' </summary>
Partial Public Class ProgramTests

    ''' <summary>
    ''' Edit > Chart Options, open (on the default template) until oWork has run on it; Close then
    ''' applies and saves.
    ''' </summary>
    Private Sub WithChartOptions(ByVal oWork As Action(Of Form))
        P.Main.BeginInvoke(New MethodInvoker(Sub() P.Core.mnuEditChartOptionsClick()))
        Dim oDialog As Form = WaitForForm("frmChartOptions")
        Try
            oWork(oDialog)
        Finally
            P.UI(Sub() Member(Of Button)(oDialog, "cmdClose").PerformClick())
        End Try
    End Sub

    ''' <summary>
    ''' The dialog's tab that the user clicks (its buttons work only on the tab shown).
    ''' </summary>
    Private Sub ShowTab(ByVal oDialog As Form, ByVal sTab As String)
        Dim oTab As TabPage = Member(Of TabPage)(oDialog, sTab)
        CType(oTab.Parent, TabControl).SelectedTab = oTab
    End Sub

    ''' <summary>
    ''' Trades tab: ticking Plot Stops on Chart and picking a stop enables Edit at once, which opens
    ''' the stop's line settings.
    ''' </summary>
    <Fact>
    Public Sub ChartOptionsTradesTabEditsAStopRightAfterShowStopsIsTicked()
        WithChartOptions(
            Sub(oDialog)
                Dim cmdEditStop As Button = Member(Of Button)(oDialog, "cmdEditStop")
                Dim chkShowStops As CheckBox = Member(Of CheckBox)(oDialog, "chkShowStops")
                Assert.False(P.UI(Function() chkShowStops.Checked OrElse cmdEditStop.Enabled))
                P.UI(Sub()
                         ShowTab(oDialog, "tabTrades")
                         chkShowStops.Checked = True
                         Dim dtStops As DataTable = Member(Of DataTable)(oDialog, "mdtStops")
                         Member(Of VTUtility80.CGrid)(oDialog, "moGridStops").SelectRow(dtStops.Rows.IndexOf(dtStops.Select("Stop LIKE '%FixedLoss'")(0)))
                     End Sub)
                Assert.True(P.UI(Function() cmdEditStop.Enabled))
                Dim sTitle As String = WithDialog(Sub() cmdEditStop.PerformClick(), "frmPlottable",
                                                  Function(oStop)
                                                      oStop.Close()
                                                      Return oStop.Text
                                                  End Function)
                Assert.Contains("Fixed", sTitle)
                P.UI(Sub() chkShowStops.Checked = False)
                Assert.False(P.UI(Function() cmdEditStop.Enabled))
            End Sub)
    End Sub

    ''' <summary>
    ''' A colour chart rule button of the dialog clicked: its criteria box takes sRule, then its colour
    ''' dialog is answered OK (blue, the colour a new rule starts with).
    ''' </summary>
    Private Shared Function AllControls(ByVal oParent As Control) As IEnumerable(Of Control)
        Return oParent.Controls.Cast(Of Control).SelectMany(Function(o) {o}.Concat(AllControls(o)))
    End Function

    Private Sub EnterColorRule(ByVal oDialog As Form, ByVal sButton As String, ByVal sRule As String)
        Dim oButton As Button = Member(Of Button)(oDialog, sButton)
        WithDialog(Sub() oButton.PerformClick(), "Form",
                   Function(oBox)
                       oBox.Controls.OfType(Of TextBox).Single().Text = sRule
                       oBox.Controls.OfType(Of Button).First().PerformClick()
                       Return True
                   End Function)
        WithDialog(Sub()
                   End Sub, "DialogForm",
                   Function(oColors)
                       AllControls(oColors).OfType(Of Button).First(Function(o) o.Text = "OK").PerformClick()
                       Return True
                   End Function)
    End Sub

    ''' <summary>
    ''' The template's rules of the price bars deleted, and the template kept (a test's clean-up).
    ''' </summary>
    Private Sub ClearColorRules(ByVal oTemplate As VTCore80.CChartTemplate)
        If oTemplate Is Nothing Then Exit Sub
        P.UI(Sub()
                 Do While oTemplate.ColorChart(0).Area(0).NumRules > 0
                     oTemplate.ColorChart.DeleteColorChartRule(VTBase80.enuPCDChartZone.enuChartZonePricePlot, "Bars", 1)
                 Loop
                 oTemplate.Save()
             End Sub)
    End Sub

    ''' <summary>
    ''' Color Charts tab: a rule selected enables its buttons, which move, edit and delete it.
    ''' </summary>
    <Fact>
    Public Sub ChartOptionsColorChartsTabColoursTheBarsByItsRules()
        ' Closes 100 to 139, each above its open.
        Dim oWindow As Form = ChartSymbol("ColorChart", "CLR", 40)
        Dim oTemplate As VTCore80.CChartTemplate = Nothing
        Dim oArea As VTCore80.CColorPaneArea = Nothing
        Dim fnRules As Func(Of String) = Function() P.UI(Function() String.Join("|", Enumerable.Range(0, oArea.NumRules).Select(Function(i) oArea.Rule(i))))
        Try
            WithChartOptions(
                Sub(oDialog)
                    P.UI(Sub() ShowTab(oDialog, "tabColorCharts"))
                    oTemplate = P.UI(Function() Member(Of VTCore80.CChartTemplate)(oDialog, "Template"))
                    oArea = oTemplate.ColorChart(0).Area(0)
                    EnterColorRule(oDialog, "cmdPaneAddRule", "Close > Open")
                    EnterColorRule(oDialog, "cmdPaneAddRule", "Close > 200")
                    Assert.Equal("Close > Open|Close > 200", fnRules())
                    Dim asButtons() As String = {"cmdPaneEditRule", "cmdPaneDeleteRule", "cmdPaneMoveUpRule", "cmdPaneMoveDownRule"}
                    Assert.False(P.UI(Function() asButtons.Any(Function(s) Member(Of Button)(oDialog, s).Enabled)))
                    ' The grid's rows: Price, Bars, the two rules.
                    P.UI(Sub() Member(Of VTUtility80.CGrid)(oDialog, "moGridPanes").SelectRow(3))
                    Assert.True(P.UI(Function() asButtons.All(Function(s) Member(Of Button)(oDialog, s).Enabled)))
                    P.UI(Sub() Member(Of Button)(oDialog, "cmdPaneMoveUpRule").PerformClick())
                    Assert.Equal("Close > 200|Close > Open", fnRules())
                    EnterColorRule(oDialog, "cmdPaneEditRule", "Close > 120")
                    P.UI(Sub()
                             Member(Of VTUtility80.CGrid)(oDialog, "moGridPanes").SelectRow(3)
                             Member(Of Button)(oDialog, "cmdPaneDeleteRule").PerformClick()
                         End Sub)
                    Assert.Equal("Close > 120", fnRules())
                End Sub)
            ' The bars closing above 120 (the right ones) in the rule's blue, the others green.
            Dim oImage As Bitmap = ChartImage(oWindow)
            ' (Without the last price's mark at the price scale and the volume, both in the up colour.)
            Dim oPrices As New Rectangle(0, 60, 250, 95)
            Dim nBlue As Integer = LeftMost(oImage, Color.Blue, oPrices)
            Assert.True(nBlue > 50 AndAlso CountColor(oImage, Color.Blue, oPrices) > 40, LogText())
            Assert.True(CountColor(oImage, UP_COLOR, New Rectangle(0, 60, nBlue, 95)) > 40)
            Assert.Equal(0, CountColor(oImage, UP_COLOR, New Rectangle(nBlue, 60, 250 - nBlue, 95)))
        Finally
            ClearColorRules(oTemplate)
            CloseCharts()
        End Try
    End Sub

    ''' <summary>
    ''' Color Charts tab: a rule that does not build (added after one before the others is deleted)
    ''' colours no bar, and the others keep their own colours, also once it is deleted.
    ''' </summary>
    <Fact>
    Public Sub ChartOptionsColorRuleThatDoesNotBuildColoursNoBar()
        ' Closes 90 to 129: lows under 96 on the first 7 bars, closes above 120 on the last 9.
        Dim oWindow As Form = ChartSymbol("ColorRuleBad", "CLB", 40, Function(i) 90 + i)
        Dim aoColors() As Color = {Color.Blue, Color.FromArgb(255, 0, 255), Color.FromArgb(0, 128, 128)}
        Dim oTemplate As VTCore80.CChartTemplate = Nothing
        Dim fnAdd As Action(Of String, Integer) = Sub(sRule, nColor) oTemplate.ColorChart.AddColorChartRule(VTBase80.enuPCDChartZone.enuChartZonePricePlot, "Bars", sRule, nColor, "")
        Dim fnCounts As Func(Of Integer()) = Function() aoColors.Select(Function(o) CountColor(ChartImage(oWindow), o, New Rectangle(0, 60, 250, 95))).ToArray()
        Try
            WithChartOptions(Sub(oDialog) P.UI(Sub()
                                                   oTemplate = Member(Of VTCore80.CChartTemplate)(oDialog, "Template")
                                                   fnAdd("Close > 200", &HFFFF)
                                                   fnAdd("Close > 120", &HFF0000)
                                                   fnAdd("Low < 96", &HFF00FF)
                                               End Sub))
            Dim anGood() As Integer = fnCounts()
            Dim oImage As Bitmap = ChartImage(oWindow)
            Assert.True(anGood(0) > 20 AndAlso anGood(1) > 10 AndAlso anGood(2) = 0, String.Join(",", anGood))
            Assert.True(LeftMost(oImage, aoColors(1), New Rectangle(0, 60, 250, 95)) < LeftMost(oImage, aoColors(0), New Rectangle(0, 60, 250, 95)))
            ' The grid's rows: Price, Bars, the rules.
            Dim fnDelete As Action(Of Form, Integer) = Sub(oDialog, nRow) P.UI(Sub()
                                                                                 ShowTab(oDialog, "tabColorCharts")
                                                                                 Member(Of VTUtility80.CGrid)(oDialog, "moGridPanes").SelectRow(nRow)
                                                                                 Member(Of Button)(oDialog, "cmdPaneDeleteRule").PerformClick()
                                                                             End Sub)
            WithChartOptions(Sub(oDialog)
                                 fnDelete(oDialog, 2)
                                 P.UI(Sub() fnAdd("Close >", &H808000))
                             End Sub)
            Assert.Equal(anGood, fnCounts())
            Assert.Contains("did not build", LogText())
            WithChartOptions(Sub(oDialog) fnDelete(oDialog, 4))
            Assert.Equal(2, P.UI(Function() oTemplate.ColorChart(0).Area(0).NumRules))
            Assert.Equal(anGood, fnCounts())
        Finally
            ClearColorRules(oTemplate)
            CloseCharts()
        End Try
    End Sub

    ''' <summary>
    ''' Targets tab: ticked, Plot Cycles draws the cycles between the pivots (fewer with fewer sub
    ''' cycles or the directional ones, none when no turn is as large as the pivot sensitivity), Plot
    ''' Projection the next cycle and Plot Rule of Eights the eighths levels; unticked they go. The
    ''' dynamic target's targets, stop levels and time projection (licence DynamicTarget, refused
    ''' here) are not drawn; its drawing, called past the check, shows them.
    ''' </summary>
    <Fact>
    Public Sub ChartOptionsTargetsTabDrawsItsSettingsOnTheChart()
        Dim oCycle As Color = Color.FromArgb(255, 0, 255), oProjection As Color = Color.FromArgb(192, 0, 192), oEighths As Color = Color.FromArgb(192, 192, 0)
        Dim oTarget As Color = Color.FromArgb(0, 128, 255), oStop As Color = Color.FromArgb(255, 128, 0), oTime As Color = Color.FromArgb(0, 128, 128)
        ' A wave of closes 90 to 110 (about 25 bars a period), the last pivot a low 15 bars before the end, the next high due.
        Dim oWindow As Form = ChartSymbol("Targets", "TGT", 84, Function(i) CSng(100 + 10 * Math.Sin(i / 4.0)))
        Dim oTemplate As VTCore80.CChartTemplate = Nothing
        Dim fnSet As Action(Of Action(Of Form)) = Sub(oSet) WithChartOptions(Sub(oDialog)
                                                                                 oTemplate = Member(Of VTCore80.CChartTemplate)(oDialog, "Template")
                                                                                 P.UI(Sub()
                                                                                          ShowTab(oDialog, "tabTargets")
                                                                                          oSet(oDialog)
                                                                                      End Sub)
                                                                             End Sub)
        Dim fnCounts As Func(Of Color(), Integer()) = Function(aoColors)
                                                          Dim oImage As Bitmap = ChartImage(oWindow)
                                                          Return aoColors.Select(Function(o) CountColor(oImage, o, New Rectangle(0, 60, 264, 100))).ToArray()
                                                      End Function
        Try
            Assert.Equal({0, 0, 0}, fnCounts({oCycle, oProjection, oEighths}))
            fnSet(Sub(oDialog)
                      For Each sBox As String In {"chkPlotCycles", "chkPlotCycleProjection", "chkPlotRuleOfEigths"}
                          Member(Of CheckBox)(oDialog, sBox).Checked = True
                      Next
                  End Sub)
            Dim anAll() As Integer = fnCounts({oCycle, oProjection, oEighths})
            Assert.True(anAll(0) > 40 AndAlso anAll(1) > 5 AndAlso anAll(2) > 500, String.Join(",", anAll))
            fnSet(Sub(oDialog) Member(Of TextBox)(oDialog, "txtCycles").Text = "1")
            Dim nOne As Integer = fnCounts({oCycle})(0)
            Assert.True(nOne > 5 AndAlso nOne < anAll(0), nOne & " of " & anAll(0))
            fnSet(Sub(oDialog)
                      Member(Of TextBox)(oDialog, "txtCycles").Text = "3"
                      Member(Of RadioButton)(oDialog, "optDirectionalCycles").Checked = True
                  End Sub)
            Dim nDirectional As Integer = fnCounts({oCycle})(0)
            Assert.True(nDirectional > 5 AndAlso nDirectional < anAll(0), nDirectional & " of " & anAll(0))
            fnSet(Sub(oDialog) Member(Of TextBox)(oDialog, "txtPivotSensitivity").Text = "100")
            Assert.Equal({0, 0, 0}, fnCounts({oCycle, oProjection, oEighths}))
            fnSet(Sub(oDialog)
                      Member(Of TextBox)(oDialog, "txtPivotSensitivity").Text = "3"
                      For Each sBox As String In {"chkPlotCycles", "chkPlotCycleProjection", "chkPlotRuleOfEigths"}
                          Member(Of CheckBox)(oDialog, sBox).Checked = False
                      Next
                  End Sub)
            Assert.Equal({0, 0, 0}, fnCounts({oCycle, oProjection, oEighths}))

            ' The dynamic target, automatic: up after the last low, down after a high.
            fnSet(Sub(oDialog)
                      Member(Of RadioButton)(oDialog, "optDTAuto").Checked = True
                      For Each sBox As String In {"chkTarget1", "chkPlotWithStopLevels", "chkShowTimeProjection"}
                          Member(Of CheckBox)(oDialog, sBox).Checked = True
                      Next
                  End Sub)
            Assert.Equal({0, 0, 0}, fnCounts({oTarget, oStop, oTime}))
            DrawDynamicTarget(oWindow)
            Dim anTarget() As Integer = fnCounts({oTarget, oStop, oTime})
            Assert.True(anTarget.All(Function(n) n > 40), String.Join(",", anTarget))
            fnSet(Sub(oDialog) Member(Of RadioButton)(oDialog, "optDTNone").Checked = True)
            Assert.Equal({0, 0, 0}, fnCounts({oTarget, oStop, oTime}))
        Finally
            P.UI(Sub()
                     With oTemplate
                         .PlotCycles = False : .PlotCycleProjection = False : .PlotRuleOfEights = False : .AllCycles = True
                         .Cycles = 3 : .PivotSensitivity = 3 : .TargetMode = VTBase80.enuTargetMode.enuNone
                         .PlotWithStopLevels = False : .ShowTimeProjection = False
                         .Save()
                     End With
                 End Sub)
            CloseCharts()
        End Try
    End Sub

    ''' <summary>
    ''' The chart's dynamic target drawn past its licence check.
    ''' </summary>
    Private Sub DrawDynamicTarget(ByVal oWindow As Form)
        P.UI(Sub()
                 Dim oChart As Object = Member(Of IDictionary)(P.Core, "moChartViews").Values.Cast(Of Object).First(Function(o) o.Window Is oWindow).Chart
                 oChart.GetType().GetMethod("DrawDynamicTarget", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(oChart, Nothing)
             End Sub)
    End Sub

    ''' <summary>
    ''' Targets tab: the Target Method picked is the one the dynamic target (drawn past its licence
    ''' check) goes by, and the one shown when the dialog opens again.
    ''' </summary>
    <Fact>
    Public Sub ChartOptionsTargetMethodDrawsAndShowsThePickedMethod()
        ' Swings growing (the last cycle the largest), the last pivot a low 4 bars before the end.
        Dim oWindow As Form = ChartSymbol("TargetMethod", "TGM", 76, Function(i) CSng(100 + i / 4.0 * Math.Sin(i / 4.0)))
        Dim oTemplate As VTCore80.CChartTemplate = Nothing
        Dim sShown As String = Nothing
        ' The method picked: the row of its target line.
        Dim fnRow As Func(Of String, Integer) = Function(sMethod)
                                                    WithChartOptions(Sub(oDialog) P.UI(Sub()
                                                                                           oTemplate = Member(Of VTCore80.CChartTemplate)(oDialog, "Template")
                                                                                           ShowTab(oDialog, "tabTargets")
                                                                                           Dim cmbMethod As ComboBox = Member(Of ComboBox)(oDialog, "cmbTargetMethod")
                                                                                           sShown = cmbMethod.Text
                                                                                           cmbMethod.SelectedIndex = cmbMethod.FindStringExact(sMethod)
                                                                                           Member(Of RadioButton)(oDialog, "optDTAuto").Checked = True
                                                                                       End Sub))
                                                    DrawDynamicTarget(oWindow)
                                                    Dim oImage As Bitmap = ChartImage(oWindow)
                                                    Return Enumerable.Range(60, 100).OrderByDescending(Function(y) CountColor(oImage, Color.FromArgb(0, 128, 255), New Rectangle(0, y, 264, 1))).First()
                                                End Function
        Try
            Dim nATR As Integer = fnRow("Average True Range")
            Dim nPivots As Integer = fnRow("Pivots")
            Assert.Equal("Average True Range", sShown)
            Dim nCycles As Integer = fnRow("Cycles")
            Assert.Equal("Pivots", sShown)
            Assert.Equal(nCycles, fnRow("Cycles"))
            Assert.Equal("Cycles", sShown)
            ' Up from the last close by half the last cycle (Pivots), the average one (Cycles), the ATR.
            Assert.True(nPivots < nCycles - 3 AndAlso nCycles < nATR - 3, nPivots & "," & nCycles & "," & nATR)
        Finally
            P.UI(Sub()
                     oTemplate.TargetMode = VTBase80.enuTargetMode.enuNone
                     oTemplate.TargetMethod = 0
                     oTemplate.Save()
                 End Sub)
            CloseCharts()
        End Try
    End Sub

    ''' <summary>
    ''' Targets tab: while the target mode is not None, Horizontal Projection leaves that many bars
    ''' of room right of the last bar (the price area ends at 255).
    ''' </summary>
    <Fact>
    Public Sub ChartOptionsHorizontalProjectionLeavesRoomRightOfTheLastBar()
        Dim oWindow As Form = ChartSymbol("Projection", "HPJ", 40)
        Dim oTemplate As VTCore80.CChartTemplate = Nothing
        Dim colRoom As New List(Of Double)
        Try
            For Each sBars As String In {"10", "30", ""}
                WithChartOptions(Sub(oDialog) P.UI(Sub()
                                                       oTemplate = Member(Of VTCore80.CChartTemplate)(oDialog, "Template")
                                                       ShowTab(oDialog, "tabTargets")
                                                       Member(Of TextBox)(oDialog, "txtHorizontalProjection").Text = If(sBars.Length > 0, sBars, "10")
                                                       Member(Of RadioButton)(oDialog, If(sBars.Length > 0, "optDTAuto", "optDTNone")).Checked = True
                                                   End Sub))
                Dim oImage As Bitmap = ChartImage(oWindow)
                Dim anBars() As Integer = Enumerable.Range(0, 254).Where(Function(x) CountColor(oImage, UP_COLOR, New Rectangle(x, 52, 1, 110)) > 0).ToArray()
                colRoom.Add((255 - anBars.Last()) / ((anBars.Last() - anBars.First()) / 39.0))
            Next
            Assert.True(Math.Abs(colRoom(0) - 10) < 1.5 AndAlso Math.Abs(colRoom(1) - 30) < 1.5 AndAlso colRoom(2) < 1.5, String.Join(",", colRoom))
        Finally
            P.UI(Sub()
                     oTemplate.TargetMode = VTBase80.enuTargetMode.enuNone
                     oTemplate.Save()
                 End Sub)
            CloseCharts()
        End Try
    End Sub

End Class
