Option Strict Off
Option Explicit On

Imports VTBase80
Imports System.Drawing

''' <summary>
''' The margin and clipped-text drawing of CGDIPlus. This surface clips no primitive to a chart
''' area, so drawing into the margin is the same as drawing anywhere else.
''' </summary>
Partial Public Class CGDIPlus

	''' <summary>
	''' Texture handles are the index into matTextures plus this, so no handle is 0.
	''' </summary>
	Private Const TEXTUREHANDLEOFFSET As Integer = 1000

	''' <summary>
	''' The graphs drawn on this surface, keyed by themselves; Render asks each to draw.
	''' </summary>
	Private mcolGraphs As SortedList

	Private Sub LineIntoMargin(ByVal nFlags As Short, ByVal fX1 As Single, ByVal fY1 As Single, ByVal fX2 As Single, ByVal fY2 As Single, ByVal nColor As Integer) Implements IOTPicture.LineIntoMargin
		Line(nFlags, fX1, fY1, fX2, fY2, nColor)
	End Sub

	Private Sub PolyLineIntoMargin(ByRef afCoorX() As Single, ByRef afCoorY() As Single, ByVal nNumPoints As Integer, ByVal nColor As Integer) Implements IOTPicture.PolyLineIntoMargin
		PolyLine(afCoorX, afCoorY, nNumPoints, nColor)
	End Sub

	''' <summary>
	''' Text at (fX, fY) in the active buffer's scale, painted only inside the device rectangle
	''' fLeft..fRight, fTop..fBottom. DrawClippedText paints these after every other primitive.
	''' </summary>
	Private Sub ClipText(ByVal fX As Single, ByVal fY As Single, ByVal nOption As Integer, ByVal fLeft As Single, ByVal fRight As Single, ByVal fTop As Single, ByVal fBottom As Single, ByVal sText As String, ByVal nColor As Integer, ByRef oFont As Object) Implements IOTPicture.ClipText
		Dim nText As Integer

		With matBuffers(mnActiveBuffer)
			.nNumText = .nNumText + 1
			ReDim Preserve .atClipText(.nNumText - 1)
			nText = .nNumText - 1

			.atClipText(nText).sText = sText
			.atClipText(nText).fX = fX
			.atClipText(nText).fY = fY
			.atClipText(nText).oColor = System.Drawing.Color.FromArgb(ReverseColor(nColor) Or &HFF000000)
			.atClipText(nText).tClipRect = RectangleF.FromLTRB(Math.Min(fLeft, fRight), Math.Min(fTop, fBottom), Math.Max(fLeft, fRight), Math.Max(fTop, fBottom))
			If oFont Is Nothing Then
				.atClipText(nText).oFont = CType(moFont.Clone(), Font)
			ElseIf TypeOf (oFont) Is stdole.IFontDisp Then
				.atClipText(nText).oFont = COleConvertor.FontFromIFontDisp(CType(oFont, stdole.IFontDisp))
			Else
				.atClipText(nText).oFont = CType(CType(oFont, Font).Clone(), Font)
			End If
		End With
	End Sub

End Class
