<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ctlStrategySelector
    Inherits VTBase80.ctlBase

    'UserControl overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents cmdDelete As System.Windows.Forms.Button
    Friend WithEvents cmdStrategyVoting As System.Windows.Forms.Button
    Friend WithEvents cmdNew As System.Windows.Forms.Button
    Friend WithEvents cmdEdit As System.Windows.Forms.Button
    Friend WithEvents tdbStrategies As C1.Win.C1TrueDBGrid.C1TrueDBGrid
    Friend WithEvents chkDisableAnalysis As System.Windows.Forms.CheckBox

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ' NOTE: The following procedure is required by the Windows Form Designer
    ' It can be modified using the Windows Form Designer.  
    ' Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ctlStrategySelector))
        Me.cmdDelete = New System.Windows.Forms.Button
        Me.cmdStrategyVoting = New System.Windows.Forms.Button
        Me.cmdNew = New System.Windows.Forms.Button
        Me.cmdEdit = New System.Windows.Forms.Button
        Me.tdbStrategies = New C1.Win.C1TrueDBGrid.C1TrueDBGrid
        Me.chkDisableAnalysis = New System.Windows.Forms.CheckBox
        CType(Me.tdbStrategies, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'cmdDelete
        '
        Me.cmdDelete.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.cmdDelete.Location = New System.Drawing.Point(4, 288)
        Me.cmdDelete.Name = "cmdDelete"
        Me.cmdDelete.Size = New System.Drawing.Size(64, 24)
        Me.cmdDelete.TabIndex = 5
        Me.cmdDelete.Text = "&Delete"
        '
        'cmdStrategyVoting
        '
        Me.cmdStrategyVoting.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.cmdStrategyVoting.Location = New System.Drawing.Point(72, 288)
        Me.cmdStrategyVoting.Name = "cmdStrategyVoting"
        Me.cmdStrategyVoting.Size = New System.Drawing.Size(100, 24)
        Me.cmdStrategyVoting.TabIndex = 6
        Me.cmdStrategyVoting.Text = "&Strategy Voting"
        '
        'cmdNew
        '
        Me.cmdNew.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdNew.Location = New System.Drawing.Point(252, 288)
        Me.cmdNew.Name = "cmdNew"
        Me.cmdNew.Size = New System.Drawing.Size(64, 24)
        Me.cmdNew.TabIndex = 7
        Me.cmdNew.Text = "&New"
        '
        'cmdEdit
        '
        Me.cmdEdit.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdEdit.Location = New System.Drawing.Point(324, 288)
        Me.cmdEdit.Name = "cmdEdit"
        Me.cmdEdit.Size = New System.Drawing.Size(64, 24)
        Me.cmdEdit.TabIndex = 8
        Me.cmdEdit.Text = "&Edit"
        '
        'tdbStrategies
        '
        Me.tdbStrategies.AllowRowSelect = False
        Me.tdbStrategies.AllowRowSizing = C1.Win.C1TrueDBGrid.RowSizingEnum.None
        Me.tdbStrategies.AllowSort = False
        Me.tdbStrategies.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tdbStrategies.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.tdbStrategies.ExtendRightColumn = True
        Me.tdbStrategies.FlatStyle = C1.Win.C1TrueDBGrid.FlatModeEnum.Standard
        Me.tdbStrategies.GroupByCaption = "Drag a column header here to group by that column"
        Me.tdbStrategies.Images.Add(CType(resources.GetObject("tdbStrategies.Images"), System.Drawing.Image))
        Me.tdbStrategies.Location = New System.Drawing.Point(4, 4)
        Me.tdbStrategies.MarqueeStyle = C1.Win.C1TrueDBGrid.MarqueeEnum.HighlightRow
        Me.tdbStrategies.MultiSelect = C1.Win.C1TrueDBGrid.MultiSelectEnum.None
        Me.tdbStrategies.Name = "tdbStrategies"
        Me.tdbStrategies.PreviewInfo.Location = New System.Drawing.Point(0, 0)
        Me.tdbStrategies.PreviewInfo.Size = New System.Drawing.Size(0, 0)
        Me.tdbStrategies.PreviewInfo.ZoomFactor = 75
        Me.tdbStrategies.PrintInfo.PageSettings = CType(resources.GetObject("tdbStrategies.PrintInfo.PageSettings"), System.Drawing.Printing.PageSettings)
        Me.tdbStrategies.RecordSelectors = False
        Me.tdbStrategies.Size = New System.Drawing.Size(384, 252)
        Me.tdbStrategies.TabIndex = 0
        Me.tdbStrategies.PropBag = resources.GetString("tdbStrategies.PropBag")
        '
        'chkDisableAnalysis
        '
        Me.chkDisableAnalysis.Location = New System.Drawing.Point(4, 264)
        Me.chkDisableAnalysis.Name = "chkDisableAnalysis"
        Me.chkDisableAnalysis.Size = New System.Drawing.Size(380, 16)
        Me.chkDisableAnalysis.TabIndex = 1
        Me.chkDisableAnalysis.Text = "Disable All Analysis"
        '
        'ctlStrategySelector
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.Controls.Add(Me.chkDisableAnalysis)
        Me.Controls.Add(Me.tdbStrategies)
        Me.Controls.Add(Me.cmdEdit)
        Me.Controls.Add(Me.cmdNew)
        Me.Controls.Add(Me.cmdStrategyVoting)
        Me.Controls.Add(Me.cmdDelete)
        Me.Name = "ctlStrategySelector"
        Me.Size = New System.Drawing.Size(396, 320)
        CType(Me.tdbStrategies, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

End Class
