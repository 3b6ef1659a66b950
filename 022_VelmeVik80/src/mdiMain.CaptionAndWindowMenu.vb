' Keeps the main MDI window's caption and its profile-dependent File and Edit menu items in step
' with whether a profile is open, and passes Window, popup and Help menu clicks on to goConverted.
' SetProfileCaption sets the item states when a profile opens or closes. The menu-open handlers
' (mnuFile, mnuEdit, mnuHelp, MainMenu1.MenuActivate) recompute several of the same items from
' goWorld and goBrokerManager whenever they run, so their result replaces what SetProfileCaption
' set. Every handler uses the same pattern. A Try block has a Catch filtered by
' FilterNativeException, and LogError records the managed stack trace followed by the text in
' strException.
Option Strict Off
Option Explicit On

Imports VTBase80.IVTDACEnumUtilities
Imports VTBase80.modExports
Imports VTBase80.DASMgr
Imports VTBase80.API_BROKERCONNECTIVITY
Imports VTBase80.API_BROKERCONNECTIVITY.APIErrors
Imports VTBase80.CDateSupport
Imports VTBase80.DASMgr.MAP_ID
Imports VTBase80.FormSupport
Imports VTBase80.FormSupportApp
Imports VTBase80.GroupStartupEnum
Imports VTBase80.IVTDACAnyPut
Imports VTBase80.IVTDACObject
Imports VTBase80.IVTDACSymbols
Imports VTBase80.tagGROUPSTARTUPTYPE

Imports VTBase80.UserTypeEnum
Imports VTUtility80.modUtility
Imports VTBase80.IVTFileImportManager


Imports VTUtility80.CProperties
Imports VTBase80.tagSHELLEXECUTEINFO

Imports VTBase80.CGroupManager

Imports VTUtility80
Imports VTBase80.modOTError
Imports System.Runtime.InteropServices

Imports VTUtility80.WaitCursor
Imports VTBase80

