''' <summary>
''' The globals of the chart core: the licence object and the pattern manager of the parts that own
''' them, the chart template manager of this part, and the few Win32 and version helpers the charts
''' and dialogs call.
''' </summary>
Public Module modMain

    ''' <summary>
    ''' The licence object (037 VTBrokerageEngine80 CSecurity) that the brokerage engine makes and
    ''' joins to the licence server; Nothing until the engine has started.
    ''' </summary>
    Friend ReadOnly Property goSecurity() As VTBrokerageEngine80.CSecurity
        Get
            Return VTBrokerageEngine80.modBrokerageEngine.goSecurity
        End Get
    End Property

    ''' <summary>
    ''' The pattern manager of 009 VTPatternEngine80 (Fibonacci columns, flat pattern bars).
    ''' </summary>
    Friend ReadOnly Property goPatternMgr() As VTPatternEngine80.CPatternManager
        Get
            Return VTPatternEngine80.modMain.goPatternMgr
        End Get
    End Property

    Private moChartTemplateMgr As CChartTemplateMgr

    ''' <summary>
    ''' The chart templates of the program, made on first use from the program's settings.
    ''' </summary>
    Friend ReadOnly Property goChartTemplateMgr() As CChartTemplateMgr
        Get
            If moChartTemplateMgr Is Nothing Then
                moChartTemplateMgr = New CChartTemplateMgr
            End If
            Return moChartTemplateMgr
        End Get
    End Property

    ''' <summary>
    ''' The one-pixel size the data values window last measured its widths with.
    ''' </summary>
    Friend gfLastOnePixelSizeX As Single

    ''' <summary>
    ''' Major and minor version of the program ("8.0"), as the release labels show it.
    ''' </summary>
    Friend Function AppMinor() As String
        Dim oAssembly As Reflection.Assembly = If(Reflection.Assembly.GetEntryAssembly(), Reflection.Assembly.GetExecutingAssembly())
        Dim oVersion As Version = oAssembly.GetName().Version
        Return oVersion.Major & "." & oVersion.Minor
    End Function

    ''' <summary>
    ''' Posts a message to a window's queue (user32 PostMessage); the window handles it after the
    ''' current message. Returns 0 when the window is not there.
    ''' </summary>
    Friend Function PostMessage(ByVal hWnd As Integer, ByVal nMsg As Integer, ByVal wParam As Integer, ByVal lParam As Integer) As Integer
        Dim oControl As Control = Control.FromHandle(New IntPtr(hWnd))
        If oControl Is Nothing OrElse oControl.IsDisposed Then Return 0
        Const WM_SETFOCUS As Integer = 7
        If nMsg = WM_SETFOCUS Then
            oControl.BeginInvoke(New MethodInvoker(Sub() oControl.Focus()))
        End If
        Return 1
    End Function

End Module

''' <summary>
''' The properties the chart asks its graphs for (IOTGraph.GetProperties).
''' </summary>
Friend Enum enuGraphProperties As Short
    ' Whether an alert line raises its alert.
    GRAPHPROPERTY_DECODE_ALERT = enuTrendlineProp.enuLinePropAlertEnabled
End Enum
