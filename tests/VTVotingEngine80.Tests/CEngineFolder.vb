Imports System.IO

''' <summary>
''' A program folder under the temp folder, laid out as the program's build lays it out: the voting
''' engine's own plug-ins in Dlls\, the plug-in libraries in Plugins\ (copied from the test's
''' output). The voting engine's globals point at it while a test runs.
''' </summary>
Public Class CEngineFolder
    Implements IDisposable

    Public ReadOnly AppPath As String
    Public ReadOnly Security As VTBrokerageEngine80.CSecurity

    Public Sub New(ByVal bPlugins As Boolean)
        Dim sBin As String = AppDomain.CurrentDomain.BaseDirectory
        AppPath = Path.Combine(Path.GetTempPath(), "VTVotingEngine80.Tests." & Guid.NewGuid.ToString("N"))
        Directory.CreateDirectory(Path.Combine(AppPath, "Dlls"))
        For Each sDll As String In {"VTIndicators80.dll", "VTStops80.dll", "VTSystems80.dll", "VTMeasure80.dll", "VTVotingEngine80.dll"}
            File.Copy(Path.Combine(sBin, sDll), Path.Combine(AppPath, "Dlls", sDll))
        Next
        If bPlugins Then
            Directory.CreateDirectory(Path.Combine(AppPath, "Plugins"))
            For Each sDll As String In Directory.GetFiles(sBin, "*.nsl.dll")
                File.Copy(sDll, Path.Combine(AppPath, "Plugins", Path.GetFileName(sDll)))
            Next
        End If

        ' The program's icon the dialogs show (art not had here: the system's application icon).
        Directory.CreateDirectory(Path.Combine(AppPath, "Bitmaps"))
        Using oIcon As New FileStream(Path.Combine(AppPath, "Bitmaps", "VelmeVik.ico"), FileMode.Create)
            System.Drawing.SystemIcons.Application.Save(oIcon)
        End Using
        VCheck.modGlobals.gsAppPath = AppPath
        modOTError.InitError(AppPath, "VotingEngine.Log")
        goProcess = New CProcessStatus
        If modUtilityMain.goMainWindow Is Nothing Then modUtilityMain.goMainWindow = New VTBase80.frmBase
        modUtilityMain.goWorld = New CTestWorld(New TypeAnalyzeSettings)
        Security = New VTBrokerageEngine80.CSecurity
        Security.Initialize()
        VTVotingEngine80.modMain.goSecurity = Security
        VTBrokerageEngine80.modBrokerageEngine.goSecurity = Security
        VTVotingEngine80.modMain.goIndiLib = New VTIndi80.CIndicatorLib
    End Sub

    ''' <summary>The program folder's path with Windows separators, as the engine writes paths.</summary>
    Public ReadOnly Property WinAppPath() As String
        Get
            Return AppPath
        End Get
    End Property

    ''' <summary>
    ''' A new profile AppPath\Profiles\sName.vtp opened as the program opens one (its database and
    ''' INI table in the globals).
    ''' </summary>
    Public Function NewProfile(ByVal sName As String) As String
        Directory.CreateDirectory(Path.Combine(AppPath, "Profiles"))
        Directory.CreateDirectory(Path.Combine(AppPath, "Results"))
        Dim sProfile As String = AppPath & "\Profiles\" & sName & ".vtp"
        VCheck.modGlobals.goDBEngine.CreateDatabase(sProfile, ";LANGID=0x0409;CP=1252;COUNTRY=0").Close()
        If modUtilityMain.goGlobals Is Nothing Then modUtilityMain.goGlobals = New CGlobals
        modUtilityMain.goGlobals.gdbProfile = VCheck.modGlobals.goDBEngine.OpenDatabase(sProfile)
        modUtilityMain.goProfileIni = New VCheck.CIni(sProfile, "INI")
        Dim oOptionsData As New GalteRix.COptionsDataManager
        oOptionsData.Initialize(Path.Combine(AppPath, "OmniData"))
        modUtilityMain.goGlobals.goOptionsDataManager = oOptionsData
        Return sProfile
    End Function

    ''' <summary>
    ''' A new strategy AppPath\Strategies\sName.ots: the systems block "Systems" running the
    ''' shipped MA crossover system (or sSystem), feeding the stops block "Orders" (with the stops
    ''' asStops on, ending trades at the close; else at the next reversal), as the strategy maker
    ''' lays a strategy out (its voting tree), then loaded once so each block makes its tables.
    ''' </summary>
    Public Function NewStrategy(ByVal sName As String) As String
        Return NewStrategy(sName, "MA Crossover")
    End Function

    Public Function NewStrategy(ByVal sName As String, ByVal sSystem As String, ByVal ParamArray asStops() As String) As String
        Return NewStrategy(sName, sSystem, New CBlockStops, asStops)
    End Function

    ''' <summary>As NewStrategy, with another block (oOrders) in the stops block's place.</summary>
    Public Function NewStrategy(ByVal sName As String, ByVal sSystem As String, ByVal oOrders As CStrategyBlockBase, ByVal ParamArray asStops() As String) As String
        Directory.CreateDirectory(Path.Combine(AppPath, "Strategies"))
        Dim sPath As String = AppPath & "\Strategies\" & sName & ".ots"
        VCheck.modGlobals.goDBEngine.CreateDatabase(sPath, ";LANGID=0x0409;CP=1252;COUNTRY=0").Close()

        Dim oTree As New CVotingTree
        Dim oSystems As New CBlockClassicOTVoting
        oSystems.UniqueID = "Systems"
        oOrders.UniqueID = "Orders"
        oTree.AddBlock(oSystems, Nothing)
        oTree.AddBlock(oOrders, New String() {"Systems"})
        oTree.Root = "Orders"
        oTree.Save(sPath, "_VotingTree", "")

        Dim oStrategy As New CStrategyMain
        oStrategy.UniqueID = sName
        oStrategy.LoadSettings(sPath, "", AppPath & "\Results\Maker.otr", "")
        Dim oBlock As CBlockClassicOTVoting = oStrategy.GetClassicOTVotingBlock
        oBlock.AddSystem(sSystem, sSystem, True)
        ' The stops named are switched on as the strategy finder switches them (by parameter list).
        Dim colStops As New SortedList
        For Each sStop As String In asStops
            Dim colStop As New SortedList
            colStop.Add("Enabled", True)
            colStops.Add(sStop, colStop)
        Next
        If colStops.Count > 0 Then oStrategy.GetStopsBlock.SetParameters(colStops)
        oStrategy.SaveSettings(sPath, False)
        CType(oStrategy, IDisposable).Dispose()
        If colStops.Count > 0 Then
            ' Stops end the trades (at the close) instead of the next reversal.
            Dim oIni As New VCheck.CIni(sPath, "Orders")
            oIni.SaveData("Execution", "ExitExecution", CInt(CBlockStops.enumExitExecution.enuMarketOnClose))
            oIni.Dispose()
        End If
        Return sPath
    End Function

    ''' <summary>
    ''' One symbol's daily data pack as the data manager builds it: nNumRec weekdays from 2 Jan 2023,
    ''' closes from fClose(record), each bar's high and low one point around its close.
    ''' </summary>
    Public Shared Function NewDP(ByVal sSymbol As String, ByVal nNumRec As Integer, ByVal fClose As Func(Of Integer, Single)) As CDP
        Dim oDP As New CDP
        Dim oTradePeriod As New CWeekdayTradePeriod
        Dim adDate(nNumRec - 1) As Date, afOpen(nNumRec - 1) As Single, afHigh(nNumRec - 1) As Single, afLow(nNumRec - 1) As Single
        Dim afClose(nNumRec - 1) As Single, afVolume(nNumRec - 1) As Single, afOpenInt(nNumRec - 1) As Single
        Dim dDate As Date = New Date(2023, 1, 2)
        For nRec As Integer = 0 To nNumRec - 1
            adDate(nRec) = dDate
            afClose(nRec) = fClose(nRec)
            afOpen(nRec) = If(nRec = 0, afClose(nRec), afClose(nRec - 1))
            afHigh(nRec) = Math.Max(afOpen(nRec), afClose(nRec)) + 1
            afLow(nRec) = Math.Min(afOpen(nRec), afClose(nRec)) - 1
            afVolume(nRec) = 1000
            dDate = oTradePeriod.NextTradeDate(dDate)
        Next
        oDP.Initialize(sSymbol, "US", "NYSE", enuSymbolType.enuSymbolTypeStock, 0.01, New CPeriod(enuPeriodicity.enuPeriodDaily, 1), oTradePeriod, Nothing, Nothing, Nothing, False)
        oDP.SetPriceArr(nNumRec, afOpen, afHigh, afLow, afClose, afVolume, adDate, afOpenInt)
        oDP.ProcessDP(True, False, 0, False)
        oDP.ProfitData = New CProfitData
        Return oDP
    End Function

    ''' <summary>
    ''' A new strategy AppPath\Strategies\sName.ots of one genetic-algorithm block "GA" whose genes
    ''' are the measurements asGenes (their default parameters, used by both sides), as its settings
    ''' form writes them.
    ''' </summary>
    Public Function NewGAStrategy(ByVal sName As String, ByVal ParamArray asGenes() As String) As String
        Directory.CreateDirectory(Path.Combine(AppPath, "Strategies"))
        Dim sPath As String = AppPath & "\Strategies\" & sName & ".ots"
        VCheck.modGlobals.goDBEngine.CreateDatabase(sPath, ";LANGID=0x0409;CP=1252;COUNTRY=0").Close()
        Dim oTree As New CVotingTree
        Dim oGABlock As New CBlockGASignals
        oGABlock.UniqueID = "GA"
        oTree.AddBlock(oGABlock, Nothing)
        oTree.Save(sPath, "_VotingTree", "")
        oGABlock.LoadSettings(sPath, "", "", "")

        Dim oConn As New CADOConnection("Data Source=" & sPath)
        Dim dtGenes As DataTable = oConn.GetDataTable("SELECT * FROM [GA_GAGenes]", "GA_GAGenes")
        Dim dtParams As DataTable = oConn.GetDataTable("SELECT * FROM [GA_SystemParams]", "GA_SystemParams")
        Dim colGenes As New Collection
        For nGene As Integer = 0 To asGenes.Length - 1
            Dim oMeasurement As CPlottableBase = modAIUtils.CreateInputObject(asGenes(nGene))
            Dim tInput As New modAIUtils.TypeInput With {.nNumber = nGene + 1, .sFormula = asGenes(nGene), .sSymbol = "", .nType = modAITypes.enuAIMeasurementType.aiValue}
            tInput.asParamNames = Enumerable.Range(0, oMeasurement.NumParameters).Select(Function(n) oMeasurement.ParameterName(n)).ToArray
            tInput.afParams = Enumerable.Range(0, oMeasurement.NumParameters).Select(Function(n) oMeasurement.ParameterValue(n)).ToArray
            colGenes.Add(tInput)
        Next
        modAIUtils.UpdateAIDataTables(colGenes, modAIUtils.enuAIType.aiBPNeuralNetwork, dtGenes, dtParams)
        oConn.Update(dtGenes, "SELECT * FROM [GA_GAGenes]")
        oConn.Update(dtParams, "SELECT * FROM [GA_SystemParams]")
        Return sPath
    End Function

    ''' <summary>A setting of a block, in the strategy file as the block's settings form saves it.</summary>
    Public Shared Sub SetBlockSetting(ByVal sStrategy As String, ByVal sBlock As String, ByVal sSection As String, ByVal sKey As String, ByVal nValue As Integer)
        Dim oIni As New VCheck.CIni(sStrategy, sBlock)
        oIni.SaveData(sSection, sKey, nValue)
        oIni.Dispose()
    End Sub

    ''' <summary>
    ''' The default value of a parameter in one of a block's parameter tables (sRuleColumn names the
    ''' rule), as the block's settings form changes it in its grid.
    ''' </summary>
    Public Shared Sub SetBlockParameter(ByVal sStrategy As String, ByVal sTable As String, ByVal sParameterName As String, ByVal fValue As Single)
        Dim oConn As New CADOConnection("Data Source=" & sStrategy)
        Dim sSQL As String = "SELECT * FROM [" & sTable & "]"
        Dim dtParameters As DataTable = oConn.GetDataTable(sSQL, sTable)
        For Each oRow As DataRow In dtParameters.Rows
            If CStr(oRow("ParameterName")) = sParameterName Then oRow("DefaultValue") = fValue
        Next
        oConn.Update(dtParameters, sSQL)
    End Sub

    Public Function LogText() As String
        Dim sLog As String = Path.Combine(AppPath, "VotingEngine.Log")
        Return If(File.Exists(sLog), File.ReadAllText(sLog), "")
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        VCheck.modGlobals.gsAppPath = Nothing
        ' The log goes back to the test's output folder: a test without a folder of its own may
        ' log after this one's is deleted.
        modOTError.InitError("", "")
        If modUtilityMain.goProfileIni IsNot Nothing Then modUtilityMain.goProfileIni.Dispose()
        modUtilityMain.goProfileIni = Nothing
        If modUtilityMain.goGlobals IsNot Nothing AndAlso modUtilityMain.goGlobals.gdbProfile IsNot Nothing Then
            modUtilityMain.goGlobals.gdbProfile.Close()
            modUtilityMain.goGlobals.gdbProfile = Nothing
        End If
        Try
            Directory.Delete(AppPath, True)
        Catch ex As IOException
        End Try
    End Sub

End Class
