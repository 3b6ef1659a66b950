<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmLabModeBegin
    Inherits VTBase80.frmBase

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.cmdOK = New System.Windows.Forms.Button
        Me.cmdCancel = New System.Windows.Forms.Button
        Me.optNew = New System.Windows.Forms.RadioButton
        Me.optContinue = New System.Windows.Forms.RadioButton
        Me.lblContinue = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'cmdOK
        '
        Me.cmdOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdOK.Location = New System.Drawing.Point(217, 117)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(71, 24)
        Me.cmdOK.TabIndex = 4
        Me.cmdOK.Text = "&OK"
        Me.cmdOK.UseVisualStyleBackColor = True
        '
        'cmdCancel
        '
        Me.cmdCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(140, 117)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(71, 24)
        Me.cmdCancel.TabIndex = 3
        Me.cmdCancel.Text = "&Cancel"
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'optNew
        '
        Me.optNew.AutoSize = True
        Me.optNew.Location = New System.Drawing.Point(12, 11)
        Me.optNew.Name = "optNew"
        Me.optNew.Size = New System.Drawing.Size(170, 17)
        Me.optNew.TabIndex = 0
        Me.optNew.Text = "Start a new Simulation Session"
        Me.optNew.UseVisualStyleBackColor = True
        '
        'optContinue
        '
        Me.optContinue.AutoSize = True
        Me.optContinue.Location = New System.Drawing.Point(12, 34)
        Me.optContinue.Name = "optContinue"
        Me.optContinue.Size = New System.Drawing.Size(212, 17)
        Me.optContinue.TabIndex = 1
        Me.optContinue.Text = "Continue an Existing Simulation Session"
        Me.optContinue.UseVisualStyleBackColor = True
        '
        'lblContinue
        '
        Me.lblContinue.Location = New System.Drawing.Point(29, 57)
        Me.lblContinue.Name = "lblContinue"
        Me.lblContinue.Size = New System.Drawing.Size(259, 57)
        Me.lblContinue.TabIndex = 2
        Me.lblContinue.Text = "Label1"
        '
        'frmLabModeBegin
        '
        Me.AcceptButton = Me.cmdOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(290, 144)
        Me.Controls.Add(Me.lblContinue)
        Me.Controls.Add(Me.optContinue)
        Me.Controls.Add(Me.optNew)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdOK)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmLabModeBegin"
        Me.Text = "Start Simulator"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents optNew As System.Windows.Forms.RadioButton
    Friend WithEvents optContinue As System.Windows.Forms.RadioButton
    Friend WithEvents lblContinue As System.Windows.Forms.Label
End Class
