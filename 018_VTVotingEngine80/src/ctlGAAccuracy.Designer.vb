<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ctlGAAccuracy
    Inherits VTBase80.ctlBase

    'ctlGAAccuracy overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents fraCannedSettings As System.Windows.Forms.GroupBox
    Friend WithEvents lbltargetAccuracy As System.Windows.Forms.Label
    Friend WithEvents optCannedCustom As System.Windows.Forms.RadioButton
    Friend WithEvents optCannedLow As System.Windows.Forms.RadioButton
    Friend WithEvents optCannedMedium As System.Windows.Forms.RadioButton
    Friend WithEvents optCannedHigh As System.Windows.Forms.RadioButton
    Friend WithEvents fraLookup As System.Windows.Forms.GroupBox
    Friend WithEvents txtStdDeviation As System.Windows.Forms.TextBox
    Friend WithEvents lblStdDeviation As System.Windows.Forms.Label
    Friend WithEvents lblMinValues As System.Windows.Forms.Label
    Friend WithEvents txtHits As System.Windows.Forms.TextBox
    Friend WithEvents lblHits As System.Windows.Forms.Label
    Friend WithEvents txtAPR As System.Windows.Forms.TextBox
    Friend WithEvents lblAPR As System.Windows.Forms.Label
    Friend WithEvents txtHitRate As System.Windows.Forms.TextBox
    Friend WithEvents lblHitRate As System.Windows.Forms.Label
    Friend WithEvents txtProfitPerTrade As System.Windows.Forms.TextBox
    Friend WithEvents lblProfitPerTrade As System.Windows.Forms.Label
    Friend WithEvents tabSymbolType As System.Windows.Forms.TabControl
    Friend WithEvents tabBasic As System.Windows.Forms.TabPage
    Friend WithEvents tabAdvanced As System.Windows.Forms.TabPage
    Friend WithEvents txtActiveGenes As System.Windows.Forms.TextBox
    Friend WithEvents lblActiveGenes As System.Windows.Forms.Label
    Friend WithEvents txtBarsInTrade As System.Windows.Forms.TextBox
    Friend WithEvents lblBarsInTrade As System.Windows.Forms.Label
    Friend WithEvents txtWildersRisk As System.Windows.Forms.TextBox
    Friend WithEvents lblWildersRisk As System.Windows.Forms.Label
    Friend WithEvents txtExcursion As System.Windows.Forms.TextBox
    Friend WithEvents lblExcursion As System.Windows.Forms.Label
    Friend WithEvents txtSNR As System.Windows.Forms.TextBox
    Friend WithEvents lblSNR As System.Windows.Forms.Label
    'NOTE: The following procedure is required by the Component Designer
    'It can be modified using the Component Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.fraCannedSettings = New System.Windows.Forms.GroupBox
        Me.lbltargetAccuracy = New System.Windows.Forms.Label
        Me.optCannedCustom = New System.Windows.Forms.RadioButton
        Me.optCannedLow = New System.Windows.Forms.RadioButton
        Me.optCannedMedium = New System.Windows.Forms.RadioButton
        Me.optCannedHigh = New System.Windows.Forms.RadioButton
        Me.fraLookup = New System.Windows.Forms.GroupBox
        Me.tabSymbolType = New System.Windows.Forms.TabControl
        Me.tabBasic = New System.Windows.Forms.TabPage
        Me.lblStdDeviation = New System.Windows.Forms.Label
        Me.txtStdDeviation = New System.Windows.Forms.TextBox
        Me.lblProfitPerTrade = New System.Windows.Forms.Label
        Me.txtProfitPerTrade = New System.Windows.Forms.TextBox
        Me.lblHitRate = New System.Windows.Forms.Label
        Me.txtHitRate = New System.Windows.Forms.TextBox
        Me.lblAPR = New System.Windows.Forms.Label
        Me.txtAPR = New System.Windows.Forms.TextBox
        Me.lblHits = New System.Windows.Forms.Label
        Me.txtHits = New System.Windows.Forms.TextBox
        Me.tabAdvanced = New System.Windows.Forms.TabPage
        Me.txtActiveGenes = New System.Windows.Forms.TextBox
        Me.lblActiveGenes = New System.Windows.Forms.Label
        Me.txtBarsInTrade = New System.Windows.Forms.TextBox
        Me.lblBarsInTrade = New System.Windows.Forms.Label
        Me.txtWildersRisk = New System.Windows.Forms.TextBox
        Me.lblWildersRisk = New System.Windows.Forms.Label
        Me.txtExcursion = New System.Windows.Forms.TextBox
        Me.lblExcursion = New System.Windows.Forms.Label
        Me.txtSNR = New System.Windows.Forms.TextBox
        Me.lblSNR = New System.Windows.Forms.Label
        Me.lblMinValues = New System.Windows.Forms.Label
        Me.fraCannedSettings.SuspendLayout()
        Me.fraLookup.SuspendLayout()
        Me.tabSymbolType.SuspendLayout()
        Me.tabBasic.SuspendLayout()
        Me.tabAdvanced.SuspendLayout()
        Me.SuspendLayout()
        '
        'fraCannedSettings
        '
        Me.fraCannedSettings.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.fraCannedSettings.Controls.Add(Me.lbltargetAccuracy)
        Me.fraCannedSettings.Controls.Add(Me.optCannedCustom)
        Me.fraCannedSettings.Controls.Add(Me.optCannedLow)
        Me.fraCannedSettings.Controls.Add(Me.optCannedMedium)
        Me.fraCannedSettings.Controls.Add(Me.optCannedHigh)
        Me.fraCannedSettings.Location = New System.Drawing.Point(0, 0)
        Me.fraCannedSettings.Name = "fraCannedSettings"
        Me.fraCannedSettings.Size = New System.Drawing.Size(176, 188)
        Me.fraCannedSettings.TabIndex = 5
        Me.fraCannedSettings.TabStop = False
        Me.fraCannedSettings.Text = "Canned Settings"
        '
        'lbltargetAccuracy
        '
        Me.lbltargetAccuracy.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbltargetAccuracy.Location = New System.Drawing.Point(8, 20)
        Me.lbltargetAccuracy.Name = "lbltargetAccuracy"
        Me.lbltargetAccuracy.Size = New System.Drawing.Size(100, 16)
        Me.lbltargetAccuracy.TabIndex = 35
        Me.lbltargetAccuracy.Text = "Target Accuracy:"
        '
        'optCannedCustom
        '
        Me.optCannedCustom.Location = New System.Drawing.Point(8, 116)
        Me.optCannedCustom.Name = "optCannedCustom"
        Me.optCannedCustom.Size = New System.Drawing.Size(80, 16)
        Me.optCannedCustom.TabIndex = 3
        Me.optCannedCustom.Text = "Custom"
        '
        'optCannedLow
        '
        Me.optCannedLow.Location = New System.Drawing.Point(8, 92)
        Me.optCannedLow.Name = "optCannedLow"
        Me.optCannedLow.Size = New System.Drawing.Size(80, 16)
        Me.optCannedLow.TabIndex = 2
        Me.optCannedLow.Text = "Low"
        '
        'optCannedMedium
        '
        Me.optCannedMedium.Location = New System.Drawing.Point(8, 68)
        Me.optCannedMedium.Name = "optCannedMedium"
        Me.optCannedMedium.Size = New System.Drawing.Size(80, 16)
        Me.optCannedMedium.TabIndex = 1
        Me.optCannedMedium.Text = "Medium"
        '
        'optCannedHigh
        '
        Me.optCannedHigh.Location = New System.Drawing.Point(8, 44)
        Me.optCannedHigh.Name = "optCannedHigh"
        Me.optCannedHigh.Size = New System.Drawing.Size(80, 16)
        Me.optCannedHigh.TabIndex = 0
        Me.optCannedHigh.Text = "High"
        '
        'fraLookup
        '
        Me.fraLookup.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.fraLookup.Controls.Add(Me.tabSymbolType)
        Me.fraLookup.Controls.Add(Me.lblMinValues)
        Me.fraLookup.Location = New System.Drawing.Point(180, 0)
        Me.fraLookup.Name = "fraLookup"
        Me.fraLookup.Size = New System.Drawing.Size(196, 188)
        Me.fraLookup.TabIndex = 4
        Me.fraLookup.TabStop = False
        Me.fraLookup.Text = "Knowledge Base Lookup"
        '
        'tabSymbolType
        '
        Me.tabSymbolType.Controls.Add(Me.tabBasic)
        Me.tabSymbolType.Controls.Add(Me.tabAdvanced)
        Me.tabSymbolType.Location = New System.Drawing.Point(4, 36)
        Me.tabSymbolType.Name = "tabSymbolType"
        Me.tabSymbolType.SelectedIndex = 0
        Me.tabSymbolType.Size = New System.Drawing.Size(188, 148)
        Me.tabSymbolType.TabIndex = 6
        '
        'tabBasic
        '
        Me.tabBasic.Controls.Add(Me.lblStdDeviation)
        Me.tabBasic.Controls.Add(Me.txtStdDeviation)
        Me.tabBasic.Controls.Add(Me.lblProfitPerTrade)
        Me.tabBasic.Controls.Add(Me.txtProfitPerTrade)
        Me.tabBasic.Controls.Add(Me.lblHitRate)
        Me.tabBasic.Controls.Add(Me.txtHitRate)
        Me.tabBasic.Controls.Add(Me.lblAPR)
        Me.tabBasic.Controls.Add(Me.txtAPR)
        Me.tabBasic.Controls.Add(Me.lblHits)
        Me.tabBasic.Controls.Add(Me.txtHits)
        Me.tabBasic.Location = New System.Drawing.Point(4, 22)
        Me.tabBasic.Name = "tabBasic"
        Me.tabBasic.Size = New System.Drawing.Size(180, 122)
        Me.tabBasic.TabIndex = 0
        Me.tabBasic.Text = "Basic"
        '
        'lblStdDeviation
        '
        Me.lblStdDeviation.Location = New System.Drawing.Point(4, 102)
        Me.lblStdDeviation.Name = "lblStdDeviation"
        Me.lblStdDeviation.Size = New System.Drawing.Size(108, 16)
        Me.lblStdDeviation.TabIndex = 8
        Me.lblStdDeviation.Text = "Max Std. Deviation:"
        '
        'txtStdDeviation
        '
        Me.txtStdDeviation.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtStdDeviation.Location = New System.Drawing.Point(120, 100)
        Me.txtStdDeviation.MaxLength = 10
        Me.txtStdDeviation.Name = "txtStdDeviation"
        Me.txtStdDeviation.Size = New System.Drawing.Size(56, 20)
        Me.txtStdDeviation.TabIndex = 9
        '
        'lblProfitPerTrade
        '
        Me.lblProfitPerTrade.Location = New System.Drawing.Point(4, 6)
        Me.lblProfitPerTrade.Name = "lblProfitPerTrade"
        Me.lblProfitPerTrade.Size = New System.Drawing.Size(96, 16)
        Me.lblProfitPerTrade.TabIndex = 0
        Me.lblProfitPerTrade.Text = "Profit per Trade:"
        '
        'txtProfitPerTrade
        '
        Me.txtProfitPerTrade.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtProfitPerTrade.Location = New System.Drawing.Point(120, 4)
        Me.txtProfitPerTrade.MaxLength = 5
        Me.txtProfitPerTrade.Name = "txtProfitPerTrade"
        Me.txtProfitPerTrade.Size = New System.Drawing.Size(56, 20)
        Me.txtProfitPerTrade.TabIndex = 1
        '
        'lblHitRate
        '
        Me.lblHitRate.Location = New System.Drawing.Point(4, 30)
        Me.lblHitRate.Name = "lblHitRate"
        Me.lblHitRate.Size = New System.Drawing.Size(96, 16)
        Me.lblHitRate.TabIndex = 2
        Me.lblHitRate.Text = "Hit Rate:"
        '
        'txtHitRate
        '
        Me.txtHitRate.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtHitRate.Location = New System.Drawing.Point(120, 28)
        Me.txtHitRate.MaxLength = 3
        Me.txtHitRate.Name = "txtHitRate"
        Me.txtHitRate.Size = New System.Drawing.Size(56, 20)
        Me.txtHitRate.TabIndex = 3
        '
        'lblAPR
        '
        Me.lblAPR.Location = New System.Drawing.Point(4, 54)
        Me.lblAPR.Name = "lblAPR"
        Me.lblAPR.Size = New System.Drawing.Size(96, 16)
        Me.lblAPR.TabIndex = 4
        Me.lblAPR.Text = "APR:"
        '
        'txtAPR
        '
        Me.txtAPR.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtAPR.Location = New System.Drawing.Point(120, 52)
        Me.txtAPR.MaxLength = 5
        Me.txtAPR.Name = "txtAPR"
        Me.txtAPR.Size = New System.Drawing.Size(56, 20)
        Me.txtAPR.TabIndex = 5
        '
        'lblHits
        '
        Me.lblHits.Location = New System.Drawing.Point(4, 78)
        Me.lblHits.Name = "lblHits"
        Me.lblHits.Size = New System.Drawing.Size(96, 16)
        Me.lblHits.TabIndex = 6
        Me.lblHits.Text = "Hits:"
        '
        'txtHits
        '
        Me.txtHits.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtHits.Location = New System.Drawing.Point(120, 76)
        Me.txtHits.MaxLength = 5
        Me.txtHits.Name = "txtHits"
        Me.txtHits.Size = New System.Drawing.Size(56, 20)
        Me.txtHits.TabIndex = 7
        '
        'tabAdvanced
        '
        Me.tabAdvanced.Controls.Add(Me.txtActiveGenes)
        Me.tabAdvanced.Controls.Add(Me.lblActiveGenes)
        Me.tabAdvanced.Controls.Add(Me.txtBarsInTrade)
        Me.tabAdvanced.Controls.Add(Me.lblBarsInTrade)
        Me.tabAdvanced.Controls.Add(Me.txtWildersRisk)
        Me.tabAdvanced.Controls.Add(Me.lblWildersRisk)
        Me.tabAdvanced.Controls.Add(Me.txtExcursion)
        Me.tabAdvanced.Controls.Add(Me.lblExcursion)
        Me.tabAdvanced.Controls.Add(Me.txtSNR)
        Me.tabAdvanced.Controls.Add(Me.lblSNR)
        Me.tabAdvanced.Location = New System.Drawing.Point(4, 22)
        Me.tabAdvanced.Name = "tabAdvanced"
        Me.tabAdvanced.Size = New System.Drawing.Size(180, 122)
        Me.tabAdvanced.TabIndex = 1
        Me.tabAdvanced.Text = "Advanced"
        Me.tabAdvanced.Visible = False
        '
        'txtActiveGenes
        '
        Me.txtActiveGenes.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtActiveGenes.Location = New System.Drawing.Point(120, 76)
        Me.txtActiveGenes.MaxLength = 5
        Me.txtActiveGenes.Name = "txtActiveGenes"
        Me.txtActiveGenes.Size = New System.Drawing.Size(56, 20)
        Me.txtActiveGenes.TabIndex = 17
        '
        'lblActiveGenes
        '
        Me.lblActiveGenes.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblActiveGenes.Location = New System.Drawing.Point(4, 78)
        Me.lblActiveGenes.Name = "lblActiveGenes"
        Me.lblActiveGenes.Size = New System.Drawing.Size(116, 16)
        Me.lblActiveGenes.TabIndex = 1
        Me.lblActiveGenes.Text = "Active Genes:"
        '
        'txtBarsInTrade
        '
        Me.txtBarsInTrade.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtBarsInTrade.Location = New System.Drawing.Point(120, 100)
        Me.txtBarsInTrade.MaxLength = 5
        Me.txtBarsInTrade.Name = "txtBarsInTrade"
        Me.txtBarsInTrade.Size = New System.Drawing.Size(56, 20)
        Me.txtBarsInTrade.TabIndex = 19
        '
        'lblBarsInTrade
        '
        Me.lblBarsInTrade.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblBarsInTrade.Location = New System.Drawing.Point(4, 102)
        Me.lblBarsInTrade.Name = "lblBarsInTrade"
        Me.lblBarsInTrade.Size = New System.Drawing.Size(116, 16)
        Me.lblBarsInTrade.TabIndex = 18
        Me.lblBarsInTrade.Text = "Max Bars in Trade:"
        '
        'txtWildersRisk
        '
        Me.txtWildersRisk.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtWildersRisk.Location = New System.Drawing.Point(120, 52)
        Me.txtWildersRisk.MaxLength = 10
        Me.txtWildersRisk.Name = "txtWildersRisk"
        Me.txtWildersRisk.Size = New System.Drawing.Size(56, 20)
        Me.txtWildersRisk.TabIndex = 15
        '
        'lblWildersRisk
        '
        Me.lblWildersRisk.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblWildersRisk.Location = New System.Drawing.Point(4, 54)
        Me.lblWildersRisk.Name = "lblWildersRisk"
        Me.lblWildersRisk.Size = New System.Drawing.Size(124, 16)
        Me.lblWildersRisk.TabIndex = 14
        Me.lblWildersRisk.Text = "Signal vs. Wilders Risk:"
        '
        'txtExcursion
        '
        Me.txtExcursion.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtExcursion.Location = New System.Drawing.Point(120, 28)
        Me.txtExcursion.MaxLength = 10
        Me.txtExcursion.Name = "txtExcursion"
        Me.txtExcursion.Size = New System.Drawing.Size(56, 20)
        Me.txtExcursion.TabIndex = 13
        '
        'lblExcursion
        '
        Me.lblExcursion.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblExcursion.Location = New System.Drawing.Point(4, 30)
        Me.lblExcursion.Name = "lblExcursion"
        Me.lblExcursion.Size = New System.Drawing.Size(116, 16)
        Me.lblExcursion.TabIndex = 12
        Me.lblExcursion.Text = "Profit vs. Excursion:"
        '
        'txtSNR
        '
        Me.txtSNR.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtSNR.Location = New System.Drawing.Point(120, 4)
        Me.txtSNR.MaxLength = 10
        Me.txtSNR.Name = "txtSNR"
        Me.txtSNR.Size = New System.Drawing.Size(56, 20)
        Me.txtSNR.TabIndex = 11
        '
        'lblSNR
        '
        Me.lblSNR.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblSNR.Location = New System.Drawing.Point(4, 6)
        Me.lblSNR.Name = "lblSNR"
        Me.lblSNR.Size = New System.Drawing.Size(116, 16)
        Me.lblSNR.TabIndex = 10
        Me.lblSNR.Text = "Signal to Noise Ratio:"
        '
        'lblMinValues
        '
        Me.lblMinValues.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblMinValues.Location = New System.Drawing.Point(8, 20)
        Me.lblMinValues.Name = "lblMinValues"
        Me.lblMinValues.Size = New System.Drawing.Size(156, 16)
        Me.lblMinValues.TabIndex = 19
        Me.lblMinValues.Text = "Minimum Requirements:"
        '
        'ctlGAAccuracy
        '
        Me.Controls.Add(Me.fraCannedSettings)
        Me.Controls.Add(Me.fraLookup)
        Me.Name = "ctlGAAccuracy"
        Me.Size = New System.Drawing.Size(380, 192)
        Me.fraCannedSettings.ResumeLayout(False)
        Me.fraLookup.ResumeLayout(False)
        Me.tabSymbolType.ResumeLayout(False)
        Me.tabBasic.ResumeLayout(False)
        Me.tabBasic.PerformLayout()
        Me.tabAdvanced.ResumeLayout(False)
        Me.tabAdvanced.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

End Class
