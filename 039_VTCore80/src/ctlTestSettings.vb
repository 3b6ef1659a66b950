''' <summary>
''' The test settings of the profile's strategies (the strategy manager keeps them): the back test
''' period (floating, a number of bars, or fixed dates) and forward test, how profit is counted
''' (per share or percent) with slippage and commissions, and the optimization choices.
''' </summary>
Friend Class ctlTestSettings
    Inherits VTBase80.ctlBase

    Private moVote As VTVotingEngine80.CStrategyManager
    ''' <summary>
    ''' Filled by LoadTestSettings and handed back to SaveTestSettings; this control never edits it
    ''' itself.
    ''' </summary>
    Private moFixedPeriod As VTUtility80.CPeriod
    ''' <summary>
    ''' Upper limit for a floating back test; 0 or less turns that check off in SaveSettings.
    ''' </summary>
    Private mnNumBarsLoaded As Integer
    ''' <summary>
    ''' True while Initialize writes the loaded values, so Setting_Changed does not count them as
    ''' user edits.
    ''' </summary>
    Private mbLoading As Boolean
    Private mbDirty As Boolean

    Private ReadOnly moTable As New TableLayoutPanel With {.Dock = DockStyle.Fill, .ColumnCount = 2, .AutoScroll = True}
    Private ReadOnly optFloating As New RadioButton With {.AutoSize = True}
    Private ReadOnly optFixed As New RadioButton With {.AutoSize = True}
    Private ReadOnly txtBackTest As New TextBox With {.Name = "txtBackTest", .Width = 80}
    Private ReadOnly txtForwardTest As New TextBox With {.Name = "txtForwardTest", .Width = 80}
    Private ReadOnly dtpStart As New DateTimePicker With {.Format = DateTimePickerFormat.Short, .Width = 110}
    Private ReadOnly dtpEnd As New DateTimePicker With {.Format = DateTimePickerFormat.Short, .Width = 110}
    Private ReadOnly cmbProfit As New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList, .Width = 120}
    Private ReadOnly txtSlippage As New TextBox With {.Name = "txtSlippage", .Width = 80}
    Private ReadOnly txtEntryCommission As New TextBox With {.Name = "txtEntryCommission", .Width = 80}
    Private ReadOnly txtExitCommission As New TextBox With {.Name = "txtExitCommission", .Width = 80}
    Private ReadOnly chkDontOptimize As New CheckBox With {.AutoSize = True}
    Private ReadOnly chkOptimizedBackTest As New CheckBox With {.AutoSize = True}
    ''' <summary>
    ''' AddRow creates these labels, in row order, for rows without a left control: 0 start date, 1
    ''' end date, 2 forward test, 3 profit, 4 slippage, 5 entry commission, 6 exit commission.
    ''' TranslateForm indexes them by these positions, so inserting such a row shifts them.
    ''' </summary>
    Private ReadOnly colLabels As New List(Of Label)

    Public Sub New()
        Controls.Add(moTable)
        AddRow(optFloating, txtBackTest)
        AddRow(optFixed, Nothing)
        AddRow(Nothing, dtpStart)
        AddRow(Nothing, dtpEnd)
        AddRow(Nothing, txtForwardTest)
        AddRow(Nothing, cmbProfit)
        AddRow(Nothing, txtSlippage)
        AddRow(Nothing, txtEntryCommission)
        AddRow(Nothing, txtExitCommission)
        AddRow(chkDontOptimize, Nothing)
        AddRow(chkOptimizedBackTest, Nothing)
        ' TextChanged covers typing in the boxes and value changes of the date pickers; the
        ' CheckedChanged and SelectedIndexChanged handlers below catch the rest.
        For Each oControl As Control In New Control() {optFloating, optFixed, txtBackTest, txtForwardTest, dtpStart, dtpEnd, cmbProfit, txtSlippage, txtEntryCommission, txtExitCommission, chkDontOptimize, chkOptimizedBackTest}
            AddHandler oControl.TextChanged, AddressOf Setting_Changed
        Next
        ' optFixed needs no handler: both radio buttons sit in moTable, so ticking one unticks the
        ' other, and optFloating's CheckedChanged fires either way.
        AddHandler optFloating.CheckedChanged, AddressOf Setting_Changed
        AddHandler chkDontOptimize.CheckedChanged, AddressOf Setting_Changed
        AddHandler chkOptimizedBackTest.CheckedChanged, AddressOf Setting_Changed
        AddHandler cmbProfit.SelectedIndexChanged, AddressOf Setting_Changed
    End Sub

    ''' <summary>
    ''' Each call fills one two-column row. A missing right control becomes an empty Label, so the
    ''' next row still starts in the left column.
    ''' </summary>
    Private Sub AddRow(ByVal oLeft As Control, ByVal oRight As Control)
        If oLeft Is Nothing Then
            oLeft = New Label With {.AutoSize = True}
            colLabels.Add(CType(oLeft, Label))
        End If
        moTable.Controls.Add(oLeft)
        moTable.Controls.Add(If(oRight, New Label))
    End Sub

    Protected Overrides Sub TranslateForm()
        optFloating.Text = TL("Floating back test (bars):")
        optFixed.Text = TL("Fixed back test")
        colLabels(0).Text = TL("Start date:")
        colLabels(1).Text = TL("End date:")
        colLabels(2).Text = TL("Forward test (bars):")
        colLabels(3).Text = TL("Profit:")
        colLabels(4).Text = TL("Slippage:")
        colLabels(5).Text = TL("Entry commission:")
        colLabels(6).Text = TL("Exit commission:")
        chkDontOptimize.Text = TL("Don't test open positions")
        chkOptimizedBackTest.Text = TL("Dynamic back test")
        ' The list is filled again when the control loads (ctlBase.OnLoad), after Initialize chose
        ' the saved method: the choice is kept, and the filling is no change of the user's.
        Dim nProfit As Integer = cmbProfit.SelectedIndex, bDirty As Boolean = mbDirty
        ' Clear sets SelectedIndex to -1 and raises SelectedIndexChanged, which marks the settings
        ' dirty; the saved flag is restored for that reason. A saved index of -1, from before any
        ' Initialize, is restored as it is.
        cmbProfit.Items.Clear()
        cmbProfit.Items.AddRange(New Object() {TL("Per share (net)"), TL("Percent")})
        cmbProfit.SelectedIndex = nProfit
        mbDirty = bDirty
    End Sub

    ''' <summary>
    ''' Shows the strategy manager's test settings; a floating back test may not be longer than the
    ''' bars loaded (nNumBarsLoaded).
    ''' </summary>
    Public Sub Initialize(ByVal oVote As VTVotingEngine80.CStrategyManager, ByVal oTradePeriodPC As INSTradePeriodPC, ByVal nNumBarsLoaded As Integer, ByVal bEOD As Boolean)
        Dim bFloating, bDontOptimize, bOptimizedBackTest As Boolean
        Dim nBackTest, nForwardTest As Integer
        Dim dStart, dEnd As Date
        Dim nProfit As enuCalculationMethod
        Dim fSlippage, fEntry, fExit As Single

        moVote = oVote
        mnNumBarsLoaded = nNumBarsLoaded
        ' TranslateForm runs first so cmbProfit holds its two entries before an index is set;
        ' index 1 on an empty list would throw.
        TranslateForm()
        moVote.LoadTestSettings(bFloating, nBackTest, nForwardTest, moFixedPeriod, dStart, dEnd, nProfit, fSlippage, fEntry, fExit, bDontOptimize, bOptimizedBackTest)
        mbLoading = True
        optFloating.Checked = bFloating
        optFixed.Checked = Not bFloating
        txtBackTest.Text = CStr(nBackTest)
        txtForwardTest.Text = CStr(nForwardTest)
        ' DateTimePicker throws if a loaded date lies outside its MinDate to MaxDate range.
        dtpStart.Value = dStart
        dtpEnd.Value = dEnd
        ' Percent maps to index 1; every other method shows as index 0, Per share (net).
        cmbProfit.SelectedIndex = CInt(IIf(nProfit = enuCalculationMethod.enuCalculationMethodPercent, 1, 0))
        txtSlippage.Text = CStr(fSlippage)
        txtEntryCommission.Text = CStr(fEntry)
        txtExitCommission.Text = CStr(fExit)
        chkDontOptimize.Checked = bDontOptimize
        chkOptimizedBackTest.Checked = bOptimizedBackTest
        mbLoading = False
        ' Cleared last, after every assignment, so the freshly loaded form counts as unchanged.
        mbDirty = False
    End Sub

    Private Sub Setting_Changed(ByVal sender As Object, ByVal e As EventArgs)
        If Not mbLoading Then mbDirty = True
    End Sub

    ''' <summary>
    ''' True when a setting changed since Initialize or the last save.
    ''' </summary>
    Public ReadOnly Property Dirty() As Boolean
        Get
            Return mbDirty
        End Get
    End Property

    ''' <summary>
    ''' Checks the settings and gives them to the strategy manager; a bad value gives its message
    ''' and saves nothing (False).
    ''' </summary>
    Public Function SaveSettings() As Boolean
        Dim nBackTest, nForwardTest As Integer
        Dim fSlippage, fEntry, fExit As Single

        ' The bar count is checked even when a fixed back test is chosen, so this box must always
        ' hold a whole number of 1 or more.
        If Not Integer.TryParse(txtBackTest.Text, nBackTest) OrElse nBackTest < 1 Then
            MsgBox(TL("Please enter the number of back test bars (1 or more)."), MsgBoxStyle.Exclamation, TL("Invalid value"))
            Return False
        End If
        ' Example: floating, with 500 typed and 300 bars loaded, is refused with a message naming
        ' 300; with 0 bars loaded, any count passes.
        If optFloating.Checked AndAlso mnNumBarsLoaded > 0 AndAlso nBackTest > mnNumBarsLoaded Then
            MsgBox(TL("The back test cannot be longer than the %1 bars loaded.", mnNumBarsLoaded), MsgBoxStyle.Exclamation, TL("Invalid value"))
            Return False
        End If
        ' Zero forward test bars is allowed.
        If Not Integer.TryParse(txtForwardTest.Text, nForwardTest) OrElse nForwardTest < 0 Then
            MsgBox(TL("Please enter the number of forward test bars (0 or more)."), MsgBoxStyle.Exclamation, TL("Invalid value"))
            Return False
        End If
        ' Only a fixed period checks dates, and an end equal to the start is refused as well.
        If optFixed.Checked AndAlso dtpEnd.Value <= dtpStart.Value Then
            MsgBox(TL("The back test has to end after it starts."), MsgBoxStyle.Exclamation, TL("Invalid value"))
            Return False
        End If
        ' Single.TryParse reads the current culture's number format. A negative or unparsable
        ' value in any of the three fields stops the save.
        If Not Single.TryParse(txtSlippage.Text, fSlippage) OrElse Not Single.TryParse(txtEntryCommission.Text, fEntry) OrElse Not Single.TryParse(txtExitCommission.Text, fExit) OrElse fSlippage < 0 OrElse fEntry < 0 OrElse fExit < 0 Then
            MsgBox(TL("Please enter slippage and commissions as numbers of 0 or more."), MsgBoxStyle.Exclamation, TL("Invalid value"))
            Return False
        End If

        ' Index 1 sends Percent and anything else sends Net; the dates and moFixedPeriod are
        ' passed whichever option is chosen.
        moVote.SaveTestSettings(optFloating.Checked, nBackTest, nForwardTest, moFixedPeriod, dtpStart.Value, dtpEnd.Value, CType(IIf(cmbProfit.SelectedIndex = 1, enuCalculationMethod.enuCalculationMethodPercent, enuCalculationMethod.enuCalculationMethodNet), enuCalculationMethod), fSlippage, fEntry, fExit, chkDontOptimize.Checked, chkOptimizedBackTest.Checked)
        ' Cleared only after a successful save; each failed check above returns with the flag as
        ' it was.
        mbDirty = False
        Return True
    End Function

End Class
