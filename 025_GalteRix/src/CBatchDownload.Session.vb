' Holds the batch download's run state and its work with the data service: per-type arrays filled
' for a run, status-window helpers, and the download and application of each symbol type's files.
' CheckConcurrentUpdate keeps a second run from starting. CalculateOverallProgressFractions gives
' each type its progress share and last-applied date. DownloadOmniData fetches a type's files into
' goDBUpdates' data folder, and UpdateHistoryForSymbolType merges them into the histories. The
' LastApplied setting links the last two, since files not newer than it are skipped, and
' mbUserAbort is the shared cancel flag behind ProcessIsCancelled.
Option Strict Off
Option Explicit On

Imports System.IO

''' <summary>
''' The batch download's session with the data service and what it does with the files it gets:
''' the symbol types of the run and their dates, the status window, the download of each type's
''' data files from the distribution server the gateway names, and their application to the
''' symbols' histories; also single-symbol history and the options' chains and modeled history.
''' </summary>
Partial Public Class CBatchDownload

    Partial Private Class CMultiBars
        Private mtSymbol As TypeSymbol
        ''' <summary>
        ''' Starting length of matBars and the step by which AddBar grows it.
        ''' </summary>
        Private mnCapacity As Integer
        Private mnNumBars As Integer
        ''' <summary>
        ''' Its length can exceed mnNumBars; only the first mnNumBars entries hold bars.
        ''' </summary>
        Private matBars() As TypeBar
    End Class

    Partial Private Class CASyncStateHistUpdate
        Private mnSymbolType As enuSymbolType
        Private mbData As Boolean
        Private mdProgressFraction As Double
        Private mdUpdateDate As Date
    End Class

    Partial Private Class CASyncStateDownloadDalriza
        Private mnSymbolType As enuSymbolType
        Private moGateConn As CGatewayConn
        Private moDistrConn As CDistributionConn
        Private mnStatus As enuTransferStatus
        Private mdProgressFraction As Double
        Private mnProgressInitial As Integer
        Private moResult As CDistributionConn.CDownloadQuoteFilesResult
        Private msDownloadPath As String = ""
    End Class

    ''' <summary>How far a web download has come (the install packages).</summary>
    Partial Private Class CDownloadStatus
        ''' <summary>
        ''' Written by DownloadProgress from the WebClient events and read by DownloadFile's polling
        ''' loop.
        ''' </summary>
        Public BytesReceived As Long
        Public TotalBytesToReceive As Long
        Public ProgressPercentage As Integer
        ''' <summary>
        ''' Set by DownloadComplete on every outcome, so Complete alone does not mean success;
        ''' Canceled is also set on an error.
        ''' </summary>
        Public Complete As Boolean
        Public Canceled As Boolean
    End Class

    ''' <summary>
    ''' Name of the mutex CheckConcurrentUpdate takes; every process that uses the same name shares
    ''' one lock.
    ''' </summary>
    Private Const MUTEX_NAME As String = "OmniDataBatchDownload"
    ''' <summary>
    ''' Settings section where each type database keeps its LastApplied date.
    ''' </summary>
    Private Const SECT_HISTORY As String = "History"

    Private moFrm As frmBatchDownload
    ''' <summary>
    ''' manSymbolType and the five arrays after it are parallel: index n of each belongs to the same
    ''' symbol-type slot, and DownloadOmniData updates the dates at that index.
    ''' </summary>
    Private manSymbolType() As enuSymbolType
    Private madLastCompleteDate() As Date
    Private madLastUpdatedDate() As Date
    Private madFundamentalsDate() As Date
    Private madFundamentalsLastUpdated() As Date
    Private maoSubscriptions() As CSubscriptionCollection
    ''' <summary>
    ''' Number of slots in manSymbolType; mnNumSymbolTypesInstalled counts the slots not holding -1
    ''' and divides the overall progress.
    ''' </summary>
    Private mnNumSymbolTypes As Integer
    Private mnNumSymbolTypesInstalled As Integer
    ''' <summary>
    ''' Set by AbortDownloadDalriza and reset by DownloadFile; read by ProcessIsCancelled and the
    ''' download loops.
    ''' </summary>
    Private mbUserAbort As Boolean
    Private mbOmniDataFeedCurrent As Boolean
    Private mbMaintenance As Boolean
    Private mbGuessUpdate As Boolean
    Private mbForceUpdate As Boolean
    Private mbSilent As Boolean
    ''' <summary>
    ''' Set by UpdateHistoryForSymbolType when it added at least one symbol row, and reset at each
    ''' of its calls.
    ''' </summary>
    Private mbSymbolsDBUpdated As Boolean
    Private mbFieldsUpdated As Boolean
    ''' <summary>A symbol to debug the download with instead of the batch ([Internal] DebugSymbol).</summary>
    Private msDebugSymbol As String = ""

#Region "Status"

    ''' <summary>Shows the state on the status window and tells the DownloadStatus listeners.</summary>
    Private Sub DownloadStatusNotify(ByVal nStatus As enuDownloadStatus, ByVal sMessage As String)
        ' Every message is logged as well, even when no window is shown.
        Log("DownloadBatch: {0}", sMessage)
        ' The window checks let these helpers run without a form, or after it was closed, without
        ' throwing.
        If moFrm IsNot Nothing AndAlso Not moFrm.IsDisposed Then moFrm.SetStatusMessage(sMessage)
        RaiseEvent DownloadStatus(Me, nStatus, sMessage)
    End Sub

    Private Sub OnFileStatus(ByVal sMessage As String)
        If moFrm IsNot Nothing AndAlso Not moFrm.IsDisposed Then moFrm.SetStatusMessageMinor(sMessage)
    End Sub

    Private Sub OnFileProgress(ByVal nProgress As Integer)
        If moFrm IsNot Nothing AndAlso Not moFrm.IsDisposed Then moFrm.SetProgressFile(nProgress)
    End Sub

    Private Function ProcessIsCancelled() As Boolean
        Return mbUserAbort
    End Function

    Private Sub EnableCancel(ByVal bEnable As Boolean)
        If moFrm IsNot Nothing AndAlso Not moFrm.IsDisposed Then moFrm.SetCancelable(bEnable)
    End Sub

    Friend Sub AbortDownloadDalriza(ByVal bFormClosed As Boolean)
        mbUserAbort = True
    End Sub

    ''' <summary>
    ''' Turns a transfer's bytes into a file percentage: 512 of 2048 bytes gives 25. A zero or
    ''' unknown total shows nothing, which avoids a division by zero.
    ''' </summary>
    Private Sub OnTransferProgress(ByVal oSender As Object, ByVal lTotalBytes As Long, ByVal lNumBytesTransfered As Long)
        If lTotalBytes > 0 Then OnFileProgress(CInt(100 * lNumBytesTransfered / lTotalBytes))
    End Sub

