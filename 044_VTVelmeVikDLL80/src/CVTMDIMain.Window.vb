''' <summary>
''' Window menu and the chart windows: View > Charts opens the chart window (a frmDirectX that the
''' main window creates, at the place the ini kept for it) and closes it again; the Window menu
''' tiles, hides/shows and closes the chart windows. Closing a chart window keeps its place in the
''' ini. The chart window's own events come here with its window id and go to its chart.
''' </summary>
Partial Public Class CVTMDIMain

    Friend Const CHARTS_WINDOW_ID As Short = 1

    Private ReadOnly moWindows As New Dictionary(Of Short, IWindowInfo)
    Private mbChartsHidden As Boolean
    ' Where the mouse went down last on a chart window (a double click's place).
    Private mfMouseDownX, mfMouseDownY As Single

    ''' <summary>
    ''' The chart windows that are open, by window id.
    ''' </summary>
    Friend ReadOnly Property ChartWindows() As IDictionary(Of Short, IWindowInfo)
        Get
            Return moWindows
        End Get
    End Property

    Public Sub mnuViewChartsClick() Implements IVTMDIMain.mnuViewChartsClick
        If moWindows.ContainsKey(CHARTS_WINDOW_ID) Then
            moUI.CloseForm(moWindows(CHARTS_WINDOW_ID))
            moWindows.Remove(CHARTS_WINDOW_ID)
            DropChartView(CHARTS_WINDOW_ID)
        Else
            moWindows(CHARTS_WINDOW_ID) = moUI.CreateDirectXForm(CHARTS_WINDOW_ID, TL("Charts"))
            mbChartsHidden = False
        End If
        moUI.mnuViewChartsChecked = moWindows.ContainsKey(CHARTS_WINDOW_ID)
    End Sub

    Public Sub mnuWindowCloseAllChartsClick() Implements IVTMDIMain.mnuWindowCloseAllChartsClick
        CloseAllCharts()
    End Sub

    ''' <summary>
    ''' Hides the chart windows, or shows them again when they are hidden.
    ''' </summary>
    Public Sub mnuWindowHideShowChartsClick() Implements IVTMDIMain.mnuWindowHideShowChartsClick
        mbChartsHidden = Not mbChartsHidden
        For Each oWindow As IWindowInfo In moWindows.Values
            CType(oWindow, Form).Visible = Not mbChartsHidden
        Next
    End Sub

    ''' <summary>
    ''' One above the other, each as wide as the main window's client area (below its menu).
    ''' </summary>
    Public Sub mnuWIndowTileHorizontalClick() Implements IVTMDIMain.mnuWIndowTileHorizontalClick
        TileCharts(True)
    End Sub

    ''' <summary>
    ''' Side by side, each as high as the main window's client area (below its menu).
    ''' </summary>
    Public Sub mnuWindowTileVerticalClick() Implements IVTMDIMain.mnuWindowTileVerticalClick
        TileCharts(False)
    End Sub

    Private Sub TileCharts(ByVal bHorizontal As Boolean)
        If moWindows.Count = 0 Then Exit Sub
        Dim oArea As Rectangle = CType(moUI, Control).RectangleToScreen(New Rectangle(CInt(moUI.ScaleLeft), CInt(moUI.ScaleTop), CInt(moUI.ScaleWidth), CInt(moUI.ScaleHeight)))
        Dim nCount As Integer = moWindows.Count
        Dim nIndex As Integer
        For Each oWindow As IWindowInfo In moWindows.Values
            oWindow.WindowState = CShort(FormWindowState.Normal)
            If bHorizontal Then
                Dim nHeight As Integer = oArea.Height \ nCount
                oWindow.MoveIt(oArea.Left, oArea.Top + nIndex * nHeight, oArea.Width, nHeight)
            Else
                Dim nWidth As Integer = oArea.Width \ nCount
                oWindow.MoveIt(oArea.Left + nIndex * nWidth, oArea.Top, nWidth, oArea.Height)
            End If
            nIndex += 1
        Next
    End Sub

    ''' <summary>
    ''' Closes every chart window (each keeps its place in the ini) and the floating charts.
    ''' </summary>
    Private Sub CloseAllCharts()
        For Each oWindow As IWindowInfo In New List(Of IWindowInfo)(moWindows.Values)
            moUI.CloseForm(oWindow)
        Next
        For Each nWindowID As Short In New List(Of Short)(moWindows.Keys)
            DropChartView(nWindowID)
        Next
        moWindows.Clear()
        mbChartsHidden = False
        moUI.CloseAllFloatingCharts()
        moUI.mnuViewChartsChecked = False
    End Sub

#Region "Chart window events"

    ''' <summary>
    ''' A chart window's chart: its drawing surface (010 CGDIPlus on the window) with the chart
    ''' (039 VTCore80 CChart, on the default template) as its graph.
    ''' </summary>
    Private Class CChartView
        Public Window As Control
        Public Picture As CGDIPlus
        Public Chart As Object
    End Class

    Private ReadOnly moChartViews As New Dictionary(Of Short, CChartView)

    ''' <summary>
    ''' A new chart window gets its chart when the chart core (039 VTCore80) is in the program;
    ''' without it the window stays empty. The chart shows the charted symbol's data from the data
    ''' server (020 VTProcess80, ShowChartSymbol); without one it says it has no data.
    ''' </summary>
    Public Sub HandleCreated(ByVal nWindowID As Short, ByVal hWnd As Integer) Implements IVTMDIMain.HandleCreated
        Dim oWindow As Control = Control.FromHandle(New IntPtr(hWnd))
        If oWindow Is Nothing OrElse FindProgIdType("VTCore80.CChart") Is Nothing OrElse IsListWindow(nWindowID) Then Exit Sub
        DropChartView(nWindowID)

        Dim oView As New CChartView With {.Window = oWindow, .Picture = New CGDIPlus, .Chart = CreateObject("VTCore80.CChart")}
        oView.Picture.Initialize(oWindow)
        CType(oView.Picture, IOTGraphManager).AddGraph(CType(oView.Chart, IOTGraph), enuPCDChartZone.enuChartZoneNone)
        Dim oTemplates As Object = CreateObject("VTCore80.CChartTemplateMgr")
        oView.Chart.Template = oTemplates.GetTemplateEx(oTemplates.GetDefaultTemplate(), True)
        moChartViews(nWindowID) = oView
        moUI.tmrRenderEnabled = True
        ShowChartSymbol(nWindowID)
    End Sub

    ''' <summary>
    ''' The chart of a window that closes goes with it.
    ''' </summary>
    Private Sub DropChartView(ByVal nWindowID As Short)
        Dim oView As CChartView = Nothing
        If Not moChartViews.TryGetValue(nWindowID, oView) Then Exit Sub
        ReleaseChartData(nWindowID)
        moChartViews.Remove(nWindowID)
        CType(oView.Picture, IOTGraphManager).DeleteGraph(Nothing)
        oView.Picture.Terminate()
    End Sub

    ''' <summary>
    ''' Draws a chart window: the chart renders into an image of the window's size, which is then
    ''' put on the window in one go.
    ''' </summary>
    Private Sub RenderChartView(ByVal oView As CChartView)
        If oView.Window.IsDisposed OrElse oView.Window.ClientSize.Width <= 0 OrElse oView.Window.ClientSize.Height <= 0 Then Exit Sub
        Dim oImage As Bitmap = ChartViewImage(oView)
        ' The image goes on the window once its painting is over: Mono fills the window with its
        ' background after what is drawn while it paints.
        oView.Window.BeginInvoke(New MethodInvoker(Sub()
                                                       Using oImage
                                                           If oView.Window.IsDisposed Then Exit Sub
                                                           Using oWindowGraphics As Graphics = oView.Window.CreateGraphics()
                                                               oWindowGraphics.DrawImage(oImage, 0, 0)
                                                           End Using
                                                       End Using
                                                   End Sub))
    End Sub

    ''' <summary>
    ''' The chart of a window rendered into an image of the window's size.
    ''' </summary>
    Private Shared Function ChartViewImage(ByVal oView As CChartView) As Bitmap
        Dim oImage As New Bitmap(oView.Window.ClientSize.Width, oView.Window.ClientSize.Height)
        RenderChartInto(oView, oImage)
        Return oImage
    End Function

    ''' <summary>
    ''' The chart of a window rendered into the image.
    ''' </summary>
    Private Shared Sub RenderChartInto(ByVal oView As CChartView, ByVal oImage As Bitmap)
        Using oGraphics As Graphics = Graphics.FromImage(oImage)
            oView.Picture.GraphicsObject = oGraphics
            oView.Picture.Render()
            oView.Picture.GraphicsObject = Nothing
        End Using
    End Sub

    ''' <summary>
    ''' Draws every chart window again (after their template changed).
    ''' </summary>
    Friend Sub RenderCharts()
        For Each oView As CChartView In moChartViews.Values
            oView.Window.Invalidate()
        Next
    End Sub

    Public Sub PreventShadows(ByVal bRender As Boolean) Implements IVTMDIMain.PreventShadows
    End Sub

    Public Sub PresentDirectX() Implements IVTMDIMain.PresentDirectX
        For Each oView As CChartView In moChartViews.Values
            RenderChartView(oView)
        Next
    End Sub

    Public Sub DisplayChanged() Implements IVTMDIMain.DisplayChanged
    End Sub

    Public Sub FormMove(ByVal nWindowID As Short) Implements IVTMDIMain.FormMove
    End Sub

    Public Sub FormResize(ByVal nWindowID As Short) Implements IVTMDIMain.FormResize
        Dim oView As CChartView = Nothing
        If Not moChartViews.TryGetValue(nWindowID, oView) Then Exit Sub
        oView.Picture.Resize()
        oView.Window.Invalidate()
    End Sub

    ''' <summary>
    ''' A double click on a chart window goes to its chart at the place of its last click (a graph
    ''' hit there opens its properties).
    ''' </summary>
    Public Sub FormDblClick(ByVal nWindowID As Short) Implements IVTMDIMain.FormDblClick
        Dim oView As CChartView = Nothing
        If moChartViews.TryGetValue(nWindowID, oView) AndAlso CType(oView.Chart, IOTGraph).DblClick(mfMouseDownX, mfMouseDownY, 0, 0, 0, 0) Then oView.Window.Invalidate()
    End Sub

    ''' <summary>
    ''' The mouse and keys of a chart window go to its chart, which is drawn again when it took them.
    ''' </summary>
    Public Sub FormMouseDown(ByVal nWindowID As Short, ByRef nButton As Short, ByRef nShift As Short, ByRef fX As Single, ByRef fY As Single) Implements IVTMDIMain.FormMouseDown
        mfMouseDownX = fX
        mfMouseDownY = fY
        Dim oView As CChartView = Nothing
        If moChartViews.TryGetValue(nWindowID, oView) AndAlso oView.Picture.MouseDown(CType(nButton, enuMouseButtons), CType(nShift, enuKeyMasks), fX, fY) Then oView.Window.Invalidate()
        If nButton = enuMouseButtons.enuRightButton AndAlso Not ShowPlaybackMenu(nWindowID) AndAlso Not ShowChartBookMenu(nWindowID, fX, fY) Then ShowChartMenu(nWindowID, fX, fY)
    End Sub

    Public Sub FormMouseMove(ByVal nWindowID As Short, ByRef nButton As Short, ByRef nShift As Short, ByRef fX As Single, ByRef fY As Single) Implements IVTMDIMain.FormMouseMove
        Dim oView As CChartView = Nothing
        If moChartViews.TryGetValue(nWindowID, oView) AndAlso oView.Picture.MouseMove(CType(nButton, enuMouseButtons), CType(nShift, enuKeyMasks), fX, fY) Then oView.Window.Invalidate()
    End Sub

    Public Sub FormMouseUp(ByVal nWindowID As Short, ByRef nButton As Short, ByRef nShift As Short, ByRef fX As Single, ByRef fY As Single) Implements IVTMDIMain.FormMouseUp
        Dim oView As CChartView = Nothing
        If Not moChartViews.TryGetValue(nWindowID, oView) Then Exit Sub
        If oView.Picture.MouseUp(CType(nButton, enuMouseButtons), CType(nShift, enuKeyMasks), fX, fY) Then oView.Window.Invalidate()
        SetPlacedLineAlert(nWindowID)
    End Sub

    Public Sub FormMouseWheel(ByVal nWindowID As Short, ByVal nButton As Short, ByVal nShift As Short, ByVal nDelta As Integer, ByVal fX As Single, ByVal fY As Single) Implements IVTMDIMain.FormMouseWheel
        If moChartViews.ContainsKey(nWindowID) AndAlso CType(moChartViews(nWindowID).Chart, IOTGraph).MouseScroll(nDelta > 0, nShift, fX, fY, 0, 0) Then moChartViews(nWindowID).Window.Invalidate()
    End Sub

    Public Sub FormMouseLeave(ByVal nWindowID As Short) Implements IVTMDIMain.FormMouseLeave
    End Sub

    Public Sub FormKeyDown(ByVal nWindowID As Short, ByRef nKeyAscii As Short, ByRef nShift As Short) Implements IVTMDIMain.FormKeyDown
        Dim oView As CChartView = Nothing
        If moChartViews.TryGetValue(nWindowID, oView) AndAlso oView.Picture.KeyDown(nKeyAscii, CType(nShift, enuKeyMasks)) Then oView.Window.Invalidate()
    End Sub

    Public Sub FormKeyPress(ByVal nWindowID As Short, ByRef nKeyAscii As Short) Implements IVTMDIMain.FormKeyPress
    End Sub

#End Region

#Region "Timers"

    ' The render timer runs once a chart window has its chart (039 CChart); nothing enables the
    ' other timers, and their ticks do nothing here: animation (039 CChart), symbol and command
    ' processing (020 VTProcess80), the end-of-day update (043 VTRTManager80) and the test runs
    ' (Test menu).

    Public Sub tmrRenderTimer() Implements IVTMDIMain.tmrRenderTimer
        RenderDirtyCharts()
    End Sub

    Public Sub tmrAnimationTimer() Implements IVTMDIMain.tmrAnimationTimer
    End Sub

    Public Sub tmrProcessSymbolTimer() Implements IVTMDIMain.tmrProcessSymbolTimer
    End Sub

    Public Sub tmrProcessCmdsTimer() Implements IVTMDIMain.tmrProcessCmdsTimer
    End Sub

    Public Sub tmrEODUpdateTimer() Implements IVTMDIMain.tmrEODUpdateTimer
    End Sub

    Public Sub tmrTestingTimer() Implements IVTMDIMain.tmrTestingTimer
    End Sub

#End Region

End Class
