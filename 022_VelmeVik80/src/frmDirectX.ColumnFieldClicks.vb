' Routes clicks on frmDirectX's column popup menu to matching methods on modMain.goConverted, and
' exposes the visibility of several popup menus through the IVTMDIMainUIPopup interface. Every
' click handler has one shape: a fresh sNativeInfo, one forwarded call inside Try, and a Catch
' whose When clause calls VTBase80.modOTError.FilterNativeException before LogError records the
' failure. The When clause runs before the Catch body, so sNativeInfo can be filled by the filter
' and then read when the log text is built. An exception the filter rejects is not caught here and
' leaves the handler toward whatever raised the Click event. The interface properties keep no
' state of their own; each one reads and writes the Visible property of a single control.
Imports VTBase80.VTEnumerations
Imports VTCore80
Imports VTCore80.OTClientHelper
Imports VTProcess80
Imports Microsoft.VisualBasic.Compatibility.VB6
Imports System.Diagnostics.Process
Imports System.Math
Imports VTCore80.Collections
Imports System.Runtime.InteropServices

Partial Public Class frmDirectX
    Inherits VTBase80.frmBase
    Implements VTBase80.IVTMDIMainUIPopup

#Region " Column Events "

    '09/20/06
    Private Sub BarsToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BarsToolStripMenuItem.Click
        ' Each handler declares its own sNativeInfo, starting empty, so the log text holds nothing
        ' left over from an earlier failure unless the filter writes into it.
        Dim sNativeInfo As String = String.Empty
        ' The Try covers only the forwarded call, so a failure at any depth inside goConverted's
        ' method reaches this one Catch and its When clause.
        Try
            ' Every column pick forwards to modMain.goConverted with no arguments. If goConverted
            ' is Nothing, the call raises NullReferenceException, which goes through the same
            ' filter below.
            modMain.goConverted.mnuPopupColumnsBarsClick()
        Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
            ' Inside a Catch block, Err reflects the caught exception, so Err.Number and
            ' Err.Description describe ex. The logged detail is the managed stack trace, a blank
            ' line, a header, then sNativeInfo.
            VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, True)
        End Try
    End Sub

    '09/20/06
    Private Sub BTNTToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BTNTToolStripMenuItem.Click
        ' Declared before Try, because a variable declared inside the Try block would not be in
        ' scope in the When clause or the Catch body.
        Dim sNativeInfo As String = String.Empty
        ' If the forwarded call raises nothing, the handler returns without logging and
        ' sNativeInfo is simply discarded.
        Try
            ' Same call-and-filter pattern as the Bars handler; keep the filter and log arguments
            ' identical when adding a new column item.
            modMain.goConverted.mnuPopupColumnsBTNTClick()
        Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
            ' LogError runs only when the filter returned True; with False the exception is not
            ' caught here and keeps travelling up from the Click event.
            VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, True)
        End Try
    End Sub

    '09/20/06
    Private Sub BTNLToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BTNLToolStripMenuItem.Click
        Dim sNativeInfo As String = String.Empty
        Try
            ' The call takes no arguments, so sender and e are not passed on; which column is
            ' meant is known only from which method runs.
            modMain.goConverted.mnuPopupColumnsBTNLClick()
        Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
            ' The filter is evaluated while the failing call's frames are still on the stack,
            ' before any Finally blocks inside that call have run, so FilterNativeException sees
            ' the state at the point of failure rather than after unwinding.
            VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, True)
        End Try
    End Sub

    '09/20/06
    Private Sub BTNSToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BTNSToolStripMenuItem.Click
        Dim sNativeInfo As String = String.Empty
        Try
            ' modMain.goConverted is read at click time, so the handler uses whatever object the
            ' field holds at the moment the item is clicked.
            modMain.goConverted.mnuPopupColumnsBTNSClick()
        Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
            ' The detail string is built only after the filter has returned, so it includes the
            ' filter's final value of sNativeInfo; when nothing was written, the section after the
            ' header is empty.
            VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, True)
        End Try
    End Sub

    '09/20/06
    Private Sub BTHRToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BTHRToolStripMenuItem.Click
        Dim sNativeInfo As String = String.Empty
        Try
            ' The handler neither reads nor sets any menu item's Checked state; any change in what
            ' the menu shows has to come from the called method.
            modMain.goConverted.mnuPopupColumnsBTHRClick()
        Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
            ' ex.StackTrace lists managed frames only; the section after the header is the only
            ' place the filter's detail appears in the log.
            VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, True)
        End Try
    End Sub

    '09/20/06
    Private Sub BTAPRToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BTAPRToolStripMenuItem.Click
        Dim sNativeInfo As String = String.Empty
        Try
            ' No value is returned or checked, so success here is simply the absence of an
            ' exception.
            modMain.goConverted.mnuPopupColumnsBTAPRClick()
        Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
            VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, True)
        End Try
    End Sub

    '09/20/06
    Private Sub BTProfToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BTProfToolStripMenuItem.Click
        Dim sNativeInfo As String = String.Empty
        Try
            ' BTProf ends the BT group; the FT handlers below mirror the BT names one for one, and
            ' each calls its own FT method.
            modMain.goConverted.mnuPopupColumnsBTProfClick()
        Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
            VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, True)
        End Try
    End Sub

    '09/20/06
    Private Sub FTNTToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FTNTToolStripMenuItem.Click
        Dim sNativeInfo As String = String.Empty
        Try
            ' When a handler is copied from a BT one to make an FT one, both the Handles clause
            ' and this call must change, or the FT item would act on the BT column.
            modMain.goConverted.mnuPopupColumnsFTNTClick()
        Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
            VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, True)
        End Try
    End Sub

    '09/20/06
    Private Sub FTNLToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FTNLToolStripMenuItem.Click
        Dim sNativeInfo As String = String.Empty
        Try
            ' Same pattern as FTNT; FTNL pairs with BTNL above but reaches a separate method.
            modMain.goConverted.mnuPopupColumnsFTNLClick()
        Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
            VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, True)
        End Try
    End Sub

    '09/20/06
    Private Sub FTNSToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FTNSToolStripMenuItem.Click
        Dim sNativeInfo As String = String.Empty
        Try
            ' FTNS mirrors BTNS and goes to mnuPopupColumnsFTNSClick.
            modMain.goConverted.mnuPopupColumnsFTNSClick()
        Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
            VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, True)
        End Try
    End Sub

    '09/20/06
    Private Sub FTHRToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FTHRToolStripMenuItem.Click
        Dim sNativeInfo As String = String.Empty
        Try
            ' Nothing here touches other form state, so the handlers can be reordered inside the
            ' region without any change in behaviour.
            modMain.goConverted.mnuPopupColumnsFTHRClick()
        Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
            VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, True)
        End Try
    End Sub

    '09/20/06
    Private Sub FTAPRToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FTAPRToolStripMenuItem.Click
        Dim sNativeInfo As String = String.Empty
        Try
            ' FTAPR mirrors BTAPR; the two differ only in the method they call.
            modMain.goConverted.mnuPopupColumnsFTAPRClick()
        Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
            VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, True)
        End Try
    End Sub

    '09/20/06
    Private Sub FTProfToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FTProfToolStripMenuItem.Click
        Dim sNativeInfo As String = String.Empty
        Try
            ' FTProf is the last FT item; the handlers after it are for columns outside the BT and
            ' FT groups.
            modMain.goConverted.mnuPopupColumnsFTProfClick()
        Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
            VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, True)
        End Try
    End Sub

    '09/20/06
    Private Sub CloseToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CloseToolStripMenuItem.Click
        Dim sNativeInfo As String = String.Empty
        ' The same Try and filter pattern applies to every remaining item, including Close, whose
        ' name could be mistaken for closing the form.
        Try
            ' This toggles the Close column through mnuPopupColumnsCloseClick; it does not close
            ' the menu.
            modMain.goConverted.mnuPopupColumnsCloseClick()
        Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
            VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, True)
        End Try
    End Sub

    '09/20/06
    Private Sub HighToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles HighToolStripMenuItem.Click
        Dim sNativeInfo As String = String.Empty
        Try
            ' This is the plain High item. HighToolStripMenuItem1 further down goes to a different
            ' call.
            modMain.goConverted.mnuPopupColumnsHighClick()
        Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
            VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, True)
        End Try
    End Sub

    '09/20/06
    Private Sub LowToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LowToolStripMenuItem.Click
        Dim sNativeInfo As String = String.Empty
        Try
            ' Low pairs with the plain High handler above; LowToolStripMenuItem1 further down
            ' calls a different method.
            modMain.goConverted.mnuPopupColumnsLowClick()
        Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
            VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, True)
        End Try
    End Sub

    '09/20/06
    Private Sub OpenToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OpenToolStripMenuItem.Click
        Dim sNativeInfo As String = String.Empty
        Try
            ' Open, High, Low and Close each have their own method; none shares a call with
            ' another item.
            modMain.goConverted.mnuPopupColumnsOpenClick()
        Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
            VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, True)
        End Try
    End Sub

    '09/20/06
    Private Sub VolumeToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles VolumeToolStripMenuItem.Click
        Dim sNativeInfo As String = String.Empty
        Try
            ' Volume forwards like the others; any failure is logged through the same filter and
            ' LogError call.
            modMain.goConverted.mnuPopupColumnsVolumeClick()
        Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
            VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, True)
        End Try
    End Sub

    '09/20/06
    Private Sub ATRToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ATRToolStripMenuItem.Click
        Dim sNativeInfo As String = String.Empty
        Try
            ' ATR is handled the same way; its method name matches the item name with the Click
            ' suffix.
            modMain.goConverted.mnuPopupColumnsATRClick()
        Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
            VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, True)
        End Try
    End Sub

    '09/20/06
    Private Sub ExchangeToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ExchangeToolStripMenuItem.Click
        Dim sNativeInfo As String = String.Empty
        Try
            ' Exchange forwards with no arguments; the menu item itself is not passed to the core.
            modMain.goConverted.mnuPopupColumnsExchangeClick()
        Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
            VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, True)
        End Try
    End Sub

    '09/20/06
    Private Sub NameToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NameToolStripMenuItem.Click
        Dim sNativeInfo As String = String.Empty
        Try
            ' Name uses the same pattern; the handler adds nothing specific to this column.
            modMain.goConverted.mnuPopupColumnsNameClick()
        Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
            VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, True)
        End Try
    End Sub

    '09/20/06
    Private Sub AskToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AskToolStripMenuItem.Click
        Dim sNativeInfo As String = String.Empty
        Try
            ' Ask and AskSize are separate items with separate methods; this one calls
            ' mnuPopupColumnsAskClick only.
            modMain.goConverted.mnuPopupColumnsAskClick()
        Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
            VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, True)
        End Try
    End Sub

    '09/20/06
    Private Sub BidToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BidToolStripMenuItem.Click
        Dim sNativeInfo As String = String.Empty
        Try
            ' Bid and BidSize are likewise separate; this one calls mnuPopupColumnsBidClick only.
            modMain.goConverted.mnuPopupColumnsBidClick()
        Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
            VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, True)
        End Try
    End Sub

    '09/20/06
    Private Sub NetToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NetToolStripMenuItem.Click
        Dim sNativeInfo As String = String.Empty
        Try
            ' Net and NetPct each reach their own method, so acting on one does not act on the
            ' other from this code.
            modMain.goConverted.mnuPopupColumnsNetClick()
        Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
            VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, True)
        End Try
    End Sub

    '09/20/06
    Private Sub NetPctToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NetPctToolStripMenuItem.Click
        Dim sNativeInfo As String = String.Empty
        Try
            ' NetPct forwards like Net above, through its own call.
            modMain.goConverted.mnuPopupColumnsNetPctClick()
        Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
            VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, True)
        End Try
    End Sub

    '09/20/06
    Private Sub HighToolStripMenuItem1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles HighToolStripMenuItem1.Click
        Dim sNativeInfo As String = String.Empty
        Try
            ' This second High item goes to mnuPopupColumns52HighClick, not
            ' mnuPopupColumnsHighClick, so swapping the two Handles clauses would change which
            ' column each item toggles.
            modMain.goConverted.mnuPopupColumns52HighClick()
        Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
            VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, True)
        End Try
    End Sub

    '09/20/06
    Private Sub LowToolStripMenuItem1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LowToolStripMenuItem1.Click
        Dim sNativeInfo As String = String.Empty
        Try
            ' This second Low item goes to mnuPopupColumns52LowClick, not mnuPopupColumnsLowClick;
            ' keep it paired with its own menu item.
            modMain.goConverted.mnuPopupColumns52LowClick()
        Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
            VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, True)
        End Try
    End Sub

    '09/20/06
    Private Sub AskSizeToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AskSizeToolStripMenuItem.Click
        Dim sNativeInfo As String = String.Empty
        Try
            ' AskSize calls its own method, separate from the plain Ask item.
            modMain.goConverted.mnuPopupColumnsAskSizeClick()
        Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
            VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, True)
        End Try
    End Sub

    '09/20/06
    Private Sub BidSizeToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BidSizeToolStripMenuItem.Click
        Dim sNativeInfo As String = String.Empty
        Try
            ' BidSize calls its own method, separate from the plain Bid item.
            modMain.goConverted.mnuPopupColumnsBidSizeClick()
        Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
            VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, True)
        End Try
    End Sub

    '09/20/06
    Private Sub PrevCloseToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PrevCloseToolStripMenuItem.Click
        Dim sNativeInfo As String = String.Empty
        Try
            ' PrevClose and Close are different items with different calls; this one goes to
            ' mnuPopupColumnsPrevCloseClick.
            modMain.goConverted.mnuPopupColumnsPrevCloseClick()
        Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
            VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, True)
        End Try
    End Sub

    '09/20/06
    Private Sub mnuPopupColumnsSig_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuPopupColumnsSig.Click
        Dim sNativeInfo As String = String.Empty
        Try
            ' The menu item is named Sig, but the call is mnuPopupColumnsSignalClick.
            modMain.goConverted.mnuPopupColumnsSignalClick()
        Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
            ' A failure in the Signal call is logged through the same filter path, so the log
            ' shows the managed trace of mnuPopupColumnsSignalClick.
            VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, True)
        End Try
    End Sub

    '09/20/06
    Private Sub mnuPopupColumnsEditWidth_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuPopupColumnsEditWidth.Click
        Dim sNativeInfo As String = String.Empty
        Try
            ' Edit width uses the same filter and logging as the toggles, so a failure while
            ' changing width is logged the same way.
            modMain.goConverted.mnuPopupColumnsEditWidthClick()
        Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
            ' The handler passes nothing about the new width; whatever input the width change
            ' needs has to be gathered inside the called method.
            VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, True)
        End Try
    End Sub

    '09/20/06
    Private Sub mnuPopupColumnSTS_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuPopupColumnSTS.Click
        Dim sNativeInfo As String = String.Empty
        Try
            ' The item is mnuPopupColumnSTS, with singular Column, while the call is
            ' mnuPopupColumnsSTSClick; search for both spellings when renaming.
            modMain.goConverted.mnuPopupColumnsSTSClick()
        Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
            ' This is the last column handler; a new column item needs its own handler in this
            ' same shape with its own Handles clause.
            VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, True)
        End Try
    End Sub

