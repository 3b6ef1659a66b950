' Installs and checks OmniData history, and holds the small helper types of the batch download.
' InstallHistory picks a package address from Database\VTWeb.INI through GetInstallURL and fetches
' it with DownloadFile. DownloadFile's pump loop reads a CDownloadStatus that the WebClient
' callbacks DownloadProgress and DownloadComplete fill in. InstallHistory then runs the package to
' its end and reloads the data path and globals. SetHistoryForcedDate copies the web INI's force
' date for each chosen set into gsDalrizaINI, and ForceInstallHistory later compares the two to
' decide whether a reinstall is due. mbUserAbort is shared between DownloadFile and
' AbortDownloadDalriza, the callback handed to the progress form.
Imports System.IO
Imports System.Net
Imports System.Threading
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports VTUtility80
Imports VTBase80

Partial Public Class CBatchDownload
    Implements VTBase80.IOmniDataBatchDownload

    Partial Private Class CMultiBars
        ''' <summary>
        ''' Bars of one symbol in a growable array; nCapacity is both the starting length and the
        ''' step AddBar grows by. With nCapacity 0 the array starts empty, since ReDim takes an
        ''' upper bound of -1.
        ''' </summary>
        Public Sub New(ByVal tSymbol As TypeSymbol, ByVal nCapacity As Integer)
            mtSymbol = tSymbol
            mnCapacity = nCapacity
            mnNumBars = 0

            ReDim matBars(nCapacity - 1)
        End Sub

        Public ReadOnly Property Symbol() As TypeSymbol
            Get
                Return mtSymbol
            End Get
        End Property

        Public ReadOnly Property NumBars() As Integer
            Get
                Return mnNumBars
            End Get
        End Property

        ''' <summary>
        ''' The whole backing array is returned, including unused slots past NumBars, so callers
        ''' must read only the first NumBars entries.
        ''' </summary>
        Public ReadOnly Property Bars() As TypeBar()
            Get
                Return matBars
            End Get
        End Property

        ''' <summary>
        ''' Appends a bar and grows the array when it is full. With capacity 10 and 10 bars held,
        ''' ReDim Preserve to upper bound 20 leaves room for 21; with capacity 0 each add grows it
        ''' by one slot.
        ''' </summary>
        Public Sub AddBar(ByVal tBar As TypeBar, ByVal bSort As Boolean)
            If mnNumBars >= matBars.Length Then
                ReDim Preserve matBars(mnNumBars + mnCapacity)
            End If

            matBars(mnNumBars) = tBar
            mnNumBars += 1

            ' Only the filled range 0 to mnNumBars-1 is sorted, so the empty slots at the end
            ' never move in front of real bars; Array.Sort orders them by TypeBar's own
            ' comparison.
            If bSort Then If mnNumBars > 0 Then Array.Sort(matBars, 0, mnNumBars)
        End Sub
    End Class

    Partial Private Class CASyncStateHistUpdate
        Inherits CNSAsyncResult

        ''' <summary>
        ''' Async result that records the symbol type, the data flag, the share of overall progress
        ''' and the date an asynchronous history update is for; all of these are fixed at
        ''' construction.
        ''' </summary>
        Public Sub New(ByVal oState As Object, ByVal oCallback As AsyncCallback, ByVal nSymbolType As enuSymbolType, ByVal bData As Boolean, ByVal dProgressFraction As Double, ByVal dUpdateDate As Date)
            MyBase.New(oState, oCallback)

            mnSymbolType = nSymbolType
            mbData = bData
            mdProgressFraction = dProgressFraction
            mdUpdateDate = dUpdateDate
        End Sub

        Public ReadOnly Property SymbolType() As enuSymbolType
            Get
                Return mnSymbolType
            End Get
        End Property

        Public ReadOnly Property Data() As Boolean
            Get
                Return mbData
            End Get
        End Property

        Public ReadOnly Property ProgressFraction() As Double
            Get
                Return mdProgressFraction
            End Get
        End Property

        Public ReadOnly Property UpdateDate() As Date
            Get
                Return mdUpdateDate
            End Get
        End Property

        Public Sub Dispose()

        End Sub

    End Class

    Partial Private Class CASyncStateDownloadDalriza
        Inherits CNSAsyncResult

        ''' <summary>
        ''' Async state of one type's download: the connections to use, its progress share and its
        ''' starting progress. Status starts as enuDone until it is set, and Result holds the
        ''' download's outcome once it is assigned.
        ''' </summary>
        Public Sub New(ByVal nSymbolType As enuSymbolType, ByVal oGateConn As CGatewayConn, ByVal oDistrConn As CDistributionConn, ByVal dProgressFraction As Double, ByVal nProgressInitial As Integer, ByVal oCallback As AsyncCallback, ByVal oState As Object)
            MyBase.New(oState, oCallback)

            mnSymbolType = nSymbolType
            moGateConn = oGateConn
            moDistrConn = oDistrConn
            mnStatus = enuTransferStatus.enuDone
            mdProgressFraction = dProgressFraction
            mnProgressInitial = nProgressInitial
        End Sub

        ''' <summary>
        ''' Only the result is released; the connection objects passed to the constructor are left
        ''' as they are.
        ''' </summary>
        Public Sub Dispose()
            'Release reference to result
            moResult = Nothing
        End Sub

