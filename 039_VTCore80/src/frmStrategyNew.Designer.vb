Imports System.Windows.Forms
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmStrategyNew
#Region "Windows Form Designer generated code "
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.lblBaseStrategy = New System.Windows.Forms.Label()
        Me.lblStrategyName = New System.Windows.Forms.Label()
        Me.cmbStrategyBase = New System.Windows.Forms.ComboBox()
        Me.txtStrategyName = New System.Windows.Forms.TextBox()
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'lblBaseStrategy
        '
        Me.lblBaseStrategy.Location = New System.Drawing.Point(8, 12)
        Me.lblBaseStrategy.Name = "lblBaseStrategy"
        Me.lblBaseStrategy.Size = New System.Drawing.Size(120, 16)
        Me.lblBaseStrategy.TabIndex = 0
        Me.lblBaseStrategy.Text = "Base the strategy on:"
        '
        'lblStrategyName
        '
        Me.lblStrategyName.Location = New System.Drawing.Point(8, 44)
        Me.lblStrategyName.Name = "lblStrategyName"
        Me.lblStrategyName.Size = New System.Drawing.Size(120, 16)
        Me.lblStrategyName.TabIndex = 1
        Me.lblStrategyName.Text = "Strategy Name:"
        '
        'cmbStrategyBase
        '
        Me.cmbStrategyBase.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbStrategyBase.Location = New System.Drawing.Point(148, 8)
        Me.cmbStrategyBase.Name = "cmbStrategyBase"
        Me.cmbStrategyBase.Size = New System.Drawing.Size(168, 21)
        Me.cmbStrategyBase.TabIndex = 2
        '
        'txtStrategyName
        '
        Me.txtStrategyName.Location = New System.Drawing.Point(148, 40)
        Me.txtStrategyName.MaxLength = 32
        Me.txtStrategyName.Name = "txtStrategyName"
        Me.txtStrategyName.Size = New System.Drawing.Size(168, 20)
        Me.txtStrategyName.TabIndex = 3
        Me.txtStrategyName.Text = ""
        '
        'cmdOK
        '
        Me.cmdOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdOK.Location = New System.Drawing.Point(252, 72)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(64, 24)
        Me.cmdOK.TabIndex = 5
        Me.cmdOK.Text = "&OK"
        '
        'cmdCancel
        '
        Me.cmdCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdCancel.Location = New System.Drawing.Point(184, 72)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(64, 24)
        Me.cmdCancel.TabIndex = 6
        Me.cmdCancel.Text = "&Cancel"
        '
        'frmStrategyNew
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(324, 102)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.txtStrategyName)
        Me.Controls.Add(Me.cmbStrategyBase)
        Me.Controls.Add(Me.lblStrategyName)
        Me.Controls.Add(Me.lblBaseStrategy)
        Me.Name = "frmStrategyNew"
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.Text = "New Strategy"
        Me.ResumeLayout(False)

    End Sub
	Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
		If Disposing Then
			If Not components Is Nothing Then
				components.Dispose()
			End If
		End If
		MyBase.Dispose(Disposing)
	End Sub
	'Required by the Windows Form Designer
	Private components As System.ComponentModel.IContainer
	Friend WithEvents lblStrategyName As System.Windows.Forms.Label
    Friend WithEvents txtStrategyName As System.Windows.Forms.TextBox
    Friend WithEvents lblBaseStrategy As System.Windows.Forms.Label
    Friend WithEvents cmbStrategyBase As System.Windows.Forms.ComboBox
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
#End Region
End Class
