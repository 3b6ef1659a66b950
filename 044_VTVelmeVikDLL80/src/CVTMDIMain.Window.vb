''' <summary>
''' Window menu and the chart windows: View > Charts opens the chart window (a frmDirectX that the
''' main window creates, at the place the ini kept for it) and closes it again; the Window menu
''' tiles, hides/shows and closes the chart windows. Closing a chart window keeps its place in the
''' ini. The chart window's own events come here with its window id.
''' </summary>
Partial Public Class CVTMDIMain

    Friend Const CHARTS_WINDOW_ID As Short = 1

    Private ReadOnly moWindows As New Dictionary(Of Short, IWindowInfo)
    Private mbChartsHidden As Boolean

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
    ''' One above the other, each as wide as the screen's working area.
    ''' </summary>
    Public Sub mnuWIndowTileHorizontalClick() Implements IVTMDIMain.mnuWIndowTileHorizontalClick
        TileCharts(True)
    End Sub

    ''' <summary>
    ''' Side by side, each as high as the screen's working area.
    ''' </summary>
    Public Sub mnuWindowTileVerticalClick() Implements IVTMDIMain.mnuWindowTileVerticalClick
        TileCharts(False)
    End Sub

    Private Sub TileCharts(ByVal bHorizontal As Boolean)
        If moWindows.Count = 0 Then Exit Sub
        Dim oArea As Rectangle = Screen.FromHandle(New IntPtr(moUI.GetIWindowInfo().Handle)).WorkingArea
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
        moWindows.Clear()
        mbChartsHidden = False
        moUI.CloseAllFloatingCharts()
        moUI.mnuViewChartsChecked = False
    End Sub

#Region "Chart window events"

    ' The chart window's events reach the chart (039 VTCore80 CChart) and its drawing surface
    ' (010 CGDIPlus) once those parts are joined; until then a chart window draws nothing.

    Public Sub HandleCreated(ByVal nWindowID As Short, ByVal hWnd As Integer) Implements IVTMDIMain.HandleCreated
    End Sub

    Public Sub PreventShadows(ByVal bRender As Boolean) Implements IVTMDIMain.PreventShadows
    End Sub

    Public Sub PresentDirectX() Implements IVTMDIMain.PresentDirectX
    End Sub

    Public Sub DisplayChanged() Implements IVTMDIMain.DisplayChanged
    End Sub

    Public Sub FormMove(ByVal nWindowID As Short) Implements IVTMDIMain.FormMove
    End Sub

    Public Sub FormResize(ByVal nWindowID As Short) Implements IVTMDIMain.FormResize
    End Sub

    Public Sub FormDblClick(ByVal nWindowID As Short) Implements IVTMDIMain.FormDblClick
    End Sub

    Public Sub FormMouseDown(ByVal nWindowID As Short, ByRef nButton As Short, ByRef nShift As Short, ByRef fX As Single, ByRef fY As Single) Implements IVTMDIMain.FormMouseDown
    End Sub

    Public Sub FormMouseMove(ByVal nWindowID As Short, ByRef nButton As Short, ByRef nShift As Short, ByRef fX As Single, ByRef fY As Single) Implements IVTMDIMain.FormMouseMove
    End Sub

    Public Sub FormMouseUp(ByVal nWindowID As Short, ByRef nButton As Short, ByRef nShift As Short, ByRef fX As Single, ByRef fY As Single) Implements IVTMDIMain.FormMouseUp
    End Sub

    Public Sub FormMouseWheel(ByVal nWindowID As Short, ByVal nButton As Short, ByVal nShift As Short, ByVal nDelta As Integer, ByVal fX As Single, ByVal fY As Single) Implements IVTMDIMain.FormMouseWheel
    End Sub

    Public Sub FormMouseLeave(ByVal nWindowID As Short) Implements IVTMDIMain.FormMouseLeave
    End Sub

    Public Sub FormKeyDown(ByVal nWindowID As Short, ByRef nKeyAscii As Short, ByRef nShift As Short) Implements IVTMDIMain.FormKeyDown
    End Sub

    Public Sub FormKeyPress(ByVal nWindowID As Short, ByRef nKeyAscii As Short) Implements IVTMDIMain.FormKeyPress
    End Sub

#End Region

#Region "Timers"

    ' The main window's timers are off until the parts that use them are joined: rendering and
    ' animation (039 CChart), symbol and command processing (020 VTProcess80), the end-of-day
    ' update (043 VTRTManager80) and the test runs (Test menu).

    Public Sub tmrRenderTimer() Implements IVTMDIMain.tmrRenderTimer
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