#Region " Properties "
        Public Property Result() As CDistributionConn.CDownloadQuoteFilesResult
            Get
                Return moResult
            End Get
            Set(ByVal value As CDistributionConn.CDownloadQuoteFilesResult)
                moResult = value
            End Set
        End Property

        Public Property Status() As enuTransferStatus
            Get
                Return mnStatus
            End Get
            Set(ByVal Value As enuTransferStatus)
                mnStatus = Value
            End Set
        End Property

        Public ReadOnly Property DownloadPath() As String
            Get
                Return msDownloadPath
            End Get
        End Property

        Public ReadOnly Property GateConn() As CGatewayConn
            Get
                Return moGateConn
            End Get
        End Property

        Public ReadOnly Property DistrConn() As CDistributionConn
            Get
                Return moDistrConn
            End Get
        End Property

#End Region

    End Class

    Partial Private Class CDownloadStatus
    End Class

    'Installs historic data using the OmniData install package
    Private Function InstallHistory(ByVal sCountry As String, ByVal nSymbolType As enuSymbolType, ByVal bOutdated As Boolean, ByVal bFull As Boolean, ByVal bStocks As Boolean, ByVal bFunds As Boolean, ByVal bOptionableV2 As Boolean) As Boolean
        ' With no set chosen there is nothing to install, and that counts as success.
        If (Not bStocks) And (Not bFunds) And (Not bOptionableV2) Then Return True

        'Download the OmniData package
        Dim sURL As String = GetInstallURL(bFull, bStocks, bFunds, bOptionableV2)

        ' The package always goes to the same file name under Downloads, and the Finally block
        ' below removes it whether the install succeeds, fails or throws.
        If Not Directory.Exists(AppPath & "\Downloads\") Then Directory.CreateDirectory(AppPath & "\Downloads\")
        Dim sFile As String = AppPath & "\Downloads\OmniDataPackage.exe"

        ' The progress title tells options modeling data apart only by nSymbolType; the package
        ' itself is chosen by the flags, not by the type.
        Try
            'Download the installation package
            If Not DownloadFile(TIIf(nSymbolType = enuSymbolType.enuSymbolOptionableV2, TL("Downloading Options Modeling Data..."), TL("Downloading OmniData History...")), sURL, sFile) Then
                MsgBox(TL("Failed to download the OmniData install package."), MsgBoxStyle.Exclamation, TL("OmniData Download Error"))
                Return False
            End If
            ' A download reported as complete can still leave no file or an empty one, so both
            ' cases are checked before the file is run.
            If Not File.Exists(sFile) OrElse FileLen(sFile) = 0 Then
                MsgBox(TL("Failed to download the OmniData install package."), MsgBoxStyle.Exclamation, TL("OmniData Download Error"))
                Return False
            End If

            'Wait until the install package has terminated
            Dim oProcess As Process = Process.Start(sFile, "/runfromot /ByPassAnyProcessRunning")
            ' WaitForExit blocks until the installer ends, so the new files are in place before
            ' the path is reloaded. Only an outdated install then records the force date, which
            ' makes ForceInstallHistory return False until the web INI carries a newer date.
            oProcess.WaitForExit()

            'Mark the history for forced installation
            If bOutdated Then SetHistoryForcedDate(sCountry, bStocks, bFunds, bOptionableV2, bFull)

            'Re-initialize Dalriza to reload historical data paths
            gsRootPath = CIni.LoadStringFromIni(gsDalrizaINI, "OmniData", "Path", msDataPath)
            ' The data path is read back from gsDalrizaINI after the install, and the current
            ' msDataPath is kept when the key is absent.
            msDataPath = gsRootPath
            ' A trailing backslash is kept so that later file names can be appended directly:
            ' "C:\Data" becomes "C:\Data\".
            If msDataPath.Substring(msDataPath.Length - 1) <> "\" Then msDataPath &= "\"
            ' Reinitializing the globals makes the rest of the program use the reloaded path.
            InitializeGlobals(True, mbMaintenance, True)

            Return True

        Finally
            'Delete the installation package
            If File.Exists(sFile) Then
                Try
                    File.Delete(sFile)
                Catch ex As Exception
                    ' A failed delete is only logged, so it never replaces the function's result
                    ' or an exception already on its way out.
                    Log("Failed to delete the OmniData package file {0}: {1}", sFile, ex.Message)
                End Try
            End If
        End Try
    End Function

    ''' <summary>
    ''' Builds the INI key from the chosen sets, widest combination first. Stocks, funds and options
    ''' give "StocksFundsOptionableFull" or "...Small"; stocks with options give
    ''' "StocksOptionables..."; options alone give "OptionablesV2...". No set chosen, or a missing
    ''' key, gives "".
    ''' </summary>
    Private Function GetInstallURL(ByVal bFullInstall As Boolean, ByVal bStocks As Boolean, ByVal bFunds As Boolean, ByVal bOptionablesV2 As Boolean) As String
        Dim sINI As String = AppPath & "\Database\VTWeb.INI"
        If bStocks And bFunds And bOptionablesV2 Then Return CIni.LoadStringFromIni(sINI, "OmniData", "StocksFundsOptionable" & TIIf(bFullInstall, "Full", "Small"), "")
        If bStocks And bFunds Then Return CIni.LoadStringFromIni(sINI, "OmniData", "StocksFunds" & TIIf(bFullInstall, "Full", "Small"), "")
        If bStocks And bOptionablesV2 Then Return CIni.LoadStringFromIni(sINI, "OmniData", "StocksOptionables" & TIIf(bFullInstall, "Full", "Small"), "")
        If bFunds And bOptionablesV2 Then Return CIni.LoadStringFromIni(sINI, "OmniData", "FundsOptionables" & TIIf(bFullInstall, "Full", "Small"), "")

        If bStocks Then Return CIni.LoadStringFromIni(sINI, "OmniData", "Stocks" & TIIf(bFullInstall, "Full", "Small"), "")
        If bFunds Then Return CIni.LoadStringFromIni(sINI, "OmniData", "Funds" & TIIf(bFullInstall, "Full", "Small"), "")
        If bOptionablesV2 Then Return CIni.LoadStringFromIni(sINI, "OmniData", "OptionablesV2" & TIIf(bFullInstall, "Full", "Small"), "")

        Return ""
    End Function

    'Stores in the local Dalriza INI that the history will be forced to re-install
    Private Sub SetHistoryForcedDate(ByVal sCountry As String, ByVal bStocks As Boolean, ByVal bFunds As Boolean, ByVal bOptionablesV2 As Boolean, ByVal bFullInstall As Boolean)
        ' Each chosen set gets its own force key, so a later check can tell stocks, funds and
        ' options apart.
        If bStocks Then SetHistoryForcedDate(sCountry, enuSymbolType.enuSymbolStock, bFullInstall)
        If bFunds Then SetHistoryForcedDate(sCountry, enuSymbolType.enuSymbolFund, bFullInstall)
        If bOptionablesV2 Then SetHistoryForcedDate(sCountry, enuSymbolType.enuSymbolOptionableV2, bFullInstall)
    End Sub

    Private Sub SetHistoryForcedDate(ByVal sCountry As String, ByVal nSymbolType As enuSymbolType, ByVal bFullInstall As Boolean)
        ' For a full install the key is SymbolTypeToListEx's name for the type followed by
        ' "FullForce". When the web INI lacks the key, "1/1/1970" is stored locally;
        ' ForceInstallHistory then reads a missing web key as 1/1/1900, so that pair compares as
        ' not due.
        Dim sKey As String = SymbolTypeToListEx(nSymbolType) & TIIf(bFullInstall, "Full", "Small") & "Force"

        'Read the local Web INI the last revision date
        Dim sNewRevDate As String = CIni.LoadStringFromIni(AppPath & "\Database\VTWeb.INI", "OmniData", sKey, "1/1/1970")

        'Write the date to the local Dalriza.INI so the next logon will initiate an update
        CIni.SaveStringToIni(gsDalrizaINI, "OmniData", sKey, sNewRevDate)
    End Sub

    ''' <summary>
    ''' True only when the type is installed and the web INI's force date for the same key is later
    ''' than the one SetHistoryForcedDate last copied into gsDalrizaINI.
    ''' </summary>
    Private Function ForceInstallHistory(ByVal sCountry As String, ByVal nSymbolType As enuSymbolType, ByVal bFullHistory As Boolean) As Boolean
        'Compare the last revision date stored in the WebIni with the force install date stored in Dalriza.INI
        Dim sWebINI As String = AppPath & "\Database\VTWeb.INI"
        Dim sList As String = SymbolTypeToListEx(nSymbolType)

        Dim oLSQuotes As INSLoadSave = New CLSNSData
        If Not oLSQuotes.IsInstalled(nSymbolType, False) Then Return False

        'Reload the Web Ini to get the latest force dates and then compare with the local forced installation date
        goOTProcessCallback.DownloadWEBIniFile(False)
        ' The web INI is downloaded again just before this, so a force date published since the
        ' last logon is seen. Equal dates below mean the last forced install already covered that
        ' revision.
        Dim sKey As String = sList & TIIf(bFullHistory, "Full", "Small") & "Force"
        Dim dtLastForceInstallDate As Date = DateStringToUS(CIni.LoadStringFromIni(gsDalrizaINI, "OmniData", sKey, DateFormatToUS(#1/1/1900#)))
        Dim dtCurrentForceInstallDate As Date = DateStringToUS(CIni.LoadStringFromIni(sWebINI, "OmniData", sKey, DateFormatToUS(#1/1/1900#)))

        Return dtCurrentForceInstallDate > dtLastForceInstallDate
    End Function

    ''' <summary>
    ''' Tells whether the installed symbols database of the type holds full history, asking the
    ''' shared goDBCD when it exists.
    ''' </summary>
    Private Function IsFullHistoryInstalled(ByVal sCountry As String, ByVal nSymbolType As enuSymbolType) As Boolean
        Dim oLSQuotes As INSLoadSave = New CLSNSData
        If Not oLSQuotes.IsInstalled(nSymbolType, False) Then Return False

        If goDBCD IsNot Nothing Then Return goDBCD.GetSymbolsDatabase(sCountry, nSymbolType).IsFullHistoryDatabase

        'Temporarily initialize a file database that references the currently installed data path
        Dim oODSDatabase As New CFileDatabase(nSymbolType)
        ' Without goDBCD, a throwaway database is opened on gsRootPath just for this question;
        ' Terminate in Finally closes it even when the lookup throws.
        Try
            oODSDatabase.Initialize(gsRootPath, True, False, False, False)

            Return oODSDatabase.GetSymbolsDatabase(sCountry, nSymbolType).IsFullHistoryDatabase
        Finally
            oODSDatabase.Terminate()
        End Try
    End Function

    ''' <summary>
    ''' Shows a progress form over the application window and pumps messages until the download
    ''' completes, fails or the user cancels. Returns True only when it completed with no error,
    ''' cancel or abort.
    ''' </summary>
    Private Function DownloadFile(ByVal sTitle As String, ByVal sURL As String, ByVal sLocalFile As String) As Boolean
        Dim oInet As New CInet(30000, False)
        Dim oStatus As New CDownloadStatus
        Dim oForm As New frmBatchDownload

        ' Reset here because AbortDownloadDalriza, wired to the form's cancel, sets the flag and
        ' the loop below polls it.
        mbUserAbort = False

        SetParent(oForm.Handle, gnAppWindow)

        oForm.Initialize(sTitle, AddressOf AbortDownloadDalriza)
        CenterWindow(oForm.Handle, gnAppWindow, True)
        oForm.ProgressFileEnabled = False
        oForm.Show()

        Dim oDLCtx As WebClient = Nothing
        Try
            ' oStatus is passed as the user state, so both callbacks below write into this same
            ' object.
            oDLCtx = oInet.FileDownloadAsync(sURL, sLocalFile, oStatus, AddressOf DownloadProgress, AddressOf DownloadComplete)

            'Check if the window was canceled
            Do Until oStatus.Complete Or oStatus.Canceled Or mbUserAbort
                ' Polling with DoEvents keeps the form responsive and lets the WebClient callbacks
                ' and the cancel button run on this thread. Integer division gives whole KBytes:
                ' 1,536,000 of 3,072,000 bytes shows "1500 of 3000".
                oForm.SetStatusMessage(String.Format("Downloading {0} of {1} KBytes...", oStatus.BytesReceived \ 1024, oStatus.TotalBytesToReceive \ 1024))
                oForm.SetProgressOverall(oStatus.ProgressPercentage)
                Thread.Sleep(1)
                Application.DoEvents()
            Loop


        Finally
            oForm.Dispose()
            If oDLCtx IsNot Nothing Then
                ' After a user abort the transfer can still be running, so it is cancelled before
                ' the client is disposed.
                oDLCtx.CancelAsync()
                oDLCtx.Dispose()
            End If
            oInet.Dispose()
        End Try

        ' A transfer that ended in error reaches this line with Canceled set by DownloadComplete,
        ' so it also returns False.
        Return Not mbUserAbort AndAlso oStatus.Complete AndAlso Not oStatus.Canceled
    End Function
    ''' <summary>
    ''' Copies the WebClient's progress figures into the CDownloadStatus that DownloadFile polls.
    ''' </summary>
    Private Sub DownloadProgress(ByVal sender As Object, ByVal e As System.Net.DownloadProgressChangedEventArgs)
        Dim sNativeEx As String = String.Empty
        Try
            Dim oStatus As CDownloadStatus = CType(e.UserState, CDownloadStatus)
            oStatus.BytesReceived = e.BytesReceived
            oStatus.TotalBytesToReceive = e.TotalBytesToReceive
            oStatus.ProgressPercentage = e.ProgressPercentage
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeEx)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sNativeEx, True)
        End Try
    End Sub
    ''' <summary>
    ''' An error is folded into Canceled, and Complete is set for every outcome, so DownloadFile's
    ''' loop ends either way.
    ''' </summary>
    Private Sub DownloadComplete(ByVal sender As Object, ByVal e As System.ComponentModel.AsyncCompletedEventArgs)
        Dim sNativeEx As String = String.Empty
        Try
            Dim oStatus As CDownloadStatus = CType(e.UserState, CDownloadStatus)
            oStatus.Canceled = e.Cancelled OrElse e.Error IsNot Nothing
            oStatus.Complete = True
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeEx)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sNativeEx, True)
        End Try
    End Sub

    ''' <summary>
    ''' Remote size in bytes, or -1 when there is no address or the query throws; the failure is
    ''' logged, not raised.
    ''' </summary>
    Private Function GetFileSize(ByVal sURL As String) As Long
        If sURL.Length = 0 Then Return -1
        Try
            Return CInet.RemoteFileSize(sURL, 5)
        Catch ex As Exception
            Log("CInet.RemoteFileSize for " & sURL & " failed: " & ex.Message)
            Return -1
        End Try
    End Function

    'If the OptionData module is authorized then OptionsV2 data is added after Stocks
    Private Sub AdjustSymbolTypes(ByRef anSymbolType() As enuSymbolType, ByRef nNumSymbolTypes As Integer)
        ' Without the options module the list is left untouched.
        If Not goSecurity.AuthorizedOptionsModule2() Then Exit Sub

        ' Inserts OptionableV2 right after the first stock entry. With {Fund, Stock, Index} and a
        ' count of 3, the array grows to four slots, Index is copied from slot 2 to 3, and slot 2
        ' becomes OptionableV2, giving {Fund, Stock, OptionableV2, Index} and a count of 4.
        For n As Integer = 0 To nNumSymbolTypes - 1
            If anSymbolType(n) = enuSymbolType.enuSymbolStock Then
                ' The resize makes room for exactly one entry past nNumSymbolTypes, so the array
                ' is expected to hold the count and no spare slots.
                ReDim Preserve anSymbolType(nNumSymbolTypes)

                Array.Copy(anSymbolType, n + 1, anSymbolType, n + 2, (nNumSymbolTypes - n - 1))
                anSymbolType(n + 1) = enuSymbolType.enuSymbolOptionableV2
                nNumSymbolTypes += 1

                Exit For
            End If
        Next
    End Sub
#Region " Dalriza File Installer "
    ''' <summary>
    ''' Returns the second dot-separated part: "quotes.sub.txt" gives "sub"; a name with two parts
    ''' or fewer, such as "quotes.txt", gives the default.
    ''' </summary>
    Private Function ParseSubscriptionName(ByVal sFileName As String, ByVal sDefaultSubscription As String) As String
        Dim sParts() As String = sFileName.Split(".".ToCharArray)
        If sParts.Length <= 2 Then Return sDefaultSubscription
        Return sParts(1)
    End Function
#End Region

End Class