Partial Public Class mdiMain
    Inherits frmDirectX
    Implements INSMouseForm, IVTMDIMainUI, IVTEXE

    ''' <summary>
    ''' These menu items are enabled or shown by SetProfileCaption and by the menu-open handlers
    ''' below, not by their own click handlers.
    ''' </summary>
    Public WithEvents mnuFileMainImport As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuFileSaveAs As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuEditSymbolList As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuEditBrokerSettings As System.Windows.Forms.ToolStripMenuItem


    ''' <summary>
    ''' The caption is rebuilt from scratch on every call, so the subscription suffix from an
    ''' earlier open profile is dropped when bOpen is False.
    ''' </summary>
    Private Sub SetProfileCaption(ByVal sProfile As String, ByVal sProfilePath As String, ByVal bOpen As Boolean) Implements IVTMDIMainUI.SetProfileCaption
        ' An empty profile name adds nothing. For example, profile "Stocks" in simulator mode
        ' gives "VelmeVik 8.0 - Stocks SIMULATOR".
        Text = "VelmeVik 8.0" & TIIf(Len(sProfile) > 0, " - " + sProfile, "") & TIIf(goGlobals.LabModeBegin, " SIMULATOR", "")

        ' Subscription text is appended only while a profile is open and only when it is
        ' non-empty. For example, "Stocks" with subscriptions "X" gives "VelmeVik 8.0 - Stocks -
        ' X".
        If bOpen Then
            Dim sSubs As String
            sSubs = goConverted.FormatSubscriptionsInfo
            If sSubs <> "" Then
                Text = Text & " - " & sSubs
            End If
        End If

        ' All six items follow bOpen, so closing a profile disables every one of them.
        ' mnuEditSymbolList and mnuFileMainImport are later recomputed from goWorld when a menu
        ' opens.
        mnuEditSymbolList.Enabled = bOpen
        mnuFileSaveAs.Enabled = bOpen
        mnuFileMainImport.Enabled = bOpen
        mnuEditBackupGroupsLocation.Enabled = bOpen
        mnuEditRestoreGroupsLocation.Enabled = bOpen
        mnuEditResetGroupsLocation.Enabled = bOpen
        ' The recent-file list receives the full profile path, not the display name, and is
        ' updated only on open.
        If bOpen Then
            Call IVTMDIMainUI_UpdateRecentFileList(sProfilePath)
        End If

    End Sub

    ''' <summary>
    ''' CUtility.PlaySound does the playback, and this method adds no checks on sPath.
    ''' </summary>
    Private Sub PlayWAVFile(sPath As String) Implements IVTMDIMainUI.PlayWAVFile
        CUtility.PlaySound(sPath)
    End Sub

    ''' <summary>
    ''' Calls here have no effect, so a sound started by PlayWAVFile is not stopped through this
    ''' interface.
    ''' </summary>
    Private Sub StopWAVFile() Implements IVTMDIMainUI.StopWAVFile
        'Do nothing...
    End Sub


    Private Sub mnuWindowCloseAllCharts_Click(sender As Object, e As EventArgs) Handles mnuWindowCloseAllCharts.Click
        ' strException starts empty and is handed to the exception filter. Whatever text it holds
        ' afterwards is logged under the native-info header.
        Dim strException As String = String.Empty

        Try
            Call goConverted.mnuWindowCloseAllChartsClick()
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, strException)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strException, True)
        End Try
    End Sub

    Private Sub mnuWindowHideShowCharts_Click(sender As Object, e As EventArgs) Handles mnuWindowHideShowCharts.Click
        Dim strException As String = String.Empty

        Try
            Call goConverted.mnuWindowHideShowChartsClick()
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, strException)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strException, True)
        End Try
    End Sub

    Private Sub mnuWindowTileHorizontal_Click(sender As Object, e As EventArgs) Handles mnuWindowTileHorizontal.Click
        Dim strException As String = String.Empty

        Try
            ' The two tile items act as a pair, with exactly one checked. The checks change before
            ' goConverted runs, so they stay switched even if the tile call throws.
            mnuWindowTileHorizontal.Checked = True
            mnuWindowTileVerticle.Checked = False
            Call goConverted.mnuWIndowTileHorizontalClick()
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, strException)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strException, True)
        End Try
    End Sub

    Private Sub mnuWindowTileVerticle_Click(sender As Object, e As EventArgs) Handles mnuWindowTileVerticle.Click
        Dim strException As String = String.Empty

        Try
            ' This mirrors the horizontal handler, checking the vertical item and clearing the
            ' horizontal one before delegating.
            mnuWindowTileHorizontal.Checked = False
            mnuWindowTileVerticle.Checked = True

            Call goConverted.mnuWindowTileVerticalClick()
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, strException)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strException, True)
        End Try
    End Sub


    Private Sub mnuPopupLeadingIndicatorEnableAll_Click(sender As Object, e As EventArgs) Handles mnuPopupLeadingIndicatorEnableAll.Click
        Dim strException As String = String.Empty

        Try
            ' Only the managed handler is here, and the enabling logic lives in goConverted.
            Call goConverted.mnuPopupLeadingIndicatorEnableAllClick()
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, strException)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strException, True)
        End Try
    End Sub


    Private Sub mnuPopupLeadingIndicatorSilenceAll_Click(sender As Object, e As EventArgs) Handles mnuPopupLeadingIndicatorSilenceAll.Click
        Dim strException As String = String.Empty

        Try
            ' The counterpart of the Enable All handler, also delegating entirely to goConverted.
            Call goConverted.mnuPopupLeadingIndicatorSilenceAllClick()
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, strException)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strException, True)
        End Try
    End Sub



    ''' <summary>
    ''' This item can only be reached when mnuHelp_Click has made it visible, which happens when a
    ''' GXTrader broker is present.
    ''' </summary>
    Private Sub mnuHelpGXTraderQuickStart_Click(sender As Object, e As EventArgs) Handles mnuHelpGXTraderQuickStart.Click
        Dim strException As String = String.Empty

        Try
            Call goConverted.mnuHelpGXTraderQuickStartClick()
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, strException)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strException, True)
        End Try
    End Sub


    Private Sub mnuEdit_Click(sender As Object, e As EventArgs) Handles mnuEdit.Click
        Dim strException As String = String.Empty

        Try
            ' AndAlso skips IsSymbolsListEditable when goWorld is Nothing, leaving the item
            ' disabled. Broker settings appear if either an API broker or GXTrader is present.
            mnuEditSymbolList.Enabled = goWorld IsNot Nothing AndAlso goWorld.IsSymbolsListEditable()
            mnuEditBrokerSettings.Visible = goBrokerManager.HasAPIBroker() OrElse goBrokerManager.HasGXTrader()
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, strException)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strException, True)
        End Try
    End Sub

    Private Sub mnuFile_Click(sender As Object, e As EventArgs) Handles mnuFile.Click
        Dim strException As String = String.Empty

        Try
            ' Only the import item is refreshed here, using the same editability test as the Edit
            ' menu's symbol list item.
            mnuFileMainImport.Enabled = goWorld IsNot Nothing AndAlso goWorld.IsSymbolsListEditable()
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, strException)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strException, True)
        End Try
    End Sub

    Private Sub MainMenu1_MenuActivate(sender As Object, e As EventArgs) Handles MainMenu1.MenuActivate
        Dim strException As String = String.Empty

        Try
            ' Both editability-dependent items are recomputed together, so they agree with goWorld
            ' whichever top-level menu is opened afterwards.
            mnuFileMainImport.Enabled = goWorld IsNot Nothing AndAlso goWorld.IsSymbolsListEditable()
            mnuEditSymbolList.Enabled = goWorld IsNot Nothing AndAlso goWorld.IsSymbolsListEditable()
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, strException)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strException, True)
        End Try
    End Sub

    Private Sub mnuHelp_Click(sender As Object, e As EventArgs) Handles mnuHelp.Click
        Dim strException As String = String.Empty

        Try
            ' The two Help items are complementary, so exactly one of them is visible for any
            ' broker setup.
            mnuHelpDalrizaOnTheWeb.Visible = Not goBrokerManager.HasGXTrader()
            mnuHelpGXTraderQuickStart.Visible = goBrokerManager.HasGXTrader()
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, strException)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strException, True)
        End Try
    End Sub
End Class
