<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> Partial Class frmSeasonalitySettings
    Inherits VTBase80.frmBase

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.lblAbove = New System.Windows.Forms.Label
        Me.cmdColorDownBelow = New System.Windows.Forms.Button
        Me.lblColorDownBelow = New System.Windows.Forms.Label
        Me.lblColorUp = New System.Windows.Forms.Label
        Me.cmdColorUp = New System.Windows.Forms.Button
        Me.lblUp = New System.Windows.Forms.Label
        Me.lblColorDown = New System.Windows.Forms.Label
        Me.cmdColorDown = New System.Windows.Forms.Button
        Me.lblDown = New System.Windows.Forms.Label
        Me.lblColorUpAbove = New System.Windows.Forms.Label
        Me.cmdColorUpAbove = New System.Windows.Forms.Button
        Me.lblBelow = New System.Windows.Forms.Label
        Me.fraColorSettings = New System.Windows.Forms.GroupBox
        Me.cmdOK = New System.Windows.Forms.Button
        Me.cmdCancel = New System.Windows.Forms.Button
        Me.fraThreshold = New System.Windows.Forms.GroupBox
        Me.lblPerc2 = New System.Windows.Forms.Label
        Me.lblPerc1 = New System.Windows.Forms.Label
        Me.txtThresholdDirectional = New System.Windows.Forms.TextBox
        Me.txtThresholdAvg = New System.Windows.Forms.TextBox
        Me.lblThresholdDirectional = New System.Windows.Forms.Label
        Me.lblThresholdAvg = New System.Windows.Forms.Label
        Me.ColorDialog1 = New System.Windows.Forms.ColorDialog
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.cmbYearEnd = New System.Windows.Forms.ComboBox
        Me.cmbYearStart = New System.Windows.Forms.ComboBox
        Me.lblYearEnd = New System.Windows.Forms.Label
        Me.lblYearStart = New System.Windows.Forms.Label
        Me.fraRange = New System.Windows.Forms.GroupBox
        Me.fraStatistics = New System.Windows.Forms.GroupBox
        Me.chkStats = New System.Windows.Forms.CheckBox
        Me.fraColorSettings.SuspendLayout()
        Me.fraThreshold.SuspendLayout()
        Me.fraRange.SuspendLayout()
        Me.fraStatistics.SuspendLayout()
        Me.SuspendLayout()
        '
        'lblAbove
        '
        Me.lblAbove.AutoSize = True
        Me.lblAbove.Location = New System.Drawing.Point(188, 19)
        Me.lblAbove.Name = "lblAbove"
        Me.lblAbove.Size = New System.Drawing.Size(88, 13)
        Me.lblAbove.TabIndex = 1
        Me.lblAbove.Text = "Above Threshold"
        '
        'cmdColorDownBelow
        '
        Me.cmdColorDownBelow.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdColorDownBelow.Location = New System.Drawing.Point(275, 64)
        Me.cmdColorDownBelow.Name = "cmdColorDownBelow"
        Me.cmdColorDownBelow.Size = New System.Drawing.Size(22, 22)
        Me.cmdColorDownBelow.TabIndex = 11
        Me.cmdColorDownBelow.Text = "..."
        '
        'lblColorDownBelow
        '
        Me.lblColorDownBelow.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblColorDownBelow.Location = New System.Drawing.Point(191, 67)
        Me.lblColorDownBelow.Name = "lblColorDownBelow"
        Me.lblColorDownBelow.Size = New System.Drawing.Size(77, 19)
        Me.lblColorDownBelow.TabIndex = 10
        '
        'lblColorUp
        '
        Me.lblColorUp.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblColorUp.Location = New System.Drawing.Point(55, 45)
        Me.lblColorUp.Name = "lblColorUp"
        Me.lblColorUp.Size = New System.Drawing.Size(77, 19)
        Me.lblColorUp.TabIndex = 3
        '
        'cmdColorUp
        '
        Me.cmdColorUp.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdColorUp.Location = New System.Drawing.Point(139, 42)
        Me.cmdColorUp.Name = "cmdColorUp"
        Me.cmdColorUp.Size = New System.Drawing.Size(22, 22)
        Me.cmdColorUp.TabIndex = 4
        Me.cmdColorUp.Text = "..."
        '
        'lblUp
        '
        Me.lblUp.AutoSize = True
        Me.lblUp.Location = New System.Drawing.Point(6, 46)
        Me.lblUp.Name = "lblUp"
        Me.lblUp.Size = New System.Drawing.Size(24, 13)
        Me.lblUp.TabIndex = 2
        Me.lblUp.Text = "Up:"
        '
        'lblColorDown
        '
        Me.lblColorDown.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblColorDown.Location = New System.Drawing.Point(55, 67)
        Me.lblColorDown.Name = "lblColorDown"
        Me.lblColorDown.Size = New System.Drawing.Size(77, 19)
        Me.lblColorDown.TabIndex = 8
        '
        'cmdColorDown
        '
        Me.cmdColorDown.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdColorDown.Location = New System.Drawing.Point(139, 64)
        Me.cmdColorDown.Name = "cmdColorDown"
        Me.cmdColorDown.Size = New System.Drawing.Size(22, 22)
        Me.cmdColorDown.TabIndex = 9
        Me.cmdColorDown.Text = "..."
        '
        'lblDown
        '
        Me.lblDown.AutoSize = True
        Me.lblDown.Location = New System.Drawing.Point(6, 68)
        Me.lblDown.Name = "lblDown"
        Me.lblDown.Size = New System.Drawing.Size(38, 13)
        Me.lblDown.TabIndex = 7
        Me.lblDown.Text = "Down:"
        '
        'lblColorUpAbove
        '
        Me.lblColorUpAbove.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblColorUpAbove.Location = New System.Drawing.Point(191, 45)
        Me.lblColorUpAbove.Name = "lblColorUpAbove"
        Me.lblColorUpAbove.Size = New System.Drawing.Size(77, 19)
        Me.lblColorUpAbove.TabIndex = 5
        '
        'cmdColorUpAbove
        '
        Me.cmdColorUpAbove.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdColorUpAbove.Location = New System.Drawing.Point(275, 42)
        Me.cmdColorUpAbove.Name = "cmdColorUpAbove"
        Me.cmdColorUpAbove.Size = New System.Drawing.Size(22, 22)
        Me.cmdColorUpAbove.TabIndex = 6
        Me.cmdColorUpAbove.Text = "..."
        '
        'lblBelow
        '
        Me.lblBelow.AutoSize = True
        Me.lblBelow.Location = New System.Drawing.Point(52, 19)
        Me.lblBelow.Name = "lblBelow"
        Me.lblBelow.Size = New System.Drawing.Size(86, 13)
        Me.lblBelow.TabIndex = 0
        Me.lblBelow.Text = "Below Threshold"
        '
        'fraColorSettings
        '
        Me.fraColorSettings.Controls.Add(Me.lblDown)
        Me.fraColorSettings.Controls.Add(Me.lblColorUpAbove)
        Me.fraColorSettings.Controls.Add(Me.lblAbove)
        Me.fraColorSettings.Controls.Add(Me.cmdColorUpAbove)
        Me.fraColorSettings.Controls.Add(Me.cmdColorDownBelow)
        Me.fraColorSettings.Controls.Add(Me.lblBelow)
        Me.fraColorSettings.Controls.Add(Me.lblColorDownBelow)
        Me.fraColorSettings.Controls.Add(Me.lblColorDown)
        Me.fraColorSettings.Controls.Add(Me.lblUp)
        Me.fraColorSettings.Controls.Add(Me.cmdColorDown)
        Me.fraColorSettings.Controls.Add(Me.cmdColorUp)
        Me.fraColorSettings.Controls.Add(Me.lblColorUp)
        Me.fraColorSettings.Location = New System.Drawing.Point(7, 90)
        Me.fraColorSettings.Name = "fraColorSettings"
        Me.fraColorSettings.Size = New System.Drawing.Size(308, 97)
        Me.fraColorSettings.TabIndex = 1
        Me.fraColorSettings.TabStop = False
        Me.fraColorSettings.Text = "Color Settings"
        '
        'cmdOK
        '
        Me.cmdOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdOK.Location = New System.Drawing.Point(248, 308)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(67, 27)
        Me.cmdOK.TabIndex = 3
        Me.cmdOK.Text = "OK"
        Me.cmdOK.UseVisualStyleBackColor = True
        '
        'cmdCancel
        '
        Me.cmdCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(175, 308)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(67, 27)
        Me.cmdCancel.TabIndex = 2
        Me.cmdCancel.Text = "Cancel"
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'fraThreshold
        '
        Me.fraThreshold.Controls.Add(Me.lblPerc2)
        Me.fraThreshold.Controls.Add(Me.lblPerc1)
        Me.fraThreshold.Controls.Add(Me.txtThresholdDirectional)
        Me.fraThreshold.Controls.Add(Me.txtThresholdAvg)
        Me.fraThreshold.Controls.Add(Me.lblThresholdDirectional)
        Me.fraThreshold.Controls.Add(Me.lblThresholdAvg)
        Me.fraThreshold.Location = New System.Drawing.Point(7, 12)
        Me.fraThreshold.Name = "fraThreshold"
        Me.fraThreshold.Size = New System.Drawing.Size(308, 72)
        Me.fraThreshold.TabIndex = 0
        Me.fraThreshold.TabStop = False
        Me.fraThreshold.Text = "Threshold Settings"
        '
        'lblPerc2
        '
        Me.lblPerc2.AutoSize = True
        Me.lblPerc2.Location = New System.Drawing.Point(272, 46)
        Me.lblPerc2.Name = "lblPerc2"
        Me.lblPerc2.Size = New System.Drawing.Size(15, 13)
        Me.lblPerc2.TabIndex = 5
        Me.lblPerc2.Text = "%"
        '
        'lblPerc1
        '
        Me.lblPerc1.AutoSize = True
        Me.lblPerc1.Location = New System.Drawing.Point(272, 20)
        Me.lblPerc1.Name = "lblPerc1"
        Me.lblPerc1.Size = New System.Drawing.Size(15, 13)
        Me.lblPerc1.TabIndex = 2
        Me.lblPerc1.Text = "%"
        '
        'txtThresholdDirectional
        '
        Me.txtThresholdDirectional.Location = New System.Drawing.Point(191, 43)
        Me.txtThresholdDirectional.Name = "txtThresholdDirectional"
        Me.txtThresholdDirectional.Size = New System.Drawing.Size(77, 20)
        Me.txtThresholdDirectional.TabIndex = 4
        '
        'txtThresholdAvg
        '
        Me.txtThresholdAvg.Location = New System.Drawing.Point(191, 17)
        Me.txtThresholdAvg.Name = "txtThresholdAvg"
        Me.txtThresholdAvg.Size = New System.Drawing.Size(77, 20)
        Me.txtThresholdAvg.TabIndex = 1
        '
        'lblThresholdDirectional
        '
        Me.lblThresholdDirectional.AutoSize = True
        Me.lblThresholdDirectional.Location = New System.Drawing.Point(7, 46)
        Me.lblThresholdDirectional.Name = "lblThresholdDirectional"
        Me.lblThresholdDirectional.Size = New System.Drawing.Size(139, 13)
        Me.lblThresholdDirectional.TabIndex = 3
        Me.lblThresholdDirectional.Text = "Directional Threshold value:"
        '
        'lblThresholdAvg
        '
        Me.lblThresholdAvg.AutoSize = True
        Me.lblThresholdAvg.Location = New System.Drawing.Point(7, 20)
        Me.lblThresholdAvg.Name = "lblThresholdAvg"
        Me.lblThresholdAvg.Size = New System.Drawing.Size(129, 13)
        Me.lblThresholdAvg.TabIndex = 0
        Me.lblThresholdAvg.Text = "Average Threshold value:"
        '
        'cmbYearEnd
        '
        Me.cmbYearEnd.FormattingEnabled = True
        Me.cmbYearEnd.Location = New System.Drawing.Point(191, 16)
        Me.cmbYearEnd.Name = "cmbYearEnd"
        Me.cmbYearEnd.Size = New System.Drawing.Size(77, 21)
        Me.cmbYearEnd.TabIndex = 2
        '
        'cmbYearStart
        '
        Me.cmbYearStart.FormattingEnabled = True
        Me.cmbYearStart.Location = New System.Drawing.Point(55, 16)
        Me.cmbYearStart.Name = "cmbYearStart"
        Me.cmbYearStart.Size = New System.Drawing.Size(77, 21)
        Me.cmbYearStart.TabIndex = 0
        '
        'lblYearEnd
        '
        Me.lblYearEnd.Location = New System.Drawing.Point(145, 19)
        Me.lblYearEnd.Name = "lblYearEnd"
        Me.lblYearEnd.Size = New System.Drawing.Size(40, 13)
        Me.lblYearEnd.TabIndex = 1
        Me.lblYearEnd.Text = "To:"
        Me.lblYearEnd.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lblYearStart
        '
        Me.lblYearStart.AutoSize = True
        Me.lblYearStart.Location = New System.Drawing.Point(6, 19)
        Me.lblYearStart.Name = "lblYearStart"
        Me.lblYearStart.Size = New System.Drawing.Size(33, 13)
        Me.lblYearStart.TabIndex = 4
        Me.lblYearStart.Text = "From:"
        '
        'fraRange
        '
        Me.fraRange.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.fraRange.Controls.Add(Me.cmbYearEnd)
        Me.fraRange.Controls.Add(Me.cmbYearStart)
        Me.fraRange.Controls.Add(Me.lblYearEnd)
        Me.fraRange.Controls.Add(Me.lblYearStart)
        Me.fraRange.Location = New System.Drawing.Point(7, 193)
        Me.fraRange.Name = "fraRange"
        Me.fraRange.Size = New System.Drawing.Size(308, 51)
        Me.fraRange.TabIndex = 3
        Me.fraRange.TabStop = False
        Me.fraRange.Text = "Analysis Range"
        '
        'fraStatistics
        '
        Me.fraStatistics.Controls.Add(Me.chkStats)
        Me.fraStatistics.Location = New System.Drawing.Point(7, 254)
        Me.fraStatistics.Name = "fraStatistics"
        Me.fraStatistics.Size = New System.Drawing.Size(307, 42)
        Me.fraStatistics.TabIndex = 4
        Me.fraStatistics.TabStop = False
        Me.fraStatistics.Text = "Statistics"
        '
        'chkStats
        '
        Me.chkStats.AutoSize = True
        Me.chkStats.Location = New System.Drawing.Point(9, 19)
        Me.chkStats.Name = "chkStats"
        Me.chkStats.Size = New System.Drawing.Size(105, 17)
        Me.chkStats.TabIndex = 9
        Me.chkStats.Text = "Display Statistics"
        Me.chkStats.UseVisualStyleBackColor = True
        '
        'frmSeasonalitySettings
        '
        Me.AcceptButton = Me.cmdOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(325, 342)
        Me.Controls.Add(Me.fraStatistics)
        Me.Controls.Add(Me.fraRange)
        Me.Controls.Add(Me.fraThreshold)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.fraColorSettings)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmSeasonalitySettings"
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.Text = "Seasonality Settings"
        Me.fraColorSettings.ResumeLayout(False)
        Me.fraColorSettings.PerformLayout()
        Me.fraThreshold.ResumeLayout(False)
        Me.fraThreshold.PerformLayout()
        Me.fraRange.ResumeLayout(False)
        Me.fraRange.PerformLayout()
        Me.fraStatistics.ResumeLayout(False)
        Me.fraStatistics.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents lblAbove As System.Windows.Forms.Label
    Friend WithEvents cmdColorDownBelow As System.Windows.Forms.Button
    Friend WithEvents lblColorDownBelow As System.Windows.Forms.Label
    Friend WithEvents lblColorUp As System.Windows.Forms.Label
    Friend WithEvents cmdColorUp As System.Windows.Forms.Button
    Friend WithEvents lblUp As System.Windows.Forms.Label
    Friend WithEvents lblColorDown As System.Windows.Forms.Label
    Friend WithEvents cmdColorDown As System.Windows.Forms.Button
    Friend WithEvents lblDown As System.Windows.Forms.Label
    Friend WithEvents lblColorUpAbove As System.Windows.Forms.Label
    Friend WithEvents cmdColorUpAbove As System.Windows.Forms.Button
    Friend WithEvents lblBelow As System.Windows.Forms.Label
    Friend WithEvents fraColorSettings As System.Windows.Forms.GroupBox
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents fraThreshold As System.Windows.Forms.GroupBox
    Friend WithEvents txtThresholdDirectional As System.Windows.Forms.TextBox
    Friend WithEvents txtThresholdAvg As System.Windows.Forms.TextBox
    Friend WithEvents lblThresholdDirectional As System.Windows.Forms.Label
    Friend WithEvents lblThresholdAvg As System.Windows.Forms.Label
    Friend WithEvents lblPerc2 As System.Windows.Forms.Label
    Friend WithEvents lblPerc1 As System.Windows.Forms.Label
    Friend WithEvents ColorDialog1 As System.Windows.Forms.ColorDialog
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents cmbYearEnd As System.Windows.Forms.ComboBox
    Friend WithEvents cmbYearStart As System.Windows.Forms.ComboBox
    Friend WithEvents lblYearEnd As System.Windows.Forms.Label
    Friend WithEvents lblYearStart As System.Windows.Forms.Label
	Friend WithEvents fraRange As System.Windows.Forms.GroupBox
	Friend WithEvents fraStatistics As System.Windows.Forms.GroupBox
	Friend WithEvents chkStats As System.Windows.Forms.CheckBox
End Class
