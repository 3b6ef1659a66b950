Option Explicit On

''' <summary>
''' The systems of a strategy's classic voting block: those it runs (their name, the system the
''' plug-in loader registered, on or off) on the block's time frames, and the systems the loader
''' found (modSDK.gcolAllSystems: the plug-in systems and the script systems) to add. The table
''' edited is the block's copy; the block takes it back on OK.
''' </summary>
Friend Class frmBlockSystems
    Inherits VTBase80.frmBase

    Friend grdSystems As New DataGridView
    Friend lblTimeframes As New Label
    Friend cboSystem As New ComboBox
    Friend WithEvents cmdAdd As New Button
    Friend WithEvents cmdRemove As New Button
    Friend cmdOK As New Button
    Friend cmdCancel As New Button

    Private mdtSystems As DataTable

    Public Sub New()
        MyBase.New()
        FormBorderStyle = FormBorderStyle.Sizable
        MinimizeBox = False
        ShowInTaskbar = False
        StartPosition = FormStartPosition.CenterParent
        ClientSize = New Size(460, 320)

        grdSystems.SetBounds(8, 8, 444, 218)
        grdSystems.Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right
        grdSystems.AllowUserToAddRows = False
        grdSystems.AllowUserToDeleteRows = False
        grdSystems.SelectionMode = DataGridViewSelectionMode.FullRowSelect
        lblTimeframes.SetBounds(8, 232, 444, 20)
        lblTimeframes.Anchor = AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right
        cboSystem.SetBounds(8, 258, 282, 21)
        cboSystem.Anchor = AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right
        cboSystem.DropDownStyle = ComboBoxStyle.DropDownList
        cmdAdd.SetBounds(296, 257, 75, 25)
        cmdAdd.Anchor = AnchorStyles.Bottom Or AnchorStyles.Right
        cmdRemove.SetBounds(377, 257, 75, 25)
        cmdRemove.Anchor = AnchorStyles.Bottom Or AnchorStyles.Right
        cmdOK.SetBounds(296, 289, 75, 25)
        cmdOK.Anchor = AnchorStyles.Bottom Or AnchorStyles.Right
        cmdOK.DialogResult = DialogResult.OK
        cmdCancel.SetBounds(377, 289, 75, 25)
        cmdCancel.Anchor = AnchorStyles.Bottom Or AnchorStyles.Right
        cmdCancel.DialogResult = DialogResult.Cancel
        AcceptButton = cmdOK
        CancelButton = cmdCancel
        Controls.AddRange(New Control() {grdSystems, lblTimeframes, cboSystem, cmdAdd, cmdRemove, cmdOK, cmdCancel})
        TranslateForm()
    End Sub

    Protected Overrides Sub TranslateForm()
        Text = TL("Systems")
        cmdAdd.Text = TL("&Add")
        cmdRemove.Text = TL("&Remove")
        cmdOK.Text = TL("OK")
        cmdCancel.Text = TL("Cancel")
    End Sub

    ''' <summary>
    ''' The block's systems (dtSystems, its copy) on its time frames (all when it was given none),
    ''' and the systems the loader found; a read-only block can't be changed.
    ''' </summary>
    Friend Sub Initialize(ByVal dtSystems As DataTable, ByVal colTimeframes As SortedList, ByVal bReadOnly As Boolean)
        Dim asTimeframes As New List(Of String)
        mdtSystems = dtSystems
        grdSystems.DataSource = dtSystems
        grdSystems.ReadOnly = bReadOnly
        For Each sSystem As String In gcolAllSystems.Keys
            cboSystem.Items.Add(sSystem)
        Next
        If cboSystem.Items.Count > 0 Then cboSystem.SelectedIndex = 0
        If colTimeframes IsNot Nothing Then
            For Each oPeriod As VTUtility80.CPeriod In colTimeframes.Keys
                asTimeframes.Add(oPeriod.DescriptionNiceCaseTL)
            Next
        End If
        lblTimeframes.Text = TL("Time frames: %1", If(asTimeframes.Count = 0, TL("all"), String.Join(", ", asTimeframes)))
        cmdAdd.Enabled = Not bReadOnly
        cmdRemove.Enabled = Not bReadOnly
    End Sub

    ''' <summary>The system chosen is added, on, under its own name.</summary>
    Private Sub cmdAdd_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdAdd.Click
        If cboSystem.SelectedItem Is Nothing Then Exit Sub
        mdtSystems.Rows.Add(cboSystem.SelectedItem, cboSystem.SelectedItem, True)
    End Sub

    Private Sub cmdRemove_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdRemove.Click
        For Each oRow As DataGridViewRow In grdSystems.SelectedRows
            CType(oRow.DataBoundItem, DataRowView).Row.Delete()
        Next
    End Sub

End Class
