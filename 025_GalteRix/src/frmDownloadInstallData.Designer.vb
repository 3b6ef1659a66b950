Imports VTBase80

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmDownloadInstallData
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
        Me.cmdOK = New System.Windows.Forms.Button
        Me.cmdCancel = New System.Windows.Forms.Button
        Me.lblMessage = New System.Windows.Forms.Label
        Me.fraYes = New System.Windows.Forms.GroupBox
        Me.optNo = New System.Windows.Forms.RadioButton
        Me.lblDownloadSize = New System.Windows.Forms.Label
        Me.lblDownloadSizeCaption = New System.Windows.Forms.Label
        Me.chkOptionsSmall = New System.Windows.Forms.CheckBox
        Me.chkOptionsFull = New System.Windows.Forms.CheckBox
        Me.chkMutualFundsFull = New System.Windows.Forms.CheckBox
        Me.chkStocksIndexesSmall = New System.Windows.Forms.CheckBox
        Me.chkStocksIndexesFull = New System.Windows.Forms.CheckBox
        Me.optYes2Years = New System.Windows.Forms.RadioButton
        Me.optYesFull = New System.Windows.Forms.RadioButton
        Me.chkDontAskAgain = New System.Windows.Forms.CheckBox
        Me.fraYes.SuspendLayout()
        Me.SuspendLayout()
        '
        'cmdOK
        '
        Me.cmdOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdOK.Location = New System.Drawing.Point(231, 345)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(70, 23)
        Me.cmdOK.TabIndex = 0
        Me.cmdOK.Text = "OK"
        Me.cmdOK.UseVisualStyleBackColor = True
        '
        'cmdCancel
        '
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(153, 345)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(70, 23)
        Me.cmdCancel.TabIndex = 0
        Me.cmdCancel.Text = "Cancel"
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'lblMessage
        '
        Me.lblMessage.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblMessage.Location = New System.Drawing.Point(15, 11)
        Me.lblMessage.Name = "lblMessage"
        Me.lblMessage.Size = New System.Drawing.Size(286, 53)
        Me.lblMessage.TabIndex = 3
        Me.lblMessage.Text = "We've detected that you don't have OmniData history installed. Do you want to dow" & _
            "nload and install it now?"
        '
        'fraYes
        '
        Me.fraYes.Controls.Add(Me.optNo)
        Me.fraYes.Controls.Add(Me.lblDownloadSize)
        Me.fraYes.Controls.Add(Me.lblDownloadSizeCaption)
        Me.fraYes.Controls.Add(Me.chkOptionsSmall)
        Me.fraYes.Controls.Add(Me.chkOptionsFull)
        Me.fraYes.Controls.Add(Me.chkMutualFundsFull)
        Me.fraYes.Controls.Add(Me.chkStocksIndexesSmall)
        Me.fraYes.Controls.Add(Me.chkStocksIndexesFull)
        Me.fraYes.Controls.Add(Me.optYes2Years)
        Me.fraYes.Controls.Add(Me.optYesFull)
        Me.fraYes.Location = New System.Drawing.Point(15, 71)
        Me.fraYes.Name = "fraYes"
        Me.fraYes.Size = New System.Drawing.Size(286, 264)
        Me.fraYes.TabIndex = 4
        Me.fraYes.TabStop = False
        '
        'optNo
        '
        Me.optNo.AutoSize = True
        Me.optNo.Location = New System.Drawing.Point(15, 27)
        Me.optNo.Name = "optNo"
        Me.optNo.Size = New System.Drawing.Size(231, 17)
        Me.optNo.TabIndex = 11
        Me.optNo.TabStop = True
        Me.optNo.Text = "No, I'll Download it Manually/Install from CD"
        Me.optNo.UseVisualStyleBackColor = True
        '
        'lblDownloadSize
        '
        Me.lblDownloadSize.Location = New System.Drawing.Point(198, 244)
        Me.lblDownloadSize.Name = "lblDownloadSize"
        Me.lblDownloadSize.Size = New System.Drawing.Size(82, 13)
        Me.lblDownloadSize.TabIndex = 10
        Me.lblDownloadSize.Text = "0 MB"
        Me.lblDownloadSize.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblDownloadSizeCaption
        '
        Me.lblDownloadSizeCaption.AutoSize = True
        Me.lblDownloadSizeCaption.Location = New System.Drawing.Point(94, 244)
        Me.lblDownloadSizeCaption.Name = "lblDownloadSizeCaption"
        Me.lblDownloadSizeCaption.Size = New System.Drawing.Size(108, 13)
        Me.lblDownloadSizeCaption.TabIndex = 9
        Me.lblDownloadSizeCaption.Text = "Total Download Size:"
        '
        'chkOptionsSmall
        '
        Me.chkOptionsSmall.AutoSize = True
        Me.chkOptionsSmall.Location = New System.Drawing.Point(65, 210)
        Me.chkOptionsSmall.Name = "chkOptionsSmall"
        Me.chkOptionsSmall.Size = New System.Drawing.Size(152, 17)
        Me.chkOptionsSmall.TabIndex = 6
        Me.chkOptionsSmall.Text = "US Options Modeling Data"
        Me.chkOptionsSmall.UseVisualStyleBackColor = True
        '
        'chkOptionsFull
        '
        Me.chkOptionsFull.AutoSize = True
        Me.chkOptionsFull.Location = New System.Drawing.Point(65, 132)
        Me.chkOptionsFull.Name = "chkOptionsFull"
        Me.chkOptionsFull.Size = New System.Drawing.Size(152, 17)
        Me.chkOptionsFull.TabIndex = 6
        Me.chkOptionsFull.Text = "US Options Modeling Data"
        Me.chkOptionsFull.UseVisualStyleBackColor = True
        '
        'chkMutualFundsFull
        '
        Me.chkMutualFundsFull.AutoSize = True
        Me.chkMutualFundsFull.Location = New System.Drawing.Point(65, 109)
        Me.chkMutualFundsFull.Name = "chkMutualFundsFull"
        Me.chkMutualFundsFull.Size = New System.Drawing.Size(108, 17)
        Me.chkMutualFundsFull.TabIndex = 6
        Me.chkMutualFundsFull.Text = "US Mutual Funds"
        Me.chkMutualFundsFull.UseVisualStyleBackColor = True
        '
        'chkStocksIndexesSmall
        '
        Me.chkStocksIndexesSmall.AutoSize = True
        Me.chkStocksIndexesSmall.Location = New System.Drawing.Point(65, 187)
        Me.chkStocksIndexesSmall.Name = "chkStocksIndexesSmall"
        Me.chkStocksIndexesSmall.Size = New System.Drawing.Size(126, 17)
        Me.chkStocksIndexesSmall.TabIndex = 8
        Me.chkStocksIndexesSmall.Text = "US Stocks && Indexes"
        Me.chkStocksIndexesSmall.UseVisualStyleBackColor = True
        '
        'chkStocksIndexesFull
        '
        Me.chkStocksIndexesFull.AutoSize = True
        Me.chkStocksIndexesFull.Location = New System.Drawing.Point(65, 86)
        Me.chkStocksIndexesFull.Name = "chkStocksIndexesFull"
        Me.chkStocksIndexesFull.Size = New System.Drawing.Size(126, 17)
        Me.chkStocksIndexesFull.TabIndex = 8
        Me.chkStocksIndexesFull.Text = "US Stocks && Indexes"
        Me.chkStocksIndexesFull.UseVisualStyleBackColor = True
        '
        'optYes2Years
        '
        Me.optYes2Years.AutoSize = True
        Me.optYes2Years.Location = New System.Drawing.Point(15, 164)
        Me.optYes2Years.Name = "optYes2Years"
        Me.optYes2Years.Size = New System.Drawing.Size(167, 17)
        Me.optYes2Years.TabIndex = 4
        Me.optYes2Years.TabStop = True
        Me.optYes2Years.Text = "Yes, Install Sample History for:"
        Me.optYes2Years.UseVisualStyleBackColor = True
        '
        'optYesFull
        '
        Me.optYesFull.AutoSize = True
        Me.optYesFull.Location = New System.Drawing.Point(15, 63)
        Me.optYesFull.Name = "optYesFull"
        Me.optYesFull.Size = New System.Drawing.Size(147, 17)
        Me.optYesFull.TabIndex = 3
        Me.optYesFull.TabStop = True
        Me.optYesFull.Text = "Yes, lnstall Full History for:"
        Me.optYesFull.UseVisualStyleBackColor = True
        '
        'chkDontAskAgain
        '
        Me.chkDontAskAgain.AutoSize = True
        Me.chkDontAskAgain.Location = New System.Drawing.Point(18, 349)
        Me.chkDontAskAgain.Name = "chkDontAskAgain"
        Me.chkDontAskAgain.Size = New System.Drawing.Size(120, 17)
        Me.chkDontAskAgain.TabIndex = 10
        Me.chkDontAskAgain.Text = "Don't Ask Me Again"
        Me.chkDontAskAgain.UseVisualStyleBackColor = True
        '
        'frmDownloadInstallData
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(315, 378)
        Me.Controls.Add(Me.chkDontAskAgain)
        Me.Controls.Add(Me.fraYes)
        Me.Controls.Add(Me.lblMessage)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdOK)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmDownloadInstallData"
        Me.Text = "OmniData History Not Installed"
        Me.fraYes.ResumeLayout(False)
        Me.fraYes.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents lblMessage As System.Windows.Forms.Label
    Friend WithEvents fraYes As System.Windows.Forms.GroupBox
    Friend WithEvents chkMutualFundsFull As System.Windows.Forms.CheckBox
    Friend WithEvents chkStocksIndexesFull As System.Windows.Forms.CheckBox
    Friend WithEvents optYes2Years As System.Windows.Forms.RadioButton
    Friend WithEvents optYesFull As System.Windows.Forms.RadioButton
    Friend WithEvents chkDontAskAgain As System.Windows.Forms.CheckBox
    Friend WithEvents chkOptionsSmall As System.Windows.Forms.CheckBox
    Friend WithEvents chkOptionsFull As System.Windows.Forms.CheckBox
    Friend WithEvents chkStocksIndexesSmall As System.Windows.Forms.CheckBox
    Friend WithEvents lblDownloadSizeCaption As System.Windows.Forms.Label
    Friend WithEvents lblDownloadSize As System.Windows.Forms.Label
    Friend WithEvents optNo As System.Windows.Forms.RadioButton
End Class