#End Region

#Region "VTBase80.IVTMDIMainUIPopup"
    ''' <summary>
    ''' These properties are Private and reachable only through IVTMDIMainUIPopup, so callers must
    ''' hold the form as that interface. mnuPopupVisible maps to mnuPopupFL, not to a menu with a
    ''' generic name.
    ''' </summary>
    Private Property _mnuPopupVisible() As Boolean Implements VTBase80.IVTMDIMainUIPopup.mnuPopupVisible
        Get
            ' For a ContextMenuStrip, Visible reads whether the strip is on screen now, so this
            ' can be False right after it was set True once the menu has closed.
            Return mnuPopupFL.Visible
        End Get
        Set(ByVal Value As Boolean)
            ' The write goes straight to the strip with no comparison against the current value,
            ' so setting True again simply repeats the request.
            mnuPopupFL.Visible = Value
        End Set
    End Property
    ''' <summary>
    ''' mnuPopupColumnsVisible maps to the same strip whose items raise the column handlers above.
    ''' </summary>
    Private Property _mnuPopupColumnsVisible() As Boolean Implements VTBase80.IVTMDIMainUIPopup.mnuPopupColumnsVisible
        Get
            ' Reads the live state of mnuPopupColumns, so it is True only while that menu is
            ' actually open.
            Return mnuPopupColumns.Visible
        End Get
        Set(ByVal Value As Boolean)
            ' No other field records the requested value; code that needs the last value it set
            ' must keep that value itself, since the getter may not return it.
            mnuPopupColumns.Visible = Value
        End Set
    End Property
    ''' <summary>
    ''' Unlike the others, this maps to a single ToolStripMenuItem rather than a whole strip.
    ''' </summary>
    Private Property _mnuPopupPositionsClosePositionVisible() As Boolean Implements VTBase80.IVTMDIMainUIPopup.mnuPopupPositionsClosePositionVisible
        Get
            ' ToolStripItem.Visible reads False while its owning menu is closed, even after being
            ' set True, so a read here can differ from the last value set.
            Return mnuPopupPositionsClosePosition.Visible
        End Get
        Set(ByVal Value As Boolean)
            ' Setting Visible on the item changes whether it is offered the next time its menu
            ' opens.
            mnuPopupPositionsClosePosition.Visible = Value
        End Set
    End Property
    ''' <summary>
    ''' Same pass-through as the other popup properties; the getter reflects the alerts strip as it
    ''' is on screen now.
    ''' </summary>
    Private Property _mnuPopupAlertsVisible() As Boolean Implements VTBase80.IVTMDIMainUIPopup.mnuPopupAlertsVisible
        Get
            ' A read reflects the alerts strip as it is now, not the last value assigned through
            ' this property.
            Return mnuPopupAlerts.Visible
        End Get
        Set(ByVal Value As Boolean)
            ' The value goes directly to the strip; nothing else on the form changes.
            mnuPopupAlerts.Visible = Value
        End Set
    End Property
    ''' <summary>
    ''' Same pass-through for the chart book strip.
    ''' </summary>
    Private Property _mnuPopupChartBookVisible() As Boolean Implements VTBase80.IVTMDIMainUIPopup.mnuPopupChartBookVisible
        Get
            ' Reads the chart book strip's current Visible state, which follows whether the menu
            ' is open.
            Return mnuPopupChartBook.Visible
        End Get
        Set(ByVal Value As Boolean)
            ' The assignment passes straight through to mnuPopupChartBook.Visible.
            mnuPopupChartBook.Visible = Value
        End Set
    End Property
    ''' <summary>
    ''' Same pass-through for the leading indicator strip.
    ''' </summary>
    Private Property _mnuPopupLeadingIndicatorVisible() As Boolean Implements VTBase80.IVTMDIMainUIPopup.mnuPopupLeadingIndicatorVisible
        Get
            ' Reads the leading indicator strip's current Visible state; like the other strips,
            ' this may differ from what was last set.
            Return mnuPopupLeadingIndicator.Visible
        End Get
        Set(ByVal Value As Boolean)
            ' The assignment passes straight through to mnuPopupLeadingIndicator.Visible, and no
            ' other state is kept by this property.
            mnuPopupLeadingIndicator.Visible = Value
        End Set
    End Property
#End Region
End Class
