' Value-type records that CGDIPlus keeps for each drawing buffer: TypeDrawBuffer pairs a count
' with an array for each primitive kind, and each element records the geometry, colour and style
' needed to paint it later. ClipText shows how a list grows: it increments nNumText, resizes
' atClipText with ReDim Preserve to that count and fills the last slot in place through
' matBuffers(mnActiveBuffer). Colours are stored as ready System.Drawing.Color values and fonts as
' objects owned by each entry.
Imports System.Drawing
Imports VTBase80

''' <summary>
''' The drawing lists that CGDIPlus keeps per buffer: each primitive is stored in user
''' coordinates of the buffer's scale and painted by RenderBuffer.
''' </summary>
Friend Structure TypeDrawBuffer
    ''' <summary>
    ''' Being a structure, copying a TypeDrawBuffer copies its array references, not the arrays, so
    ''' both copies share the same lists.
    ''' </summary>
    Dim sName As String
    Dim nZOrder As enuZOrder
    Dim bUsed As Boolean
    Dim bDraw As Boolean
    Dim nScale As Integer

    Dim nNumLines As Integer
    Dim nMaxNumLines As Integer
    Dim nDrawStartLine As Integer
    Dim nDrawNumLines As Integer
    Dim atLines() As TypeDrawLine

    Dim nNumPolyLines As Integer
    Dim atPolyLines() As TypeDrawPolyLine
    Dim nNumPolyLinesColor As Integer
    Dim atPolyLinesColors() As TypeDrawPolyLineColors

    Dim nNumStrings As Integer
    Dim nMaxNumStrings As Integer
    Dim nDrawStartString As Integer
    Dim nDrawNumStrings As Integer
    Dim atStrings() As TypeDrawString

    Dim nNumTextures As Integer
    Dim atTextures() As TypeDrawTexture

    Dim nNumPolygons As Integer
    Dim atPolygons() As TypeDrawPolygon

    Dim nNumEllipses As Integer
    Dim atEllipses() As TypeDrawEllipse

    Dim nNumArcs As Integer
    Dim nDrawStartArc As Integer
    Dim nDrawNumArcs As Integer
    Dim atArcs() As TypeDrawArc

    ''' <summary>
    ''' ClipText keeps this equal to the length of atClipText, because it resizes the array to the
    ''' new count each time.
    ''' </summary>
    Dim nNumText As Integer
    Dim atClipText() As TypeDrawClipText
End Structure

Friend Structure TypeDrawLine
    Dim fX1 As Single
    Dim fY1 As Single
    Dim fX2 As Single
    Dim fY2 As Single
    Dim oColor As Color
    Dim nLineStyle As Drawing2D.DashStyle
    Dim nFlags As enuLineFlags
    Dim bXOR As Boolean
End Structure

Friend Structure TypeDrawPolyLine
    Dim afX() As Single
    Dim afY() As Single
    Dim nNumPoints As Integer
    Dim oLineColor As Color
    Dim nLineStyle As Drawing2D.DashStyle
End Structure

''' <summary>
''' This uses a colour array alongside the coordinate arrays, where TypeDrawPolyLine has a single
''' oLineColor.
''' </summary>
Friend Structure TypeDrawPolyLineColors
    Dim afX() As Single
    Dim afY() As Single
    Dim aoLineColor() As Color
    Dim nNumPoints As Integer
    Dim nLineStyle As Drawing2D.DashStyle
End Structure

Friend Structure TypeDrawString
    Dim sText As String
    Dim fX As Single
    Dim fY As Single
    Dim fWidth As Single
    Dim fHeight As Single
    Dim nFormat As enuTextFormat
    Dim oColor As Color
    Dim oFont As Font
End Structure

Friend Structure TypeDrawTexture
    Dim nTextureID As Integer
    Dim fTU1 As Single
    Dim fTV1 As Single
    Dim fTU2 As Single
    Dim fTV2 As Single
    Dim fOffsetX As Single
    Dim fOffsetY As Single
    Dim fX As Single
    Dim fY As Single
End Structure

''' <summary>
''' Polygons and ellipses each carry both an outline colour and a fill colour.
''' </summary>
Friend Structure TypeDrawPolygon
    Dim afX() As Single
    Dim afY() As Single
    Dim nNumPoints As Integer
    Dim oLineColor As Color
    Dim oFillColor As Color
End Structure

Friend Structure TypeDrawEllipse
    Dim fLeft As Single
    Dim fTop As Single
    Dim fRight As Single
    Dim fBottom As Single
    Dim oLineColor As Color
    Dim oFillColor As Color
End Structure

Friend Structure TypeDrawArc
    Dim fLeft As Single
    Dim fTop As Single
    Dim fRight As Single
    Dim fBottom As Single
    Dim fStartingAngle As Single
    Dim fEndingAngle As Single
    Dim oLineColor As Color
    Dim nLineStyle As Drawing2D.DashStyle
End Structure

''' <summary>
''' Text painted only inside tClipRect, which is in device (screen) coordinates.
''' </summary>
Friend Structure TypeDrawClipText
    Dim sText As String
    Dim fX As Single
    Dim fY As Single
    ''' <summary>
    ''' ClipText forces the alpha byte to FF after ReverseColor, so stored clip text is always
    ''' opaque.
    ''' </summary>
    Dim oColor As Color
    ''' <summary>
    ''' ClipText stores a clone of the font or one converted from IFontDisp, never the caller's
    ''' object, so each entry owns its font.
    ''' </summary>
    Dim oFont As Font
    ''' <summary>
    ''' ClipText normalises this rectangle with Min and Max; for example, fLeft 200 and fRight 50
    ''' give X 50 and Width 150.
    ''' </summary>
    Dim tClipRect As RectangleF
End Structure

''' <summary>
''' A bitmap loaded by LoadTexture; nBitmapPixelSize is the size of one texture cell in pixels.
''' </summary>
Friend Structure TypeTextureInfo
    Dim sPath As String
    Dim oImage As Image
    Dim nBitmapPixelSize As Integer
    Dim oTransparentColor As Color
End Structure

''' <summary>
''' The brush CGDIPlus fills with.
''' </summary>
Friend Enum enuPCDBrush
    ''' <summary>
    ''' The values are given explicitly, as 0 and 1.
    ''' </summary>
    Solid = 0
    Hollow = 1
End Enum
