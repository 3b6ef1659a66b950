' Implements the OmniData batch-download interface: it keeps the data path and account, checks
' whether each symbol type's database is installed, and downloads single symbols or whole batches.
' Initialize must run first; it sets the global root path and globals and marks the object ready.
' DownloadSymbol refuses to work until then. InitializeSymbolType offers installation, runs
' history maintenance when too many quote date files exist, and then initializes the cache. The
' constructor makes the newest instance the global goOmniDataDownload, and mbOmniDataFeedCurrent
' and mbUserAbort are shared by several methods. Most public methods catch errors with
' ShowErrorMessage and return their default value.
Option Strict Off
Option Explicit On

Imports VTUtility80.FileDatabase
Imports GalteRix.modNSDataStorage
Imports VCheck.modGlobals
Imports VTUtility80.modUtilityMain
Imports VTUtility80.modFile
Imports VTUtility80.XML
Imports GalteRix.DownloadHelpToolTipImpl


<ComClass("E0FE5A00-797F-4430-8788-1105C3809421", "6129058F-F44D-488E-9A7E-DD551D4E29F2", "84EB6374-BB21-4551-979D-135FA33B0FD5")>
Partial Public Class CBatchDownload
	Implements VTBase80.IOmniDataBatchDownload

	Public Event DownloadStatus As DownloadStatusEventHandler
	''' <summary>
	''' Once Initialize has run, this always ends with a backslash.
	''' </summary>
	Private msDataPath As String
	Private msUser As String
	Private msPassword As String
	''' <summary>
	''' Set only as the last step of a successful Initialize. While it is False, DownloadSymbol
	''' fails and Terminate returns at once.
	''' </summary>
	Private mbInitialized As Boolean

	''' <summary>
	''' Shared fields, not constants, so they can be changed at run time. Maintenance starts at
	''' their sum: 35 + 15 = 50 quote date files.
	''' </summary>
	Public Shared MAX_NUM_QUOTE_FILES As Integer = 35
	Public Shared NUM_QUOTE_FILES_MARGIN As Integer = 15
	''' <summary>
	''' Set once CheckDataInstallStatus has offered an install, so InitializeSymbolType does not
	''' offer it again.
	''' </summary>
	Private mbDataNotInstalledShown As Boolean

	'If HTTP Code 400 displynow=true and user wants to try to download anyway
	Private mbDownloadEvenNotCurrent As Boolean

	Public ReadOnly Property IsOmniDataCurrentFeed() As Boolean Implements VTBase80.IOmniDataBatchDownload.IsOmniDataCurrentFeed
		Get
			' Any error jumps to ehExit and the property returns False.
			On Error GoTo ehExit
			IsOmniDataCurrentFeed = mbOmniDataFeedCurrent
			Exit Property
ehExit:
		End Get
	End Property

	'IsOmniDataCurrentFeed

	Friend Sub SetOmniDataCurrentFeedFlag(ByVal bCurrent As Boolean)
		' CheckDataInstallStatus also overwrites this flag, with its caller's value.
		mbOmniDataFeedCurrent = bCurrent
	End Sub
	'SetOmniDataCurrentFeedFlag
	Public Sub New()
		MyBase.New()
		' Registers this instance globally, so the most recently constructed one is the one the
		' globals see.
		goOmniDataDownload = Me
	End Sub
	Public Sub Initialize(ByVal sDataPath As String, ByVal sUser As String, ByVal sPassWord As String, ByVal bMaintenance As Boolean) Implements VTBase80.IOmniDataBatchDownload.Initialize
		On Error GoTo ehExit

		' Runs before any field is overwritten, so a repeated Initialize goes through Terminate
		' first.
		Terminate()

		msDataPath = sDataPath
		' An empty path makes Chars(-1) fail; ehExit then shows the error and mbInitialized stays
		' False. Example: "C:\Data" becomes "C:\Data\".
		If msDataPath.Chars(msDataPath.Length - 1) <> "\" Then
			msDataPath = msDataPath & "\"
		End If

		msUser = sUser
		msPassword = sPassWord
		' OmniData is the current feed once the data settings name its account.
		SetOmniDataCurrentFeedFlag(Len(sUser) > 0)

		' Assigned before InitializeGlobals so that the root path is already in place when that
		' call runs.
		gsRootPath = msDataPath
		InitializeGlobals(True, bMaintenance, False)
		mbInitialized = True

ExitProc:
		Exit Sub

ehExit:
		ShowErrorMessage()
		Resume ExitProc
	End Sub

	'------------------------------------------------------------
	'  InitializeSymbolType
	'
	'  This function should be called by the application after calling
	'  to set a symbol type active and to do any required maintenance
	'  on the data files
	'------------------------------------------------------------
	Public Sub InitializeSymbolType(ByVal nSymbolType As VTBase80.enuSymbolType,
									ByVal bAutomatic As Boolean) Implements VTBase80.IOmniDataBatchDownload.InitializeSymbolType
		On Error GoTo ehExit

		Dim lSymbolTypes() As VTBase80.enuSymbolType
		Dim lCompactSymbolTypes() As Boolean
		Dim lVerifySymbolTypes() As Boolean

		' Single-element arrays, because UpdateHistory takes arrays plus a count, and the count
		' here is 1.
		ReDim lSymbolTypes(0)
		ReDim lCompactSymbolTypes(0)
		ReDim lVerifySymbolTypes(0)

		' Without goDBCD everything is skipped, including InitializeCache.
		If goDBCD Is Nothing Then GoTo ExitProc

		If Not mbDataNotInstalledShown Then
			CheckDataInstallStatus("US", nSymbolType, mbOmniDataFeedCurrent)
		End If

		' The install check passes True here, while DownloadBatch passes False.
		If Not goDBCD.IsDatabaseInstalled("US", nSymbolType, True) Then GoTo ExitProc
		' Example: with the defaults, 50 or more quote date files trigger maintenance for this
		' type.
		If MustCompactHistory("US", nSymbolType, NUM_QUOTE_FILES_MARGIN) Then
			Dim nScanStatus As enuOmniScanStatus
			Dim bDoMaint As Boolean

			' Automatic calls skip the prompt and always run maintenance.
			If bAutomatic Then
				bDoMaint = True
			Else
				bDoMaint = MsgBox(TL("OmniData must perform some periodic data maintenance tasks." & vbNewLine & "Selecting Yes may take a significant amount of time to process if you haven’t updated your data in several months." & vbNewLine & "If you select No you can update your data later at a time of your convenience." & vbNewLine & "Do you want to run these data maintenance tasks now?"), MsgBoxStyle.Question + MsgBoxStyle.YesNo, TL("OmniData Maintenance")) = MsgBoxResult.Yes
			End If

			If bDoMaint Then
				nScanStatus = COmniScans.GetOmniScanStatus(goDBCD.GetSymbolsDatabase("US", nSymbolType))
				lCompactSymbolTypes(0) = True
				' History is verified only when the OmniScan status is enuOK, but it is always
				' compacted.
				lVerifySymbolTypes(0) = (nScanStatus = enuOmniScanStatus.enuOK)
				lSymbolTypes(0) = nSymbolType
				UpdateHistory(lSymbolTypes, lCompactSymbolTypes, lVerifySymbolTypes, 1, False, False, False)
			End If
		End If

		' Reached whether or not maintenance ran, but not when the database is not installed.
		InitializeCache(nSymbolType)

ExitProc:
		Exit Sub

ehExit:
		ShowErrorMessage()
		Resume ExitProc
	End Sub
	Public Sub CheckDataInstallStatus(ByVal sCountry As String,
										ByVal nSymbolType As VTBase80.enuSymbolType,
										ByVal bUsingOmniDataFeed As Boolean) Implements VTBase80.IOmniDataBatchDownload.CheckDataInstallStatus
		On Error GoTo ehExit

		Dim oSymbolDatabase As VTBase80.INSLoadSave
		Dim sCountrySymbolsDB As String
		Dim lSymbolTypes() As VTBase80.enuSymbolType
		Dim bInstalledAny As Boolean
		Dim l As Integer
		Dim bFullHistInstalled As Boolean

		' A new CLSNSData is used only to ask whether each symbol type is installed.
		oSymbolDatabase = New CLSNSData

		mbOmniDataFeedCurrent = bUsingOmniDataFeed

		sCountrySymbolsDB = goGlobals.goIni.LoadData("Options", "CountrySymbolsDB", "US")
		'UPGRADE Adjust for US default database when foreign exchanges option
		'is uninstalled.
		If Not mbOmniDataFeedCurrent Then
			If sCountrySymbolsDB <> "US" Then
				GoTo ExitProc
			End If
		End If

		' The method returns early only when all three DontAsk flags are True. If any one is
		' False, the checks continue.
		If VCheck.CIni.LoadStringBooleanFromIni(gsDalrizaINI, "OmniData", "DontAskToInstall", False) Then
			If VCheck.CIni.LoadStringBooleanFromIni(gsDalrizaINI, "OmniData", "DontAskToInstallOptionsV2", False) Then
				If VCheck.CIni.LoadStringBooleanFromIni(gsDalrizaINI, "OmniData", "DontAskToInstallFutures", False) Then
					GoTo ExitProc
				End If
			End If
		End If

		' -1 checks two types, the value 1 and enuFutures. Any other value checks just that type.
		If nSymbolType = -1 Then
			ReDim lSymbolTypes(1)
			lSymbolTypes(0) = 1
			lSymbolTypes(1) = VTBase80.enuSymbolType.enuFutures
		Else
			ReDim lSymbolTypes(0)
			lSymbolTypes(0) = nSymbolType
		End If
		AdjustSymbolTypes(lSymbolTypes, lSymbolTypes.Length)

		For l = 0 To lSymbolTypes.Length - 1
			If oSymbolDatabase.IsInstalled(lSymbolTypes(l), False) Then
				bInstalledAny = True

				' For -1, one installed type is enough, and the history check is skipped.
				If nSymbolType = -1 Then Exit For

				bFullHistInstalled = IsFullHistoryInstalled(sCountry, nSymbolType)

				' A forced history install offers the install again, with the last argument True.
				If ForceInstallHistory(sCountry, lSymbolTypes(l), bFullHistInstalled) Then
					CheckInstallSymbolType(sCountry, nSymbolType, bUsingOmniDataFeed, True)
				End If
			End If
		Next

		' If nothing is installed, the install of the requested type is offered. Otherwise, if
		' Options Module 2 is authorized but options are not installed, the options install is
		' offered. Both cases set the shown flag.
		If Not bInstalledAny Then
			CheckInstallSymbolType(sCountry, nSymbolType, bUsingOmniDataFeed, False)
			mbDataNotInstalledShown = True
		ElseIf goSecurity.AuthorizedOptionsModule2 AndAlso Not oSymbolDatabase.IsInstalled(VTBase80.enuSymbolType.enuOptions, False) Then
			CheckInstallSymbolType(sCountry, VTBase80.enuSymbolType.enuOptions, bUsingOmniDataFeed, False)
			mbDataNotInstalledShown = True
		End If

ExitProc:
		Exit Sub

ehExit:
		ShowErrorMessage()
		Resume ExitProc
	End Sub

	'------------------------------------------------------------
	'  RefreshSymbolType
	'
	'  This function should be called whenever a symbol type becomes
	'  active prior to making requests for any symbol in that type to make
	'  sure the cache has been appropriately refreshed
	'------------------------------------------------------------
	Public Sub Refresh(ByVal nSymbolType As VTBase80.enuSymbolType) Implements VTBase80.IOmniDataBatchDownload.Refresh
		On Error GoTo ehExit

		RefreshCache(nSymbolType, True)

ExitProc:
		Exit Sub

ehExit:
		ShowErrorMessage()
		Resume ExitProc
	End Sub
	'------------------------------------------------------------
	'  IsOptionableSymbol
	'------------------------------------------------------------
	Public Function IsOptionableSymbol(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As VTBase80.enuSymbolType, ByRef bOptionable As Boolean) As Boolean Implements VTBase80.IOmniDataBatchDownload.IsOptionableSymbol
		On Error GoTo ehExit

		IsOptionableSymbol = False

ExitProc:
		Exit Function

ehExit:
		ShowErrorMessage()
		Resume ExitProc
	End Function

	'----------------------------------------------------------------------
	' MustCompactHistory
	'
	'----------------------------------------------------------------------
	Private Function MustCompactHistory(ByVal sCountry As String, ByVal nSymbolTypes As VTBase80.enuSymbolType, ByVal nMargin As Integer) As Boolean
		'This is only checking one symbol type
		Dim lNumDateFiles As Integer
		' Reads the count of quote date files for "US" into lNumDateFiles by reference. The
		' sCountry argument is not used for this.
		goDBUpdates.GetFileInfo(enuFileType.enuQuote, "US", nSymbolTypes, #1/1/1970#, False, Nothing, lNumDateFiles)

		MustCompactHistory = (lNumDateFiles >= MAX_NUM_QUOTE_FILES + nMargin)
	End Function

	Public Sub Terminate() Implements VTBase80.IOmniDataBatchDownload.Terminate
		On Error GoTo ehExit

		If Not mbInitialized Then Exit Sub

ExitProc:
		Exit Sub

ehExit:
		ShowErrorMessage()
		Resume ExitProc
	End Sub

	Public Sub EditSettings(ByVal sIniPath As String) Implements VTBase80.IOmniDataBatchDownload.EditSettings
		On Error GoTo ehExit

		Dim oProxySettings As CProxySettings
		Dim oIni As VCheck.CIni

		' Proxy settings are loaded from, then edited in, the same INI section. Both normal exit
		' and error paths reach ExitProc, so oIni is disposed either way.
		oProxySettings = New CProxySettings
		oIni = New VCheck.CIni(sIniPath, "Ini")

		oProxySettings.Load(oIni, INISECTIONPROXY)
		oProxySettings.EditSettings(oIni, INISECTIONPROXY)


ExitProc:
		If oIni IsNot Nothing Then oIni.Dispose()
		Exit Sub

ehExit:
		ShowErrorMessage()
		Resume ExitProc
	End Sub

	Public Function DownloadSymbol(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As VTBase80.enuSymbolType) As Boolean Implements VTBase80.IOmniDataBatchDownload.DownloadSymbol
		On Error GoTo ehExit

		Dim tsSymbol As TypeSymbol
		' Clears any abort left over from an earlier operation.
		mbUserAbort = False

		If Not mbInitialized Then
			' Under On Error this throw goes to ehExit: the error is shown and the function
			' returns False.
			Throw New CNSException(enuNSError.enuNotInitialized, "Batch Download Component Not Initialized.")
		Else
			' The install check is skipped in FL-only mode, for MG symbols and for mutual funds.
			' Otherwise an uninstalled US database returns False without downloading.
			If Not goGlobals.DownloadFLSymbolsOnly Then
				If Not IsMGSymbol(sSymbol) Then
					'NOTE: Always calls as if the request is for US
					If nSymbolType <> VTBase80.enuSymbolType.enuMutualFunds Then
						If Not goDBCD.IsDatabaseInstalled("US", nSymbolType, True) Then GoTo ExitProc
					End If
				End If
			End If
		End If

		' Converted to the vendor's form before the TypeSymbol is built, so both downloads below
		' use that form.
		sSymbol = VendorSymbol(sSymbol, sCountry, sExchange, nSymbolType)

		Dim bDownloaded As Boolean = False
		tsSymbol = New TypeSymbol(sSymbol, sCountry, sExchange, nSymbolType)
		bDownloaded = DownloadSymbolInternal(tsSymbol)


		If goSecurity.AuthorizedOptionsModule2 Then
			' Or evaluates both sides, so options data is updated even when the main download
			' failed. The result is True if either one succeeded.
			bDownloaded = bDownloaded Or goOptionsDataManager.UpdateOptionable(tsSymbol.sSymbol, tsSymbol.sCountry, tsSymbol.sExchange, tsSymbol.nType, True, True, False)
		End If

		DownloadSymbol = bDownloaded

ExitProc:
		Exit Function

ehExit:
		ShowErrorMessage()
		Resume ExitProc
	End Function

	Public Function DownloadBatch(ByVal nWndParent As Integer, ByVal bSilent As Boolean, ByRef anSymbolType() As VTBase80.enuSymbolType, ByVal nNumSymbolTypes As Integer, ByVal bData As Boolean, ByRef abSymbolsDBUpdated() As Boolean, ByRef abFieldsListUpdated() As Boolean) As Boolean Implements VTBase80.IOmniDataBatchDownload.DownloadBatch
		Dim nNumValidSymbolTypes As Integer
		Dim ladEnded() As Date
		Dim ladSubscribed() As Date
		Dim dtFundamentalsEOM() As Date
		Dim dtFundamentalsUpdated() As Date
		Dim natSymbolTypes() As VTBase80.enuSymbolType
		Dim lSubscriptions() As CSubscriptionCollection
		Dim bSuccess As Boolean
		Dim bUpdated As Boolean
		Dim lIndex As Integer

		Try
			' Reset for every batch, so state from an earlier call does not carry over.
			mbGuessUpdate = True
			mbForceUpdate = False
			mbMaintenance = False
			mbUserAbort = False

			'always makes a batch operation
			Const bBATCH As Boolean = True

			AdjustSymbolTypes(anSymbolType, nNumSymbolTypes)

			' All arrays are sized to the caller's count, so each index lines up with
			' anSymbolType. A count of 0 gives empty arrays and an early exit.
			ReDim ladEnded(nNumSymbolTypes - 1)
			ReDim ladSubscribed(nNumSymbolTypes - 1)
			ReDim dtFundamentalsEOM(nNumSymbolTypes - 1)
			ReDim dtFundamentalsUpdated(nNumSymbolTypes - 1)
			ReDim lSubscriptions(nNumSymbolTypes - 1)
			ReDim natSymbolTypes(nNumSymbolTypes - 1)
			' The ByRef result arrays are replaced and start with every entry False.
			ReDim abSymbolsDBUpdated(nNumSymbolTypes - 1)
			ReDim abFieldsListUpdated(nNumSymbolTypes - 1)

			For lIndex = 0 To nNumSymbolTypes - 1
				abSymbolsDBUpdated(lIndex) = False
				abFieldsListUpdated(lIndex) = False

				'UPGRADE Verify if symboltype is installed.
				'UPGRADE Set symboltype to null if it isn't.
				If goDBCD.IsDatabaseInstalled("US", anSymbolType(lIndex), False) Then
					natSymbolTypes(lIndex) = anSymbolType(lIndex)

					' For data downloads, the complete and updated dates come from the database.
					' For subscription-only runs, the subscriptions date fills both.
					If bData Then
						ladEnded(lIndex) = goDBCD.LastCompleteDate("US", anSymbolType(lIndex))
						ladSubscribed(lIndex) = goDBCD.LastUpdatedDate("US", anSymbolType(lIndex))
					Else
						ladSubscribed(lIndex) = goDBCD.SubscriptionsLastUpdatedDate("US", anSymbolType(lIndex), False)
						ladEnded(lIndex) = ladSubscribed(lIndex)
					End If

					dtFundamentalsEOM(lIndex) = goDBCD.FundamentalsDate("US", anSymbolType(lIndex))
					dtFundamentalsUpdated(lIndex) = goDBCD.FundamentalsLastUpdated("US", anSymbolType(lIndex))

					lSubscriptions(lIndex) = New CSubscriptionCollection
					lSubscriptions(lIndex).Load(goDBCD.GetSymbolsDatabase("US", anSymbolType(lIndex)).Settings, bData)

					nNumValidSymbolTypes += 1
				Else
					' -1 marks a type that is not installed, while its slot stays in place.
					natSymbolTypes(lIndex) = -1
				End If
			Next

			If nNumValidSymbolTypes = 0 Then
				' With no installed type, the Finally block runs and the function returns False.
				GoTo ExitProc
			End If

			' The call receives both the full slot count and the installed count, since the arrays
			' hold -1 gaps.
			bUpdated = DownloadBatch(
									New IntPtr(nWndParent),
									msUser,
									msPassword,
									natSymbolTypes,
									nNumSymbolTypes,
									nNumValidSymbolTypes,
									ladEnded,
									ladSubscribed,
									dtFundamentalsEOM,
									dtFundamentalsUpdated,
									lSubscriptions,
									abSymbolsDBUpdated,
									abFieldsListUpdated,
									bBATCH, bSilent, bData)

			' A subscription-only run that gets here records Entitled=True.
			If Not bData Then
				VCheck.CIni.SaveStringToIni(gsDalrizaINI, "Subscriptions", "Entitled", "True")
			End If

			DownloadBatch = bUpdated

		Catch oEx As CNSException
			'UPGRADE Check for not entitled.  This sucks.
			If bData Or oEx.ErrorCode <> enuNSError.enuNotEntitled Then
				LogException(oEx, False)

				If moFrm IsNot Nothing Then
					moFrm.EnableAutoCloseTimer(True)
				End If

				' Account, password and entitlement errors report a failed login with bSuccess
				' False. Other errors report a general error with bSuccess equal to bSilent.
				If oEx.ErrorCode = enuNSError.enuAccountViolation _
						Or oEx.ErrorCode = enuNSError.enuInvalidUserPassword _
						Or oEx.ErrorCode = enuNSError.enuNotEntitled Then
					DownloadStatusNotify(enuDownloadStatus.enuLoginFailed, oEx.Message)
					bSuccess = False
				Else
					DownloadStatusNotify(enuDownloadStatus.enuError, oEx.Message)
					bSuccess = bSilent
				End If
				CheckException(oEx, bSuccess, False, "OmniData Error")
			Else
				Log("Updating subscriptions: Not entiled for OmniScan or any other subscription")
				VCheck.CIni.SaveStringToIni(gsDalrizaINI, "Subscriptions", "Entitled", "False")
				If moFrm IsNot Nothing Then
					moFrm.Terminate()
					moFrm = Nothing
				End If
			End If
			DownloadBatch = False
		Catch oEx As Net.Sockets.SocketException
			LogException(oEx, False)

			If moFrm IsNot Nothing Then
				moFrm.EnableAutoCloseTimer(True)
			End If

			' Socket failures are reported to listeners as an internet problem.
			DownloadStatusNotify(enuDownloadStatus.enuInternetProblem, oEx.Message)
			CheckException(oEx, bSilent, False, "OmniData Error")

			DownloadBatch = False
		Catch oEx As Exception
			LogException(oEx, False)

			If moFrm IsNot Nothing Then
				moFrm.EnableAutoCloseTimer(True)
			End If

			DownloadStatusNotify(enuDownloadStatus.enuError, TL("Download failed: %1", oEx.Message))
			CheckException(oEx, bSilent, False, "OmniData Error")

			DownloadBatch = False
		Finally
			' Runs on every exit path, including the early exit, so no abort request outlives the
			' batch.
			mbUserAbort = False
		End Try

ExitProc:
		Exit Function

	End Function
End Class
