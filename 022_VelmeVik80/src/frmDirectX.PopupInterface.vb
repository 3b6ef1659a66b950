' Exposes the form's context menus through the popup interface so code outside the form can set
' their state and open them. Almost every interface property maps straight onto the Visible,
' Enabled or Checked value of one named menu or menu item. The trade-basket pair is the exception:
' it also drives the close-basket item and a separator. Callers set these properties first and
' then call one of the Popup...Menu methods, which opens that menu at the cursor; the file-list
' and alerts menus set some item states themselves just before opening. The file also overrides
' caption translation and has a clipboard check that tells whether pasted text looks like a list
' of short symbols.
Option Strict Off
Option Explicit On

Imports System.Collections.Generic
Imports VTBase80
Imports VTCore80
Imports VTProcess80
Imports VTUtility80

Partial Public Class frmDirectX
    Inherits VTBase80.frmBase
    Implements VTBase80.IVTMDIMainUIPopup

#Region "IVTMDIMainUIPopup"
    ''' <summary>
    ''' Reads and writes the Visible value of the playback menu itself, which PopupPlaybackMenu
    ''' later opens.
    ''' </summary>
    Private Property mnuPopupPlaybackVisible As Boolean Implements IVTMDIMainUIPopup.mnuPopupPlaybackVisible
        Get
            Return mnuPopupPlayback.Visible
        End Get
        Set(ByVal Value As Boolean)
            mnuPopupPlayback.Visible = Value
        End Set
    End Property

    Private Property mnuPopupTransformMultiplierVisible As Boolean Implements IVTMDIMainUIPopup.mnuPopupTransformMultiplierVisible
        Get
            Return mnuPopupTransformMultiplier.Visible
        End Get
        Set(ByVal Value As Boolean)
            mnuPopupTransformMultiplier.Visible = Value
        End Set
    End Property

    Private Property mnuPopupPositionsVisible As Boolean Implements IVTMDIMainUIPopup.mnuPopupPositionsVisible
        Get
            Return mnuPopupPositions.Visible
        End Get
        Set(ByVal Value As Boolean)
            mnuPopupPositions.Visible = Value
        End Set
    End Property

    ''' <summary>
    ''' Only the Checked mark of the lab-mode item is held here; its visibility is a separate
    ''' interface property, so callers set both to show it ticked.
    ''' </summary>
    Private Property mnuPopupPlaybackLabmodeChecked As Boolean Implements IVTMDIMainUIPopup.mnuPopupPlaybackLabmodeChecked
        Get
            Return mnuPopupPlaybackLabmode.Checked
        End Get
        Set(ByVal Value As Boolean)
            mnuPopupPlaybackLabmode.Checked = Value
        End Set
    End Property

    Private Property mnuPopupPlaybackSeparator2Visible As Boolean Implements IVTMDIMainUIPopup.mnuPopupPlaybackSeparator2Visible
        Get
            Return mnuPopupPlaybackSeparator2.Visible
        End Get
        Set(ByVal Value As Boolean)
            mnuPopupPlaybackSeparator2.Visible = Value
        End Set
    End Property

    Private Property mnuPopupPlaybackLabmodeVisible As Boolean Implements IVTMDIMainUIPopup.mnuPopupPlaybackLabmodeVisible
        Get
            Return mnuPopupPlaybackLabmode.Visible
        End Get
        Set(ByVal Value As Boolean)
            mnuPopupPlaybackLabmode.Visible = Value
        End Set
    End Property

    Private Property mnuPopupAddToWatchListEnabled As Boolean Implements IVTMDIMainUIPopup.mnuPopupAddToWatchListEnabled
        Get
            Return mnuPopupAddToWatchList.Enabled
        End Get
        Set(ByVal Value As Boolean)
            mnuPopupAddToWatchList.Enabled = Value
        End Set
    End Property

    Private Property mnuPopupRenameGroupEnabled As Boolean Implements IVTMDIMainUIPopup.mnuPopupRenameGroupEnabled
        Get
            Return mnuPopupRenameGroup.Enabled
        End Get
        Set(ByVal Value As Boolean)
            mnuPopupRenameGroup.Enabled = Value
        End Set
    End Property

    ''' <summary>
    ''' The When filter runs before the stack unwinds and decides whether the catch takes the
    ''' exception. If it does, the error is logged with the stack trace and the text in sNativeInfo,
    ''' and the getter falls off its end, so it returns Boolean's default, False. If the filter
    ''' declines, the exception reaches the caller.
    ''' </summary>
    Public Property IVTMDIMainUIPopup_mnuPopupViewOptionChainEnabled As Boolean Implements IVTMDIMainUIPopup.mnuPopupViewOptionChainEnabled
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Return mnuPopupViewOptionChain.Enabled
            Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal Value As Boolean)
            mnuPopupViewOptionChain.Enabled = Value
        End Set
    End Property

    ''' <summary>
    ''' The setter writes one flag to both the trade-basket and close-basket items. The getter reads
    ''' only the trade-basket item, so it shows the close-basket state only while nothing else
    ''' changes that item.
    ''' </summary>
    Public Property mnuPopupTradeBasketEnabled As Boolean Implements IVTMDIMainUIPopup.mnuPopupTradeBasketEnabled
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Return mnuPopupTradeBasket.Enabled
            Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal bValue As Boolean)
            mnuPopupTradeBasket.Enabled = bValue
            mnuPopupCloseBasket.Enabled = bValue
        End Set
    End Property

    ''' <summary>
    ''' Showing or hiding ties the trade basket, the close basket and the separator together, so the
    ''' separator appears only alongside the two items. The getter reports only the trade-basket
    ''' item.
    ''' </summary>
    Public Property mnuPopupTradeBasketVisible As Boolean Implements IVTMDIMainUIPopup.mnuPopupTradeBasketVisible
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Return mnuPopupTradeBasket.Visible
            Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal bValue As Boolean)
            mnuPopupTradeBasket.Visible = bValue
            mnuPopupCloseBasket.Visible = bValue
            mnuPopupSeparator6.Visible = bValue
        End Set
    End Property

    ''' <summary>
    ''' Enabled and Checked of the leading-indicator enable item are separate interface properties,
    ''' so one cannot stand in for the other.
    ''' </summary>
    Private Property mnuPopupLeadingIndicatorEnableEnabled As Boolean Implements IVTMDIMainUIPopup.mnuPopupLeadingIndicatorEnableEnabled
        Get
            Return mnuPopupLeadingIndicatorEnable.Enabled
        End Get
        Set(ByVal Value As Boolean)
            mnuPopupLeadingIndicatorEnable.Enabled = Value
        End Set
    End Property

    Private Property mnuPopupLeadingIndicatorSilenceEnabled As Boolean Implements IVTMDIMainUIPopup.mnuPopupLeadingIndicatorSilenceEnabled
        Get
            Return mnuPopupLeadingIndicatorSilence.Enabled
        End Get
        Set(ByVal Value As Boolean)
            mnuPopupLeadingIndicatorSilence.Enabled = Value
        End Set
    End Property

    Private Property mnuPopupLeadingIndicatorPropertiesEnabled As Boolean Implements IVTMDIMainUIPopup.mnuPopupLeadingIndicatorPropertiesEnabled
        Get
            Return mnuPopupLeadingIndicatorProperties.Enabled
        End Get
        Set(ByVal Value As Boolean)
            mnuPopupLeadingIndicatorProperties.Enabled = Value
        End Set
    End Property

    Private Property mnuPopupLeadingIndicatorRemoveClockEnabled As Boolean Implements IVTMDIMainUIPopup.mnuPopupLeadingIndicatorRemoveClockEnabled
        Get
            Return mnuPopupLeadingIndicatorRemoveClock.Enabled
        End Get
        Set(ByVal Value As Boolean)
            mnuPopupLeadingIndicatorRemoveClock.Enabled = Value
        End Set
    End Property

    Private Property mnuPopupLeadingIndicatorEnableChecked As Boolean Implements IVTMDIMainUIPopup.mnuPopupLeadingIndicatorEnableChecked
        Get
            Return mnuPopupLeadingIndicatorEnable.Checked
        End Get
        Set(ByVal Value As Boolean)
            mnuPopupLeadingIndicatorEnable.Checked = Value
        End Set
    End Property

    ''' <summary>
    ''' Uses the same filtered catch as the option-chain getter: a handled native exception is
    ''' logged and the getter returns False.
    ''' </summary>
    Public Property mnuPopupLeadingIndicatorEnableAllChecked As Boolean Implements IVTMDIMainUIPopup.mnuPopupLeadingIndicatorEnableAllChecked
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Return mnuPopupLeadingIndicatorEnableAll.Checked
            Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal Value As Boolean)
            mnuPopupLeadingIndicatorEnableAll.Checked = Value
        End Set
    End Property

    ''' <summary>
    ''' The enable and disable geometry-server items each have their own Visible property, so
    ''' callers decide which one is offered. Nothing here keeps them mutually exclusive.
    ''' </summary>
    Private Property mnuPopupLeadingIndicatorEnableGeometryServerVisible As Boolean Implements IVTMDIMainUIPopup.mnuPopupLeadingIndicatorEnableGeometryServerVisible
        Get
            Return mnuPopupLeadingIndicatorEnableGeometryServer.Visible
        End Get
        Set(ByVal Value As Boolean)
            mnuPopupLeadingIndicatorEnableGeometryServer.Visible = Value
        End Set
    End Property

    Private Property mnuPopupLeadingIndicatorDisableGeometryServerVisible As Boolean Implements IVTMDIMainUIPopup.mnuPopupLeadingIndicatorDisableGeometryServerVisible
        Get
            Return mnuPopupLeadingIndicatorDisableGeometryServer.Visible
        End Get
        Set(ByVal Value As Boolean)
            mnuPopupLeadingIndicatorDisableGeometryServer.Visible = Value
        End Set
    End Property

    ''' <summary>
    ''' The three chart-book properties only switch individual items; the menu is opened separately
    ''' through PopupChartBookMenu.
    ''' </summary>
    Private Property mnuPopupChartBookRenameEnabled As Boolean Implements IVTMDIMainUIPopup.mnuPopupChartBookRenameEnabled
        Get
            Return mnuPopupChartBookRename.Enabled
        End Get
        Set(ByVal Value As Boolean)
            mnuPopupChartBookRename.Enabled = Value
        End Set
    End Property

    Private Property mnuPopupChartBookDeleteEnabled As Boolean Implements IVTMDIMainUIPopup.mnuPopupChartBookDeleteEnabled
        Get
            Return mnuPopupChartBookDelete.Enabled
        End Get
        Set(ByVal Value As Boolean)
            mnuPopupChartBookDelete.Enabled = Value
        End Set
    End Property

    Private Property mnuPopupChartBookCopyLayoutEnabled As Boolean Implements IVTMDIMainUIPopup.mnuPopupChartBookCopyLayoutEnabled
        Get
            Return mnuPopupChartBookCopyLayout.Enabled
        End Get
        Set(ByVal Value As Boolean)
            mnuPopupChartBookCopyLayout.Enabled = Value
        End Set
    End Property

    ''' <summary>
    ''' Control.MousePosition is in screen coordinates, and Show takes screen coordinates, so the
    ''' menu opens at the cursor whichever control raised the request.
    ''' </summary>
    Private Sub PopupTransformMultiplierMenu() Implements IVTMDIMainUIPopup.PopupTransformMultiplierMenu
        mnuPopupTransformMultiplier.Show(System.Windows.Forms.Control.MousePosition)
    End Sub

    Private Sub PopupPositionsMenu() Implements IVTMDIMainUIPopup.PopupPositionsMenu
        mnuPopupPositions.Show(System.Windows.Forms.Control.MousePosition)
    End Sub

    Private Sub PopupPlaybackMenu() Implements IVTMDIMainUIPopup.PopupPlaybackMenu
        mnuPopupPlayback.Show(System.Windows.Forms.Control.MousePosition)
    End Sub

    ''' <summary>
    ''' Before opening, the four symbol-list editing items are enabled only when a world object
    ''' exists and reports its symbols list as editable. AndAlso skips the IsSymbolsListEditable
    ''' call when goWorld is Nothing, and in that case all four are disabled.
    ''' </summary>
    Private Sub PopupFLMenu() Implements IVTMDIMainUIPopup.PopupFLMenu
        Dim bEnableAddTools As Boolean

        bEnableAddTools = (goWorld IsNot Nothing AndAlso goWorld.IsSymbolsListEditable())

        Me.mnuPopupAddSymbol.Enabled = bEnableAddTools
        Me.mnuPopupAddGroup.Enabled = bEnableAddTools
        ' This overwrites whatever was set through mnuPopupRenameGroupEnabled, so the rename
        ' item's state when this menu opens comes from the symbols-list check, not from that
        ' property.
        Me.mnuPopupRenameGroup.Enabled = bEnableAddTools
        Me.mnuRemoveGroupOrSymbol.Enabled = bEnableAddTools

        mnuPopupFL.Show(System.Windows.Forms.Control.MousePosition)
    End Sub

    Private Sub PopupColumnsMenu() Implements IVTMDIMainUIPopup.PopupColumnsMenu
        mnuPopupColumns.Show(System.Windows.Forms.Control.MousePosition)
    End Sub

    Private Sub PopupChartBookMenu() Implements IVTMDIMainUIPopup.PopupChartBookMenu
        mnuPopupChartBook.Show(System.Windows.Forms.Control.MousePosition)
    End Sub
    Private Sub PopupLeadingIndicatorMenu() Implements IVTMDIMainUIPopup.PopupLeadingIndicatorMenu
        mnuPopupLeadingIndicator.Show(System.Windows.Forms.Control.MousePosition)
    End Sub

    ''' <summary>
    ''' The alerts menu takes its item states as arguments rather than through properties. Delete
    ''' gets only an Enabled flag; the four delete-all variants each get a Visible and an Enabled
    ''' flag. All are applied before Show, so the menu opens already in its final state.
    ''' </summary>
    Private Sub PopupAlertsMenu(ByVal bDeleteEnabled As Boolean, ByVal bDeleteAllVisible As Boolean, ByVal bDeleteAllEnabled As Boolean, _
                        ByVal bDeleteAllAcknowledgedVisible As Boolean, ByVal bDeleteAllAcknowledgedEnabled As Boolean, _
                        ByVal bDeleteAllUnAcknowledgedVisible As Boolean, ByVal bDeleteAllUnAcknowledgedEnabled As Boolean, _
                        ByVal bDeleteAllWatchlistItemsVisible As Boolean, ByVal bDeleteAllWatchlistItemsEnabled As Boolean) Implements IVTMDIMainUIPopup.PopupAlertsMenu

        mnuPopupAlertsDelete.Enabled = bDeleteEnabled
        mnuPopupAlertsDeleteAll.Visible = bDeleteAllVisible
        mnuPopupAlertsDeleteAll.Enabled = bDeleteAllEnabled

        mnuPopupAlertsDeleteAllAcknowledged.Visible = bDeleteAllAcknowledgedVisible
        mnuPopupAlertsDeleteAllAcknowledged.Enabled = bDeleteAllAcknowledgedEnabled

        mnuPopupAlertsDeleteAllUnacknowledged.Visible = bDeleteAllUnAcknowledgedVisible
        mnuPopupAlertsDeleteAllUnacknowledged.Enabled = bDeleteAllUnAcknowledgedEnabled

        mnuPopupAlertsDeleteAllWatchlistItems.Visible = bDeleteAllWatchlistItemsVisible
        mnuPopupAlertsDeleteAllWatchlistItems.Enabled = bDeleteAllWatchlistItemsEnabled

        mnuPopupAlerts.Show(System.Windows.Forms.Control.MousePosition)
    End Sub

    ''' <summary>
    ''' Enabled of the enable-all item is kept apart from its Checked value, which has its own
    ''' guarded property.
    ''' </summary>
    Private Property mnuPopupLeadingIndicatorEnableAllEnabled As Boolean Implements IVTMDIMainUIPopup.mnuPopupLeadingIndicatorEnableAllEnabled
        Get
            Return mnuPopupLeadingIndicatorEnableAll.Enabled
        End Get
        Set(ByVal Value As Boolean)
            mnuPopupLeadingIndicatorEnableAll.Enabled = Value
        End Set
    End Property

    Private Property mnuPopupLeadingIndicatorSilenceAllEnabled As Boolean Implements IVTMDIMainUIPopup.mnuPopupLeadingIndicatorSilenceAllEnabled
        Get
            Return mnuPopupLeadingIndicatorSilenceAll.Enabled
        End Get
        Set(ByVal Value As Boolean)
            mnuPopupLeadingIndicatorSilenceAll.Enabled = Value
        End Set
    End Property
