' Implements IOmniScans, the OmniScan entry point for COM clients; no automatic class interface is
' generated. Initialize must run first. It stores the profile database, a fixed "US" country and
' the symbol type in modDataGlobal, works out whether OmniScan is installed and entitled, loads
' the scans and sets mbInitialized, which the SQL getters check. Terminate undoes that state. Most
' other members pass their call to shared objects (goSymbolListManager, goFundamentalScans,
' goDBCD, goOneHistoryFile). UpdateLists shows a progress window and runs AnalyzeSymbolLists,
' while callbacks move status, progress and cancellation between that window and the history file
' through mfrmStatus and mbUserAbort. The group helpers build SQL filters that find a group
' symbol's active members.
Imports System.Runtime.InteropServices
Imports VTBase80
Imports VTBase80.modOTError
Imports VTUtility80

<Guid("77E91D64-96E6-4187-8AE0-C25E7EDF664D"), _
  ClassInterface(ClassInterfaceType.None)> _
Partial Public Class COmniScans
    Implements IOmniScans

    '***************************************************************************
    ' Methods
    '***************************************************************************
    Public Sub Initialize(ByVal sProfileDatabase As String, ByVal nSymbolType As enuSymbolType, ByVal bMaintenance As Boolean)

        ' Builds the session in a fixed order: tear down, set globals, rename a leftover list
        ' file, initialize data globals, test installation, settle entitlement, then load the
        ' scans and offer a one-time backup restore. mbInitialized becomes True whenever the
        ' method reaches its end without an exception, including when the scans failed to load.
        ' Callers that need working scans should therefore also consult IsCorrupted.
        Const sPROC_NAME As String = "Initialize"
        Dim sAddlInfo As String = String.Empty

        Try

            ' Terminate returns at once when nothing is initialized, so this call does nothing on
            ' first use and releases the previous scans on a repeat call.
            Terminate()

            modDataGlobal.gsProfileDatabase = sProfileDatabase
            ' The country is fixed to "US" whatever profile is passed; the file paths below and
            ' the IsInstalled property both read this global.
            modDataGlobal.gsCountry = "US"
            modDataGlobal.gnSymbolType = nSymbolType

            'Rename old .osd file, if exists
            Dim sOldFile As String = modNSDataMain.gsRootPath & "\" & gsCountry & "\~" & modNSDataStorage.SymbolTypeToList(nSymbolType) & ".osd"
            Dim sNewFile As String
            ' The file whose name starts with "~" in the country folder is renamed to the same
            ' name starting with "_". If SymbolTypeToList returns N, then rootpath\US\~N.osd
            ' becomes rootpath\US\_N.osd.
            If System.IO.File.Exists(sOldFile) Then
                sNewFile = modNSDataMain.gsRootPath & "\" & gsCountry & "\_" & modNSDataStorage.SymbolTypeToList(nSymbolType) & ".osd"
                Try
                    ' A rename failure is logged and swallowed here, so initialization carries on
                    ' without it.
                    modAppUtils.RenameFile(sOldFile, sNewFile, 3)
                Catch e As Exception
                    LogError(e, Err.Number, Err.Description, True)
                End Try
            End If

            'Initialize DB variables
            modDataGlobal.InitializeDataGlobals(bMaintenance, False)

            'Check if OmniScan is installed in local DB
            modDataGlobal.gbOmniScanInstalled = Me.IsInstalled

            'Check entitlement
            If modDataGlobal.gbOmniScanInstalled Then
                ' InitializeDataGlobals must already have run, because both IsInstalled and this
                ' lookup go through goDBCD. The original database counts as entitled without any
                ' check. Otherwise any INI override is first written into the database, and then
                ' the database's own flag is read back.
                Dim cDB As CClientDatabase
                cDB = modDataGlobal.goDBCD.GetSymbolsDatabase("US", nSymbolType)
                If cDB.IsOriginalDatabase Then
                    modDataGlobal.gbOmniScanEntitled = True
                Else
                    'Change settings if changed in Entitlements.dbf
                    ChangeEntitlementsSettings()
                    ' Read only after ChangeEntitlementsSettings has had its chance to write the
                    ' INI value into this same database.
                    modDataGlobal.gbOmniScanEntitled = cDB.IsEntitledForOmniScan(modGeneral.GetOmniScanProductName)
                End If

                'Init OmniScans
                mbIsCorrupted = True
                ' mbIsCorrupted is raised just before this call and cleared only on success, so an
                ' exception thrown from InitializeOmniScans leaves IsCorrupted reporting True.
                If modDataGlobal.InitializeOmniScans(nSymbolType, True, True, bMaintenance) Then
                    mbIsCorrupted = False

                    'If first time during install, restore lists from backup?
                    If cDB.IsOriginalDatabase AndAlso _
                        modDataGlobal.goDBCD.IsDatabaseInstalled(gsCountry, nSymbolType, True) AndAlso _
                        Not cDB.OmniScansListsRestored Then

                        ' The restore question applies only to an original, installed database
                        ' whose restore flag is still False, and only when a backup exists.
                        If modNSDataMain.goSymbolListManager.OmniScanBackupExists(False) Then
                            Dim eResult As MsgBoxResult
                            Try
                                ' Under automated testing (goGlobals.AutoTesting or the
                                ' Internal/AutoTest INI key) the answer is taken as Yes and no
                                ' dialog appears. Or evaluates both sides, so the INI is read even
                                ' when AutoTesting is already True.
                                If goGlobals.AutoTesting Or CIni.LoadStringBooleanFromIni(gsDalrizaINI, "Internal", "AutoTest", False) Then eResult = MsgBoxResult.Yes _
                                Else eResult = MsgBox(TL("Would you like to restore your OmniScans lists from the automatic backup?"), MsgBoxStyle.Question Or MsgBoxStyle.YesNo, TL("OmniScans Lists Restore"))
                                If eResult = MsgBoxResult.Yes Then
                                    modNSDataMain.goSymbolListManager.RestoreFromBackup(False, True, False, True, True, False)
                                End If
                            Finally
                                ' Set in Finally so the flag is recorded whether the user answered
                                ' Yes or No or the restore threw. The question is therefore not
                                ' repeated on the next start.
                                cDB.OmniScansListsRestored = True
                            End Try
                        End If
                    End If
                Else
                    ' When the scans fail to load, both flags are cleared and the US stock
                    ' fundamentals date is reset to the sentinel date. This happens whatever
                    ' symbol type is being initialized.
                    modDataGlobal.gbOmniScanInstalled = False
                    modDataGlobal.gbOmniScanEntitled = False
                    modDataGlobal.goDBCD.FundamentalsDate("US", enuSymbolType.knSymbolStock) = #1/1/1900#
                End If
            Else
                ' Not installed implies not entitled, which makes UpdateLists return False without
                ' doing anything.
                modDataGlobal.gbOmniScanEntitled = False
            End If

            'Success
            mbInitialized = True

        Catch e As Exception When FilterNativeException(IntPtr.Zero, sAddlInfo)
            ' Only exceptions for which FilterNativeException returns True are caught; all others
            ' propagate to the caller. A caught exception is logged with its stack plus the native
            ' details left in sAddlInfo, and the member then ends normally. Every member below
            ' with this pattern therefore yields its return type's default value on failure:
            ' False, 0, Nothing or an empty date.
            LogError(e, Err.Number, Err.Description, e.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sAddlInfo, False)
        End Try

    End Sub

    Public Sub Terminate()

        Const sPROC_NAME As String = "Terminate"
        Dim sAddlInfo As String = String.Empty

        Try

            If Not mbInitialized Then Exit Sub
            ' The flag is cleared before the scans are released, so even if TerminateOmniScans
            ' throws, later calls treat the object as uninitialized and the SQL getters return
            ' empty strings.
            mbInitialized = False
            modDataGlobal.TerminateOmniScans()

        Catch e As Exception When FilterNativeException(IntPtr.Zero, sAddlInfo)
            LogError(e, Err.Number, Err.Description, e.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sAddlInfo, False)
        End Try

    End Sub

    Public Function UpdateLists(ByVal nSymbolType As enuSymbolType, ByVal bTechnical As Boolean, ByVal bFundamental As Boolean, ByVal bSelectedOnly As Boolean) As Boolean

        ' Runs a list update inside a modeless progress window. Callbacks let goOneHistoryFile
        ' write status and progress into mfrmStatus and ask whether to cancel. Overall progress
        ' goes 0, 5, 10 before AnalyzeSymbolLists adds its 90 points, and the window is torn down
        ' in Finally on every path.
        Const sPROC_NAME As String = "UpdateLists"
        Dim sAddlInfo As String = String.Empty

        Try

            ' Returns False without showing any window when Initialize found no entitlement.
            If Not modDataGlobal.gbOmniScanEntitled Then Return False
            ' Reset before the window exists, so a cancel from an earlier run does not stop this
            ' one. AbortListsUpdate sets the flag and ProcessIsCancelled reports it to the history
            ' file.
            mbUserAbort = False
            'Create status form
            mfrmStatus = New frmBatchDownload

            'Initialize objects linked to form
            Try

                'Make a parented/modeless form
                SetParent(mfrmStatus.Handle, gnAppWindow)
                ' AbortListsUpdate is the form's abort callback; it links the window's cancel
                ' action to mbUserAbort.
                mfrmStatus.Initialize(TL("OmniScan Update"), AddressOf AbortListsUpdate)
                CenterWindow(mfrmStatus.Handle, gnAppWindow, True)
                MoveToLeftOfFL(gnFLAppWindow, mfrmStatus.Handle)
                mfrmStatus.Show()
                mfrmStatus.Refresh()
                mfrmStatus.SetStatusMessage(TL("Updating OmniScan Lists..."))
                mfrmStatus.SetProgressFile(0)

                'Initialize objects linked to form
                goOneHistoryFile.InitializeStatus(AddressOf OnFileStatus, AddressOf OnFileProgress, AddressOf ProcessIsCancelled, AddressOf EnableCancel)
                ' The callbacks given to InitializeStatus check mfrmStatus for Nothing, so once
                ' Finally clears the field, any later calls from the history file do nothing.
                mfrmStatus.SetProgressOverall(5)

                Dim bResult As Boolean

                'Init tech objects
                If Not goTechnicalScans.IsInitialized Then goTechnicalScans.Initialize()
                ' AnalyzeSymbolLists starts from the form's current overall value, so with 10 here
                ' and 90 handed to it, the bar ends at 100.
                mfrmStatus.SetProgressOverall(10)

                'Update lists
                bResult = AnalyzeSymbolLists(nSymbolType, bSelectedOnly, bTechnical, bFundamental, True, Nothing, 90.0#, mfrmStatus)

                ' The OmniScans control may not exist. When it does, it is reloaded only after
                ' analysis, so it shows the new results.
                If Not (modNSDataMain.gctlOmniScans Is Nothing) Then
                    modNSDataMain.gctlOmniScans.Reload()
                End If

                ' bResult is True only if at least one list was analyzed successfully.
                UpdateLists = bResult

            Finally
                ' Runs after success, after an exception and after a cancel. Clearing mfrmStatus
                ' also turns the file callbacks into no-ops.
                mfrmStatus.Terminate()
                mfrmStatus = Nothing
            End Try

        Catch e As Exception When FilterNativeException(IntPtr.Zero, sAddlInfo)
            LogError(e, Err.Number, Err.Description, e.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sAddlInfo, False)
        End Try

    End Function

    Public Function FieldsLastUpdated() As Date

        Const sPROC_NAME As String = "FieldsLastUpdated"
        Dim sAddlInfo As String = String.Empty

        Try

            ' Reports the current clock time on every call; no stored timestamp is read.
            Return Date.Now


        Catch e As Exception When FilterNativeException(IntPtr.Zero, sAddlInfo)
            LogError(e, Err.Number, Err.Description, e.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sAddlInfo, False)
        End Try

    End Function

    Public Function GetFields(ByRef atFields() As TypeOmniField) As Integer

        Const sPROC_NAME As String = "GetFields"
        Dim sAddlInfo As String = String.Empty

        Try

            Return goFundamentalScans.GetFields(atFields)


        Catch e As Exception When FilterNativeException(IntPtr.Zero, sAddlInfo)
            LogError(e, Err.Number, Err.Description, e.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sAddlInfo, False)
        End Try

    End Function

    <CLSCompliant(False)>
    Public Function GetScanListsAnalyzedSQL(ByVal dbProfile As DAO.Database) As String Implements IOmniScans.GetScanListsAnalyzedSQL

        Const sPROC_NAME As String = "GetScanListsAnalyzedSQL"
        Dim sAddlInfo As String = String.Empty

        Try

            ' Before Initialize, or after Terminate, an empty string is returned instead of asking
            ' the list manager. The static-list, custom-group and positions getters below use the
            ' same guard.
            If Not mbInitialized Then Return ""

            Return goSymbolListManager.GetScanListsAnalyzedSQL(dbProfile)

        Catch e As Exception When FilterNativeException(IntPtr.Zero, sAddlInfo)
            LogError(e, Err.Number, Err.Description, e.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sAddlInfo, False)
        End Try

    End Function

    <CLSCompliant(False)>
    Public Function GetStaticListsAnalyzedSQL(ByVal dbProfile As DAO.Database) As String Implements IOmniScans.GetStaticListsAnalyzedSQL

        Const sPROC_NAME As String = "GetStaticListsAnalyzedSQL"
        Dim sAddlInfo As String = String.Empty

        Try

            If Not mbInitialized Then Return ""

            Return goSymbolListManager.GetStaticListsAnalyzedSQL()

        Catch e As Exception When FilterNativeException(IntPtr.Zero, sAddlInfo)
            LogError(e, Err.Number, Err.Description, e.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sAddlInfo, False)
        End Try

    End Function

    <CLSCompliant(False)>
    Public Function GetCustomGroupsAnalyzedSQL(ByVal dbProfile As DAO.Database) As String

        Const sPROC_NAME As String = "GetCustomGroupsAnalyzedSQL"
        Dim sAddlInfo As String = String.Empty

        Try

            If Not mbInitialized Then Return ""

            Return goSymbolListManager.GetCustomGroupsAnalyzedSQL()

        Catch e As Exception When FilterNativeException(IntPtr.Zero, sAddlInfo)
            LogError(e, Err.Number, Err.Description, e.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sAddlInfo, False)
        End Try

    End Function

    Public Function GetPositionsAnalyzedSQL() As String Implements IOmniScans.GetPositionsAnalyzedSQL

        Const sPROC_NAME As String = "GetPositionsAnalyzedSQL"
        Dim sAddlInfo As String = String.Empty

        Try

            If Not mbInitialized Then Return ""

            Return goSymbolListManager.GetPositionsListsAnalyzedSQL()

        Catch e As Exception When FilterNativeException(IntPtr.Zero, sAddlInfo)
            LogError(e, Err.Number, Err.Description, e.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sAddlInfo, False)
        End Try

    End Function

    Public Function GetLists(ByVal bAnalyzedOnly As Boolean) As CSymbolListFolderCollection

        Const sPROC_NAME As String = "GetLists"
        Dim sAddlInfo As String = String.Empty

        Try

            ' Returns Nothing when no list manager has been created.
            If goSymbolListManager Is Nothing Then Return Nothing
            ' The analyzed-only branch builds a fresh collection. Each analyzed folder is copied
            ' into a new folder of the same name, with CopyTo told to keep analyzed content only,
            ' and folders that are not analyzed are left out entirely. The other branch returns
            ' the manager's Folders property as it is, with no copy made here.
            If bAnalyzedOnly Then
                Dim colFolders As New CSymbolListFolderCollection
                For Each oFolder As CSymbolListFolder In goSymbolListManager.Folders
                    If oFolder.IsAnalyzed Then
                        Dim oFolderCopy As New CSymbolListFolder(oFolder.FolderName)
                        oFolder.CopyTo(oFolderCopy, bAnalyzedOnly)
                        colFolders.AddFolder(oFolderCopy)
                    End If
                Next oFolder
                Return colFolders
            Else
                Return goSymbolListManager.Folders
            End If

        Catch e As Exception When FilterNativeException(IntPtr.Zero, sAddlInfo)
            LogError(e, Err.Number, Err.Description, e.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sAddlInfo, False)
        End Try

    End Function

    Public Function GetListsReferences(ByVal bAnalyzeOnly As Boolean, Optional ByVal sBasedOn As String = "") As CSymbolListCollection

        Const sPROC_NAME As String = "GetListsReferences"
        Dim sAddlInfo As String = String.Empty

        Try

            ' No copying is done here, unlike the analyzed-only branch of GetLists; the manager's
            ' result is returned directly.
            Return goSymbolListManager.GetLists(bAnalyzeOnly, sBasedOn)

        Catch e As Exception When FilterNativeException(IntPtr.Zero, sAddlInfo)
            LogError(e, Err.Number, Err.Description, e.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sAddlInfo, False)
        End Try

    End Function

    Public Function GetFolder(ByVal sFolderId As String, ByVal bAnalyzedOnly As Boolean) As CSymbolListFolder

        Const sPROC_NAME As String = "GetFolder"
        Dim sAddlInfo As String = String.Empty

        Try

            ' GetFolder and GetList return a new object filled by CopyTo. GetListReference instead
            ' returns the manager's own instance, so changes made through it reach the manager.
            Dim oFolder As CSymbolListFolder = goSymbolListManager.FindFolderByID(Nothing, sFolderId)
            If oFolder Is Nothing Then Return Nothing

            Dim oFolderCopy As New CSymbolListFolder(oFolder.FolderName)
            oFolder.CopyTo(oFolderCopy, bAnalyzedOnly)

            Return oFolderCopy

        Catch e As Exception When FilterNativeException(IntPtr.Zero, sAddlInfo)
            LogError(e, Err.Number, Err.Description, e.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sAddlInfo, False)
        End Try

    End Function

    Public Function GetList(ByVal sListId As String, ByVal bAnalyzedOnly As Boolean) As CSymbolList

        Const sPROC_NAME As String = "GetList"
        Dim sAddlInfo As String = String.Empty

        Try

            Dim oList As CSymbolList = goSymbolListManager.FindListByID(Nothing, sListId)
            If oList Is Nothing Then Return Nothing

            ' The copy is created with the source's list name and folder ID; CopyTo then fills in
            ' the rest according to bAnalyzedOnly.
            Dim oListCopy As New CSymbolList(oList.ListName, oList.FolderID)
            oList.CopyTo(oListCopy, bAnalyzedOnly)

            Return oListCopy

        Catch e As Exception When FilterNativeException(IntPtr.Zero, sAddlInfo)
            LogError(e, Err.Number, Err.Description, e.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sAddlInfo, False)
        End Try

    End Function

    Public Function FindListByName(ByVal sListId As String) As CSymbolList

        Const sPROC_NAME As String = "FindListByName"
        Dim sAddlInfo As String = String.Empty

        Try

            ' The argument goes to the manager's lookup by name, and the list found is returned
            ' without copying.
            Dim oList As CSymbolList = goSymbolListManager.FindListByName(sListId)
            Return oList

        Catch e As Exception When FilterNativeException(IntPtr.Zero, sAddlInfo)
            LogError(e, Err.Number, Err.Description, e.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sAddlInfo, False)
        End Try

    End Function

    Public Function GetListReference(ByVal sListId As String, ByVal bAnalyzedOnly As Boolean) As CSymbolList

        Const sPROC_NAME As String = "GetListReference"
        Dim sAddlInfo As String = String.Empty

        Try

            ' The instance found is returned directly, with no copy.
            Dim oList As CSymbolList = goSymbolListManager.FindListByID(Nothing, sListId)
            If oList Is Nothing Then Return Nothing

            Return oList

        Catch e As Exception When FilterNativeException(IntPtr.Zero, sAddlInfo)
            LogError(e, Err.Number, Err.Description, e.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sAddlInfo, False)
        End Try

    End Function

    Public Function GetListSymbols(ByVal sListId As String, ByRef atSymbols() As TypeSymbol, ByRef nNumSymbols As Integer) As Boolean

        Const sPROC_NAME As String = "GetListSymbols"
        Dim sAddlInfo As String = String.Empty

        Try

            ' Returns False for an unknown ID. Otherwise the list's GetSymbols decides the result
            ' and fills both ByRef outputs.
            Dim oList As CSymbolList = goSymbolListManager.FindListByID(Nothing, sListId)
            If oList Is Nothing Then Return False

            Return oList.GetSymbols(atSymbols, nNumSymbols)

        Catch e As Exception When FilterNativeException(IntPtr.Zero, sAddlInfo)
            LogError(e, Err.Number, Err.Description, e.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sAddlInfo, False)
        End Try

    End Function

    Public Function GetSubGroups(ByRef anSubGroupIDs() As Integer, ByRef anSubGroupNames() As String) As Integer

        Const sPROC_NAME As String = "GetSubGroups"
        Dim sAddlInfo As String = String.Empty

        Try

            ' Each group, sector and ETF getter returns 0 and leaves its arrays untouched when
            ' goFundamentalScans has not been created.
            If goFundamentalScans Is Nothing Then Return 0
            Return goFundamentalScans.GetSubGroups(anSubGroupIDs, anSubGroupNames)

        Catch e As Exception When FilterNativeException(IntPtr.Zero, sAddlInfo)
            LogError(e, Err.Number, Err.Description, e.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sAddlInfo, False)
        End Try

    End Function

    Public Function GetGroups(ByRef anGroupIDs() As Integer, ByRef anGroupNames() As String) As Integer

        Const sPROC_NAME As String = "GetGroups"
        Dim sAddlInfo As String = String.Empty

        Try

            If goFundamentalScans Is Nothing Then Return 0
            Return goFundamentalScans.GetGroups(anGroupIDs, anGroupNames)

        Catch e As Exception When FilterNativeException(IntPtr.Zero, sAddlInfo)
            LogError(e, Err.Number, Err.Description, e.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sAddlInfo, False)
        End Try

    End Function

    Public Function GetSectors(ByRef anSectorIDs() As Integer, ByRef anSectorNames() As String) As Integer

        Const sPROC_NAME As String = "GetSectors"
        Dim sAddlInfo As String = String.Empty

        Try

            If goFundamentalScans Is Nothing Then Return 0
            Return goFundamentalScans.GetSectors(anSectorIDs, anSectorNames)

        Catch e As Exception When FilterNativeException(IntPtr.Zero, sAddlInfo)
            LogError(e, Err.Number, Err.Description, e.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sAddlInfo, False)
        End Try

    End Function

    Public Function GetETFFamilies(ByRef anIDs() As Integer, ByRef asNames() As String) As Integer Implements IOmniScans.GetETFFamilies

        Const sPROC_NAME As String = "GetETFFamilies"
        Dim sAddlInfo As String = String.Empty

        Try

            If goFundamentalScans Is Nothing Then Return 0
            Return goFundamentalScans.GetETFFamilies(anIDs, asNames)

        Catch e As Exception When FilterNativeException(IntPtr.Zero, sAddlInfo)
            LogError(e, Err.Number, Err.Description, e.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sAddlInfo, False)
        End Try

    End Function

    Public Function GetETFCategories(ByRef anIDs() As Integer, ByRef asNames() As String) As Integer Implements IOmniScans.GetETFCategories

        Const sPROC_NAME As String = "GetETFCategories"
        Dim sAddlInfo As String = String.Empty

        Try

            If goFundamentalScans Is Nothing Then Return 0
            Return goFundamentalScans.GetETFCategories(anIDs, asNames)

        Catch e As Exception When FilterNativeException(IntPtr.Zero, sAddlInfo)
            LogError(e, Err.Number, Err.Description, e.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sAddlInfo, False)
        End Try

    End Function

    Public Function IsFolderAnalyzed(ByVal sFolderId As String) As Boolean

        Const sPROC_NAME As String = "IsFolderAnalyzed"
        Dim sAddlInfo As String = String.Empty

        Try

            Dim oFolder As CSymbolListFolder = goSymbolListManager.FindFolderByID(Nothing, sFolderId)
            If oFolder Is Nothing Then Return False

            Return oFolder.IsAnalyzed

        Catch e As Exception When FilterNativeException(IntPtr.Zero, sAddlInfo)
            LogError(e, Err.Number, Err.Description, e.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sAddlInfo, False)
        End Try

    End Function

    Public Function IsListAnalyzed(ByVal sListId As String) As Boolean

        Const sPROC_NAME As String = "IsListAnalyzed"
        Dim sAddlInfo As String = String.Empty

        Try

            Dim oList As CSymbolList = goSymbolListManager.FindListByID(Nothing, sListId)
            If oList Is Nothing Then Return False

            ' A list counts as analyzed when it or any of its children is. Or evaluates both
            ' properties every time.
            Return oList.IsAnalyzed Or oList.IsAnyChildAnalyzed

        Catch e As Exception When FilterNativeException(IntPtr.Zero, sAddlInfo)
            LogError(e, Err.Number, Err.Description, e.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sAddlInfo, False)
        End Try

    End Function

#Region " Properties "

    Public ReadOnly Property IsInitialized() As Boolean
        Get

            Const sPROC_NAME As String = "IsInitialized"
            Dim sAddlInfo As String = String.Empty

            Try

                Return mbInitialized

            Catch e As Exception When FilterNativeException(IntPtr.Zero, sAddlInfo)
                LogError(e, Err.Number, Err.Description, e.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sAddlInfo, False)
            End Try

        End Get
    End Property

    Public ReadOnly Property IsEntitledForOmniScans() As Boolean
        Get

            Const sPROC_NAME As String = "IsEntitledForOmniScans"
            Dim sAddlInfo As String = String.Empty

            Try

                ' Reflects the entitlement worked out by the last Initialize, which is forced to
                ' False whenever the scans failed to load.
                Return gbOmniScanEntitled

            Catch e As Exception When FilterNativeException(IntPtr.Zero, sAddlInfo)
                LogError(e, Err.Number, Err.Description, e.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sAddlInfo, False)
            End Try

        End Get
    End Property

    Public ReadOnly Property LastEntitledDate() As Date
        Get

            Const sPROC_NAME As String = "LastEntitledDate"
            Dim sAddlInfo As String = String.Empty

            Try

                ' Uses the country and symbol type last stored by Initialize. Without goDBCD the
                ' sentinel date is returned.
                If goDBCD Is Nothing Then Return #1/1/1900#
                Return goDBCD.LastOmniScanEntitledDate(gsCountry, gnSymbolType)

            Catch e As Exception When FilterNativeException(IntPtr.Zero, sAddlInfo)
                LogError(e, Err.Number, Err.Description, e.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sAddlInfo, False)
            End Try

        End Get
    End Property

    Public Function QuotesLastUpdated(ByVal sCountry As String, ByVal nSymbolType As enuSymbolType) As Date

        Const sPROC_NAME As String = "QuotesLastUpdated"
        Dim sAddlInfo As String = String.Empty

        Try

            ' Unlike LastEntitledDate, the country and symbol type come from the arguments, not
            ' from the globals.
            If goDBCD Is Nothing Then Return #1/1/1900#
            Return goDBCD.LastUpdatedDate(sCountry, nSymbolType)

        Catch e As Exception When FilterNativeException(IntPtr.Zero, sAddlInfo)
            LogError(e, Err.Number, Err.Description, e.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sAddlInfo, False)
        End Try

    End Function

    Public ReadOnly Property IsInstalled() As Boolean
        Get

            Const sPROC_NAME As String = "IsInstalled"
            Dim sAddlInfo As String = String.Empty

            Try

                ' Looks up the symbols database for the current global country and type and passes
                ' it to the shared overload. A missing goDBCD or database counts as not installed.
                If goDBCD Is Nothing Then Return False
                Dim oDB As CClientDatabase = goDBCD.GetSymbolsDatabase(gsCountry, gnSymbolType)
                If oDB Is Nothing Then Return False
                Return IsInstalled(oDB)

            Catch e As Exception When FilterNativeException(IntPtr.Zero, sAddlInfo)
                LogError(e, Err.Number, Err.Description, e.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sAddlInfo, False)
            End Try

        End Get
    End Property

    ''' <summary>
    ''' Installed means the database's OmniScan/Version setting parses as a Version equal to
    ''' OMNISCAN_VERSION. An empty setting gives False. A stored version that is older or newer also
    ''' gives False, as does one with a different number of components, because Version ranks an
    ''' unspecified component below zero.
    ''' </summary>
    Friend Shared ReadOnly Property IsInstalled(ByVal oDB As CClientDatabase) As Boolean

        Get

            Const sPROC_NAME As String = "IsInstalled"

            Dim sVersion As String = oDB.Settings.LoadData("OmniScan", "Version", "")
            If sVersion.Length = 0 Then Return False

            ' This overload has no handler. A setting that is not a valid version string makes the
            ' Version constructor throw to the caller, which for the instance property and
            ' GetOmniScanStatus ends in their logging handlers.
            Dim oVersion As New Version(sVersion)
            Return oVersion.CompareTo(modCommDataFeed.OMNISCAN_VERSION) = 0

        End Get

    End Property

    Public ReadOnly Property ETFDataReady() As Boolean Implements IOmniScans.ETFDataReady
        Get

            Const sPROC_NAME As String = "ETFDataReady"
            Dim sAddlInfo As String = String.Empty

            Try

                ' False until the list manager exists.
                If modNSDataMain.goSymbolListManager Is Nothing Then Return False
                Return modNSDataMain.goSymbolListManager.ETFDataReady

            Catch e As Exception When FilterNativeException(IntPtr.Zero, sAddlInfo)
                LogError(e, Err.Number, Err.Description, e.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sAddlInfo, False)
            End Try

        End Get
    End Property

    ''' <summary>
    ''' Checks run in a fixed order and the first match wins, the same branching Initialize uses.
    ''' The order is: not installed, then original database (reported as just installed without
    ''' looking at entitlement), then entitlement. For example, an installed original database whose
    ''' entitlement flag is off still returns enuJustInstalled.
    ''' </summary>
    Public Shared Function GetOmniScanStatus(ByVal oDB As CClientDatabase) As modNSDataStorage.enuOmniScanStatus

        Const sPROC_NAME As String = "GetOmniScanStatus"
        Dim sAddlInfo As String = String.Empty

        Try

            'Check if it is installed
            If Not IsInstalled(oDB) Then Return modNSDataStorage.enuOmniScanStatus.enuNotInstalled

            'Check if it just got installed
            If oDB.IsOriginalDatabase Then Return modNSDataStorage.enuOmniScanStatus.enuJustInstalled

            'Check entitlement status
            If Not oDB.IsEntitledForOmniScan(modGeneral.GetOmniScanProductName) Then Return modNSDataStorage.enuOmniScanStatus.enuNotEntitled

            Return modNSDataStorage.enuOmniScanStatus.enuOK

        Catch e As Exception When FilterNativeException(IntPtr.Zero, sAddlInfo)
            LogError(e, Err.Number, Err.Description, e.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sAddlInfo, False)
        End Try

    End Function

    ''' <summary>
    ''' Applies an entitlement value from the INI's OmniScan section, keyed by the product name. Any
    ''' nonzero value grants entitlement and zero revokes it, so 1 sets True and 0 sets False. There
    ''' is no handler here, so exceptions reach the caller, which is Initialize's catch when called
    ''' from there.
    ''' </summary>
    Friend Shared Sub ChangeEntitlementsSettings()
        Dim sModule As String = modGeneral.GetOmniScanProductName()

        'Get value from INI file
        Dim nValue As Integer = modGeneral.LoadIntFromIni(gsDalrizaINI, "OmniScan", sModule, Integer.MinValue)
        ' Integer.MinValue is the default handed to LoadIntFromIni, so a missing key leaves the
        ' database untouched.
        If nValue = Integer.MinValue Then Exit Sub

        'If INI file read then update value from INI file
        Dim oDB As CClientDatabase = modDataGlobal.goDBCD.GetSymbolsDatabase(modDataGlobal.gsCountry, modDataGlobal.gnSymbolType)
        ' Uses the country and symbol type globals, so it only works after Initialize has set
        ' them.
        If oDB Is Nothing Then Return
        oDB.IsEntitledForOmniScan(sModule) = nValue <> 0

        'Save last entitled dates
        Dim dtUpdated As Date = oDB.FundamentalsDate
        ' The last-entitled date is the fundamentals date, or the last history date when the
        ' fundamentals date still holds the sentinel.
        If dtUpdated = #1/1/1900# Then dtUpdated = oDB.LastHistDate
        oDB.LastOmniScanEntitledDate = dtUpdated

        ' Once the value has been applied to the database, the INI key is overwritten with
        ' Nothing.
        modGeneral.SaveStringToIni(modNSDataMain.gsDalrizaINI, "OmniScan", sModule, Nothing)
    End Sub

    Public ReadOnly Property IsCorrupted() As Boolean
        Get

            Const sPROC_NAME As String = "IsCorrupted"
            Dim sAddlInfo As String = String.Empty

            Try

                ' True from just before InitializeOmniScans runs inside Initialize until it
                ' succeeds; stays True after a failed or throwing load.
                Return mbIsCorrupted

            Catch e As Exception When FilterNativeException(IntPtr.Zero, sAddlInfo)
                LogError(e, Err.Number, Err.Description, e.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sAddlInfo, False)
            End Try

        End Get
    End Property

    Public Function DatabasePath(ByVal sCountry As String, ByVal nSymbolType As enuSymbolType) As String

        Const sPROC_NAME As String = "DatabasePath"
        Dim sAddlInfo As String = String.Empty

        Try

            Return goDBCD.GetSymbolsDatabaseName(sCountry, nSymbolType)

        Catch e As Exception When FilterNativeException(IntPtr.Zero, sAddlInfo)
            LogError(e, Err.Number, Err.Description, e.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sAddlInfo, False)
        End Try

    End Function

