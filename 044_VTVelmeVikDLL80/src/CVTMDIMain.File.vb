''' <summary>
''' File menu: profiles (maps, *.vtp in the PROFILES folder) are databases that hold the profile's
''' settings (table INI, goProfileIni) and its symbols (table FocusList). New, Open and the recent
''' profile list open one, Save As copies the open one to a new name, Delete removes one, Import
''' adds the symbols of another profile, map, OmniTrader profile (*.otp) or symbol list to the open
''' profile, Exit closes the program.
''' </summary>
Partial Public Class CVTMDIMain

    Private Const FOCUS_LIST_TABLE As String = "FocusList"
    Private Const PROFILES_FOLDER As String = "PROFILES"
    Private Const SYMBOL_LISTS_FOLDER As String = "Lists\US"
    Private Const PROFILE_EXT As String = ".vtp"
    Private Const INI_SECT_RECENT_PROFILES As String = "RecentProfileList"

    Private msProfilePath As String = String.Empty

    Friend ReadOnly Property ProfilesFolder() As String
        Get
            Return IO.Path.Combine(msAppPath, PROFILES_FOLDER)
        End Get
    End Property

    ''' <summary>
    ''' Path of the open profile; empty while none is open.
    ''' </summary>
    Friend ReadOnly Property ProfilePath() As String
        Get
            Return msProfilePath
        End Get
    End Property

