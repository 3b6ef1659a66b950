''' <summary>
''' The easy setups' editor (Edit > Setups): the setups, the columns of the one selected with the
''' timeframe each looks at, and the rules of the column selected (formula and colour, in priority
''' order); the default setup and whether it is used when there is no signal.
''' </summary>
Public Class frmEasySetups
    Inherits VTBase80.frmBase

    Private ReadOnly lblSetups As New Label With {.Location = New Point(8, 8), .AutoSize = True}
    Private WithEvents lstSetups As New ListBox With {.Location = New Point(8, 26), .Size = New Size(160, 134)}
    Private ReadOnly txtSetupName As New TextBox With {.Location = New Point(8, 166), .Width = 160}
    Private WithEvents cmdNewSetup As New Button With {.Location = New Point(8, 192), .Width = 78}
    Private WithEvents cmdDeleteSetup As New Button With {.Location = New Point(90, 192), .Width = 78}

    Private ReadOnly lblColumns As New Label With {.Location = New Point(180, 8), .AutoSize = True}
    Private WithEvents lstColumns As New ListBox With {.Location = New Point(180, 26), .Size = New Size(180, 134)}
    Private WithEvents cmbTimeframe As New ComboBox With {.Location = New Point(180, 166), .Width = 180, .DropDownStyle = ComboBoxStyle.DropDownList}
    Private WithEvents cmdAddColumn As New Button With {.Location = New Point(180, 192), .Width = 88}
    Private WithEvents cmdDeleteColumn As New Button With {.Location = New Point(272, 192), .Width = 88}

    Private ReadOnly lblRules As New Label With {.Location = New Point(372, 8), .AutoSize = True}
    Private WithEvents lstRules As New ListBox With {.Location = New Point(372, 26), .Size = New Size(260, 134)}
    Private ReadOnly txtFormula As New TextBox With {.Location = New Point(372, 166), .Width = 170}
    Private ReadOnly cmbColor As New ComboBox With {.Location = New Point(546, 166), .Width = 86, .DropDownStyle = ComboBoxStyle.DropDownList}
    Private WithEvents cmdAddRule As New Button With {.Location = New Point(372, 192), .Width = 84}
    Private WithEvents cmdUpdateRule As New Button With {.Location = New Point(460, 192), .Width = 84}
    Private WithEvents cmdDeleteRule As New Button With {.Location = New Point(548, 192), .Width = 84}

    Private ReadOnly lblDefault As New Label With {.Location = New Point(8, 236), .AutoSize = True}
    Private ReadOnly cmbDefault As New ComboBox With {.Location = New Point(120, 232), .Width = 160, .DropDownStyle = ComboBoxStyle.DropDownList}
    Private ReadOnly chkUseDefault As New CheckBox With {.Location = New Point(292, 234), .AutoSize = True}
    Private WithEvents cmdOK As New Button With {.Location = New Point(466, 266), .DialogResult = DialogResult.OK}
    Private ReadOnly cmdCancel As New Button With {.Location = New Point(552, 266), .DialogResult = DialogResult.Cancel}

    ''' <summary>
    ''' This is the caller's list as given, index-aligned with lstSetups. cmbDefault receives the
    ''' same names through the same adds and removes.
    ''' </summary>
    Private mcolSetups As List(Of CEasySetup)
    ''' <summary>
    ''' These are the profile's timeframes. A column's Timeframe is an index into this array, and -1
    ''' means each timeframe.
    ''' </summary>
    Private maoPeriods() As VTUtility80.CPeriod = {}

    Public Sub New()
        FormBorderStyle = FormBorderStyle.FixedDialog
        MaximizeBox = False
        MinimizeBox = False
        StartPosition = FormStartPosition.CenterParent
        ClientSize = New Size(640, 298)
        Controls.AddRange(New Control() {lblSetups, lstSetups, txtSetupName, cmdNewSetup, cmdDeleteSetup, lblColumns, lstColumns, cmbTimeframe, cmdAddColumn, cmdDeleteColumn, _
                                         lblRules, lstRules, txtFormula, cmbColor, cmdAddRule, cmdUpdateRule, cmdDeleteRule, lblDefault, cmbDefault, chkUseDefault, cmdOK, cmdCancel})
        AcceptButton = cmdOK
        CancelButton = cmdCancel
        ' A rule's ColorIndex is a position in ColorNames, and the combo's items follow that
        ' order.
        cmbColor.Items.AddRange(CEasySetupManager.ColorNames)
        ' A new rule gets colour index 5 until another is picked. ColorNames needs at least six
        ' entries for this line.
        cmbColor.SelectedIndex = 5
    End Sub

    Protected Overrides Sub TranslateForm()
        Text = TL("Setups")
        lblSetups.Text = TL("Setups:")
        cmdNewSetup.Text = TL("&New")
        cmdDeleteSetup.Text = TL("&Delete")
        lblColumns.Text = TL("Columns:")
        cmdAddColumn.Text = TL("Add &Column")
        cmdDeleteColumn.Text = TL("Remove C&olumn")
        lblRules.Text = TL("Rules (first that holds colours the square):")
        cmdAddRule.Text = TL("&Add Rule")
        cmdUpdateRule.Text = TL("&Update")
        cmdDeleteRule.Text = TL("&Remove")
        lblDefault.Text = TL("Default setup:")
        chkUseDefault.Text = TL("Use it when there is no signal")
        cmdOK.Text = TL("&OK")
        cmdCancel.Text = TL("&Cancel")
    End Sub

    ''' <summary>
    ''' Shows the setups (a copy the dialog changes); True on OK.
    ''' </summary>
    Friend Function EditSetups(ByVal colSetups As List(Of CEasySetup), ByRef sDefault As String, ByRef bUseDefault As Boolean) As Boolean
        ' No copy is made here. Every add, delete and edit below changes colSetups itself, whether
        ' the dialog ends with OK or Cancel.
        mcolSetups = colSetups
        ' When LoadPCs fails, there are no periods: existing columns read "Timeframe n", and new
        ' columns get -1.
        If Not goGlobals.Utility.LoadPCs(maoPeriods) Then maoPeriods = New VTUtility80.CPeriod() {}
        For Each oSetup As CEasySetup In mcolSetups
            lstSetups.Items.Add(oSetup.Name)
            cmbDefault.Items.Add(oSetup.Name)
        Next
        ' If sDefault matches none of the names, nothing is selected, and OK then returns "".
        cmbDefault.SelectedItem = sDefault
        chkUseDefault.Checked = bUseDefault
        ' Selecting the first setup fires lstSetups_SelectedIndexChanged. That fills the columns,
        ' which in turn fills the rules.
        If lstSetups.Items.Count > 0 Then lstSetups.SelectedIndex = 0
        If ShowDialog() <> DialogResult.OK Then Return False
        ' CStr(Nothing) is Nothing when there is no selection, so If gives "" instead.
        sDefault = If(CStr(cmbDefault.SelectedItem), "")
        bUseDefault = chkUseDefault.Checked
        Return True
    End Function

    Private ReadOnly Property CurrentSetup() As CEasySetup
        Get
            If lstSetups.SelectedIndex < 0 Then Return Nothing
            ' lstSetups and mcolSetups share indexes, so the selected row is the setup.
            Return mcolSetups(lstSetups.SelectedIndex)
        End Get
    End Property

    Private ReadOnly Property CurrentColumn() As CEasySetupColumn
        Get
            If CurrentSetup Is Nothing OrElse lstColumns.SelectedIndex < 0 Then Return Nothing
            ' Columns holds IEasySetupColumn items, and this cast to the concrete class assumes
            ' every column is a CEasySetupColumn.
            Return CType(CurrentSetup.Columns(lstColumns.SelectedIndex), CEasySetupColumn)
        End Get
    End Property

    ''' <summary>
    ''' With three periods, 0 gives the first period's description, 3 gives "Timeframe 4" (the index
    ''' plus one), and -1 gives "Each timeframe".
    ''' </summary>
    Private Function TimeframeText(ByVal nTimeframe As Integer) As String
        If nTimeframe < 0 Then Return TL("Each timeframe")
        If nTimeframe < maoPeriods.Length Then Return VTUtility80.CPeriod.GetDescription(maoPeriods(nTimeframe), VTUtility80.CPeriod.enuCPeriodDescription.enuNiceCaseTL)
        Return TL("Timeframe %1", nTimeframe + 1)
    End Function

