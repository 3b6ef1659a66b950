<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmToDoList
    Inherits VTBase80.frmBase

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents tabMain As System.Windows.Forms.TabControl
    Friend WithEvents tabStrategies As System.Windows.Forms.TabPage
    Friend WithEvents tabTestSettings As System.Windows.Forms.TabPage
    Friend WithEvents cmdOK As System.Windows.Forms.Button

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(frmToDoList))
        Me.tabMain = New System.Windows.Forms.TabControl
        Me.tabEODActions = New System.Windows.Forms.TabPage
        Me.lblctlEODActions = New System.Windows.Forms.Label
        Me.tabRTActions = New System.Windows.Forms.TabPage
        Me.lblctlRTActions = New System.Windows.Forms.Label
        Me.tabStrategies = New System.Windows.Forms.TabPage
        Me.lblctlStrategySelector = New System.Windows.Forms.Label
        Me.tabTestSettings = New System.Windows.Forms.TabPage
        Me.lblctlTestSettings = New System.Windows.Forms.Label
        Me.cmdOK = New System.Windows.Forms.Button
        Me.tabMain.SuspendLayout()
        Me.tabEODActions.SuspendLayout()
        Me.tabRTActions.SuspendLayout()
        Me.tabStrategies.SuspendLayout()
        Me.tabTestSettings.SuspendLayout()
        Me.SuspendLayout()
        '
        'tabMain
        '
        Me.tabMain.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                            Or System.Windows.Forms.AnchorStyles.Left) _
                            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tabMain.Controls.Add(Me.tabEODActions)
        Me.tabMain.Controls.Add(Me.tabRTActions)
        Me.tabMain.Controls.Add(Me.tabStrategies)
        Me.tabMain.Controls.Add(Me.tabTestSettings)
        Me.tabMain.Location = New System.Drawing.Point(4, 8)
        Me.tabMain.Name = "tabMain"
        Me.tabMain.SelectedIndex = 0
        Me.tabMain.Size = New System.Drawing.Size(396, 344)
        Me.tabMain.TabIndex = 0
        '
        'tabEODActions
        '
        Me.tabEODActions.Controls.Add(Me.lblctlEODActions)
        Me.tabEODActions.Location = New System.Drawing.Point(4, 22)
        Me.tabEODActions.Name = "tabEODActions"
        Me.tabEODActions.Size = New System.Drawing.Size(388, 318)
        Me.tabEODActions.TabIndex = 0
        Me.tabEODActions.Text = "Actions"
        '
        'lblctlEODActions
        '
        Me.lblctlEODActions.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblctlEODActions.Location = New System.Drawing.Point(0, 0)
        Me.lblctlEODActions.Name = "lblctlEODActions"
        Me.lblctlEODActions.Size = New System.Drawing.Size(388, 318)
        Me.lblctlEODActions.TabIndex = 1
        Me.lblctlEODActions.Text = "ctlEODActions"
        Me.lblctlEODActions.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.lblctlEODActions.Visible = False
        '
        'tabRTActions
        '
        Me.tabRTActions.Controls.Add(Me.lblctlRTActions)
        Me.tabRTActions.Location = New System.Drawing.Point(4, 22)
        Me.tabRTActions.Name = "tabRTActions"
        Me.tabRTActions.Size = New System.Drawing.Size(388, 318)
        Me.tabRTActions.TabIndex = 3
        Me.tabRTActions.Text = "Actions"
        '
        'lblctlRTActions
        '
        Me.lblctlRTActions.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblctlRTActions.Location = New System.Drawing.Point(0, 0)
        Me.lblctlRTActions.Name = "lblctlRTActions"
        Me.lblctlRTActions.Size = New System.Drawing.Size(388, 318)
        Me.lblctlRTActions.TabIndex = 1
        Me.lblctlRTActions.Text = "ctlRTActions"
        Me.lblctlRTActions.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.lblctlRTActions.Visible = False
        '
        'tabStrategies
        '
        Me.tabStrategies.Controls.Add(Me.lblctlStrategySelector)
        Me.tabStrategies.Location = New System.Drawing.Point(4, 22)
        Me.tabStrategies.Name = "tabStrategies"
        Me.tabStrategies.Size = New System.Drawing.Size(388, 318)
        Me.tabStrategies.TabIndex = 1
        Me.tabStrategies.Text = "Strategies"
        '
        'lblctlStrategySelector
        '
        Me.lblctlStrategySelector.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblctlStrategySelector.Location = New System.Drawing.Point(0, 0)
        Me.lblctlStrategySelector.Name = "lblctlStrategySelector"
        Me.lblctlStrategySelector.Size = New System.Drawing.Size(388, 318)
        Me.lblctlStrategySelector.TabIndex = 1
        Me.lblctlStrategySelector.Text = "ctlStrategySelector"
        Me.lblctlStrategySelector.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.lblctlStrategySelector.Visible = False
        '
        'tabTestSettings
        '
        Me.tabTestSettings.Controls.Add(Me.lblctlTestSettings)
        Me.tabTestSettings.Location = New System.Drawing.Point(4, 22)
        Me.tabTestSettings.Name = "tabTestSettings"
        Me.tabTestSettings.Size = New System.Drawing.Size(388, 318)
        Me.tabTestSettings.TabIndex = 2
        Me.tabTestSettings.Text = "Test Settings"
        '
        'lblctlTestSettings
        '
        Me.lblctlTestSettings.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblctlTestSettings.Location = New System.Drawing.Point(0, 0)
        Me.lblctlTestSettings.Name = "lblctlTestSettings"
        Me.lblctlTestSettings.Size = New System.Drawing.Size(388, 318)
        Me.lblctlTestSettings.TabIndex = 1
        Me.lblctlTestSettings.Text = "ctlTestSettings"
        Me.lblctlTestSettings.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.lblctlTestSettings.Visible = False
        '
        'cmdOK
        '
        Me.cmdOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdOK.Location = New System.Drawing.Point(336, 356)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(64, 24)
        Me.cmdOK.TabIndex = 4
        Me.cmdOK.Text = "&OK"
        '
        'frmToDoList
        '
        Me.AcceptButton = Me.cmdOK
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(406, 395)
        Me.Controls.Add(Me.tabMain)
        Me.Controls.Add(Me.cmdOK)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(412, 420)
        Me.Name = "frmToDoList"
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.Text = "Edit Strategy Settings"
        Me.tabMain.ResumeLayout(False)
        Me.tabEODActions.ResumeLayout(False)
        Me.tabRTActions.ResumeLayout(False)
        Me.tabStrategies.ResumeLayout(False)
        Me.tabTestSettings.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents tabEODActions As System.Windows.Forms.TabPage
    Friend WithEvents tabRTActions As System.Windows.Forms.TabPage
    Friend WithEvents lblctlEODActions As System.Windows.Forms.Label
    Friend WithEvents lblctlRTActions As System.Windows.Forms.Label
    Friend WithEvents lblctlStrategySelector As System.Windows.Forms.Label
    Friend WithEvents lblctlTestSettings As System.Windows.Forms.Label

End Class