#End Region

    ''' <summary>
    ''' Only the option-chain item's caption goes through the localizer here; this override leaves
    ''' every other menu text as it is.
    ''' </summary>
    Protected Overrides Sub TranslateForm()
        Me.mnuPopupViewOptionChain.Text = VCheck.modLocalize.TL("View Option Chain")

    End Sub

    ''' <summary>
    ''' Returns True when the clipboard holds text in which every line is blank, starts with
    ''' MarketScans, or is a short token of at most 12 characters with no space or tab.
    ''' </summary>
    Private Function IsSymbolsClipboardContent() As Boolean
        Const MAXMARKETSCANLINELEN As Integer = 12
        Dim i As Integer
        Dim aCPLines() As String
        Dim sCPText As String

        ' Trim removes outer whitespace, including line breaks at the ends. Clipboard.GetText
        ' gives an empty string when the clipboard holds no text, so both that case and
        ' whitespace-only text return False here.
        sCPText = System.Windows.Forms.Clipboard.GetText().Trim()
        If sCPText = "" Then Return False

        ' Splitting on the CR and LF characters separately leaves an empty entry between each CR
        ' and LF. Empty entries have length 0 and contain no space, so they pass. Example: "MSFT"
        ' CRLF "IBM" splits into "MSFT", "" and "IBM", which returns True.
        aCPLines = sCPText.Split(vbCrLf.ToCharArray())
        For i = 0 To aCPLines.Length - 1
            ' A line starting with MarketScans is accepted whatever its length or spacing, because
            ' the later length and space checks are in ElseIf branches that it skips.
            If aCPLines(i).StartsWith("MarketScans") Then
                ' OK
            ElseIf aCPLines(i).Length > MAXMARKETSCANLINELEN Then
                Return False
            ElseIf aCPLines(i).Contains(" ") OrElse aCPLines(i).Contains(vbTab) Then
                Return False
            End If
        Next

        ' Reached only when no line was rejected. Text made only of MarketScans lines and short
        ' single tokens therefore counts as symbol content.
        Return True
    End Function

End Class
