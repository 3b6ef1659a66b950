' Declares the designer-side members of a pattern form built on frmBase: Friend WithEvents control
' fields, private data tables and views, settings arrays and a sorted list of statistics results.
' The constructor builds the controls before setting the window icon, and Dispose releases the
' designer's component container before handing off to the base form.
Imports VTUtility80

Partial Friend Class frmPatternsCPRM3
    Inherits VTBase80.frmBase

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' WithEvents lets handler methods elsewhere in this partial class bind through Handles
    ''' clauses, and assigning a new control to one of these fields moves those handlers to it.
    ''' </summary>
    Friend WithEvents cmdEditPattern As System.Windows.Forms.Button
    Friend WithEvents tdbPatterns As C1.Win.C1TrueDBGrid.C1TrueDBGrid
    Friend WithEvents cmdClose As System.Windows.Forms.Button
    Friend WithEvents optTagVisibilityNone As System.Windows.Forms.RadioButton
    Friend WithEvents optTagVisibilityRightEdge As System.Windows.Forms.RadioButton
    Friend WithEvents optTagVisibilityAll As System.Windows.Forms.RadioButton
    Friend WithEvents optPatternVisibilityNone As System.Windows.Forms.RadioButton
    Friend WithEvents optPatternVisibilityRightEdge As System.Windows.Forms.RadioButton
    Friend WithEvents optPatternVisibilityAll As System.Windows.Forms.RadioButton
	Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents fraPatterns As System.Windows.Forms.GroupBox
    Friend WithEvents fraTags As System.Windows.Forms.GroupBox
    Friend WithEvents optPatternVisibilityMostRecent As System.Windows.Forms.RadioButton
    Friend WithEvents optTagVisibilityMostRecent As System.Windows.Forms.RadioButton
    Friend WithEvents cmdStrength As System.Windows.Forms.Button
    Friend WithEvents fraPivots As System.Windows.Forms.GroupBox
    Friend WithEvents chkPivotsST As System.Windows.Forms.CheckBox
    Friend WithEvents chkPivotsMT As System.Windows.Forms.CheckBox
    Friend WithEvents chkPivotsLT As System.Windows.Forms.CheckBox
    Friend WithEvents fraAssistantDisplay As System.Windows.Forms.GroupBox
    Friend WithEvents cmdChangeTextColor As System.Windows.Forms.Button
    Friend WithEvents dlgColor As System.Windows.Forms.ColorDialog
    Friend WithEvents lblAssistantTextColor As System.Windows.Forms.Label
    Friend WithEvents lblAssistantText As System.Windows.Forms.Label
    Friend WithEvents fraFibonacci As System.Windows.Forms.GroupBox
    Friend WithEvents chkFibST As System.Windows.Forms.CheckBox
    Friend WithEvents chkFibMT As System.Windows.Forms.CheckBox
    Friend WithEvents chkFibLT As System.Windows.Forms.CheckBox
    Friend WithEvents txtBarsToRun As System.Windows.Forms.TextBox
    Friend WithEvents fraAnalyzeSettings As System.Windows.Forms.GroupBox
    Friend WithEvents lblAnalyzeBars As System.Windows.Forms.Label
    Friend WithEvents lblNumBarsToAnalyze As System.Windows.Forms.Label
    Friend WithEvents fraRightEdge As System.Windows.Forms.GroupBox
    Friend WithEvents lblDisplayBars As System.Windows.Forms.Label

    Private msSettingsPath As String

    Private mdtPatterns As DataTable
    Private mdtSubPatterns As DataTable
    Private mdtStatistics As DataTable
    Private mdvStatistics As DataView
    Private mdsStatistics As DataSet
    Private mdvSubPatterns As DataView
    Private mdvPatterns As DataView
    Private matPatterns() As CPatternSettings
    Private matPatternsCopy() As CPatternSettings

	'Array of struct for stats
    Private mcolPatternStatResults As SortedList(Of String, TypePatternStatResults())

    ''' <summary>
    ''' InitializeComponent has to run first so the controls exist before anything touches them; the
    ''' icon is read from the Bitmaps folder under the application path, and if that file is missing
    ''' or not a valid icon the constructor throws.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        Me.Icon = New System.Drawing.Icon(modAppUtils.AppPath & "\Bitmaps\VelmeVik.ico")
    End Sub

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' True only for an explicit Dispose call; from the finalizer other managed objects may
        ' already be gone, so the container is left alone.
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

End Class
