' Builds a drop-down picker over a TreeView: a read-only text box and an arrow button sit side by
' side, and the button opens a ToolStripDropDown that hosts the tree below the control. Callers
' fill the tree through Nodes and ImageList, which pass straight through to the hosted tree. A
' mouse click on a node without children stores it through SelectedNode, closes the drop-down and
' then raises AfterSelect. Setting SelectedNode from code updates the text and the tree's
' selection but raises no event.
Namespace Controls

    ''' <summary>
    ''' A combo box whose list is a tree: the text shows the selected node, the drop-down shows the
    ''' nodes (with the images of ImageList); choosing a leaf selects it and raises AfterSelect.
    ''' </summary>
    Public Class ComboBoxTree
        Inherits UserControl

        Public Event AfterSelect As TreeViewEventHandler

        Private ReadOnly moText As New TextBox With {.ReadOnly = True, .Dock = DockStyle.Fill, .BackColor = SystemColors.Window}
        Private WithEvents moButton As New Button With {.Dock = DockStyle.Right, .Width = 18, .Text = "v"}
        ''' <summary>
        ''' HideSelection off keeps the chosen node highlighted while the tree lacks focus, so
        ''' reopening the list shows the current choice.
        ''' </summary>
        Private WithEvents moTree As New TreeView With {.BorderStyle = BorderStyle.None, .HideSelection = False}
        Private ReadOnly moDropDown As New ToolStripDropDown With {.AutoSize = False, .Padding = Padding.Empty}
        Private moSelectedNode As TreeNode

        Public Sub New()
            ' The Fill text box is added before the Right-docked button because WinForms docks
            ' from the back of the z-order: the button takes its 18 pixels first and the text box
            ' fills the rest.
            Controls.Add(moText)
            Controls.Add(moButton)
            ' moButton_Click reads Items(0) as this host, so the tree's host must stay the first
            ' item; the empty margins and padding let it cover the whole drop-down.
            moDropDown.Items.Add(New ToolStripControlHost(moTree) With {.Margin = Padding.Empty, .Padding = Padding.Empty, .AutoSize = False})
        End Sub

        Public ReadOnly Property Nodes() As TreeNodeCollection
            Get
                Return moTree.Nodes
            End Get
        End Property

        Public Property ImageList() As ImageList
            Get
                Return moTree.ImageList
            End Get
            Set(ByVal Value As ImageList)
                moTree.ImageList = Value
            End Set
        End Property

        ''' <summary>
        ''' The node chosen; setting it shows its text (Nothing clears it).
        ''' </summary>
        Public Property SelectedNode() As TreeNode
            Get
                Return moSelectedNode
            End Get
            Set(ByVal Value As TreeNode)
                moSelectedNode = Value
                moText.Text = If(Value Is Nothing, String.Empty, Value.Text)
                ' Nothing leaves the tree's own selection as it was; only the text is cleared.
                If Value IsNot Nothing Then moTree.SelectedNode = Value
            End Set
        End Property

        Private Sub moButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles moButton.Click
            Dim oHost As ToolStripControlHost = CType(moDropDown.Items(0), ToolStripControlHost)
            ' The drop-down has AutoSize off, so the host and the drop-down both get this
            ' control's width and a fixed height of 200 pixels.
            oHost.Size = New Size(Width, 200)
            moDropDown.Size = oHost.Size
            moTree.ExpandAll()
            ' (0, Height) is in this control's coordinates, so the list opens directly under it.
            moDropDown.Show(Me, New Point(0, Height))
        End Sub

        Private Sub moTree_NodeMouseClick(ByVal sender As Object, ByVal e As TreeNodeMouseClickEventArgs) Handles moTree.NodeMouseClick
            ' A node with children is ignored, so clicking it leaves the drop-down open and the
            ' selection unchanged.
            If e.Node.Nodes.Count > 0 Then Exit Sub
            SelectedNode = e.Node
            moDropDown.Close()
            RaiseEvent AfterSelect(Me, New TreeViewEventArgs(e.Node, TreeViewAction.ByMouse))
        End Sub

    End Class

End Namespace
