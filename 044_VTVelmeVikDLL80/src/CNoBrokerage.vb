''' <summary>
''' goBrokerManager while the brokerage engine (037 VTBrokerageEngine80.CBrokerManager) is not in
''' the program's folder: no broker is set up, so there is no API broker and no GXTrader, and
''' Shutdown has nothing to close. Everything else needs the brokerage engine and says so.
''' </summary>
Friend Class CNoBrokerage
    Implements IBrokerManager

    ''' <summary>
    ''' Initialize throws too, so no brokerage is set up through this class.
    ''' </summary>
    Public Sub Initialize(ByVal oSignalWatch As IOTSignalWatch, ByVal oDPManager As IOTDPMgr, ByVal oOTAlertNotify As IAlertNotify, ByVal oOTFulcrumNotify As IFulcrumNotify, ByVal oOTOrderNotify As IOrderEventsNotify, ByVal oOTPositionNotify As IPositionEventsNotify, ByVal oOTOrderNotificationNotify As IOrderNotificationEventsNotify, ByVal oOTBrokerNotify As IBrokerEventsNotify, ByVal nCustNum As Integer) Implements IBrokerManager.Initialize
        Throw NotInstalled()
    End Sub

    ''' <summary>
    ''' It returns an empty array and a count of 0, not Nothing, so a caller's loop over the brokers
    ''' runs zero times.
    ''' </summary>
    Public Function BrokerList(ByRef asBrokers() As String) As Integer Implements IBrokerManager.BrokerList
        asBrokers = New String() {}
        Return 0
    End Function

    ''' <summary>
    ''' GenerateReport throws, so no report is produced or printed.
    ''' </summary>
    Public Function GenerateReport(ByVal oDPMgr As IOTDPMgr, ByVal nReportType As enuReportTypes, ByVal sAccountName As String, ByVal dBeginDate As Date, ByVal dEndDate As Date, ByVal bShortTerm As Boolean, ByVal bPrint As Boolean) As Boolean Implements IBrokerManager.GenerateReport
        Throw NotInstalled()
    End Function

    ''' <summary>
    ''' It throws rather than returning False, so the exception, not the result, tells the caller
    ''' the engine is missing.
    ''' </summary>
    Public Function EditSettings() As Boolean Implements IBrokerManager.EditSettings
        Throw NotInstalled()
    End Function

    Public Sub EditEliteTraderSettings() Implements IBrokerManager.EditEliteTraderSettings
        Throw NotInstalled()
    End Sub

    ''' <summary>
    ''' Returning False here lets a caller test for a broker before using any member that would
    ''' throw.
    ''' </summary>
    Public Function HasAPIBroker() As Boolean Implements IBrokerManager.HasAPIBroker
        Return False
    End Function

    ''' <summary>
    ''' GXTrader is handled the same way: False, never an exception.
    ''' </summary>
    Public Function HasGXTrader() As Boolean Implements IBrokerManager.HasGXTrader
        Return False
    End Function

    ''' <summary>
    ''' It throws before sError is set, so a caller reading sError finds it unchanged.
    ''' </summary>
    Public Function SetDefaultBroker(ByVal sBroker As String, ByRef sError As String) As Boolean Implements IBrokerManager.SetDefaultBroker
        Throw NotInstalled()
    End Function

    Public Sub ShowAccountInfo() Implements IBrokerManager.ShowAccountInfo
        Throw NotInstalled()
    End Sub

    Public Sub ShowPositionInfo() Implements IBrokerManager.ShowPositionInfo
        Throw NotInstalled()
    End Sub

    Public Sub ShowOrderInfo() Implements IBrokerManager.ShowOrderInfo
        Throw NotInstalled()
    End Sub

    Public Sub SynchOpenPositions() Implements IBrokerManager.SynchOpenPositions
        Throw NotInstalled()
    End Sub

    ''' <summary>
    ''' Shutdown is empty, so the program can shut down without the engine and without an exception.
    ''' </summary>
    Public Sub Shutdown() Implements IBrokerManager.Shutdown
    End Sub

    Public Sub ReInitSecurity() Implements IBrokerManager.ReInitSecurity
        Throw NotInstalled()
    End Sub

    ''' <summary>
    ''' It throws without reading either database path.
    ''' </summary>
    Public Sub ImportPortfolio(ByVal sPortfolioDBPath As String, ByVal sOTDBPath As String) Implements IBrokerManager.ImportPortfolio
        Throw NotInstalled()
    End Sub

    Public Sub UpdatePortfolio() Implements IBrokerManager.UpdatePortfolio
        Throw NotInstalled()
    End Sub

    Public Sub ShowNotifications() Implements IBrokerManager.ShowNotifications
        Throw NotInstalled()
    End Sub

    ''' <summary>
    ''' Unlike BrokerList, this throws rather than returning 0 accounts.
    ''' </summary>
    Public Function GetSimulationAccounts(ByRef asAccountNames() As String) As Integer Implements IBrokerManager.GetSimulationAccounts
        Throw NotInstalled()
    End Function

    ''' <summary>
    ''' aoOrders is left as it was passed, since the call throws first.
    ''' </summary>
    Public Function GetSimulationOrdersFromPortfolio(ByVal sAccountName As String, ByRef aoOrders() As CEquityOrder) As Integer Implements IBrokerManager.GetSimulationOrdersFromPortfolio
        Throw NotInstalled()
    End Function

    ''' <summary>
    ''' This throws, while DrawBuffers and ChevronAreaWidth return quietly.
    ''' </summary>
    Public Sub DrawIntoBuffers(ByVal oDP As CNSDPBase, ByVal oPlot As CSystemPlotBase, ByVal sChartID As String) Implements IBrokerManager.DrawIntoBuffers
        Throw NotInstalled()
    End Sub

    ''' <summary>
    ''' Without a broker a chart has no orders or positions to draw.
    ''' </summary>
    Public Sub DrawBuffers(ByVal sChartID As String) Implements IBrokerManager.DrawBuffers
    End Sub

    ''' <summary>
    ''' DestroyPlot throws even though DrawIntoBuffers never made a plot here.
    ''' </summary>
    Public Sub DestroyPlot(ByVal sChartID As String) Implements IBrokerManager.DestroyPlot
        Throw NotInstalled()
    End Sub

    ''' <summary>
    ''' Each mouse call throws NotSupportedException; none of them returns False.
    ''' </summary>
    Public Function MouseMove(ByVal nButton As enuMouseButtons, ByVal Shift As enuKeyMasks, ByVal fX As Single, ByVal fY As Single, ByVal fOri_X As Single, ByVal fOri_Y As Single, ByVal fWidth As Single, ByVal fHeight As Single, ByVal sChartID As String) As Boolean Implements IBrokerManager.MouseMove
        Throw NotInstalled()
    End Function

    Public Function MouseDown(ByVal nButton As enuMouseButtons, ByVal Shift As enuKeyMasks, ByVal fX As Single, ByVal fY As Single, ByVal fOri_X As Single, ByVal fOri_Y As Single, ByVal fWidth As Single, ByVal fHeight As Single, ByVal sChartID As String) As Boolean Implements IBrokerManager.MouseDown
        Throw NotInstalled()
    End Function

    Public Function MouseUp(ByVal Button As enuMouseButtons, ByVal Shift As enuKeyMasks, ByVal fX As Single, ByVal fY As Single, ByVal fOri_X As Single, ByVal fOri_Y As Single, ByVal fWidth As Single, ByVal fHeight As Single, ByVal sChartID As String) As Boolean Implements IBrokerManager.MouseUp
        Throw NotInstalled()
    End Function

    ''' <summary>
    ''' Without a broker a chart keeps no room for the order chevrons.
    ''' </summary>
    Public Function ChevronAreaWidth(ByVal sChartID As String, ByVal oPicture As IOTPicture, ByVal oDP As CNSDPBase) As Integer Implements IBrokerManager.ChevronAreaWidth
        Return 0
    End Function

    ''' <summary>
    ''' It throws rather than reporting a failed connection with False.
    ''' </summary>
    Public Function ConnectToElite() As Boolean Implements IBrokerManager.ConnectToElite
        Throw NotInstalled()
    End Function

    ''' <summary>
    ''' Every property getter throws, including the Boolean EliteConnected and the Date
    ''' PortfolioDateUpdated, so just reading one raises the exception.
    ''' </summary>
    Public ReadOnly Property BrokerClients() As IBrokerClientCollection Implements IBrokerManager.BrokerClients
        Get
            Throw NotInstalled()
        End Get
    End Property

    Public ReadOnly Property DefaultBroker() As IBrokerClient Implements IBrokerManager.DefaultBroker
        Get
            Throw NotInstalled()
        End Get
    End Property

    Public ReadOnly Property GlobalTradePlanManager() As ITradePlanManager Implements IBrokerManager.GlobalTradePlanManager
        Get
            Throw NotInstalled()
        End Get
    End Property

    Public ReadOnly Property GlobalFulcrumManager() As IFulcrumManager Implements IBrokerManager.GlobalFulcrumManager
        Get
            Throw NotInstalled()
        End Get
    End Property

    Public ReadOnly Property TradePlanManager() As ITradePlanManager Implements IBrokerManager.TradePlanManager
        Get
            Throw NotInstalled()
        End Get
    End Property

    Public ReadOnly Property AlertManager() As IAlertManager Implements IBrokerManager.AlertManager
        Get
            Throw NotInstalled()
        End Get
    End Property

    Public ReadOnly Property AnalyzeManager() As IAnalyzeManager Implements IBrokerManager.AnalyzeManager
        Get
            Throw NotInstalled()
        End Get
    End Property

    Public ReadOnly Property DataManager() As IDataManager Implements IBrokerManager.DataManager
        Get
            Throw NotInstalled()
        End Get
    End Property

    Public ReadOnly Property GameControl() As IGameControl Implements IBrokerManager.GameControl
        Get
            Throw NotInstalled()
        End Get
    End Property

    Public ReadOnly Property LabControl() As ILabControl Implements IBrokerManager.LabControl
        Get
            Throw NotInstalled()
        End Get
    End Property

    Public ReadOnly Property OTUtility() As IOTUtility Implements IBrokerManager.OTUtility
        Get
            Throw NotInstalled()
        End Get
    End Property

    Public ReadOnly Property BrokerageDB() As Object Implements IBrokerManager.BrokerageDB
        Get
            Throw NotInstalled()
        End Get
    End Property

    Public ReadOnly Property PortfolioDateUpdated() As Date Implements IBrokerManager.PortfolioDateUpdated
        Get
            Throw NotInstalled()
        End Get
    End Property

    Public ReadOnly Property EliteConnected() As Boolean Implements IBrokerManager.EliteConnected
        Get
            Throw NotInstalled()
        End Get
    End Property

    ''' <summary>
    ''' Nothing is held, so Dispose has nothing to release and does not throw.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
    End Sub

    ''' <summary>
    ''' A new NotSupportedException is made on each call and thrown by the members, so a caller can
    ''' catch that one type for every case that needs the engine.
    ''' </summary>
    Private Shared Function NotInstalled() As Exception
        Return New NotSupportedException(TL("The brokerage engine is not installed."))
    End Function

End Class
