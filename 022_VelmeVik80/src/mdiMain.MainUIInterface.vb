' Implements the main window's side of the UI interface: forwarding properties and methods that
' let code outside the form move, size and close it, flip menu items and timers, and rebuild
' dynamic menus from settings and from files on disk. Positions passed in by callers are in twips
' and are turned into pixels before they reach the form. The recent-file list, the enable/disable
' routines and the lab-mode routine all locate the recent-file entries through GetMenuBounds,
' using the two separators around them in the File menu. That range must be kept intact, because
' removing or adding items there depends on those separators staying put.
Option Strict Off
Option Explicit On

Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6
Imports VTCore80.modVTApp
Imports VTUtility80.modAppUtils
Imports VTUtility80.modUtilityMain
Imports VTUtility80.modUtility
Imports VCheck.modGlobals
Imports VCheck.modLocalize
Imports VTBase80.modOTError


'COMCLASS/INSTANCING:Private/SINGLEUSE

Partial Public Class mdiMain
    Inherits frmDirectX
    Implements VTBase80.INSMouseForm, VTBase80.IVTMDIMainUI, VTBase80.IVTEXE

    ''' <summary>
    ''' Saves the window's position through the settings object before closing it, so the stored
    ''' geometry comes from the live form. The IWindowInfo argument is converted to Form implicitly,
    ''' which Option Strict Off permits; at run time it must really be a Form.
    ''' </summary>
    Private Sub IVTMDIMainUI_CloseForm(ByVal oFrm As VTBase80.IWindowInfo) Implements VTBase80.IVTMDIMainUI.CloseForm
        Dim oAsForm As Form
        oAsForm = oFrm
        goGlobals.goIni.SaveFormPosition(oAsForm)
        oAsForm.Close()
        oAsForm.Dispose()
        oAsForm = Nothing
    End Sub

    Private Sub IVTMDIMainUI_Show() Implements VTBase80.IVTMDIMainUI.Show
        ' Restores the saved position and size before the first Show, so the window never appears
        ' at its default spot first.
        goGlobals.goIni.RestoreFormPosition(Me, Me.Location, Me.Size)
        Me.Show()
        ' A restored state may be minimized; forcing Normal makes the window visible to the user
        ' after Show.
        If (Me.WindowState = Windows.Forms.FormWindowState.Minimized) Then
            Me.WindowState = Windows.Forms.FormWindowState.Normal
        End If
        Me.ShowInTaskbar = True
        Me.Refresh()
    End Sub

    Private Sub IVTMDIMainUI_CloseMe() Implements VTBase80.IVTMDIMainUI.CloseMe
        Me.Close()
    End Sub

    ''' <summary>
    ''' Closing a form removes it from OpenForms, and changing a collection during For Each raises
    ''' an exception. The chart windows are therefore gathered into a separate list first and closed
    ''' in a second loop.
    ''' </summary>
    Private Sub IVTMDIMainUI_CloseAllFloatingCharts() Implements VTBase80.IVTMDIMainUI.CloseAllFloatingCharts
        Dim oAsForm As Form
        Dim colCharts As New List(Of Form)
        For Each oAsForm In My.Application.OpenForms
            If TypeOf (oAsForm) Is VTCore80.frmChartFloating Then
                colCharts.Add(oAsForm)
            Else
                'Not a floating chart window
            End If
        Next oAsForm
        ' Each pass takes the head of the list, removes it, then closes it, so the loop stops
        ' after exactly as many passes as there were charts.
        Do While colCharts.Count > 0
            oAsForm = colCharts(0)
            colCharts.Remove(oAsForm)
            oAsForm.Close()
        Loop
    End Sub

    ''' <summary>
    ''' The exit flag is set before Application.Exit so code that checks gbExit while forms shut
    ''' down sees the app as exiting. The Nothing guard lets this run even when the globals were
    ''' never created.
    ''' </summary>
    Private Sub IVTMDIMainUI_KillTheApp() Implements VTBase80.IVTMDIMainUI.KillTheApp
        If goGlobals IsNot Nothing Then
            goGlobals.gbExit = True
        End If
        Windows.Forms.Application.Exit()
    End Sub

    Private Function IVTMDIMainUI_GetIWindowInfo() As VTBase80.IWindowInfo Implements VTBase80.IVTMDIMainUI.GetIWindowInfo
        Return Me
    End Function

    ''' <summary>
    ''' Exchanges the state as an Integer; Option Strict Off converts it implicitly to and from
    ''' FormWindowState.
    ''' </summary>
    Private Property IVTMDIMainUI_WindowState() As Integer Implements VTBase80.IVTMDIMainUI.WindowState
        Get
            Return Me.WindowState
        End Get
        Set(ByVal value As Integer)
            Me.WindowState = value
        End Set
    End Property

    Private Property IVTMDIMainUI_Caption() As String Implements VTBase80.IVTMDIMainUI.Caption
        Get
            Return Me.Text
        End Get
        Set(ByVal value As String)
            Me.Text = value
        End Set
    End Property

    Private ReadOnly Property IVTMDIMainUI_ScaleLeft() As Single Implements VTBase80.IVTMDIMainUI.ScaleLeft
        Get
            Return Me.ClientRectangle.Left
        End Get
    End Property

    ''' <summary>
    ''' The menu strip sits inside the client area, so the usable top moves down by its height.
    ''' Example: client top 0, menu 24 px tall gives 24.
    ''' </summary>
    Private ReadOnly Property IVTMDIMainUI_ScaleTop() As Single Implements VTBase80.IVTMDIMainUI.ScaleTop
        Get
            Return Me.ClientRectangle.Top + MainMenu1.Height
        End Get
    End Property

    Private ReadOnly Property IVTMDIMainUI_ScaleWidth() As Single Implements VTBase80.IVTMDIMainUI.ScaleWidth
        Get
            Return Me.ClientRectangle.Width
        End Get
    End Property

    ''' <summary>
    ''' Matches ScaleTop by taking the menu height off the bottom. Example: client height 600, menu
    ''' 24 gives 576.
    ''' </summary>
    Private ReadOnly Property IVTMDIMainUI_ScaleHeight() As Single Implements VTBase80.IVTMDIMainUI.ScaleHeight
        Get
            Return Me.ClientRectangle.Height - MainMenu1.Height
        End Get
    End Property

    ''' <summary>
    ''' Only twips and pixels are accepted in either direction; any other unit code raises
    ''' ArgumentException before conversion. Equal units return the value unchanged. Otherwise the
    ''' horizontal helpers of the compatibility library convert one way or the other.
    ''' </summary>
    Private Function IVTMDIMainUI_ScaleX(ByVal fX As Single, ByVal nFromScale As Short, ByVal nToScale As Short) As Single Implements VTBase80.IVTMDIMainUI.ScaleX
        If nFromScale <> vbTwips AndAlso nFromScale <> vbPixels Then
            Throw New ArgumentException("From Scale needs to be vbTwips or vbPixels!")
        End If
        If nToScale <> vbTwips AndAlso nToScale <> vbPixels Then
            Throw New ArgumentException("To Scale needs to be vbTwips or vbPixels!")
        End If

        If nFromScale = nToScale Then
            Return fX
        ElseIf nFromScale = vbTwips Then
            Return VB6.TwipsToPixelsX(fX)
        Else
            Return VB6.PixelsToTwipsX(fX)
        End If
    End Function

    ''' <summary>
    ''' Same rules as ScaleX, but it uses the vertical conversion helpers, since the twips-per-pixel
    ''' ratio can differ between axes.
    ''' </summary>
    Private Function IVTMDIMainUI_ScaleY(ByVal fY As Single, ByVal nFromScale As Short, ByVal nToScale As Short) As Single Implements VTBase80.IVTMDIMainUI.ScaleY
        If nFromScale <> vbTwips AndAlso nFromScale <> vbPixels Then
            Throw New ArgumentException("From Scale needs to be vbTwips or vbPixels!")
        End If
        If nToScale <> vbTwips AndAlso nToScale <> vbPixels Then
            Throw New ArgumentException("To Scale needs to be vbTwips or vbPixels!")
        End If

        If nFromScale = nToScale Then
            Return fY
        ElseIf nFromScale = vbTwips Then
            Return VB6.TwipsToPixelsY(fY)
        Else
            Return VB6.PixelsToTwipsY(fY)
        End If
    End Function

    Private Sub IVTMDIMainUI_Move(ByVal fX As Single, ByVal fY As Single) Implements VTBase80.IVTMDIMainUI.Move
        ' The caller gives twips. Only X and Y are flagged in BoundsSpecified, so the zero width
        ' and height passed here are ignored and the size stays as it is.
        Me.SetBounds(VB6.TwipsToPixelsX(fX), VB6.TwipsToPixelsY(fY), 0, 0, BoundsSpecified.X + BoundsSpecified.Y)
    End Sub

    ''' <summary>
    ''' Width and height arrive in twips and are converted per axis to pixels.
    ''' </summary>
    Private Sub IVTMDIMainUI_Size(ByVal fWidth As Single, ByVal fHeight As Single) Implements VTBase80.IVTMDIMainUI.Size
        Me.Width = VB6.TwipsToPixelsX(fWidth)
        Me.Height = VB6.TwipsToPixelsY(fHeight)
    End Sub

    ''' <summary>
    ''' This property and the ones after it, down to the timer properties, each forward a single
    ''' control property. Outside code can change menu checks, visibility, captions and the symbol
    ''' box without touching the controls.
    ''' </summary>
    Private Property IVTMDIMainUI_mnuTestVisible() As Boolean Implements VTBase80.IVTMDIMainUI.mnuTestVisible
        Get
            Return mnuTest.Visible
        End Get
        Set(ByVal value As Boolean)
            mnuTest.Visible = value
        End Set
    End Property

    Private Property IVTMDIMainUI_mnuFileImportDataVisible() As Boolean Implements VTBase80.IVTMDIMainUI.mnuFileImportDataVisible
        Get
            Return mnuFileImportData.Visible
        End Get
        Set(ByVal value As Boolean)
            mnuFileImportData.Visible = value
        End Set
    End Property

    Private Property IVTMDIMainUI_mnuViewBrokerageChecked() As Boolean Implements VTBase80.IVTMDIMainUI.mnuViewBrokerageChecked
        Get
            Return mnuViewBrokerage.Checked
        End Get
        Set(ByVal value As Boolean)
            mnuViewBrokerage.Checked = value
        End Set
    End Property

    Private Property IVTMDIMainUI_mnuViewPositionsChecked() As Boolean Implements VTBase80.IVTMDIMainUI.mnuViewPositionsChecked
        Get
            Return mnuViewPositions.Checked
        End Get
        Set(ByVal value As Boolean)
            mnuViewPositions.Checked = value
        End Set
    End Property

    Private Property IVTMDIMainUI_mnuViewTradeThrottleVisible() As Boolean Implements VTBase80.IVTMDIMainUI.mnuViewTradeThrottleVisible
        Get
            Return mnuViewTradeThrottle.Visible
        End Get
        Set(ByVal value As Boolean)
            mnuViewTradeThrottle.Visible = value
        End Set
    End Property

    Private Property IVTMDIMainUI_mnuToolsInitializeDatafeedCaption() As String Implements VTBase80.IVTMDIMainUI.mnuToolsInitializeDatafeedCaption
        Get
            Return mnuToolsInitializeDatafeed.Text
        End Get
        Set(ByVal value As String)
            mnuToolsInitializeDatafeed.Text = value
        End Set
    End Property

    Private Property IVTMDIMainUI_mnuViewChartsChecked() As Boolean Implements VTBase80.IVTMDIMainUI.mnuViewChartsChecked
        Get
            Return mnuViewCharts.Checked
        End Get
        Set(ByVal value As Boolean)
            mnuViewCharts.Checked = value
        End Set
    End Property

    Private Property IVTMDIMainUI_mnuViewListChecked() As Boolean Implements VTBase80.IVTMDIMainUI.mnuViewListChecked
        Get
            Return mnuViewList.Checked
        End Get
        Set(ByVal value As Boolean)
            mnuViewList.Checked = value
        End Set
    End Property

    Private Property IVTMDIMainUI_mnuViewList2Checked() As Boolean Implements VTBase80.IVTMDIMainUI.mnuViewList2Checked
        Get
            Return mnuViewList2.Checked
        End Get
        Set(ByVal value As Boolean)
            mnuViewList2.Checked = value
        End Set
    End Property

    Private Property IVTMDIMainUI_mnuViewPlaybackFeatureChecked() As Boolean Implements VTBase80.IVTMDIMainUI.mnuViewPlaybackFeatureChecked
        Get
            Return mnuViewPlaybackFeature.Checked
        End Get
        Set(ByVal value As Boolean)
            mnuViewPlaybackFeature.Checked = value
        End Set
    End Property

    Private Property IVTMDIMainUI_mnuViewPatternsFeatureChecked() As Boolean Implements VTBase80.IVTMDIMainUI.mnuViewPatternsFeatureChecked
        Get
            Return mnuViewPatternsFeature.Checked
        End Get
        Set(ByVal value As Boolean)
            mnuViewPatternsFeature.Checked = value
        End Set
    End Property

    Private Property IVTMDIMainUI_mnuTestLocaleResetToEnglishChecked() As Boolean Implements VTBase80.IVTMDIMainUI.mnuTestLocaleResetToEnglishChecked
        Get
            Return mnuTestLocaleResetToEnglish.Checked
        End Get
        Set(ByVal value As Boolean)
            mnuTestLocaleResetToEnglish.Checked = value
        End Set
    End Property

    Private Property IVTMDIMainUI_mnuTestLocaleSetToInternationalChecked() As Boolean Implements VTBase80.IVTMDIMainUI.mnuTestLocaleSetToInternationalChecked
        Get
            Return mnuTestLocaleSetToInternational.Checked
        End Get
        Set(ByVal value As Boolean)
            mnuTestLocaleSetToInternational.Checked = value
        End Set
    End Property

    Private Property IVTMDIMainUI_txtSymbolText() As String Implements VTBase80.IVTMDIMainUI.txtSymbolText
        Get
            Return txtSymbol.Text
        End Get
        Set(ByVal value As String)
            txtSymbol.Text = value
        End Set
    End Property

    Private Property IVTMDIMainUI_txtSymbolVisible() As Boolean Implements VTBase80.IVTMDIMainUI.txtSymbolVisible
        Get
            Return txtSymbol.Visible
        End Get
        Set(ByVal value As Boolean)
            txtSymbol.Visible = value
        End Set
    End Property

    Private Property IVTMDIMainUI_txtSymbolEnabled() As Boolean Implements VTBase80.IVTMDIMainUI.txtSymbolEnabled
        Get
            Return txtSymbol.Enabled
        End Get
        Set(ByVal value As Boolean)
            txtSymbol.Enabled = value
        End Set
    End Property

    ''' <summary>
    ''' The colour travels as a packed ARGB Integer. ToArgb and FromArgb round-trip it, so reading
    ''' after a write gives back the same value.
    ''' </summary>
    Private Property IVTMDIMainUI_txtSymbolBackColor() As Integer Implements VTBase80.IVTMDIMainUI.txtSymbolBackColor
        Get
            Return txtSymbol.BackColor.ToArgb
        End Get
        Set(ByVal value As Integer)
            txtSymbol.BackColor = Drawing.Color.FromArgb(value)
        End Set
    End Property

    Private Sub IVTMDIMainUI_txtSymbolKeyPress(ByVal nKey As Short) Implements VTBase80.IVTMDIMainUI.txtSymbolKeyPress
        ' Turns a character code into a synthetic KeyPressEventArgs and calls the text box's own
        ' KeyPress handler, so injected keys follow the same path as typed ones.
        txtSymbol_KeyPress(txtSymbol, New KeyPressEventArgs(Chr(nKey)))
    End Sub

    Private Sub IVTMDIMainUI_txtSymbolMove(ByVal fX As Single, ByVal fY As Single) Implements VTBase80.IVTMDIMainUI.txtSymbolMove
        ' Offsets are added to the form's ScaleLeft and ScaleTop members and rounded with CInt.
        ' Size, by contrast, is set without any offset.
        txtSymbol.Left = CInt(fX + Me.ScaleLeft)
        txtSymbol.Top = CInt(fY + Me.ScaleTop)
    End Sub

    Private Sub IVTMDIMainUI_txtSymbolSize(ByVal fWidth As Single, ByVal fHeight As Single) Implements VTBase80.IVTMDIMainUI.txtSymbolSize
        txtSymbol.Width = CInt(fWidth)
        txtSymbol.Height = CInt(fHeight)
    End Sub

    Private Property IVTMDIMainUI_tmrTestingEnabled() As Boolean Implements VTBase80.IVTMDIMainUI.tmrTestingEnabled
        Get
            Return tmrTesting.Enabled
        End Get
        Set(ByVal value As Boolean)
            tmrTesting.Enabled = value
        End Set
    End Property

    ''' <summary>
    ''' Tag is stored as Object on the timer; the getter hands it back as a String through implicit
    ''' conversion.
    ''' </summary>
    Private Property IVTMDIMainUI_tmrTestingTag() As String Implements VTBase80.IVTMDIMainUI.tmrTestingTag
        Get
            Return tmrTesting.Tag
        End Get
        Set(ByVal value As String)
            tmrTesting.Tag = value
        End Set
    End Property

    ''' <summary>
    ''' Interval is in milliseconds, as for any Windows Forms timer.
    ''' </summary>
    Private Property IVTMDIMainUI_tmrTestingInterval() As Integer Implements VTBase80.IVTMDIMainUI.tmrTestingInterval
        Get
            Return tmrTesting.Interval
        End Get
        Set(ByVal value As Integer)
            tmrTesting.Interval = value
        End Set
    End Property

    Private Property IVTMDIMainUI_tmrEODUpdateEnabled() As Boolean Implements VTBase80.IVTMDIMainUI.tmrEODUpdateEnabled
        Get
            Return tmrEODUpdate.Enabled
        End Get
        Set(ByVal value As Boolean)
            tmrEODUpdate.Enabled = value
        End Set
    End Property

    Private Property IVTMDIMainUI_tmrAnimationEnabled() As Boolean Implements VTBase80.IVTMDIMainUI.tmrAnimationEnabled
        Get
            Return tmrAnimation.Enabled
        End Get
        Set(ByVal value As Boolean)
            tmrAnimation.Enabled = value
        End Set
    End Property

    Private Property IVTMDIMainUI_tmrProcessCmdsEnabled() As Boolean Implements VTBase80.IVTMDIMainUI.tmrProcessCmdsEnabled
        Get
            Return tmrProcessCmds.Enabled
        End Get
        Set(ByVal value As Boolean)
            tmrProcessCmds.Enabled = value
        End Set
    End Property

    Private Property IVTMDIMainUI_tmrRenderEnabled() As Boolean Implements VTBase80.IVTMDIMainUI.tmrRenderEnabled
        Get
            Return tmrRender.Enabled
        End Get
        Set(ByVal value As Boolean)
            tmrRender.Enabled = value
        End Set
    End Property

    Private Property IVTMDIMainUI_tmrRenderInterval() As Integer Implements VTBase80.IVTMDIMainUI.tmrRenderInterval
        Get
            Return tmrRender.Interval
        End Get
        Set(ByVal value As Integer)
            tmrRender.Interval = value
        End Set
    End Property

    Private Property IVTMDIMainUI_tmrProcessSymbolEnabled() As Boolean Implements VTBase80.IVTMDIMainUI.tmrProcessSymbolEnabled
        Get
            Return tmrProcessSymbol.Enabled
        End Get
        Set(ByVal value As Boolean)
            tmrProcessSymbol.Enabled = value
        End Set
    End Property

    Private Property IVTMDIMainUI_tmrExitEnabled() As Boolean Implements VTBase80.IVTMDIMainUI.tmrExitEnabled
        Get
            Return tmrExit.Enabled
        End Get
        Set(ByVal value As Boolean)
            tmrExit.Enabled = value
        End Set
    End Property

    Private Sub IVTMDIMainUI_Refresh() Implements VTBase80.IVTMDIMainUI.Refresh
        Me.Refresh()
    End Sub

    ''' <summary>
    ''' Rebuilds the recent-profile entries between the two File menu separators. It puts
    ''' sProfilePath first, then appends the stored entries, and writes the resulting list back to
    ''' settings.
    ''' </summary>
    Private Sub IVTMDIMainUI_UpdateRecentFileList(ByVal sProfilePath As String) Implements VTBase80.IVTMDIMainUI.UpdateRecentFileList
        Const MAX_RECENT_FILES As Integer = 10
        Dim sFile As String
        Dim iMRUFile, nTotalMRUFiles, nCurrentMRUFiles, nMenuStart, nMenuEnd As Integer
        Dim iCheck As Integer
        Dim sRecentFiles() As String, mnuItem As ToolStripMenuItem, bFound As Boolean, sReason As String

        sReason = String.Empty
        ' nMenuStart and nMenuEnd are the indexes of the separators before and after the
        ' recent-file entries.
        GetMenuBounds(mnuFile, mnuFileOpenSeparatorPre, mnuFileOpenSeparatorPost, nMenuStart, nMenuEnd)
        ' Runs once per item strictly between the separators. Each RemoveAt takes the item right
        ' after the start separator, and the rest then shift down. Example: separators at 3 and 7
        ' give three passes, each removing index 4.
        For iMRUFile = 0 To ((nMenuEnd - nMenuStart) - 2)
            RemoveHandler mnuFile.DropDownItems(iMRUFile).Click, AddressOf mnuFileOpenProfile_Click
            mnuFile.DropDownItems.RemoveAt(nMenuStart + 1)
        Next iMRUFile

        '   Add new file to MRU list
        nTotalMRUFiles = goGlobals.goIni.LoadData(INI_SECT_RECENTFILES, "NumFileList", 0) + 1
        ' nTotalMRUFiles is one more than the stored count, because the new path takes the first
        ' pass. The array is indexed from 1, so slot 0 is unused.
        ReDim sRecentFiles(nTotalMRUFiles)
        sFile = sProfilePath
        For iMRUFile = 1 To nTotalMRUFiles
            ' A candidate is kept only when it is non-empty, passes ValidFileName and exists on
            ' disk. Stale or moved entries are silently dropped from the rebuilt list.
            If (Len(sFile) > 0) AndAlso ValidFileName(IO.Path.GetFileName(sFile), sFile, sReason) AndAlso IO.File.Exists(sFile) Then
                bFound = False
                ' Duplicates are found with a case-insensitive text compare against the entries
                ' kept so far. The same file stored with different casing is therefore kept only
                ' once.
                For iCheck = 1 To nCurrentMRUFiles
                    bFound = bFound Or (StrComp(sRecentFiles(iCheck), sFile, vbTextCompare) = 0)
                Next iCheck
                ' New entries are capped at MAX_RECENT_FILES, so at most ten appear even when
                ' settings hold more.
                If (Not bFound) And (nCurrentMRUFiles < MAX_RECENT_FILES) Then
                    nCurrentMRUFiles = nCurrentMRUFiles + 1
                    ' The caption starts with an ampersand and the position number, making the
                    ' number the item's access key. Example: the second kept file becomes "&2 "
                    ' followed by its path.
                    mnuItem = New ToolStripMenuItem("&" & CStr(nCurrentMRUFiles) & " " & sFile)
                    ' Only the first entry can be checked, and only when it is the newly opened
                    ' path rather than an older stored one.
                    mnuItem.Checked = (nCurrentMRUFiles = 1) And (sFile = sProfilePath)
                    AddHandler mnuItem.Click, AddressOf mnuFileOpenProfile_Click
                    ' nMenuStart plus the running count places each item right after the previous
                    ' one, so the menu order follows the kept order.
                    mnuFile.DropDownItems.Insert(nMenuStart + nCurrentMRUFiles, mnuItem)
                    sRecentFiles(nCurrentMRUFiles) = sFile
                End If
            End If
            ' Loads the stored entry for the next pass. Pass 1 checks the new path, and pass k
            ' checks stored entry k-1, because NumFileList entries are kept under keys 1 to
            ' NumFileList.
            sFile = goGlobals.goIni.LoadData(INI_SECT_RECENTFILES, CStr(iMRUFile), "")
        Next iMRUFile
        ' The start separator is shown only when at least one recent entry survived.
        mnuFileOpenSeparatorPre.Visible = nCurrentMRUFiles >= 1

        '   Save MRU List
        goGlobals.goIni.SaveData(INI_SECT_RECENTFILES, "NumFileList", nCurrentMRUFiles)
        ' Saving only the kept entries renumbers them from 1, so dropped or duplicate paths vanish
        ' from settings.
        For iMRUFile = 1 To nCurrentMRUFiles
            goGlobals.goIni.SaveData(INI_SECT_RECENTFILES, CStr(iMRUFile), sRecentFiles(iMRUFile))
        Next iMRUFile
    End Sub

    ''' <summary>
    ''' Each flag shows or hides the menu items for one optional feature. Server settings and the
    ''' tools item for enabling the server are always hidden, whatever the flags say.
    ''' </summary>
    Private Sub IVTMDIMainUI_UpdateMenuStatus(ByVal bGeometryServer As Boolean, ByVal bFulcrum As Boolean, ByVal bNClub As Boolean, ByVal bMoneyZone As Boolean, ByVal bTradeThrottle As Boolean) Implements VTBase80.IVTMDIMainUI.UpdateMenuStatus
        mnuPopupLeadingIndicatorSeparator2.Visible = bGeometryServer
        mnuPopupLeadingIndicatorAddClocks.Visible = bGeometryServer
        mnuPopupLeadingIndicatorEnableGeometryServer.Visible = bGeometryServer
        mnuPopupLeadingIndicatorDisableGeometryServer.Visible = bGeometryServer
        mnuToolsDisableGeometryServer.Visible = bGeometryServer
        mnuHelpDalrizaClub.Visible = bNClub

        mnuEditServerSettings.Visible = False

        mnuToolsSeparator1.Visible = False
        mnuToolsEnableGeometryServer.Visible = False

        mnuViewFulcrumManager.Visible = bFulcrum

        mnuViewTradeThrottle.Visible = bTradeThrottle
        mnuPopupTradeBasket.Visible = bTradeThrottle
        mnuPopupCloseBasket.Visible = bTradeThrottle
        mnuPopupSeparator6.Visible = bTradeThrottle

        mnuToolsMoneyZone.Visible = bMoneyZone
        ' mnuToolsSeparator1 was set hidden above; this later assignment wins, so its final
        ' visibility follows bMoneyZone.
        mnuToolsSeparator1.Visible = bMoneyZone
    End Sub

    ''' <summary>
    ''' Collects the PDF, RTF and CHM files in the Manuals folder into one sorted list and appends a
    ''' Help menu item for each. The Manuals folder must exist, because Directory.GetFiles throws
    ''' when the folder is missing.
    ''' </summary>
    Private Sub IVTMDIMainUI_InitializeManuals() Implements VTBase80.IVTMDIMainUI.InitializeManuals
        Dim nCount As Integer
        Dim nPDFCount As Integer
        Dim sManuals() As String
        Dim sManualsPDF() As String
        Dim sManualsRTF() As String
        Dim sManualsHTML() As String
        Dim oItem As ToolStripItem

        sManualsPDF = IO.Directory.GetFiles(AppPath & "\Manuals\", "*.pdf", IO.SearchOption.TopDirectoryOnly)
        sManualsRTF = IO.Directory.GetFiles(AppPath & "\Manuals\", "*.rtf", IO.SearchOption.TopDirectoryOnly)
        sManualsHTML = IO.Directory.GetFiles(AppPath & "\Manuals\", "*.chm", IO.SearchOption.TopDirectoryOnly)

        ' GetFiles returns an empty array rather than Nothing when no file matches, so these
        ' guards only keep the later length arithmetic on real arrays.
        If sManualsPDF Is Nothing Then
            sManualsPDF = New String() {}
        End If
        If sManualsRTF Is Nothing Then
            sManualsRTF = New String() {}
        End If
        If sManualsHTML Is Nothing Then
            sManualsHTML = New String() {}
        End If
        nPDFCount = sManualsPDF.Length

        ' Grows the PDF array to hold all three lists, then copies RTF names after the PDFs and
        ' CHM names after those. Example: 2 PDF, 1 RTF and 1 CHM give length 4, with the RTF at
        ' index 2 and the CHM at index 3. With no files at all, the upper bound becomes -1, which
        ' is an empty array.
        ReDim Preserve sManualsPDF(sManualsPDF.Length + sManualsRTF.Length + sManualsHTML.Length - 1)
        System.Array.Copy(sManualsRTF, 0, sManualsPDF, nPDFCount, sManualsRTF.Length)
        System.Array.Copy(sManualsHTML, 0, sManualsPDF, nPDFCount + sManualsRTF.Length, sManualsHTML.Length)
        sManuals = sManualsPDF
        ' Every entry shares the same folder prefix, so sorting full paths orders the menu by file
        ' name, mixing the three formats.
        System.Array.Sort(sManuals)

        For nCount = 0 To sManuals.Length - 1
            ' Items are appended after whatever is already in the Manuals submenu. The ampersand
            ' makes the first letter the access key, and the full path goes into Tag for the click
            ' handler.
            oItem = mnuHelpManuals.DropDownItems.Add("&" & IO.Path.GetFileNameWithoutExtension(sManuals(nCount)))
            oItem.Tag = sManuals(nCount)
            AddHandler oItem.Click, AddressOf mnuHelpManual_Click
        Next nCount
    End Sub

    ''' <summary>
    ''' Fills the import submenu in this order: list files from the US list folder at the top, then
    ''' one entry per detected installed product, then an optional scans entry.
    ''' </summary>
    Private Sub IVTMDIMainUI_InitializeSymbolLists(ByVal bOmniScansInitialized As Boolean) Implements VTBase80.IVTMDIMainUI.InitializeSymbolLists
        Dim sProfiles() As String
        Dim oItem As ToolStripItem
        Dim nCount As Integer
        Dim nInsertPosition As Integer

        nInsertPosition = 0

        sProfiles = IO.Directory.GetFiles(AppPath & "\Lists\US\", "*.vtp", IO.SearchOption.TopDirectoryOnly)
        For nCount = 0 To sProfiles.Length - 1
            oItem = New ToolStripMenuItem(System.IO.Path.GetFileNameWithoutExtension(sProfiles(nCount)))
            oItem.Tag = sProfiles(nCount)
            ' Each list file is inserted at a rising index, so the list entries keep the order
            ' GetFiles returned them in.
            mnuFileMainImport.DropDownItems.Insert(nInsertPosition, oItem)
            AddHandler oItem.Click, AddressOf mnuFileImportList_Click
            nInsertPosition += 1
        Next nCount
        ' With no list files, the separator is hidden so the submenu does not open with an empty
        ' section.
        If sProfiles.Length = 0 Then
            mnuFileImportSeparator.Visible = False
        End If

        '   Add all plugin apps that have a sub directory for Data
        '   as an ImportFrom* option.
        nInsertPosition += 1
        ' AddInstallPath advances nInsertPosition only when it adds an item, so the products that
        ' are present appear in the order of these calls with no gaps.
        AddInstallPath("VelmeVik70", nInsertPosition, TL("&VelmeVik 7.0 Maps..."))
        AddInstallPath("VelmeVik50", nInsertPosition, TL("&VelmeVik 5.0 Maps..."))
        AddInstallPath("VelmeVik40", nInsertPosition, TL("&VelmeVik 4.0 Maps..."))
        AddInstallPath("VelmeVik30", nInsertPosition, TL("&VelmeVik 3.0 Maps..."))
        AddInstallPath("VelmeVik", nInsertPosition, TL("&VelmeVik 2.0 Maps..."))
        AddInstallPath("OT2011", nInsertPosition, TL("OT201&1 Profiles..."))
        AddInstallPath("OT2010", nInsertPosition, TL("OT201&0 Profiles..."))
        AddInstallPath("OT2009", nInsertPosition, TL("OT200&9 Profiles..."))
        AddInstallPath("OT2008", nInsertPosition, TL("OT200&8 Profiles..."))
        AddInstallPath("OT2007", nInsertPosition, TL("OT200&7 Profiles..."))
        AddInstallPath("OT2006", nInsertPosition, TL("OT200&6 Profiles..."))
        AddInstallPath("OT2005", nInsertPosition, TL("OT200&5 Profiles..."))
        AddInstallPath("OT2004", nInsertPosition, TL("OT200&4 Profiles..."))
        AddInstallPath("OT2003", nInsertPosition, TL("OT200&3 Profiles..."))
        AddInstallPath("OT2002", nInsertPosition, TL("OT200&2 Profiles..."))

        ' The scans entry carries a fixed tag string instead of a folder path but uses the same
        ' click handler as the product entries.
        If bOmniScansInitialized Then
            oItem = New ToolStripMenuItem("OT Scans Groups/Lists")
            oItem.Tag = "Scans-OT Scans Groups/Lists"
            mnuFileMainImport.DropDownItems.Insert(nInsertPosition, oItem)
            AddHandler oItem.Click, AddressOf mnuFileImportFromOtherProducts_Click
            nInsertPosition += 1
        End If
    End Sub

    ''' <summary>
    ''' Clears and rebuilds the add-clock submenu from the profile files, so calling it again does
    ''' not duplicate entries.
    ''' </summary>
    Private Sub IVTMDIMainUI_InitializeProfileList() Implements VTBase80.IVTMDIMainUI.InitializeProfileList
        Dim sProfiles() As String
        Dim oItem As ToolStripItem
        Dim nCount As Integer

        While mnuPopupLeadingIndicatorAddClocks.DropDownItems.Count > 0
            mnuPopupLeadingIndicatorAddClocks.DropDownItems.RemoveAt(0)
        End While

        sProfiles = IO.Directory.GetFiles(AppPath & "\PROFILES", "*.vtp", IO.SearchOption.TopDirectoryOnly)
        ' The submenu is disabled when no profile exists, so the user cannot open an empty list.
        If sProfiles Is Nothing OrElse sProfiles.Length = 0 Then
            mnuPopupLeadingIndicatorAddClocks.Enabled = False
        Else
            mnuPopupLeadingIndicatorAddClocks.Enabled = True
        End If
        For nCount = 0 To sProfiles.Length - 1
            oItem = mnuPopupLeadingIndicatorAddClocks.DropDownItems.Add(System.IO.Path.GetFileNameWithoutExtension(sProfiles(nCount)))
            oItem.Tag = sProfiles(nCount)
            AddHandler oItem.Click, AddressOf mnuPopupLeadingIndicatorAddClock_Click
        Next nCount
    End Sub

    ''' <summary>
    ''' Seven timeframe column slots, indexes 0 to 6, exist in each of the two column control
    ''' arrays. Slots that get a caption are shown, and the remaining slots are hidden.
    ''' </summary>
    Public Sub SetEnabledTimeframes(ByRef asTimeframeCaptions() As String) Implements VTBase80.IVTMDIMainUI.SetEnabledTimeframes
        Dim asCaptions() As String
        Dim nTTLCaptions As Integer
        Dim sErrorInfo As String = String.Empty

        Try

            ReDim asCaptions(6)
            nTTLCaptions = asTimeframeCaptions.Length

            Select Case nTTLCaptions
                ' With no captions, all seven slots are hidden, and their text is set from
                ' asCaptions, whose elements were never assigned.
                Case 0
                    EnablePopupColumnsTimeframes(0, 6, False, asCaptions)
                Case 7
                    EnablePopupColumnsTimeframes(0, 6, True, asTimeframeCaptions)
                ' With n captions, slots 0 to n-1 show them, and asCaptions is resized to the 7-n
                ' blank entries the hidden slots need. Example: 3 captions fill slots 0 to 2, and
                ' a 4-element array blanks slots 3 to 6.
                Case Else
                    ReDim asCaptions(6 - nTTLCaptions)
                    EnablePopupColumnsTimeframes(0, nTTLCaptions - 1, True, asTimeframeCaptions)
                    EnablePopupColumnsTimeframes(nTTLCaptions, 6, False, asCaptions)
            End Select

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sErrorInfo)
            ' Only exceptions that FilterNativeException accepts are caught here. Its sErrorInfo
            ' text is appended to the managed stack trace in the log entry.
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sErrorInfo, False)
        End Try
    End Sub

    ''' <summary>
    ''' nCNT2 starts at 0 whatever nStart is, so asCaption is read from its own first element. It
    ''' must therefore hold at least nEnd - nStart + 1 entries. The L and S controls at each slot
    ''' always get the same visibility and text.
    ''' </summary>
    Private Sub EnablePopupColumnsTimeframes(ByVal nStart As Integer, ByVal nEnd As Integer, ByVal bEnable As Boolean, ByVal asCaption() As String)
        Dim nCnt As Integer
        Dim nCNT2 As Integer

        For nCnt = nStart To nEnd
            moColumnLControls(nCnt).Visible = bEnable
            moColumnSControls(nCnt).Visible = bEnable
            moColumnLControls(nCnt).Text = asCaption(nCNT2)
            moColumnSControls(nCnt).Text = asCaption(nCNT2)
            nCNT2 += 1
        Next nCnt
    End Sub

    '**************************************************************************************
    '   Function:   AddInstallPath
    '   Parameters:sProduct = Key Value name of the installed product
    '              nIndex [byref] = current Index for insertion into MenuItem
    '              sCaption = Caption to display in the file menu import.
    '   Returns:    Nothing
    '   Purpose:    Method checks if registry entry for this VTImportLists value
    '               exists and if so adds it to the list of Symbol Import Choices
    '               for Trader/MZ user to choose from to copy into their own MapsDirectory
    '**************************************************************************************
    Private Sub AddInstallPath(ByVal sProduct As String, ByRef nIndex As Integer, ByVal sCaption As String)
        Dim sPath As String
        Dim oItem As ToolStripItem

        ' An empty install path after trimming means the product is not registered, and nothing is
        ' added.
        sPath = InstallPath(sProduct).Trim
        If sPath.Length > 0 Then
            Dim bResult As Boolean
            Try
                ' bResult starts False, so a failed existence check leaves the product out instead
                ' of stopping the menu build.
                bResult = IO.File.Exists(sPath & "\" & sProduct & ".exe")
            Catch ex As Exception
                '   Should be rare but possible with mapped network drives for instance.
            End Try
            If bResult Then
                oItem = New ToolStripMenuItem(sCaption)
                ' Tag holds the install folder for the shared import click handler to use.
                oItem.Tag = sPath
                AddHandler oItem.Click, AddressOf mnuFileImportFromOtherProducts_Click
                mnuFileMainImport.DropDownItems.Insert(nIndex, oItem)
                nIndex += 1
            End If
        End If
    End Sub

    ''' <summary>
    ''' Each ProgID string becomes both the text of an appended Measurements item and the only data
    ''' on it; no Tag is set.
    ''' </summary>
    Private Sub IVTMDIMainUI_InitializeTestMenus(ByRef asProgIDs() As String) Implements VTBase80.IVTMDIMainUI.InitializeTestMenus
        Dim nCount As Integer
        Dim oItem As ToolStripItem

        For nCount = 0 To asProgIDs.Length - 1
            oItem = mnuTestMeasurements.DropDownItems.Add(asProgIDs(nCount))
            AddHandler oItem.Click, AddressOf mnuTestMeasurementSpecific_Click
        Next nCount
    End Sub

    ''' <summary>
    ''' Only the render and animation timers follow this switch; the other timers keep their state
    ''' and are set through their own properties.
    ''' </summary>
    Private Sub IVTMDIMainUI_EnableTimers(ByVal bEnable As Boolean) Implements VTBase80.IVTMDIMainUI.EnableTimers
        tmrRender.Enabled = bEnable
        tmrAnimation.Enabled = bEnable
    End Sub

    ''' <summary>
    ''' Finds the indexes of two marker items in a drop-down. Either index stays -1 when its marker
    ''' is absent. Items strictly between the two markers are the recent-file entries.
    ''' </summary>
    Private Sub GetMenuBounds(ByVal mnuToCheck As ToolStripMenuItem, ByVal oMenuPre As ToolStripItem, ByVal oMenuPost As ToolStripItem, ByRef nStart As Integer, ByRef nEnd As Integer)
        Dim nItem As Integer

        nStart = -1
        nEnd = -1
        For nItem = 0 To mnuToCheck.DropDownItems.Count - 1
            If mnuToCheck.DropDownItems(nItem) Is oMenuPre Then
                nStart = nItem
            ElseIf mnuToCheck.DropDownItems(nItem) Is oMenuPost Then
                nEnd = nItem
            End If
        Next nItem
    End Sub

    Private Sub IVTMDIMainUI_EnableMenus(ByVal bEnable As Boolean, ByVal bPro As Boolean, ByVal bEliteTrader As Boolean) Implements VTBase80.IVTMDIMainUI.EnableMenus
        Dim nStart As Integer
        Dim nEnd As Integer
        Dim nICount As Integer

        GetMenuBounds(mnuFile, mnuFileOpenSeparatorPre, mnuFileOpenSeparatorPost, nStart, nEnd)
        ' Enables or disables only the recent-file entries between the separators; the rest of the
        ' File menu is left as it is.
        For nICount = nStart + 1 To nEnd - 1
            mnuFile.DropDownItems(nICount).Enabled = bEnable
        Next nICount

        mnuEdit.Enabled = bEnable
        mnuView.Enabled = bEnable
        mnuTools.Enabled = bEnable
        mnuWindow.Enabled = bEnable

        ' Visibility of the VBA editor item depends on the pro flag, separately from the enable
        ' switch.
        mnuEditVBA.Visible = bPro

        mnuEliteTraderSeparator.Visible = bEliteTrader
        mnuEditEliteTrader.Visible = bEliteTrader
    End Sub

    ''' <summary>
    ''' Turns file handling, symbol and data settings, datafeed control and the symbol box on or off
    ''' together for lab mode.
    ''' </summary>
    Private Sub IVTMDIMainUI_EnableMenusForLabmode(ByVal bEnable As Boolean) Implements VTBase80.IVTMDIMainUI.EnableMenusForLabmode
        Dim nStartMRU As Integer
        Dim nEndMRU As Integer
        Dim iMenu As Integer

        mnuFileNew.Enabled = bEnable
        mnuFileDelete.Enabled = bEnable
        mnuFileMainImport.Enabled = bEnable
        mnuFileOpen.Enabled = bEnable
        mnuFileSaveAs.Enabled = bEnable

        GetMenuBounds(mnuFile, mnuFileOpenSeparatorPre, mnuFileOpenSeparatorPost, nStartMRU, nEndMRU)
        For iMenu = nStartMRU + 1 To nEndMRU - 1
            mnuFile.DropDownItems(iMenu).Enabled = bEnable
        Next iMenu

        mnuEditSymbolList.Enabled = bEnable
        mnuEditDataSettings.Enabled = bEnable
        mnuEditVotePCs.Enabled = bEnable
        mnuExchangeEdit.Enabled = bEnable
        mnuEditBrokerSettings.Enabled = bEnable
        mnuHolidayEdit.Enabled = bEnable

        mnuToolsInitializeDatafeed.Enabled = bEnable
        mnuToolsDisconnect.Enabled = bEnable

        txtSymbol.Enabled = bEnable
        ' The symbol box is greyed with ControlDark when disabled and set back to white when
        ' enabled, so its colour matches its state.
        txtSymbol.BackColor = TIIf(bEnable, Color.White, SystemColors.ControlDark)
    End Sub

End Class