#End Region

#Region "Batch"

    ''' <summary>
    ''' Only one batch download runs at a time (in the whole machine). When another runs, the user
    ''' is told and bContinueLoop set, so the caller stops.
    ''' </summary>
    Private Function CheckConcurrentUpdate(ByRef oMutex As Threading.Mutex, ByRef bContinueLoop As Boolean) As Boolean
        Dim bCreated As Boolean
        bContinueLoop = False
        oMutex = New Threading.Mutex(False, MUTEX_NAME, bCreated)
        ' WaitOne(0) returns at once. On success this thread owns the mutex, and the caller must
        ' release it on the same thread when the run ends.
        If oMutex.WaitOne(0, False) Then Return True
        ' Dropping the reference tells the caller there is no mutex to release.
        oMutex = Nothing
        bContinueLoop = True
        If Not mbSilent Then modGeneral.NSMsgBox(TL("Another OmniData update is running. Please try again when it is done."), MsgBoxStyle.Information, TL("OmniData Update"))
        ' Both paths return True; only bContinueLoop tells a busy mutex from an acquired one.
        Return True
    End Function

    ''' <summary>
    ''' Each installed type's share of the overall progress, and when its data files were last
    ''' applied (as an OLE date). True when a type has never been updated here.
    ''' </summary>
    Private Function CalculateOverallProgressFractions(ByRef adTotalProgressSoFar() As Double, ByRef adFileDate() As Double) As Boolean
        Dim bGuess As Boolean
        Dim nDone As Integer
        ReDim adTotalProgressSoFar(mnNumSymbolTypes - 1)
        ReDim adFileDate(mnNumSymbolTypes - 1)
        ' Each slot's fraction is the share of installed types before it. For {Stock, -1, Fund}
        ' with two installed, the fractions are 0, 0.5 and 0.5, and slot 1 keeps a file date of 0.
        For n As Integer = 0 To mnNumSymbolTypes - 1
            ' Math.Max keeps the division defined when no type is installed.
            adTotalProgressSoFar(n) = nDone / Math.Max(1, mnNumSymbolTypesInstalled)
            If manSymbolType(n) <> -1 Then
                nDone += 1
                Dim dApplied As Date = LastApplied("US", manSymbolType(n))
                adFileDate(n) = dApplied.ToOADate()
                ' A single never-applied type is enough to make the result True.
                If dApplied <= gdNULL_DATE Then bGuess = True
            End If
        Next
        Return bGuess
    End Function

    ''' <summary>
    ''' Falls back to gdNULL_DATE when the country and type have no symbols database or no stored
    ''' value; UpdateHistoryForSymbolType writes the value.
    ''' </summary>
    Private Function LastApplied(ByVal sCountry As String, ByVal nSymbolType As enuSymbolType) As Date
        Dim oDB As CClientDatabase = goDBCD.GetSymbolsDatabase(sCountry, nSymbolType)
        If oDB Is Nothing Then Return gdNULL_DATE
        Return oDB.Settings.LoadData(SECT_HISTORY, "LastApplied", gdNULL_DATE)
    End Function

    ''' <summary>
    ''' Logs on to the gateway, then to the distribution server it names (or gsOmniDataINI
    ''' [OmniData] DistrSrv).
    ''' </summary>
    Private Sub ConnectService(ByVal nMode As modCommDataFeed.enuDataMode, ByVal nTimeout As Integer, ByVal oConn As CGatewayConn, ByVal oDistribConn As CDistributionConn, ByRef oLoadResult As CGatewayConn.CLoginResult)
        ' The gateway login comes first because it fills oLoadResult with the distribution host,
        ' port and server cookie that the second connect needs.
        oConn.Connect(nMode, msUser, msPassword, TimeSpan.FromSeconds(nTimeout), oLoadResult)
        oDistribConn.Connect(oLoadResult.DistrHost, oLoadResult.DistrPort, nMode, msUser, TimeSpan.FromSeconds(nTimeout), oLoadResult.ServerCookie, False)
    End Sub

    ''' <summary>
    ''' Downloads one symbol type's data files into the update store (its Data folder); the
    ''' service's new dates and subscriptions replace the run's. True when files came. An error is
    ''' returned in oDownloadError, so the other types still run.
    ''' </summary>
    Private Function DownloadOmniData(ByVal nIndex As Integer, ByVal sUserID As String, ByVal oLoadResult As CGatewayConn.CLoginResult, ByVal oConn As CGatewayConn, ByVal oDistribConn As CDistributionConn, ByVal nTimeOut As Integer, ByVal dProgressFraction As Double, ByVal bData As Boolean, ByRef oDownloadError As Exception) As Boolean
        Dim nSymbolType As enuSymbolType = manSymbolType(nIndex)
        Dim oResult As CDistributionConn.CDownloadQuoteFilesResult = Nothing
        oDownloadError = Nothing
        Try
            ' A connection that dropped since the previous type is reopened with the same login
            ' result, in batch mode.
            If Not oDistribConn.Connected Then
                DownloadStatusNotify(enuDownloadStatus.enuMessage, TL("Connecting to the distribution server..."))
                oDistribConn.Connect(oLoadResult.DistrHost, oLoadResult.DistrPort, modCommDataFeed.enuDataMode.enuEODBatch, sUserID, TimeSpan.FromSeconds(nTimeOut), oLoadResult.ServerCookie, False)
            End If

            Dim adDateRecorded() As Date = Nothing, asFileNames() As String = Nothing, anFileTypes() As enuFileType = Nothing, asReasons() As String = Nothing
            ' Pending file requests of the type go along with the download.
            Dim nRequests As Integer = goDBCD.GetFileRequests("US", nSymbolType, adDateRecorded, asFileNames, anFileTypes, asReasons)
            Dim sPath As String = goDBUpdates.GetDataPath("US", nSymbolType)
            ' The data folder is created up front so the files have a place to land on a first
            ' run.
            Directory.CreateDirectory(sPath)
            Dim oDB As CClientDatabase = goDBCD.GetSymbolsDatabase("US", nSymbolType)

            DownloadStatusNotify(enuDownloadStatus.enuMessage, TL("%1: Downloading updates...", SymbolTypeToList(nSymbolType)))
            ' The overall bar starts at this type's share; a fraction of 0.5 shows 50.
            If moFrm IsNot Nothing Then moFrm.SetProgressOverall(CInt(100 * dProgressFraction))
            ' The handler is removed in Finally, so repeated calls never stack a second handler on
            ' the same connection.
            AddHandler oDistribConn.TransferProgress, AddressOf OnTransferProgress
            Try
                oDistribConn.DownloadQuoteFiles(nSymbolType, bData, madLastCompleteDate(nIndex), madLastUpdatedDate(nIndex), _
                    madFundamentalsDate(nIndex), madFundamentalsLastUpdated(nIndex), maoSubscriptions(nIndex), nRequests, _
                    adDateRecorded, asFileNames, anFileTypes, asReasons, sPath, oDB.DatabaseVersion.ToString(), Environment.OSVersion.ToString(), _
                    oDB.DateSetting("InstalledDate"), oDB.IsOriginalDatabase, mbOmniDataFeedCurrent, TimeSpan.FromSeconds(nTimeOut), oResult)
            Finally
                RemoveHandler oDistribConn.TransferProgress, AddressOf OnTransferProgress
            End Try
            ' Requests are cleared only after the download has returned; if it throws, they stay
            ' for the next run.
            If nRequests > 0 Then goDBCD.ClearFileRequests("US", nSymbolType)

            ' With no files, the stored dates stay as they were.
            If oResult.nNumFiles = 0 Then Return False
            madLastCompleteDate(nIndex) = oResult.dQuotesCompleteDate
            madLastUpdatedDate(nIndex) = oResult.dQuotesLastUpdated
            madFundamentalsDate(nIndex) = oResult.dFundamentalsDate
            madFundamentalsLastUpdated(nIndex) = oResult.dFundamentalsLastUpdated
            Return True

        Catch ex As Exception
            ' The error is logged and handed back rather than thrown, so the caller decides
            ' whether to go on with the other types.
            Log("{0}: download failed: {1}", SymbolTypeToList(nSymbolType), ex.Message)
            oDownloadError = ex
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Applies the type's quote and correction files that came since dFileDate (an OLE date) to
    ''' the symbols' histories in the update store, adds new symbols to the symbols database and
    ''' notes when it was done. Without bData (a subscriptions update) there is nothing to apply.
    ''' </summary>
    Private Sub UpdateHistoryForSymbolType(ByVal sCountry As String, ByVal nSymbolType As enuSymbolType, ByVal bData As Boolean, ByVal bOmniScans As Boolean, ByVal dFileDate As Double, ByVal dLastUpdated As Date)
        ' Both flags are reset first, so they describe only this call, even when there is no data
        ' to apply.
        mbSymbolsDBUpdated = False
        mbFieldsUpdated = False
        If Not bData Then Exit Sub

        ' Files whose last update is at or before this date were applied by an earlier call and
        ' are skipped.
        Dim dApplied As Date = Date.FromOADate(dFileDate)
        Dim nPriceType As enuPriceType = PriceTypeOf(nSymbolType)
        ' Case-insensitive keys merge "ibm" and "IBM" into one symbol; colExchange keeps the
        ' exchange of the last line read for it.
        Dim colBars As New Dictionary(Of String, List(Of TypeBar))(StringComparer.OrdinalIgnoreCase)
        Dim colExchange As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)

        ' Quote files are read before corrections, so within each symbol's list the correction
        ' bars follow the quote bars.
        For Each nFileType As enuFileType In New enuFileType() {enuFileType.enuQuote, enuFileType.enuCorrections}
            Dim aoFiles() As TypeFileInfo = Nothing
            Dim nFiles As Integer
            goDBUpdates.GetFileInfo(nFileType, sCountry, nSymbolType, Date.MinValue, False, aoFiles, nFiles)
            For i As Integer = 0 To nFiles - 1
                If aoFiles(i).dLastUpdated <= dApplied Then Continue For
                OnFileStatus(TL("Reading %1...", Path.GetFileName(aoFiles(i).sFileName)))
                For Each sLine As String In File.ReadAllLines(aoFiles(i).sFileName)
                    Dim sSymbol As String = "", sExchange As String = "", tBar As TypeBar
                    ' Lines that ParseDataLine rejects are dropped without notice; the file's own
                    ' date goes along with each line.
                    If ParseDataLine(sLine, aoFiles(i).dFileDate, nPriceType, sSymbol, sExchange, tBar) Then
                        If Not colBars.ContainsKey(sSymbol) Then colBars.Add(sSymbol, New List(Of TypeBar))
                        colBars(sSymbol).Add(tBar)
                        colExchange(sSymbol) = sExchange
                    End If
                Next
            Next
        Next

        Dim oDB As CClientDatabase = goDBCD.GetSymbolsDatabase(sCountry, nSymbolType)
        Dim nDone As Integer
        For Each oEntry As KeyValuePair(Of String, List(Of TypeBar)) In colBars
            ' Cancelling returns before LastApplied is saved, so the next call reads the same
            ' files again; histories already written keep their new bars.
            If ProcessIsCancelled() Then Exit Sub
            Dim tSymbol As New TypeSymbol(oEntry.Key, sCountry, colExchange(oEntry.Key), nSymbolType)
            Dim atBars() As TypeBar = oEntry.Value.ToArray()
            goDBUpdates.UpdateHistory(tSymbol, atBars, atBars.Length, False)
            UpdateCachedQuotes(tSymbol, atBars, atBars.Length)
            If oDB IsNot Nothing AndAlso AddSymbolToDatabase(oDB, tSymbol) Then mbSymbolsDBUpdated = True
            nDone += 1
            ' Per-symbol progress: 3 of 12 symbols shows 25.
            OnFileProgress(CInt(100 * nDone / colBars.Count))
        Next

        ' The time of applying, not the files' dates, is stored, so a file updated after this
        ' moment is picked up next time.
        If oDB IsNot Nothing Then oDB.Settings.SaveData(SECT_HISTORY, "LastApplied", Now)
        ' Stocks also refresh the shared last complete date once their histories have changed.
        If nSymbolType = enuSymbolType.enuSymbolTypeStock Then gdStocksLastCompleteDate = goDBCD.LastCompleteDate(sCountry, nSymbolType)
        Log("{0}: history of {1} symbols updated.", SymbolTypeToList(nSymbolType), colBars.Count)
    End Sub

    ''' <summary>Adds an active row for a symbol the symbols database lacks; True when it did.</summary>
    Private Shared Function AddSymbolToDatabase(ByVal oDB As CClientDatabase, ByVal tSymbol As TypeSymbol) As Boolean
        ' A database with no Symbols table, or one that already knows the symbol, is left alone
        ' and gives False.
        If Not oDB.TableExists("Symbols") Then Return False
        Dim tInfo As TypeHistoryInfo
        If oDB.GetSymbolInfo(tSymbol.sSymbol, tInfo) Then Return False
        ' The table is opened directly through DAO, and the database is closed in Finally even if
        ' adding the row throws.
        Dim oDAO As dao.Database = VCheck.modGlobals.goDBEngine.OpenDatabase(oDB.Path, False)
        Try
            Dim oRS As dao.Recordset = oDAO.OpenRecordset("Symbols", dao.RecordsetTypeEnum.dbOpenTable)
            oRS.AddNew()
            oRS.Fields("Symbol").Value = tSymbol.sSymbol
            oRS.Fields("Country").Value = tSymbol.sCountry
            oRS.Fields("Exchange").Value = tSymbol.sExchange
            oRS.Fields("Type").Value = CShort(tSymbol.nType)
            oRS.Fields("Status").Value = "A"
            oRS.Update()
            oRS.Close()
        Finally
            oDAO.Close()
        End Try
        Return True
    End Function

    ''' <summary>
    ''' The periodic maintenance of the given types: with compaction, the pending data files are
    ''' applied and all but the newest MAX_NUM_QUOTE_FILES quote files removed; with verification,
    ''' every history file is read and one that can't be is deleted and requested again.
    ''' </summary>
    Private Sub UpdateHistory(ByVal anSymbolTypes() As enuSymbolType, ByVal abCompact() As Boolean, ByVal abVerify() As Boolean, ByVal nNumSymbolTypes As Integer, ByVal bSilent As Boolean, ByVal bForce As Boolean, ByVal bData As Boolean)
        For n As Integer = 0 To nNumSymbolTypes - 1
            Dim nSymbolType As enuSymbolType = anSymbolTypes(n)
            ' Compaction first applies everything newer than LastApplied, so no quote file is
            ' removed before its bars reach the histories.
            If abCompact(n) Then
                UpdateHistoryForSymbolType("US", nSymbolType, True, False, LastApplied("US", nSymbolType).ToOADate(), Now)
                Dim aoFiles() As TypeFileInfo = Nothing
                Dim nFiles As Integer
                goDBUpdates.GetFileInfo(enuFileType.enuQuote, "US", nSymbolType, Date.MinValue, False, aoFiles, nFiles)
                ' Removes the first nFiles - MAX_NUM_QUOTE_FILES entries of the list: with 12
                ' files and a limit of 10, entries 0 and 1 go; with the limit or fewer, nothing
                ' does.
                For i As Integer = 0 To nFiles - MAX_NUM_QUOTE_FILES - 1
                    File.Delete(aoFiles(i).sFileName)
                Next
            End If
            If abVerify(n) Then
                ' Both the main store and the update store are checked, each under the History
                ' folder of the type.
                For Each oStore As CFileDatabase In New CFileDatabase() {goDBCD, goDBUpdates}
                    Dim sPath As String = Path.Combine(oStore.GetTypePath("US", nSymbolType), "History")
                    If Not Directory.Exists(sPath) Then Continue For
                    For Each sFile As String In Directory.GetFiles(sPath, "*" & HISTORY_EXTENSION)
                        Dim atBars() As TypeBar = Nothing, nBars As Integer
                        Try
                            ' Only whether the file can be read matters here; the bars are
                            ' discarded.
                            ReadHistoryFile(sFile, atBars, nBars)
                        Catch ex As Exception
                            goDBCD.HandleDecodingException("CBatchDownload.UpdateHistory", ex, "US", nSymbolType, sFile, enuFileType.enuHistory)
                        End Try
                    Next
                Next
            End If
            ' The cache is refreshed for every type in the list, whether it was compacted,
            ' verified or neither.
            RefreshCache(nSymbolType, False)
        Next
    End Sub

