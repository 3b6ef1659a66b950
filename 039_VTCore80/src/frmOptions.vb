' Declares the options form's INI section and item names, a brokerage database path, and the
' private state for group signal and filtering settings. It also builds the form through the
' designer's InitializeComponent, disposes it, and declares the WithEvents controls for its tabs
' and group boxes. The constructor runs the frmBase constructor first, then lays out the controls,
' then clears the playback flag. Every INI name is a plain string constant, so any code that reads
' or writes a value must use exactly this text.
#Region "Imports"

Imports VTBase80.clsBase
Imports VTIndicators80.clsIndicators
Imports VTPatternEngine80.clsPatternEngine
Imports VTProcess80.clsProcess
Imports VTProcess80.LookbackWindow.clsLookbackWindow
Imports VTUtility80.modAppUtils
Imports VTUtility80.modCustomFileIO
Imports VTUtility80.modFileUtils
Imports VTUtility80.modRegistryIO
Imports VTVBA80.clsVBA
Imports VTUtility80.frmUpdate

Imports Microsoft.Win32

#End Region

<Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
<ComClass("39014CF6-7066-40E7-AE98-E6B71D96DCA0", "E5BEF5FC-5539-4DFB-BDC6-3B2D0F22BA80")> _
Partial Public Class frmOptions
    Inherits VTBase80.frmBase

