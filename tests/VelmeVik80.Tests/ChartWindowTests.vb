Imports System.Drawing
Imports System.IO
Imports System.Windows.Forms
Imports VTBase80

''' <summary>
''' The chart window on a symbol of the open profile, through the running program: its bars, volume,
''' grid and scales drawn from the data files made here (the program's store, AppPath\Data), an
''' indicator added from the chart's menu, the window's keys, wheel and size, View > Reset View, a
''' trade of the feed's stand-in moving the last bar, and a trend line kept with the chart. The
''' image checked is the one on the screen.
''' </summary>
Partial Public Class ProgramTests

    ' The chart template's default colours (&HBBGGRR): up bars and volume, grid, an indicator's line,
    ' a trend line.
    Private Shared ReadOnly UP_COLOR As Color = Color.FromArgb(0, 128, 0)
    Private Shared ReadOnly GRID_COLOR As Color = Color.FromArgb(224, 224, 224)
    Private Shared ReadOnly PLOT_COLOR As Color = Color.FromArgb(0, 0, 192)
    Private Shared ReadOnly LINE_COLOR As Color = Color.FromArgb(0, 0, 255)
    Private Shared ReadOnly SELECTED_COLOR As Color = Color.FromArgb(64, 255, 255)

    ''' <summary>
    ''' nBars daily bars of a stock of exchange NYSE up to today's trade date (closes 100, 101, ...,
    ''' high close + 1, low close - 1, volume 1000 + 100 a bar), in the store's file.
    ''' </summary>
    Private Sub WriteDailyBars(ByVal sSymbol As String, ByVal nBars As Integer, Optional ByVal fnClose As Func(Of Integer, Single) = Nothing)
        Dim dDay As Date = Today
        Dim colLines As New List(Of String)
        For i As Integer = nBars - 1 To 0 Step -1
            Do While dDay.DayOfWeek = DayOfWeek.Saturday OrElse dDay.DayOfWeek = DayOfWeek.Sunday
                dDay = dDay.AddDays(-1)
            Loop
            Dim fClose As Single = If(fnClose Is Nothing, 100 + i, fnClose(i))
            colLines.Insert(0, String.Format(Globalization.CultureInfo.InvariantCulture, "{0:yyyy-MM-dd} 00:00:00,{1},{2},{3},{4},{5},0", dDay, fClose - 0.5, fClose + 1, fClose - 1, fClose, 1000 + 100 * i))
            dDay = dDay.AddDays(-1)
        Next
        Dim sDir As String = Path.Combine(P.AppDir, "Data", "US", "NYSE")
        Directory.CreateDirectory(sDir)
        File.WriteAllLines(Path.Combine(sDir, sSymbol & "_1_2_1.csv"), colLines)
    End Sub

    ''' <summary>
    ''' A profile with the symbol and its bars (closes by fnClose); the chart window (300 x 200 inside) charts it as the
    ''' symbol box does.
    ''' </summary>
    Private Function ChartSymbol(ByVal sProfile As String, ByVal sSymbol As String, ByVal nBars As Integer, Optional ByVal fnClose As Func(Of Integer, Single) = Nothing) As Form
        WriteDailyBars(sSymbol, nBars, fnClose)
        P.UI(Sub() P.Core.mnuFileNewClick(P.ProfilePath(sProfile)))
        P.UI(Function() CType(P.Core, IOTSignalWatch).AddSymbol(sSymbol, "US", "NYSE", enuSymbolType.enuSymbolTypeStock))
        P.UI(Sub() P.Core.txtSymbolKeyPress(sSymbol.ToLower()))
        Dim oWindow As Form = P.UI(Function() Application.OpenForms.Cast(Of Form).Single(Function(o) o.Name = "frmDirectX_1"))
        P.UI(Sub()
                 oWindow.WindowState = FormWindowState.Normal
                 oWindow.ClientSize = New Size(300, 200)
                 oWindow.BringToFront()
             End Sub)
        Return oWindow
    End Function

    ''' <summary>
    ''' The chart window's client area as the screen shows it, once drawn.
    ''' </summary>
    Private Function ChartImage(ByVal oWindow As Form) As Bitmap
        ' The window paints, then the chart's image goes on it (after the painting).
        P.UI(Sub() oWindow.Refresh())
        Return P.UI(Function()
                        Dim oImage As New Bitmap(oWindow.ClientSize.Width, oWindow.ClientSize.Height)
                        Using oGraphics As Graphics = Graphics.FromImage(oImage)
                            oGraphics.CopyFromScreen(oWindow.PointToScreen(Point.Empty), Point.Empty, oImage.Size)
                        End Using
                        Return oImage
                    End Function)
    End Function

    ''' <summary>
    ''' The pixels of a colour within a rectangle of the image.
    ''' </summary>
    Private Shared Function CountColor(ByVal oImage As Bitmap, ByVal oColor As Color, ByVal oArea As Rectangle) As Integer
        Dim nCount As Integer
        For x As Integer = oArea.Left To Math.Min(oArea.Right, oImage.Width) - 1
            For y As Integer = oArea.Top To Math.Min(oArea.Bottom, oImage.Height) - 1
                If oImage.GetPixel(x, y).ToArgb() = oColor.ToArgb() Then nCount += 1
            Next
        Next
        Return nCount
    End Function

    ''' <summary>
    ''' The pixels of text (dark grey to black) within a rectangle of the image.
    ''' </summary>
    Private Shared Function CountDark(ByVal oImage As Bitmap, ByVal oArea As Rectangle) As Integer
        Dim nCount As Integer
        For x As Integer = oArea.Left To oArea.Right - 1
            For y As Integer = oArea.Top To oArea.Bottom - 1
                Dim oPixel As Color = oImage.GetPixel(x, y)
                If oPixel.R < 100 AndAlso oPixel.G < 100 AndAlso oPixel.B < 100 Then nCount += 1
            Next
        Next
        Return nCount
    End Function

    ''' <summary>
    ''' The top row of the area where the colour is, or -1.
    ''' </summary>
    Private Shared Function TopMost(ByVal oImage As Bitmap, ByVal oColor As Color, ByVal oArea As Rectangle) As Integer
        For y As Integer = oArea.Top To oArea.Bottom - 1
            If CountColor(oImage, oColor, New Rectangle(oArea.Left, y, oArea.Width, 1)) > 0 Then Return y
        Next
        Return -1
    End Function

    ''' <summary>
    ''' The left-most column of the area where the colour is, or -1.
    ''' </summary>
    Private Shared Function LeftMost(ByVal oImage As Bitmap, ByVal oColor As Color, ByVal oArea As Rectangle) As Integer
        For x As Integer = oArea.Left To oArea.Right - 1
            If CountColor(oImage, oColor, New Rectangle(x, oArea.Top, 1, oArea.Height)) > 0 Then Return x
        Next
        Return -1
    End Function

    ''' <summary>
    ''' A right click on the chart opens its menu; the item of the key is clicked and the menu closed.
    ''' </summary>
    Private Sub ClickChartMenu(ByVal oWindow As Form, ByVal sKey As String, Optional ByVal nX As Integer = 150, Optional ByVal nY As Integer = 100)
        WindowEvent(oWindow, "OnMouseDown", New MouseEventArgs(MouseButtons.Right, 1, nX, nY, 0))
        P.UI(Sub() ChartMenuItemClick(sKey))
    End Sub

    ''' <summary>
    ''' The item of the key on the chart menu shown last, enabled, is clicked and the menu closed
    ''' (on the window thread; a dialog it opens is answered with WithDialog).
    ''' </summary>
    Private Sub ChartMenuItemClick(ByVal sKey As String)
        Dim oMenu As Object = Member(Of Object)(P.Core, "moChartMenu")
        Dim oItem As ToolStripMenuItem = CType(CallByName(oMenu, "Menu", CallType.Get, sKey), ToolStripMenuItem)
        Assert.True(oItem.Enabled, sKey & " is disabled")
        CType(CallByName(oMenu, "Strip", CallType.Get), ContextMenuStrip).Close()
        GetType(ToolStripItem).GetMethod("OnClick", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(oItem, New Object() {EventArgs.Empty})
    End Sub

    ''' <summary>
    ''' The chart window's own mouse or key event (OnMouseDown and the like), as the window gets it.
    ''' </summary>
    Private Sub WindowEvent(ByVal oWindow As Form, ByVal sMethod As String, ByVal oArgs As EventArgs)
        P.UI(Sub() RaiseWindowEvent(oWindow, sMethod, oArgs))
    End Sub

    Private Shared Sub RaiseWindowEvent(ByVal oWindow As Form, ByVal sMethod As String, ByVal oArgs As EventArgs)
        GetType(Control).GetMethod(sMethod, Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(oWindow, New Object() {oArgs})
    End Sub

    ''' <summary>
    ''' The input box that oOpen shows is answered with the text.
    ''' </summary>
    Private Sub AnswerInputBox(ByVal oOpen As Action, ByVal sText As String)
        WithDialog(oOpen, "Form",
                   Function(oDialog)
                       oDialog.Controls.OfType(Of TextBox).Single().Text = sText
                       oDialog.AcceptButton.PerformClick()
                       Return True
                   End Function)
    End Sub

    ''' <summary>
    ''' A left drag on the chart from one point to another.
    ''' </summary>
    Private Sub DragOnChart(ByVal oWindow As Form, ByVal nX1 As Integer, ByVal nY1 As Integer, ByVal nX2 As Integer, ByVal nY2 As Integer)
        WindowEvent(oWindow, "OnMouseDown", New MouseEventArgs(MouseButtons.Left, 1, nX1, nY1, 0))
        WindowEvent(oWindow, "OnMouseMove", New MouseEventArgs(MouseButtons.Left, 0, (nX1 + nX2) \ 2, (nY1 + nY2) \ 2, 0))
        WindowEvent(oWindow, "OnMouseUp", New MouseEventArgs(MouseButtons.Left, 1, nX2, nY2, 0))
    End Sub

    ''' <summary>
    ''' The symbol charted again (its graphs come back from the profile), in the window's size.
    ''' </summary>
    Private Function ChartAgain(ByVal sSymbol As String) As Form
        CloseCharts()
        P.UI(Sub() P.Core.txtSymbolKeyPress(sSymbol))
        Dim oWindow As Form = P.UI(Function() Application.OpenForms.Cast(Of Form).Single(Function(o) o.Name = "frmDirectX_1"))
        P.UI(Sub() oWindow.ClientSize = New Size(300, 200))
        Return oWindow
    End Function

    Private Sub CloseCharts()
        P.UI(Sub() P.Core.mnuWindowCloseAllChartsClick())
    End Sub

    ''' <summary>
    ''' The chart draws the symbol's 40 rising bars and their volume in the template's up colour, the
    ''' grid, and the price scale's text at the right.
    ''' </summary>
    <Fact>
    Public Sub ChartShowsTheSymbolsBarsVolumeGridAndScales()
        Dim oWindow As Form = ChartSymbol("ChartBars", "CHT", 40)
        Dim oImage As Bitmap = ChartImage(oWindow)
        CloseCharts()
        Assert.True(CountColor(oImage, UP_COLOR, New Rectangle(0, 60, 264, 115)) > 100)
        Assert.True(CountColor(oImage, UP_COLOR, New Rectangle(0, 182, 264, 18)) > 40)
        Assert.True(CountColor(oImage, GRID_COLOR, New Rectangle(0, 60, 264, 115)) > 100)
        Assert.True(CountDark(oImage, New Rectangle(266, 60, 34, 115)) > 20)
    End Sub

    ''' <summary>
    ''' Add Indicator on the chart's menu puts the indicator on the chart's template; its line (an
    ''' exponential average of the closes, over the bars) is drawn in the plot colour.
    ''' </summary>
    <Fact>
    Public Sub ChartTemplateTakesAnIndicatorFromTheMenuAndDrawsIt()
        Dim oWindow As Form = ChartSymbol("ChartIndicator", "IND", 40)
        Assert.Equal(0, CountColor(ChartImage(oWindow), PLOT_COLOR, New Rectangle(0, 0, 300, 200)))
        ClickChartMenu(oWindow, "mnuAddIndicator|VTIndi80.CExpMovAvg")
        Dim oImage As Bitmap = ChartImage(oWindow)
        CloseCharts()
        Assert.True(CountColor(oImage, PLOT_COLOR, New Rectangle(0, 60, 264, 115)) > 40)
    End Sub

    ''' <summary>
    ''' The script indicator the voting engine's loader lists (the shipped Range.txt, High - Low; the
    ''' listing is behind the Pro check, so it is called here) is on Add Indicator and goes on the
    ''' chart: its line is drawn through 2 on every bar.
    ''' </summary>
    <Fact>
    Public Sub ChartMenuOffersTheScriptIndicatorAndDrawsItsValue()
        ListScripts(enumVBAScriptType.ciVBAIndicatorScript, "Indicator")
        Dim oWindow As Form = ChartSymbol("ChartScript", "SCR", 40)
        Dim oChart As Object = P.UI(Function() Member(Of Object)(Member(Of IDictionary)(P.Core, "moChartViews").Values.Cast(Of Object).Single(Function(o) Member(Of Control)(o, "Window") Is oWindow), "Chart"))
        Try
            ClickChartMenu(oWindow, "mnuAddIndicator|VBAIndicator.Range")
            P.UI(Sub() oWindow.Refresh())
            Dim afValues() As Single = P.UI(Function()
                                                Dim oPlot As IOTSystemPlotEx = Member(Of List(Of IOTSystemPlotEx))(oChart, "mcolPlots").Single(Function(o) o.ProgID = "VBAIndicator.Range")
                                                Return Member(Of List(Of PointF()))(oPlot, "mcolLines").SelectMany(Function(a) a).Select(Function(o) o.Y).Distinct.ToArray
                                            End Function)
            Assert.Equal({2.0F}, afValues)
        Finally
            P.UI(Sub()
                     oChart.Template.DeletePlot(oChart.Template.NumPlots - 1)
                     oChart.Template.Save()
                 End Sub)
            CloseCharts()
        End Try
    End Sub

    ''' <summary>
    ''' The window's keys and wheel reach the chart (- shows more bars, the wheel up fewer), a larger
    ''' window draws a larger chart, and View > Reset View shows as many bars as a new chart.
    ''' </summary>
    <Fact>
    Public Sub ChartTakesTheWindowsKeysWheelAndSizeAndViewResetsIt()
        Dim oWindow As Form = ChartSymbol("ChartKeys", "KEY", 40)
        Dim oPrices As New Rectangle(0, 60, 264, 115)
        Dim nLeft As Integer = LeftMost(ChartImage(oWindow), UP_COLOR, oPrices)
        WindowEvent(oWindow, "OnKeyDown", New KeyEventArgs(Keys.Subtract))
        Assert.True(LeftMost(ChartImage(oWindow), UP_COLOR, oPrices) > nLeft)
        WindowEvent(oWindow, "OnMouseWheel", New MouseEventArgs(MouseButtons.None, 0, 100, 100, 120))
        WindowEvent(oWindow, "OnMouseWheel", New MouseEventArgs(MouseButtons.None, 0, 100, 100, 120))
        Assert.True(LeftMost(ChartImage(oWindow), UP_COLOR, oPrices) < nLeft)
        P.UI(Sub() P.Core.mnuViewResetClick())
        Assert.Equal(nLeft, LeftMost(ChartImage(oWindow), UP_COLOR, oPrices))

        P.UI(Sub() oWindow.ClientSize = New Size(400, 250))
        Dim oImage As Bitmap = ChartImage(oWindow)
        CloseCharts()
        Assert.Equal(400, oImage.Width)
        Assert.True(CountColor(oImage, UP_COLOR, New Rectangle(300, 60, 60, 150)) > 20)
    End Sub

    ''' <summary>
    ''' With the data feed connected (Tools > Connect, its stand-in here), a trade at 150 moves the
    ''' charted symbol's last bar (closes up to 119): the chart scales to it, the other bars lower.
    ''' </summary>
    <Fact>
    Public Sub ChartFollowsATradeOfTheDataFeed()
        ' Midday of the last weekday's session, whatever the clock says: a trade after the close
        ' would count for the next trade day.
        Dim dStart As Date = Today.AddHours(12)
        Do While dStart.DayOfWeek = DayOfWeek.Saturday OrElse dStart.DayOfWeek = DayOfWeek.Sunday
            dStart = dStart.AddDays(-1)
        Loop
        ' Yesterday's trade (the feed's history), then one at 150 after the start; it comes 4 s
        ' after the chart takes interest in the symbol.
        WithDataFeed("ChartFeed", String.Format(Globalization.CultureInfo.InvariantCulture, "{0:yyyy-MM-dd} 10:00:00,RTC,T,118,100{2}{1:yyyy-MM-dd HH:mm:ss},RTC,T,150,100{2}", dStart.AddDays(-1), dStart.AddSeconds(1), vbLf), dStart, 4000,
                     Sub()
                         Dim oWindow As Form = ChartSymbol("ChartFeed", "RTC", 20)
                         ' The bars before the last one: at the top of the price area, until the last one reaches 150.
                         Dim oBefore As New Rectangle(0, 60, 250, 115)
                         Dim nTop As Integer = TopMost(ChartImage(oWindow), UP_COLOR, oBefore)
                         Dim nAfter As Integer
                         Dim dEnd As Date = Now.AddSeconds(20)
                         Do
                             Threading.Thread.Sleep(500)
                             nAfter = TopMost(ChartImage(oWindow), UP_COLOR, oBefore)
                         Loop Until nAfter > nTop + 30 OrElse Now > dEnd
                         CloseCharts()
                         Assert.True(nAfter > nTop + 30, String.Format("The bars' top went from {0} to {1}", nTop, nAfter))
                     End Sub)
    End Sub

    ''' <summary>
    ''' Draw Trendline Segment on the chart's menu, then a drag on the chart, draws a trend line (003
    ''' CDrawTrendline); the chart keeps it in the profile and draws it again when the symbol is
    ''' charted anew.
    ''' </summary>
    <Fact>
    Public Sub ChartKeepsATrendLineDrawnOnIt()
        Dim oWindow As Form = ChartSymbol("ChartLines", "TLN", 40)
        Dim oArea As New Rectangle(0, 60, 264, 115)
        Assert.Equal(0, CountColor(ChartImage(oWindow), LINE_COLOR, oArea))
        ClickChartMenu(oWindow, "mnuSegment")
        DragOnChart(oWindow, 150, 160, 250, 80)
        ' The line just drawn is the selected graph.
        Assert.True(CountColor(ChartImage(oWindow), SELECTED_COLOR, oArea) > 40)

        oWindow = ChartAgain("TLN")
        Dim oImage As Bitmap = ChartImage(oWindow)
        CloseCharts()
        Assert.True(CountColor(oImage, LINE_COLOR, oArea) > 40)
    End Sub

    ''' <summary>
    ''' The top and bottom prices of the chart's price scale, as last drawn.
    ''' </summary>
    Private Function PriceScaleRange(ByVal oWindow As Form) As Single()
        ChartImage(oWindow)
        Return P.UI(Function()
                        Dim oChart As Object = Member(Of Object)(Member(Of Object)(P.Core, "moChartViews")(Member(Of Short)(oWindow, "mnWindowID")), "Chart")
                        Dim tChart As Type = oChart.GetType()
                        Dim oArea As Object = [Enum].Parse(tChart.GetNestedType("enuChartArea"), "enuChartAreaPriceScale")
                        Dim aoArgs() As Object = {oArea, 0.0F, 0.0F, 0.0F, 0.0F}
                        tChart.GetMethod("GetAreaCoordinates", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(oChart, aoArgs)
                        Dim afPrices(1) As Single
                        For i As Integer = 0 To 1
                            Dim aoPoint() As Object = {oArea, False, 0.0F, aoArgs(2 + 2 * i), 0.0F, 0.0F}
                            tChart.GetMethod("ConvertCoordinates", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(oChart, aoPoint)
                            afPrices(i) = CSng(aoPoint(5))
                        Next
                        Return afPrices
                    End Function)
    End Function

    ''' <summary>
    ''' A drag down the price scale widens its range alike at the top and the bottom, a drag with
    ''' Shift moves both prices with the mouse, and View > Reset View takes the scale back each time.
    ''' </summary>
    <Fact>
    Public Sub ChartPriceScaleIsStretchedAndShiftedByADrag()
        Dim oWindow As Form = ChartSymbol("ChartScale", "SCL", 40)
        Dim afBefore() As Single = PriceScaleRange(oWindow)
        WindowEvent(oWindow, "OnMouseDown", New MouseEventArgs(MouseButtons.Left, 1, 283, 100, 0))
        WindowEvent(oWindow, "OnMouseMove", New MouseEventArgs(MouseButtons.Left, 0, 283, 110, 0))
        WindowEvent(oWindow, "OnMouseUp", New MouseEventArgs(MouseButtons.Left, 1, 283, 120, 0))
        Dim afStretched() As Single = PriceScaleRange(oWindow)
        P.UI(Sub() P.Core.mnuViewResetClick())
        Dim afReset() As Single = PriceScaleRange(oWindow)
        ' The window hands the core the keys held with the mouse (Shift is 1).
        Dim nWindowID As Short = Member(Of Short)(oWindow, "mnWindowID")
        P.UI(Sub() P.Core.FormMouseDown(nWindowID, 1, 1, 283, 100))
        P.UI(Sub() P.Core.FormMouseUp(nWindowID, 1, 1, 283, 120))
        Dim afShifted() As Single = PriceScaleRange(oWindow)
        CloseCharts()
        Assert.True(afStretched(0) - afBefore(0) > 1)
        Assert.Equal(CDbl(afStretched(0) - afBefore(0)), afBefore(1) - afStretched(1), 0.05)
        Assert.Equal(afBefore, afReset)
        ' 20 pixels of a scale of about 45 points over 100 pixels: both prices go up alike.
        Assert.True(afShifted(0) - afBefore(0) > 4)
        Assert.Equal(CDbl(afShifted(0) - afBefore(0)), afShifted(1) - afBefore(1), 0.05)
    End Sub

    ''' <summary>
    ''' The rows of the area where the colour is on at least nPixels pixels.
    ''' </summary>
    Private Shared Function RowsWith(ByVal oImage As Bitmap, ByVal oColor As Color, ByVal oArea As Rectangle, ByVal nPixels As Integer) As Integer
        Return Enumerable.Range(oArea.Top, oArea.Height).Count(Function(y) CountColor(oImage, oColor, New Rectangle(oArea.Left, y, oArea.Width, 1)) >= nPixels)
    End Function

    ''' <summary>
    ''' The chart menu's Fibonacci retracement (a drag: its six levels across to the last bar), text
    ''' (asked, then a click) and long signal (a click: the buy mark) are drawn by 003's drawings,
    ''' kept in the profile and drawn again when the symbol is charted anew.
    ''' </summary>
    <Fact>
    Public Sub ChartKeepsAFibonacciRetracementATextAndASignalDrawnOnIt()
        Dim oWindow As Form = ChartSymbol("ChartDrawings", "DRW", 40)
        ' Drawn once, the chart places the mouse on its bars and prices.
        ChartImage(oWindow)
        ClickChartMenu(oWindow, "mnuFibonacciRetracement")
        DragOnChart(oWindow, 40, 170, 120, 70)
        WindowEvent(oWindow, "OnMouseDown", New MouseEventArgs(MouseButtons.Right, 1, 20, 70, 0))
        AnswerInputBox(Sub() ChartMenuItemClick("mnuTextLabel"), "Top here")
        DragOnChart(oWindow, 150, 150, 150, 150)
        ClickChartMenu(oWindow, "mnuLongSignal", 20, 70)
        DragOnChart(oWindow, 220, 150, 220, 150)

        oWindow = ChartAgain("DRW")
        Dim oImage As Bitmap = ChartImage(oWindow)
        CloseCharts()
        ' The levels (dotted) from the first point's bar on: six rows, none left of it.
        Assert.Equal(6, RowsWith(oImage, LINE_COLOR, New Rectangle(205, 60, 55, 120), 15))
        Assert.Equal(0, CountColor(oImage, LINE_COLOR, New Rectangle(0, 60, 30, 115)))
        ' The text, smoothed: blue shades.
        Assert.True(Enumerable.Range(150, 60).Sum(Function(x) Enumerable.Range(137, 13).Count(Function(y) oImage.GetPixel(x, y).B > oImage.GetPixel(x, y).G + 60)) > 20)
        Assert.True(CountColor(oImage, Color.FromArgb(0, 192, 0), New Rectangle(214, 144, 13, 13)) > 10)
    End Sub

    ''' <summary>
    ''' A double click on a trend line opens its properties (003 frmGraphProperties): a dotted style
    ''' draws it with fewer pixels; the chart menu's Properties opens them for the selected line.
    ''' </summary>
    <Fact>
    Public Sub ChartGraphsPropertiesOpenOnADoubleClickAndFromTheMenu()
        Dim oWindow As Form = ChartSymbol("ChartProperties", "PRP", 40)
        Dim oArea As New Rectangle(0, 60, 264, 115)
        ChartImage(oWindow)
        ClickChartMenu(oWindow, "mnuSegment")
        DragOnChart(oWindow, 150, 160, 250, 80)
        Dim nSolid As Integer = CountColor(ChartImage(oWindow), SELECTED_COLOR, oArea)
        WindowEvent(oWindow, "OnMouseDown", New MouseEventArgs(MouseButtons.Left, 1, 200, 120, 0))
        WindowEvent(oWindow, "OnMouseUp", New MouseEventArgs(MouseButtons.Left, 1, 200, 120, 0))
        WithDialog(Sub() RaiseWindowEvent(oWindow, "OnDoubleClick", EventArgs.Empty), "frmGraphProperties",
                   Function(oDialog)
                       oDialog.Controls.OfType(Of ComboBox).Single().SelectedIndex = enuLineStyle.enuLineStyleDot
                       oDialog.AcceptButton.PerformClick()
                       Return True
                   End Function)
        Dim nDotted As Integer = CountColor(ChartImage(oWindow), SELECTED_COLOR, oArea)
        Assert.InRange(nDotted, 10, nSolid * 3 \ 4)

        WindowEvent(oWindow, "OnMouseDown", New MouseEventArgs(MouseButtons.Right, 1, 200, 120, 0))
        Dim sStyle As String = WithDialog(Sub() ChartMenuItemClick("mnuGraphProperties"), "frmGraphProperties",
                                          Function(oDialog)
                                              oDialog.CancelButton.PerformClick()
                                              Return oDialog.Controls.OfType(Of ComboBox).Single().Text
                                          End Function)
        CloseCharts()
        Assert.Equal("Dot", sStyle)
    End Sub

    ''' <summary>
    ''' Add Alert on the chart's menu sets a price alert (037's alert manager) at the price clicked,
    ''' under the last close: with the data feed connected (its stand-in here), a trade above it
    ''' leaves it and the next one, under it, fires it (the log says its line is disabled). Draw
    ''' Trendline with Alert sets the alert of the line once it is placed; Reset Alert Line on the
    ''' line takes it off.
    ''' </summary>
    <Fact>
    Public Sub ChartMenuSetsPriceAndLineAlerts()
        Dim oAlerts As VTBrokerageEngine80.CVTAlertManager = CType(VTUtility80.modUtilityMain.goBrokerManager.AlertManager, VTBrokerageEngine80.CVTAlertManager)
        Dim oWindow As Form = ChartSymbol("ChartAlerts", "ALR", 40)
        ChartImage(oWindow)
        ClickChartMenu(oWindow, "mnuAddAlert", 230, 110)
        Dim oAlert As VTBrokerageEngine80.CVTAlert = P.UI(Function() oAlerts.Alerts.Values.Cast(Of VTBrokerageEngine80.CVTAlert).Single(Function(o) o.Symbol = "ALR"))
        Assert.Equal(oAlert.TrendlinePrice1, oAlert.TrendlinePrice2)
        Assert.InRange(oAlert.TrendlinePrice1, 105, 135)
        Assert.False(oAlert.PriceAbove)
        Dim sDir As String = Path.Combine(P.AppDir, "AlertFeed")
        Dim sOldDataDirs As String = Environment.GetEnvironmentVariable("XDG_DATA_DIRS")
        Dim dStart As Date = Now
        ' The feed's last trade (its history) over the alert, then a trade over it and one under it.
        Dim nPrice As Integer = CInt(oAlert.TrendlinePrice1)
        Directory.CreateDirectory(sDir)
        File.WriteAllText(Path.Combine(sDir, "quotes.csv"), String.Format(Globalization.CultureInfo.InvariantCulture, "{0:yyyy-MM-dd HH:mm:ss},ALR,T,{3},100{5}{1:yyyy-MM-dd HH:mm:ss},ALR,T,{4},100{5}{2:yyyy-MM-dd HH:mm:ss},ALR,T,{6},100{5}", dStart.AddMinutes(-1), dStart.AddSeconds(1), dStart.AddSeconds(2), nPrice + 3, nPrice + 2, vbLf, nPrice - 2))
        Using oServer As New NanexxServers.FeedServer(Path.Combine(sDir, "quotes.csv"), dStart, 500)
            Try
                ConnectDataFeed(sDir, oServer)
                Dim dEnd As Date = Now.AddSeconds(20)
                Do Until P.UI(Function() oAlert.Fired) OrElse Now > dEnd
                    Threading.Thread.Sleep(100)
                Loop
            Finally
                P.UI(Sub() P.Core.mnuToolsDisconnectClick())
                Environment.SetEnvironmentVariable("XDG_DATA_DIRS", sOldDataDirs)
            End Try
        End Using
        Assert.Equal(CSng(nPrice - 2), oAlert.FiredAt)
        Assert.Contains(String.Format("Alert {0} of ALR disabled", oAlert.AlertID), LogText())

        ClickChartMenu(oWindow, "mnuAlert")
        DragOnChart(oWindow, 200, 160, 250, 140)
        Assert.Equal(2, P.UI(Function() oAlerts.Alerts.Values.Cast(Of VTBrokerageEngine80.CVTAlert).Count(Function(o) o.Symbol = "ALR")))
        WindowEvent(oWindow, "OnMouseDown", New MouseEventArgs(MouseButtons.Right, 1, 225, 150, 0))
        Assert.Equal("Reset Alert Line", P.UI(Function() CType(CallByName(Member(Of Object)(P.Core, "moChartMenu"), "Menu", CallType.Get, "mnuSetAsAlertLine"), ToolStripMenuItem).Text))
        P.UI(Sub() ChartMenuItemClick("mnuSetAsAlertLine"))
        CloseCharts()
        Assert.Equal({oAlert.AlertID}, P.UI(Function() oAlerts.Alerts.Values.Cast(Of VTBrokerageEngine80.CVTAlert).Where(Function(o) o.Symbol = "ALR").Select(Function(o) o.AlertID).ToArray()))
    End Sub

    ''' <summary>
    ''' Two lines of Draw Trendline with Alert placed before the data feed is connected (no trade
    ''' yet), one over the last close and one under it, watch their sides of that close: once
    ''' connected, trades between them fire neither, a fall through the lower one fires it and a
    ''' rise through the upper one fires that.
    ''' </summary>
    <Fact>
    Public Sub AlertLinesPlacedBeforeTheFeedWatchTheirSidesOfTheLastClose()
        Dim oAlerts As VTBrokerageEngine80.CVTAlertManager = CType(VTUtility80.modUtilityMain.goBrokerManager.AlertManager, VTBrokerageEngine80.CVTAlertManager)
        ' Closes 100, 110 and 120 in turn, the last 110.
        Dim oWindow As Form = ChartSymbol("ChartAlertSides", "ALS", 41, Function(i) 110 + 10 * (i Mod 3 - 1))
        ChartImage(oWindow)
        ClickChartMenu(oWindow, "mnuAlert", 40, 120)
        DragOnChart(oWindow, 150, 95, 250, 95)
        ClickChartMenu(oWindow, "mnuAlert", 40, 120)
        DragOnChart(oWindow, 150, 145, 250, 145)
        Dim aoLines() As VTBrokerageEngine80.CVTAlert = P.UI(Function() oAlerts.Alerts.Values.Cast(Of VTBrokerageEngine80.CVTAlert).Where(Function(o) o.Symbol = "ALS").OrderByDescending(Function(o) o.TrendlinePrice2).ToArray())
        Assert.Equal(2, aoLines.Length)
        Assert.InRange(aoLines(0).TrendlinePrice2, 112.5F, 116)
        Assert.InRange(aoLines(1).TrendlinePrice2, 101, 103.5F)
        ' The feed's last trade (its history) at the last close, then trades between the lines, a
        ' fall under the lower one, and a rise over the upper one (steps within the feed's bad tick
        ' level, 6%).
        Dim anTrades() As Integer = {110, 107, 104, CInt(aoLines(1).TrendlinePrice2) - 2, 105, 109, 112, CInt(aoLines(0).TrendlinePrice2) + 2}
        Dim dStart As Date = Now
        WithDataFeed("AlertSidesFeed", String.Concat(anTrades.Select(Function(n, i) String.Format(Globalization.CultureInfo.InvariantCulture, "{0:yyyy-MM-dd HH:mm:ss},ALS,T,{1},100{2}", dStart.AddSeconds(If(i = 0, -60, i)), n, vbLf))), dStart, 500,
                     Sub()
                         Dim dEnd As Date = Now.AddSeconds(20)
                         Do Until P.UI(Function() aoLines.All(Function(o) o.Fired)) OrElse Now > dEnd
                             Threading.Thread.Sleep(100)
                         Loop
                     End Sub)
        CloseCharts()
        Assert.Equal({CSng(anTrades(7)), CSng(anTrades(3))}, aoLines.Select(Function(o) o.FiredAt).ToArray())
    End Sub

    ''' <summary>
    ''' The chart menu's panes (one inserted and removed again: the frames of the panes), Print (on
    ''' this machine without a printer, the chart's image in the temp folder's Charts), Add Color
    ''' Chart (the chart options on Color Charts), Template Save As (a new template that takes an
    ''' indicator in a pane of its own), Manage (the chart options over the templates, the new one
    ''' among them) and the new template applied to a second chart.
    ''' </summary>
    <Fact>
    Public Sub ChartMenuPanesPrintColourChartAndTemplates()
        Dim oWindow As Form = ChartSymbol("ChartPanes", "PNE", 40)
        Dim fnFrames As Func(Of Integer) = Function() RowsWith(ChartImage(oWindow), Color.FromArgb(128, 128, 128), New Rectangle(0, 0, 264, 200), 200)
        Dim nFrames As Integer = fnFrames()
        ClickChartMenu(oWindow, "mnuPaneInsert")
        Dim nPane As Integer = fnFrames()
        Assert.True(nPane > nFrames)
        ClickChartMenu(oWindow, "mnuPaneSizeEqual")
        ClickChartMenu(oWindow, "mnuPaneRemove")
        Assert.Equal(nFrames, fnFrames())

        Dim sPrinted As String = Path.Combine(Path.GetTempPath(), "Charts", "PNE.png")
        File.Delete(sPrinted)
        ClickChartMenu(oWindow, "mnuPrint")
        Using oPrinted As New Bitmap(sPrinted)
            Assert.True(CountColor(oPrinted, UP_COLOR, New Rectangle(0, 60, 264, 115)) > 100)
        End Using
        File.Delete(sPrinted)

        WindowEvent(oWindow, "OnMouseDown", New MouseEventArgs(MouseButtons.Right, 1, 150, 100, 0))
        Assert.Equal("tabColorCharts", WithDialog(Sub() ChartMenuItemClick("mnuColorChart"), "frmChartOptions",
                                                  Function(oDialog)
                                                      oDialog.Close()
                                                      Return Member(Of TabControl)(oDialog, "tabsMain").SelectedTab.Name
                                                  End Function))
        WindowEvent(oWindow, "OnMouseDown", New MouseEventArgs(MouseButtons.Right, 1, 150, 100, 0))
        AnswerInputBox(Sub() ChartMenuItemClick("mnuTemplateSaveAs"), "With BOP")
        ClickChartMenu(oWindow, "mnuAddIndicator|VTIndi80.CBalanceOfPower")
        Assert.Equal(nPane, fnFrames())
        WindowEvent(oWindow, "OnMouseDown", New MouseEventArgs(MouseButtons.Right, 1, 150, 100, 0))
        Dim sTemplates As String = WithDialog(Sub() ChartMenuItemClick("mnuTemplateManage"), "frmChartOptions",
                                              Function(oDialog)
                                                  oDialog.Close()
                                                  Return String.Join("|", CType(Member(Of Object)(oDialog, "cmbTemplates").Nodes, TreeNodeCollection)(0).Nodes.Cast(Of TreeNode).Select(Function(o) o.Text))
                                              End Function)
        Assert.Contains("With BOP", sTemplates)

        oWindow = ChartAgain("PNE")
        Assert.Equal(nFrames, fnFrames())
        ClickChartMenu(oWindow, "mnuTemplateApply|With BOP")
        Dim nApplied As Integer = fnFrames()
        CloseCharts()
        Assert.Equal(nPane, nApplied)
    End Sub

    ''' <summary>
    ''' Reset Alert Line takes the line's alert off for good: a click and a drag on the line set
    ''' none (the alert manager, the log); Set as Alert Line sets one again.
    ''' </summary>
    <Fact>
    Public Sub ChartAlertLineResetStaysOffUntilSetAgain()
        Dim oAlerts As VTBrokerageEngine80.CVTAlertManager = CType(VTUtility80.modUtilityMain.goBrokerManager.AlertManager, VTBrokerageEngine80.CVTAlertManager)
        Dim fnAlerts As Func(Of Integer) = Function() P.UI(Function() oAlerts.Alerts.Values.Cast(Of VTBrokerageEngine80.CVTAlert).Count(Function(o) o.Symbol = "RST"))
        Dim oWindow As Form = ChartSymbol("ChartAlertReset", "RST", 40)
        ChartImage(oWindow)
        ClickChartMenu(oWindow, "mnuAlert")
        DragOnChart(oWindow, 200, 160, 250, 140)
        Assert.Equal(1, fnAlerts())
        ClickChartMenu(oWindow, "mnuSetAsAlertLine", 225, 150)
        Dim nLog As Integer = LogText().Length
        DragOnChart(oWindow, 225, 150, 225, 150)
        DragOnChart(oWindow, 225, 150, 240, 120)
        Assert.Equal(0, fnAlerts())
        Assert.DoesNotContain(" of RST set at ", LogText().Substring(nLog))
        ClickChartMenu(oWindow, "mnuSetAsAlertLine", 225, 150)
        CloseCharts()
        Assert.Equal(1, fnAlerts())
    End Sub

    ''' <summary>
    ''' Template Save As of a template with an indicator (BOP, in a pane of its own): Apply on a
    ''' second chart offers the new template at once and draws its pane, and Manage opens it with
    ''' the indicator; the same once the program's template manager is made anew from the settings,
    ''' as at the program's start.
    ''' </summary>
    <Fact>
    Public Sub ChartTemplateSavedAsANewNameIsAppliedAndManagedWithItsIndicator()
        Dim oWindow As Form = ChartSymbol("ChartTemplates", "TPL", 40)
        Dim fnFrames As Func(Of Integer) = Function() RowsWith(ChartImage(oWindow), Color.FromArgb(128, 128, 128), New Rectangle(0, 0, 264, 200), 200)
        Dim nFrames As Integer = fnFrames()
        For Each sName As String In {"Wide", "Wide 2"}
            WindowEvent(oWindow, "OnMouseDown", New MouseEventArgs(MouseButtons.Right, 1, 150, 100, 0))
            AnswerInputBox(Sub() ChartMenuItemClick("mnuTemplateSaveAs"), sName)
            If sName = "Wide" Then ClickChartMenu(oWindow, "mnuAddIndicator|VTIndi80.CBalanceOfPower")
        Next
        Dim oManager As Reflection.FieldInfo = AppDomain.CurrentDomain.GetAssemblies().Single(Function(o) o.GetName().Name = "VTCore80").GetType("VTCore80.modMain").GetField("moChartTemplateMgr", Reflection.BindingFlags.Static Or Reflection.BindingFlags.NonPublic)
        Dim oShared As Object = P.UI(Function() oManager.GetValue(Nothing))
        For Each bStart As Boolean In {False, True}
            If bStart Then
                CloseCharts()
                P.UI(Sub() oManager.SetValue(Nothing, Nothing))
            End If
            oWindow = ChartAgain("TPL")
            Assert.Equal(nFrames, fnFrames())
            ClickChartMenu(oWindow, "mnuTemplateApply|Wide 2")
            Assert.True(fnFrames() > nFrames)
            WindowEvent(oWindow, "OnMouseDown", New MouseEventArgs(MouseButtons.Right, 1, 150, 100, 0))
            Dim sIndicators As String = WithDialog(Sub() ChartMenuItemClick("mnuTemplateManage"), "frmChartOptions",
                                                   Function(oDialog)
                                                       oDialog.Close()
                                                       Return String.Join("|", Member(Of DataTable)(oDialog, "mdtIndicators").Rows.Cast(Of DataRow).Select(Function(o) o(1)))
                                                   End Function)
            Assert.Contains("BalanceOfPower", sIndicators)
        Next
        CloseCharts()
        ' The other windows' charts keep the templates of the manager they had.
        P.UI(Sub() oManager.SetValue(Nothing, oShared))
    End Sub

    ''' <summary>
    ''' A right click on the chart's title row opens the chart window's chart book menu; its New
    ''' Page adds a page to the book, and Add Layout puts the chart's layout on it.
    ''' </summary>
    <Fact>
    Public Sub ChartBookMenuOpensOnTheChartsTitleAndMakesAPage()
        Dim oWindow As Form = ChartSymbol("ChartBook", "BOK", 20)
        ChartImage(oWindow)
        Dim nPages As Integer = P.UI(Function() CType(Member(Of Object)(P.Core, "moBook")?.Pages.Count, Integer?).GetValueOrDefault())
        WindowEvent(oWindow, "OnMouseDown", New MouseEventArgs(MouseButtons.Right, 1, 100, 8, 0))
        Assert.True(P.UI(Function() Member(Of ContextMenuStrip)(oWindow, "mnuPopupChartBook").Visible))
        For Each sItem As String In {"mnuPopupChartBookNewPage", "mnuPopupChartBookAdd"}
            P.UI(Sub()
                     Member(Of ContextMenuStrip)(oWindow, "mnuPopupChartBook").Close()
                     GetType(ToolStripItem).GetMethod("OnClick", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(Member(Of ToolStripMenuItem)(oWindow, sItem), New Object() {EventArgs.Empty})
                 End Sub)
        Next
        Dim oBook As Object = Member(Of Object)(P.Core, "moBook")
        CloseCharts()
        Assert.Equal(nPages + 1, CInt(oBook.Pages.Count))
        Assert.StartsWith("BOK|", CStr(oBook.CurrentPage.Layouts(0)))
    End Sub

End Class