#End Region

#Region " Group Processing Functions "

    Public Function GetComponentSymbols(ByVal oComponentSymbol As CNSSymbol, ByRef aoSymbols() As CNSSymbol, ByRef sFilter As String) As Integer

        ' Turns a group symbol into its active member symbols. The group's stored info gives a
        ' filter from GetComponentFilter, the filter is run against the group's own symbols
        ' database, and each row becomes an initialized CNSSymbol. Returns the member count and
        ' hands the filter back in sFilter. Returns 0 when the database, the symbol or the filter
        ' is missing.
        Const sPROC_NAME As String = "GetComponentSymbols"
        Dim sAddlInfo As String = String.Empty

        Try

            ' Runs first because the lookups below go through goDBCD.
            modDataGlobal.InitializeDataGlobals(False, False)

            'Get Component Filter
            Dim cDB As CClientDatabase = goDBCD.GetSymbolsDatabase(oComponentSymbol.Country, oComponentSymbol.SymbolType)
            If cDB Is Nothing Then Return 0
            Dim tInfo As TypeHistoryInfo
            If Not cDB.GetSymbolInfo(oComponentSymbol.Symbol, tInfo) Then Return 0
            sFilter = GetComponentFilter(tInfo.tSymbol)
            If sFilter.Length = 0 Then Return 0

            'Based on symbol class build a query
            Dim sQuery As String
            ' With GroupTrader3 authorization, group parents are queried through a join to
            ' SymbolStats. Symbol is given an alias so the reader can find the column by name even
            ' though both tables have one. All other groups query Symbols alone.
            If goSecurity.AuthorizedGroupTrader3 AndAlso (tInfo.tSymbol.nClass And enuSymbolClass.knGroupParent) <> 0 Then
                sQuery = String.Format("SELECT [Symbols].[Symbol]As [Symbol], [Country], [Exchange], [Type] " & _
                                       "FROM [Symbols] INNER JOIN [SymbolStats] ON [Symbols].[Symbol] = [SymbolStats].[Symbol] " & _
                                       "WHERE {0}", sFilter)
            Else
                sQuery = String.Format("SELECT [Symbol], [Country], [Exchange], [Type] " & _
                                       "FROM [Symbols] " & _
                                       "WHERE {0}", sFilter)
            End If

            'Go thru result and create symbols
            Dim cRs As System.Data.Common.DbDataReader
            cRs = cDB.GetDataReaderEx(sQuery)
            Dim nNumSymbols As Integer
            ' Starts as an empty array and grows 33 slots at a time. The first row raises the
            ' upper bound to 32, and the 34th row raises it to 65. Slots past the returned count
            ' stay Nothing, so callers must use the count, not aoSymbols.Length.
            ReDim aoSymbols(-1)
            Try
                Dim nSymbolCol As Integer = cRs.GetOrdinal("Symbol")
                Dim nCountryCol As Integer = cRs.GetOrdinal("Country")
                Dim nExchangeCol As Integer = cRs.GetOrdinal("Exchange")
                Dim nTypeCol As Integer = cRs.GetOrdinal("Type")
                While cRs.Read()
                    If nNumSymbols >= aoSymbols.Length Then ReDim Preserve aoSymbols(nNumSymbols + 32)
                    aoSymbols(nNumSymbols) = New CNSSymbol
                    ' GetInt16 needs Type to be stored as a 16-bit integer; the value is then cast
                    ' to enuSymbolType.
                    aoSymbols(nNumSymbols).Initialize(cRs.GetString(nSymbolCol), cRs.GetString(nCountryCol), cRs.GetString(nExchangeCol), CType(cRs.GetInt16(nTypeCol), enuSymbolType))
                    nNumSymbols += 1
                End While
            Finally
                ' Closes the reader even when a row fails to convert partway through.
                cRs.Close()
            End Try

            'Get num symbols
            Return nNumSymbols

        Catch e As Exception When FilterNativeException(IntPtr.Zero, sAddlInfo)
            LogError(e, Err.Number, Err.Description, e.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sAddlInfo, False)
        End Try

    End Function

    Public Function GetComponentFilter(ByVal sSymbol As String, ByVal sCountry As String, _
            ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As String

        Const sPROC_NAME As String = "GetComponentFilter"
        Dim sAddlInfo As String = String.Empty

        Try

            ' Reads the symbol's stored info from the database for its country and type, then
            ' builds the filter with the private overload. An unknown database or symbol returns
            ' an empty string.
            modDataGlobal.InitializeDataGlobals(False, False)
            Dim cDB As CClientDatabase = modDataGlobal.goDBCD.GetSymbolsDatabase(sCountry, nSymbolType)
            If cDB Is Nothing Then Return ""
            Dim tInfo As TypeHistoryInfo
            If Not cDB.GetSymbolInfo(sSymbol, tInfo) Then Return ""
            Return GetComponentFilter(tInfo.tSymbol)

        Catch e As Exception When FilterNativeException(IntPtr.Zero, sAddlInfo)
            LogError(e, Err.Number, Err.Description, e.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sAddlInfo, False)
        End Try

    End Function

    Public Function SymbolClass(ByVal sClass As String) As enuSymbolClass

        Const sPROC_NAME As String = "SymbolClass"
        Dim sAddlInfo As String = String.Empty

        Try

            Return TypeSymbol.SymbolClassEnum(sClass)

        Catch e As Exception When FilterNativeException(IntPtr.Zero, sAddlInfo)
            LogError(e, Err.Number, Err.Description, e.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sAddlInfo, False)
        End Try

    End Function

    Public Function IsGroupSymbolClass(ByVal sClass As String) As Boolean

        Const sPROC_NAME As String = "IsGroupSymbolClass"
        Dim sAddlInfo As String = String.Empty

        Try

            ' With GroupTrader3 authorization, a class counts as a group when either knGroupParent
            ' or knParentGroup is set; without it only knParentGroup counts.
            If goSecurity.AuthorizedGroupTrader3 Then
                Return (TypeSymbol.SymbolClassEnum(sClass) And (enuSymbolClass.knGroupParent Or enuSymbolClass.knParentGroup)) <> 0
            Else
                Return (TypeSymbol.SymbolClassEnum(sClass) And enuSymbolClass.knParentGroup) <> 0
            End If

        Catch e As Exception When FilterNativeException(IntPtr.Zero, sAddlInfo)
            LogError(e, Err.Number, Err.Description, e.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sAddlInfo, False)
        End Try

    End Function

    Public Function IsGroupSymbol(ByVal sSymbol As String, ByVal sCountry As String, _
            ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByRef nSymbolClass As enuSymbolClass) As Boolean

        Const sPROC_NAME As String = "IsGroupSymbol"
        Dim sAddlInfo As String = String.Empty

        Try

            modDataGlobal.InitializeDataGlobals(False, False)

            ' Reset first so that a failed lookup returns False with nSymbolClass at knNA.
            nSymbolClass = enuSymbolClass.knNA
            Dim tInfo As TypeHistoryInfo
            If Not modDataGlobal.goDBCD.GetSymbolInfo(sCountry, sSymbol, tInfo) Then Return False
            nSymbolClass = tInfo.tSymbol.nClass
            ' Industry-group symbols get knParentGroup added here, so they count as groups with or
            ' without authorization, and the class returned to the caller includes that extra bit.
            If tInfo.tSymbol.nType = enuSymbolType.knSymbolIndGroup Then nSymbolClass = nSymbolClass Or enuSymbolClass.knParentGroup

            If goSecurity.AuthorizedGroupTrader3 Then
                Return (nSymbolClass And enuSymbolClass.knParentGroup) <> 0 Or (nSymbolClass And enuSymbolClass.knGroupParent) <> 0
            Else
                Return (nSymbolClass And enuSymbolClass.knParentGroup) <> 0
            End If

        Catch e As Exception When FilterNativeException(IntPtr.Zero, sAddlInfo)
            LogError(e, Err.Number, Err.Description, e.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sAddlInfo, False)
        End Try

    End Function

    ''' <summary>
    ''' The branches are tried in order and only one applies. Industry groups filter on the part of
    ''' the symbol after its first two characters, and the symbol's length picks the column. For
    ''' example, XY123 gives [MG_IG3]=123, XY12 gives [MG_IG2]=12 and XY1 gives [MGSECT]=1; any
    ''' other length gives no filter. A group parent filters on [ParentSymbol], but only with
    ''' GroupTrader3 authorization. Without it the result is empty even when knParentGroup is also
    ''' set, because the last branch is then skipped.
    ''' </summary>
    Private Function GetComponentFilter(ByVal tSymbol As TypeSymbol) As String

        Dim sFilter As String = ""

        'Get component filter
        If tSymbol.nType = enuSymbolType.knSymbolIndGroup Then
            Select Case tSymbol.sSymbol.Length
                Case 5 : sFilter = "[MG_IG3]=" & tSymbol.sSymbol.Substring(2, 3)
                Case 4 : sFilter = "[MG_IG2]=" & tSymbol.sSymbol.Substring(2, 2)
                Case 3 : sFilter = "[MGSECT]=" & tSymbol.sSymbol.Substring(2, 1)
            End Select
        ElseIf (tSymbol.nClass And enuSymbolClass.knGroupParent) <> 0 Then
            If goSecurity.AuthorizedGroupTrader3 Then sFilter = "[ParentSymbol]='" & modDBUtils.SQLFixup(tSymbol.sSymbol) & "'"
        ElseIf (tSymbol.nClass And enuSymbolClass.knParentGroup) <> 0 Then
            ' Matches rows whose MemberOf text holds the symbol between tildes, with * as the
            ' wildcard in this LIKE pattern; for ABC the pattern is '*~ABC~*'.
            sFilter = "[MemberOf] LIKE '*~" & modDBUtils.SQLFixup(tSymbol.sSymbol) & "~*'"
        End If

        ' Any filter that is not empty is wrapped in parentheses and limited to Status 'A', so
        ' XY123 ends up as ([MG_IG3]=123 AND [Status] = 'A'). An empty filter stays empty, which
        ' GetComponentSymbols treats as having no components.
        If sFilter.Length <> 0 Then sFilter = "(" & sFilter & " AND [Status] = 'A')"
        Return sFilter

    End Function

#End Region

#Region " Delayed Quote Functions "

#Region " Cache File Functions "

    Public Function CacheFileEndDate() As Date

        Const sPROC_NAME As String = "CacheFileEndDate"
        Dim sAddlInfo As String = String.Empty

        Try

            ' The sentinel date is returned when no cache-file object exists.
            If goOneHistoryFile Is Nothing Then Return #1/1/1900#
            Return goOneHistoryFile.EndDate

        Catch e As Exception When FilterNativeException(IntPtr.Zero, sAddlInfo)
            LogError(e, Err.Number, Err.Description, e.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sAddlInfo, False)
        End Try

    End Function

    Public Sub SetCacheFileNumBars(ByVal nNumBars As Integer)

        Const sPROC_NAME As String = "SetCacheFileNumBars"
        Dim sAddlInfo As String = String.Empty

        Try

            ' The bar count is saved to the INI before the Nothing check, so it is recorded even
            ' when no cache object exists yet. An existing object also gets the new MaxNumBars at
            ' once.
            CIni.SaveStringToIni(gsDalrizaINI, "OmniScan", "NumBarsCached", Format(nNumBars))
            If goOneHistoryFile Is Nothing Then Exit Sub
            goOneHistoryFile.MaxNumBars = nNumBars

        Catch e As Exception When FilterNativeException(IntPtr.Zero, sAddlInfo)
            LogError(e, Err.Number, Err.Description, e.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sAddlInfo, False)
        End Try

    End Sub

    Public Sub ReleaseCacheFileMemory(ByVal sCountry As String, ByVal nSymbolType As enuSymbolType)

        Const sPROC_NAME As String = "ReleaseCacheFileMemory"
        Dim sAddlInfo As String = String.Empty

        Try

            ' Returns quietly when no cache object exists. Otherwise the whole cached history is
            ' unloaded before ForceGC runs.
            If goOneHistoryFile Is Nothing Then Exit Sub
            goOneHistoryFile.Unload()
            modAppUtils.ForceGC()

        Catch e As Exception When FilterNativeException(IntPtr.Zero, sAddlInfo)
            LogError(e, Err.Number, Err.Description, e.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sAddlInfo, False)
        End Try

    End Sub

#End Region

#End Region

#Region " Lists Functions "

    Public Function GetListFilter(ByVal sListID As String, ByVal bAnalyzedOnly As Boolean, ByRef bStaticList As Boolean, ByRef bListExists As Boolean) As String Implements IOmniScans.GetListFilter

        Const sPROC_NAME As String = "GetListFilter"
        Dim sAddlInfo As String = String.Empty

        Try

            ' Goes through GetList, so the SQL comes from a copy and bAnalyzedOnly works as it
            ' does there. An unknown ID returns Nothing with bListExists False, and bStaticList is
            ' left as the caller passed it.
            Dim oList As CSymbolList = GetList(sListID, bAnalyzedOnly)
            If oList Is Nothing Then
                bListExists = False
                Return Nothing
            Else
                bListExists = True
            End If

            ' Custom groups and static lists return SQLText; all other lists return SQLTextActive.
            ' bStaticList tells the caller which one was returned.
            If oList.IsCustomGroup Or oList.IsStatic Then
                bStaticList = True
                Return oList.SQLText
            Else
                bStaticList = False
                Return oList.SQLTextActive
            End If

        Catch e As Exception When FilterNativeException(IntPtr.Zero, sAddlInfo)
            LogError(e, Err.Number, Err.Description, e.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sAddlInfo, False)
        End Try

    End Function

    Public Function GetInputSymbol(ByVal sStartSymbol As String, ByRef sInputSymbol As String) As Boolean

        Const sPROC_NAME As String = "GetInputSymbol"
        Dim sAddlInfo As String = String.Empty

        Try

            ' Shows a modal symbol picker seeded with sStartSymbol. sInputSymbol is assigned
            ' whenever the user confirms, even with blank text, but the result is True only if it
            ' holds non-space characters. Cancelling returns False and leaves sInputSymbol
            ' unchanged.
            Dim frmNew As New VTVBA80.frmSymbolsInput(sStartSymbol)
            Try
                If frmNew.ShowDialog() = DialogResult.OK Then
                    sInputSymbol = frmNew.Symbol
                    Return sInputSymbol.Trim.Length <> 0
                End If
                Return False
            Finally
                ' Close and Dispose run on every exit path, including the early Return inside the
                ' If.
                frmNew.Close()
                frmNew.Dispose()
            End Try

        Catch e As Exception When FilterNativeException(IntPtr.Zero, sAddlInfo)
            LogError(e, Err.Number, Err.Description, e.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sAddlInfo, False)
        End Try

    End Function

    Public Function Correlation(ByVal oChildDP As VTBase80.INSDP, ByVal oParentDP As VTBase80.INSDP) As Single

        Const sPROC_NAME As String = "Correlation"
        Dim sAddlInfo As String = String.Empty

        Try

            Dim afChildClose() As Single
            Dim afParentClose() As Single

            ' Correlation, Beta and RelativeStrength all start this way: both data providers
            ' become date-aligned close arrays, and 0 is returned if either has no bars or the
            ' alignment fails.
            If Not GetAlignedArrays(oChildDP, oParentDP, afChildClose, afParentClose) Then Return 0

            Return GroupCorrelation(afChildClose, afParentClose)

        Catch e As Exception When FilterNativeException(IntPtr.Zero, sAddlInfo)
            LogError(e, Err.Number, Err.Description, e.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sAddlInfo, False)
        End Try

    End Function

    Public Function Beta(ByVal oChildDP As VTBase80.INSDP, ByVal oParentDP As VTBase80.INSDP) As Single

        Const sPROC_NAME As String = "Beta"
        Dim sAddlInfo As String = String.Empty

        Try

            Dim afChildClose() As Single
            Dim afParentClose() As Single

            If Not GetAlignedArrays(oChildDP, oParentDP, afChildClose, afParentClose) Then Return 0

            Return GroupBeta(afChildClose, afParentClose)

        Catch e As Exception When FilterNativeException(IntPtr.Zero, sAddlInfo)
            LogError(e, Err.Number, Err.Description, e.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sAddlInfo, False)
        End Try

    End Function

    Public Function RelativeStrength(ByVal oChildDP As VTBase80.INSDP, ByVal oParentDP As VTBase80.INSDP) As Single

        Const sPROC_NAME As String = "RelativeStrength"
        Dim sAddlInfo As String = String.Empty

        Try

            Dim afChildClose() As Single
            Dim afParentClose() As Single

            If Not GetAlignedArrays(oChildDP, oParentDP, afChildClose, afParentClose) Then Return 0

            Return GroupRelativeStrength(afChildClose, afParentClose)

        Catch e As Exception When FilterNativeException(IntPtr.Zero, sAddlInfo)
            LogError(e, Err.Number, Err.Description, e.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sAddlInfo, False)
        End Try

    End Function

    Public Function GetFieldDouble(ByRef tSymbol As tSymbol, ByVal sField As String, ByRef dValue As Double) As Boolean

        Const sPROC_NAME As String = "GetFieldDouble"
        Dim sAddlInfo As String = String.Empty

        Try

            ' Data globals are initialized before goDBCD is used. The caller's structure is then
            ' converted to a TypeSymbol by FromOTSymbol, and goDBCD fills dValue.
            modDataGlobal.InitializeDataGlobals(False, False)

            Dim oSymbol As New TypeSymbol
            oSymbol.FromOTSymbol(tSymbol)
            Return modDataGlobal.goDBCD.GetFieldDouble(oSymbol, sField, dValue)

        Catch e As Exception When FilterNativeException(IntPtr.Zero, sAddlInfo)
            LogError(e, Err.Number, Err.Description, e.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sAddlInfo, False)
        End Try

    End Function

    ''' <summary>
    ''' Returns False before copying anything when either provider has no records. Otherwise each
    ''' provider's bars, indexes 0 to NumRec - 1, are copied into TypeBar arrays holding the date
    ''' and the open, high, low, close and volume. GetClose then builds the two close arrays and
    ''' supplies the success flag.
    ''' </summary>
    Private Function GetAlignedArrays(ByVal oChildDP As VTBase80.INSDP, ByVal oParentDP As VTBase80.INSDP, ByRef afChildClose() As Single, ByRef afParentClose() As Single) As Boolean

        'Check for sufficient data
        If oChildDP.NumRec = 0 Or oParentDP.NumRec = 0 Then Return False

        'Create quote structures
        Dim atChild(oChildDP.NumRec - 1) As TypeBar
        For iBar As Integer = 0 To oChildDP.NumRec - 1
            atChild(iBar).dDate = oChildDP.Date(iBar)
            atChild(iBar).tQuote.SetQuote(oChildDP.Open(iBar), oChildDP.High(iBar), oChildDP.Low(iBar), oChildDP.Close(iBar), oChildDP.Volume(iBar))
        Next iBar
        Dim atParent(oParentDP.NumRec - 1) As TypeBar
        For iBar As Integer = 0 To oParentDP.NumRec - 1
            atParent(iBar).dDate = oParentDP.Date(iBar)
            atParent(iBar).tQuote.SetQuote(oParentDP.Open(iBar), oParentDP.High(iBar), oParentDP.Low(iBar), oParentDP.Close(iBar), oParentDP.Volume(iBar))
        Next iBar

        'Get CP and PP arrays
        Return GetClose(atChild, atParent, afChildClose, afParentClose)

    End Function

    Friend Shared Function AnalyzeSymbolLists(ByVal nSymbolType As enuSymbolType, ByVal bSelectedOnly As Boolean, ByVal bTechnical As Boolean, ByVal bFundamental As Boolean, _
             ByVal bForce As Boolean, ByVal colFieldsUpdated As System.Collections.Specialized.StringCollection, _
             ByVal dOverallPercent As Double, ByVal frmStatus As frmBatchDownload) As Boolean

        '---------------------------------------------------------------------------
        ' Analyzes the Symbol Lists that are based on Fundamental or Technical
        ' data and reports the progress on the given status form. The following
        ' actions are performed:
        '
        ' 1) Create the cache file if required
        ' 2) Collect the lists to analyze
        ' 3) Loop through each list and analyze it; the form is updated with
        '    the name of the current list and the overall progress
        '---------------------------------------------------------------------------
        Const sPROC_NAME As String = "AnalyzeLists"

        Dim colLists As New ArrayList
        ' Technical analysis needs the history cache file, so it is created first if absent. And
        ' evaluates both sides, so Exists is called even when bTechnical is False.
        If bTechnical And Not goOneHistoryFile.Exists() Then goOneHistoryFile.Create()

        Dim bNeedsUpdating As Boolean
        Dim bResult As Boolean
        Dim sErrors As String
        Dim sSymbolType As String = modNSDataStorage.SymbolTypeToList(nSymbolType)

        'Form initialization
        frmStatus.SetStatusMessage(TL("%1: Updating lists...", sSymbolType))
        frmStatus.SetProgressFile(0)
        ' Timing starts here for the TraceTiming call after the loop. The starting overall value
        ' is read from the form, so this progress continues from whatever the caller already
        ' showed.
        Dim dbl_Begin As Long = DateTime.Now.Ticks
        Dim nStartOverall As Integer = frmStatus.ProgressOverall

        ' 1) Collect the lists to analyze
        '------------------------------------------------------
        Dim oLists As CSymbolListCollection = goSymbolListManager.GetLists(bSelectedOnly, "")

        For nIndex As Integer = 0 To oLists.Count - 1
            ' Lists based on F qualify only when bFundamental is set, and lists based on D or M
            ' only when bTechnical is set; any other BasedOn value is never analyzed. If
            ' colFieldsUpdated is Nothing or empty, every qualifying list is taken; otherwise only
            ' lists that contain at least one of those fields are taken.
            bNeedsUpdating = (oLists.Item(nIndex).BasedOn = "F" And bFundamental) Or ((oLists.Item(nIndex).BasedOn = "D" Or oLists.Item(nIndex).BasedOn = "M") And bTechnical)
            If bNeedsUpdating Then
                If colFieldsUpdated Is Nothing OrElse colFieldsUpdated.Count = 0 OrElse oLists.Item(nIndex).ContainsAnyField(colFieldsUpdated) Then
                    colLists.Add(oLists.Item(nIndex))
                End If
            End If
        Next nIndex

        ' 2) Analyze the lists
        '------------------------------------------------------
        For nIndex As Integer = 0 To colLists.Count - 1

            'Let windows process other events
            System.Windows.Forms.Application.DoEvents()
            ' DoEvents lets the form process a Cancel click. The form's Cancelled flag is checked
            ' before each list, and a cancel returns whatever success has been gathered so far,
            ' leaving the bars short of their final values.
            If frmStatus.Cancelled Then
                Log("{0}: Updating lists cancelled.", sSymbolType)
                Return bResult
            End If

            Dim oList As CSymbolList = CType(colLists(nIndex), CSymbolList)

            Log("{0}: Updating list {1}...", sSymbolType, oList.ListName)
            frmStatus.SetStatusMessageMinor(TL("Updating %1...", oList.ListName))

            ' A failed list is logged with its errors and the loop moves on. bResult turns True at
            ' the first success and never turns back, so it means at least one list was analyzed.
            ' With no qualifying lists the result is False.
            If Not goSymbolListManager.AnalyzeList(oList, bForce, sErrors) Then
                Log("{0}, {1}: {2}", sSymbolType, oList.ListName, sErrors)
            Else
                bResult = True
            End If

            'Update progress bars
            frmStatus.SetProgressFile(CInt(100 * nIndex / colLists.Count))
            ' Progress uses the index before the current list is counted as done. With a start of
            ' 10, dOverallPercent 90 and four lists, the file bar shows 0, 25, 50, 75 and the
            ' overall bar 10, 32, 55, 78. CInt rounds 22.5 to 22 and 67.5 to 68, and the update
            ' after the loop brings the overall bar to 100.
            frmStatus.SetProgressOverall(nStartOverall + CInt(dOverallPercent * nIndex / colLists.Count))
            Threading.Thread.Sleep(1)
        Next nIndex

        TraceTiming(dbl_Begin, String.Format("Updating {0} lists took ", oLists.Count))

        'Status label
        frmStatus.SetProgressOverall(nStartOverall + CInt(dOverallPercent))
        frmStatus.SetStatusMessage(TL("%1: Updating lists completed.", sSymbolType))

        ' Return result to caller
        '------------------------------------------------------
        Return bResult

    End Function

    Friend Sub AbortListsUpdate(ByVal bFormClosed As Boolean)

        ' Registered as the progress form's abort callback in UpdateLists. It only raises
        ' mbUserAbort, which ProcessIsCancelled hands to the history file, and the outcome is the
        ' same whatever bFormClosed says.
        mbUserAbort = True

    End Sub

    Public Function AnalyzeList(ByVal oSymbolList As CSymbolList, ByVal bForce As Boolean, ByRef sErrors As String) As Boolean

        Const sPROC_NAME As String = "AnalyzeList"
        Dim sAddlInfo As String = String.Empty

        Try

            ' Returns False without touching sErrors when the list manager has not been created.
            If goSymbolListManager Is Nothing Then Return False
            Return goSymbolListManager.AnalyzeList(oSymbolList, bForce, sErrors)

        Catch e As Exception When FilterNativeException(IntPtr.Zero, sAddlInfo)
            LogError(e, Err.Number, Err.Description, e.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sAddlInfo, False)
        End Try

    End Function

    Private Sub OnFileStatus(ByVal sMessage As String)

        ' This callback, OnFileProgress and EnableCancel pass history-file events to mfrmStatus
        ' and do nothing once UpdateLists has cleared it.
        If Not mfrmStatus Is Nothing Then mfrmStatus.SetStatusMessageMinor(sMessage)

    End Sub

    Private Sub OnFileProgress(ByVal nProgress As Integer)

        If Not mfrmStatus Is Nothing Then mfrmStatus.SetProgressFile(nProgress)

    End Sub

    Private Function ProcessIsCancelled() As Boolean

        ' Polled by goOneHistoryFile through the callback registered in UpdateLists.
        Return mbUserAbort

    End Function

    Private Sub EnableCancel(ByVal bEnable As Boolean)

        If Not mfrmStatus Is Nothing Then mfrmStatus.SetCancelable(bEnable)

    End Sub

#End Region

#Region " Group Trader Settings "

    Public Function DoGroupTraderSettings(ByVal bModal As Boolean, ByRef asField() As String, ByRef asCaption() As String, ByVal nNumFields As Integer, ByRef tGroupSettings As TypeGroupTraderSettings, ByRef tETFSettings As TypeGroupTraderSettings) As Boolean

        Const sPROC_NAME As String = "DoGroupTraderSettings"
        Dim sAddlInfo As String = String.Empty

        Try

            Dim frm As New frmGroupTraderSettings

            frm.Initialize(asField, asCaption, nNumFields, tGroupSettings, tETFSettings)

            Dim eResult As DialogResult
            ' Modal mode shows the dialog and copies its values into tGroupSettings and
            ' tETFSettings only on OK; the form is disposed either way. Modeless mode keeps the
            ' form in mfrmGTSettings, returns True at once and leaves both structures unchanged.
            ' CloseGroupTraderSettings later reads the values and disposes the form.
            If bModal Then
                Try
                    mfrmGTSettings = Nothing
                    eResult = frm.ShowDialog()
                    If eResult = Windows.Forms.DialogResult.OK Then frm.GetSettings(tGroupSettings, tETFSettings)
                Finally
                    frm.Dispose()
                End Try
            Else
                mfrmGTSettings = frm
                frm.Show()
                eResult = Windows.Forms.DialogResult.OK
            End If
            Return eResult = Windows.Forms.DialogResult.OK
        Catch e As Exception When FilterNativeException(IntPtr.Zero, sAddlInfo)
            LogError(e, Err.Number, Err.Description, e.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sAddlInfo, False)
        End Try

    End Function

    Public Sub CloseGroupTraderSettings(ByVal bSaveSettings As Boolean, ByRef tGroupSettings As TypeGroupTraderSettings, ByRef tETFSettings As TypeGroupTraderSettings)

        Const sPROC_NAME As String = "CloseGroupTraderSettings"
        Dim sAddlInfo As String = String.Empty

        Try

            ' Does nothing when no modeless settings window is held. With bSaveSettings, the
            ' form's current values are copied out before the form is closed, disposed and
            ' dropped.
            If mfrmGTSettings Is Nothing Then Exit Sub
            If bSaveSettings Then mfrmGTSettings.GetSettings(tGroupSettings, tETFSettings)
            mfrmGTSettings.Close()
            mfrmGTSettings.Dispose()
            mfrmGTSettings = Nothing

        Catch e As Exception When FilterNativeException(IntPtr.Zero, sAddlInfo)
            LogError(e, Err.Number, Err.Description, e.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sAddlInfo, False)
        End Try

    End Sub

#End Region

End Class
