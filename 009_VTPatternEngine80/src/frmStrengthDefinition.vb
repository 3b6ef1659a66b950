' A dialog that edits, for each pattern finder, whether it uses custom strength thresholds, and
' the minimum hits and minimum average profit of each of the five levels. Initialize picks the
' finders that match the bCPRM3 flag and copies their values into parallel arrays indexed by combo
' position. ShowPattern fills the grid either from those copies or from the finder's Auto
' defaults, and TakeShown validates the grid and writes it back. Changing the finder, toggling the
' check box and pressing OK all save through TakeShown before anything else is shown, and mnShown
' records which item the grid holds. The caller calls Initialize before showing the dialog and
' GetValues after OK; the finders' settings change only through GetValues.
Imports System.ComponentModel
Imports VTBase80

''' <summary>
''' Defines how strong the patterns of each finder are: with Custom Strength a finder's results
''' reach strength level n when their key has at least the level's hits and average profit set
''' here; without it the finder's own defaults (shown) apply. The values are edited on copies;
''' GetValues gives them to the settings after OK.
''' </summary>
Friend Class frmStrengthDefinition
    Inherits VTBase80.frmBase

    ''' <summary>
    ''' Sets the number of grid rows and the number of entries read from and written to each
    ''' finder's threshold arrays; the levels are shown to the user as 1 to 5.
    ''' </summary>
    Private Const NUM_LEVELS As Integer = 5

    ''' <summary>
    ''' Kept so that the position restored in Initialize is saved to the same settings file on
    ''' closing.
    ''' </summary>
    Private msSettingsPath As String
    ''' <summary>
    ''' This is the caller's array, not a copy; ShowPattern reads the Auto defaults from it.
    ''' </summary>
    Private matPatterns() As CPatternSettings
    ''' <summary>
    ''' Holds the matPatterns indices of the listed finders, in combo order. For example, if finders
    ''' 1 and 3 match, manListed is {1, 3} and combo item 1 edits atPatterns(3).
    ''' </summary>
    Private ReadOnly manListed As New List(Of Integer)
    ''' <summary>
    ''' These three arrays are indexed like manListed and hold cloned arrays, so edits do not reach
    ''' a finder until GetValues.
    ''' </summary>
    Private mabCustom() As Boolean
    Private manMinHits()() As Integer
    Private mafMinProfit()() As Single
    ''' <summary>
    ''' Starts at -1 until the first ShowPattern, so TakeShown and the check box handler do nothing
    ''' before then.
    ''' </summary>
    Private mnShown As Integer = -1
    Friend WithEvents cboPattern As New ComboBox
    Friend WithEvents chkCustomStrength As New CheckBox
    ''' <summary>
    ''' Column 0 holds the level number, column 1 the minimum hits and column 2 the minimum profit;
    ''' the other methods address the cells by these indices.
    ''' </summary>
    Friend ReadOnly grdLevels As New DataGridView
    Friend WithEvents cmdOK As New Button
    ''' <summary>
    ''' Not WithEvents: its DialogResult closes the dialog without TakeShown, so the edits are
    ''' dropped.
    ''' </summary>
    Friend ReadOnly cmdCancel As New Button

    Public Sub New()
        MyBase.New()
        Dim oLayout As New FlowLayoutPanel With {.FlowDirection = FlowDirection.TopDown, .AutoSize = True, .WrapContents = False, .Dock = DockStyle.Fill}
        Dim oButtons As New FlowLayoutPanel With {.AutoSize = True}

        Me.Name = "frmStrengthDefinition"
        Me.Text = "Strength Definition"
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.ShowInTaskbar = False
        Me.StartPosition = FormStartPosition.CenterParent
        Me.AutoSize = True
        Me.AutoSizeMode = AutoSizeMode.GrowAndShrink

        cboPattern.Name = "cboPattern"
        cboPattern.DropDownStyle = ComboBoxStyle.DropDownList
        cboPattern.Width = 250
        chkCustomStrength.Name = "chkCustomStrength"
        chkCustomStrength.Text = "&Custom Strength"
        chkCustomStrength.AutoSize = True
        grdLevels.Name = "grdLevels"
        grdLevels.AllowUserToAddRows = False
        grdLevels.AllowUserToDeleteRows = False
        grdLevels.RowHeadersVisible = False
        grdLevels.Size = New Size(250, 150)
        grdLevels.Columns.Add("Level", "Strength")
        grdLevels.Columns.Add("MinHits", "Min Hits")
        grdLevels.Columns.Add("MinProfit", "Min Avg Profit %")
        grdLevels.Columns(0).ReadOnly = True
        ' The rows are created once and users cannot add or delete them, so TakeShown can always
        ' index rows 0 to NUM_LEVELS - 1.
        grdLevels.Rows.Add(NUM_LEVELS)
        For nLevel As Integer = 0 To NUM_LEVELS - 1
            grdLevels.Rows(nLevel).Cells(0).Value = nLevel + 1
        Next
        cmdOK.Name = "cmdOK" : cmdOK.Text = "OK"
        cmdCancel.Name = "cmdCancel" : cmdCancel.Text = "Cancel" : cmdCancel.DialogResult = DialogResult.Cancel
        oButtons.Controls.Add(cmdOK)
        oButtons.Controls.Add(cmdCancel)
        oLayout.Controls.AddRange(New Control() {cboPattern, chkCustomStrength, grdLevels, oButtons})
        Me.Controls.Add(oLayout)
        Me.AcceptButton = cmdOK
        Me.CancelButton = cmdCancel
    End Sub

    ''' <summary>
    ''' The OK text and the finder names in the combo are not passed through TL.
    ''' </summary>
    Protected Overrides Sub TranslateForm()
        Me.Text = TL(Me.Text)
        chkCustomStrength.Text = TL(chkCustomStrength.Text)
        cmdCancel.Text = TL(cmdCancel.Text)
        For Each oColumn As DataGridViewColumn In grdLevels.Columns
            oColumn.HeaderText = TL(oColumn.HeaderText)
        Next
    End Sub

    ''' <summary>
    ''' Lists the finders of atPatterns (only the CPRM3 ones when bCPRM3, else only the others) with
    ''' copies of their strength settings; False when there is none to list.
    ''' </summary>
    Friend Function Initialize(ByVal sSettingsPath As String, ByVal atPatterns() As CPatternSettings, ByVal bCPRM3 As Boolean) As Boolean
        Dim oIni As CIni

        msSettingsPath = sSettingsPath
        matPatterns = atPatterns
        For nIndex As Integer = 0 To atPatterns.Length - 1
            ' Only finders whose bCPRM3 equals the argument are listed.
            If atPatterns(nIndex).bCPRM3 = bCPRM3 Then manListed.Add(nIndex)
        Next
        ' When no finder matches, the arrays stay unallocated and the combo stays empty.
        If manListed.Count = 0 Then Return False

        ReDim mabCustom(manListed.Count - 1), manMinHits(manListed.Count - 1), mafMinProfit(manListed.Count - 1)
        For nItem As Integer = 0 To manListed.Count - 1
            With atPatterns(manListed(nItem))
                mabCustom(nItem) = .bCustomStrength
                ' Clone gives an independent Integer array, so grid edits do not touch the
                ' finder's own array.
                manMinHits(nItem) = CType(.anMinHits.Clone(), Integer())
                mafMinProfit(nItem) = CType(.afMinProfit.Clone(), Single())
                cboPattern.Items.Add(.Pattern.Name)
            End With
        Next
        ' Selecting item 0 runs cboPattern_SelectedIndexChanged while mnShown is still -1, so
        ' nothing is taken and ShowPattern(0) fills the grid.
        cboPattern.SelectedIndex = 0

        oIni = New CIni(sSettingsPath, "Ini")
        oIni.RestoreFormPosition(Me, Me.Location, Me.Size)
        oIni.Dispose()
        Return True
    End Function

    ''' <summary>Gives the edited strength settings to the finders' settings.</summary>
    Friend Sub GetValues(ByVal atPatterns() As CPatternSettings)
        ' Expects the same array that was passed to Initialize, because manListed holds indices
        ' into it.
        For nItem As Integer = 0 To manListed.Count - 1
            With atPatterns(manListed(nItem))
                .bCustomStrength = mabCustom(nItem)
                ' This clones again, so the settings and the form's copies never share an array.
                .anMinHits = CType(manMinHits(nItem).Clone(), Integer())
                .afMinProfit = CType(mafMinProfit(nItem).Clone(), Single())
            End With
        Next
    End Sub

    ''' <summary>Shows a finder's levels: its custom values to edit, or its defaults read-only.</summary>
    Private Sub ShowPattern(ByVal nItem As Integer)
        ' Uses the stored flag rather than the check box, which has not been set yet for this
        ' item.
        Dim bCustom As Boolean = mabCustom(nItem)

        mnShown = nItem
        ' Setting Checked raises CheckedChanged, not Click, so chkCustomStrength_Click does not
        ' run again here.
        chkCustomStrength.Checked = bCustom
        For nLevel As Integer = 0 To NUM_LEVELS - 1
            With matPatterns(manListed(nItem))
                ' When custom strength is off, the defaults are shown; for example, level 1 shows
                ' anMinHitsAuto(0) instead of the edited copy.
                grdLevels.Rows(nLevel).Cells(1).Value = If(bCustom, manMinHits(nItem)(nLevel), .anMinHitsAuto(nLevel))
                grdLevels.Rows(nLevel).Cells(2).Value = If(bCustom, mafMinProfit(nItem)(nLevel), .afMinProfitAuto(nLevel))
            End With
        Next
        ' The defaults are shown but cannot be edited.
        grdLevels.Columns(1).ReadOnly = Not bCustom
        grdLevels.Columns(2).ReadOnly = Not bCustom
    End Sub

    ''' <summary>
    ''' Takes the shown finder's levels into its copies; False (with a message) when a value is not a
    ''' number or the hits are negative.
    ''' </summary>
    Private Function TakeShown() As Boolean
        Dim oHits As Object
        Dim oProfit As Object

        If mnShown < 0 Then Return True
        ' The flag is stored first; when it is off, the grid holds defaults and is not taken, so
        ' the copies keep their last custom values.
        mabCustom(mnShown) = chkCustomStrength.Checked
        If Not chkCustomStrength.Checked Then Return True
        ' Commits the cell being typed in, so that its Value holds the new text.
        grdLevels.EndEdit()
        For nLevel As Integer = 0 To NUM_LEVELS - 1
            oHits = grdLevels.Rows(nLevel).Cells(1).Value
            oProfit = grdLevels.Rows(nLevel).Cells(2).Value
            ' Cells hold numbers when set by code and text when typed; for example, "-3" or "abc"
            ' for hits fails, while "12" passes.
            If Not IsNumeric(oHits) OrElse CInt(oHits) < 0 OrElse Not IsNumeric(oProfit) Then
                MsgBox(TL("The hits of strength %1 need to be a non-negative number and its profit a number!", CStr(nLevel + 1)), MsgBoxStyle.Exclamation, Me.Text)
                ' The levels before the failing one have already been written to the copies.
                Return False
            End If
            manMinHits(mnShown)(nLevel) = CInt(oHits)
            mafMinProfit(mnShown)(nLevel) = CSng(oProfit)
        Next
        Return True
    End Function

    Private Sub cboPattern_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cboPattern.SelectedIndexChanged
        ' Ignores a reselection of the shown item, which also ends the event raised by the reset
        ' below, and ignores a cleared selection.
        If cboPattern.SelectedIndex = mnShown OrElse cboPattern.SelectedIndex < 0 Then Exit Sub
        If Not TakeShown() Then
            ' Puts the selection back, so the grid keeps showing the invalid values for
            ' correction.
            cboPattern.SelectedIndex = mnShown
            Exit Sub
        End If
        ShowPattern(cboPattern.SelectedIndex)
    End Sub

    ''' <summary>Custom strength starts from the values shown (the defaults when it was off).</summary>
    Private Sub chkCustomStrength_Click(ByVal sender As Object, ByVal e As EventArgs) Handles chkCustomStrength.Click
        If mnShown < 0 Then Exit Sub
        ' Checked already holds the new state. When custom strength is turned on, the read-only
        ' defaults still in the grid become the starting custom values; for example, a default of
        ' 10 hits becomes custom 10. When it is turned off, the copies are left unchanged.
        If chkCustomStrength.Checked Then
            For nLevel As Integer = 0 To NUM_LEVELS - 1
                manMinHits(mnShown)(nLevel) = CInt(grdLevels.Rows(nLevel).Cells(1).Value)
                mafMinProfit(mnShown)(nLevel) = CSng(grdLevels.Rows(nLevel).Cells(2).Value)
            Next
        End If
        mabCustom(mnShown) = chkCustomStrength.Checked
        ShowPattern(mnShown)
    End Sub

    Private Sub cmdOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdOK.Click
        ' On invalid input the message has been shown and the dialog stays open.
        If Not TakeShown() Then Exit Sub
        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub

    ''' <summary>
    ''' Runs on every close, OK or Cancel, so the position is always saved.
    ''' </summary>
    Private Sub frmStrengthDefinition_Closing(ByVal sender As Object, ByVal e As CancelEventArgs) Handles Me.Closing
        Dim oIni As New CIni(msSettingsPath, "Ini")

        oIni.SaveFormPosition(Me)
        oIni.Dispose()
    End Sub

End Class
