Partial Class frmBlockGA

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents fraSignalsPerBar As System.Windows.Forms.GroupBox
    Friend WithEvents lblSignalsPerBar As System.Windows.Forms.Label
    Friend WithEvents cmdInfo As System.Windows.Forms.Button
    Friend WithEvents fraSymbolFilter As System.Windows.Forms.GroupBox
    Friend WithEvents optSymbolFilterAll As System.Windows.Forms.RadioButton
    Friend WithEvents txtCommodityGroup As System.Windows.Forms.TextBox
    Friend WithEvents txtSymbolList As System.Windows.Forms.TextBox
    Friend WithEvents optSymbolFilterList As System.Windows.Forms.RadioButton
    Friend WithEvents optSymbolFilterCommodityGroup As System.Windows.Forms.RadioButton
    Friend WithEvents cmdEditSettings As System.Windows.Forms.Button
    Friend WithEvents lblInformationLong As System.Windows.Forms.Label
    Friend WithEvents lblInformationShort As System.Windows.Forms.Label
    Public WithEvents fraFitnessResults As System.Windows.Forms.GroupBox
    Public WithEvents txtLongs As System.Windows.Forms.TextBox
    Public WithEvents txtShorts As System.Windows.Forms.TextBox
    Public WithEvents lblShorts As System.Windows.Forms.Label
    Public WithEvents lblLongs As System.Windows.Forms.Label
    Friend WithEvents fraGAInfo As System.Windows.Forms.GroupBox
    Friend WithEvents txtRuleFilter As System.Windows.Forms.TextBox
    Friend WithEvents lblctlCurvePlot1 As System.Windows.Forms.Label
    Friend WithEvents lblctlAIEditor As System.Windows.Forms.Label
    Friend WithEvents cmdEditKBs As System.Windows.Forms.Button
    Friend WithEvents lblctlGAAccuracy As System.Windows.Forms.Label

