' A dialog that edits two TypeGroupTraderSettings structures, the first on the Groups tab and the
' second on the ETFs tab, each built from the same CSettingsPage set of controls. The constructor
' builds both pages; Initialize must come next to fill the field lists and load the values, and
' GetSettings reads them back after the dialog closes. The field combos show captions while the
' structures store field names, and masField turns a selected index back into a name. Values are
' clamped into the controls' ranges as they are loaded.
Option Strict Off
Option Explicit On

''' <summary>
''' The GroupTrader settings of industry groups and of ETFs, one page each: the field groups are
''' sorted on and the one calculated, how many charts are plotted and how many top ones, the
''' look-back, how the members vote, and the plotting and analysis options.
''' </summary>
Friend Class frmGroupTraderSettings
    Inherits VTBase80.frmBase

    Private ReadOnly tabSettings As New TabControl With {.Left = 8, .Top = 8, .Width = 380, .Height = 330}
    Private ReadOnly cmdOK As New Button With {.Left = 232, .Top = 346, .Width = 75, .DialogResult = DialogResult.OK}
    Private ReadOnly cmdCancel As New Button With {.Left = 313, .Top = 346, .Width = 75, .DialogResult = DialogResult.Cancel}
    ''' <summary>
    ''' The field names in the order of the sort and calculate combo items, so a combo's selected
    ''' index is also an index here; filled by Initialize.
    ''' </summary>
    Private masField() As String = New String() {}
    ''' <summary>
    ''' Two pages: index 0 is the group settings, index 1 the ETF settings, matching the tab order.
    ''' </summary>
    Private ReadOnly maoPages(1) As CSettingsPage

    ''' <summary>The controls of one settings structure.</summary>
    Private Class CSettingsPage
        Public cboSort As New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList, .Left = 130, .Top = 10, .Width = 220}
        Public cboCalc As New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList, .Left = 130, .Top = 38, .Width = 220}
        Public numCharts As New NumericUpDown With {.Left = 130, .Top = 66, .Width = 70, .Maximum = 1000}
        Public numTop As New NumericUpDown With {.Left = 130, .Top = 94, .Width = 70, .Maximum = 1000}
        Public numLoopBack As New NumericUpDown With {.Left = 130, .Top = 122, .Width = 70, .Maximum = 10000}
        Public cboVoting As New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList, .Left = 130, .Top = 150, .Width = 120}
        Public numPercentage As New NumericUpDown With {.Left = 260, .Top = 150, .Width = 70, .Maximum = 100, .DecimalPlaces = 1}
        ''' <summary>
        ''' Seven check boxes, in the order of asOptions in the constructor; Initialize and ReadPage
        ''' use the same indices, so the three lists must keep one order.
        ''' </summary>
        Public achkOption(6) As CheckBox
    End Class

    Public Sub New()
        Text = TL("GroupTrader Settings")
        FormBorderStyle = FormBorderStyle.FixedDialog
        MaximizeBox = False
        MinimizeBox = False
        ClientSize = New Size(396, 378)
        cmdOK.Text = TL("OK")
        cmdCancel.Text = TL("Cancel")
        AcceptButton = cmdOK
        CancelButton = cmdCancel
        Controls.AddRange(New Control() {tabSettings, cmdOK, cmdCancel})
        ' This order sets the check boxes' indices: 0 is weighted voting and 6 is running
        ' strategies on group symbols, as ReadPage reads them back.
        Dim asOptions() As String = {"Weighted voting", "Analyze all", "Use new and reinforced", "Plot group chart", "Fast plotting", "Plot main symbol only", "Run strategies on group symbols"}
        Dim asPages() As String = {"Groups", "ETFs"}
        For nPage As Integer = 0 To 1
            Dim oPage As New CSettingsPage
            Dim oTab As New TabPage(TL(asPages(nPage)))
            ' The item index plus one is the stored voting method, so Majority is 1, All 2 and
            ' Percentage 3.
            oPage.cboVoting.Items.AddRange(New Object() {TL("Majority"), TL("All"), TL("Percentage")})
            oTab.Controls.AddRange(New Control() {Caption("Sort on:", 13), oPage.cboSort, Caption("Calculate:", 41), oPage.cboCalc, _
                Caption("Charts plotted:", 69), oPage.numCharts, Caption("Top charts:", 97), oPage.numTop, _
                Caption("Look back (bars):", 125), oPage.numLoopBack, Caption("Voting:", 153), oPage.cboVoting, oPage.numPercentage})
            For i As Integer = 0 To asOptions.Length - 1
                ' Boxes are 18 pixels apart from 180 down, so the seventh sits at 288, inside the
                ' 330-pixel tab control.
                oPage.achkOption(i) = New CheckBox With {.Text = TL(asOptions(i)), .Left = 10, .Top = 180 + 18 * i, .Width = 340, .Height = 18}
                oTab.Controls.Add(oPage.achkOption(i))
            Next
            tabSettings.TabPages.Add(oTab)
            maoPages(nPage) = oPage
        Next
    End Sub

    ''' <summary>
    ''' Labels sit in a left column 115 pixels wide; callers pass a top 3 pixels below their
    ''' control's so the text lines up with it.
    ''' </summary>
    Private Shared Function Caption(ByVal sText As String, ByVal nTop As Integer) As Label
        Return New Label With {.Text = TL(sText), .Left = 10, .Top = nTop, .Width = 115}
    End Function

    ''' <summary>Shows the settings; asField are the fields' names, asCaption what the user sees.</summary>
    Public Sub Initialize(ByVal asField() As String, ByVal asCaption() As String, ByVal nNumFields As Integer, ByVal tGroupSettings As TypeGroupTraderSettings, ByVal tETFSettings As TypeGroupTraderSettings)
        ' Only the first nNumFields names are kept, so asField and asCaption need at least that
        ' many elements; 0 gives an empty list.
        ReDim masField(nNumFields - 1)
        Array.Copy(asField, masField, nNumFields)
        For nPage As Integer = 0 To 1
            Dim oPage As CSettingsPage = maoPages(nPage)
            Dim t As TypeGroupTraderSettings = If(nPage = 0, tGroupSettings, tETFSettings)
            ' Both combos get the same captions in the same order, so index i in either one means
            ' masField(i).
            For i As Integer = 0 To nNumFields - 1
                oPage.cboSort.Items.Add(asCaption(i))
                oPage.cboCalc.Items.Add(asCaption(i))
            Next
            ' IndexOf gives -1 when the stored name is not among the fields, which leaves the
            ' combo without a selection; ReadPage then keeps the old name.
            oPage.cboSort.SelectedIndex = Array.IndexOf(masField, t.sSortField)
            oPage.cboCalc.SelectedIndex = Array.IndexOf(masField, t.sCalcField)
            ' NumericUpDown.Value throws below its minimum of 0, so negative counts load as 0.
            oPage.numCharts.Value = Math.Max(0, t.nChartsPlotted)
            oPage.numTop.Value = Math.Max(0, t.nTopCharts)
            oPage.numLoopBack.Value = Math.Max(0, t.nLoopBack)
            ' The combo index is the method minus one: a stored 3 selects index 2, Percentage,
            ' while 0 or a negative value selects Majority.
            oPage.cboVoting.SelectedIndex = Math.Max(0, CInt(t.nVotingMethod) - 1)
            ' Clamped to 0 to 100 and converted to Decimal, the control's value type; 150 loads as
            ' 100.0.
            oPage.numPercentage.Value = CDec(Math.Max(0, Math.Min(100, t.fPercentage)))
            Dim abOption() As Boolean = {t.bWeightedVoting, t.bAnalyzeAll, t.bUseNewAndReinforced, t.bPlotGroupChart, t.bFastPlotting, t.bPlotMainSymbolOnly, t.bRunStrategiesOnGroupSymbols}
            For i As Integer = 0 To abOption.Length - 1
                oPage.achkOption(i).Checked = abOption(i)
            Next
        Next
    End Sub

    ''' <summary>The settings as the user left them.</summary>
    Public Sub GetSettings(ByRef tGroupSettings As TypeGroupTraderSettings, ByRef tETFSettings As TypeGroupTraderSettings)
        ReadPage(maoPages(0), tGroupSettings)
        ReadPage(maoPages(1), tETFSettings)
    End Sub

    Private Sub ReadPage(ByVal oPage As CSettingsPage, ByRef t As TypeGroupTraderSettings)
        ' With no selection (-1) the previous field name is kept rather than indexing masField
        ' with -1.
        If oPage.cboSort.SelectedIndex >= 0 Then t.sSortField = masField(oPage.cboSort.SelectedIndex)
        If oPage.cboCalc.SelectedIndex >= 0 Then t.sCalcField = masField(oPage.cboCalc.SelectedIndex)
        t.nChartsPlotted = CInt(oPage.numCharts.Value)
        t.nTopCharts = CInt(oPage.numTop.Value)
        t.nLoopBack = CInt(oPage.numLoopBack.Value)
        ' After Initialize the voting combo always has a selection, so this gives 1 to 3, the
        ' inverse of the load.
        t.nVotingMethod = CType(oPage.cboVoting.SelectedIndex + 1, enuGroupVotingMethod)
        t.fPercentage = CSng(oPage.numPercentage.Value)
        t.bWeightedVoting = oPage.achkOption(0).Checked
        t.bAnalyzeAll = oPage.achkOption(1).Checked
        t.bUseNewAndReinforced = oPage.achkOption(2).Checked
        t.bPlotGroupChart = oPage.achkOption(3).Checked
        t.bFastPlotting = oPage.achkOption(4).Checked
        t.bPlotMainSymbolOnly = oPage.achkOption(5).Checked
        t.bRunStrategiesOnGroupSymbols = oPage.achkOption(6).Checked
    End Sub

End Class
