#Region "Imports"

Imports VB = Microsoft.VisualBasic

#End Region

Partial Friend Class frmChartOptions
    Inherits VTBase80.frmBase

    Friend WithEvents cmdEditFulcrum As System.Windows.Forms.Button
    Friend WithEvents lblPlotFulcrums As System.Windows.Forms.Label
    Friend WithEvents fraMultiTimeFrameCandles As System.Windows.Forms.GroupBox
    Friend WithEvents cmdMultiColorBarEdgeDown As System.Windows.Forms.Button
    Friend WithEvents lblMultiColorBarEdgeDown As System.Windows.Forms.Label
    Friend WithEvents lblMultiBarEdgeDown As System.Windows.Forms.Label
    Friend WithEvents cmdMultiColorBarEdgeUp As System.Windows.Forms.Button
    Friend WithEvents cmdMultiColorPriceDownBar As System.Windows.Forms.Button
    Friend WithEvents cmdMultiColorPriceUpBar As System.Windows.Forms.Button
    Friend WithEvents lblMultiColorBarEdgeUp As System.Windows.Forms.Label
    Friend WithEvents lblMultiColorPriceDownBar As System.Windows.Forms.Label
    Friend WithEvents lblMultiColorPriceUpBar As System.Windows.Forms.Label
    Friend WithEvents lblMultiPriceUpBar As System.Windows.Forms.Label
    Friend WithEvents lblMultiPriceDownBar As System.Windows.Forms.Label
    Friend WithEvents lblMultiBarEdgeUp As System.Windows.Forms.Label
    Friend WithEvents cmdCopyToCustom As System.Windows.Forms.Button
    Friend WithEvents fraOptionCurves As System.Windows.Forms.GroupBox
    Friend WithEvents cmdColorLossCurve As System.Windows.Forms.Button
    Friend WithEvents cmdColorBreakevenCurve As System.Windows.Forms.Button
    Friend WithEvents cmdColorGainCurve As System.Windows.Forms.Button
    Friend WithEvents lblColorLossCurve As System.Windows.Forms.Label
    Friend WithEvents lblColorBreakevenCurve As System.Windows.Forms.Label
    Friend WithEvents lblColorGainCurve As System.Windows.Forms.Label
    Friend WithEvents lblBreakevenCurve As System.Windows.Forms.Label
    Friend WithEvents lblLossCurve As System.Windows.Forms.Label
    Friend WithEvents pnlColors As System.Windows.Forms.Panel
    Friend WithEvents lblGainCurve As System.Windows.Forms.Label
    Friend WithEvents chkShowVolume As System.Windows.Forms.CheckBox
    Friend WithEvents tabTargets As System.Windows.Forms.TabPage
    Friend WithEvents fraCycleSettings As System.Windows.Forms.GroupBox
    Friend WithEvents fraTargetSettings As System.Windows.Forms.GroupBox
    Friend WithEvents chkPlotRuleOfEigths As System.Windows.Forms.CheckBox
    Friend WithEvents chkPlotCycleProjection As System.Windows.Forms.CheckBox
    Friend WithEvents chkPlotCycles As System.Windows.Forms.CheckBox
    Friend WithEvents cmbTargetMethod As System.Windows.Forms.ComboBox
    Friend WithEvents lblTargetMethod As System.Windows.Forms.Label
    Friend WithEvents chkShowTimeProjection As System.Windows.Forms.CheckBox
    Friend WithEvents chkPlotWithStopLevels As System.Windows.Forms.CheckBox
    Friend WithEvents optDirectionalCycles As System.Windows.Forms.RadioButton
    Friend WithEvents optAllCycles As System.Windows.Forms.RadioButton
    Friend WithEvents lblAnalysis As System.Windows.Forms.Label
    Friend WithEvents txtCycles As System.Windows.Forms.TextBox
    Friend WithEvents txtATRPeriods As System.Windows.Forms.TextBox
    Friend WithEvents txtPivotSensitivity As System.Windows.Forms.TextBox
    Friend WithEvents lblStopLossRatio As System.Windows.Forms.Label
    Friend WithEvents txtLossDenominator As System.Windows.Forms.TextBox
    Friend WithEvents txtLossNumerator As System.Windows.Forms.TextBox
    Friend WithEvents lblCycles As System.Windows.Forms.Label
    Friend WithEvents lblATRPeriods As System.Windows.Forms.Label
    Friend WithEvents lblPivotSensitivity As System.Windows.Forms.Label
    Friend WithEvents lblColon As System.Windows.Forms.Label
    Friend WithEvents chkTarget3 As System.Windows.Forms.CheckBox
    Friend WithEvents chkTarget2 As System.Windows.Forms.CheckBox
    Friend WithEvents chkTarget1 As System.Windows.Forms.CheckBox
    Friend WithEvents lblTargets As System.Windows.Forms.Label
End Class
