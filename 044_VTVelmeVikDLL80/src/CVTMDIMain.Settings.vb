''' <summary>
''' The settings menus: Edit > Data Settings (026 frmDataSettings, the data library's OmniData
''' settings), Tools > Import Prior Settings (039 frmImportSettings) and the chart's View Option
''' Chain (025 COptionsDataManager, under the options module's licence).
''' </summary>
Partial Public Class CVTMDIMain

    ''' <summary>
    ''' Edit > Data Settings: the OmniData folder and the data service's user id and password; the
    ''' batch download logs on with them from now on.
    ''' </summary>
    Private Sub EditDataSettings()
        Dim sDefaultPath As String = IO.Path.Combine(msAppPath, "OmniData")
        Dim frm As New NSDataSettings.frmDataSettings
        Dim bSaved As Boolean = frm.ShowMe(CType(moUI, IWin32Window), sDefaultPath)
        frm.Dispose()
        If Not bSaved Then Exit Sub

        Dim sIni As String = GalteRix.GetDalrizaIniFile()
        Dim sDataPath As String = CIni.LoadStringFromIni(sIni, "OmniData", "Path", sDefaultPath)
        goGlobals.goOmniDataBatchDownload.Initialize(sDataPath, StoredCredential(sIni, "UserID"), StoredCredential(sIni, "Password"), False)
        Log("Data settings saved: OmniData in {0}", sDataPath)
    End Sub

    ''' <summary>
    ''' Tools > Import Prior Settings: an earlier version's settings over the program's; the
    ''' geometry server's setting, which the core keeps, is read again.
    ''' </summary>
    Private Sub ImportPriorSettings()
        Dim frm As Object = CoreObject("frmImportSettings", "mnuToolsImportPriorSettingsClick")
        If frm Is Nothing Then Exit Sub
        Dim nSections As Integer = frm.ShowMe(CType(moUI, IWin32Window))
        frm.Dispose()
        If nSections = 0 Then Exit Sub
        goGlobals.GeometryServer = goGlobals.goIni.LoadData(INI_SECT_OPTIONS, INI_ITEM_GEOMETRY_SERVER, False)
        UpdateMenuStatus()
    End Sub

    ''' <summary>
    ''' View Option Chain: the calls and puts of the charted symbol (025 COptionsDataManager) in a
    ''' window, under the options module's licence (037 CSecurity).
    ''' </summary>
    Private Sub ViewOptionChain()
        If Security Is Nothing OrElse Not (Security.AuthorizedOptionsModule() OrElse Security.AuthorizedOptionsModule2()) Then
            Log("[Info] The options module is not licensed")
            MsgBox(TL("The options module is not licensed on this computer."), MsgBoxStyle.Information, TL("Option Chain"))
            Exit Sub
        End If
        Dim oRow As Dictionary(Of String, Object) = FocusListRow(msChartSymbol, "")
        If oRow Is Nothing Then Exit Sub
        Dim sSymbol As String = CStr(oRow("Symbol"))
        Dim oOptionable As IOptionable = goGlobals.goOptionsDataManager.LoadOptionable(sSymbol, CStr(oRow("Country")), CStr(oRow("ExchangeName")), CType(CInt(oRow("Type")), enuSymbolType))
        If oOptionable Is Nothing OrElse Not oOptionable.HasChain Then
            MsgBox(TL("There is no option chain for %1.", sSymbol), MsgBoxStyle.Information, TL("Option Chain"))
            Exit Sub
        End If

        Dim lvwChain As New ListView With {.View = View.Details, .Dock = DockStyle.Fill, .FullRowSelect = True}
        For Each sColumn As String In {"Option", "Type", "Expiration", "Strike", "Bid", "Ask", "Last", "Volume", "Open Interest"}
            lvwChain.Columns.Add(TL(sColumn), 80)
        Next
        For Each bCall As Boolean In {True, False}
            For Each oContract As IOptionContract In oOptionable.Chain(bCall)
                Dim oOption As IOption = oContract.Contract
                lvwChain.Items.Add(New ListViewItem(New String() {oOption.Symbol, If(bCall, TL("Call"), TL("Put")), oOption.ExpirationDate.ToShortDateString(), CStr(oOption.StrikePrice), CStr(oContract.Bid), CStr(oContract.Ask), CStr(oContract.Last), CStr(oContract.Volume), CStr(oContract.OpenInterest)}))
            Next
        Next
        Dim frm As New Form With {.Text = TL("Option Chain of %1", sSymbol), .ClientSize = New Drawing.Size(740, 400), .ShowInTaskbar = False}
        frm.Controls.Add(lvwChain)
        frm.Show(CType(moUI, IWin32Window))
    End Sub

End Class