#End Region

#Region "Install"

    ''' <summary>
    ''' Offers to install a type's history: futures through the futures setup, the other types
    ''' through frmDownloadInstallData and the OmniData install package, whose addresses the web
    ''' service gives (Database\VTWeb.INI [OmniData]). The user's "don't ask again" is kept in
    ''' gsDalrizaINI [OmniData].
    ''' </summary>
    Private Sub CheckInstallSymbolType(ByVal sCountry As String, ByVal nSymbolType As enuSymbolType, ByVal bUsingOmniDataFeed As Boolean, ByVal bOutdated As Boolean)
        ' Futures never reach the OmniData package path below.
        If nSymbolType = enuSymbolType.enuSymbolTypeFuture Then
            If CIni.LoadStringBooleanFromIni(gsDalrizaINI, "OmniData", "DontAskToInstallFutures", False) Then Exit Sub
            If Not (goSecurity.AuthorizedFuturesModule OrElse goSecurity.AuthorizedFuturesFullModule OrElse goSecurity.AuthorizedFuturesHistoryModule) Then Exit Sub
            ' Any answer but Yes stores DontAskToInstallFutures, so after one refusal the question
            ' is not asked again.
            If modGeneral.NSMsgBox(TL("Do you want to download and install the futures history now?"), MsgBoxStyle.Question Or MsgBoxStyle.YesNo, TL("Futures History")) <> MsgBoxResult.Yes Then
                CIni.SaveStringBooleanToIni(gsDalrizaINI, "OmniData", "DontAskToInstallFutures", True)
                Exit Sub
            End If
            Dim oSetup As New clsFuturesSetup
            oSetup.Setup().Install(modFiles.FullFuturesUpdateSource(True))
            Exit Sub
        End If

        ' Options and optionable types share one don't-ask key; all other types share another.
        Dim bOptions As Boolean = (nSymbolType = enuSymbolType.enuOptions OrElse nSymbolType = enuSymbolType.enuSymbolTypeOptionableV2)
        Dim sDontAskKey As String = If(bOptions, "DontAskToInstallOptionsV2", "DontAskToInstall")
        If CIni.LoadStringBooleanFromIni(gsDalrizaINI, "OmniData", sDontAskKey, False) Then Exit Sub

        ' The web INI is refreshed first, so the addresses and sizes come from its latest copy.
        If goOTProcessCallback IsNot Nothing Then goOTProcessCallback.DownloadWEBIniFile(False)
        ' The five addresses, in the order the form takes their sizes: full stocks, small stocks,
        ' full funds, full stocks with funds, full options. Each size is -1 when its address is
        ' empty.
        Dim asURLs() As String = {GetInstallURL(True, True, False, False), GetInstallURL(False, True, False, False), GetInstallURL(True, False, True, False), GetInstallURL(True, True, True, False), GetInstallURL(True, False, False, True)}
        If asURLs.All(Function(s) s.Length = 0) Then Log("The OmniData install offer has no download address (Database\VTWeb.INI [OmniData]): the sizes are not known.")
        Using oForm As New frmDownloadInstallData
            oForm.Initialize(bUsingOmniDataFeed, bOutdated, GetFileSize(asURLs(0)), GetFileSize(asURLs(1)), GetFileSize(asURLs(2)), GetFileSize(asURLs(3)), GetFileSize(asURLs(4)))
            Dim nResult As DialogResult = oForm.ShowDialog()
            ' The don't-ask choice is stored even when the dialog is cancelled.
            If oForm.chkDontAskAgain.Checked Then CIni.SaveStringBooleanToIni(gsDalrizaINI, "OmniData", sDontAskKey, True)
            If nResult <> DialogResult.OK OrElse oForm.optNo.Checked Then Exit Sub

            Dim bFull As Boolean = oForm.optYesFull.Checked
            Dim bStocks As Boolean = If(bFull, oForm.chkStocksIndexesFull.Checked, oForm.chkStocksIndexesSmall.Checked)
            ' Funds are only included in a full install, so a small install never contains them.
            Dim bFunds As Boolean = bFull AndAlso oForm.chkMutualFundsFull.Checked
            Dim bOptionable As Boolean = If(bFull, oForm.chkOptionsFull.Checked, oForm.chkOptionsSmall.Checked)
            InstallHistory(sCountry, nSymbolType, bOutdated, bFull, bStocks, bFunds, bOptionable)
        End Using
    End Sub

