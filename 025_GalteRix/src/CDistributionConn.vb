' Keeps one TCP session to the Distribution server: it resolves the endpoint, logs in, and then
' runs request/response exchanges for quotes, price history, optionable history, option chains and
' quote-file downloads. Each exchange builds a CBinaryData command, queues and flushes it on the
' shared moConnection, and waits in GetInput for the next reply; a reply of type 1 is read as an
' error code plus message. GetHistory, GetOptionableHistory, GetQuote and the history, quote and
' option-chain workers take moDataSemaphore, so only one of those exchanges is on the wire at a
' time. Each Begin* method starts a CThread whose worker fills a CNSAsyncResult subclass, invokes
' its callback and signals completion; the matching End* waits, hands over any stored error and
' returns the result. mbConnected and moConnection are guarded by SyncLock on moConnectSemaphore.
Imports System.IO
Imports System.Threading
Imports VTBase80
Imports VTUtility80

'Class to coordinate the connection to Distribution server via the .NET framework
Public Class CDistributionConn

	''' <summary>
	''' Declared WithEvents so that FileReceiveProgress from the live connection reaches
	''' moConnection_FileReceiveProgress. Connect replaces it, and Disconnect sets it to Nothing.
	''' </summary>
	Private WithEvents moConnection As CConnection
	''' <summary>
	''' Becomes True only after Login reads a reply with no error. Disconnect, Logout and a failed
	''' CheckConnection clear it. Writes happen under SyncLock moConnectSemaphore.
	''' </summary>
	Private mbConnected As Boolean
	Private msHost As String = ""
	Private mnPort As Integer
	''' <summary>
	''' Serves as the wait limit for moDataSemaphore and for every GetInput reply, except downloads,
	''' which use their own timeout.
	''' </summary>
	Private mnTimeout As TimeSpan
	''' <summary>
	''' Copies the timeout from BeginDownloadQuoteFiles, because DownloadQuoteFilesThread takes no
	''' parameters and reads it from here.
	''' </summary>
	Private mnDownloadTimeout As TimeSpan
	Private mnEODMode As modCommDataFeed.enuDataMode
	Private msUser As String
	''' <summary>
	''' Sent in the login command. When the DistrSrv INI setting is used, Connect replaces it with a
	''' fixed value.
	''' </summary>
	Private mnSrvCookie As Integer
	''' <summary>
	''' Returned by the server on a successful login and echoed back in the logout command.
	''' </summary>
	Private mnClientCookie As Integer
	''' <summary>
	''' Each async operation kind has one thread field. Every Begin* call stops the previous thread
	''' of its kind first, so at most one request of each kind is pending at a time.
	''' </summary>
	Private moConnectThread As CThread
	Private moHistThread As CThread
	Private moOptionableHistThread As CThread
	Private moQuoteThread As CThread
	Private moOptionChainThread As CThread
	Private moSyncLock As New CNSLock("", "Distribution Synchronization", 30000)
	Private moDownloadThread As CThread
	''' <summary>
	''' Shared with DownloadQuoteFilesThread, which has no state argument. EndDownloadQuoteFiles and
	''' AbortDownloadQuoteFiles set it to Nothing.
	''' </summary>
	Private moDownloadResult As CDownloadQuoteFilesResult
	''' <summary>
	''' Download progress: mlTotalBytes is the total announced by the server, mlTotalBytesReceived
	''' sums the completed files, and mlNumBytesReceived holds the current file's count as reported
	''' by the progress event.
	''' </summary>
	Private mlTotalBytes As Long
	Private mlTotalBytesReceived As Long
	Private mlNumBytesReceived As Long
	Private mdLastUpdate As DateTime
	''' <summary>
	''' moConnectSemaphore is used only as a SyncLock monitor object and never through WaitOne.
	''' moDataSemaphore has a count of 1, so a second data request blocks until the first releases
	''' it.
	''' </summary>
	Private moConnectSemaphore As New System.Threading.Semaphore(1, 1)
	Private moDataSemaphore As New System.Threading.Semaphore(1, 1)

	''' <summary>
	''' lTotalBytes is the size of the whole download, and lNumBytesTransfered is the running count
	''' across all files so far, not the count for the current file alone.
	''' </summary>
	Public Event TransferProgress(ByVal oSender As Object, ByVal lTotalBytes As Long, ByVal lNumBytesTransfered As Long)

	Public ReadOnly Property Host() As String
		Get
			Return msHost
		End Get
	End Property

	Public ReadOnly Property Connected() As Boolean
		Get
			Return mbConnected
		End Get
	End Property

	''' <summary>
	''' Closes any existing session, picks the endpoint, opens the socket and logs in. It returns
	''' True on success and throws on any failure; it never returns False.
	''' </summary>
	Public Function Connect(ByVal sHost As String, ByVal nPort As Integer, ByVal nEODMode As modCommDataFeed.enuDataMode, ByVal sUser As String, ByVal nTimeout As TimeSpan, ByVal nSrvCookie As Integer, ByVal bAbort As Boolean) As Boolean

		Dim oBinIPAddr As System.Net.IPAddress
		Dim oEndPnt As Net.IPEndPoint
		Dim sSrv As String

		Disconnect(bAbort)

		sSrv = LoadStringFromIni(gsOmniDataINI, "OmniData", "DistrSrv", "")

		If sSrv.Length <> 0 Then
			msHost = sSrv.Substring(0, sSrv.IndexOf(":"))
			mnPort = Integer.Parse(sSrv.Substring(sSrv.IndexOf(":") + 1))
			mnSrvCookie = 987654321
		Else
			msHost = sHost
			mnPort = nPort
			mnSrvCookie = nSrvCookie
		End If

		' The timeout, user and mode always come from the arguments, even when the INI override
		' supplies the endpoint.
		mnTimeout = nTimeout
		msUser = sUser
		mnEODMode = nEODMode

		' A host that starts with a digit is first parsed as a literal IP address. A name such as
		' "1st-server" fails to parse and falls back to DNS. DNS lookups always take the first
		' address returned. An empty host throws at Chars(0).
		If Char.IsDigit(msHost.Chars(0)) = True Then
			Try
				oBinIPAddr = Net.IPAddress.Parse(msHost)
			Catch ex As Exception
				oBinIPAddr = Net.Dns.GetHostEntry(msHost).AddressList(0)
			End Try
		Else
			oBinIPAddr = Net.Dns.GetHostEntry(msHost).AddressList(0)
		End If

		oEndPnt = New Net.IPEndPoint(oBinIPAddr, mnPort)

		moConnection = New CConnection("", oEndPnt)

		' The connection is configured before Connect. The units of ConnectTimeout are defined by
		' CConnection.
		moConnection.KeepAlive = True
		moConnection.ConnectTimeout = 60

		moConnection.Connect()

		' If login fails, the socket is closed and the field cleared before the exception is
		' rethrown. A failed Connect therefore leaves moConnection Nothing and mbConnected False.
		Try
			Login()
		Catch
			moConnection.Disconnect()
			moConnection = Nothing
			Throw
		End Try

		Return True

	End Function

	''' <summary>
	''' When not logged in, it only closes any open socket. When logged in, bAbort = True first
	''' tries AbortConnect; only if no connect thread was pending is a logout queued, followed by a
	''' 250 ms pause so it can go out before the socket closes. With bAbort = False no logout is
	''' sent.
	''' </summary>
	Public Sub Disconnect(ByVal bAbort As Boolean)

		SyncLock (moConnectSemaphore)
			If mbConnected = False Then
				If Not moConnection Is Nothing Then
					moConnection.Disconnect()
					moConnection = Nothing
				End If
				Exit Sub
			End If
		End SyncLock

		' AndAlso ensures AbortConnect runs only when bAbort is True.
		If bAbort = True AndAlso Not AbortConnect() Then
			'Logout asynchronously:
			Logout()
			System.Threading.Thread.Sleep(250)
		End If

		' Uses a second lock section because Logout and the sleep must run outside the lock, since
		' Logout takes the same monitor.
		SyncLock (moConnectSemaphore)
			moConnection.Disconnect()
			moConnection = Nothing
			mbConnected = False
		End SyncLock

	End Sub

	''' <summary>
	''' Stores the arguments in fields, because ConnectThread reads them back from there when it
	''' calls Connect. The timeout is fixed at 30 seconds, and any connect attempt still pending is
	''' stopped first.
	''' </summary>
	Public Function BeginConnect(ByVal sHost As String, ByVal nPort As Integer, ByVal nEODMode As modCommDataFeed.enuDataMode, ByVal sUser As String, ByVal nSrvCookie As Integer, ByVal oCallback As AsyncCallback, ByVal oState As Object) As IAsyncResult

		Dim oResult As CConnectResult

		msHost = sHost
		mnPort = nPort
		mnEODMode = nEODMode
		msUser = sUser
		mnSrvCookie = nSrvCookie
		mnTimeout = TimeSpan.FromSeconds(30)

		AbortConnect()

		moConnectThread = New CThread("", "Connect Distribution", AddressOf ConnectThread, True)

		oResult = New CConnectResult(oState, oCallback)

		' Passes the result object to the worker as its state, so ConnectThread can record errors
		' on it and signal it.
		CThreadPool.AddThread(moConnectThread, oResult)

		Return oResult

	End Function

	''' <summary>
	''' When called from the worker thread itself, for example inside the callback, it skips the
	''' wait. The worker signals completion only after the callback returns, so waiting there would
	''' block forever.
	''' </summary>
	Public Sub EndConnect(ByVal oResult As IAsyncResult)

		If Not moConnectThread Is Nothing Then

			If Not moConnectThread.Thread Is Thread.CurrentThread Then

				If Not oResult.IsCompleted Then oResult.AsyncWaitHandle.WaitOne()
				moConnectThread.StopThread()

			End If

		End If

		If Not moConnectThread Is Nothing Then
			CThreadPool.RemoveThread(moConnectThread)
			moConnectThread = Nothing
		End If

		' Hands back to CheckForError any exception ConnectThread stored, after the thread has
		' been removed from the pool.
		CType(oResult, CNSAsyncResult).CheckForError()

	End Sub

	''' <summary>
	''' Returns True only when a pending connect thread existed and was stopped. Otherwise the
	''' function ends without a Return, so it yields the default False; Disconnect relies on that to
	''' decide whether to send a logout.
	''' </summary>
	Public Function AbortConnect() As Boolean

		If Not moConnectThread Is Nothing Then
			moConnectThread.StopThread()
			moConnectThread = Nothing
			Return True
		End If

	End Function

	''' <summary>
	''' Runs synchronously on the caller's thread. It throws an ApplicationException if
	''' moDataSemaphore is not free within mnTimeout, and it returns False when the server has no
	''' data. The semaphore is released in Finally, even if the exchange throws.
	''' </summary>
	Public Function GetHistory(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nType As enuSymbolType, ByVal dStartDate As DateTime, ByVal dEndDate As DateTime, ByRef oHistResult As CHistoryResult) As Boolean

		If moDataSemaphore.WaitOne(mnTimeout, True) = False Then
			Throw New ApplicationException("Failed to update the history: Timeout.")
		End If
		oHistResult = New CHistoryResult(Nothing, Nothing, sSymbol, sCountry, sExchange, nType, dStartDate, dEndDate)
		Try
			Return GetHistoryInternal(oHistResult)
		Finally
			moDataSemaphore.Release()
		End Try

	End Function

	''' <summary>
	''' Any history request still running is stopped before the new one starts. The result object
	''' carries the request to HistoryThread and later holds the reply.
	''' </summary>
	Public Function BeginGetHistory(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nType As enuSymbolType, ByVal dStartDate As DateTime, ByVal dEndDate As DateTime, ByVal oCallback As AsyncCallback, ByVal oState As Object) As IAsyncResult

		Dim oResult As CHistoryResult

		AbortGetHistory()

		oResult = New CHistoryResult(oState, oCallback, sSymbol, sCountry, sExchange, nType, dStartDate, dEndDate)

		moHistThread = New CThread("", "Get History", AddressOf HistoryThread, True)
		CThreadPool.AddThread(moHistThread, oResult)

		Return oResult

	End Function

	''' <summary>
	''' Waits unless called from the worker thread itself, then surfaces any stored error before
	''' returning the filled result and removing the thread from the pool.
	''' </summary>
	Public Sub EndGetHistory(ByVal oResult As IAsyncResult, ByRef oHistResult As CHistoryResult)

		If Not moHistThread Is Nothing Then

			If Not moHistThread.Thread Is Thread.CurrentThread Then

				If Not oResult.IsCompleted Then oResult.AsyncWaitHandle.WaitOne()
				moHistThread.StopThread()

			End If

		End If

		CType(oResult, CNSAsyncResult).CheckForError()
		oHistResult = CType(oResult, CHistoryResult)

		If Not moHistThread Is Nothing Then
			CThreadPool.RemoveThread(moHistThread)
			moHistThread = Nothing
		End If

	End Sub

	''' <summary>
	''' Stops the running history thread, if any, and forgets it. The result object of that request
	''' is not signalled here.
	''' </summary>
	Public Sub AbortGetHistory()

		If Not moHistThread Is Nothing Then
			moHistThread.StopThread()
			moHistThread = Nothing
		End If

	End Sub

	''' <summary>
	''' The result is created before the semaphore wait, so the ByRef argument is non-Nothing even
	''' when the timeout throws.
	''' </summary>
	Public Function GetOptionableHistory(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nType As enuSymbolType, ByVal dStartDate As DateTime, ByVal dEndDate As DateTime, ByRef oHistory As COptionableHistoryResult) As Boolean

		oHistory = New COptionableHistoryResult(Nothing, Nothing)

		If moDataSemaphore.WaitOne(mnTimeout, True) = False Then
			Throw New ApplicationException("Failed to update the history: Timeout.")
		End If
		Try
			Return GetOptionableHistoryInternal(sSymbol, sCountry, sExchange, nType, dStartDate, dEndDate, oHistory)
		Finally
			moDataSemaphore.Release()
		End Try

	End Function

	''' <summary>
	''' The parameters travel as an object array whose layout is a contract with
	''' OptionableHistoryThread: indexes 0 to 5 hold the request fields and index 6 holds the result
	''' object.
	''' </summary>
	Public Function BeginGetOptionableHistory(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nType As enuSymbolType, ByVal dStartDate As DateTime, ByVal dEndDate As DateTime, ByVal oCallback As AsyncCallback, ByVal oState As Object) As IAsyncResult

		Dim oResult As New COptionableHistoryResult(oState, oCallback)
		Dim oParams As Object() = New Object() {sSymbol, sCountry, sExchange, nType, dStartDate, dEndDate, oResult}

		AbortGetOptionableHistory()

		moOptionableHistThread = New CThread("", "Get OptionableHistory", AddressOf OptionableHistoryThread, True)
		CThreadPool.AddThread(moOptionableHistThread, oParams)

		Return oResult

	End Function

	Public Sub EndGetOptionableHistory(ByVal oResult As IAsyncResult, ByRef oHistResult As COptionableHistoryResult)

		If Not moOptionableHistThread Is Nothing Then

			If Not moOptionableHistThread.Thread Is Thread.CurrentThread Then

				If Not oResult.IsCompleted Then oResult.AsyncWaitHandle.WaitOne()
				moOptionableHistThread.StopThread()

			End If

		End If

		CType(oResult, CNSAsyncResult).CheckForError()
		oHistResult = CType(oResult, COptionableHistoryResult)

		If Not moOptionableHistThread Is Nothing Then
			CThreadPool.RemoveThread(moOptionableHistThread)
			moOptionableHistThread = Nothing
		End If

	End Sub

	Public Sub AbortGetOptionableHistory()

		If Not moOptionableHistThread Is Nothing Then
			moOptionableHistThread.StopThread()
			moOptionableHistThread = Nothing
		End If

	End Sub

	''' <summary>
	''' Returns True when at least one symbol got a quote. Each array must have at least nNumSymbols
	''' entries, because GetMultiQuotes indexes them up to nNumSymbols - 1.
	''' </summary>
	Public Function GetQuote(ByVal asSymbol() As String, ByVal asCountry() As String, ByVal asExchange() As String, ByVal anType() As enuSymbolType, ByVal nNumSymbols As Integer, ByVal dQuoteDate As Date, ByRef oQuote As CMultiQuoteResult) As Boolean

		oQuote = New CMultiQuoteResult(Nothing, _
			Nothing, _
			dQuoteDate, _
			nNumSymbols, _
			asSymbol, _
			asCountry, _
			asExchange, _
			anType _
			)

		If moDataSemaphore.WaitOne(mnTimeout, True) = False Then
			Throw New ApplicationException("Failed to update the history: Timeout.")
		End If
		Try
			Return GetQuotesInternal(oQuote)
		Finally
			moDataSemaphore.Release()
		End Try

	End Function

	''' <summary>
	''' The result object carries the symbol arrays to QuoteThread. Any quote request still running
	''' is stopped first.
	''' </summary>
	Public Function BeginGetQuote(ByVal asSymbol() As String, ByVal asCountry() As String, ByVal asExchange() As String, ByVal anType() As enuSymbolType, ByVal nNumSymbols As Integer, ByVal dQuoteDate As Date, ByVal oCallback As AsyncCallback, ByVal oState As Object) As IAsyncResult

		Dim oResult As CMultiQuoteResult

		AbortGetQuote()

		oResult = New CMultiQuoteResult(oState, oCallback, dQuoteDate, nNumSymbols, asSymbol, asCountry, asExchange, anType)

		moQuoteThread = New CThread("", "Get Quote", AddressOf QuoteThread, True)
		CThreadPool.AddThread(moQuoteThread, oResult)

		Return oResult

	End Function

	''' <summary>
	''' Follows the same wait, error check and cleanup order as EndGetHistory, returning the
	''' CMultiQuoteResult that was filled.
	''' </summary>
	Public Sub EndGetQuote(ByVal oResult As IAsyncResult, ByRef oQuoteResult As CMultiQuoteResult)

		If Not moQuoteThread Is Nothing Then

			If Not moQuoteThread.Thread Is Thread.CurrentThread Then

				If Not oResult.IsCompleted Then oResult.AsyncWaitHandle.WaitOne()
				moQuoteThread.StopThread()

			End If

		End If

		CType(oResult, CNSAsyncResult).CheckForError()
		oQuoteResult = CType(oResult, CMultiQuoteResult)

		If Not moQuoteThread Is Nothing Then
			CThreadPool.RemoveThread(moQuoteThread)
			moQuoteThread = Nothing
		End If

	End Sub

	Public Sub AbortGetQuote()

		If Not moQuoteThread Is Nothing Then
			moQuoteThread.StopThread()
			moQuoteThread = Nothing
		End If

	End Sub


	''' <summary>
	''' Has no synchronous counterpart. It uses the same seven-slot parameter array layout as
	''' BeginGetOptionableHistory, with the result at index 6.
	''' </summary>
	Public Function BeginGetOptionChain(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nType As enuSymbolType, _
			ByVal dMarketDate As DateTime, ByVal dLastUpdated As DateTime, ByVal oCallback As AsyncCallback, ByVal oState As Object) As IAsyncResult

		Dim oResult As New COptionChainResult(oState, oCallback)
		Dim oParams As Object() = New Object() {sSymbol, sCountry, sExchange, nType, dMarketDate, dLastUpdated, oResult}

		AbortGetOptionChain()

		moOptionChainThread = New CThread("", "Get OptionChain", AddressOf OptionChainThread, True)
		CThreadPool.AddThread(moOptionChainThread, oParams)

		Return oResult

	End Function

	''' <summary>
	''' Waits for OptionChainThread unless called on that thread, surfaces any stored error, returns
	''' the result and removes the thread.
	''' </summary>
	Public Sub EndGetOptionChain(ByVal oResult As IAsyncResult, ByRef oOptionChainResult As COptionChainResult)

		If Not moOptionChainThread Is Nothing Then

			If Not moOptionChainThread.Thread Is Thread.CurrentThread Then

				If Not oResult.IsCompleted Then oResult.AsyncWaitHandle.WaitOne()
				moOptionChainThread.StopThread()

			End If

		End If

		CType(oResult, CNSAsyncResult).CheckForError()
		oOptionChainResult = CType(oResult, COptionChainResult)

		If Not moOptionChainThread Is Nothing Then
			CThreadPool.RemoveThread(moOptionChainThread)
			moOptionChainThread = Nothing
		End If

	End Sub

	Public Sub AbortGetOptionChain()

		If Not moOptionChainThread Is Nothing Then
			moOptionChainThread.StopThread()
			moOptionChainThread = Nothing
		End If

	End Sub


	''' <summary>
	''' A synchronous download on the caller's thread, with the country fixed to "US". It does not
	''' take moDataSemaphore, and GetInput receives whatever moDownloadThread currently holds,
	''' possibly Nothing.
	''' </summary>
	Public Sub DownloadQuoteFiles(ByVal nSymbolType As enuSymbolType, ByVal bData As Boolean, ByVal dLastCompleteDate As DateTime, ByVal dLastUpdatedDate As DateTime, ByVal dFundamentalsDate As DateTime, ByVal dFundamentalsLastUpdated As DateTime, ByVal colSubscriptions As CSubscriptionCollection, ByVal nNumFilesRequest As Integer, ByVal adDateRecorded() As DateTime, ByVal asFileNamesRequest() As String, ByVal anFileTypesRequest() As enuFileType, ByVal asReasonsRequest() As String, ByVal sPath As String, ByVal sDBVersion As String, ByVal sOSVersion As String, ByVal dDataCDDate As DateTime, ByVal bOmniDataCDInstalled As Boolean, ByVal bOmniDataFeedSelected As Boolean, ByVal nTimeout As TimeSpan, ByRef oResult As CDownloadQuoteFilesResult)

		oResult = New CDownloadQuoteFilesResult(Nothing, _
			Nothing, _
			"US", _
			nSymbolType, _
			bData, _
			dLastCompleteDate, _
			dLastUpdatedDate, _
			dFundamentalsDate, _
			dFundamentalsLastUpdated, _
			colSubscriptions, _
			nNumFilesRequest, _
			adDateRecorded, _
			asFileNamesRequest, _
			anFileTypesRequest, _
			asReasonsRequest, _
			sPath, _
			sDBVersion, _
			sOSVersion, _
			dDataCDDate, _
			bOmniDataCDInstalled, _
			bOmniDataFeedSelected _
			)

		DownloadQuoteFilesInternal(nTimeout, oResult)

	End Sub

	''' <summary>
	''' Stops any earlier download, then stores the timeout and result in fields because the worker
	''' is started without a state argument.
	''' </summary>
	Public Function BeginDownloadQuoteFiles(ByVal sCountry As String, ByVal nSymbolType As enuSymbolType, ByVal bData As Boolean, ByVal dLastCompleteDate As DateTime, ByVal dLastUpdatedDate As DateTime, ByVal dFundamentalsDate As DateTime, ByVal dFundamentalsLastUpdated As DateTime, ByVal colSubscriptions As CSubscriptionCollection, ByVal nNumFilesRequest As Integer, ByVal adDateRecorded() As DateTime, ByVal asFileNamesRequest() As String, ByVal anFileTypesRequest() As enuFileType, ByVal asReasonsRequest() As String, ByVal sPath As String, ByVal sDBVersion As String, ByVal sOSVersion As String, ByVal dDataCDDate As DateTime, ByVal bOmniDataCDInstalled As Boolean, ByVal bOmniDataFeedSelected As Boolean, ByVal nTimeout As TimeSpan, ByVal oCallback As AsyncCallback, ByVal oState As Object) As IAsyncResult

		AbortDownloadQuoteFiles()

		mnDownloadTimeout = nTimeout
		moDownloadResult = New CDownloadQuoteFilesResult(oState, _
			oCallback, _
			sCountry, _
			nSymbolType, _
			bData, _
			dLastCompleteDate, _
			dLastUpdatedDate, _
			dFundamentalsDate, _
			dFundamentalsLastUpdated, _
			colSubscriptions, _
			nNumFilesRequest, _
			adDateRecorded, _
			asFileNamesRequest, _
			anFileTypesRequest, _
			asReasonsRequest, _
			sPath, _
			sDBVersion, _
			sOSVersion, _
			dDataCDDate, _
			bOmniDataCDInstalled, _
			bOmniDataFeedSelected _
			)

		moDownloadThread = New CThread("", "Download Quote Files", AddressOf DownloadQuoteFilesThread, False)
		CThreadPool.AddThread(moDownloadThread)

		Return moDownloadResult

	End Function

	''' <summary>
	''' Instead of blocking, it polls the wait handle every 10 ms and calls DoEvents between polls,
	''' so the message loop keeps running while TransferProgress events arrive. The loop has no time
	''' limit and ends only when the result is signalled.
	''' </summary>
	Public Sub EndDownloadQuoteFiles(ByVal oResult As IAsyncResult, ByRef oDownloadResult As CDownloadQuoteFilesResult)

		Dim bDone As Boolean

		If Not moDownloadThread Is Nothing Then

			If Not moDownloadThread.Thread Is Thread.CurrentThread Then

				Do While bDone = False

					bDone = oResult.AsyncWaitHandle.WaitOne(10, False)
					System.Windows.Forms.Application.DoEvents()

				Loop

			End If

		End If

		CType(oResult, CNSAsyncResult).CheckForError()
		oDownloadResult = CType(oResult, CDownloadQuoteFilesResult)

		If Not moDownloadThread Is Nothing Then
			CThreadPool.RemoveThread(moDownloadThread)
			moDownloadThread = Nothing
		End If

		' Clears the shared result so a later Begin call starts from a fresh object.
		moDownloadResult = Nothing

	End Sub

	''' <summary>
	''' Stops the download thread and drops the shared result object.
	''' </summary>
	Public Sub AbortDownloadQuoteFiles()

		If Not moDownloadThread Is Nothing Then
			moDownloadThread.StopThread()
			moDownloadThread = Nothing
		End If

		moDownloadResult = Nothing

	End Sub


	''' <summary>
	''' Checks the flags under the lock, then sends a dead-connection probe stamped with the current
	''' time and peeks up to 10 seconds for a reply. Any exception while talking to the server marks
	''' the session disconnected and is rethrown wrapped.
	''' </summary>
	Public Sub CheckConnection(ByVal nTimeout As Integer)

		Const SENT_POTENTIAL_DEAD_CONN_COMMAND_ID As Byte = 9

		Dim nCurrentTimeout As TimeSpan = TimeSpan.FromSeconds(nTimeout)
		Dim oOutput As CBinaryData
		Dim oInput As CBinaryData
		Dim oEx As Exception

		SyncLock (moConnectSemaphore)
			If mbConnected = False Then
				Throw GetException(New CNSException(enuNSError.enuNotConnected, "Distribution server not connected."))
			End If
			' The socket can drop without this class noticing; this step syncs mbConnected with
			' the socket's state before reporting the loss.
			If moConnection.Connected = False Then
				mbConnected = False
				Throw GetException(New CNSException(enuNSError.enuInternetError, "Connection to distribution server lost."))
			End If
		End SyncLock

		oOutput = New CBinaryData

		With oOutput
			.Type = modCommDataFeed.enuDataCommand.enuSendPotentialDeadConnection
			.SetDate(1, Now)
		End With

		Try
			moConnection.QueueOutput(oOutput)
			moConnection.PeekInput(TimeSpan.FromSeconds(10), oInput)

			' Only a reply of type 9 is consumed. Anything else, or no reply, is left in the input
			' buffer, and the check still counts as successful and updates mdLastUpdate.
			If oInput IsNot Nothing AndAlso oInput.Type = SENT_POTENTIAL_DEAD_CONN_COMMAND_ID Then
				moConnection.Consume(oInput.Length)
			End If

			mdLastUpdate = Now

		Catch oEx

			SyncLock moConnectSemaphore
				mbConnected = False
			End SyncLock

			Throw New CNSException("Failed to Communicate with the Distribution Server", oEx)

		End Try

	End Sub

	''' <summary>
	''' Runs Connect with the values BeginConnect stored in fields and bAbort = False. Other
	''' exceptions are stored on the result, an abort exception is not recorded, and the callback
	''' runs before completion is signalled.
	''' </summary>
	Protected Sub ConnectThread(ByVal oState As Object)

		Dim oResult As CConnectResult = CType(oState, CConnectResult)

		Try
			Connect(msHost, mnPort, mnEODMode, msUser, mnTimeout, mnSrvCookie, False)
		Catch ex As ThreadAbortException

		Catch ex As Exception
			oResult.Exception = ex
		End Try

		oResult.InvokeCallback()
		oResult.SignalCompletion()

	End Sub

	''' <summary>
	''' Sends the login command with the server cookie, the user name passed through
	''' EncryptTripleDES, the product name, the version strings, the data mode and the protocol
	''' version. It then reads the reply's error byte.
	''' </summary>
	Private Sub Login()
		Dim nError As enuNSError
		Dim oOutput, oInput As CBinaryData

		oOutput = New CBinaryData

		With oOutput
			.Type = modCommDataFeed.enuDataCommand.enuLogin
			.SetInt(12, mnSrvCookie)
			.SetByteArray(1, EncryptTripleDES(msUser))
			.SetString(3, VTUtility80.modAppUtils.GetProductName())
			.SetString(4, VTUtility80.modAppUtils.GetEXEVersion())
			.SetString(6, VTUtility80.modAppUtils.GetAssemblyVersion())
			.SetByte(21, mnEODMode)
			.SetString(5, modCommDataFeed.OMNIDATA_PROTOCOL_VERSION.ToString)
		End With

		moConnection.QueueOutput(oOutput)

		' Passes moConnectThread so the poll loop sleeps through that thread when login runs from
		' ConnectThread. On a synchronous Connect the field may be Nothing, and the loop then
		' skips the sleep.
		GetInput(moConnection, mnTimeout, moConnectThread, oInput)

		nError = CType(oInput.GetByte(20), enuNSError)

		' On success the client cookie is kept for Logout and mbConnected is set under the lock.
		' On failure the message includes the mode as an integer and the text for the error code.
		If nError = enuNSError.enuNoError Then
			mnClientCookie = oInput.GetInt(8)
			Log("{0}: Successfully connected to the Distribution server ({1}).", mnEODMode, msHost)
			mdLastUpdate = Now
			SyncLock (moConnectSemaphore)
				mbConnected = True
			End SyncLock
		Else
			Throw GetException(New CNSException(nError, String.Format("Logon into Distribution server (Mode={0}) failed: {1}", CInt(mnEODMode), CNSException.ErrorCodeToString(nError))))
		End If
	End Sub

	''' <summary>
	''' Queues the logout command without flushing it or waiting for a reply, and clears mbConnected
	''' at once.
	''' </summary>
	Private Sub Logout()

		Dim oOutput As CBinaryData

		oOutput = New CBinaryData

		With oOutput
			.Type = modCommDataFeed.enuDataCommand.enuLogout
			.SetInt(1, mnClientCookie)
		End With

		SyncLock moConnectSemaphore
			moConnection.QueueOutput(oOutput)
			mbConnected = False
		End SyncLock

	End Sub

	''' <summary>
	''' Worker for BeginGetQuote. It takes moDataSemaphore with the same timeout as the synchronous
	''' path, stores any exception except an abort on the result, then calls back and signals.
	''' </summary>
	Protected Sub QuoteThread(ByVal oState As Object)

		Dim oResult As CMultiQuoteResult = CType(oState, CMultiQuoteResult)

		Try

			If moDataSemaphore.WaitOne(mnTimeout, True) = False Then
				Throw New ApplicationException("Failed to get quotes: Timeout.")
			End If
			Try
				GetQuotesInternal(oResult)
			Finally
				moDataSemaphore.Release()
			End Try

		Catch ex As ThreadAbortException

		Catch ex As Exception
			oResult.Exception = ex
		End Try

		oResult.InvokeCallback()
		oResult.SignalCompletion()

	End Sub

	''' <summary>
	''' Returns the OR of the per-symbol success flags. For example, flags {False, True, False} give
	''' True, and nNumSymbols = 0 gives False.
	''' </summary>
	Friend Function GetQuotesInternal(ByRef oQuote As CMultiQuoteResult) As Boolean

		Dim nSymbol As Integer
		Dim bUpdated As Boolean

		GetMultiQuotes(oQuote)

		For nSymbol = 0 To oQuote.nNumSymbols - 1
			bUpdated = bUpdated Or oQuote.abSuccess(nSymbol)
		Next

		Return bUpdated

	End Function

	''' <summary>
	''' Fetches a single quote without taking moDataSemaphore. The caller must pass an already
	''' constructed oQuote. An invalid-symbol or no-data reply is logged and leaves bSuccess False;
	''' any other error reply throws.
	''' </summary>
	Public Sub GetQuoteDirect(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal dQuoteDate As DateTime, ByRef oQuote As CSingleQuoteResult)

		Dim oOutput, oInput As CBinaryData
		Dim sContract, sErrorString As String
		Dim nDeliminator As Integer
		Dim nError As enuNSError

		oOutput = New CBinaryData

		oQuote.bSuccess = False

		With oOutput
			.Type = modCommDataFeed.enuDataCommand.enuOSFileRetrieve
			.SetString(1, sSymbol)
			.SetString(2, sCountry)
			.SetString(3, sExchange)
			.SetByte(4, CByte(nSymbolType))
			.SetDate(5, dQuoteDate)
		End With

		moConnection.QueueOutput(oOutput)
		moConnection.FlushOutput()

		' Waits using moQuoteThread for its sleeps, whether or not a quote thread is running.
		GetInput(moConnection, mnTimeout, moQuoteThread, oInput)

		If oInput.Type = 1 Then
			nError = CType(oInput.GetByte(1), enuNSError)
			sErrorString = oInput.GetString(2)
			If nError = enuNSError.enuInvalidSymbol Or _
					nError = enuNSError.enuNoDataAvailable Then
				nDeliminator = sErrorString.IndexOf(":"c)
				If nDeliminator > 0 Then
					sContract = sErrorString.Substring(0, nDeliminator)
				End If
				Log("{0}: No quote available - {1}", sSymbol, sErrorString)
				oQuote.bSuccess = False
			Else
				Throw GetException(New CNSException(nError, sErrorString))
			End If

			Exit Sub
		End If

		' Fields 6 to 10 and 12 of the reply map onto the OHLC, volume and open-interest values.
		oQuote.bSuccess = True

		With oQuote
			.fOpen = oInput.GetSingle(6)
			.fHigh = oInput.GetSingle(7)
			.fLow = oInput.GetSingle(8)
			.fClose = oInput.GetSingle(9)
			.fVolume = oInput.GetSingle(10)
			.fOpenInt = oInput.GetSingle(12)
		End With

	End Sub

	''' <summary>
	''' Sends all symbols in one command, with the symbol types converted to bytes. Success flags
	''' are reset before the exchange, so if it throws, every flag stays False. An error reply fails
	''' the whole batch; per-symbol failures arrive as zero bytes in field 7.
	''' </summary>
	Private Sub GetMultiQuotes(ByVal oQuote As CMultiQuoteResult)

		Dim oOutput, oInput As CBinaryData
		Dim nSymbol As Integer
		Dim nError As enuNSError
		Dim sErrorString As String
		Dim anType() As Byte
		Dim abSuccess() As Byte

		oOutput = New CBinaryData

		' With nNumSymbols = 0, ReDim to -1 yields an empty array and the loop does not run.
		ReDim anType(oQuote.nNumSymbols - 1)
		For nSymbol = 0 To oQuote.nNumSymbols - 1
			oQuote.abSuccess(nSymbol) = False
			anType(nSymbol) = CByte(oQuote.anType(nSymbol))
		Next

		With oOutput
			.Type = modCommDataFeed.enuDataCommand.enuGetQuote
			.SetInt(1, oQuote.nNumSymbols)
			.SetStringArray(2, oQuote.asSymbol)
			.SetStringArray(3, oQuote.asCountry)
			.SetStringArray(4, oQuote.asExchange)
			.SetByteArray(5, anType)
			.SetDate(6, oQuote.dQuoteDate)
		End With

		moConnection.QueueOutput(oOutput)
		moConnection.FlushOutput()

		GetInput(moConnection, mnTimeout, moQuoteThread, oInput)

		If oInput.Type = 1 Then

			nError = CType(oInput.GetByte(1), enuNSError)
			sErrorString = oInput.GetString(2)
			Throw GetException(New CNSException(nError, sErrorString))

		End If

		' A non-zero byte means success. The price arrays from the reply replace the ones the
		' result's constructor preallocated.
		abSuccess = oInput.GetByteArray(7)
		With oQuote
			For nSymbol = 0 To oQuote.nNumSymbols - 1
				.abSuccess(nSymbol) = abSuccess(nSymbol) <> 0
			Next
			.afOpen = oInput.GetSingleArray(8)
			.afHigh = oInput.GetSingleArray(9)
			.afLow = oInput.GetSingleArray(10)
			.afClose = oInput.GetSingleArray(11)
			.afVolume = oInput.GetSingleArray(12)
		End With

	End Sub

	''' <summary>
	''' Unpacks the seven-slot array built by BeginGetOptionChain, then runs GetOptionChain under
	''' moDataSemaphore and reports through the result object.
	''' </summary>
	Protected Sub OptionChainThread(ByVal oParams As Object)

		Dim oObjects As Object() = CType(oParams, Object())
		Dim oResult As COptionChainResult = CType(oObjects(6), COptionChainResult)

		Try

			If moDataSemaphore.WaitOne(mnTimeout, True) = False Then
				Throw New ApplicationException("Failed to retried the option's chain: Timeout.")
			End If
			Try
				GetOptionChain(oObjects(0), oObjects(1), oObjects(2), CType(oObjects(3), enuSymbolType), CType(oObjects(4), DateTime), CType(oObjects(5), DateTime), oResult)
			Finally
				moDataSemaphore.Release()
			End Try

		Catch ex As ThreadAbortException

		Catch ex As Exception
			oResult.Exception = ex
		End Try

		oResult.InvokeCallback()
		oResult.SignalCompletion()

	End Sub

	''' <summary>
	''' An invalid-symbol or no-data reply is only logged and leaves the result's fields untouched,
	''' so nNumOptions stays 0. Other error replies throw.
	''' </summary>
	Private Sub GetOptionChain(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal dChainDate As DateTime, ByVal dLastUpdated As DateTime, ByRef oOptionChain As COptionChainResult)

		Dim oOutput, oInput As CBinaryData
		Dim sErrorString As String
		Dim nDeliminator As Integer
		Dim nError As enuNSError

		oOutput = New CBinaryData

		With oOutput
			.Type = modCommDataFeed.enuDataCommand.enuGetOptionChain
			.SetString(1, sSymbol)
			.SetString(2, sCountry)
			.SetString(3, sExchange)
			.SetByte(4, CByte(nSymbolType))
			.SetDate(5, dChainDate)
			.SetDate(6, dLastUpdated)
		End With

		moConnection.QueueOutput(oOutput)
		moConnection.FlushOutput()

		GetInput(moConnection, mnTimeout, moOptionChainThread, oInput)

		If oInput.Type = 1 Then

			nError = CType(oInput.GetByte(1), enuNSError)
			sErrorString = oInput.GetString(2)

			If nError = enuNSError.enuInvalidSymbol Or _
					nError = enuNSError.enuNoDataAvailable Then
				' For logging, it prefers the text before the first colon of the server message.
				' For example, "XYZ: not found" logs under XYZ; with no colon, the requested
				' symbol is used.
				nDeliminator = sErrorString.IndexOf(":"c)
				If nDeliminator > 0 Then
					sSymbol = sErrorString.Substring(0, nDeliminator)
				End If
				Log("{0}: No OptionChain available - {1}", sSymbol, sErrorString)
			Else
				Throw GetException(New CNSException(nError, sErrorString))
			End If

			Exit Sub

		End If

		' Each array is read by its own field id, and the ids are not in assignment order; for
		' example, afPrevVolume comes from field 27. All arrays are expected to hold nNumOptions
		' entries.
		With oOptionChain
			.dLastUpdated = oInput.GetDate(6)
			.dMarketDate = oInput.GetDate(5)
			.nNumOptions = oInput.GetInt(7)
			.asSymbols = oInput.GetStringArray(8)
			.anUnits = oInput.GetShortArray(10)
			.afBid = oInput.GetSingleArray(11)
			.afAsk = oInput.GetSingleArray(12)
			.afOpen = oInput.GetSingleArray(13)
			.afHigh = oInput.GetSingleArray(14)
			.afLow = oInput.GetSingleArray(15)
			.afLast = oInput.GetSingleArray(16)
			.afPrevClose = oInput.GetSingleArray(17)
			.afVolume = oInput.GetSingleArray(18)
			.afPrevVolume = oInput.GetSingleArray(27)
			.afOpenInt = oInput.GetSingleArray(19)
			.afIV = oInput.GetSingleArray(20)
			.afDelta = oInput.GetSingleArray(21)
			.afGamma = oInput.GetSingleArray(22)
			.afTheta = oInput.GetSingleArray(23)
			.afVega = oInput.GetSingleArray(24)
			.adPriceDate = oInput.GetDateArray(26)
		End With

	End Sub

	''' <summary>
	''' Worker for BeginGetHistory, using the same semaphore and error-capture pattern as
	''' QuoteThread.
	''' </summary>
	Protected Sub HistoryThread(ByVal oState As Object)

		Dim oResult As CHistoryResult = CType(oState, CHistoryResult)

		Try

			If moDataSemaphore.WaitOne(mnTimeout, True) = False Then
				Throw New ApplicationException("Failed to update the history: Timeout.")
			End If
			Try
				GetHistoryInternal(oResult)
			Finally
				moDataSemaphore.Release()
			End Try

		Catch ex As ThreadAbortException

		Catch ex As Exception
			oResult.Exception = ex
		End Try

		oResult.InvokeCallback()
		oResult.SignalCompletion()

	End Sub

	''' <summary>
	''' Returns False when there is no data, which covers both an invalid-symbol or no-data error
	''' reply and a reply with zero records. It returns True once the parallel arrays are filled.
	''' Other error replies throw.
	''' </summary>
	Private Function GetHistoryInternal(ByRef oHistory As CHistoryResult) As Boolean
		Dim oOutput As CBinaryData = New CBinaryData, oInput As CBinaryData
		Dim nError As enuNSError

		With oOutput
			.Type = modCommDataFeed.enuDataCommand.enuGetHistory
			.SetString(1, oHistory.sSymbol)
			.SetString(2, oHistory.sCountry)
			.SetString(3, oHistory.sExchange)
			.SetByte(4, CByte(oHistory.nType))
			.SetDate(6, oHistory.dStartDate)
			.SetDate(7, oHistory.dEndDate)
		End With

		moConnection.QueueOutput(oOutput)
		moConnection.FlushOutput()

		GetInput(moConnection, mnTimeout, moHistThread, oInput)

		If oInput.Type = 1 Then

			' The record count is zeroed before the error code is examined, so callers see 0 on
			' both the logged and the thrown path.
			oHistory.nNumRecs = 0
			nError = CType(oInput.GetByte(1), enuNSError)

			If nError = enuNSError.enuInvalidSymbol Or _
					nError = enuNSError.enuNoDataAvailable Then
				Log("{0}: No historical data available - {1}", oHistory.sSymbol, oInput.GetString(2))
				Return False
			Else
				Throw GetException(New CNSException(nError, oInput.GetString(2)))
			End If

		End If

		' Byte 5 of the reply becomes bReload; any non-zero value means True.
		oHistory.bReload = (oInput.GetByte(5) <> 0)

		With oHistory
			' The count is read as a Short here, while the optionable history reads it as an Int.
			' A count of zero returns False and leaves the arrays unassigned.
			.nNumRecs = oInput.GetShort(8)
			If .nNumRecs = 0 Then Return False
			.adDate = oInput.GetDateArray(9)
			.afOpen = oInput.GetSingleArray(10)
			.afHigh = oInput.GetSingleArray(11)
			.afLow = oInput.GetSingleArray(12)
			.afClose = oInput.GetSingleArray(13)
			.afVolume = oInput.GetSingleArray(14)
		End With

		Return True

	End Function

	''' <summary>
	''' Unpacks the parameter array built by BeginGetOptionableHistory, runs the request under
	''' moDataSemaphore and reports through the result object.
	''' </summary>
	Protected Sub OptionableHistoryThread(ByVal oParams As Object)

		Dim oObjects As Object() = CType(oParams, Object())
		Dim oResult As COptionableHistoryResult = CType(oObjects(6), COptionableHistoryResult)

		Try

			If moDataSemaphore.WaitOne(mnTimeout, True) = False Then
				Throw New ApplicationException("Failed to update the optionable history: Timeout.")
			End If
			Try
				GetOptionableHistoryInternal(oObjects(0), oObjects(1), oObjects(2), DirectCast(oObjects(3), enuSymbolType), CType(oObjects(4), DateTime), CType(oObjects(5), DateTime), oResult)
			Finally
				moDataSemaphore.Release()
			End Try

		Catch ex As ThreadAbortException

		Catch ex As Exception
			oResult.Exception = ex
		End Try

		oResult.InvokeCallback()
		oResult.SignalCompletion()

	End Sub

	''' <summary>
	''' Reads the reply as parallel arrays and then transposes them into one
	''' TypeOptionableHistoryRecord per date in atHistory. Error handling and the False return for
	''' no data match GetHistoryInternal.
	''' </summary>
	Private Function GetOptionableHistoryInternal(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal dStartDate As DateTime, ByVal dEndDate As DateTime, ByRef oHistory As COptionableHistoryResult) As Boolean

		Dim oOutput As CBinaryData = New CBinaryData, oInput As CBinaryData
		Dim nRecordIndex As Integer
		Dim nError As enuNSError
		Dim adDate() As DateTime
		Dim afIntRate(), afCallIVA(), afPutIVA(), _
				afCallIVB(), afPutIVB(), afCallIVC(), _
				afPutIVC(), afCallIVD(), afPutIVD(), _
				afCallIVE(), afPutIVE(), afCallIVAvg(), _
				afPutIVAvg(), afCallOISum(), afPutOISum(), _
				afCallVolSum(), afPutVolSum() As Single

		With oOutput
			.Type = modCommDataFeed.enuDataCommand.enuGetOptionableHistory
			.SetString(1, sSymbol)
			.SetString(2, sCountry)
			.SetString(3, sExchange)
			.SetByte(4, CByte(nSymbolType))
			.SetDate(6, dStartDate)
			.SetDate(7, dEndDate)
		End With

		moConnection.QueueOutput(oOutput)
		moConnection.FlushOutput()

		GetInput(moConnection, mnTimeout, moOptionableHistThread, oInput)

		If oInput.Type = 1 Then

			oHistory.nNumRecs = 0
			nError = CType(oInput.GetByte(1), enuNSError)

			If nError = enuNSError.enuInvalidSymbol Or _
					nError = enuNSError.enuNoDataAvailable Then

				Log("{0}: No optionable historical data available - {1}", sSymbol, oInput.GetString(2))
				Return False
			Else
				Throw GetException(New CNSException(nError, oInput.GetString(2)))
			End If

		End If

		oHistory.bReload = (oInput.GetByte(5) <> 0)

		With oHistory
			.nNumRecs = oInput.GetInt(8)
			If .nNumRecs = 0 Then Return False
			adDate = oInput.GetDateArray(9)
			afIntRate = oInput.GetSingleArray(10)
			afCallIVA = oInput.GetSingleArray(11)
			afCallIVB = oInput.GetSingleArray(12)
			afCallIVC = oInput.GetSingleArray(13)
			afCallIVD = oInput.GetSingleArray(14)
			afCallIVE = oInput.GetSingleArray(15)
			afCallIVAvg = oInput.GetSingleArray(16)
			afPutIVA = oInput.GetSingleArray(17)
			afPutIVB = oInput.GetSingleArray(18)
			afPutIVC = oInput.GetSingleArray(19)
			afPutIVD = oInput.GetSingleArray(20)
			afPutIVE = oInput.GetSingleArray(21)
			afPutIVAvg = oInput.GetSingleArray(22)
			' The volume and open-interest sums are read only for option symbols: call volume from
			' field 24, put volume from 25, call open interest from 26 and put open interest from
			' 27. For other types those record fields keep their defaults.
			If nSymbolType = enuSymbolType.enuOption Then
				afCallVolSum = oInput.GetSingleArray(24)
				afCallOISum = oInput.GetSingleArray(26)
				afPutVolSum = oInput.GetSingleArray(25)
				afPutOISum = oInput.GetSingleArray(27)
			End If

			' With nNumRecs = 3, atHistory gets indexes 0 to 2, and record i takes element i of
			' every array. Each array therefore needs at least nNumRecs entries.
			ReDim .atHistory(.nNumRecs - 1)
			For nRecordIndex = 0 To .nNumRecs - 1
				.atHistory(nRecordIndex).Date = adDate(nRecordIndex)
				.atHistory(nRecordIndex).fInterestRate = afIntRate(nRecordIndex)
				.atHistory(nRecordIndex).tParamsCalls.IVA = afCallIVA(nRecordIndex)
				.atHistory(nRecordIndex).tParamsCalls.IVB = afCallIVB(nRecordIndex)
				.atHistory(nRecordIndex).tParamsCalls.IVC = afCallIVC(nRecordIndex)
				.atHistory(nRecordIndex).tParamsCalls.IVD = afCallIVD(nRecordIndex)
				.atHistory(nRecordIndex).tParamsCalls.IVE = afCallIVE(nRecordIndex)
				.atHistory(nRecordIndex).tParamsCalls.IVAvg = afCallIVAvg(nRecordIndex)
				.atHistory(nRecordIndex).tParamsPuts.IVA = afPutIVA(nRecordIndex)
				.atHistory(nRecordIndex).tParamsPuts.IVB = afPutIVB(nRecordIndex)
				.atHistory(nRecordIndex).tParamsPuts.IVC = afPutIVC(nRecordIndex)
				.atHistory(nRecordIndex).tParamsPuts.IVD = afPutIVD(nRecordIndex)
				.atHistory(nRecordIndex).tParamsPuts.IVE = afPutIVE(nRecordIndex)
				.atHistory(nRecordIndex).tParamsPuts.IVAvg = afPutIVAvg(nRecordIndex)

				If nSymbolType = enuSymbolType.enuOption Then
					.atHistory(nRecordIndex).tParamsCalls.VolSum = afCallVolSum(nRecordIndex)
					.atHistory(nRecordIndex).tParamsCalls.OISum = afCallOISum(nRecordIndex)
					.atHistory(nRecordIndex).tParamsPuts.VolSum = afPutVolSum(nRecordIndex)
					.atHistory(nRecordIndex).tParamsPuts.OISum = afPutOISum(nRecordIndex)
				End If

			Next nRecordIndex

		End With

		Return True

	End Function

	''' <summary>
	''' Runs the download with the timeout and result stored by BeginDownloadQuoteFiles.
	''' </summary>
	Protected Sub DownloadQuoteFilesThread()

		Try
			DownloadQuoteFilesInternal(mnDownloadTimeout, moDownloadResult)

		Catch ex As ThreadAbortException
			' An abort is recorded as a user-abort error and completion is signalled right away,
			' so a waiting EndDownloadQuoteFiles can return.
			moDownloadResult.Exception = New CNSException(enuNSError.enuUserAbort)
			moDownloadResult.SignalCompletion()

		Catch ex As Exception
			moDownloadResult.Exception = ex
		End Try

		moDownloadResult.InvokeCallback()
		moDownloadResult.SignalCompletion()

	End Sub


	''' <summary>
	''' Sends the client's subscriptions, dates and pending file requests. The reply brings updated
	''' dates, a new subscription list, a file count and a total byte count, after which each file
	''' is received into sPath and zipped ones are unpacked. oResult is updated in place.
	''' </summary>
	Public Sub DownloadQuoteFilesInternal(ByVal nTimeout As TimeSpan, ByRef oResult As CDownloadQuoteFilesResult)

		Dim bZipped As Boolean
		Dim oOutput As New CBinaryData, oInput As CBinaryData, sFileName As String
		Dim abFileTypes() As Byte
		Dim nFile, nNumFiles As Integer
		Dim sModeString As String
		Dim asPolyLine() As String, adOrigDate() As Date, adImportDate() As Date

		sModeString = SymbolTypeToListEx(oResult.nSymbolType)
		Log(sModeString & ": Start Downloading Updated Files...")

		' Subscriptions are flattened into three parallel arrays. With zero subscriptions, ReDim
		' to -1 gives empty arrays, and they are later left out of the command.
		nNumFiles = oResult.colSubscriptions.Count
		ReDim asPolyLine(nNumFiles - 1)
		ReDim adOrigDate(nNumFiles - 1)
		ReDim adImportDate(nNumFiles - 1)

		For nFile = 0 To oResult.colSubscriptions.Count - 1
			asPolyLine(nFile) = oResult.colSubscriptions(nFile).Name
			adOrigDate(nFile) = oResult.colSubscriptions(nFile).MarketDate
			adImportDate(nFile) = oResult.colSubscriptions(nFile).LastUpdated
		Next nFile

		With oOutput
			' bData selects the data-update command; otherwise the subscriptions-update command is
			' used.
			.Type = CType(IIf(oResult.bData, modCommDataFeed.enuDataCommand.enuDataUpdate, _
				modCommDataFeed.enuDataCommand.enuSubscriptionsUpdate), modCommDataFeed.enuDataCommand)
			.SetString(0, oResult.sCountry)
			.SetByte(1, CByte(oResult.nSymbolType))
			' For futures, a complete date equal to today is sent as yesterday if the local time
			' is before 17:15. For example, today at 16:00 sends yesterday's date, while today at
			' 17:30 sends today's. Earlier dates, and every other symbol type, are sent unchanged.
			Select Case oResult.nSymbolType
				Case enuSymbolType.enuFuture
					If (oResult.dQuotesCompleteDate < Now.Date.Date) Then
						.SetDate(2, oResult.dQuotesCompleteDate)
					ElseIf (oResult.dQuotesCompleteDate = Now.Date.Date AndAlso Now.TimeOfDay < New TimeSpan(17, 15, 0)) Then
						.SetDate(2, oResult.dQuotesCompleteDate.AddDays(-1))
					Else
						.SetDate(2, oResult.dQuotesCompleteDate)
					End If
				Case Else
					.SetDate(2, oResult.dQuotesCompleteDate)
			End Select
			.SetDate(3, oResult.dQuotesLastUpdated)
			.SetDate(13, oResult.dFundamentalsDate)
			.SetDate(14, oResult.dFundamentalsLastUpdated)
			.SetShort(20, CShort(nNumFiles))
			If nNumFiles <> 0 Then
				.SetStringArray(21, asPolyLine)
				.SetDateArray(22, adOrigDate)
				.SetDateArray(23, adImportDate)
			End If 'nNumFiles <> 0
			.SetDate(17, oResult.dDataCDDate)
			.SetString(15, oResult.sDBVersion)
			.SetString(16, oResult.sOSVersion)
			' The request arrays are sent only when the count is above zero, and each must hold at
			' least nNumFilesRequest entries. File types are converted to bytes one by one.
			.SetShort(4, CShort(oResult.nNumFilesRequest))
			If oResult.nNumFilesRequest > 0 Then
				.SetDateArray(5, oResult.adDateRecorded)
				.SetStringArray(6, oResult.asFileNamesRequest)
				.SetStringArray(9, oResult.asReasonsRequest)
				ReDim abFileTypes(oResult.nNumFilesRequest - 1)
				For nFile = 0 To oResult.nNumFilesRequest - 1
					abFileTypes(nFile) = CByte(oResult.anFileTypesRequest(nFile))
				Next nFile
				.SetByteArray(8, abFileTypes)
			End If
			' VB converts True to the byte 255 and False to 0 here.
			.SetByte(24, CType(oResult.bOmniDataInstalled, Byte))
			.SetByte(25, CType(oResult.bOmniDataFeedSelected, Byte))
		End With

		moConnection.QueueOutput(oOutput)
		moConnection.FlushOutput()

		' Uses the caller-supplied timeout rather than mnTimeout, because downloads can take
		' longer than ordinary requests.
		GetInput(moConnection, nTimeout, moDownloadThread, oInput)

		If oInput.Type = 1 Then
			Throw GetException(New CNSException(CType(oInput.GetByte(1), enuNSError), _
				oInput.GetString(2)))
		End If

		' With zero files it returns early, leaving the dates and the subscription collection as
		' the caller sent them.
		oResult.nNumFiles = oInput.GetInt(10)
		If oResult.nNumFiles = 0 Then
			Log("No Updated Files to Download.")
			Exit Sub
		End If
		Log("Downloading {0} Updated Files...", oResult.nNumFiles)

		oResult.dQuotesCompleteDate = oInput.GetDate(2)
		oResult.dQuotesLastUpdated = oInput.GetDate(3)
		' When the reply has no fundamentals date, it becomes 1 January 1900. When the
		' last-updated date is missing, it copies the fundamentals date, which may itself be that
		' default.
		If oInput.FindDate(13) Then
			oResult.dFundamentalsDate = oInput.GetDate(13)
		Else
			oResult.dFundamentalsDate = #1/1/1900#
		End If
		If oInput.FindDate(14) Then
			oResult.dFundamentalsLastUpdated = oInput.GetDate(14)
		Else
			oResult.dFundamentalsLastUpdated = oResult.dFundamentalsDate
		End If
		' The caller's subscription collection is emptied and refilled from the reply. If the
		' reply lists no subscriptions, it stays empty.
		oResult.colSubscriptions.Clear()
		nNumFiles = oInput.GetShort(20)
		If nNumFiles <> 0 Then
			asPolyLine = oInput.GetStringArray(21)
			adOrigDate = oInput.GetDateArray(22)
			adImportDate = oInput.GetDateArray(23)
			For nFile = 0 To nNumFiles - 1
				oResult.colSubscriptions.Add(New CSubscription(asPolyLine(nFile), _
					adOrigDate(nFile), _
					adImportDate(nFile) _
					))
			Next nFile '< nNumFiles
		End If 'nNumFiles <> 0

		' Resets the running total so TransferProgress starts from zero for this download.
		mlTotalBytes = oInput.GetInt(11)
		mlTotalBytesReceived = 0

		For nFile = 0 To oResult.nNumFiles - 1

			Log("Downloading file {0}...", nFile + 1)

			' During ReceiveFile, the progress handler keeps mlNumBytesReceived current, so after
			' the call it holds this file's size, which is then added to the running total.
			moConnection.ReceiveFile(oResult.sPath, nTimeout, sFileName, bZipped)

			Log("File {0} ({1} bytes) successfully downloaded.", sFileName, mlNumBytesReceived)

			mlTotalBytesReceived += mlNumBytesReceived

			If bZipped Then

				Log("Unzipping file {0}...", sFileName)

				' A zipped file name must resolve inside sPath; a name such as "..\x.zip" throws
				' before anything is unpacked. After unzipping, the archive is deleted.
				If Not IsFileInFolder(oResult.sPath, sFileName) Then
					Throw GetException(New CNSException(enuNSError.enuInternetError, "Invalid file name received from the Distribution server: " & sFileName))
				End If

				CZip.UnZip(oResult.sPath & "\" & sFileName, oResult.sPath)
				File.Delete(oResult.sPath & "\" & sFileName)

				Log("File {0} successfully unzipped.", sFileName)

			End If 'bZipped

		Next nFile '< oResult.nNumFiles

		Log(sModeString & ": Successfully Downloaded {0} Updated Files.", oResult.nNumFiles)

	End Sub

	''' <summary>
	''' Returns the next message whose type is not 9. It polls AcceptInput and DoEvents and sleeps
	''' through oThread when one is given. It throws when the socket is closed or when the time
	''' since entry exceeds nTimeout; skipped messages do not restart that clock. When gbExit is
	''' set, it stops without a new reply.
	''' </summary>
	Private Sub GetInput(ByVal oConn As CConnection, ByVal nTimeout As TimeSpan, ByVal oThread As CThread, ByRef oInput As CBinaryData)

		Dim dTimeout As DateTime = Now

		oInput = Nothing
		Do While Not modUtilityMain.goGlobals.gbExit
			Do While Not oConn.HasPendingCommData And Not modUtilityMain.goGlobals.gbExit
				If oConn.Connected = False Then
					Throw GetException(New CNSException(enuNSError.enuServerDisconnect, "Disconnected from Distribution server."))
				ElseIf nTimeout < (DateTime.Now.Subtract(dTimeout)) Then
					Throw GetException(New CNSException(enuNSError.enuTimeout, "Timeout:  No data received from the Distribution server."))
				End If
				oConn.AcceptInput(1000)
				System.Windows.Forms.Application.DoEvents()
				If Not oThread Is Nothing Then oThread.Sleep(1)
			Loop
			oConn.GetInput(oInput, True)
			' Type 9 is the id CheckConnection uses for dead-connection probe replies, so such
			' late replies are skipped here instead of being taken as the answer.
			If oInput.Type <> 9 Then Exit Do
		Loop

	End Sub

	''' <summary>
	''' Returns True only when the combined path lies strictly below the folder. For example, folder
	''' C:\Data with "a.zip" gives C:\Data\a.zip, which is True; "..\a.zip" gives C:\a.zip, which is
	''' False; an empty or null name gives False.
	''' </summary>
	Private Shared Function IsFileInFolder(ByVal sFolder As String, ByVal sFileName As String) As Boolean

		If String.IsNullOrEmpty(sFileName) Then Return False

		Dim sBase As String = Path.GetFullPath(sFolder & "\")
		Dim sFull As String = Path.GetFullPath(sFolder & "\" & sFileName)

		' The length test rejects names that resolve to the folder itself. The comparison ignores
		' case, as Windows paths do.
		Return sFull.Length > sBase.Length AndAlso sFull.StartsWith(sBase, StringComparison.OrdinalIgnoreCase)

	End Function

	''' <summary>
	''' Prefixes the message with the server host and keeps the original exception as the inner
	''' exception.
	''' </summary>
	Private Function GetException(ByVal e As Exception) As Exception

		Return New CNSException(msHost & ": " & e.Message, e)

	End Function

	''' <summary>
	''' Adds the current file's progress to the bytes of files already finished. For example, a
	''' total of 1000, 600 already received and 150 of the current file gives a report of 750 out of
	''' 1000.
	''' </summary>
	Private Sub moConnection_FileReceiveProgress(oSender As Object, lTotalBytes As Long, lNumBytesTransfered As Long) Handles moConnection.FileReceiveProgress

		mlNumBytesReceived = lNumBytesTransfered
		RaiseEvent TransferProgress(Me, mlTotalBytes, mlTotalBytesReceived + lNumBytesTransfered)

	End Sub

	''' <summary>
	''' Completion object for BeginConnect; ConnectThread records only an exception on it.
	''' </summary>
	Public Class CConnectResult
		Inherits CNSAsyncResult

		Public bSuccess As Boolean

		Public Sub New(ByVal oState As Object, ByVal oCallback As AsyncCallback)
			MyBase.New(oState, oCallback)
		End Sub

	End Class

	''' <summary>
	''' Carries the history request fields in and the reply out. The arrays are parallel, so index i
	''' in each of them refers to the same date, up to nNumRecs - 1.
	''' </summary>
	Public Class CHistoryResult
		Inherits CNSAsyncResult

		Public sSymbol As String
		Public sCountry As String
		Public sExchange As String
		Public nType As enuSymbolType
		Public dStartDate As DateTime
		Public dEndDate As DateTime

		Public bReload As Boolean
		Public nNumRecs As Short
		Public adDate() As DateTime
		Public afOpen() As Single
		Public afHigh() As Single
		Public afLow() As Single
		Public afClose() As Single
		Public afVolume() As Single

		Public Sub New(ByVal oState As Object, ByVal oCallback As AsyncCallback, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nType As enuSymbolType, ByVal dStartDate As DateTime, ByVal dEndDate As DateTime)
			MyBase.New(oState, _
				oCallback _
				)
			Me.sSymbol = sSymbol
			Me.sCountry = sCountry
			Me.sExchange = sExchange
			Me.nType = nType
			Me.dStartDate = dStartDate
			Me.dEndDate = dEndDate
		End Sub

	End Class

	''' <summary>
	''' Holds the reply of an optionable-history request, one atHistory record per date, with
	''' nNumRecs entries.
	''' </summary>
	Public Class COptionableHistoryResult
		Inherits CNSAsyncResult

		Public bReload As Boolean
		Public nNumRecs As Integer
		Public atHistory() As TypeOptionableHistoryRecord

		Public Sub New(ByVal oState As Object, ByVal oCallback As AsyncCallback)
			MyBase.New(oState, _
				oCallback _
				)
		End Sub

	End Class

	''' <summary>
	''' The constructor sizes every output array to nNumSymbols, so GetMultiQuotes can write the
	''' success flags before the reply arrives. The price arrays are later replaced by the arrays
	''' from the reply.
	''' </summary>
	Public Class CMultiQuoteResult
		Inherits CNSAsyncResult

		Public dQuoteDate As Date
		Public nNumSymbols As Integer
		Public asSymbol() As String
		Public asCountry() As String
		Public asExchange() As String
		Public anType() As enuSymbolType
		Public afOpen() As Single
		Public afHigh() As Single
		Public afLow() As Single
		Public afClose() As Single
		Public afVolume() As Single
		Public abSuccess() As Boolean

		Public Sub New(ByVal oState As Object, ByVal oCallback As AsyncCallback, ByVal dQuoteDate As Date, ByVal nNumSymbols As Integer, ByVal asSymbol() As String, ByVal asCountry() As String, ByVal asExchange() As String, ByVal anType() As enuSymbolType)
			MyBase.New(oState, _
				oCallback _
				)
			Me.dQuoteDate = dQuoteDate
			Me.nNumSymbols = nNumSymbols
			Me.asSymbol = asSymbol
			Me.asCountry = asCountry
			Me.asExchange = asExchange
			Me.anType = anType
			ReDim abSuccess(nNumSymbols - 1)
			ReDim afOpen(nNumSymbols - 1)
			ReDim afHigh(nNumSymbols - 1)
			ReDim afLow(nNumSymbols - 1)
			ReDim afClose(nNumSymbols - 1)
			ReDim afVolume(nNumSymbols - 1)
		End Sub

	End Class

	''' <summary>
	''' Single-symbol quote filled by GetQuoteDirect. The values are meaningful only when bSuccess
	''' is True.
	''' </summary>
	Public Class CSingleQuoteResult
		Inherits CNSAsyncResult

		Public bSuccess As Boolean
		Public fOpen As Single
		Public fHigh As Single
		Public fLow As Single
		Public fClose As Single
		Public fVolume As Single
		Public fOpenInt As Single

		Public Sub New(ByVal oState As Object, ByVal oCallback As AsyncCallback)
			MyBase.New(oState, _
				oCallback _
				)
		End Sub

	End Class

	''' <summary>
	''' Serves as both request and response. When the server reports files to download, the dates
	''' and colSubscriptions are overwritten with the server's values, and nNumFiles holds the
	''' number of files received.
	''' </summary>
	Public Class CDownloadQuoteFilesResult
		Inherits CNSAsyncResult

		Public sCountry As String
		Public nSymbolType As enuSymbolType
		Public bData As Boolean
		Public dQuotesCompleteDate As DateTime
		Public dQuotesLastUpdated As DateTime
		Public dFundamentalsDate As DateTime
		Public dFundamentalsLastUpdated As DateTime
		Public colSubscriptions As CSubscriptionCollection
		Public nNumFilesRequest As Integer
		Public adDateRecorded() As DateTime
		Public asFileNamesRequest() As String
		Public anFileTypesRequest() As enuFileType
		Public asReasonsRequest() As String
		Public lFileSize As Long
		Public lBytesTransfered As Long
		Public sPath As String
		Public sDBVersion As String
		Public sOSVersion As String
		Public dDataCDDate As DateTime
		Public bOmniDataInstalled As Boolean
		Public bOmniDataFeedSelected As Boolean
		Public nNumFiles As Integer
		Public asFileName() As String

		Public Sub New(ByVal oState As Object, ByVal oCallback As AsyncCallback, ByVal sCountry As String, ByVal nSymbolType As enuSymbolType, ByVal bData As Boolean, ByVal dLastCompletedDate As DateTime, ByVal dLastUpdatedDate As DateTime, ByVal dFundamentalsDate As DateTime, ByVal dFundamentalsLastUpdated As DateTime, ByVal colSubscriptions As CSubscriptionCollection, ByVal nNumFilesRequest As Integer, ByVal adDateRecorded() As DateTime, ByVal asFileNamesRequest() As String, ByVal anFileTypesRequest() As enuFileType, ByVal asReasonRequest() As String, ByVal sPath As String, ByVal sDBVersion As String, ByVal sOSVersion As String, ByVal dDataCDDate As DateTime, ByVal bOmniDataCDInstalled As Boolean, ByVal bOmniDataFeedSelected As Boolean)
			MyBase.New(oState, _
				oCallback _
				)
			Me.sCountry = sCountry
			Me.nSymbolType = nSymbolType
			Me.bData = bData
			Me.dQuotesCompleteDate = dLastCompletedDate
			Me.dQuotesLastUpdated = dLastUpdatedDate
			Me.dFundamentalsDate = dFundamentalsDate
			Me.dFundamentalsLastUpdated = dFundamentalsLastUpdated
			Me.colSubscriptions = colSubscriptions
			Me.nNumFilesRequest = nNumFilesRequest
			Me.adDateRecorded = adDateRecorded
			Me.asFileNamesRequest = asFileNamesRequest
			Me.anFileTypesRequest = anFileTypesRequest
			Me.asReasonsRequest = asReasonRequest
			Me.sPath = sPath
			Me.sDBVersion = sDBVersion
			Me.sOSVersion = sOSVersion
			Me.dDataCDDate = dDataCDDate
			Me.bOmniDataInstalled = bOmniDataCDInstalled
			Me.bOmniDataFeedSelected = bOmniDataFeedSelected
		End Sub

	End Class

	''' <summary>
	''' Option-chain reply: parallel arrays in which index i describes the same option, with
	''' nNumOptions entries each.
	''' </summary>
	Public Class COptionChainResult
		Inherits CNSAsyncResult

		Public nNumOptions As Integer
		Public dMarketDate As DateTime
		Public dLastUpdated As DateTime
		Public asSymbols() As String
		Public anUnits() As Short
		Public afBid() As Single
		Public afAsk() As Single
		Public afOpen() As Single
		Public afHigh() As Single
		Public afLow() As Single
		Public afLast() As Single
		Public afPrevClose() As Single
		Public afVolume() As Single
		Public afPrevVolume() As Single
		Public afOpenInt() As Single
		Public afIV() As Single
		Public afDelta() As Single
		Public afGamma() As Single
		Public afTheta() As Single
		Public afVega() As Single
		Public adPriceDate() As DateTime

		Public Sub New(ByVal oState As Object, ByVal oCallback As AsyncCallback)
			MyBase.New(oState, _
				oCallback _
				)
		End Sub

	End Class

End Class
