''' <summary>
''' One item of a menu tree (caption, key, checked, enabled, visible) and its sub-items; "-" as a
''' caption is a separator.
''' </summary>
Public Class CMenuItem

    Private msCaption As String = String.Empty
    Private msKey As String = String.Empty
    Private mbChecked As Boolean
    Private ReadOnly mcolItems As New List(Of CMenuItem)

    Public Property Enabled() As Boolean = True
    Public Property Visible() As Boolean = True

    Public Sub Initialize(ByVal sCaption As String, ByVal sKey As String, ByVal bChecked As Boolean)
        msCaption = sCaption
        msKey = sKey
        mbChecked = bChecked
    End Sub

    Public ReadOnly Property Caption() As String
        Get
            Return msCaption
        End Get
    End Property

    Public ReadOnly Property Key() As String
        Get
            Return msKey
        End Get
    End Property

    Public ReadOnly Property Checked() As Boolean
        Get
            Return mbChecked
        End Get
    End Property

    Public ReadOnly Property Items() As IList(Of CMenuItem)
        Get
            Return mcolItems
        End Get
    End Property

    Public Function AddItem(ByVal sCaption As String, ByVal sKey As String, ByVal bChecked As Boolean) As CMenuItem
        Dim oItem As New CMenuItem
        oItem.Initialize(sCaption, sKey, bChecked)
        mcolItems.Add(oItem)
        Return oItem
    End Function

    Public Function AddItem(ByVal oItem As CMenuItem) As CMenuItem
        mcolItems.Add(oItem)
        Return oItem
    End Function

    ''' <summary>
    ''' The item of a key among the sub-items (at any depth); Nothing when there is none.
    ''' </summary>
    Public Function Item(ByVal sKey As String) As CMenuItem
        For Each oItem As CMenuItem In mcolItems
            If String.Equals(oItem.Key, sKey, StringComparison.OrdinalIgnoreCase) Then Return oItem
            Dim oFound As CMenuItem = oItem.Item(sKey)
            If oFound IsNot Nothing Then Return oFound
        Next
        Return Nothing
    End Function

End Class

''' <summary>
''' A context menu built from a menu tree; a click on an item raises ItemClick with its key.
''' </summary>
Public Class CContextMenu
    Implements IDisposable

    Public Event ItemClick(ByVal sKey As String)

    Private moMenu As ContextMenuStrip
    Private ReadOnly mcolItems As New Dictionary(Of String, ToolStripMenuItem)(StringComparer.OrdinalIgnoreCase)

    ''' <summary>
    ''' Builds the menu from the sub-items of oRoot.
    ''' </summary>
    Public Sub Initialize(ByVal oRoot As CMenuItem)
        moMenu = New ContextMenuStrip
        AddItems(moMenu.Items, oRoot)
    End Sub

    Private Sub AddItems(ByVal colTarget As ToolStripItemCollection, ByVal oParent As CMenuItem)
        For Each oItem As CMenuItem In oParent.Items
            If oItem.Caption = "-" Then
                colTarget.Add(New ToolStripSeparator With {.Visible = oItem.Visible})
                Continue For
            End If
            Dim oMenuItem As New ToolStripMenuItem(oItem.Caption) With {.Name = oItem.Key, .Checked = oItem.Checked, .Enabled = oItem.Enabled, .Visible = oItem.Visible}
            If oItem.Key.Length > 0 Then mcolItems(oItem.Key) = oMenuItem
            If oItem.Items.Count > 0 Then
                AddItems(oMenuItem.DropDownItems, oItem)
            Else
                Dim sKey As String = oItem.Key
                AddHandler oMenuItem.Click, Sub() RaiseEvent ItemClick(sKey)
            End If
            colTarget.Add(oMenuItem)
        Next
    End Sub

    ''' <summary>
    ''' The menu item of a key.
    ''' </summary>
    Public ReadOnly Property Menu(ByVal sKey As String) As ToolStripMenuItem
        Get
            Return mcolItems(sKey)
        End Get
    End Property

    Public ReadOnly Property Strip() As ContextMenuStrip
        Get
            Return moMenu
        End Get
    End Property

    Public Sub Show(ByVal oControl As Control, ByVal oPosition As Point)
        moMenu.Show(oControl, oPosition)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If moMenu IsNot Nothing Then moMenu.Dispose()
        moMenu = Nothing
        mcolItems.Clear()
    End Sub

End Class
