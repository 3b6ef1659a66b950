' Routes clicks on the popup menu items of frmDirectX to matching parameterless methods on the
' shared modMain.goConverted object, so all menu behavior lives there and this class keeps no
' state of its own. Every handler has the same guard: a Try block whose exception filter,
' FilterNativeException, runs with IntPtr.Zero and the empty sOTError string before the stack
' unwinds. LogError runs only when the filter returns True, with the managed stack and the native
' section joined into one text. Most handlers are bound by Handles clauses. The add-clock handler
' has none and takes its key from the clicked item's Tag.
#Region " Imports "

Imports System
Imports System.Drawing
Imports VTBase80
Imports VTBase80.PermissionFlags
Imports VTBase80.OptionPageFlags
Imports VTBase80.ControlPanelPermissionFlags
Imports VTCore80
Imports VTUtility80
Imports VTProcess80

#End Region

Partial Public Class frmDirectX
    Inherits VTBase80.frmBase

#Region " Popup Menu Functions "

    ''' <summary>
    ''' Template for every handler below: one forwarding call inside the guarded Try. Both event
    ''' arguments go unused, so the target method must find its context, such as the selected row,
    ''' from state it already holds.
    ''' </summary>
    Public Sub mnuPopupPlaybackBookmarks_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuPopupPlaybackBookmarks.Click

        ' Starts empty on each click so that no native text from an earlier failure can leak into
        ' this log entry. It is then given to FilterNativeException alongside IntPtr.Zero.
        Dim sOTError As String = String.Empty
        Try
            ' No check for Nothing here, unlike the clock and chart-book handlers. If goConverted
            ' is unset, the resulting NullReferenceException goes through the filter like any
            ' other error.
            Call modMain.goConverted.mnuPopupPlaybackBookmarksClick()
        Catch oEx As Exception When FilterNativeException(IntPtr.Zero, sOTError)
            ' Err.Number and Err.Description are filled from the caught exception on entry to a VB
            ' Catch. The detail text is the managed stack, a blank line, the "NATIVE EXCEPTION
            ' INFO/STACK:" header, then sOTError. For example, a stack "at X" with empty sOTError
            ' yields "at X", two line breaks, the header, one line break and nothing after it.
            Call LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbCrLf & vbCrLf & _
                "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sOTError, True)
        End Try

    End Sub

    ''' <summary>
    ''' Public, so other code may call it directly with any arguments, since neither one is read.
    ''' </summary>
    Public Sub mnuPopupPlaybackLabmode_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuPopupPlaybackLabmode.Click

        Dim sOTError As String = String.Empty
        Try
            Call modMain.goConverted.mnuPopupPlaybackLabmodeClick()
        Catch oEx As Exception When FilterNativeException(IntPtr.Zero, sOTError)
            Call LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbCrLf & vbCrLf & _
                "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sOTError, True)
        End Try

    End Sub

    ''' <summary>
    ''' Holds no selection of its own; the position to close must already be known to goConverted
    ''' when the menu is clicked.
    ''' </summary>
    Public Sub mnuPopupPositionsClosePosition_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuPopupPositionsClosePosition.Click

        Dim sOTError As String = String.Empty
        Try
            Call modMain.goConverted.mnuPopupPositionsClosePositionClick()
        Catch oEx As Exception When FilterNativeException(IntPtr.Zero, sOTError)
            Call LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbCrLf & vbCrLf & _
                "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sOTError, True)
        End Try

    End Sub

    ''' <summary>
    ''' Same guarded forward as the close handler above. The two differ only in the goConverted
    ''' method they reach.
    ''' </summary>
    Public Sub mnuPopupPositionsProperties_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuPopupPositionsProperties.Click

        Dim sOTError As String = String.Empty
        Try
            Call modMain.goConverted.mnuPopupPositionsPropertiesClick()
        Catch oEx As Exception When FilterNativeException(IntPtr.Zero, sOTError)
            Call LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbCrLf & vbCrLf & _
                "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sOTError, True)
        End Try

    End Sub

    ''' <summary>
    ''' Deletes through goConverted with no confirmation step in this class. Any prompt must come
    ''' from the target method.
    ''' </summary>
    Public Sub mnuPopupAlertsDelete_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuPopupAlertsDelete.Click

        Dim sOTError As String = String.Empty
        Try
            Call modMain.goConverted.mnuPopupAlertsDeleteClick()
        Catch oEx As Exception When FilterNativeException(IntPtr.Zero, sOTError)
            Call LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbCrLf & vbCrLf & _
                "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sOTError, True)
        End Try

    End Sub

    ''' <summary>
    ''' The four delete-all alert variants (this one, watchlist items, acknowledged, unacknowledged)
    ''' are separate handlers. Each has its own goConverted method, so one can change without
    ''' touching the others.
    ''' </summary>
    Public Sub mnuPopupAlertsDeleteAll_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuPopupAlertsDeleteAll.Click

        Dim sOTError As String = String.Empty
        Try
            Call modMain.goConverted.mnuPopupAlertsDeleteAllClick()
        Catch oEx As Exception When FilterNativeException(IntPtr.Zero, sOTError)
            Call LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbCrLf & vbCrLf & _
                "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sOTError, True)
        End Try

    End Sub

    ''' <summary>
    ''' If FilterNativeException returns False, the exception is not caught here. It then propagates
    ''' out of the Click event to the WinForms dispatcher.
    ''' </summary>
    Public Sub mnuPopupLoadAllData_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuPopupLoadAllData.Click

        Dim sOTError As String = String.Empty
        Try
            Call modMain.goConverted.mnuPopupLoadAllDataClick()
        Catch oEx As Exception When FilterNativeException(IntPtr.Zero, sOTError)
            Call LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbCrLf & vbCrLf & _
                "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sOTError, True)
        End Try

    End Sub

    ''' <summary>
    ''' Bound by Handles to its menu item, so it runs for that item's Click only, on the thread that
    ''' raised it.
    ''' </summary>
    Public Sub mnuPopupAlertsDeleteAllWatchlistItems_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuPopupAlertsDeleteAllWatchlistItems.Click

        Dim sOTError As String = String.Empty
        Try
            Call modMain.goConverted.mnuPopupAlertsDeleteAllWatchlistItemsClick()
        Catch oEx As Exception When FilterNativeException(IntPtr.Zero, sOTError)
            Call LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbCrLf & vbCrLf & _
                "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sOTError, True)
        End Try

    End Sub

    ''' <summary>
    ''' Any filtering of which alerts count as acknowledged happens in goConverted; nothing here
    ''' inspects alert state.
    ''' </summary>
    Public Sub mnuPopupAlertsDeleteAllAcknowledged_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuPopupAlertsDeleteAllAcknowledged.Click

        Dim sOTError As String = String.Empty
        Try
            Call modMain.goConverted.mnuPopupAlertsDeleteAllAcknowledgedClick()
        Catch oEx As Exception When FilterNativeException(IntPtr.Zero, sOTError)
            Call LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbCrLf & vbCrLf & _
                "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sOTError, True)
        End Try

    End Sub

    ''' <summary>
    ''' Mirrors the acknowledged variant above with a different target method.
    ''' </summary>
    Public Sub mnuPopupAlertsDeleteAllUnacknowledged_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuPopupAlertsDeleteAllUnacknowledged.Click

        Dim sOTError As String = String.Empty
        Try
            Call modMain.goConverted.mnuPopupAlertsDeleteAllUnacknowledgedClick()
        Catch oEx As Exception When FilterNativeException(IntPtr.Zero, sOTError)
            Call LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbCrLf & vbCrLf & _
                "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sOTError, True)
        End Try

    End Sub

    ''' <summary>
    ''' Reload and reload-all-data are separate handlers and targets, so one cannot trigger the
    ''' other from here.
    ''' </summary>
    Public Sub mnuPopupReload_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuPopupReload.Click

        Dim sOTError As String = String.Empty
        Try
            Call modMain.goConverted.mnuPopupReloadClick()
        Catch oEx As Exception When FilterNativeException(IntPtr.Zero, sOTError)
            Call LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbCrLf & vbCrLf & _
                "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sOTError, True)
        End Try

    End Sub

    ''' <summary>
    ''' The last True passed to LogError is the same in every handler, so logging behaves alike for
    ''' all menu items.
    ''' </summary>
    Public Sub mnuPopupReloadAllData_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuPopupReloadAllData.Click

        Dim sOTError As String = String.Empty
        Try
            Call modMain.goConverted.mnuPopupReloadAllDataClick()
        Catch oEx As Exception When FilterNativeException(IntPtr.Zero, sOTError)
            Call LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbCrLf & vbCrLf & _
                "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sOTError, True)
        End Try

    End Sub

    ''' <summary>
    ''' Private, so only the Handles binding in this class invokes it.
    ''' </summary>
    Private Sub mnuPopupLeadingIndicatorNewClock_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuPopupLeadingIndicatorNewClock.Click

        Dim sOTError As String = String.Empty
        Try
            ' Reads as (goConverted Is Nothing) = False, because Is and = share precedence and are
            ' evaluated left to right. So the call happens only when goConverted is set; when it
            ' is Nothing the click is silently ignored.
            If modMain.goConverted Is Nothing = False Then modMain.goConverted.mnuPopupLeadingIndicatorNewClockClick()
        Catch oEx As Exception When FilterNativeException(IntPtr.Zero, sOTError)
            Call LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbCrLf & vbCrLf & _
                "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sOTError, True)
        End Try

    End Sub

    ''' <summary>
    ''' Shares the Nothing guard with the new-clock handler. A click before goConverted exists does
    ''' nothing rather than raising an exception.
    ''' </summary>
    Private Sub mnuPopupChartBookNewPage_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuPopupChartBookNewPage.Click

        Dim sOTError As String = String.Empty
        Try
            If modMain.goConverted Is Nothing = False Then modMain.goConverted.mnuPopupChartBookNewPageClick()
        Catch oEx As Exception When FilterNativeException(IntPtr.Zero, sOTError)
            Call LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbCrLf & vbCrLf & _
                "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sOTError, True)
        End Try

    End Sub

    ''' <summary>
    ''' Unguarded for Nothing, like the other leading-indicator handlers except new-clock.
    ''' </summary>
    Public Sub mnuPopupLeadingIndicatorProperties_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuPopupLeadingIndicatorProperties.Click

        Dim sOTError As String = String.Empty
        Try
            Call modMain.goConverted.mnuPopupLeadingIndicatorPropertiesClick()
        Catch oEx As Exception When FilterNativeException(IntPtr.Zero, sOTError)
            Call LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbCrLf & vbCrLf & _
                "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sOTError, True)
        End Try

    End Sub

    ''' <summary>
    ''' Enable, silence and their "All" forms are four distinct forwards. Any per-item or bulk
    ''' distinction is made inside goConverted.
    ''' </summary>
    Public Sub mnuPopupLeadingIndicatorEnable_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuPopupLeadingIndicatorEnable.Click

        Dim sOTError As String = String.Empty
        Try
            Call modMain.goConverted.mnuPopupLeadingIndicatorEnableClick()
        Catch oEx As Exception When FilterNativeException(IntPtr.Zero, sOTError)
            Call LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbCrLf & vbCrLf & _
                "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sOTError, True)
        End Try

    End Sub

    ''' <summary>
    ''' Same pattern as enable; no state is toggled in this class.
    ''' </summary>
    Public Sub mnuPopupLeadingIndicatorSilence_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuPopupLeadingIndicatorSilence.Click

        Dim sOTError As String = String.Empty
        Try
            Call modMain.goConverted.mnuPopupLeadingIndicatorSilenceClick()
        Catch oEx As Exception When FilterNativeException(IntPtr.Zero, sOTError)
            Call LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbCrLf & vbCrLf & _
                "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sOTError, True)
        End Try

    End Sub

    ''' <summary>
    ''' Private and Handles-bound, unlike the single-item enable handler, which is Public.
    ''' </summary>
    Private Sub mnuPopupLeadingIndicatorEnableAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuPopupLeadingIndicatorEnableAll.Click

        Dim sOTError As String = String.Empty
        Try
            Call modMain.goConverted.mnuPopupLeadingIndicatorEnableAllClick()
        Catch oEx As Exception When FilterNativeException(IntPtr.Zero, sOTError)
            Call LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbCrLf & vbCrLf & _
                "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sOTError, True)
        End Try

    End Sub

    ''' <summary>
    ''' Counterpart to enable-all, with its own target method.
    ''' </summary>
    Private Sub mnuPopupLeadingIndicatorSilenceAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuPopupLeadingIndicatorSilenceAll.Click

        Dim sOTError As String = String.Empty
        Try
            Call modMain.goConverted.mnuPopupLeadingIndicatorSilenceAllClick()
        Catch oEx As Exception When FilterNativeException(IntPtr.Zero, sOTError)
            Call LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbCrLf & vbCrLf & _
                "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sOTError, True)
        End Try

    End Sub

    ''' <summary>
    ''' Has no Handles clause, so it runs only when attached to an item's Click with AddHandler, or
    ''' when called directly. One handler can therefore serve many items, told apart by their Tag.
    ''' </summary>
    Public Sub mnuPopupLeadingIndicatorAddClock_Click(ByVal sender As System.Object, ByVal eventArgs As System.EventArgs)

        Dim sOTError As String = String.Empty
        Try
            ' DirectCast requires sender to be a ToolStripItem or a subclass; any other sender
            ' throws InvalidCastException inside the Try, which then reaches the filter.
            Dim oToolStripMenuItem As System.Windows.Forms.ToolStripItem = DirectCast(sender, System.Windows.Forms.ToolStripItem)
            ' CStr converts whatever object the Tag holds: an integer Tag 5 becomes "5". A Tag
            ' that was never set is passed on without a check.
            Dim sKey As String = CStr(oToolStripMenuItem.Tag)
            Call modMain.goConverted.mnuPopupLeadingIndicatorAddClockClick(sKey)
        Catch oEx As Exception When FilterNativeException(IntPtr.Zero, sOTError)
            Call LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbCrLf & vbCrLf & _
                "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sOTError, True)
        End Try

    End Sub

    ''' <summary>
    ''' Takes no key, unlike add-clock. Which clock to remove is left to goConverted.
    ''' </summary>
    Public Sub mnuPopupLeadingIndicatorRemoveClock_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuPopupLeadingIndicatorRemoveClock.Click

        Dim sOTError As String = String.Empty
        Try
            Call modMain.goConverted.mnuPopupLeadingIndicatorRemoveClockClick()
        Catch oEx As Exception When FilterNativeException(IntPtr.Zero, sOTError)
            Call LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbCrLf & vbCrLf & _
                "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sOTError, True)
        End Try

    End Sub

    ''' <summary>
    ''' Enable and disable geometry server are separate items and targets, so the menu, not this
    ''' class, decides which one is offered.
    ''' </summary>
    Public Sub mnuPopupLeadingIndicatorEnableGeometryServer_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuPopupLeadingIndicatorEnableGeometryServer.Click

        Dim sOTError As String = String.Empty
        Try
            Call modMain.goConverted.mnuPopupLeadingIndicatorEnableGeometryServerClick()
        Catch oEx As Exception When FilterNativeException(IntPtr.Zero, sOTError)
            Call LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbCrLf & vbCrLf & _
                "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sOTError, True)
        End Try

    End Sub

    ''' <summary>
    ''' Counterpart to the enable handler above.
    ''' </summary>
    Public Sub mnuPopupLeadingIndicatorDisableGeometryServer_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuPopupLeadingIndicatorDisableGeometryServer.Click

        Dim sOTError As String = String.Empty
        Try
            Call modMain.goConverted.mnuPopupLeadingIndicatorDisableGeometryServerClick()
        Catch oEx As Exception When FilterNativeException(IntPtr.Zero, sOTError)
            Call LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbCrLf & vbCrLf & _
                "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sOTError, True)
        End Try

    End Sub

    ''' <summary>
    ''' The playback handlers (bookmarks, lab mode, properties, pause, play, stop) each forward
    ''' once. Any ordering between play, pause and stop is enforced in goConverted, not here.
    ''' </summary>
    Public Sub mnuPopupPlaybackProperties_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuPopupPlaybackProperties.Click

        Dim sOTError As String = String.Empty
        Try
            Call modMain.goConverted.mnuPopupPlaybackPropertiesClick()
        Catch oEx As Exception When FilterNativeException(IntPtr.Zero, sOTError)
            Call LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbCrLf & vbCrLf & _
                "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sOTError, True)
        End Try

    End Sub

    ''' <summary>
    ''' A failure in pause is logged and the click ends. No rollback of playback state happens in
    ''' this class.
    ''' </summary>
    Public Sub mnuPopupPlaybackPause_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuPopupPlaybackPause.Click

        Dim sOTError As String = String.Empty
        Try
            Call modMain.goConverted.mnuPopupPlaybackPauseClick()
        Catch oEx As Exception When FilterNativeException(IntPtr.Zero, sOTError)
            Call LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbCrLf & vbCrLf & _
                "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sOTError, True)
        End Try

    End Sub

    ''' <summary>
    ''' Same guarded forward as pause and stop.
    ''' </summary>
    Public Sub mnuPopupPlaybackPlay_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuPopupPlaybackPlay.Click

        Dim sOTError As String = String.Empty
        Try
            Call modMain.goConverted.mnuPopupPlaybackPlayClick()
        Catch oEx As Exception When FilterNativeException(IntPtr.Zero, sOTError)
            Call LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbCrLf & vbCrLf & _
                "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sOTError, True)
        End Try

    End Sub

    ''' <summary>
    ''' Completes the play and pause set; all three share the same error path.
    ''' </summary>
    Public Sub mnuPopupPlaybackStop_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuPopupPlaybackStop.Click

        Dim sOTError As String = String.Empty
        Try
            Call modMain.goConverted.mnuPopupPlaybackStopClick()
        Catch oEx As Exception When FilterNativeException(IntPtr.Zero, sOTError)
            Call LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbCrLf & vbCrLf & _
                "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sOTError, True)
        End Try

    End Sub

    ''' <summary>
    ''' Group creation takes no name here; any naming input comes from goConverted.
    ''' </summary>
    Public Sub mnuPopupAddGroup_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuPopupAddGroup.Click

        Dim sOTError As String = String.Empty
        Try
            Call modMain.goConverted.mnuPopupAddGroupClick()
        Catch oEx As Exception When FilterNativeException(IntPtr.Zero, sOTError)
            Call LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbCrLf & vbCrLf & _
                "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sOTError, True)
        End Try

    End Sub

    ''' <summary>
    ''' Which symbol is added depends on selection state held outside this handler.
    ''' </summary>
    Public Sub mnuPopupAddToWatchList_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuPopupAddToWatchList.Click

        Dim sOTError As String = String.Empty
        Try
            Call modMain.goConverted.mnuPopupAddToWatchListClick()
        Catch oEx As Exception When FilterNativeException(IntPtr.Zero, sOTError)
            Call LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbCrLf & vbCrLf & _
                "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sOTError, True)
        End Try

    End Sub

    ''' <summary>
    ''' Pairs with add-group; both forward with no arguments.
    ''' </summary>
    Public Sub mnuPopupRenameGroup_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuPopupRenameGroup.Click

        Dim sOTError As String = String.Empty
        Try
            Call modMain.goConverted.mnuPopupRenameGroupClick()
        Catch oEx As Exception When FilterNativeException(IntPtr.Zero, sOTError)
            Call LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbCrLf & vbCrLf & _
                "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sOTError, True)
        End Try

    End Sub

    ''' <summary>
    ''' Read-only in appearance, yet still guarded by the same filter and log path as the delete
    ''' handlers.
    ''' </summary>
    Public Sub mnuPopupShowDataSource_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuPopupShowDataSource.Click

        Dim sOTError As String = String.Empty
        Try
            Call modMain.goConverted.mnuPopupShowDataSourceClick()
        Catch oEx As Exception When FilterNativeException(IntPtr.Zero, sOTError)
            Call LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbCrLf & vbCrLf & _
                "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sOTError, True)
        End Try

    End Sub

    ''' <summary>
    ''' Private and Handles-bound, like the trade-basket handler that follows.
    ''' </summary>
    Private Sub mnuPopupViewOptionChain_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuPopupViewOptionChain.Click

        Dim sOTError As String = String.Empty
        Try
            Call modMain.goConverted.mnuPopupViewOptionChainClick()
        Catch oEx As Exception When FilterNativeException(IntPtr.Zero, sOTError)
            Call LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbCrLf & vbCrLf & _
                "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sOTError, True)
        End Try

    End Sub

    ''' <summary>
    ''' Last handler; it follows the same guarded single-call pattern as all the others.
    ''' </summary>
    Private Sub mnuPopupTradeBasket_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuPopupTradeBasket.Click

        Dim sOTError As String = String.Empty
        Try
            Call modMain.goConverted.mnuPopupTradeBasketClick()
        Catch oEx As Exception When FilterNativeException(IntPtr.Zero, sOTError)
            Call LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbCrLf & vbCrLf & _
                "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sOTError, True)
        End Try

    End Sub

#End Region

End Class