#Region "Setups"

    Private Sub cmdNewSetup_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdNewSetup.Click
        Dim sName As String = txtSetupName.Text.Trim
        ' Names must be unique regardless of case, so "Trend" is refused when "trend" already
        ' exists. Empty names and names containing ":" are refused too.
        If sName.Length = 0 OrElse sName.Contains(":") OrElse mcolSetups.Any(Function(o) String.Compare(o.Name, sName, True) = 0) Then
            MsgBox(TL("Please enter a new setup's name (without "":"")."), MsgBoxStyle.Exclamation, TL("Setups"))
            Exit Sub
        End If
        ' The setup is added to the list, the setups box and the default combo at the same end,
        ' which keeps their indexes aligned.
        mcolSetups.Add(New CEasySetup(sName))
        lstSetups.Items.Add(sName)
        cmbDefault.Items.Add(sName)
        txtSetupName.Text = ""
        ' Selecting the new setup fires the handler, which shows its empty column list.
        lstSetups.SelectedIndex = lstSetups.Items.Count - 1
    End Sub

    Private Sub cmdDeleteSetup_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdDeleteSetup.Click
        Dim nIndex As Integer = lstSetups.SelectedIndex
        If nIndex < 0 Then Exit Sub
        ' The default selection is cleared before the name is removed, so cmbDefault never points
        ' at a deleted setup.
        If CStr(cmbDefault.SelectedItem) = mcolSetups(nIndex).Name Then cmbDefault.SelectedIndex = -1
        cmbDefault.Items.Remove(mcolSetups(nIndex).Name)
        ' The setup is removed from mcolSetups before lstSetups, so that any handler fired by the
        ' list removal reads a list already in step.
        mcolSetups.RemoveAt(nIndex)
        lstSetups.Items.RemoveAt(nIndex)
        ' Deleting index 2 of 3 selects the new last item, index 1. When no setup is left, the
        ' handler is called directly to empty the column and rule lists.
        If lstSetups.Items.Count > 0 Then lstSetups.SelectedIndex = Math.Min(nIndex, lstSetups.Items.Count - 1) Else lstSetups_SelectedIndexChanged(Nothing, Nothing)
    End Sub

    Private Sub lstSetups_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles lstSetups.SelectedIndexChanged
        lstColumns.Items.Clear()
        If CurrentSetup IsNot Nothing Then
            For Each oColumn As IEasySetupColumn In CurrentSetup.Columns
                lstColumns.Items.Add(TimeframeText(oColumn.Timeframe))
            Next
        End If
        ' The same pattern applies here: when there are no columns, calling the handler directly
        ' clears the timeframe combo and the rules.
        If lstColumns.Items.Count > 0 Then lstColumns.SelectedIndex = 0 Else lstColumns_SelectedIndexChanged(Nothing, Nothing)
    End Sub

