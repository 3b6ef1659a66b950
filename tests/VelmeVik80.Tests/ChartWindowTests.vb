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
    Private Sub ClickChartMenu(ByVal oWindow As Form, ByVal sKey As String)
        WindowEvent(oWindow, "OnMouseDown", New MouseEventArgs(MouseButtons.Right, 1, 150, 100, 0))
        P.UI(Sub()
                 Dim oMenu As Object = Member(Of Object)(P.Core, "moChartMenu")
                 Dim oItem As ToolStripMenuItem = CType(CallByName(oMenu, "Menu", CallType.Get, sKey), ToolStripMenuItem)
                 GetType(ToolStripItem).GetMethod("OnClick", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(oItem, New Object() {EventArgs.Empty})
                 CType(CallByName(oMenu, "Strip", CallType.Get), ContextMenuStrip).Close()
             End Sub)
    End Sub

    ''' <summary>
    ''' The chart window's own mouse or key event (OnMouseDown and the like), as the window gets it.
    ''' </summary>
    Private Sub WindowEvent(ByVal oWindow As Form, ByVal sMethod As String, ByVal oArgs As EventArgs)
        P.UI(Sub() GetType(Control).GetMethod(sMethod, Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(oWindow, New Object() {oArgs}))
    End Sub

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
        Dim sDir As String = Path.Combine(P.AppDir, "ChartFeed")
        Dim sOldDataDirs As String = Environment.GetEnvironmentVariable("XDG_DATA_DIRS")
        Directory.CreateDirectory(sDir)
        ' Midday of the last weekday's session, whatever the clock says: a trade after the close
        ' would count for the next trade day.
        Dim dStart As Date = Today.AddHours(12)
        Do While dStart.DayOfWeek = DayOfWeek.Saturday OrElse dStart.DayOfWeek = DayOfWeek.Sunday
            dStart = dStart.AddDays(-1)
        Loop
        ' Yesterday's trade (the feed's history), then one at 150 after the start.
        File.WriteAllText(Path.Combine(sDir, "quotes.csv"), String.Format(Globalization.CultureInfo.InvariantCulture, "{0:yyyy-MM-dd} 10:00:00,RTC,T,118,100{2}{1:yyyy-MM-dd HH:mm:ss},RTC,T,150,100{2}", dStart.AddDays(-1), dStart.AddSeconds(1), vbLf))
        ' The trade comes 4 s after the chart takes interest in the symbol.
        Using oServer As New NanexxServers.FeedServer(Path.Combine(sDir, "quotes.csv"), dStart, 4000)
            Try
                ConnectDataFeed(sDir, oServer)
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
            Finally
                P.UI(Sub() P.Core.mnuToolsDisconnectClick())
                Environment.SetEnvironmentVariable("XDG_DATA_DIRS", sOldDataDirs)
            End Try
        End Using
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
        WindowEvent(oWindow, "OnMouseDown", New MouseEventArgs(MouseButtons.Left, 1, 150, 160, 0))
        WindowEvent(oWindow, "OnMouseMove", New MouseEventArgs(MouseButtons.Left, 0, 200, 120, 0))
        WindowEvent(oWindow, "OnMouseUp", New MouseEventArgs(MouseButtons.Left, 1, 250, 80, 0))
        ' The line just drawn is the selected graph.
        Assert.True(CountColor(ChartImage(oWindow), SELECTED_COLOR, oArea) > 40)
        CloseCharts()

        P.UI(Sub() P.Core.txtSymbolKeyPress("TLN"))
        oWindow = P.UI(Function() Application.OpenForms.Cast(Of Form).Single(Function(o) o.Name = "frmDirectX_1"))
        P.UI(Sub() oWindow.ClientSize = New Size(300, 200))
        Dim oImage As Bitmap = ChartImage(oWindow)
        CloseCharts()
        Assert.True(CountColor(oImage, LINE_COLOR, oArea) > 40)
    End Sub

End Class
