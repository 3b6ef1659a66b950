' Implements the history-related members of the batch download component: deleting stored history
' for one symbol, running a full end-of-day batch download, and reading last-update dates and
' subscriptions. The three delete methods share one pattern: check the component is initialized,
' convert the symbol with VendorSymbol, then clear the cached data, the goDBUpdates store and the
' goDBCD store before recording a file request. DownloadBatch holds a concurrency mutex for the
' whole run and connects to the gateway and distribution servers. It downloads each installed
' symbol type in turn, then runs the history update for each type, and releases the mutex and
' connections in its Finally block. The class-level arrays that DownloadBatch fills from its
' parameters are read by index in its per-type loops.
Option Strict Off
Option Explicit On

Imports VTBase80
Imports VTUtility80

Partial Public Class CBatchDownload
	Implements IOmniDataBatchDownload
	'************************************************************************
	' Contains functionality to update the history file
	'************************************************************************


	'************************************************************************
	' DeleteSymbolData
	'
	' sSymbol - symbol to delete
	' sCountry - symbol country
	' sExchange - spread symbol base
	' nSymbolType - symbol type to add
	'
	'************************************************************************
	Public Function DeleteSymbolData(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As Boolean _
			Implements IOmniDataBatchDownload.DeleteSymbolData
		'Returns:
		'Description:
		' Delete symbol data
		'Assumption:
		' Does not remove symbol from application symbol list


		Dim sSubErrDescription As String

		' Passed to the exception filter and appended to the log, so it must be a real string
		' before the Try starts.
		sSubErrDescription = String.Empty

		Try
			If mbInitialized = False Then
				Throw New CNSException(enuNSError.enuNotInitialized, "Batch Download Component Not Initialized.")
			End If

			' The installation check always uses country "US", whatever sCountry is; when it fails
			' the method returns False without deleting anything.
			If goDBCD.IsDatabaseInstalled("US", nSymbolType, False) = False Then
				DeleteSymbolData = False
				Exit Function
			End If

			' The converted symbol is used to build oSymbol, so the cache and both stores are
			' addressed with the same vendor form.
			sSymbol = VendorSymbol(sSymbol, sCountry, sExchange, nSymbolType)
			Dim oSymbol As New TypeSymbol(sSymbol, sCountry, sExchange, nSymbolType)
			'Delete all symbol history
			DeleteCachedData(oSymbol)
			' Both DeleteHistory calls pass the same TypeSymbol; only the goDBCD call passes True
			' as its second argument. Unlike the date and bar variants, no BackupHistory call is
			' made first.
			goDBUpdates.DeleteHistory(oSymbol, False, False)

			'Remove the symbol
			goDBCD.DeleteHistory(oSymbol, True, False)
			' The file request names the history file that goDBUpdates maps to this symbol, tagged
			' "User Delete Data".
			goDBCD.AddFileRequest(sCountry, nSymbolType, enuFileType.enuHistory, goDBUpdates.GetHistoryFileName(oSymbol), "User Delete Data")


			DeleteSymbolData = True

		Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sSubErrDescription)
			' When the filter accepts the exception, it is logged and swallowed, and the function
			' returns its default value False.
			modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSubErrDescription, False)
		End Try

	End Function

	'************************************************************************
	' DeleteSymbolDataByDate
	'
	'
	'************************************************************************
	Public Function DeleteSymbolDataByDate(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal dDeleteAfterDate As Date) As Boolean _
			Implements IOmniDataBatchDownload.DeleteSymbolDataByDate
		'Returns:
		'Description:
		' Delete symbol data
		'Assumption:
		'Notes:

		Dim dDeleteToDate As Date
		Dim sSubErrDescription As String

		sSubErrDescription = String.Empty

		Try
			' The range starts one day after the given date, so bars on that date are kept; for
			' example an after-date of the 10th deletes from the 11th through today.
			dDeleteToDate = dDeleteAfterDate.AddDays(1)
			If mbInitialized = False Then
				Throw New CNSException(enuNSError.enuNotInitialized, "Batch Download Component Not Initialized.")
			End If

			' As in DeleteSymbolData, only the "US" database is checked before anything is
			' removed.
			If goDBCD.IsDatabaseInstalled("US", nSymbolType, False) = False Then
				DeleteSymbolDataByDate = False
				Exit Function
			End If


			sSymbol = VendorSymbol(sSymbol, sCountry, sExchange, nSymbolType)
			Dim oSymbol As New TypeSymbol(sSymbol, sCountry, sExchange, nSymbolType)
			'Delete all symbol history
			DeleteCachedData(oSymbol, dDeleteToDate, Date.Today)
			goDBUpdates.DeleteHistory(oSymbol, dDeleteToDate, Date.Today)
			' The backup is taken after the goDBUpdates delete but before goDBCD drops the range.
			goDBCD.BackupHistory(oSymbol, False)
			goDBCD.DeleteHistory(oSymbol, dDeleteToDate, Date.Today)
			' After the range is removed, a file request for the symbol's history file is recorded
			' in the same way as a full delete.
			goDBCD.AddFileRequest(sCountry, nSymbolType, enuFileType.enuHistory, goDBUpdates.GetHistoryFileName(oSymbol), "User Delete Data")


			DeleteSymbolDataByDate = True

		Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sSubErrDescription)
			modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSubErrDescription, False)
		End Try

	End Function

	'************************************************************************
	' DeleteSymbolDataByBars
	'
	'
	'************************************************************************
	Public Function DeleteSymbolDataByBars(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nNumBarsToDelete As Integer) As Boolean _
			Implements IOmniDataBatchDownload.DeleteSymbolDataByBars
		'Returns:
		'Description:
		' Delete symbol data
		'Assumption:
		'Notes:


		Dim dStartDeleteToDate As Date
		Dim sSubErrDescription As String

		sSubErrDescription = String.Empty

		Try
			If mbInitialized = False Then
				Throw New CNSException(enuNSError.enuNotInitialized, "Batch Download Component Not Initialized.")
			End If

			' Returns False without touching any store when the "US" database for this symbol type
			' is missing.
			If goDBCD.IsDatabaseInstalled("US", nSymbolType, False) = False Then
				DeleteSymbolDataByBars = False
				Exit Function
			End If


			sSymbol = VendorSymbol(sSymbol, sCountry, sExchange, nSymbolType)
			Dim oSymbol As New TypeSymbol(sSymbol, sCountry, sExchange, nSymbolType)
			'Delete all symbol history
			dStartDeleteToDate = GetDateNBarsAgo(oSymbol, nNumBarsToDelete)
			DeleteCachedData(oSymbol, dStartDeleteToDate, Date.Today)
			goDBUpdates.DeleteHistory(oSymbol, dStartDeleteToDate, Date.Today)
			goDBCD.BackupHistory(oSymbol, False)
			goDBCD.DeleteHistory(oSymbol, dStartDeleteToDate, Date.Today)
			goDBCD.AddFileRequest(sCountry, nSymbolType, enuFileType.enuHistory, goDBUpdates.GetHistoryFileName(oSymbol), "User Delete Data")


			DeleteSymbolDataByBars = True

		Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sSubErrDescription)
			modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSubErrDescription, False)
		End Try

	End Function

	''' <summary>
	''' Returns True only if at least one DownloadOmniData call reported a download. Failures are
	''' thrown only when no symbol type finished without error.
	''' </summary>
	Public Function DownloadBatch(ByVal nWndParent As IntPtr, _
															 ByVal sUserID As String, _
															 ByVal sPassWord As String, _
															 ByRef anSymbolType() As enuSymbolType, _
															 ByVal nNumSymbolTypes As Integer, _
															 ByVal nNumSymbolTypesInstalled As Integer, _
															 ByVal adLastCompleteDate() As Date, _
															 ByVal adLastUpdatedDate() As Date, _
															 ByVal adFundamentalsDate() As Date, _
															 ByVal adFundamentalsLastUpdated() As Date, _
															 ByVal aoSubscriptions() As CSubscriptionCollection, _
															 ByRef abSymbolsDBUpdated() As Boolean, _
															 ByRef abFieldsListUpdated() As Boolean, _
															 ByVal bUpdateHistory As Boolean, _
															 ByVal bSilent As Boolean, _
															 ByVal bData As Boolean) As Boolean
		'Returns:
		'Description:
		' Download end of day history for all supported asset types
		'Assumption:
		'Notes:
		' abSymbolsDBUpdated should be initialized before calling (for example, set to false)


		Dim nTemp As Integer
		Dim oConn As CGatewayConn
		Dim bAnySuccess As Boolean
		Dim oDistribConn As CDistributionConn
		Dim bGatewayConnected As Boolean
		Dim bDistribOpen As Boolean
		Dim dFileDate() As Double
		Dim oLoadResult As CGatewayConn.CLoginResult

		Dim dTotalProgressSoFar() As Double
		Dim bDidDownload As Boolean
		Dim oFrm As frmAdminMessage
		Dim nTimeOut As Integer
		Dim oMutex As System.Threading.Mutex
		Dim abSendToCSI() As Boolean
		Dim i As Integer
		Dim nFileCount As Integer
		Dim asCopyToPath() As String
		Dim aoFileDef() As TypeFileInfo

		Dim aoFileDefsTemp() As TypeFileInfo
		Dim abArchiveFlag As Boolean
		Dim oLoadedData As Collections.SortedList

		Dim bContinueLoop As Boolean
		Dim bDataFound As Boolean

		Dim oDownloadError As Exception
		Dim oLastError As Exception


		oConn = New CGatewayConn
		oDistribConn = New CDistributionConn
		bAnySuccess = False

		'Copy the quote, correction, split, and dividend files
		Dim aeFileTypes() As modNSDataStorage.enuFileType = { _
		 modNSDataStorage.enuFileType.enuQuote, _
		 modNSDataStorage.enuFileType.enuCorrections, _
		 modNSDataStorage.enuFileType.enuSplits, _
		 modNSDataStorage.enuFileType.enuDividends _
		 }
		' These three arrays are index-aligned with aeFileTypes: slot i holds the backup flag,
		' backup path and last file entry for the i-th file type.
		ReDim abSendToCSI(aeFileTypes.Length - 1)
		ReDim asCopyToPath(aeFileTypes.Length - 1)
		ReDim aoFileDef(aeFileTypes.Length - 1)

		modOTError.Log("DownloadBatch: Beginning Download")

		' Shared error and abort state is reset at the start of every run, before any early
		' return.
		CThreadPool.LastErrNumber = 0

		mbUserAbort = False

		' A missing user id is reported with a message that depends on goGlobals.BatchDownload.
		' The method then returns before the form, mutex or any connection is touched.
		If sUserID Is Nothing OrElse sUserID.Trim().Length = 0 Then
			If goGlobals.BatchDownload Then
				MsgBox(TL("OmniData user id and/or password not set. Please set the OmniData user id and password properly into your data settings, and try again."), MsgBoxStyle.Exclamation, TL("OmniData Settings Error"))
			Else
				MsgBox(TL("Dalriza id and/or password not set. Please set the Dalriza id and password properly into your registration settings, and try again."), MsgBoxStyle.Exclamation, TL("Dalriza User Settings Error"))
			End If
			Return False
		End If

		' Arrays are reference types, so manSymbolType is the caller's own array; marking types as
		' -1 below is therefore visible to the caller.
		manSymbolType = anSymbolType
		madLastCompleteDate = adLastCompleteDate
		madLastUpdatedDate = adLastUpdatedDate
		madFundamentalsDate = adFundamentalsDate
		madFundamentalsLastUpdated = adFundamentalsLastUpdated
		maoSubscriptions = aoSubscriptions
		mnNumSymbolTypes = nNumSymbolTypes
		mnNumSymbolTypesInstalled = nNumSymbolTypesInstalled ' number of symbol Types installed

		nTimeOut = 120

		' Any form left from an earlier run is disposed before a new one is made. The form is
		' created even in silent mode, where only its Silent flag is set.
		If Not moFrm Is Nothing Then
			moFrm.Dispose()
			moFrm = Nothing
		End If
		moFrm = New frmBatchDownload
		mbSilent = bSilent
		moFrm.Silent = bSilent

		' Cancel is enabled by default so the user can abort through AbortDownloadDalriza.
		moFrm.SetCancelable(True) 'Default cancelable to True so users can abort
		moFrm.SetCancelVisible(True) 'Default cancel button visible to True so users can abort

		If Not bSilent Then
			modOTError.TraceInfo("Initializing the status message form...")
			'Center form, set parent, etc.
			SetParent(moFrm.Handle, nWndParent)
			moFrm.Initialize(TL(CStr(IIf(bData, "OmniData Update", "Subscriptions Update"))), AddressOf AbortDownloadDalriza)
			CenterWindow(moFrm.Handle, nWndParent, True)
			MoveToLeftOfFL(gnFLAppWindow, moFrm.Handle)
			moFrm.Show()
			moFrm.Refresh()
			modOTError.TraceInfo("Initialize the status message form complete.")
			moFrm.SetStatusMessage(TL(CStr(IIf(bData, "Updating OmniData...", "Updating Subscriptions..."))))

		End If


		' Returns False when the concurrency check fails or sets bContinueLoop. The form is
		' terminated only in the bContinueLoop case; the non-short-circuit Or and And evaluate
		' both sides.
		If Not CheckConcurrentUpdate(oMutex, bContinueLoop) Or bContinueLoop Then
			If Not moFrm Is Nothing And bContinueLoop Then
				moFrm.Terminate()
				moFrm = Nothing
			End If
			Return False
		End If

		Try

			If bData Then
				bDataFound = False
				' Each symbol type whose database is not installed is set to -1, and every later
				' loop skips entries with that value. If none remain, the run ends with an error
				' status.
				For nTemp = 0 To mnNumSymbolTypes - 1
					If manSymbolType(nTemp) <> -1 Then
						If Not goDBCD.IsDatabaseInstalled("US", manSymbolType(nTemp), True) Then
							manSymbolType(nTemp) = -1
						Else
							bDataFound = True
						End If
					End If
				Next

				If bDataFound = False Then
					modOTError.TraceInfo("OmniData is not installed.")
					If Not bSilent AndAlso Not moFrm Is Nothing Then
						moFrm.EnableAutoCloseTimer(True)
						Call DownloadStatusNotify(enuDownloadStatus.enuError, TL("OmniData is not installed or installation is corrupted."))
					End If
					Return False
				End If
			End If

			DownloadStatusNotify(enuDownloadStatus.enuMessage, TL("Connecting to the gateway server..."))

			'Connect
			oConn.Connect(enuDataMode.enuEODBatch, sUserID, sPassWord, TimeSpan.FromSeconds(nTimeOut), oLoadResult)
			' The flag is set only after Connect returns, so the Finally block disconnects only a
			' connection that was actually made.
			bGatewayConnected = True

			' File status, progress and cancel callbacks are registered after connecting and
			' before any file work starts.
			goDBCD.InitializeStatus(AddressOf OnFileStatus, AddressOf OnFileProgress, AddressOf ProcessIsCancelled)

			If oLoadResult.MustDisplayMsg Then
				modOTError.TraceInfo("Displaying admin message to the user...")
				gsAdminMessageTitle = oLoadResult.sAdminMsgTitle
				gsAdminMessageText = oLoadResult.sAdminMsgText

				' The admin message fields are stored globally. The form is disposed right after
				' DisplayMessage, and then the result is marked as displayed.
				gnAdminMessageId = oLoadResult.nMessageId
				oFrm = New frmAdminMessage
				oFrm.DisplayMessage(gsAdminMessageTitle, gsAdminMessageText)
				oFrm.Dispose()
				oLoadResult.SetMessageDisplayed()
				modOTError.TraceInfo("Display admin message complete.")
			End If

			' OmniScan entitlement needs both a local install and gateway entitlement for US
			' stocks; the later fundamentals and history steps depend on it.
			gbOmniScanEntitled = gbOmniScanInstalled AndAlso oLoadResult.IsEntitledForOmniScans("US", enuSymbolType.enuStocks)
			' Fills dTotalProgressSoFar and dFileDate, which are indexed by symbol type in the
			' loops below.
			mbGuessUpdate = CalculateOverallProgressFractions(dTotalProgressSoFar, dFileDate)


			' When a debug symbol is set, the whole download and distribution phase is skipped. In
			' that case bDidDownload and bAnySuccess stay False and oLastError stays Nothing.
			If msDebugSymbol.Length = 0 Then
				bDistribOpen = True
				For nTemp = 0 To mnNumSymbolTypes - 1
					modOTError.Log("DownloadBatch: Start Symbol Type " & CStr(manSymbolType(nTemp)))
					If manSymbolType(nTemp) <> -1 Then
						If bData Then
							For i = 0 To aeFileTypes.Length - 1
								' For each of the four file types, the last entry that GetFileInfo
								' returns is copied to a ".bak" file, replacing any older backup.
								' abSendToCSI records whether such a file existed.
								goDBUpdates.GetFileInfo(aeFileTypes(i), "US", manSymbolType(nTemp), Date.MinValue, False, aoFileDefsTemp, nFileCount)
								abSendToCSI(i) = (nFileCount > 0)
								If (abSendToCSI(i)) Then
									aoFileDef(i) = aoFileDefsTemp(nFileCount - 1)
									asCopyToPath(i) = aoFileDef(i).sFileName & ".bak"
									If IO.File.Exists(asCopyToPath(i)) Then
										IO.File.Delete(asCopyToPath(i))
									End If
									IO.File.Copy(aoFileDefsTemp(nFileCount - 1).sFileName, asCopyToPath(i))
								End If
							Next
						End If

						' Or does not short-circuit, so DownloadOmniData runs for every type even
						' after an earlier one downloaded. Any error is kept in oLastError, and a
						' call without error marks the run as having a success.
						bDidDownload = bDidDownload Or DownloadOmniData(nTemp, sUserID, oLoadResult, oConn, oDistribConn, nTimeOut, dTotalProgressSoFar(nTemp), bData, oDownloadError)
						If Not oDownloadError Is Nothing Then
							oLastError = oDownloadError
						Else
							bAnySuccess = True
						End If

						If bData Then
							' The per-type dates are written back to goDBCD after each type's
							' download. For stocks, the global last-complete date also gets the
							' date part.
							goDBCD.LastCompleteDate("US", manSymbolType(nTemp)) = madLastCompleteDate(nTemp)
							If manSymbolType(nTemp) = enuSymbolType.enuStocks Then
								gdStocksLastCompleteDate = madLastCompleteDate(nTemp).Date
							End If
							goDBCD.LastUpdatedDate("US", manSymbolType(nTemp)) = madLastUpdatedDate(nTemp)
						Else
							' In a subscriptions-only run, fundamentals and entitlement dates are
							' written only when OmniScans are entitled.
							If gbOmniScanEntitled Then
								goDBCD.FundamentalsDate("US", manSymbolType(nTemp)) = madFundamentalsDate(nTemp)
								goDBCD.FundamentalsLastUpdated("US", manSymbolType(nTemp)) = madFundamentalsLastUpdated(nTemp)
								goDBCD.LastOmniScanEntitledDate("US", manSymbolType(nTemp)) = madLastUpdatedDate(nTemp)
							End If
						End If

						' Both the server-side update date and the local clock time are stored,
						' and the subscriptions for this type are saved into its symbols database
						' settings.
						goDBCD.SubscriptionsLastUpdated("US", manSymbolType(nTemp), bData) = madLastUpdatedDate(nTemp)
						goDBCD.SubscriptionsLastUpdatedLocalTime("US", manSymbolType(nTemp)) = Now
						maoSubscriptions(nTemp).Save(goDBCD.GetSymbolsDatabase("US", manSymbolType(nTemp)).Settings, bData)

						If bData Then
							For i = 0 To aeFileTypes.Length - 1
								If (abSendToCSI(i)) Then
									' The query starts one minute before the backed-up file's
									' date, so that file is found again. The restore runs only
									' when the latest entry has the same file date but a changed
									' dLastUpdated.
									goDBUpdates.GetFileInfo(aeFileTypes(i), "US", manSymbolType(nTemp), aoFileDef(i).dFileDate.AddMinutes(-1), False, aoFileDefsTemp, nFileCount)
									If nFileCount > 0 AndAlso aoFileDefsTemp(nFileCount - 1).dFileDate = aoFileDef(i).dFileDate AndAlso aoFileDefsTemp(nFileCount - 1).dLastUpdated <> aoFileDef(i).dLastUpdated Then
										' If the current contents load, the new file is deleted,
										' the backup is renamed back to its name, and the loaded
										' data is passed to UpdateData. In every other case the
										' backup file is simply deleted.
										If goDBUpdates.LoadData(aeFileTypes(i), "US", manSymbolType(nTemp), aoFileDef(i).dFileDate, False, abArchiveFlag, oLoadedData) Then
											IO.File.Delete(aoFileDefsTemp(nFileCount - 1).sFileName)
											RenameFile(asCopyToPath(i), aoFileDefsTemp(nFileCount - 1).sFileName, 3)
											goDBUpdates.UpdateData(aeFileTypes(i), "US", manSymbolType(nTemp), aoFileDef(i).dFileDate, aoFileDef(i).bArchive, abArchiveFlag, oLoadedData)
										Else
											IO.File.Delete(asCopyToPath(i))
										End If
									Else
										IO.File.Delete(asCopyToPath(i))
									End If
								End If
							Next
						End If
					End If

					modOTError.Log("DownloadBatch: Completed Symbol Type " & CStr(manSymbolType(nTemp)))
				Next

				' Reached only after all symbol types have been processed; clearing bDistribOpen
				' stops the Finally block from disconnecting a second time.
				modOTError.TraceInfo("Disconnecting from the distribution server...")

				oDistribConn.Disconnect(True)
				bDistribOpen = False
				modOTError.TraceInfo("Disconnect from the distribution server completed.")

			End If

			modOTError.TraceInfo("Disconnecting from the gateway server...")

			' Clearing bGatewayConnected likewise stops a second gateway disconnect in the Finally
			' block.
			oConn.Disconnect()
			bGatewayConnected = False
			modOTError.TraceInfo("Disconnect from the gateway server completed.")

			' Throws only when every attempted type failed. An entitlement failure is rethrown as
			' a CNSException of the same kind so callers can tell it apart; there is no Catch
			' here, so the exception reaches the caller after the Finally block runs.
			If Not bAnySuccess AndAlso oLastError IsNot Nothing Then
				If CNSException.IsNSException(oLastError, enuNSError.enuNotEntitled) Then
					Throw New CNSException(enuNSError.enuNotEntitled, TL("Download failed: ") & oLastError.Message)
				Else
					Throw New ApplicationException(TL("Download failed: ") & oLastError.Message)
				End If
			End If

			' Cancellation is checked once before the history phase and again at the start of each
			' type.
			If bUpdateHistory And Not ProcessIsCancelled() Then
				For nTemp = 0 To mnNumSymbolTypes - 1

					If ProcessIsCancelled() Then Exit For

					If manSymbolType(nTemp) <> -1 Then
						If manSymbolType(nTemp) = enuSymbolType.enuStocks Then
							' For stocks with OmniScans, OmniScans are initialized and the
							' cache-file status callbacks are installed. The inner Finally then
							' resets that status even if the history update throws.
							If gbOmniScanEntitled Then
								If Not bData Then
									goDBCD.FundamentalsDate("US", manSymbolType(nTemp)) = madFundamentalsDate(nTemp)
									goDBCD.FundamentalsLastUpdated("US", manSymbolType(nTemp)) = madFundamentalsLastUpdated(nTemp)
								End If

								modOTError.TraceInfo("Initializing OmniScans, Forced=False...")
								InitializeOmniScans(manSymbolType(nTemp), True, False, False)
								modOTError.TraceInfo("Initialize OmniScans complete.")

								modOTError.TraceInfo("Initializing the cache file message status support...")
								goOneHistoryFile.InitializeStatus(AddressOf OnFileStatus, AddressOf OnFileProgress, AddressOf ProcessIsCancelled, AddressOf EnableCancel)
								modOTError.TraceInfo("Initialize the cache file message status support done.")
							End If

							Try
								modOTError.TraceInfo("Updating history for {0}, OmniScans={1}...", manSymbolType(nTemp).ToString(), gbOmniScanEntitled)
								UpdateHistoryForSymbolType("US", manSymbolType(nTemp), bData, gbOmniScanEntitled, dFileDate(nTemp), madLastUpdatedDate(nTemp))
								modOTError.TraceInfo("Update history for {0} complete.", manSymbolType(nTemp).ToString())
								' The OmniScan entitlement flag is stored only after the history
								' update for stocks returns normally.
								goDBCD.IsEntitledForOmniScan(GetOmniScanProductName(), "US", manSymbolType(nTemp)) = gbOmniScanEntitled
							Finally
								If gbOmniScanEntitled Then
									goOneHistoryFile.ResetUserStatus()
								End If
							End Try
						Else
							modOTError.TraceInfo("Updating history for {0}, OmniScans={1}...", manSymbolType(nTemp).ToString(), gbOmniScanEntitled)
							' Non-stock types are always updated with OmniScans off.
							UpdateHistoryForSymbolType("US", manSymbolType(nTemp), bData, False, dFileDate(nTemp), madLastUpdatedDate(nTemp))
							modOTError.TraceInfo("Update history for {0} complete.", manSymbolType(nTemp).ToString())
						End If

						' Only entries for processed types are written, so skipped (-1) entries
						' keep whatever the caller put there. The values are the class-level flags
						' as they stand after this type's update.
						abSymbolsDBUpdated(nTemp) = mbSymbolsDBUpdated
						abFieldsListUpdated(nTemp) = mbFieldsUpdated

					End If
				Next
			End If

			' On normal completion the progress bars are set to 100 and the form is closed.
			If Not moFrm Is Nothing Then
				moFrm.SetProgressFile(100)
				moFrm.SetProgressOverall(100)
				moFrm.Terminate()
				moFrm = Nothing
			End If

		Finally
			' The mutex is released and any connection still flagged open is closed, whether the
			' run ended normally, returned early inside the Try, or threw.
			If Not oMutex Is Nothing Then
				oMutex.ReleaseMutex()
			End If
			If bDistribOpen Then
				oDistribConn.Disconnect(True)
			End If
			If bGatewayConnected Then
				oConn.Disconnect()
			End If
		End Try

		' The result reports whether anything was downloaded, not whether the history update ran.
		Return bDidDownload

	End Function

	'************************************************************************
	' QuotesLastUpdated
	'************************************************************************
	Function QuotesLastUpdated(ByVal sCountry As String, ByVal nSymbolType As enuSymbolType) As Date Implements IOmniDataBatchDownload.QuotesLastUpdated
		Dim sSubErrDescription As String

		sSubErrDescription = String.Empty

		Try
			' Returns the fixed date 1/1/1900 when goDBCD is missing or the database for this
			' country and type is not installed.
			If (goDBCD Is Nothing) OrElse (goDBCD.IsDatabaseInstalled(sCountry, nSymbolType, True) = False) Then
				Return #1/1/1900#
			Else
				Return goDBCD.LastUpdatedDate(sCountry, nSymbolType)
			End If

		Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sSubErrDescription)
			' A filtered exception is logged, and the function then returns the default Date
			' value.
			modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSubErrDescription, False)
		End Try

	End Function

	Function SubscriptionsLastUpdated(ByVal sCountry As String, ByVal nSymbolType As enuSymbolType, ByVal bData As Boolean) As Date Implements IOmniDataBatchDownload.SubscriptionsLastUpdated
		'Returns:
		'Description:
		' Return the date the subscriptions were last updated.
		'Notes:
		Dim sSubErrDescription As String

		sSubErrDescription = String.Empty

		Try
			' Uses the same 1/1/1900 result as QuotesLastUpdated when the database is missing or
			' not installed.
			If goDBCD Is Nothing OrElse goDBCD.IsDatabaseInstalled(sCountry, nSymbolType, True) = False Then
				Return #1/1/1900#
			Else
				' bData chooses between the data and the subscriptions-only timestamp that
				' DownloadBatch stores.
				Return goDBCD.SubscriptionsLastUpdatedDate(sCountry, nSymbolType, bData)
			End If

		Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sSubErrDescription)
			modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSubErrDescription, False)
		End Try

	End Function

	Public Function GetSubscriptions(ByVal sCountry As String, ByVal nSymbolType As enuSymbolType, ByVal bData As Boolean) As CSubscriptionCollection
		'Returns:
		'Description:
		' Get the subscriptions.


		Dim oSubs As CSubscriptionCollection
		Dim oDB As CClientDatabase
		Dim sSubErrDescription As String

		sSubErrDescription = String.Empty

		Try
			' The collection is created first, so a missing or uninstalled database yields an
			' empty collection rather than Nothing.
			oSubs = New CSubscriptionCollection

			If goDBCD Is Nothing OrElse goDBCD.IsDatabaseInstalled(sCountry, nSymbolType, True) = False Then
				Return oSubs
			End If

			'Fill the collection
			oDB = goDBCD.GetSymbolsDatabase(sCountry, nSymbolType)
			' When no symbols database is returned, the empty collection is returned unchanged.
			If Not oDB Is Nothing Then
				oSubs.Load(oDB.Settings, bData)
			End If

			Return oSubs

		Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sSubErrDescription)
			' If the filter accepts an exception, it is logged and the function returns Nothing
			' instead of a collection.
			modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSubErrDescription, False)
		End Try

	End Function

End Class
