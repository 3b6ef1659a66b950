' Declares the controls and form-level state of a Windows Forms dialog that inherits
' VTBase80.frmBase; the class is Partial, so these fields join the rest of the same class at
' compile time. A TabControl holds six TabPage fields, which group data grids, combo boxes, check
' boxes, color buttons and text boxes. Each control field is WithEvents, so any method with a
' matching Handles clause is attached when the field is assigned and detached when it is replaced.
' Three string constants name row types, and the private fields hold lookup lists, DataTables and
' edit-tracking state. Option Strict Off allows late binding and implicit narrowing conversions
' throughout the class.
Option Strict Off
Option Explicit On

Imports VTUtility80
Imports VTPatternEngine80

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Friend Class frmChartOptions
    Inherits VTBase80.frmBase

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents cmdClose As System.Windows.Forms.Button
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    ''' <summary>
    ''' The TabPage fields tabIndicators, tabSystems, tabTrades, tabStatistics, tabColorCharts and
    ''' tabTradeScopes are the six pages this field can host, but their order on screen depends on
    ''' the order they are added to its TabPages collection, not on declaration order.
    ''' </summary>
    Friend WithEvents tabsMain As System.Windows.Forms.TabControl
    Friend WithEvents tabIndicators As System.Windows.Forms.TabPage
    Friend WithEvents tabSystems As System.Windows.Forms.TabPage
    Friend WithEvents tabTrades As System.Windows.Forms.TabPage
    Friend WithEvents lblChartStyle As System.Windows.Forms.Label
    Friend WithEvents cmbChartStyle As System.Windows.Forms.ComboBox
    Friend WithEvents cmdSaveAs As System.Windows.Forms.Button
    ''' <summary>
    ''' Only one ColorDialog is declared, so every color-picking button on the form would have to
    ''' share this instance and whatever custom colors it holds.
    ''' </summary>
    Friend WithEvents ColorDialog1 As System.Windows.Forms.ColorDialog
    Friend WithEvents chkDefaultTemplate As System.Windows.Forms.CheckBox
    Friend WithEvents tabStatistics As System.Windows.Forms.TabPage
    ''' <summary>
    ''' There are fourteen lblRTStat labels and fourteen cmbField combo boxes, numbered 1 to 14 and
    ''' 01 to 14, declared out of numeric order; the order of declaration has no effect on layout or
    ''' tab order.
    ''' </summary>
    Friend WithEvents lblRTStat1 As System.Windows.Forms.Label
    Friend WithEvents cmbField11 As System.Windows.Forms.ComboBox
    Friend WithEvents cmbField12 As System.Windows.Forms.ComboBox
    Friend WithEvents cmbField10 As System.Windows.Forms.ComboBox
    Friend WithEvents cmbField14 As System.Windows.Forms.ComboBox
    Friend WithEvents cmbField13 As System.Windows.Forms.ComboBox
    Friend WithEvents lblRTStat14 As System.Windows.Forms.Label
    Friend WithEvents lblRTStat13 As System.Windows.Forms.Label
    Friend WithEvents lblRTStat12 As System.Windows.Forms.Label
    Friend WithEvents lblRTStat11 As System.Windows.Forms.Label
    Friend WithEvents lblRTStat10 As System.Windows.Forms.Label
    Friend WithEvents lblRTStat9 As System.Windows.Forms.Label
    Friend WithEvents lblRTStat8 As System.Windows.Forms.Label
    Friend WithEvents lblRTStat7 As System.Windows.Forms.Label
    Friend WithEvents lblRTStat6 As System.Windows.Forms.Label
    Friend WithEvents lblRTStat5 As System.Windows.Forms.Label
    Friend WithEvents lblRTStat4 As System.Windows.Forms.Label
    Friend WithEvents lblRTStat2 As System.Windows.Forms.Label
    Friend WithEvents lblRTStat3 As System.Windows.Forms.Label
    Friend WithEvents chkShowExitCodes As System.Windows.Forms.CheckBox
    Friend WithEvents chkShowEntryDelays As System.Windows.Forms.CheckBox
    Friend WithEvents chkShowExitDelays As System.Windows.Forms.CheckBox
    Friend WithEvents chkShowAllReinforcedSignals As System.Windows.Forms.CheckBox
    Friend WithEvents chkShowStops As System.Windows.Forms.CheckBox
    Friend WithEvents cmdEditIndicator As System.Windows.Forms.Button
    ''' <summary>
    ''' The three C1TrueDBGrid fields come from a third-party grid library, so their column and
    ''' binding behavior follows that library rather than the standard DataGridView.
    ''' </summary>
    Friend WithEvents tdbIndicators As C1.Win.C1TrueDBGrid.C1TrueDBGrid
    Friend WithEvents tdbSystems As C1.Win.C1TrueDBGrid.C1TrueDBGrid
    Friend WithEvents cmbField09 As System.Windows.Forms.ComboBox
    Friend WithEvents cmbField08 As System.Windows.Forms.ComboBox
    Friend WithEvents cmbField07 As System.Windows.Forms.ComboBox
    Friend WithEvents cmbField05 As System.Windows.Forms.ComboBox
    Friend WithEvents cmbField06 As System.Windows.Forms.ComboBox
    Friend WithEvents cmbField04 As System.Windows.Forms.ComboBox
    Friend WithEvents cmbField03 As System.Windows.Forms.ComboBox
    Friend WithEvents cmbField02 As System.Windows.Forms.ComboBox
    Friend WithEvents cmbField01 As System.Windows.Forms.ComboBox
    Friend WithEvents cmdEditSystem As System.Windows.Forms.Button
    Friend WithEvents lblColorScheme As System.Windows.Forms.Label
    Friend WithEvents cmbColorScheme As System.Windows.Forms.ComboBox
    Friend WithEvents cmdAllSystemsOff As System.Windows.Forms.Button
    Friend WithEvents cmdDuplicateIndicator As System.Windows.Forms.Button
    Friend WithEvents cmdDuplicateSystem As System.Windows.Forms.Button
    Friend WithEvents tdbPanes As C1.Win.C1TrueDBGrid.C1TrueDBGrid
    Friend WithEvents cmdPaneEditRule As System.Windows.Forms.Button
    Friend WithEvents cmdPaneAddRule As System.Windows.Forms.Button
    Friend WithEvents cmdPaneDeleteRule As System.Windows.Forms.Button
    Friend WithEvents cmdPaneMoveUpRule As System.Windows.Forms.Button
    Friend WithEvents cmdPaneMoveDownRule As System.Windows.Forms.Button
    Friend WithEvents tabColorCharts As System.Windows.Forms.TabPage
    ''' <summary>
    ''' ContextMenu and MenuItem are the older Windows Forms menu classes; the separator item takes
    ''' a slot in the MenuItems collection, so index-based access to the menu must count it.
    ''' </summary>
    Friend WithEvents mnuColorCharts As System.Windows.Forms.ContextMenu
    Friend WithEvents muiAddColorChartRule As System.Windows.Forms.MenuItem
    Friend WithEvents muiEditColorChartRule As System.Windows.Forms.MenuItem
    Friend WithEvents muiDeleteColorChartRule As System.Windows.Forms.MenuItem
    Friend WithEvents muiColorChartRuleSeperator As System.Windows.Forms.MenuItem
    Friend WithEvents muiMoveUpColorChartRule As System.Windows.Forms.MenuItem
    Friend WithEvents muiMoveDownColorChartRule As System.Windows.Forms.MenuItem
    ''' <summary>
    ''' The drop-down button and mnuLibrary are declared as separate fields, so the menu only
    ''' appears from the button once it is assigned to it.
    ''' </summary>
    Friend WithEvents ctlLibrary As VTUtility80.ctlDropDownButton
    Friend WithEvents mnuLibrary As System.Windows.Forms.ContextMenu
    Friend WithEvents cmbTemplates As VTCore80.Controls.ComboBoxTree
    Friend WithEvents imglstTemplatesTree As System.Windows.Forms.ImageList
    Friend WithEvents chkMarkForwardTest As System.Windows.Forms.CheckBox
    Friend WithEvents lblDatePixelOffset As System.Windows.Forms.Label
    Friend WithEvents cmbDateScaleOffset As System.Windows.Forms.ComboBox
    Friend WithEvents lblChevronFont As System.Windows.Forms.Label
    Friend WithEvents lblChevronFontDisplay As System.Windows.Forms.Label
    Friend WithEvents cmdChevronFont As System.Windows.Forms.Button
    Friend WithEvents lblTPMarkersStrategies As System.Windows.Forms.Label
    Friend WithEvents lblColorTPMarkersStrategies As System.Windows.Forms.Label
    Friend WithEvents cmdColorTPMarkersStrategies As System.Windows.Forms.Button
    Friend WithEvents lblColorTPMarkersBrokerage As System.Windows.Forms.Label
    Friend WithEvents cmdColorTPMarkersBrokerage As System.Windows.Forms.Button
    Friend WithEvents lblTPMarkersBrokerage As System.Windows.Forms.Label
    Friend WithEvents chkPlotVotedSignals As System.Windows.Forms.CheckBox
    Friend WithEvents chkLogScale As System.Windows.Forms.CheckBox
    Friend WithEvents txtTarget3 As System.Windows.Forms.TextBox
    Friend WithEvents txtTarget2 As System.Windows.Forms.TextBox
    Friend WithEvents txtTarget1 As System.Windows.Forms.TextBox
    Friend WithEvents lblPercent3 As System.Windows.Forms.Label
    Friend WithEvents lblPercent2 As System.Windows.Forms.Label
    Friend WithEvents lblPercent1 As System.Windows.Forms.Label
    Friend WithEvents fraDisplaySettings As System.Windows.Forms.GroupBox
    Friend WithEvents lblVertical As System.Windows.Forms.Label
    Friend WithEvents lblHorizontal As System.Windows.Forms.Label
    Friend WithEvents txtVerticalProjection As System.Windows.Forms.TextBox
    Friend WithEvents txtHorizontalProjection As System.Windows.Forms.TextBox
    Friend WithEvents cmdColorTitleText As System.Windows.Forms.Button
    Friend WithEvents lblColorTitleText As System.Windows.Forms.Label
    Friend WithEvents lblTitleText As System.Windows.Forms.Label
    Friend WithEvents fraDynamicTarget As System.Windows.Forms.GroupBox
    ''' <summary>
    ''' RadioButtons that share a parent container are mutually exclusive in Windows Forms, so
    ''' whether these four act as one choice depends on the container they are added to, such as
    ''' fraDynamicTarget.
    ''' </summary>
    Friend WithEvents optDTNone As System.Windows.Forms.RadioButton
    Friend WithEvents optDTAuto As System.Windows.Forms.RadioButton
    Friend WithEvents optDTShort As System.Windows.Forms.RadioButton
    Friend WithEvents optDTLong As System.Windows.Forms.RadioButton
    Friend WithEvents tabTradeScopes As System.Windows.Forms.TabPage
    Friend WithEvents lblctlTradeScopeSettings As System.Windows.Forms.Label

#Region " Constants "
    ''' <summary>
    ''' These constants are Friend so other types in the assembly can use the same text; since row
    ''' types are plain strings, changing a value changes the result of every comparison made
    ''' against it.
    ''' </summary>
    Friend Const ROW_TYPE_PANE_TITLE As String = "Pane Title"
    Friend Const ROW_TYPE_AREA_TITLE As String = "Area Title"
    Friend Const ROW_TYPE_DATA As String = "Data"
