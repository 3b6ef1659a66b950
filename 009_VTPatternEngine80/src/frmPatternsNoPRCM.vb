' Builds a dialog entirely in code that edits the finders' Enabled flags and the chart display
' options. The constructor stacks the titled frames top-down in one panel. Initialize fills the
' controls and records in manListed where each listed finder sits in the caller's array. The
' ItemCheck and Edit handlers use that mapping to reach the caller's entries while the dialog is
' open. The display options go back only through GetDisplaySettings, and Closing blocks a close
' until the right-edge text is a whole number of at least 1.
Imports System.ComponentModel
Imports VTBase80
Imports VTUtility80

''' <summary>
''' The pattern settings dialog of a user without the pattern recognition modules (Edit > Patterns
''' when neither Patterns nor CPRM3 is authorized): which of the program's own finders (those that
''' are not CPRM3) run, their lines (Edit), and how patterns are shown: the assistant tags, the
''' right edge, forming patterns, the tag text colour, pivots and Fibonacci indicators. The finders'
''' Enabled flags are edited in the settings given to Initialize; GetDisplaySettings gives the rest.
''' </summary>
Friend Class frmPatternsNoPRCM
    Inherits VTBase80.frmBase

    ''' <summary>
    ''' Kept from Initialize so that Closing saves the form position to the same settings file that
    ''' Initialize restored it from.
    ''' </summary>
    Protected msSettingsPath As String
    ''' <summary>
    ''' The caller's array itself, not a copy. ItemCheck writes into its entries directly.
    ''' </summary>
    Protected matPatterns() As CPatternSettings
    ''' <summary>
    ''' Every frame and the Close button go into this single top-down, non-wrapping panel, and the
    ''' auto-sized form grows or shrinks around it.
    ''' </summary>
    Protected ReadOnly moLayout As New FlowLayoutPanel
    Friend WithEvents lstPatterns As New CheckedListBox
    Friend WithEvents cmdEditPattern As New Button
    Friend WithEvents cmdClose As New Button
    Friend ReadOnly optTagVisibilityAll As New RadioButton
    Friend ReadOnly optTagVisibilityRightEdge As New RadioButton
    Friend ReadOnly optTagVisibilityMostRecent As New RadioButton
    Friend ReadOnly optTagVisibilityNone As New RadioButton
    Friend ReadOnly txtRightEdge As New TextBox
    Friend ReadOnly chkDisplayForming As New CheckBox
    Friend ReadOnly lblAssistantTextColor As New Label
    Friend WithEvents cmdChangeTextColor As New Button
    Friend ReadOnly chkPivotsST As New CheckBox
    Friend ReadOnly chkPivotsMT As New CheckBox
    Friend ReadOnly chkPivotsLT As New CheckBox
    Friend ReadOnly chkFibST As New CheckBox
    Friend ReadOnly chkFibMT As New CheckBox
    Friend ReadOnly chkFibLT As New CheckBox
    Private ReadOnly dlgColor As New ColorDialog
    ''' <summary>Position in matPatterns of each listed finder.</summary>
    Private ReadOnly manListed As New List(Of Integer)

    ''' <summary>
    ''' Frames appear in the order AddFrame is called below, because the panel flows top-down
    ''' without wrapping.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        Me.Name = Me.GetType().Name
        Me.Text = "Edit Pattern Settings"
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.ShowInTaskbar = False
        Me.StartPosition = FormStartPosition.CenterParent
        Me.AutoSize = True
        Me.AutoSizeMode = AutoSizeMode.GrowAndShrink
        moLayout.FlowDirection = FlowDirection.TopDown
        moLayout.AutoSize = True
        moLayout.WrapContents = False
        moLayout.Dock = DockStyle.Fill
        Me.Controls.Add(moLayout)

        lstPatterns.Name = "lstPatterns"
        lstPatterns.CheckOnClick = True
        lstPatterns.Size = New Size(300, 140)
        cmdEditPattern.Name = "cmdEditPattern"
        cmdEditPattern.Text = "&Edit"
        AddFrame("fraPatternList", "Patterns", lstPatterns, cmdEditPattern)

        optTagVisibilityAll.Name = "optTagVisibilityAll" : optTagVisibilityAll.Text = "&All"
        optTagVisibilityRightEdge.Name = "optTagVisibilityRightEdge" : optTagVisibilityRightEdge.Text = "&Right Edge Only"
        optTagVisibilityMostRecent.Name = "optTagVisibilityMostRecent" : optTagVisibilityMostRecent.Text = "&Most Recent"
        optTagVisibilityNone.Name = "optTagVisibilityNone" : optTagVisibilityNone.Text = "&None"
        AddFrame("fraTags", "Assistant Tags to Display", optTagVisibilityAll, optTagVisibilityRightEdge, optTagVisibilityMostRecent, optTagVisibilityNone)

        txtRightEdge.Name = "txtRightEdge"
        ' Limits typed entries to 999 bars at most. A longer value set through Text by Initialize
        ' is not cut by MaxLength.
        txtRightEdge.MaxLength = 3
        chkDisplayForming.Name = "chkDisplayForming" : chkDisplayForming.Text = "&Display Forming Patterns" : chkDisplayForming.AutoSize = True
        ' The doubled ampersand shows one literal "&" instead of marking a mnemonic.
        AddFrame("fraRightEdge", "Display Patterns && Tags Found Within Last (bars):", txtRightEdge, chkDisplayForming)

        lblAssistantTextColor.Name = "lblAssistantTextColor"
        lblAssistantTextColor.BorderStyle = BorderStyle.Fixed3D
        lblAssistantTextColor.Size = New Size(92, 22)
        cmdChangeTextColor.Name = "cmdChangeTextColor" : cmdChangeTextColor.Text = "&Change.."
        AddFrame("fraAssistantDisplay", "Assistant Text Color", lblAssistantTextColor, cmdChangeTextColor)

        chkPivotsST.Name = "chkPivotsST" : chkPivotsST.Text = "Short"
        chkPivotsMT.Name = "chkPivotsMT" : chkPivotsMT.Text = "Medium"
        chkPivotsLT.Name = "chkPivotsLT" : chkPivotsLT.Text = "Long"
        AddFrame("fraPivots", "Pivot Points", chkPivotsST, chkPivotsMT, chkPivotsLT)
        For Each chkPivot As CheckBox In New CheckBox() {chkPivotsST, chkPivotsMT, chkPivotsLT}
            ' The handler is attached here rather than with Handles, because these check boxes are
            ' ReadOnly fields and not WithEvents.
            AddHandler chkPivot.CheckedChanged, AddressOf chkPivots_CheckedChanged
        Next

        chkFibST.Name = "chkFibST" : chkFibST.Text = "S&hort"
        chkFibMT.Name = "chkFibMT" : chkFibMT.Text = "M&edium"
        chkFibLT.Name = "chkFibLT" : chkFibLT.Text = "L&ong"
        AddFrame("fraFibonacci", "Fibonacci Indicators to Display", chkFibST, chkFibMT, chkFibLT)

        cmdClose.Name = "cmdClose"
        cmdClose.Text = "&Close"
        moLayout.Controls.Add(cmdClose)
        ' Enter clicks cmdClose, so it passes through the same Closing validation as a normal
        ' close.
        Me.AcceptButton = cmdClose
    End Sub

    ''' <summary>A titled frame holding the controls side by side, added below the others.</summary>
    Protected Sub AddFrame(ByVal sName As String, ByVal sTitle As String, ByVal ParamArray aoControls() As Control)
        ' The group box sizes itself around the single row panel placed inside it.
        Dim fraFrame As New GroupBox With {.Name = sName, .Text = sTitle, .AutoSize = True, .AutoSizeMode = AutoSizeMode.GrowAndShrink}
        Dim oRow As New FlowLayoutPanel With {.AutoSize = True, .Dock = DockStyle.Fill, .WrapContents = False}

        ' The controls sit side by side in the order they are passed.
        oRow.Controls.AddRange(aoControls)
        fraFrame.Controls.Add(oRow)
        moLayout.Controls.Add(fraFrame)
    End Sub

    Protected Overrides Sub TranslateForm()
        Me.Text = TL(Me.Text)
        ' ButtonBase covers the buttons, check boxes and radio buttons, so their captions and the
        ' frame titles go through TL. Labels and text boxes keep their text.
        For Each oControl As Control In AllControls(Me)
            If TypeOf oControl Is ButtonBase OrElse TypeOf oControl Is GroupBox Then oControl.Text = TL(oControl.Text)
        Next
    End Sub

    Private Shared Function AllControls(ByVal oParent As Control) As IEnumerable(Of Control)
        ' Depth first: each control is followed by all of its descendants, so controls nested in
        ' frames and their row panels are reached too.
        Return oParent.Controls.Cast(Of Control).SelectMany(Function(o) (New Control() {o}).Concat(AllControls(o)))
    End Function

    ''' <summary>
    ''' Shows the settings: the finders of atPatterns that are not CPRM3 with their Enabled flags,
    ''' and the display settings. nPatternVisibility is not shown: without the pattern modules
    ''' patterns show at the right edge.
    ''' </summary>
    Friend Sub Initialize(ByVal sSettingsPath As String, ByVal atPatterns() As CPatternSettings, ByVal nAssistantVisibility As CPatternPlotManager.enuPatternVisibility, _
                                      ByVal nPatternVisibility As CPatternPlotManager.enuPatternVisibility, ByVal nRightEdge As Integer, ByVal nPivotTerm As enuTerm, _
                                      ByVal bDisplayForming As Boolean, ByVal nAssistantTextColor As Integer, ByVal bFibonacciST As Boolean, ByVal bFibonacciMT As Boolean, ByVal bFibonacciLT As Boolean)
        Dim oIni As New CIni(sSettingsPath, "Ini")
        Dim nIndex As Integer

        msSettingsPath = sSettingsPath
        matPatterns = atPatterns
        ' Both lists are cleared so that a second Initialize cannot leave stale index mappings.
        manListed.Clear()
        lstPatterns.Items.Clear()
        ' manListed and the list items are filled in step, so list item i refers to
        ' matPatterns(manListed(i)). Example: if entry 1 is CPRM3 and entries 0 and 2 are not,
        ' item 1 maps to matPatterns(2).
        For nIndex = 0 To atPatterns.Length - 1
            If Not atPatterns(nIndex).bCPRM3 Then
                manListed.Add(nIndex)
                lstPatterns.Items.Add(atPatterns(nIndex).Pattern.Name, atPatterns(nIndex).bEnabled)
            End If
        Next
        ' Preselecting the first finder lets Edit work without a click first. An empty list leaves
        ' SelectedIndex at -1, which cmdEditPattern_Click checks.
        If lstPatterns.Items.Count > 0 Then lstPatterns.SelectedIndex = 0

        ' The three named values pick their option, and every other value, right edge included,
        ' selects Right Edge Only.
        Select Case nAssistantVisibility
            Case CPatternPlotManager.enuPatternVisibility.enuPatternVisibilityAll : optTagVisibilityAll.Checked = True
            Case CPatternPlotManager.enuPatternVisibility.enuPatternVisibilityMostRecent : optTagVisibilityMostRecent.Checked = True
            Case CPatternPlotManager.enuPatternVisibility.enuPatternVisibilityNone : optTagVisibilityNone.Checked = True
            Case Else : optTagVisibilityRightEdge.Checked = True
        End Select
        txtRightEdge.Text = nRightEdge.ToString
        chkDisplayForming.Checked = bDisplayForming
        lblAssistantTextColor.BackColor = ColorTranslator.FromWin32(nAssistantTextColor)
        ' nPivotTerm matches at most one term, so at most one box is checked. enuTermNone, or any
        ' other value, clears all three.
        chkPivotsST.Checked = (nPivotTerm = enuTerm.enuTermShort)
        chkPivotsMT.Checked = (nPivotTerm = enuTerm.enuTermMedium)
        chkPivotsLT.Checked = (nPivotTerm = enuTerm.enuTermLong)
        chkFibST.Checked = bFibonacciST
        chkFibMT.Checked = bFibonacciMT
        chkFibLT.Checked = bFibonacciLT

        oIni.RestoreFormPosition(Me, Me.Location, Me.Size)
        oIni.Dispose()
    End Sub

    ''' <summary>The display settings as the dialog left them; a right edge that is not a whole number of at least 1 leaves nRightEdge as it was.</summary>
    Friend Sub GetDisplaySettings(ByRef nAssistantVisibility As CPatternPlotManager.enuPatternVisibility, ByRef nRightEdge As Integer, ByRef nPivotTerm As enuTerm, _
                                              ByRef bDisplayForming As Boolean, ByRef nAssistantTextColor As Integer, ByRef bFibonacciST As Boolean, ByRef bFibonacciMT As Boolean, ByRef bFibonacciLT As Boolean)
        ' The four options share one container row, so normally only one is checked. If none is
        ' checked, the result falls back to right edge.
        Select Case True
            Case optTagVisibilityAll.Checked : nAssistantVisibility = CPatternPlotManager.enuPatternVisibility.enuPatternVisibilityAll
            Case optTagVisibilityMostRecent.Checked : nAssistantVisibility = CPatternPlotManager.enuPatternVisibility.enuPatternVisibilityMostRecent
            Case optTagVisibilityNone.Checked : nAssistantVisibility = CPatternPlotManager.enuPatternVisibility.enuPatternVisibilityNone
            Case Else : nAssistantVisibility = CPatternPlotManager.enuPatternVisibility.enuPatternVisibilityRightEdge
        End Select
        ' AndAlso keeps CInt from running on non-numeric text. CInt rounds, so "0.6" passes as 1
        ' and "2.6" gives 3.
        If IsNumeric(txtRightEdge.Text) AndAlso CInt(txtRightEdge.Text) >= 1 Then nRightEdge = CInt(txtRightEdge.Text)
        ' If more than one box is checked, short wins over medium and medium over long. With none
        ' checked the result is enuTermNone.
        Select Case True
            Case chkPivotsST.Checked : nPivotTerm = enuTerm.enuTermShort
            Case chkPivotsMT.Checked : nPivotTerm = enuTerm.enuTermMedium
            Case chkPivotsLT.Checked : nPivotTerm = enuTerm.enuTermLong
            Case Else : nPivotTerm = enuTerm.enuTermNone
        End Select
        bDisplayForming = chkDisplayForming.Checked
        ' Reverses the FromWin32 in Initialize, so the colour goes back as the same kind of
        ' integer it arrived as.
        nAssistantTextColor = ColorTranslator.ToWin32(lblAssistantTextColor.BackColor)
        bFibonacciST = chkFibST.Checked
        bFibonacciMT = chkFibMT.Checked
        bFibonacciLT = chkFibLT.Checked
    End Sub

    Private Sub lstPatterns_ItemCheck(ByVal sender As Object, ByVal e As ItemCheckEventArgs) Handles lstPatterns.ItemCheck
        ' ItemCheck fires before the item's state changes, so e.NewValue holds the new state, not
        ' the item's current one. The caller's entry changes at once, whatever GetDisplaySettings
        ' later returns.
        matPatterns(manListed(e.Index)).bEnabled = (e.NewValue = CheckState.Checked)
    End Sub

    ''' <summary>Edits the lines of the selected finder.</summary>
    Private Sub cmdEditPattern_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdEditPattern.Click
        Dim sNative As String = String.Empty
        Dim frmDef As frmPlottable

        Try
            ' Nothing is opened when no finder is selected.
            If lstPatterns.SelectedIndex < 0 Then Exit Sub
            frmDef = New frmPlottable
            ' The list index is mapped through manListed to the finder's own entry in matPatterns.
            frmDef.Initialize(matPatterns(manListed(lstPatterns.SelectedIndex)).oPlotInfo.Plottable, False, True)
            frmDef.ShowDialog(Me)
            frmDef.Dispose()
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNative)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNative, True)
        End Try
    End Sub

    Private Sub cmdChangeTextColor_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdChangeTextColor.Click
        ' Starting the dialog on the current colour means that Cancel leaves the label, and so the
        ' colour GetDisplaySettings returns, unchanged.
        dlgColor.Color = lblAssistantTextColor.BackColor
        If dlgColor.ShowDialog(Me) = DialogResult.OK Then lblAssistantTextColor.BackColor = dlgColor.Color
    End Sub

    ''' <summary>One pivot term at most: checking one clears the others.</summary>
    Private Sub chkPivots_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs)
        ' Unchecking is ignored. Clearing the other boxes below raises this handler again with
        ' Checked False, so that inner call returns at once.
        If Not CType(sender, CheckBox).Checked Then Exit Sub
        For Each chkPivot As CheckBox In New CheckBox() {chkPivotsST, chkPivotsMT, chkPivotsLT}
            If chkPivot IsNot sender Then chkPivot.Checked = False
        Next
    End Sub

    Private Sub cmdClose_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdClose.Click
        Me.Close()
    End Sub

    ''' <summary>The dialog stays open until the right edge is a whole number of at least 1; then its position is saved.</summary>
    Private Sub frmPatternsNoPRCM_Closing(ByVal sender As Object, ByVal e As CancelEventArgs) Handles Me.Closing
        Dim oIni As CIni

        ' OrElse keeps CInt from running on non-numeric text. Example: "0" or "abc" shows the
        ' message and cancels, so the form stays open and its position is not saved.
        If Not IsNumeric(txtRightEdge.Text) OrElse CInt(txtRightEdge.Text) < 1 Then
            MsgBox(TL("The right edge tolerance needs to be a positive numeric value!"), MsgBoxStyle.Exclamation, TL("Invalid right edge tolerance value"))
            e.Cancel = True
            Exit Sub
        End If
        ' The position is saved only once the right-edge check has passed.
        oIni = New CIni(msSettingsPath, "Ini")
        oIni.SaveFormPosition(Me)
        oIni.Dispose()
    End Sub

End Class