#End Region

#Region "Columns"

    ''' <summary>
    ''' A new column looks at the first timeframe (or each, when the profile has none loaded).
    ''' </summary>
    Private Sub cmdAddColumn_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdAddColumn.Click
        If CurrentSetup Is Nothing Then Exit Sub
        ' The new ordinal is one above the largest existing one, not the count, so ordinals stay
        ' unique after deletions. For example, ordinals 0 and 2 give 3, where the count would give
        ' a second 2.
        Dim nOrdinal As Integer = If(CurrentSetup.Columns.Count = 0, 0, CurrentSetup.Columns.Max(Function(o) o.Ordinal) + 1)
        ' Timeframe 0 is the profile's first timeframe.
        Dim oColumn As New CEasySetupColumn With {.Ordinal = nOrdinal, .Timeframe = If(maoPeriods.Length > 0, 0, -1)}
        CurrentSetup.Columns.Add(oColumn)
        lstColumns.Items.Add(TimeframeText(oColumn.Timeframe))
        lstColumns.SelectedIndex = lstColumns.Items.Count - 1
    End Sub

    Private Sub cmdDeleteColumn_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdDeleteColumn.Click
        Dim nIndex As Integer = lstColumns.SelectedIndex
        ' CurrentColumn being set means a setup and a column are selected, so nIndex is valid.
        If CurrentColumn Is Nothing Then Exit Sub
        CurrentSetup.Columns.RemoveAt(nIndex)
        ' The column list is rebuilt from the setup, and the first remaining column is selected.
        lstSetups_SelectedIndexChanged(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' The timeframes offered: each, the profile's, and the column's own when the profile has fewer.
    ''' </summary>
    Private Sub lstColumns_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles lstColumns.SelectedIndexChanged
        cmbTimeframe.Items.Clear()
        lstRules.Items.Clear()
        Dim oColumn As CEasySetupColumn = CurrentColumn
        If oColumn Is Nothing Then Exit Sub
        ' Item k stands for timeframe k - 1. With two periods and a column at 4, the items run
        ' from -1 to 4: "Each timeframe", two descriptions, then "Timeframe 3", "Timeframe 4" and
        ' "Timeframe 5". This keeps a timeframe beyond the profile's count selectable.
        For nTimeframe As Integer = -1 To Math.Max(maoPeriods.Length - 1, oColumn.Timeframe)
            cmbTimeframe.Items.Add(TimeframeText(nTimeframe))
        Next
        ' Setting this fires cmbTimeframe_SelectedIndexChanged, which writes the same timeframe
        ' back.
        cmbTimeframe.SelectedIndex = oColumn.Timeframe + 1
        For Each oRule As CEasySetupRule In oColumn.Rules
            lstRules.Items.Add(RuleText(oRule))
        Next
    End Sub

    Private Sub cmbTimeframe_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cmbTimeframe.SelectedIndexChanged
        If CurrentColumn Is Nothing OrElse cmbTimeframe.SelectedIndex < 0 Then Exit Sub
        ' This is the inverse of the +1 above: item 0 becomes -1, meaning each timeframe.
        CurrentColumn.Timeframe = cmbTimeframe.SelectedIndex - 1
        lstColumns.Items(lstColumns.SelectedIndex) = TimeframeText(CurrentColumn.Timeframe)
    End Sub

