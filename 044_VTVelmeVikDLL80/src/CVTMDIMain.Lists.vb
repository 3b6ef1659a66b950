''' <summary>
''' The symbol lists (025 OmniScans) and the analysis (020) as the signal watch reaches them: the
''' lists of the focus list, their symbols and queries; the auto mode (each profile opened, its
''' data collected through the OmniData batch download, its optionables' data updated and its
''' focus list analysed, the progress told through goProcess); and the data library's globals that
''' the process library supplies (the data pack manager and indicator library of the technical
''' scans, and the signal watch).
''' </summary>
Partial Public Class CVTMDIMain

    ''' <summary>
    ''' The data library's technical scans get the process library's data packs and indicators;
    ''' the library reaches the program through its signal watch.
    ''' </summary>
    Private Sub StartListsAndScans()
        GalteRix.modNSDataMain.goDPMgr = New VTProcess80.CDPMgr
        GalteRix.modNSDataMain.goIndiLib = New VTIndi80.CIndicatorLib
        GalteRix.modNSDataMain.goSignalWatch = Me
    End Sub

    ''' <summary>
    ''' A symbol list by its ID or name; Nothing when there is none or OmniData is not open.
    ''' </summary>
    Private Function FindScanList(ByVal sList As String) As GalteRix.CSymbolList
        If Not mbOmniScansOpen Then Return Nothing
        Return If(moOmniScans.GetListReference(sList, False), moOmniScans.FindListByName(sList))
    End Function

    Private Function ScanListQuery(ByVal sList As String) As String
        Dim oList As GalteRix.CSymbolList = FindScanList(sList)
        Dim bStatic, bExists As Boolean
        If oList Is Nothing Then Return ""
        Return moOmniScans.GetListFilter(oList.ListID, False, bStatic, bExists)
    End Function

    Private Function ScanListNames(ByVal bAnalyzedOnly As Boolean) As String()
        If Not mbOmniScansOpen Then Return New String() {}
        Return moOmniScans.GetListsReferences(bAnalyzedOnly).Cast(Of GalteRix.CSymbolList).Select(Function(o) o.ListName).ToArray()
    End Function

    ''' <summary>
    ''' Whether the symbol is in the focus list (VTFocusList) or in a symbol list of the name.
    ''' </summary>
    Private Function InScanList(ByVal sListName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As Boolean
        Dim oDPMgr As New VTProcess80.CDPMgr
        Return CType(oDPMgr, IOTDPMgr).InList(sListName, sSymbol, sCountry, sExchange, nSymbolType) OrElse
               (mbOmniScansOpen AndAlso oDPMgr.SymbolExistsInScanList(sListName, sSymbol, sCountry, sExchange, nSymbolType))
    End Function

    ''' <summary>
    ''' The names of the symbol lists analysed in a profile (its OmniScanLists table); none for a
    ''' profile that is not there.
    ''' </summary>
    Private Function ProfileScanLists(ByVal sProfile As String) As String()
        Dim colLists As New List(Of String)
        If ProfileFile(sProfile).Length = 0 Then Return colLists.ToArray()
        Dim oDB As DAO.Database = VCheck.modGlobals.goDBEngine.OpenDatabase(ProfileFile(sProfile))
        Try
            If Not DAOTableExists(oDB, "OmniScanLists") Then Return colLists.ToArray()
            Dim rs As DAO.Recordset = oDB.OpenRecordset("SELECT [ListId] FROM [OmniScanLists] WHERE [IsAnalyzed] <> 0")
            Do While Not rs.EOF
                Dim oList As GalteRix.CSymbolList = FindScanList(CStr(rs.Fields("ListId").Value))
                If oList IsNot Nothing Then colLists.Add(oList.ListName)
                rs.MoveNext()
            Loop
            rs.Close()
        Finally
            oDB.Close()
        End Try
        Return colLists.ToArray()
    End Function

    ''' <summary>
    ''' A profile's time frames as Options > Timeframes keeps them (its INI Timeframes section); 0
    ''' for a profile that is not there.
    ''' </summary>
    Private Function ProfileTimeframes(ByVal sProfile As String, ByRef anPeriodicity() As enuPeriodicity, ByRef anCompression() As Int32, ByRef abAnalysis() As Boolean) As Integer
        If ProfileFile(sProfile).Length = 0 Then Return 0
        Dim oIni As New CIni(ProfileFile(sProfile), INI_TABLE)
        Try
            Dim nCount As Integer = oIni.LoadData("Timeframes", "NumTimeframes", 0)
            ReDim anPeriodicity(nCount - 1), anCompression(nCount - 1), abAnalysis(nCount - 1)
            For i As Integer = 0 To nCount - 1
                anPeriodicity(i) = CType(oIni.LoadData("Timeframes", "Periodicity_" & i, enuPeriodicity.enuPeriodInvalid), enuPeriodicity)
                anCompression(i) = oIni.LoadData("Timeframes", "Compression_" & i, 1)
                abAnalysis(i) = oIni.LoadData("Timeframes", "Voting_" & i, False) OrElse oIni.LoadData("Timeframes", "Patterns_" & i, False)
            Next
            Return nCount
        Finally
            oIni.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' The strategies loaded for the open profile (none for another one).
    ''' </summary>
    Private Function EnabledStrategies(ByVal sProfile As String) As String()
        If goVote Is Nothing OrElse msProfilePath.Length = 0 OrElse Not String.Equals(ProfileFile(sProfile), msProfilePath, StringComparison.OrdinalIgnoreCase) Then Return New String() {}
        Return Enumerable.Range(0, goVote.NumStrategies).Select(Function(i) goVote.Strategy(i)).ToArray()
    End Function

    ''' <summary>
    ''' The auto mode: each profile in turn is opened; its data collected (the OmniData update of
    ''' File > Import Data), the paper portfolio updated with the latest data (037
    ''' CBrokerManager.UpdatePortfolio), its optionables' modelled data updated, and each symbol of
    ''' its focus list analysed. A step greyed is as one checked.
    ''' </summary>
    Private Sub RunAutoMode(ByVal asProfiles() As String, ByVal bCollectData As Boolean, ByVal bPortfolio As Boolean, ByVal bAnalyze As Boolean, ByVal bOptions As Boolean)
        For Each sProfile As String In asProfiles
            If Not SignalWatch_OpenProfile(sProfile, True) Then
                Log("Auto mode: profile {0} not found", sProfile)
                Continue For
            End If
            If bCollectData Then CollectData()
            If bPortfolio Then goBrokerManager.UpdatePortfolio()
            If bOptions AndAlso Not goGlobals.goOptionsDataManager.UpdateOptionsData(CType(moUI, Control).Handle.ToInt32, False, True) Then
                Log("Auto mode: the options data was not updated")
            End If
            If bAnalyze Then AnalyzeFocusList()
        Next
    End Sub

    ''' <summary>
    ''' The auto mode's data collection: each type of OmniData made active (its install offered
    ''' when missing, its maintenance done), then updated from the data service without a window.
    ''' </summary>
    Private Sub CollectData()
        Dim anTypes() As enuSymbolType = {enuSymbolType.enuSymbolTypeStock, enuSymbolType.enuSymbolTypeFund, enuSymbolType.enuSymbolTypeIndex, enuSymbolType.enuSymbolTypeFuture}
        Dim abSymbolsDBUpdated() As Boolean = Nothing, abFieldsUpdated() As Boolean = Nothing
        For Each nType As enuSymbolType In anTypes
            goGlobals.goOmniDataBatchDownload.InitializeSymbolType(nType, True)
        Next
        If goGlobals.goOmniDataBatchDownload.DownloadBatch(CType(moUI, Control).Handle.ToInt32, True, anTypes, anTypes.Length, True, abSymbolsDBUpdated, abFieldsUpdated) Then
            Log("OmniData updated.")
        End If
    End Sub

    ''' <summary>
    ''' The data service's logon: OmniData's user and password are kept in the product's settings
    ''' file (DALRIZA.INI [OmniData], TripleDES as Base64), the batch download logs on with them and
    ''' the symbol lists open over its data.
    ''' The program has no other data service.
    ''' </summary>
    Private Sub SetDataService(ByVal sServiceID As String, ByVal sUserName As String, ByVal sPassword As String)
        If Not String.Equals(sServiceID, "OmniData", StringComparison.OrdinalIgnoreCase) Then
            Log("[Info] Data service {0} is not one of the program's", sServiceID)
            Exit Sub
        End If
        Dim sIni As String = GalteRix.GetDalrizaIniFile()
        CIni.SaveStringToIni(sIni, "OmniData", "UserID", Convert.ToBase64String(GalteRix.EncryptTripleDES(sUserName)))
        CIni.SaveStringToIni(sIni, "OmniData", "Password", Convert.ToBase64String(GalteRix.EncryptTripleDES(sPassword)))
        goGlobals.goOmniDataBatchDownload.Initialize(CIni.LoadStringFromIni(sIni, "OmniData", "Path", IO.Path.Combine(msAppPath, "OmniData")), sUserName, sPassword, False)
        StartOmniScans()
    End Sub

    ''' <summary>
    ''' Each symbol of the open profile's focus list analysed, as the process library asks for it
    ''' (goOTProcessCallback); the progress goes to goProcess.
    ''' </summary>
    Friend Sub AnalyzeFocusList()
        Dim colSymbols As List(Of Object()) = FocusListSymbols()
        For i As Integer = 0 To colSymbols.Count - 1
            goProcess.ProcessMajor = TL("Analyzing %1 of %2 symbols...", CStr(i + 1), CStr(colSymbols.Count))
            goProcess.ProcessPercent = CSng(100 * i / colSymbols.Count)
            goOTProcessCallback.CmdRequestAddSymbolToAnalyze("", "", CStr(colSymbols(i)(0)), CStr(colSymbols(i)(1)), CStr(colSymbols(i)(2)), CType(CInt(colSymbols(i)(3)), enuSymbolType), enuSymbolCommand.enuSymbolAnalyze, enuSymbolTestPriority.enuPriorityBulk, enuProcessRequire.enuTestCommandAnalyze, enuNeuralNetworkPass.enuAnalyze)
        Next
        goProcess.ProcessPercent = 100
        goProcess.ProcessMajor = TL("Analysis of %1 symbols done.", CStr(colSymbols.Count))
    End Sub

    ''' <summary>
    ''' The symbols of the open profile's focus list: symbol, country, exchange and type.
    ''' </summary>
    Private Function FocusListSymbols() As List(Of Object())
        Dim colSymbols As New List(Of Object())
        Dim rs As DAO.Recordset = goGlobals.gdbProfile.OpenRecordset(FOCUS_LIST_TABLE)
        Do While Not rs.EOF
            colSymbols.Add(New Object() {rs.Fields("Symbol").Value, rs.Fields("Country").Value, rs.Fields("ExchangeName").Value, rs.Fields("Type").Value})
            rs.MoveNext()
        Loop
        rs.Close()
        Return colSymbols
    End Function

End Class
