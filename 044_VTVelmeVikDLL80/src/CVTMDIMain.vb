''' <summary>
''' The program's core (goConverted in mdiMain): every menu, timer and window event of the main
''' window and its chart windows comes here and is carried out here or by the part that holds the
''' job. Start joins the core to the main window (IVTMDIMainUI), loads the program's settings
''' (goGlobals.goIni, table INI of VelmeVik.otd in the program's folder) and shows the window.
''' The members are split by menu: CVTMDIMain.File.vb, .Window.vb, .Menus.vb and .Help.vb; the
''' core as the program's signal watch (the brokerage engine's) is CVTMDIMain.SignalWatch.vb.
''' </summary>
Partial Public Class CVTMDIMain
    Implements IVTMDIMain

    Private Const PROGRAM_DB As String = "VelmeVik.otd"
    Private Const INI_TABLE As String = "INI"
    Private Const INI_SECT_OPTIONS As String = "Options"
    Private Const INI_ITEM_GEOMETRY_SERVER As String = "GeometryServer"

    Private ReadOnly msAppPath As String
    Private ReadOnly msCommandArgs As String
    Private moUI As IVTMDIMainUI
    Private mbInitialized As Boolean
    Private mbExiting As Boolean

    Friend Sub New(ByVal sAppPath As String, ByVal sCommandArgs As String)
        msAppPath = sAppPath
        msCommandArgs = sCommandArgs
    End Sub

    ''' <summary>
    ''' The program's folder, as the launcher was given it.
    ''' </summary>
    Friend ReadOnly Property AppFolder() As String
        Get
            Return msAppPath
        End Get
    End Property

    ''' <summary>
    ''' Starts the core on the main window: settings, globals, brokerage, menus, then shows the
    ''' window. False when the program cannot run.
    ''' </summary>
    Friend Function Start(ByVal oUI As IVTMDIMainUI) As Boolean
        moUI = oUI
        If moUI Is Nothing Then Return False

        ' The program's folder (AppPath) is the one the launcher was given.
        gsAppPath = msAppPath
        goGlobals = New CGlobals
        goGlobals.ConfigDatabasePath = IO.Path.Combine(msAppPath, PROGRAM_DB)
        goGlobals.goIni = New CIni(goGlobals.ConfigDatabasePath, INI_TABLE)
        goMainWindow = moUI.GetIWindowInfo()
        goProcess = New CProcessStatus
        goGlobals.Mode = enuMode.REAL_MODE
        goGlobals.GeometryServer = goGlobals.goIni.LoadData(INI_SECT_OPTIONS, INI_ITEM_GEOMETRY_SERVER, False)
        ' Tools > Options' chart speed, which the analysis reads (frmOptions hands it on after OK).
        goGlobals.ChartSpeed = goGlobals.goIni.LoadData(INI_SECT_OPTIONS, "ChartSpeed", CInt(enuChartSpeed.ChartSpeedPoll))
        goBrokerManager = CreateBrokerManager()
        StartDataLibrary()
        ' The libraries' busy cursor (VTBase80's) is the program's.
        VTBase80.modMain.goMouse = VCheck.modGlobals.goMouse
        ' The pattern engine (goPatternMgr) with its finders, under the licence the brokerage engine holds.
        Dim oPatternMgr As New CPatternManager
        oPatternMgr.Initialize()
        ' The script IDE (goIDE), which builds the strategies', scans' and indicators' scripts.
        StartScriptIDE()
        ' The voting engine with the plug-ins of the program's Dlls, Plugins and SDK folders, under
        ' the same licence.
        VTVotingEngine80.CVotingEngineLib.Initialize(msAppPath, "VelmeVik.Log", New SortedList)
        StartProcessLibrary()
        StartEasySetups()
        StartSeasonalityModule()
        If Not TypeOf goBrokerManager Is CNoBrokerage Then InitializeBrokerage()

        ' Profiles live in the PROFILES folder of the program's folder.
        IO.Directory.CreateDirectory(ProfilesFolder)

        ' No profile is open yet: only the File menu works until one is. The last profile used is
        ' read before the recent list drops those that are gone; it opens once the window shows.
        Dim sLastProfile As String = If(goGlobals.goIni.LoadData(INI_SECT_RECENT_PROFILES, "NumFileList", 0) > 0, goGlobals.goIni.LoadData(INI_SECT_RECENT_PROFILES, "1", ""), "")
        moUI.SetProfileCaption("", "", False)
        moUI.UpdateRecentFileList("")
        moUI.EnableMenus(False, AuthorizedPRO, AuthorizedEliteTrader)
        UpdateMenuStatus()
        moUI.InitializeProfileList()
        InitializeListMenus()
        InitializeTestMenus()

        moUI.Show()
        CType(moUI, Control).BeginInvoke(New MethodInvoker(AddressOf CheckForNewMessages))
        CType(moUI, Control).BeginInvoke(New MethodInvoker(Sub() OpenStartupProfile(sLastProfile)))
        mbInitialized = True
        Log("VelmeVik started in {0}", msAppPath)
        Return True
    End Function

    ''' <summary>
    ''' The brokerage engine (037 VTBrokerageEngine80.CBrokerManager) when it is in the program's
    ''' folder; otherwise CNoBrokerage, which has no broker set up.
    ''' </summary>
    Private Function CreateBrokerManager() As IBrokerManager
        If FindProgIdType("VTBrokerageEngine80.CBrokerManager") IsNot Nothing Then
            Return CType(CreateObject("VTBrokerageEngine80.CBrokerManager"), IBrokerManager)
        End If
        Log("[Info] The brokerage engine (VTBrokerageEngine80) is not installed; no broker is available.")
        Return New CNoBrokerage
    End Function

    ''' <summary>
    ''' The main window the core runs on.
    ''' </summary>
    Friend ReadOnly Property UI() As IVTMDIMainUI
        Get
            Return moUI
        End Get
    End Property

    ''' <summary>
    ''' The licences the menus follow (037 CSecurity, which asks the licence server): the Pro
    ''' items (VBA), Elite Trader, Fulcrum, MoneyZone and the trade throttle of Group Trader.
    ''' </summary>
    Friend ReadOnly Property AuthorizedPRO() As Boolean
        Get
            Return Security IsNot Nothing AndAlso Security.AuthorizedPRO()
        End Get
    End Property

    Friend ReadOnly Property AuthorizedEliteTrader() As Boolean
        Get
            Return Security IsNot Nothing AndAlso Security.AuthorizedEliteTrader()
        End Get
    End Property

    Friend ReadOnly Property AuthorizedTradeThrottle() As Boolean
        Get
            Return Security IsNot Nothing AndAlso Security.AuthorizedTradeThrottle()
        End Get
    End Property

    Private ReadOnly Property Security() As VTBrokerageEngine80.CSecurity
        Get
            Return VTBrokerageEngine80.modBrokerageEngine.goSecurity
        End Get
    End Property

    ''' <summary>
    ''' The items of the geometry server (its setting), the fulcrum manager, MoneyZone and the
    ''' trade throttle follow their licences. The Club forum needs a club membership, which no
    ''' licence check of the program grants.
    ''' </summary>
    Private Sub UpdateMenuStatus()
        Dim bSecurity As Boolean = Security IsNot Nothing
        moUI.UpdateMenuStatus(goGlobals.GeometryServer, bSecurity AndAlso Security.AuthorizedFulcrum(), False, bSecurity AndAlso Security.AuthorizedMoneyZone(), AuthorizedTradeThrottle)
    End Sub

    Private Const MANUALS_FOLDER As String = "Manuals"

    ''' <summary>
    ''' Help > Manuals lists the manuals of AppPath\Manuals, and File > Import Symbols the symbol
    ''' lists shipped in AppPath\Lists\US (and the earlier products installed), once each.
    ''' </summary>
    Private Sub InitializeListMenus()
        If IO.Directory.Exists(IO.Path.Combine(msAppPath, MANUALS_FOLDER)) Then moUI.InitializeManuals()
        If IO.Directory.Exists(IO.Path.Combine(msAppPath, "Lists", "US")) Then moUI.InitializeSymbolLists(mbOmniScansOpen)
    End Sub

#Region "State"

    Public ReadOnly Property GetgoGlobals() As Object Implements IVTMDIMain.GetgoGlobals
        Get
            Return goGlobals
        End Get
    End Property

    Public Sub VTStatus(ByRef bInitialized As Boolean, ByRef bExiting As Boolean) Implements IVTMDIMain.VTStatus
        bInitialized = mbInitialized
        bExiting = mbExiting
    End Sub

    ''' <summary>
    ''' Closes the program as File > Exit does, whatever the method asked. A remote caller
    ''' (CCtrlWalkForward) comes on a Remoting thread, so the main window's thread does it.
    ''' </summary>
    Public Sub CloseVT(ByVal nMethod As enumShutdownMethod) Implements IVTMDIMain.CloseVT
        Log("--- CloseVT ({0}) ---", nMethod)
        CType(moUI, Control).BeginInvoke(New MethodInvoker(AddressOf mnuFileExitClick))
    End Sub

    Public Sub FormLoad() Implements IVTMDIMain.FormLoad
    End Sub

    ''' <summary>
    ''' Writes the end of the session into the log (the program is being ended from outside).
    ''' </summary>
    Public Sub SubmitLogs() Implements IVTMDIMain.SubmitLogs
        Log("Session ended; log {0}", LogFile)
    End Sub

    ''' <summary>
    ''' The subscriptions shown in the caption: none without a licence server.
    ''' </summary>
    Public Function FormatSubscriptionsInfo() As String Implements IVTMDIMain.FormatSubscriptionsInfo
        Return String.Empty
    End Function

#End Region

End Class
