' modMain holds module-wide state for the controls library. It declares Win32 window-class
' helpers, texture constants and the shared gaoTexture table that CVTControlsLib fills and reads.
Imports VTBase80.modLayout

Module modMain
Public Const GCL_STYLE As Integer = -26
Public Const CS_DBLCLKS As Integer = 8
Public Declare Function GetClassLong Lib "user32" Alias "GetClassLongA" _
   (ByVal hWnd As Integer, ByVal nIndex As Integer) As Integer
Public Declare Function SetClassLong Lib "user32" Alias "SetClassLongA" _
   (ByVal hWnd As Integer, ByVal nIndex As Integer, ByVal wNewWord As Integer) As Integer

Public Const MK_SHIFT As Integer = &H4

Public Const TEXTUREPATH As String = "\Textures\Controls.bmp"
Public Const TEXTURESIZE As Short = 256
Public Const TEXTURETRANSPARENCY As Integer = -65281  'RGB(255, 0, 255)

Public gsAppPath As String

''' <summary>
''' The array has nMaxTexture + 1 slots, with indexes 0 to nMaxTexture. It starts empty and
''' InitializeTexture fills it.
''' </summary>
Public gaoTexture(0 To IVTControls.enuTextureID.nMaxTexture) As CTexturedSquare
End Module
