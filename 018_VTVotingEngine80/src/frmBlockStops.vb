' Edits a stops block's settings in a four-page dialog: entry, stops, exit and re-entry. The
' constructor builds every control in code with the AddCombo and AddGrid helpers. Initialize must
' then be called to select each combo from the block's enum values and bind the grids to the
' passed tables, so grid edits go straight into those tables. After the dialog closes, the caller
' reads the combo choices back through GetValues, which returns each enum as the selected item
' index. BlockReadOnly locks the grids and combos and disables OK. The Add to Strategy Finder
' button appears only when Initialize received a delegate, which its click invokes.
Option Strict On
Option Explicit On

Imports VTBase80

''' <summary>
''' The settings of a stops block: how trades are entered (side, execution, what entry
''' optimization aims at, the entry parameters), the stops (which are on and optimized, and each
''' one's parameters), the exit execution, and re-entry after a stop. The tables edited are the
''' block's copies; the block takes them back on OK.
''' </summary>
Friend Class frmBlockStops
    Inherits VTBase80.frmBase

    Friend tabSettings As New TabControl
    Friend tabEntry As New TabPage
    Friend tabStops As New TabPage
    Friend tabExit As New TabPage
    Friend tabReEntry As New TabPage
    Friend cboEnterTrades As New ComboBox
    Friend cboEntryExecution As New ComboBox
    Friend cboEntryOptimizeBy As New ComboBox
    Friend grdEntryParameters As New DataGridView
    Friend grdStops As New DataGridView
    Friend grdParameters As New DataGridView
    Friend cboExitExecution As New ComboBox
    Friend cboExitOptimizeBy As New ComboBox
    Friend cboReEntryExecution As New ComboBox
    Friend cboReEntryOptimizeBy As New ComboBox
    Friend grdReEntryParameters As New DataGridView
    Friend WithEvents cmdAddParameters As New Button
    Friend cmdOK As New Button
    Friend cmdCancel As New Button

    ''' <summary>
    ''' Kept for the BlockReadOnly getter; the setter applies the value to the controls at once.
    ''' </summary>
    Private mbBlockReadOnly As Boolean
    Private mdelAddParam As CStrategyBlockBase.DelegateAddStrategyFinderParameter
    Private msPath As String = ""
    Private msUniqueID As String = ""

    Public Sub New()
        MyBase.New()
        FormBorderStyle = FormBorderStyle.Sizable
        MinimizeBox = False
        ShowInTaskbar = False
        StartPosition = FormStartPosition.CenterParent
        ClientSize = New Size(560, 420)

        tabSettings.SetBounds(8, 8, 544, 368)
        tabSettings.Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right
        tabSettings.TabPages.AddRange(New TabPage() {tabEntry, tabStops, tabExit, tabReEntry})

        ' Combo items are the enum member names in declaration order, and SetIndex and GetIndex
        ' treat an item's index and the enum's value as the same number.
        AddCombo(tabEntry, cboEnterTrades, 0, [Enum].GetNames(GetType(CBlockStops.enumEnterTrades)))
        AddCombo(tabEntry, cboEntryExecution, 1, [Enum].GetNames(GetType(CBlockStops.enumEntryExecution)))
        AddCombo(tabEntry, cboEntryOptimizeBy, 2, OptimizeByNames)
        ' Three combo rows end at 8 + 2 * 28 + 21 = 85, so the entry grid starts at 90. The
        ' re-entry page has two rows ending at 57, and its grid starts at 62.
        AddGrid(tabEntry, grdEntryParameters, 90)

        ' The stops grid is fixed at 150 high and only stretches sideways. The parameter grid
        ' below it, at 166, takes the rest of the page and grows with it.
        grdStops.SetBounds(8, 8, 520, 150)
        grdStops.Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right
        tabStops.Controls.Add(grdStops)
        AddGrid(tabStops, grdParameters, 166)

        AddCombo(tabExit, cboExitExecution, 0, [Enum].GetNames(GetType(CBlockStops.enumExitExecution)))
        AddCombo(tabExit, cboExitOptimizeBy, 1, OptimizeByNames)

        AddCombo(tabReEntry, cboReEntryExecution, 0, [Enum].GetNames(GetType(CBlockStops.enumReEntryExecution)))
        AddCombo(tabReEntry, cboReEntryOptimizeBy, 1, OptimizeByNames)
        AddGrid(tabReEntry, grdReEntryParameters, 62)

        cmdAddParameters.SetBounds(8, 386, 200, 25)
        cmdAddParameters.Anchor = AnchorStyles.Bottom Or AnchorStyles.Left
        ' Hidden until Initialize receives a delegate for it.
        cmdAddParameters.Visible = False
        cmdOK.SetBounds(396, 386, 75, 25)
        cmdOK.Anchor = AnchorStyles.Bottom Or AnchorStyles.Right
        cmdOK.DialogResult = DialogResult.OK
        cmdCancel.SetBounds(477, 386, 75, 25)
        cmdCancel.Anchor = AnchorStyles.Bottom Or AnchorStyles.Right
        cmdCancel.DialogResult = DialogResult.Cancel
        AcceptButton = cmdOK
        CancelButton = cmdCancel
        Controls.AddRange(New Control() {tabSettings, cmdAddParameters, cmdOK, cmdCancel})
    End Sub

    ''' <summary>The aims optimization can have, in enuCalculationType order.</summary>
    Private Shared ReadOnly Property OptimizeByNames() As String()
        Get
            ' Item positions are used directly as enuCalculationType values, so every entry, the
            ' blank one included, must keep its place. Removing one would shift every later aim
            ' onto the wrong value.
            Return New String() {"Hit Rate", "", "APR", "Net Profit", "Average per Trade", "Detrended Market Timing"}
        End Get
    End Property

    Private Shared Sub AddCombo(ByVal oPage As TabPage, ByVal cbo As ComboBox, ByVal nRow As Integer, ByVal asItems() As String)
        Dim lbl As New Label
        ' Rows are 28 pixels apart, and each label sits 4 pixels below its combo's top so it lines
        ' up with the combo's text.
        lbl.SetBounds(8, 12 + nRow * 28, 140, 20)
        lbl.Name = "lbl" & cbo.Name
        cbo.SetBounds(150, 8 + nRow * 28, 220, 21)
        ' DropDownList allows only listed items, so SelectedIndex is the only thing the form reads
        ' back.
        cbo.DropDownStyle = ComboBoxStyle.DropDownList
        cbo.Items.AddRange(asItems)
        oPage.Controls.Add(lbl)
        oPage.Controls.Add(cbo)
        ' The label is kept in the combo's Tag so TranslateForm can reach it without a separate
        ' field.
        cbo.Tag = lbl
    End Sub

    Private Shared Sub AddGrid(ByVal oPage As TabPage, ByVal grd As DataGridView, ByVal nTop As Integer)
        ' The height is 330 minus the top, so every grid ends at 330 on its page whatever row it
        ' starts on. For example, a grid starting at 90 is 240 high.
        grd.SetBounds(8, nTop, 520, 330 - nTop)
        grd.Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right
        ' Rows can't be added or removed here; only values already in the block's tables are
        ' edited.
        grd.AllowUserToAddRows = False
        grd.AllowUserToDeleteRows = False
        oPage.Controls.Add(grd)
    End Sub

    Protected Overrides Sub TranslateForm()
        tabEntry.Text = TL("Entry")
        tabStops.Text = TL("Stops")
        tabExit.Text = TL("Exit")
        tabReEntry.Text = TL("Re-entry")
        CType(cboEnterTrades.Tag, Label).Text = TL("Enter trades:")
        CType(cboEntryExecution.Tag, Label).Text = TL("Entry execution:")
        CType(cboEntryOptimizeBy.Tag, Label).Text = TL("Optimize entry by:")
        CType(cboExitExecution.Tag, Label).Text = TL("Exit execution:")
        CType(cboExitOptimizeBy.Tag, Label).Text = TL("Optimize exit by:")
        CType(cboReEntryExecution.Tag, Label).Text = TL("Re-entry:")
        CType(cboReEntryOptimizeBy.Tag, Label).Text = TL("Optimize re-entry by:")
        cmdAddParameters.Text = TL("Add to Strategy Finder")
        cmdOK.Text = TL("OK")
        cmdCancel.Text = TL("Cancel")
        ' The title is filled in only when empty, so a title already set, such as the one
        ' Initialize writes, is kept.
        If String.IsNullOrEmpty(Text) Then Text = TL("Stops")
    End Sub

    ''' <summary>True shows the settings without letting them change.</summary>
    Public Property BlockReadOnly() As Boolean
        Get
            Return mbBlockReadOnly
        End Get
        Set(ByVal value As Boolean)
            mbBlockReadOnly = value
            ' The Add to Strategy Finder button is left as it is.
            For Each grd As DataGridView In New DataGridView() {grdEntryParameters, grdStops, grdParameters, grdReEntryParameters}
                grd.ReadOnly = value
            Next
            For Each cbo As ComboBox In New ComboBox() {cboEnterTrades, cboEntryExecution, cboEntryOptimizeBy, cboExitExecution, cboExitOptimizeBy, cboReEntryExecution, cboReEntryOptimizeBy}
                cbo.Enabled = Not value
            Next
            ' With OK disabled, the read-only dialog can't be closed with the OK result through
            ' its button.
            cmdOK.Enabled = Not value
        End Set
    End Property

    ''' <summary>
    ''' The block's file and id, its entry, exit and re-entry settings, and the copies of its
    ''' tables: the stops, their parameters (related to the stops as "Parameters" in their data
    ''' set), the entry and the re-entry parameters. delAddParam, when given, is what "Add to
    ''' Strategy Finder" calls.
    ''' </summary>
    Public Sub Initialize(ByVal sPath As String, ByVal sUniqueID As String, _
                          ByVal nEnterTrades As CBlockStops.enumEnterTrades, ByVal nEntryExecution As CBlockStops.enumEntryExecution, ByVal nEntryOptimizeBy As enuCalculationType, _
                          ByVal nExitExecution As CBlockStops.enumExitExecution, ByVal nExitOptimizeBy As enuCalculationType, _
                          ByVal nReEntryExecution As CBlockStops.enumReEntryExecution, ByVal nReEntryOptimizeBy As enuCalculationType, _
                          ByVal dtStops As DataTable, ByVal dtParameters As DataTable, ByVal dtEntryParameters As DataTable, ByVal dtReEntryParameters As DataTable, _
                          ByVal delAddParam As CStrategyBlockBase.DelegateAddStrategyFinderParameter)
        msPath = sPath
        msUniqueID = sUniqueID
        Text = TL("Stops") & " - " & sUniqueID
        ' SetIndex leaves a combo unselected when the value has no matching item. GetValues then
        ' hands back whatever value its own caller passed in.
        SetIndex(cboEnterTrades, CInt(nEnterTrades))
        SetIndex(cboEntryExecution, CInt(nEntryExecution))
        SetIndex(cboEntryOptimizeBy, CInt(nEntryOptimizeBy))
        SetIndex(cboExitExecution, CInt(nExitExecution))
        SetIndex(cboExitOptimizeBy, CInt(nExitOptimizeBy))
        SetIndex(cboReEntryExecution, CInt(nReEntryExecution))
        SetIndex(cboReEntryOptimizeBy, CInt(nReEntryOptimizeBy))

        grdEntryParameters.DataSource = dtEntryParameters
        grdStops.DataSource = dtStops
        grdReEntryParameters.DataSource = dtReEntryParameters
        ' The parameters follow the stop chosen when the tables are related, else all are shown.
        If Not dtStops Is Nothing AndAlso Not dtStops.DataSet Is Nothing AndAlso dtStops.DataSet.Relations.Contains("Parameters") Then
            ' grdStops is rebound to this BindingSource because the child source follows oSource's
            ' current row. If grdStops stayed bound to the table itself, selecting a stop would
            ' not move oSource and the parameters shown would not change.
            Dim oSource As New BindingSource(dtStops.DataSet, dtStops.TableName)
            grdStops.DataSource = oSource
            grdParameters.DataSource = New BindingSource(oSource, "Parameters")
        Else
            ' Without the relation, the parameter grid shows the whole table, unfiltered.
            grdParameters.DataSource = dtParameters
        End If

        mdelAddParam = delAddParam
        cmdAddParameters.Visible = Not delAddParam Is Nothing
    End Sub

    Private Shared Sub SetIndex(ByVal cbo As ComboBox, ByVal nIndex As Integer)
        ' A value that is negative or past the item list is ignored and the current selection is
        ' kept, so a fresh combo stays at -1.
        If nIndex >= 0 And nIndex < cbo.Items.Count Then cbo.SelectedIndex = nIndex
    End Sub

    Private Shared Function GetIndex(ByVal cbo As ComboBox, ByVal nDefault As Integer) As Integer
        ' An unselected combo returns the caller's default, which GetValues takes from the
        ' incoming value of the ByRef argument.
        If cbo.SelectedIndex < 0 Then Return nDefault
        Return cbo.SelectedIndex
    End Function

    ''' <summary>The entry, exit and re-entry settings as chosen.</summary>
    Public Sub GetValues(ByRef nEnterTrades As CBlockStops.enumEnterTrades, ByRef nEntryExecution As CBlockStops.enumEntryExecution, ByRef nEntryOptimizeBy As enuCalculationType, _
                         ByRef nExitExecution As CBlockStops.enumExitExecution, ByRef nExitOptimizeBy As enuCalculationType, _
                         ByRef nReEntryExecution As CBlockStops.enumReEntryExecution, ByRef nReEntryOptimizeBy As enuCalculationType)
        ' Runs validation on the control that has focus before the combos are read.
        Validate()
        ' Each call passes the argument's own value as the default, so an unselected combo leaves
        ' that argument unchanged. For example, if nExitOptimizeBy comes in as 3 and its combo has
        ' no selection, it still comes back as 3.
        nEnterTrades = CType(GetIndex(cboEnterTrades, CInt(nEnterTrades)), CBlockStops.enumEnterTrades)
        nEntryExecution = CType(GetIndex(cboEntryExecution, CInt(nEntryExecution)), CBlockStops.enumEntryExecution)
        nEntryOptimizeBy = CType(GetIndex(cboEntryOptimizeBy, CInt(nEntryOptimizeBy)), enuCalculationType)
        nExitExecution = CType(GetIndex(cboExitExecution, CInt(nExitExecution)), CBlockStops.enumExitExecution)
        nExitOptimizeBy = CType(GetIndex(cboExitOptimizeBy, CInt(nExitOptimizeBy)), enuCalculationType)
        nReEntryExecution = CType(GetIndex(cboReEntryExecution, CInt(nReEntryExecution)), CBlockStops.enumReEntryExecution)
        nReEntryOptimizeBy = CType(GetIndex(cboReEntryOptimizeBy, CInt(nReEntryOptimizeBy)), enuCalculationType)
    End Sub

    Private Sub cmdAddParameters_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdAddParameters.Click
        ' The button is hidden when no delegate was given, and this check also keeps a click from
        ' invoking Nothing.
        If Not mdelAddParam Is Nothing Then mdelAddParam.Invoke()
    End Sub

End Class
