''' <summary>
''' The data library (025 GalteRix) joined to the program: at the start the OmniData batch
''' download, the options data, the OmniData data source and OmniScans are made and handed to the
''' program through CGlobals (OmniScans through the process library's CProcessGlobals); the data
''' settings are the product's settings file (DALRIZA.INI in the shared data folder, [OmniData]: Path, and
''' UserID and Password stored TripleDES-encrypted as Base64). The symbol lists window, the data
''' update and the data servers' settings are the menus' jobs here.
''' </summary>
Partial Public Class CVTMDIMain

    Private moOmniScans As GalteRix.COmniScans
    Private mfrmSymbolLists As Form
    ''' <summary>OmniScans' lists are open (OmniData was installed when OmniScans started).</summary>
    Private mbOmniScansOpen As Boolean

    ''' <summary>Makes the data library's objects and gives them to the program.</summary>
    Private Sub StartDataLibrary()
        Dim sIni As String = GalteRix.GetDalrizaIniFile()
        Dim sDataPath As String = CIni.LoadStringFromIni(sIni, "OmniData", "Path", IO.Path.Combine(msAppPath, "OmniData"))

        Dim oBatchDownload As New GalteRix.CBatchDownload
        oBatchDownload.Initialize(sDataPath, StoredCredential(sIni, "UserID"), StoredCredential(sIni, "Password"), False)
        goGlobals.goOmniDataBatchDownload = oBatchDownload
        goGlobals.goLSNSData = New GalteRix.CLSNSData

        Dim oOptionsData As New GalteRix.COptionsDataManager
        oOptionsData.Initialize(sDataPath)
        goGlobals.goOptionsDataManager = oOptionsData

        moOmniScans = New GalteRix.COmniScans
        StartOmniScans()
    End Sub

    ''' <summary>Starts OmniScans over the installed OmniData; notes whether its lists opened (for the program's parts too: goGlobals.OmniScans).</summary>
    Private Sub StartOmniScans()
        mbOmniScansOpen = moOmniScans.IsInstalled
        moOmniScans.Initialize("", enuSymbolType.enuSymbolTypeStock, False)
        mbOmniScansOpen = mbOmniScansOpen AndAlso Not moOmniScans.IsCorrupted
        goGlobals.OmniScans = mbOmniScansOpen
    End Sub

    ''' <summary>A credential of the data settings (TripleDES as Base64); "" when none is set.</summary>
    Private Shared Function StoredCredential(ByVal sIni As String, ByVal sKey As String) As String
        Dim sStored As String = CIni.LoadStringFromIni(sIni, "OmniData", sKey, "")
        If sStored.Length = 0 Then Return ""
        Return GalteRix.DecryptTripleDES(Convert.FromBase64String(sStored))
    End Function

    ''' <summary>
    ''' Edit > Symbol List: the symbol lists window (one at a time), over the installed OmniData.
    ''' </summary>
    Public Sub mnuEditSymbolListClick() Implements IVTMDIMain.mnuEditSymbolListClick
        ' OmniData installed since the start is opened now.
        If Not mbOmniScansOpen Then StartOmniScans()
        If Not mbOmniScansOpen Then
            MsgBox(TL("OmniData is not installed, so there are no symbol lists."), MsgBoxStyle.Information, TL("Symbol Lists"))
            Exit Sub
        End If
        If mfrmSymbolLists Is Nothing OrElse mfrmSymbolLists.IsDisposed Then
            mfrmSymbolLists = New Form With {.Text = TL("Symbol Lists"), .ClientSize = New Drawing.Size(700, 460), .ShowInTaskbar = False}
            mfrmSymbolLists.Controls.Add(New GalteRix.ctlOmniScans With {.Dock = DockStyle.Fill})
            mfrmSymbolLists.Show(CType(moUI, IWin32Window))
        End If
        mfrmSymbolLists.Activate()
    End Sub

    ''' <summary>
    ''' File > Import Data: updates the installed OmniData (stocks, funds, indexes, futures) from
    ''' the data service.
    ''' </summary>
    Public Sub mnuFileImportDataClick() Implements IVTMDIMain.mnuFileImportDataClick
        DownloadData(IMPORT_TYPES)
    End Sub

    Private Shared ReadOnly IMPORT_TYPES() As enuSymbolType = {enuSymbolType.enuSymbolTypeStock, enuSymbolType.enuSymbolTypeFund, enuSymbolType.enuSymbolTypeIndex, enuSymbolType.enuSymbolTypeFuture}

    ''' <summary>
    ''' File > Import Data's batch download of the installed OmniData of the types given; the data
    ''' in use (charts, lists, the paper positions) then holds the bars downloaded.
    ''' </summary>
    Private Sub DownloadData(ByVal anTypes() As enuSymbolType)
        Dim abSymbolsDBUpdated() As Boolean = Nothing, abFieldsUpdated() As Boolean = Nothing
        If goGlobals.goOmniDataBatchDownload.DownloadBatch(CType(moUI, Control).Handle.ToInt32, False, anTypes, anTypes.Length, True, abSymbolsDBUpdated, abFieldsUpdated) Then
            Log("OmniData updated.")
            VTProcess80.modMain.goDataServer.ReloadAllData()
        End If
    End Sub

    ''' <summary>Edit > Server Settings: the data servers' proxy settings.</summary>
    Public Sub mnuEditServerSettingsClick() Implements IVTMDIMain.mnuEditServerSettingsClick
        goGlobals.goOmniDataBatchDownload.EditSettings(goGlobals.ConfigDatabasePath)
    End Sub

End Class