#End Region

#Region "Rules"

    Private Shared Function RuleText(ByVal oRule As CEasySetupRule) As String
        ' ColorIndex must lie within ColorNames.
        Return CEasySetupManager.ColorNames(oRule.ColorIndex) & ": " & oRule.Formula
    End Function

    Private Function FormulaEntered() As Boolean
        If txtFormula.Text.Trim.Length > 0 Then Return True
        MsgBox(TL("Please enter the rule's formula."), MsgBoxStyle.Exclamation, TL("Setups"))
        Return False
    End Function

    Private Sub cmdAddRule_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdAddRule.Click
        If CurrentColumn Is Nothing OrElse Not FormulaEntered() Then Exit Sub
        Dim oRule As New CEasySetupRule(txtFormula.Text.Trim, cmbColor.SelectedIndex)
        ' The rule is appended last, so it has the lowest priority; the first rule that holds
        ' colours the square.
        CurrentColumn.Rules.Add(oRule)
        lstRules.Items.Add(RuleText(oRule))
        lstRules.SelectedIndex = lstRules.Items.Count - 1
    End Sub

    Private Sub cmdUpdateRule_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdUpdateRule.Click
        If CurrentColumn Is Nothing OrElse lstRules.SelectedIndex < 0 OrElse Not FormulaEntered() Then Exit Sub
        Dim oRule As CEasySetupRule = CurrentColumn.Rules(lstRules.SelectedIndex)
        oRule.Formula = txtFormula.Text.Trim
        oRule.ColorIndex = cmbColor.SelectedIndex
        ' The rule is changed in place, so its position and priority stay the same.
        lstRules.Items(lstRules.SelectedIndex) = RuleText(oRule)
    End Sub

    Private Sub cmdDeleteRule_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdDeleteRule.Click
        If CurrentColumn Is Nothing OrElse lstRules.SelectedIndex < 0 Then Exit Sub
        ' The rule is removed from the model before the list, while lstRules.SelectedIndex still
        ' points at it. Removing the list item first would change or clear the index read by the
        ' second line.
        CurrentColumn.Rules.RemoveAt(lstRules.SelectedIndex)
        lstRules.Items.RemoveAt(lstRules.SelectedIndex)
    End Sub

    Private Sub lstRules_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles lstRules.SelectedIndexChanged
        If CurrentColumn Is Nothing OrElse lstRules.SelectedIndex < 0 Then Exit Sub
        ' The selected rule is loaded into the editor so that Update changes that rule.
        txtFormula.Text = CurrentColumn.Rules(lstRules.SelectedIndex).Formula
        cmbColor.SelectedIndex = CurrentColumn.Rules(lstRules.SelectedIndex).ColorIndex
    End Sub

#End Region

End Class
