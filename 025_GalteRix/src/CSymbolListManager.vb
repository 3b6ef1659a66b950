' Keeps the symbol-list folders and lists that live in two Jet databases: a system database chosen
' from the root path and an optional per-profile database. Initialize has to run first. It
' migrates the list backup format recorded in the INI file, opens shared ADO and DAO connections,
' checks the required tables, optionally adjusts list fields, loads the lists and the criteria
' library, and only then sets IsInitialized. InitializeProfile refuses to run until that flag is
' set, and then loads the profile lists. The connection properties build their objects lazily and
' cache them in fields, which ReleaseDatabaseObjects closes and clears. The class also builds the
' fixed My Symbols and custom-group folders and adds user lists to the My Symbols folder.
Option Strict Off
Option Explicit On

Imports VTUtility80
Imports VTBase80
Imports VTVBA80
Imports VTEditor80

Imports System.IO
Imports System.Runtime.InteropServices

<Microsoft.VisualBasic.ComClass("B4C6A5F9-895F-4FB8-B5CE-46739BCBAA36", "531F659C-AD65-42AB-BAB8-AC0EAAC0011E", "7C22EA52-CD1A-4680-BCC3-55ABFAEC7ABE")> _
Partial Public Class CSymbolListManager

    Public Const MYSYMBOLS_LIST_ID_START As Integer = -1000000
    ''' <summary>
    ''' The list ID and the folder ID below share the value "0", so code comparing against "0" must
    ''' know whether it is looking at a list or a folder.
    ''' </summary>
    Public Const MYSYMBOLS_LIST_ID As String = "0" 'items under the "My Symbols" folder
    Public Const MYSYMBOLS_LIST_NAME As String = "My Symbols"
    Public Const MYSYMBOLS_FOLDER_ID As String = "0" 'items that are same for All profiles
    Public Const MYSYMBOLS_FOLDER_NAME As String = "My Symbols (All Profiles)"
    ''' <summary>
    ''' The profile folder is created with this ID, but its single list gets ListID "0".
    ''' </summary>
    Public Const MYSYMBOLS_PROFILE_FOLDER_ID As String = "1000000"
    Public Const MYSYMBOLS_PROFILE_FOLDER_NAME As String = "My Symbols (This Profile)"
    Public Const MYGROUPS_FOLDER_ID As String = "MYGROUPS"
    Public Const MYGROUPS_FOLDER_NAME As String = "My Custom Groups"
    Public Const PAIRTRADER_FOLDER_NAME As String = "PairTrader"

    Public Const SUMMARY_FOLDER_ID As String = "2"
    Public Const ETF_FOLDER_ID As String = "7"
    Public Const ALL_ETF_LIST_ID As String = "10305"
    Public Const FIRST_ETF_FAMILY_LIST_ID As Integer = 100001

    Public Const ALL_ANALYZED_LIST_ID As String = "1"
    Public Const POSITIONS_LIST_ID As String = "2"

    Private Const BACKUP_LISTS_FILENAME_V1 As String = "OmniScanListBackup.osb"
    Private Const BACKUP_LISTS_FILENAME_MANUAL As String = "OmniScanListBackup_Manual.osb"
    Private Const BACKUP_LISTS_FILENAME_AUTO As String = "OmniScanListBackup_Auto.osb"

    Private Const OT_BACKUP_LISTS_FILENAME_V1 As String = "OmniScanListBackup.osb"
    Private Const OT_BACKUP_LISTS_FILENAME_MANUAL As String = "OmniScanListBackup_Manual.osb"
    Private Const OT_BACKUP_LISTS_FILENAME_AUTO As String = "OmniScanListBackup_Auto.osb"


    Private Const MAX_ACCESS_FIELDS As Integer = 255
    Private Const TABLE_LOCKED_ERROR As Integer = -534447384
    Private Const TOO_MANY_FIELDS_ERROR As Integer = -68092944

#Region " Private Member Variables "

    ''' <summary>
    ''' Created on first read of Folders when still Nothing, so callers reading through the property
    ''' never get Nothing back unless the getter's own catch path is taken.
    ''' </summary>
    Private moSymbolListFolders As CSymbolListFolderCollection
    Private moCriteriaLibrary As CCriteriaRuleLibrary

    ''' <summary>
    ''' Created lazily by DBSystemLists, and its Data Source is fixed from msSystemDatabase at that
    ''' moment. A later change to the path only takes effect after ReleaseDatabaseObjects sets this
    ''' back to Nothing.
    ''' </summary>
    Private moDBSystemLists As CADOConnection
    ''' <summary>
    ''' Built lazily by DBProfileLists from msUserDatabase, with the same rule: the path is captured
    ''' only when the object is first created.
    ''' </summary>
    Private goDBProfileLists As CADOConnection
    Private moDAOSystemLists As dao.Database
    Private msSQLSymbolListTable As String = "Lists"
    Private msSQLSymbolFolderTable As String = "Folders"
    Private msSQLSymbolsTable As String = "Symbols"
    Private msSQLSymbolListTableBackup As String = "ListsBackup"
    Private msSQLSymbolFolderTableBackup As String = "FoldersBackup"
    Private msProfileListTable As String = "OmniScanLists"

    ''' <summary>
    ''' Set by Initialize before OpenDatabaseObjects runs, because DBSystemLists and the DAO open
    ''' both read it.
    ''' </summary>
    Private msSystemDatabase As String
    ''' <summary>
    ''' Nothing until Initialize sets it to an empty string. OpenDatabaseObjects tests its Length,
    ''' so that method needs this field assigned first.
    ''' </summary>
    Private msUserDatabase As String
    ''' <summary>
    ''' Filled by Initialize from the Number column of the Version table.
    ''' </summary>
    Private msVersion As String
    Private mbIsInitialized As Boolean
    Private mbETFDataReady As Boolean

    ''' <summary>
    ''' OpenDatabaseObjects treats Nothing here as meaning the profile database is not yet open.
    ''' </summary>
    Private mrsProfileLists As dao.Recordset
    ''' <summary>
    ''' Nothing until Initialize creates it, so reading Timeframes before Initialize dereferences
    ''' Nothing.
    ''' </summary>
    Private mcolTimeframes As SortedList(Of CPeriod, CPeriod)

    ''' <summary>
    ''' Lowered by one before each new My Symbols list is created, so successive lists get
    ''' successively smaller IDs.
    ''' </summary>
    Private mnLastMySymbolsId As Integer
    '*************************************************************************************
    '* PROPERTY:             CSymbolListManager.Folders
    '*
    '* Description:          Gets or sets the symbol list folders collection.
    '*
    '* Returns:              Symbol list folders collection
    '*************************************************************************************
    Public Property Folders() As CSymbolListFolderCollection
        Get
            Dim sNativeStack As String = String.Empty
            Try
                If moSymbolListFolders Is Nothing Then
                    moSymbolListFolders = New CSymbolListFolderCollection()
                End If
                Return moSymbolListFolders
            Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeStack)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
            End Try
        End Get
        Set(ByVal value As CSymbolListFolderCollection)
            moSymbolListFolders = value
        End Set
    End Property

    Public ReadOnly Property IsInitialized() As Boolean
        Get
            Dim sNativeStack As String = String.Empty
            Try
                Return mbIsInitialized
            Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeStack)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
            End Try
        End Get
    End Property

    Public ReadOnly Property ETFDataReady() As Boolean
        Get
            Dim sNativeStack As String = String.Empty
            Try
                Return mbETFDataReady
            Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeStack)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
            End Try
        End Get
    End Property

    Public ReadOnly Property DBSystemLists() As CADOConnection
        Get
            Dim sNativeStack As String = String.Empty
            Try
                If moDBSystemLists Is Nothing Then
                    ' The connection object is only constructed here. OpenDatabaseObjects calls
                    ' Open on it whenever its state is not Open.
                    moDBSystemLists = New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";" + _
                                    "Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;" + _
                                    "Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;" + _
                                    "Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;" + _
                                    "Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;" + _
                                    "Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;" + _
                                    "Extended Properties=;Mode=Share Deny None;Persist Security Info=False;" + _
                                    "Data Source=" & Me.msSystemDatabase)

                End If
                Return (moDBSystemLists)
            Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeStack)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
            End Try
        End Get
    End Property

    Public ReadOnly Property DBProfileLists() As CADOConnection
        Get
            Dim sNativeStack As String = String.Empty
            Try
                If goDBProfileLists Is Nothing Then
                    goDBProfileLists = New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";" + _
                                        "Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;" + _
                                        "Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;" + _
                                        "Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;" + _
                                        "Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;" + _
                                        "Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;" + _
                                        "Extended Properties=;Mode=Share Deny None;Persist Security Info=False;" + _
                                        "Data Source=" & Me.msUserDatabase)
                End If

                Return (goDBProfileLists)
            Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeStack)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
            End Try
        End Get
    End Property

    <CLSCompliant(False)> _
    Public ReadOnly Property DAOSystemLists() As dao.Database
        Get
            Dim sNativeStack As String = String.Empty
            Try
                If moDAOSystemLists Is Nothing Then
                    ' The second argument False asks DAO to open the database in shared rather
                    ' than exclusive mode.
                    moDAOSystemLists = goDBEngine.OpenDatabase(Me.msSystemDatabase, False)
                End If
                Return moDAOSystemLists
            Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeStack)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
            End Try
        End Get
    End Property

    Public ReadOnly Property Timeframes() As IList(Of CPeriod)
        Get
            Dim sNativeStack As String = String.Empty
            Try
                ' Values of a SortedList come back ordered by key, so timeframes are listed in
                ' CPeriod key order.
                Return mcolTimeframes.Values
            Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeStack)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
            End Try
        End Get
    End Property