#Region "Windows Form Designer generated code"
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.cmdCancel = New System.Windows.Forms.Button
        Me.cmdOK = New System.Windows.Forms.Button
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.fraSignalsPerBar = New System.Windows.Forms.GroupBox
        Me.lblSignalsPerBar = New System.Windows.Forms.Label
        Me.cmdInfo = New System.Windows.Forms.Button
        Me.fraSymbolFilter = New System.Windows.Forms.GroupBox
        Me.txtRuleFilter = New System.Windows.Forms.TextBox
        Me.txtSymbolList = New System.Windows.Forms.TextBox
        Me.txtCommodityGroup = New System.Windows.Forms.TextBox
        Me.optSymbolFilterList = New System.Windows.Forms.RadioButton
        Me.optSymbolFilterCommodityGroup = New System.Windows.Forms.RadioButton
        Me.optSymbolFilterAll = New System.Windows.Forms.RadioButton
        Me.fraGAInfo = New System.Windows.Forms.GroupBox
        Me.lblctlAIEditor = New System.Windows.Forms.Label
        Me.fraFitnessResults = New System.Windows.Forms.GroupBox
        Me.lblctlCurvePlot1 = New System.Windows.Forms.Label
        Me.txtLongs = New System.Windows.Forms.TextBox
        Me.txtShorts = New System.Windows.Forms.TextBox
        Me.lblShorts = New System.Windows.Forms.Label
        Me.lblLongs = New System.Windows.Forms.Label
        Me.lblInformationShort = New System.Windows.Forms.Label
        Me.lblInformationLong = New System.Windows.Forms.Label
        Me.lblctlGAAccuracy = New System.Windows.Forms.Label
        Me.cmdEditSettings = New System.Windows.Forms.Button
        Me.cmdEditKBs = New System.Windows.Forms.Button
        Me.fraSignalsPerBar.SuspendLayout()
        Me.fraSymbolFilter.SuspendLayout()
        Me.fraGAInfo.SuspendLayout()
        Me.fraFitnessResults.SuspendLayout()
        Me.SuspendLayout()
        '
        'cmdCancel
        '
        Me.cmdCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(732, 562)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(64, 24)
        Me.cmdCancel.TabIndex = 6
        Me.cmdCancel.Text = "&Cancel"
        '
        'cmdOK
        '
        Me.cmdOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdOK.Location = New System.Drawing.Point(804, 562)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(64, 24)
        Me.cmdOK.TabIndex = 7
        Me.cmdOK.Text = "&OK"
        '
        'fraSignalsPerBar
        '
        Me.fraSignalsPerBar.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.fraSignalsPerBar.Controls.Add(Me.lblSignalsPerBar)
        Me.fraSignalsPerBar.Controls.Add(Me.cmdInfo)
        Me.fraSignalsPerBar.Location = New System.Drawing.Point(680, 8)
        Me.fraSignalsPerBar.Name = "fraSignalsPerBar"
        Me.fraSignalsPerBar.Size = New System.Drawing.Size(183, 188)
        Me.fraSignalsPerBar.TabIndex = 3
        Me.fraSignalsPerBar.TabStop = False
        Me.fraSignalsPerBar.Text = "Signals / Bar / 1000 Symbols"
        '
        'lblSignalsPerBar
        '
        Me.lblSignalsPerBar.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblSignalsPerBar.Location = New System.Drawing.Point(8, 20)
        Me.lblSignalsPerBar.Name = "lblSignalsPerBar"
        Me.lblSignalsPerBar.Size = New System.Drawing.Size(167, 120)
        Me.lblSignalsPerBar.TabIndex = 0
        '
        'cmdInfo
        '
        Me.cmdInfo.Location = New System.Drawing.Point(12, 156)
        Me.cmdInfo.Name = "cmdInfo"
        Me.cmdInfo.Size = New System.Drawing.Size(64, 24)
        Me.cmdInfo.TabIndex = 0
        Me.cmdInfo.Text = "&Update"
        '
        'fraSymbolFilter
        '
        Me.fraSymbolFilter.Controls.Add(Me.txtRuleFilter)
        Me.fraSymbolFilter.Controls.Add(Me.txtSymbolList)
        Me.fraSymbolFilter.Controls.Add(Me.txtCommodityGroup)
        Me.fraSymbolFilter.Controls.Add(Me.optSymbolFilterList)
        Me.fraSymbolFilter.Controls.Add(Me.optSymbolFilterCommodityGroup)
        Me.fraSymbolFilter.Controls.Add(Me.optSymbolFilterAll)
        Me.fraSymbolFilter.Location = New System.Drawing.Point(5, 8)
        Me.fraSymbolFilter.Name = "fraSymbolFilter"
        Me.fraSymbolFilter.Size = New System.Drawing.Size(208, 188)
        Me.fraSymbolFilter.TabIndex = 0
        Me.fraSymbolFilter.TabStop = False
        Me.fraSymbolFilter.Text = "Generate Signals for:"
        '
        'txtRuleFilter
        '
        Me.txtRuleFilter.Location = New System.Drawing.Point(8, 160)
        Me.txtRuleFilter.MaxLength = 6
        Me.txtRuleFilter.Name = "txtRuleFilter"
        Me.txtRuleFilter.Size = New System.Drawing.Size(68, 20)
        Me.txtRuleFilter.TabIndex = 5
        Me.txtRuleFilter.Visible = False
        '
        'txtSymbolList
        '
        Me.txtSymbolList.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtSymbolList.Location = New System.Drawing.Point(136, 56)
        Me.txtSymbolList.Multiline = True
        Me.txtSymbolList.Name = "txtSymbolList"
        Me.txtSymbolList.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.txtSymbolList.Size = New System.Drawing.Size(64, 124)
        Me.txtSymbolList.TabIndex = 4
        Me.txtSymbolList.WordWrap = False
        '
        'txtCommodityGroup
        '
        Me.txtCommodityGroup.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtCommodityGroup.Location = New System.Drawing.Point(136, 32)
        Me.txtCommodityGroup.Name = "txtCommodityGroup"
        Me.txtCommodityGroup.Size = New System.Drawing.Size(64, 20)
        Me.txtCommodityGroup.TabIndex = 2
        '
        'optSymbolFilterList
        '
        Me.optSymbolFilterList.Location = New System.Drawing.Point(8, 56)
        Me.optSymbolFilterList.Name = "optSymbolFilterList"
        Me.optSymbolFilterList.Size = New System.Drawing.Size(124, 16)
        Me.optSymbolFilterList.TabIndex = 3
        Me.optSymbolFilterList.Text = "Specific Symbols:"
        '
        'optSymbolFilterCommodityGroup
        '
        Me.optSymbolFilterCommodityGroup.Location = New System.Drawing.Point(8, 36)
        Me.optSymbolFilterCommodityGroup.Name = "optSymbolFilterCommodityGroup"
        Me.optSymbolFilterCommodityGroup.Size = New System.Drawing.Size(124, 16)
        Me.optSymbolFilterCommodityGroup.TabIndex = 1
        Me.optSymbolFilterCommodityGroup.Text = "Commodity Group:"
        '
        'optSymbolFilterAll
        '
        Me.optSymbolFilterAll.Location = New System.Drawing.Point(8, 16)
        Me.optSymbolFilterAll.Name = "optSymbolFilterAll"
        Me.optSymbolFilterAll.Size = New System.Drawing.Size(132, 16)
        Me.optSymbolFilterAll.TabIndex = 0
        Me.optSymbolFilterAll.Text = "All Symbols"
        '
        'fraGAInfo
        '
        Me.fraGAInfo.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.fraGAInfo.Controls.Add(Me.lblctlAIEditor)
        Me.fraGAInfo.Controls.Add(Me.fraFitnessResults)
        Me.fraGAInfo.Controls.Add(Me.lblInformationShort)
        Me.fraGAInfo.Controls.Add(Me.lblInformationLong)
        Me.fraGAInfo.Location = New System.Drawing.Point(5, 196)
        Me.fraGAInfo.Name = "fraGAInfo"
        Me.fraGAInfo.Size = New System.Drawing.Size(859, 361)
        Me.fraGAInfo.TabIndex = 4
        Me.fraGAInfo.TabStop = False
        Me.fraGAInfo.Text = "GA Information"
        '
        'lblctlAIEditor
        '
        Me.lblctlAIEditor.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblctlAIEditor.Location = New System.Drawing.Point(8, 120)
        Me.lblctlAIEditor.Name = "lblctlAIEditor"
        Me.lblctlAIEditor.Size = New System.Drawing.Size(448, 232)
        Me.lblctlAIEditor.TabIndex = 58
        Me.lblctlAIEditor.Text = "lblctlAIEditor"
        Me.lblctlAIEditor.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.lblctlAIEditor.Visible = False
        '
        'fraFitnessResults
        '
        Me.fraFitnessResults.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.fraFitnessResults.BackColor = System.Drawing.SystemColors.Control
        Me.fraFitnessResults.Controls.Add(Me.lblctlCurvePlot1)
        Me.fraFitnessResults.Controls.Add(Me.txtLongs)
        Me.fraFitnessResults.Controls.Add(Me.txtShorts)
        Me.fraFitnessResults.Controls.Add(Me.lblShorts)
        Me.fraFitnessResults.Controls.Add(Me.lblLongs)
        Me.fraFitnessResults.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.fraFitnessResults.ForeColor = System.Drawing.SystemColors.ControlText
        Me.fraFitnessResults.Location = New System.Drawing.Point(460, 116)
        Me.fraFitnessResults.Name = "fraFitnessResults"
        Me.fraFitnessResults.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.fraFitnessResults.Size = New System.Drawing.Size(388, 236)
        Me.fraFitnessResults.TabIndex = 56
        Me.fraFitnessResults.TabStop = False
        Me.fraFitnessResults.Text = "Fitness Results"
        '
        'lblctlCurvePlot1
        '
        Me.lblctlCurvePlot1.Location = New System.Drawing.Point(4, 16)
        Me.lblctlCurvePlot1.Name = "lblctlCurvePlot1"
        Me.lblctlCurvePlot1.Size = New System.Drawing.Size(380, 216)
        Me.lblctlCurvePlot1.TabIndex = 26
        Me.lblctlCurvePlot1.Text = "ctlCurvePlot1"
        Me.lblctlCurvePlot1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.lblctlCurvePlot1.Visible = False
        '
        'txtLongs
        '
        Me.txtLongs.AcceptsReturn = True
        Me.txtLongs.BackColor = System.Drawing.SystemColors.Window
        Me.txtLongs.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtLongs.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtLongs.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtLongs.Location = New System.Drawing.Point(520, 56)
        Me.txtLongs.MaxLength = 0
        Me.txtLongs.Multiline = True
        Me.txtLongs.Name = "txtLongs"
        Me.txtLongs.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtLongs.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtLongs.Size = New System.Drawing.Size(160, 65)
        Me.txtLongs.TabIndex = 9
        '
        'txtShorts
        '
        Me.txtShorts.AcceptsReturn = True
        Me.txtShorts.BackColor = System.Drawing.SystemColors.Window
        Me.txtShorts.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtShorts.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtShorts.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtShorts.Location = New System.Drawing.Point(520, 144)
        Me.txtShorts.MaxLength = 0
        Me.txtShorts.Multiline = True
        Me.txtShorts.Name = "txtShorts"
        Me.txtShorts.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtShorts.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtShorts.Size = New System.Drawing.Size(168, 65)
        Me.txtShorts.TabIndex = 10
        '
        'lblShorts
        '
        Me.lblShorts.BackColor = System.Drawing.SystemColors.Control
        Me.lblShorts.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblShorts.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblShorts.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblShorts.Location = New System.Drawing.Point(520, 128)
        Me.lblShorts.Name = "lblShorts"
        Me.lblShorts.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblShorts.Size = New System.Drawing.Size(73, 17)
        Me.lblShorts.TabIndex = 24
        Me.lblShorts.Text = "Shorts"
        '
        'lblLongs
        '
        Me.lblLongs.BackColor = System.Drawing.SystemColors.Control
        Me.lblLongs.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblLongs.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblLongs.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblLongs.Location = New System.Drawing.Point(520, 40)
        Me.lblLongs.Name = "lblLongs"
        Me.lblLongs.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblLongs.Size = New System.Drawing.Size(73, 17)
        Me.lblLongs.TabIndex = 23
        Me.lblLongs.Text = "Longs"
        '
        'lblInformationShort
        '
        Me.lblInformationShort.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.lblInformationShort.Location = New System.Drawing.Point(384, 12)
        Me.lblInformationShort.Name = "lblInformationShort"
        Me.lblInformationShort.Size = New System.Drawing.Size(468, 104)
        Me.lblInformationShort.TabIndex = 55
        '
        'lblInformationLong
        '
        Me.lblInformationLong.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.lblInformationLong.Location = New System.Drawing.Point(8, 16)
        Me.lblInformationLong.Name = "lblInformationLong"
        Me.lblInformationLong.Size = New System.Drawing.Size(515, 100)
        Me.lblInformationLong.TabIndex = 54
        '
        'lblctlGAAccuracy
        '
        Me.lblctlGAAccuracy.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblctlGAAccuracy.Location = New System.Drawing.Point(211, 8)
        Me.lblctlGAAccuracy.Name = "lblctlGAAccuracy"
        Me.lblctlGAAccuracy.Size = New System.Drawing.Size(467, 188)
        Me.lblctlGAAccuracy.TabIndex = 59
        Me.lblctlGAAccuracy.Text = "lblctlGAAccuracy"
        Me.lblctlGAAccuracy.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.lblctlGAAccuracy.Visible = False
        '
        'cmdEditSettings
        '
        Me.cmdEditSettings.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdEditSettings.Location = New System.Drawing.Point(659, 563)
        Me.cmdEditSettings.Name = "cmdEditSettings"
        Me.cmdEditSettings.Size = New System.Drawing.Size(64, 24)
        Me.cmdEditSettings.TabIndex = 5
        Me.cmdEditSettings.Text = "&Settings"
        '
        'cmdEditKBs
        '
        Me.cmdEditKBs.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdEditKBs.Location = New System.Drawing.Point(396, 563)
        Me.cmdEditKBs.Name = "cmdEditKBs"
        Me.cmdEditKBs.Size = New System.Drawing.Size(64, 24)
        Me.cmdEditKBs.TabIndex = 9
        Me.cmdEditKBs.Text = "&Edit KBs"
        Me.cmdEditKBs.Visible = False
        '
        'frmBlockGA
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(873, 591)
        Me.Controls.Add(Me.cmdEditKBs)
        Me.Controls.Add(Me.cmdEditSettings)
        Me.Controls.Add(Me.fraGAInfo)
        Me.Controls.Add(Me.fraSymbolFilter)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.lblctlGAAccuracy)
        Me.Controls.Add(Me.fraSignalsPerBar)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmBlockGA"
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.Text = "Genetic Algorithm"
        Me.fraSignalsPerBar.ResumeLayout(False)
        Me.fraSymbolFilter.ResumeLayout(False)
        Me.fraSymbolFilter.PerformLayout()
        Me.fraGAInfo.ResumeLayout(False)
        Me.fraFitnessResults.ResumeLayout(False)
        Me.fraFitnessResults.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
#End Region

End Class
