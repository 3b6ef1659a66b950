Imports System.IO

''' <summary>
''' The process library as the program's start joins it (044 CVTMDIMain.StartProcessLibrary), on a
''' temp folder for the program's folder: trade periods (the symbols trade on exchange TEST, every
''' day from 00:00 to 23:59:59, so that a tick is in session whenever the tests run), the program's own
''' data store, the program's process callback, the analysis server, an open real-time profile, and
''' CProcessLib.Init. Once for all tests.
''' </summary>
Friend NotInheritable Class ProcessEnv

    Public Const EXCHANGE As String = "TEST"
    Public Shared ReadOnly Dir As String = Path.Combine(Path.GetTempPath(), "VTProcess80.Tests", Guid.NewGuid().ToString("N"))
    Private Shared ReadOnly moLock As New Object
    Private Shared mbStarted As Boolean

    Public Shared Sub Start()
        SyncLock moLock
            If mbStarted Then Exit Sub
            mbStarted = True
            Directory.CreateDirectory(Dir)
            gsAppPath = Dir
            InitError(Dir, "VTProcess80.Tests.Log")
            goGlobals = New CGlobals
            goMainWindow = New frmBase
            goProcess = New VTVelmeVikDLL80.CProcessStatus
            VTBrokerageEngine80.modBrokerageEngine.goSecurity = New VTBrokerageEngine80.CSecurity
            Dim oExchanges As New VTExchangeMgr80.CExchangeMgr("")
            Dim oExchange As VTExchangeMgr80.CExchange = oExchanges.Add(EXCHANGE)
            oExchange.SessionOpen = TimeSpan.Zero
            oExchange.SessionClose = New TimeSpan(23, 59, 59)
            oExchange.TradingDays = &H7F
            goTradePeriodMgr = New CTradePeriodMgr(oExchanges)
            goGlobals.goLoadSave = New CLSDalriza(DataDir)
            goGlobals.goLSNSData = New GalteRix.CLSNSData
            goGlobals.goOptionsDataManager = New GalteRix.COptionsDataManager
            goOTProcessCallback = New VTVelmeVikDLL80.CProcessCallback()

            Dim oGlobals As New CProcessGlobals
#Disable Warning BC40000
            Dim oOmniScans As New GalteRix.COmniScans
            oOmniScans.Initialize("", enuSymbolType.enuSymbolTypeStock, False)
            oGlobals.goOmniScans = oOmniScans
            Dim oPatternMgr As New VTPatternEngine80.CPatternManager
            oPatternMgr.Initialize()
            oGlobals.goVote = New VTVotingEngine80.CStrategyManager
            oGlobals.goAnalyzeServer = New CAnalyzeServer
            Dim oLib As New CProcessLib
            oLib.Init()

            ' The profile as File > New makes and opens it.
            Directory.CreateDirectory(Path.Combine(Dir, "PROFILES"))
            Dim sProfile As String = Path.Combine(Dir, "PROFILES", "Test.vtp")
            Dim oDB As DAO.Database = goDBEngine.CreateDatabase(sProfile, ";LANGID=0x0409;CP=1252;COUNTRY=0")
            oDB.Execute("CREATE TABLE [FocusList] ([Symbol] TEXT(20), [Country] TEXT(5), [ExchangeName] TEXT(20), [Type] SHORT)")
            oDB.Close()
            goGlobals.gdbProfile = goDBEngine.OpenDatabase(sProfile)
            goProfileIni = New CIni(sProfile, "INI")
            ' Options > Timeframes: daily bars, strategies and patterns analysed.
            goProfileIni.SaveData("Timeframes", "NumTimeframes", 1)
            goProfileIni.SaveData("Timeframes", "Periodicity_0", CInt(enuPeriodicity.Daily))
            goProfileIni.SaveData("Timeframes", "Compression_0", 1)
            goProfileIni.SaveData("Timeframes", "Voting_0", True)
            goProfileIni.SaveData("Timeframes", "Patterns_0", True)
            oGlobals.goProfile = New CProfile With {.Name = "Test", .ProfileMode = enuProfileMode.enuRT}
            oPatternMgr.LoadSettings(sProfile)
            VTVelmeVikDLL80.CVTMDIMain.LoadProfileTimeframes()
            goVote.LoadStrategies(sProfile, enuProfileMode.enuRT, New CSymbol, False)
            goOTProcessCallback.UpdateAllStrategyTables()
#Enable Warning BC40000
        End SyncLock
    End Sub

    Public Shared ReadOnly Property DataDir() As String
        Get
            Return Path.Combine(Dir, "Data")
        End Get
    End Property

    ''' <summary>
    ''' nBars bars of a time frame ending with the bar of dLast (of now when it is not given), in the
    ''' store's file: closes 100, 101, ... (open close - 0.5, high close + 1, low close - 1, volume 1000).
    ''' </summary>
    Public Shared Sub WriteBars(ByVal sSymbol As String, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nBars As Integer, Optional ByVal dLast As Date = Nothing)
        If dLast = Nothing Then dLast = Now
        Dim oTP As INSTradePeriodPC = goTradePeriodMgr.GetReference(sSymbol, "US", EXCHANGE, nPeriodicity, nCompression)
        Dim adDate(nBars - 1) As Date, afOpen(nBars - 1), afHigh(nBars - 1), afLow(nBars - 1), afClose(nBars - 1), afVolume(nBars - 1), afOI(nBars - 1) As Single
        For i As Integer = 0 To nBars - 1
            adDate(i) = oTP.DateBarsAfter(dLast, i - nBars + 1)
            afClose(i) = 100 + i
            afOpen(i) = afClose(i) - 0.5!
            afHigh(i) = afClose(i) + 1
            afLow(i) = afClose(i) - 1
            afVolume(i) = 1000
        Next
        goGlobals.goLoadSave.SaveData(sSymbol, "US", EXCHANGE, enuSymbolType.Stock, sSymbol, "", enuProfileMode.enuRT, nPeriodicity, nCompression, False, nBars, adDate, afOpen, afHigh, afLow, afClose, afVolume, afOI, 0)
    End Sub

End Class