#End Region

#Region " Public Methods "

    '*************************************************************************************
    '* METHOD:               CSymbolListManager.Initialize()
    '*
    '* Description:          Initializes the symbol list manager. If database is corrupted, returns error.
    '*
    '* Parameters:           bAllowCleanUp   -   Cleans up the list fields when True.
    '*************************************************************************************
    Public Function Initialize(Optional ByVal bAllowCleanUp As Boolean = True) As Boolean
        Dim vSystemTables() As String
        Dim nTable As Integer
        Dim bErr As Boolean

        Dim saFields As Collections.Specialized.StringCollection
        Dim saDeletedFields As Collections.Specialized.StringCollection
        Dim sNativeStack As String = String.Empty

        Try

            ' All five tables must exist in the system database, otherwise Initialize gives up.
            vSystemTables = {"Folders", "Lists", "IndustryGroups", "FundamentalCriteria", "CriteriaLibrary"}

            'create my symbols directory if it doesn't exist
            If Not Directory.Exists(AppPath() & "\My Symbols") Then
                Directory.CreateDirectory(AppPath() & "\My Symbols")
            End If

            mcolTimeframes = New SortedList(Of CPeriod, CPeriod)

            ' A missing INI entry defaults to "1". A non-numeric value makes Integer.Parse throw,
            ' which only the outer filtered catch can handle.
            Dim nListsBackupVersion As Integer = Integer.Parse(CIni.LoadStringFromIni(GetDalrizaIniFile(), "OmniScan", "ListsBackupVersion", "1"))
            If nListsBackupVersion = 1 Then
                ' If conversion throws, the exception is logged and the version stays 1, so the
                ' conversion is tried again on the next Initialize.
                Try
                    ConvertListsBackupV1ToV2()
                    CIni.SaveStringToIni(GetDalrizaIniFile(), "OmniScan", "ListsBackupVersion", "2")
                Catch ex As Exception
                    LogException(ex, True)
                End Try
            End If

            ' Emptying the profile path keeps OpenDatabaseObjects from opening a profile database
            ' during system start-up.
            Me.msUserDatabase = ""
            Me.msSystemDatabase = CFileDatabase.GetSymbolsDatabaseName(gsRootPath, "US", enuSymbolType.enuStock, CFileDatabase.enuDatabaseType.enuWorking)

            ' This call fills moDBSystemLists through the DBSystemLists property, and the table
            ' check below reads that field directly.
            Me.OpenDatabaseObjects()

            ' The loop does not stop at the first missing table, so every missing table gets its
            ' own log line before the single failure below.
            For nTable = 0 To vSystemTables.Length - 1
                If Not moDBSystemLists.TableExists(vSystemTables(nTable)) Then
                    Log("{0}: Table does not exists. Upgrade to OmniScan with dbu files.", vSystemTables(nTable))
                    bErr = True   ' no db
                End If
            Next nTable

            If bErr Then
                Log("OmniScan not installed or database is corrupted.")

                ' Connections are released before returning False, and mbIsInitialized stays
                ' False, so InitializeProfile will refuse to run.
                Me.Terminate()

                Initialize = False
                Exit Function
            End If


            Me.msVersion = DBSystemLists.ExecuteScalar("SELECT Number FROM Version")

            ' AndAlso short-circuits, so CleanupListFields is not called at all when cleanup is
            ' disallowed. AddRemoveFields runs only when cleanup reports True, and it receives the
            ' same two collections.
            If bAllowCleanUp AndAlso CleanupListFields(saFields, saDeletedFields) = True Then
                Try
                    AddRemoveFields(saFields, saDeletedFields)
                Catch ex As Exception
                    Log("Symbol Lists Manager Add/Remove fields error: {0}", ex.Message)
                End Try
            End If

            'Global List Names
            If Not LoadAllLists() Then
                ' Same early exit as a missing table: connections closed, False returned, and the
                ' manager not marked initialized.
                Me.Terminate()
                Log("Initialize", "OmniScan: Load lists failed.")
                Initialize = False
                Exit Function
            End If

            ' The criteria library is a single shared instance, loaded here from the system
            ' connection.
            Me.moCriteriaLibrary = CCriteriaRuleLibrary.GetInstance
            CCriteriaRuleLibrary.LoadCriteriaLibrary(Me.DBSystemLists)

            UpdateAllAnalyzedList()

            ' ETF data counts as ready only if the Category table exists in the system database.
            Me.mbETFDataReady = DBSystemLists.TableExists("Category")

            ' Set after every earlier step has succeeded, so a filtered exception above leaves the
            ' flag False. Initialize then returns its default False without releasing the
            ' connections.
            Me.mbIsInitialized = True


            Initialize = True
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
        End Try

    End Function

    '*************************************************************************************
    '* METHOD:               CSymbolListManager.Terminate()
    '*
    '* Description:          Terminates the symbol list manager and closes the database.
    '*************************************************************************************
    Public Sub Terminate()
        Dim sNativeStack As String = String.Empty

        Try
            ReleaseDatabaseObjects()
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
        End Try

    End Sub

    Public Function InitializeProfile(ByVal sProfileDatabase As String) As Boolean
        Dim sNativeStack As String = String.Empty

        Try

            ' A profile can only be attached after a successful Initialize, because the system
            ' lists must already be loaded.
            If Not Me.mbIsInitialized Then
                InitializeProfile = False
                Exit Function
            End If

            ' Any previous profile is closed first. An empty path therefore still leaves the old
            ' profile closed, with msUserDatabase empty.
            Me.TerminateProfile()

            Me.msUserDatabase = sProfileDatabase

            ' A Nothing argument fails here with a NullReferenceException, not a False return.
            If Me.msUserDatabase.Length = 0 Then
                InitializeProfile = False
                Exit Function
            End If

            ' The order matters: open the database, load its static lists, clean them, mark
            ' analyzed lists, then rebuild the all-analyzed list from the result.
            Me.OpenProfileDatabase()
            Me.LoadProfileStaticLists()
            Me.CleanupProfileLists()
            Me.SetListsAnalyzedFlag()
            Me.UpdateAllAnalyzedList()

            InitializeProfile = True

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
        End Try

    End Function

    Public Sub TerminateProfile()
        Dim sNativeStack As String = String.Empty

        Try
            CloseProfileDatabase()
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
        End Try

    End Sub

    Public Sub ReleaseDatabaseObjects()
        Dim sNativeStack As String = String.Empty

        Try

            ' Each field is set back to Nothing after closing, so the lazy properties and
            ' OpenDatabaseObjects build fresh objects from the current paths next time.
            If Not Me.moDAOSystemLists Is Nothing Then
                Me.moDAOSystemLists.Close()
                Me.moDAOSystemLists = Nothing
            End If

            If Not moDBSystemLists Is Nothing Then
                moDBSystemLists.Close()
                moDBSystemLists = Nothing
            End If

            CloseProfileDatabase()

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
        End Try

    End Sub

    Public Sub OpenDatabaseObjects()
        Dim sNativeStack As String = String.Empty

        Try

            'reopen db
            If Me.moDBSystemLists Is Nothing OrElse Me.moDBSystemLists.State <> ConnectionState.Open Then
                DBSystemLists.Open()
            End If

            If Me.moDAOSystemLists Is Nothing Then
                Me.moDAOSystemLists = goDBEngine.OpenDatabase(Me.msSystemDatabase, False)
            End If

            ' With Option Strict Off, a non-zero Length converts to True. The profile database is
            ' opened only when a path is set and the profile recordset is Nothing.
            If Me.msUserDatabase.Length AndAlso mrsProfileLists Is Nothing Then
                Me.OpenProfileDatabase()
            End If

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
        End Try

    End Sub

    ' Creates an empty copy of the system Lists table in the profile database.
    Public Function AddProfileListsTable() As Boolean
        Dim sSQL As String
        Dim sNativeStack As String = String.Empty

        Try

            ' The moDBSystemLists check stands in for "Initialize has opened the system database".
            ' The copy itself links to the system file through msSystemDatabase.
            If goGlobals.gdbProfile Is Nothing OrElse moDBSystemLists Is Nothing Then
                AddProfileListsTable = False
                Exit Function
            End If

            ' An existing Lists table is left untouched and reported as success.
            If DAOTableExists(goGlobals.gdbProfile, "Lists") Then
                AddProfileListsTable = True
                Exit Function
            End If
            ' The system Lists table is first linked into the profile database as _OSLists.
            ' Selecting from it with WHERE 0=1 copies its structure into a new Lists table but no
            ' rows. The link is then deleted.
            DAOCreateLinkedTable(goGlobals.gdbProfile, "_OSLists", "Lists", msSystemDatabase)
            sSQL = "SELECT _OSLists.* INTO [Lists] " & _
                   "FROM [_OSLists] " & _
                   "WHERE 0=1"
            goGlobals.gdbProfile.Execute(sSQL)
            ' The TableDefs collection is refreshed so the new table is visible to the existence
            ' check below.
            goGlobals.gdbProfile.TableDefs.Refresh()
            DAODeleteTable(goGlobals.gdbProfile, "_OSLists")

            ' The result is whether Lists exists after the copy, not whether each step reported
            ' success.
            AddProfileListsTable = DAOTableExists(goGlobals.gdbProfile, "Lists")

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
        End Try

    End Function