#End Region

#Region "Single symbols and options"

    ''' <summary>
    ''' Downloads a symbol's history since its last bar (all of it when the service says to
    ''' reload) into the update store. True when bars came.
    ''' </summary>
    Private Function DownloadSymbolInternal(ByVal tSymbol As TypeSymbol) As Boolean
        Dim oConn As New CGatewayConn
        Dim oDistribConn As New CDistributionConn
        Dim oLoadResult As CGatewayConn.CLoginResult = Nothing
        Dim oHist As CDistributionConn.CHistoryResult = Nothing
        Dim atBars() As TypeBar = Nothing, nBars As Integer
        Dim dStart As Date = gdNULL_DATE

        ' The latest stored bar sets the start: a last bar on day D requests from D+1. With no
        ' stored history, the start stays gdNULL_DATE.
        If LoadHistory(tSymbol, Date.MaxValue, 1, atBars, nBars) Then dStart = atBars(nBars - 1).dDate.AddDays(1)
        Try
            ConnectService(modCommDataFeed.enuDataMode.enuEODSymbol, 60, oConn, oDistribConn, oLoadResult)
            If Not oDistribConn.GetHistory(tSymbol.sSymbol, tSymbol.sCountry, tSymbol.sExchange, tSymbol.nType, dStart, Date.Today, oHist) Then Return False
        Finally
            ' Both connections are closed in Finally, including on the early False return.
            oDistribConn.Disconnect(True)
            oConn.Disconnect()
        End Try

        Dim atNew(oHist.nNumRecs - 1) As TypeBar
        For i As Integer = 0 To oHist.nNumRecs - 1
            atNew(i).dDate = oHist.adDate(i)
            atNew(i).tQuote.SetQuote(oHist.afOpen(i), oHist.afHigh(i), oHist.afLow(i), oHist.afClose(i), oHist.afVolume(i))
        Next
        ' A reload replaces the whole history and drops the cached data; otherwise the new bars
        ' are merged and the cache is updated.
        If oHist.bReload Then
            SaveNewHistory(tSymbol, atNew, atNew.Length, True)
            DeleteCachedData(tSymbol)
        Else
            goDBUpdates.UpdateHistory(tSymbol, atNew, atNew.Length, False)
            UpdateCachedQuotes(tSymbol, atNew, atNew.Length)
        End If
        Return True
    End Function

    ''' <summary>The option chain of an underlying as the service has it on dMarketDate.</summary>
    Friend Function DownloadOptionChain(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal dMarketDate As Date, ByVal dLastUpdated As Date) As IList(Of IOptionContract)
        Dim oConn As New CGatewayConn
        Dim oDistribConn As New CDistributionConn
        Dim oLoadResult As CGatewayConn.CLoginResult = Nothing
        Dim oChain As CDistributionConn.COptionChainResult = Nothing
        Try
            ConnectService(modCommDataFeed.enuDataMode.enuOptions, 60, oConn, oDistribConn, oLoadResult)
            ' Begin followed straight by End makes the request synchronous on this thread.
            oDistribConn.EndGetOptionChain(oDistribConn.BeginGetOptionChain(sSymbol, sCountry, sExchange, nSymbolType, dMarketDate, dLastUpdated, Nothing, Nothing), oChain)
        Catch ex As Exception
            Log("{0}: option chain not downloaded: {1}", sSymbol, ex.Message)
            ' Nothing, not an empty list, signals a failed download.
            Return Nothing
        Finally
            oDistribConn.Disconnect(True)
            oConn.Disconnect()
        End Try

        Dim colChain As New List(Of IOptionContract)
        For i As Integer = 0 To oChain.nNumOptions - 1
            Dim bCall As Boolean, sUnderlying As String = "", dExpiration As Date, fStrike As Single
            ' Symbols that ParseOptionSymbol can't read are left out of the chain.
            If Not ParseOptionSymbol(oChain.asSymbols(i), bCall, sUnderlying, dExpiration, fStrike) Then Continue For
            Dim oContract As New COptionContract
            With oContract.Contract
                .Symbol = oChain.asSymbols(i)
                ' The underlying is the requested symbol, not the one parsed from the option
                ' symbol.
                .UnderlyingSymbol = sSymbol
                .Call = bCall
                .StrikePrice = fStrike
                .ExpirationDate = dExpiration
                .IsFromRealChain = True
            End With
            oContract.SetData(oChain.anUnits(i), oChain.afBid(i), oChain.afAsk(i), oChain.afOpen(i), oChain.afHigh(i), oChain.afLow(i), _
                oChain.afLast(i), oChain.afPrevClose(i), oChain.afVolume(i), oChain.afPrevVolume(i), oChain.afOpenInt(i), _
                oChain.afIV(i), oChain.afDelta(i), oChain.afGamma(i), oChain.afTheta(i), oChain.afVega(i), oChain.adPriceDate(i))
            colChain.Add(oContract)
        Next
        Return colChain
    End Function

    ''' <summary>An underlying's modeled option history (rate and volatilities) from dStart to dEnd.</summary>
    Friend Function DownloadOptionableHistory(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal dStart As Date, ByVal dEnd As Date, ByRef nNewBars As Integer, ByRef aoNewData() As TypeOptionableHistoryRecord) As Boolean
        Dim oConn As New CGatewayConn
        Dim oDistribConn As New CDistributionConn
        Dim oLoadResult As CGatewayConn.CLoginResult = Nothing
        Dim oHist As CDistributionConn.COptionableHistoryResult = Nothing
        Try
            ConnectService(modCommDataFeed.enuDataMode.enuOptions, 60, oConn, oDistribConn, oLoadResult)
            If Not oDistribConn.GetOptionableHistory(sSymbol, sCountry, sExchange, nSymbolType, dStart, dEnd, oHist) Then Return False
        Catch ex As Exception
            Log("{0}: optionable history not downloaded: {1}", sSymbol, ex.Message)
            Return False
        Finally
            oDistribConn.Disconnect(True)
            oConn.Disconnect()
        End Try
        ' The ByRef outputs are set only when the service returned history; an empty result still
        ' sets them but returns False.
        nNewBars = oHist.nNumRecs
        aoNewData = oHist.atHistory
        Return nNewBars > 0
    End Function

#End Region

End Class
