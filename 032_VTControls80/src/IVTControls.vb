' IVTControls is the COM-visible contract a control exposes. It covers position and size, caption
' and appearance, texture style, docking and sliding state, and selection and option-group
' handling. Its nested enums name the control kinds, the four sliding phases, the texture styles
' and text alignment. enuTextureID values double as indexes into gaoTexture. Advise hands the
' control its IVTControlsClient callback object.
Imports System.Runtime.InteropServices
Imports VTBase80.CLayoutElement
Imports VTBase80.enuMouseButtons
Imports VTBase80.enuKeyMasks

''' <summary>
''' The fixed GUID is the interface's COM identity, so changing it breaks existing binary clients.
''' </summary>
<Guid("213BB168-3458-4ECB-8DF5-8E6AA11B7A55")> _
Public Interface IVTControls

    'Interface Variables:
    Enum enuControlTypes
        enuControlsButton = 1
        enuControlsToolTip = 2
        enuControlsLabel = 3
        enuControlsHScrollbar = 4
        enuControlsVScrollbar = 5
        enuControlsCheckbox = 6
        enuControlsComboBox = 7
        enuControlsOptionButton = 8
        enuControlsFrame = 9
        enuControlsStatusbar = 10
        enuControlsGrid = 11
        enuControlsClock = 12
        enuControlsDisplayColors = 13
        enuControlsWorldGrid = 14
        enuControlsAlerts = 15
        enuControlsChartBook = 16
        enuControlsFL = 17
        enuControlsLayout = 18
    End Enum

    ''' <summary>
    ''' These hold two resting states and two in-between states, read through SlidingState.
    ''' </summary>
    Enum enuSlidingState
        enuSlidingStateRestored = 0
        enuSlidingStateMinimizing = 1
        enuSlidingStateMinimized = 2
        enuSlidingStateRestoring = 3
    End Enum

    ''' <summary>
    ''' Members are numbered implicitly from 0. nMaxTexture is the last member and also the upper
    ''' bound of gaoTexture, so new styles must be inserted before it.
    ''' </summary>
    Enum enuTextureID
        enuTextureButtonPlain
        enuTextureButtonRound
        enuTextureCloseButton
        enuTextureToolTip
        enuTextureHScrollbar
        enuTextureVScrollbar
        enuTextureCheckBox
        enuTextureCheckboxRound
        enuTextureCheckMark
        enuTextureOptionButton
        enuTextureOptionButtonRound
        enuTextureComboBox
        enuTextureFrame
        enuTextureFrameThin
        enuTextureWhiteSquare
        enuTextureRTStatus
        enuTextureMarker
        enuTextureLocks
        enuTextureVolume
        enuTextureToolbarButtonRight
        enuTextureToolbarButtonLeft
        enuTextureToolbarButtonTop
        enuTextureToolbarButtonBottom
        enuTexturePencil
        nMaxTexture
    End Enum

    ''' <summary>
    ''' The values are implicitly 0 for left, 1 for right and 2 for center.
    ''' </summary>
    Enum enuAlignment
        vbLeftJustify
        vbRightJustify
        vbCenter
    End Enum

    'Interface Functions:
    Sub Advise(ByVal oClient As IVTControlsClient)

    ReadOnly Property ControlType() As enuControlTypes

    Property Left() As Single
    Property Top() As Single
    Property Width() As Single
    Property Height() As Single
    Property Name() As String
    Property Parent() As IVTControls

    Property Caption() As String
    Property ToolTip() As String
    Property Visible() As Boolean
    Property Enabled() As Boolean
    Property Font() As stdole.Font
    Property BackColor() As Integer
    Property ForeColor() As Integer
    Property Alignment() As IVTControls.enuAlignment
    ''' <summary>
    ''' Style selects which gaoTexture entry the control draws with.
    ''' </summary>
    Property Style() As enuTextureID
    Property Align() As Short
    Property DockedControl() As IVTControls
    ReadOnly Property SlidingState() As enuSlidingState

    Function Reset() As Boolean
    Sub ResetSelection(ByVal oSource As IVTControls)
    Sub Blink(ByVal bActive As Boolean)
    Sub Move(fX As Single, fY As Single, fWidth As Single, fHeight As Single)
    Function Dirty(ByRef sName As String) As Boolean
    Sub Slide(ByVal bIn As Boolean)
    Function DropSupported(ByVal fX As Single, ByVal fY As Single) As Boolean

    Sub ClearOptionGroup(ByVal oControlClicked As IVTControls)

End Interface