#End Region

#Region " Private Methods "

    ''' <summary>
    ''' Builds only the empty, fixed My Symbols folder with ID "0". AddMySymbolsList later finds it
    ''' by that ID and adds lists to it.
    ''' </summary>
    Public Function CreateMySymbolsFolderAndList() As CSymbolListFolder
        Dim sNativeStack As String = String.Empty
        Try
            Dim oFolder As New CSymbolListFolder(MYSYMBOLS_FOLDER_NAME)
            With oFolder
                .FolderID = MYSYMBOLS_FOLDER_ID
                .IsDeletable = False
                .IsEditable = False
                .IsViewable = False
            End With

            Return oFolder
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
        End Try
    End Function

    ''' <summary>
    ''' Unlike the other builders, this one has no Try block, so any exception reaches the caller.
    ''' </summary>
    Private Function CreateMySymbolsProfileFolderAndList() As CSymbolListFolder
        Dim oFolder As CSymbolListFolder
        Dim oList As New CSymbolList(MYSYMBOLS_LIST_NAME, MYSYMBOLS_PROFILE_FOLDER_ID)
        With oList
            ' The profile list takes ID "0" and the same folder lookup ID. It is always analyzed
            ' and cannot be deleted or edited.
            .ListID = "0"
            .SetDefaultProperties(enuListType.enuStaticSymbolList)
            .IsAlwaysAnalyzed = True
            .IsDeletable = False
            .IsEditable = False
            .FolderLookupID = "0"
            ' The count is read from a file named after the list, with no SymbolToFile conversion
            ' of the name.
            .Count = CCustomGroupManager.ReadSymbolsCount(AppPath() & "\My Symbols\" & MYSYMBOLS_LIST_NAME)
        End With

        oFolder = New CSymbolListFolder(MYSYMBOLS_PROFILE_FOLDER_NAME)
        With oFolder
            .FolderID = MYSYMBOLS_PROFILE_FOLDER_ID
            .IsDeletable = False
            .IsEditable = False
            .IsViewable = False
            .Lists.AddList(oList)
        End With

        Return oFolder
    End Function

    Public Function AddMySymbolsList(ByVal sListName As String) As CSymbolList
        Dim oParentFolder As CSymbolListFolder
        Dim sNativeStack As String = String.Empty
        Try
            'Check if a list with same name already exists
            Dim oSymbolList As CSymbolList = FindListByName(sListName)
            If Not oSymbolList Is Nothing Then Return oSymbolList

            'If not create new list
            oSymbolList = New CSymbolList(sListName, MYSYMBOLS_FOLDER_ID)
            ' For example, a counter at -3 becomes -4, so the new list gets ListID "-4" and the
            ' same FolderLookupID.
            mnLastMySymbolsId -= 1
            With oSymbolList
                .ListID = mnLastMySymbolsId.ToString
                .FolderLookupID = .ListID
                .SetDefaultProperties(enuListType.enuStaticSymbolList)
                .IsDeletable = True
                .IsAlwaysAnalyzed = False
                ' The symbol count comes from a file in the My Symbols directory whose name is the
                ' list name converted by SymbolToFile.
                .Count = CCustomGroupManager.ReadSymbolsCount(AppPath() & "\My Symbols\" & CFileDatabase.SymbolToFile(sListName))
                .IsEditable = True
            End With

            'get target folder
            oParentFolder = FindFolderByID(Nothing, MYSYMBOLS_FOLDER_ID)
            With oParentFolder
                .Lists.AddList(oSymbolList)
            End With

            Return oSymbolList
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
        End Try
    End Function

    ''' <summary>
    ''' Builds an empty, fixed custom-groups folder with ID "MYGROUPS" that cannot be deleted,
    ''' edited or viewed.
    ''' </summary>
    Public Function CreateMyCustomGroupsFolder() As CSymbolListFolder
        Dim sNativeStack As String = String.Empty
        Try
            Dim oFolder As New CSymbolListFolder(MYGROUPS_FOLDER_NAME)
            With oFolder
                .FolderID = MYGROUPS_FOLDER_ID
                .IsDeletable = False
                .IsEditable = False
                .IsViewable = False
            End With

            Return oFolder
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
        End Try
    End Function

#End Region

End Class
