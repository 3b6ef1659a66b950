Partial Class frmPatternsCPRM3
    Inherits VTBase80.frmBase

    Friend WithEvents txtRightEdge As System.Windows.Forms.TextBox
    Friend WithEvents lblRightEdge As System.Windows.Forms.Label
    Friend WithEvents tdbSubPatterns As C1.Win.C1TrueDBGrid.C1TrueDBGrid
    Friend WithEvents chkEnabled As System.Windows.Forms.CheckBox
    Friend WithEvents chkShort As System.Windows.Forms.CheckBox
    Friend WithEvents chkMedium As System.Windows.Forms.CheckBox
    Friend WithEvents chkLong As System.Windows.Forms.CheckBox
    Friend WithEvents chkFL As System.Windows.Forms.CheckBox
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents fraStats As System.Windows.Forms.GroupBox
    Friend WithEvents cmdReport As System.Windows.Forms.Button
    Friend WithEvents tdbStatistics As C1.Win.C1TrueDBGrid.C1TrueDBGrid
    Friend WithEvents lblMinNum As System.Windows.Forms.Label
    Friend WithEvents txtMinNum As System.Windows.Forms.TextBox
    Friend WithEvents fraFilter As System.Windows.Forms.GroupBox
    Friend WithEvents lblMinPPT As System.Windows.Forms.Label
    Friend WithEvents txtMinPPT As System.Windows.Forms.TextBox
    Friend WithEvents lblMinHR As System.Windows.Forms.Label
    Friend WithEvents txtMinHR As System.Windows.Forms.TextBox
    Friend WithEvents cmdApply As System.Windows.Forms.Button
    Friend WithEvents lblMaxADD As System.Windows.Forms.Label
    Friend WithEvents txtMaxADD As System.Windows.Forms.TextBox
    Friend WithEvents lblMinAPR As System.Windows.Forms.Label
    Friend WithEvents txtMinAPR As System.Windows.Forms.TextBox
    Friend WithEvents lblPatternsFound As System.Windows.Forms.Label
    Friend WithEvents lblNumPatterns As System.Windows.Forms.Label
    Friend WithEvents cmdRestore As System.Windows.Forms.Button
    Friend WithEvents cmdEnableAll As System.Windows.Forms.Button
    Friend WithEvents chkFilterAll As System.Windows.Forms.CheckBox
    Friend WithEvents chkDisplayForming As System.Windows.Forms.CheckBox
End Class