#Region "Profiles"

    ''' <summary>
    ''' An empty name means the dialog was cancelled. A profile of that name is replaced (the save
    ''' dialog has asked about it).
    ''' </summary>
    Public Sub mnuFileNewClick(ByVal sProfile As String) Implements IVTMDIMain.mnuFileNewClick
        If sProfile.Length = 0 Then Exit Sub
        If String.Equals(sProfile, msProfilePath, StringComparison.OrdinalIgnoreCase) Then CloseProfile()
        If IO.File.Exists(sProfile) Then IO.File.Delete(sProfile)

        Dim oDB As DAO.Database = goDBEngine.CreateDatabase(sProfile, ";LANGID=0x0409;CP=1252;COUNTRY=0")
        oDB.Execute("CREATE TABLE [" & FOCUS_LIST_TABLE & "] ([Symbol] TEXT(20), [Country] TEXT(5), [ExchangeName] TEXT(20), [Type] SHORT, [Name] TEXT(50) DEFAULT '', [NVIndustry] TEXT(50) DEFAULT '')")
        CreateAlertTables(oDB)
        oDB.Close()
        Log("Profile created: {0}", sProfile)

        OpenProfile(sProfile)
        moUI.InitializeProfileList()
    End Sub

    Public Sub mnuFileOpenClick(ByVal sProfile As String) Implements IVTMDIMain.mnuFileOpenClick
        If sProfile.Length = 0 Then Exit Sub
        OpenProfile(sProfile)
    End Sub

    ''' <summary>
    ''' A profile of the recent profile list; one that is gone is dropped from the list.
    ''' </summary>
    Public Sub mnuFileOpenProfileClick(ByVal sProfileName As String) Implements IVTMDIMain.mnuFileOpenProfileClick
        If Not IO.File.Exists(sProfileName) Then
            MsgBox(TL("The profile %1 no longer exists.", sProfileName), MsgBoxStyle.Exclamation)
            moUI.UpdateRecentFileList("")
            Exit Sub
        End If
        OpenProfile(sProfileName)
    End Sub

    ''' <summary>
    ''' Copies the open profile to the new name and goes on with the copy.
    ''' </summary>
    Public Sub mnuFileSaveAsClick(ByVal sProfile As String) Implements IVTMDIMain.mnuFileSaveAsClick
        If sProfile.Length = 0 OrElse msProfilePath.Length = 0 Then Exit Sub
        If String.Equals(IO.Path.GetFullPath(sProfile), IO.Path.GetFullPath(msProfilePath), StringComparison.OrdinalIgnoreCase) Then Exit Sub

        Dim sSource As String = msProfilePath
        CloseProfile()
        IO.File.Copy(sSource, sProfile, True)
        Log("Profile {0} saved as {1}", sSource, sProfile)

        OpenProfile(sProfile)
        moUI.InitializeProfileList()
    End Sub

    ''' <summary>
    ''' Deletes the chosen profile; the open one is closed first. The recent profile list drops it.
    ''' </summary>
    Public Sub mnuFileDeleteClick(ByVal sProfile As String) Implements IVTMDIMain.mnuFileDeleteClick
        If sProfile.Length = 0 OrElse Not IO.File.Exists(sProfile) Then Exit Sub
        If msProfilePath.Length > 0 AndAlso String.Equals(IO.Path.GetFullPath(sProfile), IO.Path.GetFullPath(msProfilePath), StringComparison.OrdinalIgnoreCase) Then CloseProfile()

        IO.File.Delete(sProfile)
        Log("Profile deleted: {0}", sProfile)

        moUI.UpdateRecentFileList("")
        moUI.InitializeProfileList()
    End Sub

    ''' <summary>
    ''' At the start, as Tools > Options says (Choose Profile on Startup): the last profile used
    ''' opens (one that is gone is dropped from the recent list with the list's message), or File >
    ''' Open lets the user choose. A start with /AutoBuild (the build's remote control) opens none.
    ''' </summary>
    Private Sub OpenStartupProfile(ByVal sLastProfile As String)
        If msCommandArgs.Contains("/AutoBuild") Then Exit Sub
        If goGlobals.goIni.LoadData(INI_SECT_OPTIONS, "Choose Profile on Startup", False) Then
            CType(CType(moUI, Form).MainMenuStrip.Items("mnuFile"), ToolStripMenuItem).DropDownItems("mnuFileOpen").PerformClick()
        ElseIf sLastProfile.Length > 0 Then
            mnuFileOpenProfileClick(sLastProfile)
        End If
    End Sub

    Private Sub OpenProfile(ByVal sProfile As String)
        If Not IO.File.Exists(sProfile) Then
            MsgBox(TL("The profile %1 does not exist.", sProfile), MsgBoxStyle.Exclamation)
            Exit Sub
        End If
        CloseProfile()
        ApplyDataCorrections()

        goGlobals.gdbProfile = goDBEngine.OpenDatabase(sProfile)
        goProfileIni = New CIni(sProfile, INI_TABLE)
        msProfilePath = sProfile
        goPatternMgr.LoadSettings(sProfile)
        SetProcessProfile(sProfile)
        OpenProfileAlerts()

        ' The caption names the profile; the recent profile list gets it on top, spelt with this
        ' system's separators (the File dialogs give "...\PROFILES/A.vtp"), so that it is listed once.
        moUI.SetProfileCaption(IO.Path.GetFileNameWithoutExtension(sProfile), sProfile.Replace("\"c, IO.Path.DirectorySeparatorChar).Replace("/"c, IO.Path.DirectorySeparatorChar), True)
        ' The Pro (VBA) and Elite Trader items follow the licence (037 CSecurity).
        moUI.EnableMenus(True, AuthorizedPRO, AuthorizedEliteTrader)
        Log("Profile opened: {0}", sProfile)
        RefreshFocusLists()
    End Sub

    Private Sub CloseProfile()
        If msProfilePath.Length = 0 Then Exit Sub

        CloseAllCharts()
        goPatternMgr.CloseProfile()
        If goProfileIni IsNot Nothing Then goProfileIni.Dispose()
        goProfileIni = Nothing
        CloseProfileAlerts()
        If goGlobals.gdbProfile IsNot Nothing Then goGlobals.gdbProfile.Close()
        goGlobals.gdbProfile = Nothing
        SetProcessProfile("")
        Log("Profile closed: {0}", msProfilePath)
        msProfilePath = String.Empty
        RefreshFocusLists()

        moUI.SetProfileCaption("", "", False)
        moUI.EnableMenus(False, AuthorizedPRO, AuthorizedEliteTrader)
    End Sub

#End Region

#Region "Import"

    ''' <summary>
    ''' Symbols of a profile, map or OmniTrader profile (FocusList) or of a text file (one symbol a
    ''' line) picked in the browse dialog.
    ''' </summary>
    Public Sub mnuFileImportBrowseClick(ByVal sFile As String) Implements IVTMDIMain.mnuFileImportBrowseClick
        If sFile.Length = 0 Then Exit Sub
        ImportSymbols(sFile)
    End Sub

    ''' <summary>
    ''' A profile or map of an earlier product (its PROFILES folder), or an OmniScans list (bScans).
    ''' </summary>
    Public Sub mnuFileImportFromOtherProductsClick(ByVal bScans As Boolean, ByVal sFile As String) Implements IVTMDIMain.mnuFileImportFromOtherProductsClick
        If bScans Then
            ImportOmniScansList()
            Exit Sub
        End If
        If sFile.Length = 0 Then Exit Sub
        ImportSymbols(sFile)
    End Sub

    ''' <summary>
    ''' One of the symbol lists shipped in Lists\US (the menu shows its name).
    ''' </summary>
    Public Sub mnuFileImportListClick(ByVal sCaption As String) Implements IVTMDIMain.mnuFileImportListClick
        ImportSymbols(ShippedList(sCaption))
    End Sub

    Private Function ShippedList(ByVal sName As String) As String
        Return IO.Path.Combine(IO.Path.Combine(msAppPath, SYMBOL_LISTS_FOLDER), sName & PROFILE_EXT)
    End Function

    ''' <summary>
    ''' Adds the symbols of sSource that the open profile (or the profile database oTarget) lacks;
    ''' returns how many were added.
    ''' </summary>
    Friend Function ImportSymbols(ByVal sSource As String, Optional ByVal oTarget As DAO.Database = Nothing) As Integer
        If oTarget Is Nothing AndAlso msProfilePath.Length = 0 Then
            MsgBox(TL("Open a profile first."), MsgBoxStyle.Exclamation)
            Return 0
        End If

        Dim oSymbols As New List(Of Object())
        Dim sExt As String = IO.Path.GetExtension(sSource).ToLowerInvariant()
        If sExt = ".txt" OrElse sExt = ".csv" Then
            For Each sLine As String In IO.File.ReadAllLines(sSource)
                Dim sSymbol As String = sLine.Split(","c)(0).Trim().ToUpperInvariant()
                If sSymbol.Length > 0 Then oSymbols.Add(New Object() {sSymbol, "US", "", CShort(enuSymbolType.enuSymbolTypeStock)})
            Next
        Else
            Dim oSourceDB As DAO.Database = goDBEngine.OpenDatabase(sSource)
            Try
                Dim rsSource As DAO.Recordset = oSourceDB.OpenRecordset("SELECT [Symbol], [Country], [ExchangeName], [Type] FROM [" & FOCUS_LIST_TABLE & "]")
                Do While Not rsSource.EOF
                    oSymbols.Add(New Object() {rsSource.Fields("Symbol").Value, rsSource.Fields("Country").Value, rsSource.Fields("ExchangeName").Value, rsSource.Fields("Type").Value})
                    rsSource.MoveNext()
                Loop
                rsSource.Close()
            Finally
                oSourceDB.Close()
            End Try
        End If

        Dim rsTarget As DAO.Recordset = If(oTarget, goGlobals.gdbProfile).OpenRecordset(FOCUS_LIST_TABLE)
        Dim oHave As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        Do While Not rsTarget.EOF
            oHave.Add(SymbolKey(rsTarget.Fields("Symbol").Value, rsTarget.Fields("Country").Value, rsTarget.Fields("ExchangeName").Value))
            rsTarget.MoveNext()
        Loop
        Dim nAdded As Integer
        For Each aoSymbol As Object() In oSymbols
            If oHave.Add(SymbolKey(aoSymbol(0), aoSymbol(1), aoSymbol(2))) Then
                rsTarget.AddNew()
                rsTarget.Fields("Symbol").Value = aoSymbol(0)
                rsTarget.Fields("Country").Value = aoSymbol(1)
                rsTarget.Fields("ExchangeName").Value = aoSymbol(2)
                rsTarget.Fields("Type").Value = aoSymbol(3)
                rsTarget.Update()
                nAdded += 1
            End If
        Next
        rsTarget.Close()

        Log("Imported {0} symbols from {1} into {2}", nAdded, sSource, If(oTarget Is Nothing, msProfilePath, oTarget.Name))
        Return nAdded
    End Function

    Private Shared Function SymbolKey(ByVal oSymbol As Object, ByVal oCountry As Object, ByVal oExchange As Object) As String
        Return String.Concat(oSymbol, "|", oCountry, "|", oExchange)
    End Function

#End Region

    ''' <summary>
    ''' Saves the chart windows' places, closes the profile and the program.
    ''' </summary>
    Public Sub mnuFileExitClick() Implements IVTMDIMain.mnuFileExitClick
        mbExiting = True
        goGlobals.gbExit = True
        Log("--- Exit ---")
        CloseProfile()
        StopProcessLibrary()
        goBrokerManager.Shutdown()
        goPatternMgr.Dispose()
        moUI.KillTheApp()
    End Sub

End Class