#End Region

#Region " Module-level variables"
    ''' <summary>
    ''' Like the other String fields here, it is Nothing until assigned, which differs from an empty
    ''' string for calls such as Length.
    ''' </summary>
    Private msCustomTemplate As String

    'used to prevent event processing during form initialization
    Private mbInit As Boolean

    Private msSettingsPath As String

    ''' <summary>
    ''' Integer array, the same element type that ColorDialog.CustomColors uses; the array stays
    ''' Nothing until it is dimensioned or assigned.
    ''' </summary>
    Private manCustomColors() As Integer

    'Added to prevent double plots from being added when adding or editing an indicator
    Private moEditedPlot As VTBase80.CPlottableBase
    ''' <summary>
    ''' As an Integer field it starts at 0, which is also a valid index, so a zero value alone does
    ''' not show whether moEditedPlot is set.
    ''' </summary>
    Private mnEditedPlotIndex As Integer

    'The collection of indicators that can be used
    Private mcolAllIndicators As System.Collections.SortedList

    'the collection of systems available
    Private mcolAllSystems As System.Collections.SortedList
    'the collection of stops available
    Private mcolAllStops As System.Collections.SortedList

#Region " Member Variables "
    ''' <summary>
    ''' Being WithEvents, replacing either CGrid reference detaches handlers from the old instance
    ''' and attaches them to the new one.
    ''' </summary>
    Friend WithEvents moGridIndicators As CGrid
    Friend WithEvents moGridSystems As CGrid

    ''' <summary>
    ''' The four DataTables start as Nothing; any code that reads them before they are built will
    ''' fail with a null reference.
    ''' </summary>
    Private mdtIndicators As DataTable
    Private mdtSystems As DataTable
    Private mdtStops As DataTable
    Private mdtPanes As DataTable

#End Region

#End Region

End Class