#Region "Member Variables"

	' Ini section
    Friend Const INI_SECT_OPTIONS As String = "Options"

	' Ini items
    Private Const INI_ITEM_ShowTipOfTheDay As String = "Show Tips at Startup"
    ''' <summary>
    ''' Each item constant is the literal key text, so editing a string changes the key itself and
    ''' values stored under the old text would no longer match.
    ''' </summary>
    Private Const INI_ITEM_AutoStartLoop As String = "Loop Starts Automatically"
    Private Const INI_ITEM_SHOW_PATTERNS_MENU As String = "Show Patterns Menu"
    Private Const INI_ITEM_FOLIOFN_ON_STARTUP As String = "Launch FOLIOfn on Startup"
    Private Const INI_ITEM_STARTUP_CHOOSE_PROFILE As String = "Choose Profile on Startup"

    Private Const INI_ITEM_DEFAULTEXCHANGE As String = "Default Exchange"
    Private Const INI_ITEM_DEFAULTEXCHANGENAME As String = "Default Exchange Name"
    Private Const INI_ITEM_DEFAULTCOUNTRY As String = "Default Country"

    ''' <summary>
    ''' Friend, like INI_SECT_OPTIONS, so other code in this assembly can use the same key text.
    ''' </summary>
    Friend Const INI_ITEM_AUTOCHARTTEMPLATE As String = "AutoChartTemplate"

	' Ini section
    Private Const INI_SECT_SIG_SETTINGS As String = "Signal Settings"

	' Ini items
    Private Const INI_ITEM_SIG_TOLERANCE As String = "New Signal Tolerance"
    ''' <summary>
    ''' A section name, not an item, even though it follows the item comment above.
    ''' </summary>
    Private Const INI_SECT_FOCUS_LIST As String = "Focus List"

    ''' <summary>
    ''' The key is matched exactly as written, spelling included, so it must stay unchanged for
    ''' stored values to be found.
    ''' </summary>
    Private Const INI_ITEM_SEPERATE As String = "Foli Seperate"

    Private Const INI_SECT_GENERAL As String = "General"

    ''' <summary>
    ''' The leading backslash means this is appended to a folder path that has no trailing
    ''' separator. For example, folder F gives F\Tutorials\Intro.exe.
    ''' </summary>
    Private Const QUICKSTARTEXE As String = "\Tutorials\Intro.exe"
    Private Const QUICKSTARTINIITEM As String = "DisplayQuickStart"

    Private Const INI_SECT_REMOTE As String = "Remote"
	
    Private Const INI_SECT_BROKERAGE As String = "Brokerage Options"

    Private Const INI_SECT_MULTIWINDOW As String = "MULTIWINDOW"

    Private Const INI_SECT_DATA As String = "Data Settings"
    Private Const INI_SECT_DATA_OPTIONS As String = "Data Options"

	''' <summary>
	''' Public, unlike most constants here, so code outside this assembly can also use these names.
	''' </summary>
	Public Const INI_SECT_SCREENCAPTURE As String = "Screen Capture"

	Public Const INI_ITEM_IMGTOOMNINET As String = "Image to Omninet"

    Public Const INI_SECT_GROUPVIEW As String = "TabGroupView"

    ''' <summary>
    ''' The field initializer runs after MyBase.New inside the constructor, so AppPath() is
    ''' evaluated once for each new form, and the backslash joins it to the Brokerage subfolder.
    ''' </summary>
    Private msBrokerageDBPath As String = AppPath() & "\Brokerage\Brokerage.otd"

    ''' <summary>
    ''' No initializer, so this starts at its type's default value.
    ''' </summary>
    Private mtGroupSignalSettings As VTBase80.TypeGroupTraderSettings
    Private mbStartWithPlayback As Boolean

    ''' <summary>
    ''' Starts at the enum's zero value until it is assigned.
    ''' </summary>
    Private mnVotingMethod As VTBase80.enuGroupVotingMethod
    Private mbFilteringEnabled As Boolean

#End Region 'Member Variables

    ''' <summary>
    ''' frmBase is constructed before InitializeComponent creates the controls, so the base form is
    ''' set up before any child control is added.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        InitializeComponent()
        ' A new Boolean field is already False, so this assignment only makes the starting state
        ' explicit.
        mbStartWithPlayback = False
    End Sub

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Managed components are released only on an explicit Dispose call, when disposing is
        ' True, and not during finalization.
        If disposing Then
            ' The container can be Nothing when the designer created no components that need it.
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        ' Runs whether disposing is True or False, so frmBase always gets to release its own
        ' resources.
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' WithEvents allows handlers declared with Handles clauses to attach to these controls, and
    ''' Friend exposes the controls to code in the same assembly.
    ''' </summary>
    Friend WithEvents fraMTCZoom As System.Windows.Forms.GroupBox
    Friend WithEvents lblMTCNumRecIncrement As System.Windows.Forms.Label
    Friend WithEvents chkMTCEnabled As System.Windows.Forms.CheckBox
    Friend WithEvents lblMinMTCPixelsPerBarPX As System.Windows.Forms.Label
    Friend WithEvents txtMinMTCPixelsPerBar As System.Windows.Forms.TextBox
    Friend WithEvents lblMinMTCPixelsPerBar As System.Windows.Forms.Label
    Friend WithEvents lblMTCNumRecIncrementPERC As System.Windows.Forms.Label
    Friend WithEvents txtMTCNumRecIncrement As System.Windows.Forms.TextBox
    Friend WithEvents lblMTCPixelsToSwitchPX As System.Windows.Forms.Label
    Friend WithEvents txtMTCPixelsToSwitch As System.Windows.Forms.TextBox
    Friend WithEvents lblMTCPixelsToSwitch As System.Windows.Forms.Label
    Friend WithEvents chkMTZAutomatic As System.Windows.Forms.CheckBox
    Friend WithEvents chkPlaySort As System.Windows.Forms.CheckBox
    ''' <summary>
    ''' Radio buttons in the same container are mutually exclusive, so only one of them can be
    ''' checked at a time.
    ''' </summary>
    Friend WithEvents optPlaybackRightDate As System.Windows.Forms.RadioButton
    Friend WithEvents optPlaybackHistoryBar As System.Windows.Forms.RadioButton
    Friend WithEvents fraOptions As System.Windows.Forms.GroupBox
    Friend WithEvents tabScreenCapture As System.Windows.Forms.TabPage
    Friend WithEvents chkToSWLive As System.Windows.Forms.CheckBox
    Friend WithEvents chkUserInteractionOptimizations As System.Windows.Forms.CheckBox
    Friend WithEvents chkConfirmClose As System.Windows.Forms.CheckBox
    Friend WithEvents tabGroupSignal As System.Windows.Forms.TabPage
    Friend WithEvents fraMeas As System.Windows.Forms.GroupBox
    ''' <summary>
    ''' Pair of radio buttons; checking one unchecks the other only when both share a parent
    ''' container.
    ''' </summary>
    Friend WithEvents optMeasConsensus As System.Windows.Forms.RadioButton
    Friend WithEvents optMeasChart As System.Windows.Forms.RadioButton
    Friend WithEvents fraGroupSignal As System.Windows.Forms.GroupBox
    Friend WithEvents optConsensus As System.Windows.Forms.RadioButton
    Friend WithEvents optChart As System.Windows.Forms.RadioButton
    Friend WithEvents txtBars As System.Windows.Forms.TextBox
    Friend WithEvents lblBars As System.Windows.Forms.Label
    Friend WithEvents lblLookbackPeriod As System.Windows.Forms.Label
    Friend WithEvents fraVotingMethod As System.Windows.Forms.GroupBox
    ''' <summary>
    ''' Of these three choices, only the at-least option sits beside a percentage text box. A
    ''' TextBox accepts any text, so its value has to be parsed and checked wherever it is read.
    ''' </summary>
    Friend WithEvents optVoteMajority As System.Windows.Forms.RadioButton
    Friend WithEvents lblAtLeast As System.Windows.Forms.Label
    Friend WithEvents txtPercent As System.Windows.Forms.TextBox
    Friend WithEvents optVoteAtLeast As System.Windows.Forms.RadioButton
    Friend WithEvents optVoteAll As System.Windows.Forms.RadioButton
    Friend WithEvents fraPlayback As System.Windows.Forms.GroupBox
    Friend WithEvents fraSim As System.Windows.Forms.GroupBox
    Friend WithEvents chkFutureBars As System.Windows.Forms.CheckBox
    Friend WithEvents tabFocusList As System.Windows.Forms.TabPage
    Friend WithEvents tabMultiWindow As System.Windows.Forms.TabPage
    Friend WithEvents cmbMultiWindowMap As System.Windows.Forms.ComboBox
    Friend WithEvents lblMultiWindowMap As System.Windows.Forms.Label
    Friend WithEvents cmbMultiWindowPositions As System.Windows.Forms.ComboBox
    Friend WithEvents cmbMultiWindowCharts As System.Windows.Forms.ComboBox
    Friend WithEvents lblMultiWindowPositions As System.Windows.Forms.Label
    Friend WithEvents lblMultiWindowCharts As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents optExtended As System.Windows.Forms.RadioButton
    Friend WithEvents optNormal As System.Windows.Forms.RadioButton
    Friend WithEvents fraLeadingIndicator As System.Windows.Forms.GroupBox
    Friend WithEvents lblViewMode As System.Windows.Forms.Label
    Friend WithEvents tabData As System.Windows.Forms.TabPage
    Friend WithEvents fraFiltering As System.Windows.Forms.GroupBox
    ''' <summary>
    ''' Four filtering choices; only one can be checked when all four share a container.
    ''' </summary>
    Friend WithEvents optDontFilterBadTicks As System.Windows.Forms.RadioButton
    Friend WithEvents optFilterBadTicksOT2008 As System.Windows.Forms.RadioButton
    Friend WithEvents optFilterBadTicksVT7 As System.Windows.Forms.RadioButton
    Friend WithEvents optFilterBadTicks As System.Windows.Forms.RadioButton
    Friend WithEvents fraOmniData As System.Windows.Forms.GroupBox
    Friend WithEvents chkAutoFundDistributions As System.Windows.Forms.CheckBox
    Friend WithEvents chkAutoStockDividends As System.Windows.Forms.CheckBox
    Friend WithEvents chkAutoStockSplits As System.Windows.Forms.CheckBox
    Friend WithEvents fraOptionsSettings As System.Windows.Forms.GroupBox
    ''' <summary>
    ''' A NumericUpDown keeps its Value between its Minimum and Maximum, unlike the free-text boxes
    ''' on this form.
    ''' </summary>
    Friend WithEvents updownUpdateChainFrequency As System.Windows.Forms.NumericUpDown
    Friend WithEvents lblUpdateChainSeconds As System.Windows.Forms.Label
    Friend WithEvents lblUpdateChainFrequency As System.Windows.Forms.Label
    Friend WithEvents chkDisableZoomWithSymDblClick As System.Windows.Forms.CheckBox
    Friend WithEvents fraOptionsModelingData As System.Windows.Forms.GroupBox
    ''' <summary>
    ''' Three mutually exclusive choices, provided all three share one parent container.
    ''' </summary>
    Friend WithEvents optModelingDataFirstUse As System.Windows.Forms.RadioButton
    Friend WithEvents optModelingDataManual As System.Windows.Forms.RadioButton
    Friend WithEvents optModelingDataWhenOpenProfile As System.Windows.Forms.RadioButton

End Class
