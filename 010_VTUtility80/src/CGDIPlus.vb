' Records chart drawing primitives into numbered buffers and paints them with GDI+ onto a Windows
' Forms control. It serves as both the picture and the graph manager for a list of graphs. Graphs
' create scales and buffers, select a buffer with EnableBuffer, add lines, text, polylines,
' polygons, arcs and textures to it, and mark it with DrawBuffer. RenderEx empties buffer 0, asks
' every graph to redraw, then paints the marked buffers by z-order, converting user coordinates to
' device coordinates through each buffer's scale. Mouse and key input goes to the graphs and
' triggers a render when a handling graph reports itself dirty.
Option Strict Off
Option Explicit On

Imports VTBase80
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging
Imports System.Drawing.Printing
Imports System.Drawing.Text
Imports System.Runtime.InteropServices


''' <summary>
''' Professional Charting objects.
''' Holds the graphic buffers.
''' Takes care of low level drawing.
''' </summary>
''' <remarks>
''' </remarks>
Partial Public Class CGDIPlus
	Implements IOTPicture, IOTGraphManager

	''' <summary>
	''' Control that is drawn on. Resize reads its client size, reversible lines and text
	''' measurement use it, and RenderEx invalidates it when no Graphics has been supplied.
	''' </summary>
	Dim moSurface As Control
	Dim moFont As Font
	''' <summary>
	''' Graphics that every buffer is painted onto. It is only assigned through GraphicsObject and
	''' is never created or disposed here; while it is Nothing, RenderEx does nothing but invalidate
	''' the control.
	''' </summary>
	Dim moGraphics As Graphics
	Dim mnGraphMode As enuPCDGraphMode

	'System drawing related
	Dim mbBufferDrawing As Boolean					'TRUE if drawing operations go to the active buffer, false if they are direct
	Dim mnNumBuffers As Integer = 0					'Number of allocated (non-NULL) buffers
	''' <summary>
	''' Slot 0 is the default buffer that RenderEx clears and refills on every render, and slot 1 is
	''' the non-buffered buffer. CreateBuffer hands out slots from 1 upward, reusing any slot whose
	''' bUsed is False, and grows the array otherwise.
	''' </summary>
	Dim matBuffers() As TypeDrawBuffer				'Array of buffers
	Dim mnNonBufferedBuffer As Integer				'Buffer to use when drawing is not buffered (unidentifiable by the system)
	Dim mfOnePixelSizeX As Single					'Size of 1 pixel in the smallest scale in the X direction
	Dim mfOnePixelSizeY As Single					'Size of 1 pixel in the smallest scale in the Y direction
	Dim mnCurrentBrush As enuPCDBrush
	Dim mnDrawMode As enuPCDDrawMode
	Dim mnLineStyle As enuLineStyle
	Dim mnCurrentColor As Integer
	Dim mdCurrentX As Double
	Dim mdCurrentY As Double
	Dim mnCurrentFillStyle As enuFillStyle
	Dim mnCurrentFillColor As Integer
	Dim mnDrawStyle As Integer
	Dim mnCurrentLineWidth As Integer

	'Saved palette colors
	Dim mnSaveColorWindowFrame As Integer
	Dim mnSaveColorButtonText As Integer
	Dim mnSaveColorInactiveCaptionText As Integer

	'Scales
	Dim mnNumScales As Integer = 0
	''' <summary>
	''' Slot 0 is the whole-surface scale kept by Resize, and CreateUserDevScaleEx hands out slots
	''' from 1 upward. Each buffer's nScale is an index into this array.
	''' </summary>
	Dim matScales() As TypeUserScale

	'clipping
	Dim mnActiveBuffer As Integer
	''' <summary>
	''' Milliseconds the last full render took. The debug overlay in RenderEx shows the value left
	''' by the previous render, divided by 1000.
	''' </summary>
	Dim mdRenderTime As Double

	'Textures
	Dim mnNumTextures As Integer = 0
	''' <summary>
	''' Loaded texture images. A texture handle is its index here plus TEXTUREHANDLEOFFSET.
	''' </summary>
	Dim matTextures() As TypeTextureInfo

	'Crosshairs
	Dim mbCrosshairsVisible As Boolean
	''' <summary>
	''' Crosshair state stored by SetCrossHairs and replayed through DrawCrosshairs at the end of
	''' every render.
	''' </summary>
	Dim mnCrosshairsX As Integer

	'Flags
	Private mbRendering As Boolean
	Dim mbPrinting As Boolean

	Public Event RenderComplete()
	''' <summary>
	''' bLegendOnly is passed ByRef, but both places that raise this event discard whatever a
	''' handler writes to it.
	''' </summary>
	Public Event DrawCrosshairs(ByVal bVisible As Boolean, ByVal nX As Integer, ByRef bLegendOnly As Boolean)

	''' <summary>
	''' Must run before any other member. It sizes the scale array to one slot and the buffer array
	''' to the two reserved buffers, names them and fixes their z-orders. It then clones the
	''' control's font so this object owns its copy, and fills scale 0 through Resize. ReDim without
	''' Preserve drops any buffers from an earlier call, while scale 0 is kept.
	''' </summary>
	Public Sub Initialize(ByVal oPicture As Control)
		Dim sStack As String = String.Empty

		' As in every member that uses this pattern, the exception is caught and logged only when
		' FilterNativeException returns True for it; otherwise it propagates to the caller.
		Try
			mnNumScales = 1
			ReDim Preserve matScales(0)
			mnNumBuffers = 2
			ReDim matBuffers(mnNumBuffers - 1)

			'Set the name & Z order of the default buffers
			matBuffers(0).sName = "Default buffer"
			matBuffers(0).nZOrder = enuZOrder.Charts
			matBuffers(0).bUsed = True

			'There is always a non-buffered buffer (we do the clearing and
			'drawing when asked to do a non-buffered draw operation)
			mnNonBufferedBuffer = 1
			matBuffers(mnNonBufferedBuffer).sName = "Non-buffer drawing"
			matBuffers(mnNonBufferedBuffer).nZOrder = enuZOrder.Texts
			matBuffers(mnNonBufferedBuffer).bUsed = True
			matBuffers(mnNonBufferedBuffer).nScale = 0

			mcolGraphs = New SortedList

			'Make sure the surface is up to date
			oPicture.Refresh()
			' A clone lets Terminate and SetGraphFont dispose moFont without touching the
			' control's own font.
			moFont = CType(oPicture.Font.Clone, Font)

			moSurface = oPicture
			mfOnePixelSizeX = 1
			mfOnePixelSizeY = 1
			mnGraphMode = enuPCDGraphMode.Preview

			' Resize reads moSurface, so it has to come after the assignment above.
			Resize()
		Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sStack)
			modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStack, False)
		End Try
	End Sub

	''' <summary>
	''' Disposes the owned default font and drops the surface and the graph list. Graphs in the old
	''' list are not terminated here; DeleteGraph with Nothing is the path that calls Terminate on
	''' each one.
	''' </summary>
	Public Sub Terminate()
		Dim sStack As String = String.Empty

		Try
			If moFont IsNot Nothing Then
				moFont.Dispose()
			End If

			moFont = Nothing
			moSurface = Nothing
			mcolGraphs = New SortedList
		Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sStack)
			modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStack, False)
		End Try
	End Sub

	''' <summary>
	''' The setter only stores the reference. The caller keeps ownership and must replace it before
	''' disposing it, because RenderEx, RenderBuffer and the immediate Line and Text paths all draw
	''' onto it.
	''' </summary>
	Public Property GraphicsObject() As Graphics
		Get
			Dim sStack As String = String.Empty

			Try
				Return moGraphics
			Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sStack)
				modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStack, False)
			End Try
		End Get
		Set(ByVal Value As Graphics)
			moGraphics = Value
		End Set
	End Property

	''' <summary>
	''' Resets scale 0 so that its device and user rectangles are both the control's client area at
	''' origin 0. With the two equal and not logarithmic, NeedToScale is False for scale 0 and user
	''' coordinates are drawn as pixels. Example: a 640 by 480 client gives both rectangles 0, 0,
	''' 640, 480. Other scales are untouched.
	''' </summary>
	Public Sub Resize()
		Dim sStack As String = String.Empty

		Try
			'Do nothing if we don't have a valid surface
			If moSurface Is Nothing Then Exit Sub

			Dim nScale As Integer = 0

			'No need to create a buffer item for scaling, since
			'the background will clear the whole background and it
			'will be changing every time the user redraws the screen.
			matScales(nScale).tDevScale.fOriginX = 0
			matScales(nScale).tDevScale.fOriginY = 0
			matScales(nScale).tDevScale.fWidth = moSurface.ClientSize.Width
			matScales(nScale).tDevScale.fHeight = moSurface.ClientSize.Height

			matScales(nScale).tUserScale.fOriginX = 0
			matScales(nScale).tUserScale.fOriginY = 0
			matScales(nScale).tUserScale.fWidth = matScales(nScale).tDevScale.fWidth
			matScales(nScale).tUserScale.fHeight = matScales(nScale).tDevScale.fHeight

			matScales(nScale).bUsed = True
		Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sStack)
			modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStack, False)
		End Try
	End Sub

	''' <summary>
	''' Offers the key to every graph, not just the first that accepts it, and returns True when any
	''' graph handled it. A single Render follows only when some handling graph is of type IGraphEx
	''' and reports Dirty. Other graphs that handle the key cause no redraw here.
	''' </summary>
	Public Function KeyDown(ByVal nKeyCode As Short, ByVal nShift As enuKeyMasks) As Boolean Implements IOTGraphManager.KeyDown
		Dim sStack As String = String.Empty
		Dim bHandled As Boolean

		Try
			Dim bNeedRefresh As Boolean

			If mcolGraphs Is Nothing Then Exit Function

			'Reverse z-order so that upper ones handle the messages first
			For Each oGraph As IOTGraph In mcolGraphs.Values
				If oGraph.KeyDown(nKeyCode, nShift) Then
					bHandled = True

					If oGraph.Type = enuGraphType.IGraphEx Then
						bNeedRefresh = bNeedRefresh Or oGraph.Dirty
					End If
				End If
			Next oGraph

			If bNeedRefresh Then
				Render()
			End If
		Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sStack)
			modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStack, False)
		End Try

		Return bHandled
	End Function

	''' <summary>
	''' Unlike the other input handlers, this one stops at the first graph that accepts the double
	''' click and returns True. It never renders, and it returns False when no graph takes the click
	''' or the list is Nothing.
	''' </summary>
	Public Function DoubleClick(ByVal fX As Single, ByVal fY As Single) As Boolean Implements IOTGraphManager.DoubleClick
		Dim sStack As String = String.Empty

		Try
			If mcolGraphs Is Nothing Then Exit Function

			'Reverse z-order so that upper ones trap the messages first
			For Each oGraph As IOTGraph In mcolGraphs.Values
				If oGraph.DblClick(fX, fY, 0, 0, 0, 0) Then
					Return True
				End If
			Next oGraph
		Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sStack)
			modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStack, False)
		End Try
	End Function

	''' <summary>
	''' Dispatched like KeyDown. Every graph sees the event, the result is True if any graph handled
	''' it, and one Render runs afterwards if a handling IGraphEx graph is Dirty.
	''' </summary>
	Public Function MouseDown(ByVal nButton As enuMouseButtons, ByVal nShift As enuKeyMasks, ByVal fX As Single, ByVal fY As Single) As Boolean Implements IOTGraphManager.MouseDown
		Dim sStack As String = String.Empty

		Try
			Dim bHandled As Boolean
			Dim bNeedRefresh As Boolean

			If mcolGraphs Is Nothing Then Exit Function

			'Reverse z-order so that upper ones trap the messages first
			For Each oGraph As IOTGraph In mcolGraphs.Values
				If oGraph.MouseDown(nButton, nShift, fX, fY, 0, 0, 0, 0) Then
					bHandled = True
					If oGraph.Type = enuGraphType.IGraphEx Then
						bNeedRefresh = bNeedRefresh Or oGraph.Dirty
					End If
				End If
			Next oGraph

			If bNeedRefresh Then
				Render()
			End If

			Return bHandled
		Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sStack)
			modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStack, False)
		End Try
	End Function

	''' <summary>
	''' Dispatched like MouseDown. Any handling IGraphEx graph that reports Dirty triggers a full
	''' Render, so such a move repaints every buffer.
	''' </summary>
	Public Function MouseMove(ByVal nButton As enuMouseButtons, ByVal nShift As enuKeyMasks, ByVal fX As Single, ByVal fY As Single) As Boolean Implements IOTGraphManager.MouseMove
		Dim sStack As String = String.Empty

		Try
			Dim bHandled As Boolean

			Dim bNeedRefresh As Boolean

			If mcolGraphs Is Nothing Then Exit Function

			'Reverse z-order so that upper ones trap the messages first
			For Each oGraph As IOTGraph In mcolGraphs.Values
				If oGraph.MouseMove(nButton, nShift, fX, fY, 0, 0, 0, 0) Then
					bHandled = True
					If oGraph.Type = enuGraphType.IGraphEx Then
						bNeedRefresh = bNeedRefresh Or oGraph.Dirty
					End If
				End If
			Next oGraph

			If bNeedRefresh Then
				Render()
			End If

			Return bHandled
		Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sStack)
			modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStack, False)
		End Try
	End Function

	''' <summary>
	''' Dispatched like MouseDown, with the same single Render when a handling IGraphEx graph
	''' reports Dirty.
	''' </summary>
	Public Function MouseUp(ByVal nButton As enuMouseButtons, ByVal nShift As enuKeyMasks, ByVal fX As Single, ByVal fY As Single) As Boolean Implements IOTGraphManager.MouseUp
		Dim sStack As String = String.Empty

		Try
			Dim bHandled As Boolean

			Dim bNeedRefresh As Boolean

			If mcolGraphs Is Nothing Then Exit Function

			'Reverse z-order so that upper ones trap the messages first
			For Each oGraph As IOTGraph In mcolGraphs.Values
				If oGraph.MouseUp(nButton, nShift, fX, fY, 0, 0, 0, 0) Then
					bHandled = True
					If oGraph.Type = enuGraphType.IGraphEx Then
						bNeedRefresh = bNeedRefresh Or oGraph.Dirty
					End If
				End If
			Next oGraph

			If bNeedRefresh Then
				Render()
			End If

			Return bHandled
		Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sStack)
			modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStack, False)
		End Try
	End Function

	''' <summary>
	''' Full rebuild and paint, the same as RenderEx(True).
	''' </summary>
	Public Sub Render()
		Dim sStack As String = String.Empty

		Try
			RenderEx(True)
		Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sStack)
			modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStack, False)
		End Try
	End Sub

	''' <summary>
	''' Rebuilds and paints the whole picture. Every buffer's draw flag is cleared and the default
	''' buffer is emptied. Each graph then redraws itself into the buffers over the full scale 0
	''' rectangle and marks the buffers it wants shown, and the marked buffers are painted bottom to
	''' top by z-order. With bDraw False the graphs still refill the buffers, but nothing is
	''' painted, RenderComplete is not raised and the render time is not updated.
	''' </summary>
	Public Sub RenderEx(ByVal bDraw As Boolean)
		Dim sStack As String = String.Empty

		Try
			' Only buffers whose z-order value lies from 0 to 3 are ever painted by the loop
			' below.
			Const ZNUM_CHARTS As Integer = 3 '0 - 3

			Dim nZOrder As enuZOrder
			Dim nBuffer As Integer
			Dim dStart As Date
			Dim bLegendOnly As Boolean

			'  Record the current time
			dStart = Now

			' A buffer count of zero means Initialize has not run.
			If mnNumBuffers = 0 Then Exit Sub
			If moGraphics Is Nothing Then
				' Without a Graphics nothing can be painted, so the control is only asked to
				' repaint.
				moSurface.Invalidate()
				Exit Sub
			End If

			'Prevent reentrancy
			If mbRendering Then
				Exit Sub
			End If
			mbRendering = True

			Try
				' Clearing every draw flag first means a buffer is painted only if a graph calls
				' DrawBuffer or DrawBufferEx on it during this render.
				DisableBuffers()

				'Always take everything and render everything.
				ClearBuffer(0)

				'Do nothing to the current active buffer
				mnActiveBuffer = 0

				If gbDebug Then
					' The same string is drawn twice, offset by one pixel in each direction and in
					' two colors, so it stays readable on any background. The time shown is the
					' previous render's.
					Text("Render Time: " & Format(mdRenderTime / 1000, "0.00"), 101, 101, 0, 0, 0, Nothing, 0)
					Text("Render Time: " & Format(mdRenderTime / 1000, "0.00"), 100, 100, 0, 0, &HFFFFFF, Nothing, 0)
				End If

				For Each oGraph As IOTGraph In mcolGraphs.Values
					' Each graph receives the scale 0 device rectangle, which is the whole client
					' area, followed by two -1 arguments.
					oGraph.Draw(matScales(0).tDevScale.fOriginX, matScales(0).tDevScale.fOriginY, matScales(0).tDevScale.fWidth, matScales(0).tDevScale.fHeight, -1, -1)
				Next oGraph

				' Exit Sub inside the inner Try still runs its Finally, but it skips
				' RenderComplete.
				If Not bDraw Then
					Exit Sub
				End If

				' Buffer 0 is marked here, after the graphs have filled it, with its full line,
				' string and arc ranges.
				DrawBuffer(0) 'Background always to the top-most window

				'Draw the Z orders from the bottom up
				For nZOrder = 0 To ZNUM_CHARTS
					' Within one z-order, buffers are painted in index order, so a higher index
					' covers a lower one at the same level.
					For nBuffer = 0 To mnNumBuffers - 1
						If matBuffers(nBuffer).nZOrder = nZOrder And matBuffers(nBuffer).bDraw Then
							RenderBuffer(nBuffer)
						End If
					Next nBuffer
				Next nZOrder

				' Raised after all buffers are painted, so a handler can draw crosshairs over the
				' finished picture.
				RaiseEvent DrawCrosshairs(mbCrosshairsVisible, mnCrosshairsX, bLegendOnly)

				' Stored for the debug overlay of the next render.
				mdRenderTime = Now.Subtract(dStart).TotalMilliseconds
			Finally
				mbRendering = False
			End Try

			RaiseEvent RenderComplete()
		Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sStack)
			modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStack, False)
		End Try
	End Sub

	''' <summary>
	''' Paints one buffer's primitives onto moGraphics, one kind at a time in a fixed order. Within
	''' a buffer, polygons therefore cover text and textures, and clipped text is painted last on
	''' top of everything. The buffer's draw flag is not checked here; callers make that decision.
	''' </summary>
	Public Sub RenderBuffer(ByVal nBuffer As Integer)
		Dim sStack As String = String.Empty

		Try
			DrawPrimitiveLines(nBuffer, moGraphics)
			DrawPrimitivePolyLines(nBuffer, moGraphics)
			DrawPrimitivePolyLineWithColors(nBuffer, moGraphics)
			DrawPrimitiveText(nBuffer, moGraphics)
			DrawPrimitiveTextures(nBuffer, moGraphics)
			DrawPrimitivePolygons(nBuffer, moGraphics)
			DrawPrimitiveEllipses(nBuffer, moGraphics)
			DrawPrimitiveArcs(nBuffer, moGraphics)
			DrawClippedText(nBuffer, moGraphics)
		Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sStack)
			modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStack, False)
		End Try
	End Sub

	''' <summary>
	''' Returns True when the user rectangle differs from the device rectangle in any origin or
	''' extent, or when either scale is logarithmic. When it returns False, stored coordinates are
	''' used as device coordinates unchanged. The result defaults to False when no condition holds.
	''' Only the two polyline painters consult it; the other painters always convert.
	''' </summary>
	Private Function NeedToScale(ByRef tFromScale As tScale, ByVal bFromScaleIsLog As Boolean, ByRef tToScale As tScale, ByVal bToScaleIsLog As Boolean) As Boolean
		'Returns TRUE if it's necessary to scale O:From coorinates to To: device coordinates
		'The situations where drawing is done straight from user scale are:
		'1. Scale size the same
		'2. Scale origin the same

		If ((tFromScale.fOriginX <> tToScale.fOriginX) Or _
			 (tFromScale.fOriginY <> tToScale.fOriginY) Or _
			 (tFromScale.fHeight <> tToScale.fHeight) Or _
			 (tFromScale.fWidth <> tToScale.fWidth) Or _
			 bFromScaleIsLog Or bToScaleIsLog) Then

			'Scaling factors are different
			NeedToScale = True
		End If
	End Function

	''' <summary>
	''' Paints the buffer's lines from nDrawStartLine for nDrawNumLines entries, as set by
	''' DrawBuffer or DrawBufferEx. Both end points of each line are converted through the buffer's
	''' scale. nFlags then chooses a framed rectangle, a filled rectangle, a reversible screen line
	''' when the line was recorded in XOR mode, or an ordinary line.
	''' </summary>
	Private Sub DrawPrimitiveLines(ByVal nBuffer As Integer, ByVal oGraphics As Graphics)
		If matBuffers(nBuffer).nDrawNumLines <= 0 Then Exit Sub

		Dim x1 As Single
		Dim x2 As Single
		Dim y1 As Single
		Dim y2 As Single

		Dim nLine As Integer
		Dim oFillBrush As Brush
		Dim oFillColor As System.Drawing.Color
		Dim oPen As Pen

		With matBuffers(nBuffer)
			Dim tDevScale As tScale
			Dim tScale As tScale

			'Create a pen and set the style
			oPen = New Pen(.atLines(.nDrawStartLine).oColor)
			oPen.DashStyle = .atLines(.nDrawStartLine).nLineStyle
			oFillBrush = New SolidBrush(.atLines(.nDrawStartLine).oColor)
			oFillColor = .atLines(.nDrawStartLine).oColor

			'We can scale everything from scale to scale.
			With matScales(.nScale)
				' tScale and tDevScale are copied here, but the conversions below read matScales
				' directly.
				tScale = .tUserScale
				tDevScale = .tDevScale
			End With
			For nLine = .nDrawStartLine To .nDrawStartLine + .nDrawNumLines - 1
				'Get the pairs of coordinates in device scale
				CScaling.ConvertCoordinates(matScales(.nScale), True, .atLines(nLine).fX1, .atLines(nLine).fY1, x1, y1)
				CScaling.ConvertCoordinates(matScales(.nScale), True, .atLines(nLine).fX2, .atLines(nLine).fY2, x2, y2)

				' Filled rectangles only ever swap the brush; every other kind only swaps the pen.
				If .atLines(nLine).nFlags <> enuLineFlags.FillRect Then
					'Change the pen color if necessary
					If Not .atLines(nLine).oColor.Equals(oPen.Color) Or Not (.atLines(nLine).nLineStyle = oPen.DashStyle) Then
						oPen.Dispose()
						oPen = New Pen(.atLines(nLine).oColor)
						oPen.DashStyle = .atLines(nLine).nLineStyle
					End If
				Else
					'Change the brush color if necessary
					If Not .atLines(nLine).oColor.Equals(oFillColor) Then
						oFillBrush.Dispose()

						oFillBrush = New SolidBrush(.atLines(nLine).oColor)
						oFillColor = .atLines(nLine).oColor
					End If
				End If

				If .atLines(nLine).nFlags = enuLineFlags.RectFrame Then
					'Take care of constant scale rendering
					If y2 - y1 < 0 Then
						oGraphics.DrawRectangle(oPen, x1, y2, x2 - x1, y1 - y2 + TIIf(y1 - y2 = 0, 0.01F, 0F))
					Else
						oGraphics.DrawRectangle(oPen, x1, y1, x2 - x1, y2 - y1 + TIIf(y2 - y1 = 0, 0.01F, 0F))
					End If

					oGraphics.DrawRectangle(oPen, x1, y1, x2 - x1, y2 - y1)
				ElseIf .atLines(nLine).nFlags = enuLineFlags.FillRect Then
					'Always draw rectangle as width greater or equal to 0.01
					If y2 - y1 < 0 Then
						oGraphics.FillRectangle(oFillBrush, x1, y2, x2 - x1, y1 - y2 + TIIf(y1 - y2 = 0, 0.01F, 0F))
					Else
						oGraphics.FillRectangle(oFillBrush, x1, y1, x2 - x1, y2 - y1 + TIIf(y2 - y1 = 0, 0.01F, 0F))
					End If
				ElseIf .atLines(nLine).bXOR Then
					' Reversible lines bypass oGraphics. The end points are truncated to whole
					' pixels, converted to screen coordinates and drawn with ControlPaint, so
					' drawing the same line a second time restores the screen.
					ControlPaint.DrawReversibleLine(moSurface.PointToScreen(New System.Drawing.Point(CType(x1, Integer), CType(y1, Integer))), moSurface.PointToScreen(New System.Drawing.Point(CType(x2, Integer), CType(y2, Integer))), System.Drawing.Color.White)
				Else
					oGraphics.DrawLine(oPen, x1, y1, x2, y2)
				End If
			Next nLine
		End With

		' Only the last pen and brush are disposed here; each earlier one was disposed when it was
		' replaced.
		oPen.Dispose()

		oFillBrush.Dispose()
	End Sub

	''' <summary>
	''' Paints every recorded polyline in the buffer and ignores the draw ranges; polylines with
	''' fewer than two points are skipped. When NeedToScale says the buffer's scale is not an
	''' identity, each point is converted; otherwise the stored values are used as pixels directly.
	''' One pen per polyline carries its color and dash style.
	''' </summary>
	Private Sub DrawPrimitivePolyLines(ByVal nBuffer As Integer, ByVal oGraphics As Graphics)
		If matBuffers(nBuffer).nNumPolyLines <= 0 Then Exit Sub

		Dim bLogScale As Boolean
		Dim nPolyLine As Integer
		Dim nPoint As Integer
		Dim oPen As Pen
		Dim tScale As tScale
		Dim tDevScale As tScale
		Dim x As Single
		Dim y As Single
		Dim aPtsArray() As PointF

		With matBuffers(nBuffer)
			For nPolyLine = 0 To .nNumPolyLines - 1
				If .atPolyLines(nPolyLine).nNumPoints > 1 Then
					ReDim aPtsArray(.atPolyLines(nPolyLine).nNumPoints - 1)

					'If the scales are different - scale the points
					With matScales(.nScale)
						tScale = .tUserScale
						tDevScale = .tDevScale
						bLogScale = .bLogScale
					End With

					If NeedToScale(tScale, False, tDevScale, bLogScale) Then
						For nPoint = 0 To .atPolyLines(nPolyLine).nNumPoints - 1
							CScaling.ConvertCoordinates(matScales(.nScale), True, .atPolyLines(nPolyLine).afX(nPoint), .atPolyLines(nPolyLine).afY(nPoint), x, y)
							aPtsArray(nPoint).X = x
							aPtsArray(nPoint).Y = y
						Next nPoint
					Else
						For nPoint = 0 To .atPolyLines(nPolyLine).nNumPoints - 1
							aPtsArray(nPoint).X = .atPolyLines(nPolyLine).afX(nPoint)
							aPtsArray(nPoint).Y = .atPolyLines(nPolyLine).afY(nPoint)
						Next nPoint
					End If

					oPen = New Pen(.atPolyLines(nPolyLine).oLineColor)
					oPen.DashStyle = .atPolyLines(nPolyLine).nLineStyle
					oGraphics.DrawLines(oPen, aPtsArray)
					oPen.Dispose()
				End If
			Next nPolyLine
		End With

	End Sub

	''' <summary>
	''' Paints polylines whose color changes per point. Each point's color covers the path from the
	''' midpoint with the previous point to the midpoint with the next one, so color changes fall
	''' halfway along each segment. Example with points A, B, C: A to midpoint AB is drawn in A's
	''' color, midpoint AB through B to midpoint BC in B's color, and midpoint BC to C in C's color.
	''' Midpoints are computed in user coordinates before conversion.
	''' </summary>
	Private Sub DrawPrimitivePolyLineWithColors(ByVal nBuffer As Integer, ByVal oGraphics As Graphics)
		If matBuffers(nBuffer).nNumPolyLinesColor <= 0 Then Exit Sub

		Dim bIsFirstPoint As Boolean
		Dim bLogScale As Boolean
		Dim x As Single
		Dim y As Single
		Dim nPolyLine As Integer
		Dim nPoint As Integer
		Dim oPen As Pen
		Dim tScale As tScale
		Dim tDevScale As tScale
		Dim aPtLast As PointF
		Dim aPtCurrent As PointF
		Dim aPtNext As PointF

		With matBuffers(nBuffer)
			'Draw in the user scale
			For nPolyLine = 0 To .nNumPolyLinesColor - 1
				If .atPolyLinesColors(nPolyLine).nNumPoints > 1 Then
					'If the scales are different - scale the points
					With matScales(.nScale)
						tScale = .tUserScale
						tDevScale = .tDevScale
						bLogScale = .bLogScale
					End With

					'Initialize the previous point to the first point in the line
					If NeedToScale(tScale, False, tDevScale, bLogScale) Then
						' aPtLast starts at the first point, so the first segment drawn for point
						' 0 has zero length.
						CScaling.ConvertCoordinates(matScales(.nScale), True, .atPolyLinesColors(nPolyLine).afX(0), .atPolyLinesColors(nPolyLine).afY(0), aPtLast.X, aPtLast.Y)
					Else
						aPtLast = New PointF(.atPolyLinesColors(nPolyLine).afX(0), .atPolyLinesColors(nPolyLine).afY(0))
					End If

					For nPoint = 0 To .atPolyLinesColors(nPolyLine).nNumPoints - 1
						'Flag when the point is the last point - because we handle the
						'end of the polyline later
						bIsFirstPoint = (nPoint = (.atPolyLinesColors(nPolyLine).nNumPoints - 1))

						If Not bIsFirstPoint Then
							'Take the midpoint of the 2 points as the transition point
							x = (.atPolyLinesColors(nPolyLine).afX(nPoint) + .atPolyLinesColors(nPolyLine).afX(nPoint + 1)) / 2
							y = (.atPolyLinesColors(nPolyLine).afY(nPoint) + .atPolyLinesColors(nPolyLine).afY(nPoint + 1)) / 2
						End If


						If NeedToScale(tScale, False, tDevScale, bLogScale) Then
							CScaling.ConvertCoordinates(matScales(.nScale), True, .atPolyLinesColors(nPolyLine).afX(nPoint), .atPolyLinesColors(nPolyLine).afY(nPoint), aPtCurrent.X, aPtCurrent.Y)
							CScaling.ConvertCoordinates(matScales(.nScale), True, x, y, aPtNext.X, aPtNext.Y)
						Else
							aPtCurrent = New PointF(.atPolyLinesColors(nPolyLine).afX(nPoint), .atPolyLinesColors(nPolyLine).afY(nPoint))
							aPtNext = New PointF(x, y)
						End If

						' A pen is created and disposed for every point, since each point may have
						' its own color.
						oPen = New Pen(.atPolyLinesColors(nPolyLine).aoLineColor(nPoint))
						oPen.DashStyle = .atPolyLinesColors(nPolyLine).nLineStyle

						oGraphics.DrawLine(oPen, aPtLast, aPtCurrent)

						If Not bIsFirstPoint Then
							oGraphics.DrawLine(oPen, aPtCurrent, aPtNext)
						End If

						' The midpoint just reached becomes the start of the next point's first
						' segment.
						aPtLast = aPtNext

						oPen.Dispose()
					Next nPoint
				End If
			Next nPolyLine
		End With
	End Sub

	''' <summary>
	''' Paints the buffer's strings from nDrawStartString for nDrawNumStrings entries. Each position
	''' is converted through the buffer's scale. A string with zero width or height is drawn at that
	''' point; otherwise it is drawn inside a layout rectangle whose width and height are used
	''' unconverted. The brush is reused while consecutive strings share a color, and the format is
	''' rebuilt for each string from its nFormat flags.
	''' </summary>
	Private Sub DrawPrimitiveText(ByVal nBuffer As Integer, ByVal oGraphics As Graphics)
		Dim oDrawFormat As New StringFormat
		Dim x As Single
		Dim y As Single
		Dim nString As Integer
		Dim oFont As Font
		Dim oColor As System.Drawing.Color
		Dim oTextBrush As Brush
		Dim oStringRect As New RectangleF

		With matBuffers(nBuffer)
			' The early return still disposes the format created above.
			If .nDrawNumStrings <= 0 Then oDrawFormat.Dispose() : Exit Sub

			'Set up the defaults
			oColor = .atStrings(.nDrawStartString).oColor
			oTextBrush = New SolidBrush(.atStrings(nString).oColor)

			For nString = .nDrawStartString To .nDrawStartString + .nDrawNumStrings - 1
				oFont = .atStrings(nString).oFont

				If Not oColor.Equals(.atStrings(nString).oColor) Then
					oTextBrush.Dispose()
					oTextBrush = New SolidBrush(.atStrings(nString).oColor)
					oColor = .atStrings(nString).oColor
				End If

				SetStringFormatFlags(oDrawFormat, .atStrings(nString).nFormat)

				CScaling.ConvertCoordinates(matScales(.nScale), True, .atStrings(nString).fX, .atStrings(nString).fY, x, y)
				If .atStrings(nString).fWidth = 0 Or .atStrings(nString).fHeight = 0 Then
					oGraphics.DrawString(.atStrings(nString).sText, oFont, oTextBrush, x, y, oDrawFormat)
				Else
					oStringRect.X = x : oStringRect.Y = y
					oStringRect.Width = .atStrings(nString).fWidth : oStringRect.Height = .atStrings(nString).fHeight
					oGraphics.DrawString(.atStrings(nString).sText, oFont, oTextBrush, oStringRect, oDrawFormat)
				End If
			Next nString

			oTextBrush.Dispose()
		End With
		oDrawFormat.Dispose()
	End Sub

	''' <summary>
	''' Paints every clipped string in the buffer rather than a draw range. Each string is
	''' positioned through the buffer's scale but clipped to its own rectangle, which is used as
	''' given. The clip is installed on the shared Graphics and reset after each string. All these
	''' strings use the default format flags.
	''' </summary>
	Private Sub DrawClippedText(ByVal nBuffer As Integer, ByVal oGraphics As Graphics)
		Dim oDrawFormat As New StringFormat
		Dim x As Single
		Dim y As Single
		Dim nString As Integer
		Dim oFont As Font
		Dim oColor As System.Drawing.Color
		Dim oTextBrush As Brush
		Dim hRgn As Region

		With matBuffers(nBuffer)
			If .nNumText <= 0 Then oDrawFormat.Dispose() : Exit Sub

			'Set up the defaults
			oColor = .atClipText(.nDrawStartString).oColor
			oTextBrush = New SolidBrush(.atClipText(nString).oColor)

			For nString = 0 To .nNumText - 1
				oFont = .atClipText(nString).oFont

				If Not oColor.Equals(.atClipText(nString).oColor) Then
					oTextBrush.Dispose()
					oTextBrush = New SolidBrush(.atClipText(nString).oColor)
					oColor = .atClipText(nString).oColor
				End If

				SetStringFormatFlags(oDrawFormat, 0)

				CScaling.ConvertCoordinates(matScales(.nScale), True, .atClipText(nString).fX, .atClipText(nString).fY, x, y)

				'The clipping areas are always in screen coordinates
				hRgn = New Region(.atClipText(nString).tClipRect)
				oGraphics.Clip = hRgn

				oGraphics.DrawString(.atClipText(nString).sText, oFont, oTextBrush, x, y, oDrawFormat)

				' ResetClip removes every clip on the Graphics, including one set before this
				' method ran.
				oGraphics.ResetClip()
				hRgn.Dispose()

			Next nString

			oTextBrush.Dispose()
		End With
		oDrawFormat.Dispose()
	End Sub

	''' <summary>
	''' Rebuilds a reused StringFormat from enuTextFormat bits. It starts at no wrapping with near
	''' alignment in both directions, and each flag present then overrides that. Because later
	''' checks win, vertical center beats bottom, right beats center, and character trimming beats
	''' word trimming, which beats path trimming. Trimming is only assigned when a trim flag is set.
	''' </summary>
	Private Sub SetStringFormatFlags(ByVal oDrawFormat As StringFormat, ByVal nFormat As enuTextFormat)
		oDrawFormat.FormatFlags = StringFormatFlags.NoWrap
		oDrawFormat.LineAlignment = StringAlignment.Near

		oDrawFormat.Alignment = StringAlignment.Near

		'And its value with the appropriate flags
		If ((nFormat And enuTextFormat.ALIGN_BOTTOM) <> 0) Then oDrawFormat.LineAlignment = StringAlignment.Far
		If ((nFormat And enuTextFormat.ALIGN_VCENTER) <> 0) Then oDrawFormat.LineAlignment = StringAlignment.Center
		If ((nFormat And enuTextFormat.ALIGN_CENTER) <> 0) Then oDrawFormat.Alignment = StringAlignment.Center
		If ((nFormat And enuTextFormat.ALIGN_RIGHT) <> 0) Then oDrawFormat.Alignment = StringAlignment.Far
		If ((nFormat And enuTextFormat.TRIM_PATH) <> 0) Then oDrawFormat.Trimming = StringTrimming.EllipsisPath
		If ((nFormat And enuTextFormat.TRIM_WORD) <> 0) Then oDrawFormat.Trimming = StringTrimming.EllipsisWord
		If ((nFormat And enuTextFormat.TRIM_CHARACTER) <> 0) Then oDrawFormat.Trimming = StringTrimming.EllipsisCharacter

		If ((nFormat And enuTextFormat.DT_SINGLELINE) <> 0) Then
			' Single-line text also stops being clipped to its layout rectangle.
			oDrawFormat.FormatFlags = StringFormatFlags.NoWrap Or StringFormatFlags.NoClip
		End If
		If ((nFormat And enuTextFormat.DT_NOPREFIX) <> 0) Then
			oDrawFormat.HotkeyPrefix = HotkeyPrefix.None
		End If
	End Sub

	''' <summary>
	''' Paints each recorded texture piece. Its texture index selects an image, the pixel size turns
	''' texture units into pixels, and the transparent color becomes a color key so those pixels are
	''' not drawn. The destination is placed at fX, fY as given, without scale conversion. Example:
	''' fTU1 = 2, fTU2 = 3, fOffsetX = 0 and a pixel size of 16 give a 16-pixel-wide piece copied
	''' from source x = 32.
	''' </summary>
	Private Sub DrawPrimitiveTextures(ByVal nBuffer As Integer, ByVal oGraphics As Graphics)
		Dim nTexture As Integer
		Dim bitmap As Image
		Dim nBitmapPixelSize As Integer
		Dim TransColor As System.Drawing.Color
		Dim imgAttrbutes As New System.Drawing.Imaging.ImageAttributes
		Dim oRect As Rectangle

		With matBuffers(nBuffer)
			If .nNumTextures <= 0 Then imgAttrbutes.Dispose() : Exit Sub

			For nTexture = 0 To .nNumTextures - 1
				'Get the bitmap for the texture index from our buffers
				bitmap = matTextures(.atTextures(nTexture).nTextureID).oImage

				nBitmapPixelSize = matTextures(.atTextures(nTexture).nTextureID).nBitmapPixelSize

				'The texture's transparent color is always in the upper left corner
				'of the split bitmap
				TransColor = matTextures(.atTextures(nTexture).nTextureID).oTransparentColor

				' Setting the key on the single shared ImageAttributes replaces the previous
				' texture's key each time.
				imgAttrbutes.SetColorKey(TransColor, TransColor)

				' Width and height are truncated to whole pixels. The same size is used for the
				' source rectangle, so the image is copied without stretching.
				oRect = New Rectangle(CType(.atTextures(nTexture).fX, Integer), _
					 CType(.atTextures(nTexture).fY, Integer), _
					 CType((.atTextures(nTexture).fTU2 - .atTextures(nTexture).fTU1) * nBitmapPixelSize, Integer), _
					 CType((.atTextures(nTexture).fTV2 - .atTextures(nTexture).fTV1) * nBitmapPixelSize, Integer))

				'Paint the texture from the bitmap into the buffer
				oGraphics.DrawImage(bitmap, oRect, CType((.atTextures(nTexture).fTU1 + .atTextures(nTexture).fOffsetX) * nBitmapPixelSize, Integer), _
					 CType((.atTextures(nTexture).fTV1 + .atTextures(nTexture).fOffsetY) * nBitmapPixelSize, Integer), _
					 oRect.Width, oRect.Height, GraphicsUnit.Pixel, imgAttrbutes)

			Next nTexture
		End With
		imgAttrbutes.Dispose()
	End Sub

	''' <summary>
	''' Paints every polygon in the buffer. Each vertex is converted through the buffer's scale, and
	''' the polygon is filled first and outlined second so the border stays on top of the fill.
	''' </summary>
	Private Sub DrawPrimitivePolygons(ByVal nBuffer As Integer, ByVal oGraphics As Graphics)
		If matBuffers(nBuffer).nNumPolygons <= 0 Then Exit Sub

		Dim nScale As Integer
		Dim nPolygon As Integer
		Dim nPoint As Integer
		Dim oFillBrush As Brush
		Dim oPen As Pen
		Dim x As Single
		Dim y As Single
		Dim aPtsArray() As PointF

		With matBuffers(nBuffer)
			nScale = .nScale
			For nPolygon = 0 To .nNumPolygons - 1
				ReDim aPtsArray(.atPolygons(nPolygon).nNumPoints - 1)
				For nPoint = 0 To .atPolygons(nPolygon).nNumPoints - 1
					CScaling.ConvertCoordinates(matScales(nScale), True, .atPolygons(nPolygon).afX(nPoint), .atPolygons(nPolygon).afY(nPoint), x, y)
					aPtsArray(nPoint).X = x
					aPtsArray(nPoint).Y = y
				Next nPoint

				'Fill the polygon as well
				oFillBrush = New SolidBrush(.atPolygons(nPolygon).oFillColor)
				oGraphics.FillPolygon(oFillBrush, aPtsArray)
				oFillBrush.Dispose()

				'Draw the polygon border:
				oPen = New Pen(.atPolygons(nPolygon).oLineColor)
				oGraphics.DrawPolygon(oPen, aPtsArray)
				oPen.Dispose()
			Next nPolygon
		End With
	End Sub

	Private Sub DrawPrimitiveEllipses(ByVal nBuffer As Integer, ByVal oGraphics As Graphics)
	End Sub

	''' <summary>
	''' Paints arcs from nDrawStartArc for nDrawNumArcs entries, but returns at once if the buffer
	''' holds no arcs at all. The two corners of the bounding box are converted and swapped as
	''' needed, so the box passed to DrawArc has non-negative width and height. Example: converted
	''' corners 50,80 and 10,20 become x 10 to 50 and y 20 to 80.
	''' </summary>
	Private Sub DrawPrimitiveArcs(ByVal nBuffer As Integer, ByVal oGraphics As Graphics)
		If matBuffers(nBuffer).nNumArcs <= 0 Then Exit Sub

		Dim nScale As Integer
		Dim nArc As Integer
		Dim oPen As Pen
		Dim x1 As Single
		Dim y1 As Single
		Dim x2 As Single
		Dim y2 As Single
		Dim fTemp As Single

		With matBuffers(nBuffer)

			nScale = .nScale

			For nArc = .nDrawStartArc To .nDrawStartArc + .nDrawNumArcs - 1
				CScaling.ConvertCoordinates(matScales(nScale), True, .atArcs(nArc).fLeft, .atArcs(nArc).fTop, x1, y1)
				CScaling.ConvertCoordinates(matScales(nScale), True, .atArcs(nArc).fRight, .atArcs(nArc).fBottom, x2, y2)

				If x1 > x2 Then
					fTemp = x2 : x2 = x1 : x1 = fTemp
				End If
				If y2 < y1 Then
					fTemp = y2 : y2 = y1 : y1 = fTemp
				End If

				oPen = New Pen(.atArcs(nArc).oLineColor)
				' The pen is disposed even if DrawArc throws. fEndingAngle holds the sweep that
				' IOTPicture.Arc takes.
				Try
					oGraphics.DrawArc(oPen, x1, y1, x2 - x1, y2 - y1, .atArcs(nArc).fStartingAngle, .atArcs(nArc).fEndingAngle)
				Finally
					If oPen IsNot Nothing Then oPen.Dispose()
				End Try
			Next nArc
		End With
	End Sub

	Private Sub DrawEllipseSegment(ByVal hdc As Long, _
		 ByVal fOriginX As Single, ByVal fOriginY As Single, _
		 ByVal fX1 As Single, ByVal fY1 As Single, _
		 ByVal fX2 As Single, ByVal fY2 As Single, _
		 ByVal hPenOutline As Long, ByVal hPenFill As Long)
	End Sub

	''' <summary>
	''' Clears the draw flag on every slot, used or not, so RenderEx paints only buffers that are
	''' marked again during the current render.
	''' </summary>
	Private Sub DisableBuffers()
		Dim nLine As Integer

		For nLine = 0 To mnNumBuffers - 1
			matBuffers(nLine).bDraw = False
		Next nLine
	End Sub

	''' <summary>
	''' Swaps the low and high bytes of the 24-bit color and keeps the top byte, converting between
	''' the &amp;HBBGGRR and &amp;HRRGGBB layouts. Example: &amp;H00112233 splits into 11, 22 and 33
	''' and comes back as &amp;H00332211. Callers Or in &amp;HFF000000 afterwards so Color.FromArgb
	''' receives an opaque value.
	''' </summary>
	Public Shared Function ReverseColor(ByVal nColor As Integer) As Integer
		Dim sStack As String = String.Empty

		Try
			Dim nTrans As Integer
			Dim nRed As Integer
			Dim nGreen As Integer
			Dim nBlue As Integer

			'Get the high byte
			nTrans = nColor And &HFF000000

			'Get the color components in &HBBGGRR format
			nColor = nColor And &HFFFFFF

			nRed = nColor \ 65536 Mod 256
			nGreen = nColor \ 256 Mod 256
			nBlue = nColor \ 1 Mod 256

			Return (nBlue * 65536 + nGreen * 256 + nRed) Or nTrans
		Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sStack)
			modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStack, False)
		End Try
	End Function

	''' <summary>
	''' Marks a scale as logarithmic, which makes NeedToScale return True for it, so polyline points
	''' on that scale are always converted. The index is not range-checked here; an out-of-range
	''' value raises an exception that is handled by the filter below.
	''' </summary>
	Public Sub SetLogScale(ByVal nScale As Integer, ByVal bLogScale As Boolean)
		Dim sStack As String = String.Empty

		Try
			matScales(nScale).bLogScale = bLogScale
		Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sStack)
			modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStack, False)
		End Try
	End Sub

	'NOTE:  Getting rid of the graph manager interface in the future
	Private Sub AddGraph(ByVal oGraph As VTBase80.IOTGraph, ByVal nChartZone As enuPCDChartZone) Implements IOTGraphManager.AddGraph
		mcolGraphs.Add(oGraph, oGraph)
		oGraph.Initialize(Me, Me, Nothing)
	End Sub

	''' <summary>
	''' Removes graphs in one of three ways. Nothing terminates all graphs and replaces the list; a
	''' number is taken as a position in the list's sorted order; anything else is cast to a graph
	''' and removed by key. Each graph is terminated before it leaves the list.
	''' </summary>
	Private Sub DeleteGraph(ByRef vGraph As Object) Implements IOTGraphManager.DeleteGraph
		Dim nGraph As Integer
		Dim oGraph As IOTGraph

		If mcolGraphs Is Nothing Then Exit Sub

		'If vGraph is nothing, delete all the graphs
		If vGraph Is Nothing Then
			'Delete all the graphs:
			For Each oGraph In mcolGraphs.Values
				TerminateGraphObj(oGraph)
			Next oGraph

			'Empty the collection
			mcolGraphs = New SortedList
		Else
			If IsNumeric(vGraph) Then
				nGraph = CInt(vGraph)

				'Get the object
				oGraph = CType(mcolGraphs.GetByIndex(nGraph), IOTGraph)
				TerminateGraphObj(oGraph)
				mcolGraphs.RemoveAt(nGraph)
			Else
				oGraph = CType(vGraph, IOTGraph)
				TerminateGraphObj(oGraph)
				mcolGraphs.Remove(oGraph)
			End If

		End If
	End Sub

	Private Sub TerminateGraphObj(ByVal oGraph As VTBase80.IOTGraph)
		oGraph.Terminate()
	End Sub

	Private ReadOnly Property OTPicture() As IOTPicture Implements IOTGraphManager.OTPicture
		Get
			Return Me
		End Get
	End Property

	Private Property GraphMode() As enuPCDGraphMode Implements IOTGraphManager.GraphMode
		Get
			Return mnGraphMode
		End Get
		Set(ByVal Value As enuPCDGraphMode)
			mnGraphMode = Value
		End Set
	End Property

	''' <summary>
	''' Not supported here: raises an error as soon as it is called, as do DeleteSystemPlot and
	''' SelectedGraph below.
	''' </summary>
	Private Function CreateSystemPlot(ByVal oDP As IOTDP, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal sCaption As String, ByVal sName As String, ByVal nPlotType As enuPlotType, ByVal sProgID As String, ByVal oChild As Object) As IOTSystemPlotEx Implements IOTGraphManager.CreateSystemPlot
		Err.Raise(-2147467263, "CGDI.IOTGraphManager_CreateSystemPlot", "Automation error: not implemented.")
		Return Nothing
	End Function

	Private Sub DeleteSystemPlot(ByVal oSystemPlot As IOTSystemPlotEx) Implements IOTGraphManager.DeleteSystemPlot
		Err.Raise(-2147467263, "CGDI.IOTGraphManager_DeleteSystemPlot", "Automation error: not implemented.")
	End Sub

	Private ReadOnly Property SelectedGraph() As IOTGraph Implements IOTGraphManager.SelectedGraph
		Get
			Err.Raise(-2147467263, "CGDI.IOTGraphManager_SelectedGraph (Get)", "Automation error: not implemented.")
			Return Nothing
		End Get
	End Property

#Region " IOTPicture implementation "

	Private ReadOnly Property API() As Boolean Implements IOTPicture.API
		Get
			'CGDI is new enough to support the new API unless otherwise
			'specified
			Return True
		End Get
	End Property

	''' <summary>
	''' Repaints everything through Render.
	''' </summary>
	Private Sub Refresh() Implements IOTPicture.Refresh
		Render()
	End Sub

	''' <summary>
	''' Linear form of CreateUserDevScaleEx.
	''' </summary>
	Private Function CreateUserDevScale(ByVal fDevX As Single, ByVal fDevY As Single, ByVal fDevWidth As Single, ByVal fDevHeight As Single, ByVal fUserX As Single, ByVal fUserY As Single, ByVal fUserWidth As Single, ByVal fUserHeight As Single) As Integer Implements IOTPicture.CreateUserDevScale
		Return CreateUserDevScaleEx(False, fDevX, fDevY, fDevWidth, fDevHeight, fUserX, fUserY, fUserWidth, fUserHeight)
	End Function

	''' <summary>
	''' Returns the index of a new scale that maps a user rectangle onto a device rectangle. The
	''' first free slot from 1 upward is reused. If none is free, the array grows to twice its size
	''' plus 10 and the old size becomes the new index: with one scale the result is 1 and the array
	''' grows to 12 slots. Slot 0 is never returned.
	''' </summary>
	Private Function CreateUserDevScaleEx(ByVal bLog As Boolean, ByVal fDevX As Single, ByVal fDevY As Single, ByVal fDevWidth As Single, ByVal fDevHeight As Single, ByVal fUserX As Single, ByVal fUserY As Single, ByVal fUserWidth As Single, ByVal fUserHeight As Single) As Integer Implements IOTPicture.CreateUserDevScaleEx
		Dim nTmp As Integer
		Dim nNewScale As Integer

		For nTmp = 1 To mnNumScales - 1
			If Not matScales(nTmp).bUsed Then
				nNewScale = nTmp
				Exit For
			End If
		Next nTmp

		If nNewScale = 0 Then
			nNewScale = mnNumScales
			mnNumScales = mnNumScales * 2 + 10
			ReDim Preserve matScales(mnNumScales - 1)
		End If

		With matScales(nNewScale)
			' Zero extents become 1, so every stored width and height is non-zero.
			If fDevWidth = 0 Then
				fDevWidth = 1
			End If
			If fDevHeight = 0 Then
				fDevHeight = 1
			End If

			If fUserWidth = 0 Then
				fUserWidth = 1
			End If
			If fUserHeight = 0 Then
				fUserHeight = 1
			End If

			.bUsed = True
			.bLogScale = bLog

			.tDevScale.fOriginX = fDevX
			' The device rectangle is stored from its bottom edge with a negated height. Example:
			' fDevY = 10 and fDevHeight = 100 store origin 110 and height -100. For a positive
			' user height, the user-to-device ratio in DrawSignal therefore comes out negative in
			' Y.
			.tDevScale.fOriginY = fDevY + fDevHeight
			.tDevScale.fWidth = fDevWidth
			.tDevScale.fHeight = -fDevHeight

			.tUserScale.fOriginX = fUserX
			.tUserScale.fOriginY = fUserY
			.tUserScale.fWidth = fUserWidth
			.tUserScale.fHeight = fUserHeight
		End With

		'Return the new scale ID
		Return nNewScale
	End Function

	''' <summary>
	''' Frees a scale slot for reuse by CreateUserDevScaleEx. 0 and out-of-range indexes are
	''' ignored, so the whole-surface scale cannot be freed. Buffers still pointing at a freed slot
	''' keep that index.
	''' </summary>
	Private Sub DestroyScale(ByVal nScale As Integer) Implements IOTPicture.DestroyScale
		'See if the handle passed is valid:
		If nScale > 0 And nScale < mnNumScales Then
			matScales(nScale).bUsed = False
		End If
	End Sub

	''' <summary>
	''' Returns the index of a new, empty buffer at the given z-order. It uses the first unused slot
	''' from 1 upward or grows the array to twice its size plus 10. Example: right after Initialize
	''' both slots are in use, so the result is 2 and the array grows to 14. The buffer starts on
	''' scale 0, and the graph argument is not stored.
	''' </summary>
	Private Function CreateBuffer(ByVal oGraph As IOTGraph, ByVal nZOrder As enuZOrder, ByVal sDescription As String) As Integer Implements IOTPicture.CreateBuffer
		Dim nTmp As Integer
		Dim nNewBuffer As Integer

		For nTmp = 1 To mnNumBuffers - 1
			If Not matBuffers(nTmp).bUsed Then
				nNewBuffer = nTmp
				Exit For
			End If
		Next nTmp

		If nNewBuffer = 0 Then
			nNewBuffer = mnNumBuffers
			mnNumBuffers = mnNumBuffers * 2 + 10
			' Slots added by ReDim Preserve have no primitive arrays yet; the ClearBuffer call
			' below allocates them.
			ReDim Preserve matBuffers(mnNumBuffers - 1)
		End If

		'Always enable the buffer as drawn by default, regardless of the current
		'rendering state.  This prevents buffers in which the graph is made invisible
		'from being rendered
		matBuffers(nNewBuffer).sName = sDescription
		matBuffers(nNewBuffer).nZOrder = nZOrder
		matBuffers(nNewBuffer).bUsed = True
		matBuffers(nNewBuffer).nScale = 0

		' ClearBuffer also sets bDraw to False, so the new buffer is painted only after DrawBuffer
		' or DrawBufferEx marks it.
		ClearBuffer(nNewBuffer)

		'Return the handle to the buffer
		Return nNewBuffer
	End Function

	''' <summary>
	''' Empties a buffer, disposing its fonts, and marks the slot unused so CreateBuffer can hand it
	''' out again. Handle 0 is ignored.
	''' </summary>
	Private Sub DestroyBuffer(ByVal nHandle As Integer) Implements IOTPicture.DestroyBuffer
		'See if the handle passed is valid:
		If nHandle > 0 Then
			ClearBuffer(nHandle)
			matBuffers(nHandle).bUsed = False
			matBuffers(nHandle).sName = ""
		End If
	End Sub

	''' <summary>
	''' Resets every primitive list in a buffer to one empty slot with zero counts and draw ranges,
	''' and clears its draw flag. The name, z-order, scale and used flag stay as they are. Fonts
	''' held by stored strings and clipped strings are disposed first, because Text gives each
	''' string its own font. That has to happen before the counts are zeroed, since the counts bound
	''' the disposal loops.
	''' </summary>
	Private Sub ClearBuffer(ByVal nHandle As Integer) Implements IOTPicture.ClearBuffer
		Dim nTmp As Integer
		matBuffers(nHandle).nNumLines = 0
		matBuffers(nHandle).nDrawNumLines = 0
		matBuffers(nHandle).nDrawStartLine = 0
		' A maximum of 0 makes the next Line call grow the array before storing anything.
		matBuffers(nHandle).nMaxNumLines = 0
		ReDim matBuffers(nHandle).atLines(0)

		matBuffers(nHandle).nNumPolyLines = 0
		matBuffers(nHandle).nNumPolyLinesColor = 0
		ReDim matBuffers(nHandle).atPolyLines(0)
		ReDim matBuffers(nHandle).atPolyLinesColors(0)

		For nTmp = 0 To matBuffers(nHandle).nNumStrings - 1
			'Get rid of the font object
			matBuffers(nHandle).atStrings(nTmp).oFont.Dispose()
		Next nTmp

		matBuffers(nHandle).nNumStrings = 0
		matBuffers(nHandle).nDrawNumStrings = 0
		matBuffers(nHandle).nDrawStartString = 0
		matBuffers(nHandle).nMaxNumStrings = 0
		ReDim matBuffers(nHandle).atStrings(0)

		matBuffers(nHandle).nNumTextures = 0
		ReDim matBuffers(nHandle).atTextures(0)

		matBuffers(nHandle).nNumPolygons = 0
		ReDim matBuffers(nHandle).atPolygons(0)

		matBuffers(nHandle).nNumEllipses = 0
		ReDim matBuffers(nHandle).atEllipses(0)

		matBuffers(nHandle).nNumArcs = 0
		matBuffers(nHandle).nDrawStartArc = 0
		matBuffers(nHandle).nDrawNumArcs = 0
		ReDim matBuffers(nHandle).atArcs(0)

		For nTmp = 0 To matBuffers(nHandle).nNumText - 1
			'Get rid of the font object
			matBuffers(nHandle).atClipText(nTmp).oFont.Dispose()
		Next nTmp

		matBuffers(nHandle).nNumText = 0
		ReDim matBuffers(nHandle).atClipText(0)

		matBuffers(nHandle).bDraw = False
	End Sub

	''' <summary>
	''' Selects where later primitives go. Enabling makes the buffer active and, except for buffer
	''' 0, records the scale its primitives are measured in. Disabling returns output to buffer 0
	''' whatever handle is passed. Buffer 0's scale is never changed here.
	''' </summary>
	Private Sub EnableBuffer(ByVal nHandle As Integer, ByVal bEnable As Boolean, ByVal nScale As Integer) Implements IOTPicture.EnableBuffer
		If bEnable Then
			'Turn the buffer on
			mnActiveBuffer = nHandle

			'Make sure to remember the scale for this buffer

			If nHandle > 0 Then
				matBuffers(nHandle).nScale = nScale
			End If

		Else
			'Turn the buffer off
			mnActiveBuffer = 0
		End If
	End Sub

	''' <summary>
	''' Marks a buffer for painting in the current render with its whole line, string and arc lists.
	''' Other primitive kinds are always painted in full once the buffer is marked.
	''' </summary>
	Private Sub DrawBuffer(ByVal nHandle As Integer) Implements IOTPicture.DrawBuffer
		With matBuffers(nHandle)
			.bDraw = True
			.nDrawStartLine = 0
			.nDrawNumLines = .nNumLines
			.nDrawStartString = 0
			.nDrawNumStrings = .nNumStrings
			.nDrawStartArc = 0
			.nDrawNumArcs = .nNumArcs
		End With
	End Sub

	''' <summary>
	''' Marks a buffer for painting but limits its lines and arcs to the given ranges; strings keep
	''' their previous range. A line range that starts below 0, has a negative count, or runs past
	''' the last line is replaced by an empty range. Example: with 10 lines, start 5 and count 6 end
	''' at index 10, beyond the last index 9, so no lines are drawn.
	''' </summary>
	Private Sub DrawBufferEx(ByVal nHandle As Integer, ByVal nDrawStartVertex As Integer, ByVal nDrawNumVertices As Integer, ByVal nDrawStartLine As Integer, ByVal nDrawNumLines As Integer, ByVal nDrawStartArc As Integer, ByVal nDrawNumArcs As Integer) Implements IOTPicture.DrawBufferEx
		With matBuffers(nHandle)
			.bDraw = True

			'NOTE: Only lines are supported right now
			.nDrawStartLine = nDrawStartLine
			.nDrawNumLines = nDrawNumLines
			.nDrawStartArc = nDrawStartArc
			.nDrawNumArcs = nDrawNumArcs
			If nDrawStartLine < 0 Or nDrawNumLines < 0 Or nDrawStartLine + nDrawNumLines - 1 > matBuffers(nHandle).nNumLines - 1 Then
				.nDrawStartLine = 0
				.nDrawNumLines = 0
			End If
		End With
	End Sub

	''' <summary>
	''' Stores the crosshair state and raises DrawCrosshairs at once, without a render. RenderEx
	''' raises it again with the same stored state after every paint.
	''' </summary>
	Private Sub SetCrossHairs(ByVal bVisible As Boolean, ByVal nX As Integer) Implements IOTPicture.SetCrossHairs
		mbCrosshairsVisible = bVisible
		mnCrosshairsX = nX

		Dim bLegendOnly As Boolean
		RaiseEvent DrawCrosshairs(mbCrosshairsVisible, mnCrosshairsX, bLegendOnly)
	End Sub

	''' <summary>
	''' Records one line or rectangle. With buffered drawing it is appended to the active buffer.
	''' Otherwise the non-buffered buffer is emptied, receives only this line, takes the active
	''' buffer's scale, and is painted at once onto moGraphics. The color arrives as &amp;HBBGGRR
	''' and is stored as opaque ARGB, and the current LineStyle and DrawMode fix the dash style and
	''' the XOR flag.
	''' </summary>
	Private Sub Line(ByVal nFlags As Short, ByVal fX1 As Single, ByVal fY1 As Single, ByVal fX2 As Single, ByVal fY2 As Single, ByVal nColor As Integer) Implements IOTPicture.Line
		Dim nBuffer As Integer
		Dim nLine As Integer

		If mbBufferDrawing Then
			'This graphic item has an active buffer - set the new attributes
			'and draw into it:
			nBuffer = mnActiveBuffer
		Else
			'This graphic item belongs to the non-buffered heap
			'and is taken off of the screen every time. Just put it in
			'the non-buffered memory heap and draw it right away
			nBuffer = mnNonBufferedBuffer
			ClearBuffer(nBuffer)
		End If

		'Reverse the color to since it comes in as &HBBGGRR
		nColor = ReverseColor(nColor) Or &HFF000000
		Dim oColor As System.Drawing.Color = System.Drawing.Color.FromArgb(nColor)

		With matBuffers(nBuffer)
			'See if we need to reallocate on the line list
			If .nNumLines >= .nMaxNumLines Then
				' Capacity grows to twice its size plus 100, so from 0 it becomes 100, then 300,
				' then 700.
				.nMaxNumLines = .nMaxNumLines * 2 + 100
				ReDim Preserve .atLines(.nMaxNumLines - 1)
			End If

			'Add a new line into the buffer
			.nNumLines = .nNumLines + 1
			nLine = .nNumLines - 1

			.atLines(nLine).fX1 = fX1
			.atLines(nLine).fY1 = fY1
			.atLines(nLine).fX2 = fX2
			.atLines(nLine).fY2 = fY2
			.atLines(nLine).oColor = oColor
			.atLines(nLine).nLineStyle = mnLineStyle
			.atLines(nLine).nFlags = CType(nFlags, enuLineFlags)
			.atLines(nLine).bXOR = (mnDrawMode = enuPCDDrawMode.XorPen)
		End With

		'If we're not buffered - draw it right away
		If Not mbBufferDrawing Then
			'Make sure we can draw it
			matBuffers(nBuffer).bDraw = True

			'Set the appropriate scale ID
			matBuffers(nBuffer).nScale = matBuffers(mnActiveBuffer).nScale

			With matBuffers(nBuffer)
				.nDrawStartLine = 0
				.nDrawNumLines = .nNumLines
			End With
			' Painted directly rather than through RenderBuffer, so only this buffer's lines are
			' drawn here.
			DrawPrimitiveLines(nBuffer, moGraphics)
		End If
	End Sub

	''' <summary>
	''' Appends a polyline with one color per point to the active buffer, whatever the buffered
	''' drawing setting. Fewer than two points are ignored. Points and colors are copied element by
	''' element, so the caller may reuse its arrays, and each color is converted from &amp;HBBGGRR
	''' to opaque ARGB. The list grows by one slot per call.
	''' </summary>
	Private Sub PolyLineWithColors(ByRef afCoorX() As Single, ByRef afCoorY() As Single, ByVal nNumPoints As Integer, ByRef anColors() As Integer) Implements IOTPicture.PolyLineWithColors
		Dim nPoint As Integer
		Dim nPolyLine As Integer


		If nNumPoints <= 1 Then Exit Sub

		'Note that we set it up in the CURRENTLY SELECTED buffer
		With matBuffers(mnActiveBuffer)
			.nNumPolyLinesColor = .nNumPolyLinesColor + 1
			ReDim Preserve .atPolyLinesColors(.nNumPolyLinesColor - 1)

			nPolyLine = .nNumPolyLinesColor - 1

			'Copy the points
			ReDim .atPolyLinesColors(nPolyLine).afX(nNumPoints - 1)
			ReDim .atPolyLinesColors(nPolyLine).afY(nNumPoints - 1)
			ReDim .atPolyLinesColors(nPolyLine).aoLineColor(nNumPoints - 1)
			.atPolyLinesColors(nPolyLine).nNumPoints = nNumPoints
			.atPolyLinesColors(nPolyLine).nLineStyle = mnLineStyle

			With .atPolyLinesColors(nPolyLine)
				For nPoint = 0 To nNumPoints - 1
					.afX(nPoint) = afCoorX(nPoint)
					.afY(nPoint) = afCoorY(nPoint)
					.aoLineColor(nPoint) = System.Drawing.Color.FromArgb(ReverseColor(anColors(nPoint)) Or &HFF000000)
				Next nPoint
			End With
		End With
	End Sub

	''' <summary>
	''' Same as PolyLineWithColors, but with one color for the whole line; the current LineStyle is
	''' stored with it.
	''' </summary>
	Private Sub PolyLine(ByRef afCoorX() As Single, ByRef afCoorY() As Single, ByVal nNumPoints As Integer, ByVal nColor As Integer) Implements IOTPicture.PolyLine
		Dim nPoint As Integer
		Dim nPolyLine As Integer

		If nNumPoints <= 1 Then Exit Sub

		'Note that we set it up in the CURRENTLY SELECTED buffer
		With matBuffers(mnActiveBuffer)
			.nNumPolyLines = .nNumPolyLines + 1
			ReDim Preserve .atPolyLines(.nNumPolyLines - 1)

			nPolyLine = .nNumPolyLines - 1

			'Copy the points
			ReDim .atPolyLines(nPolyLine).afX(nNumPoints - 1)
			ReDim .atPolyLines(nPolyLine).afY(nNumPoints - 1)
			.atPolyLines(nPolyLine).nNumPoints = nNumPoints
			.atPolyLines(nPolyLine).oLineColor = System.Drawing.Color.FromArgb(ReverseColor(nColor) Or &HFF000000)
			.atPolyLines(nPolyLine).nLineStyle = mnLineStyle

			With .atPolyLines(nPolyLine)
				For nPoint = 0 To nNumPoints - 1
					.afX(nPoint) = afCoorX(nPoint)
					.afY(nPoint) = afCoorY(nPoint)
				Next nPoint
			End With
		End With
	End Sub

	''' <summary>
	''' Records a string with the same buffered and non-buffered behavior as Line, except that the
	''' immediate paint is skipped when there is no Graphics. The color may be Nothing for black, a
	''' number in &amp;HBBGGRR form, or a Color. The font may be Nothing for a copy of the default
	''' font, an OLE font that is converted, or a Font that is cloned. The buffer owns every stored
	''' font, and ClearBuffer disposes it.
	''' </summary>
	Private Sub Text(ByVal sText As String, ByVal fX As Single, ByVal fY As Single, ByVal fWidth As Single, ByVal fHeight As Single, ByVal oColor As Object, ByVal oFont As Object, ByVal nFormat As enuTextFormat) Implements IOTPicture.Text
		Dim nString As Integer
		Dim nBuffer As Integer

		If mbBufferDrawing Then
			'This graphic item has an active buffer - set the new attributes
			'and draw into it:
			nBuffer = mnActiveBuffer
		Else
			'This graphic item belongs to the non-buffered heap
			'and is taken off of the screen every time. Just put it in
			'the non-buffered memory heap and draw it right away
			nBuffer = mnNonBufferedBuffer
			ClearBuffer(nBuffer)
		End If

		With matBuffers(nBuffer)
			If .nNumStrings >= .nMaxNumStrings Then
				' Capacity grows to twice its size plus 5: 0, then 5, 15, 35.
				.nMaxNumStrings = .nMaxNumStrings * 2 + 5
				ReDim Preserve .atStrings(.nMaxNumStrings - 1)
			End If

			'Add a new string into the buffer
			.nNumStrings = .nNumStrings + 1
			nString = .nNumStrings - 1

			.atStrings(nString).sText = sText
			.atStrings(nString).fX = fX
			.atStrings(nString).fY = fY
			.atStrings(nString).fWidth = fWidth
			.atStrings(nString).fHeight = fHeight
			.atStrings(nString).nFormat = nFormat
		End With

		If oColor Is Nothing Then
			matBuffers(nBuffer).atStrings(nString).oColor = System.Drawing.Color.Black
		ElseIf IsNumeric(oColor) Then
			matBuffers(nBuffer).atStrings(nString).oColor = System.Drawing.Color.FromArgb(ReverseColor(CType(oColor, Integer)) Or &HFF000000)
		Else
			matBuffers(nBuffer).atStrings(nString).oColor = CType(oColor, System.Drawing.Color)
		End If

		If oFont Is Nothing Then
			matBuffers(nBuffer).atStrings(nString).oFont = CType(moFont.Clone(), Font)
		ElseIf TypeOf (oFont) Is stdole.IFontDisp Then
			'Convert font from OLE to driver
			matBuffers(nBuffer).atStrings(nString).oFont = COleConvertor.FontFromIFontDisp(CType(oFont, stdole.IFontDisp))
		ElseIf TypeOf (oFont) Is stdole.IFont Then
			'Convert font from OLE to driver
			matBuffers(nBuffer).atStrings(nString).oFont = COleConvertor.FontFromIFont(CType(oFont, stdole.IFont))
		Else
			matBuffers(nBuffer).atStrings(nString).oFont = CType(CType(oFont, System.Drawing.Font).Clone(), System.Drawing.Font)
		End If

		'If we're not buffered - draw it right away
		If Not mbBufferDrawing Then

			'NOTE: If we don't have a graphics context, then we can't
			'draw the text.
			If moGraphics Is Nothing Then Exit Sub

			'Make sure we can draw it
			matBuffers(nBuffer).bDraw = True

			'Set the appropriate scale ID
			matBuffers(nBuffer).nScale = matBuffers(mnActiveBuffer).nScale

			' ClearBuffer reset nDrawStartString to 0, so this range covers the one string just
			' stored.
			matBuffers(nBuffer).nDrawNumStrings = matBuffers(nBuffer).nNumStrings

			DrawPrimitiveText(nBuffer, moGraphics)
		End If
	End Sub

	''' <summary>
	''' Measures with the current default font.
	''' </summary>
	Private Function TextHeight(ByVal sText As String) As Single Implements IOTPicture.TextHeight
		Return TextHeightEx(sText, moFont)
	End Function

	''' <summary>
	''' Measures a string's height in the units of the Graphics used: moGraphics if set, otherwise a
	''' temporary Graphics from the control that is disposed afterwards. OLE fonts are converted to
	''' a temporary Font that is disposed after measuring, while a Font passed in is left to the
	''' caller. Any other font type throws ArgumentException.
	''' </summary>
	Private Function TextHeightEx(ByVal sText As String, ByVal vFont As Object) As Single Implements IOTPicture.TextHeightEx
		Dim oFont As Font
		Dim f As Single
		Dim oG As Graphics
		Dim oSF As StringFormat

		oSF = StringFormat.GenericDefault

		If moGraphics IsNot Nothing Then
			oG = moGraphics
		Else
			oG = moSurface.CreateGraphics()
		End If

		If TypeOf vFont Is Font Then
			oFont = CType(vFont, Font)
			f = oG.MeasureString(sText, oFont, New PointF(0, 0), oSF).Height
		ElseIf TypeOf vFont Is stdole.IFontDisp Then
			oFont = COleConvertor.FontFromIFontDisp(CType(vFont, stdole.IFontDisp))
			f = oG.MeasureString(sText, oFont, New PointF(0, 0), oSF).Height
			oFont.Dispose()
		ElseIf TypeOf vFont Is stdole.IFont Then
			oFont = COleConvertor.FontFromIFont(CType(vFont, stdole.IFont))
			f = oG.MeasureString(sText, oFont, New PointF(0, 0), oSF).Height
			oFont.Dispose()
		Else
			Throw (New ArgumentException("Invalid font type"))
		End If

		oSF.Dispose()
		If (moGraphics IsNot oG) Then
			oG.Dispose()
		End If
		oG = Nothing
		Return f
	End Function

	''' <summary>
	''' Measures with the current default font.
	''' </summary>
	Private Function TextWidth(ByVal sText As String) As Single Implements IOTPicture.TextWidth
		Return TextWidthEx(sText, moFont)
	End Function

	''' <summary>
	''' Width counterpart of TextHeightEx, with the same choice of Graphics, the same font handling,
	''' and the same ArgumentException for other font types.
	''' </summary>
	Private Function TextWidthEx(ByVal sText As String, ByVal vFont As Object) As Single Implements IOTPicture.TextWidthEx
		Dim oFont As Font
		Dim f As Single
		Dim oG As Graphics
		Dim oSF As StringFormat

		oSF = StringFormat.GenericDefault

		If moGraphics IsNot Nothing Then
			oG = moGraphics
		Else
			oG = moSurface.CreateGraphics()
		End If

		If TypeOf vFont Is Font Then
			oFont = CType(vFont, Font)
			f = oG.MeasureString(sText, oFont, New PointF(0, 0), oSF).Width
		ElseIf TypeOf vFont Is stdole.IFontDisp Then
			oFont = COleConvertor.FontFromIFontDisp(CType(vFont, stdole.IFontDisp))
			f = oG.MeasureString(sText, oFont, New PointF(0, 0), oSF).Width
			oFont.Dispose()
		ElseIf TypeOf vFont Is stdole.IFont Then
			oFont = COleConvertor.FontFromIFont(CType(vFont, stdole.IFont))
			f = oG.MeasureString(sText, oFont, New PointF(0, 0), oSF).Width
			oFont.Dispose()
		Else
			Throw (New ArgumentException("Invalid font type"))
		End If

		oSF.Dispose()
		If (moGraphics IsNot oG) Then
			oG.Dispose()
		End If
		oG = Nothing
		Return f
	End Function

	Private Sub ScaleScreenCoordinates(ByVal bConvertToMonitorCoordinates As Boolean, ByVal fX As Single, ByVal fY As Single, ByRef fXAdjusted As Single, ByRef fYAdjusted As Single) Implements IOTPicture.ScaleScreenCoordinates
		'No scaling in CGDIPlus
		fXAdjusted = fX
		fYAdjusted = fY
	End Sub

	''' <summary>
	''' Replaces the default font used by Text when no font is given and by TextHeight and
	''' TextWidth. The old font is disposed first. A Font argument is cloned and OLE fonts are
	''' converted; any other type leaves no default font and throws ArgumentException.
	''' </summary>
	Private Sub SetGraphFont(ByVal oFont As Object) Implements IOTPicture.SetGraphFont
		If moFont IsNot Nothing Then
			moFont.Dispose()
		End If

		If TypeOf oFont Is Font Then
			moFont = CType(CType(oFont, Font).Clone(), Font)
		ElseIf TypeOf oFont Is stdole.IFontDisp Then
			moFont = COleConvertor.FontFromIFontDisp(CType(oFont, stdole.IFontDisp))
		ElseIf TypeOf oFont Is stdole.IFont Then
			moFont = COleConvertor.FontFromIFont(CType(oFont, stdole.IFont))
		Else
			moFont = Nothing
			Throw New ArgumentException("Invalid font type")
		End If
	End Sub

	''' <summary>
	''' Returns the default font converted to an OLE font.
	''' </summary>
	Private Function GetGraphFont() As Object Implements IOTPicture.GetGraphFont
		Return COleConvertor.IFontFromFont(moFont)
	End Function

	Private ReadOnly Property hWnd() As Integer Implements IOTPicture.hWnd
		Get
			Return moSurface.Handle.ToInt32
		End Get
	End Property

	Public ReadOnly Property Surface() As System.Windows.Forms.Control
		Get
			Dim sStack As String = String.Empty

			Try
				Return moSurface
			Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sStack)
				modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStack, False)
			End Try
		End Get
	End Property

	Private Property hDC() As Integer Implements IOTPicture.hDC
		Get
			Throw New NotImplementedException("CGDIPlus does not support IOTPicture.hDC (Get)")
		End Get
		Set(ByVal Value As Integer)
			Throw New NotImplementedException("CGDIPlus does not support IOTPicture.hDC (Set)")
		End Set
	End Property

	''' <summary>
	''' Chooses the path taken by Line and Text. True appends to the active buffer; False paints at
	''' once through the non-buffered buffer. Other primitives ignore this setting.
	''' </summary>
	Private Property BufferDrawing() As Boolean Implements IOTPicture.BufferDrawing
		Get
			Return mbBufferDrawing
		End Get
		Set(ByVal Value As Boolean)
			mbBufferDrawing = Value
		End Set
	End Property

	''' <summary>
	''' Only XorPen has an effect here: lines recorded by Line while it is set are painted as
	''' reversible screen lines.
	''' </summary>
	Private Property DrawMode() As enuPCDDrawMode Implements IOTPicture.DrawMode
		Get
			Return mnDrawMode
		End Get
		Set(ByVal nDrawMode As enuPCDDrawMode)
			mnDrawMode = nDrawMode
		End Set
	End Property

	Private Property LineStyle() As enuLineStyle Implements IOTPicture.LineStyle
		Get
			Return mnLineStyle
		End Get
		Set(ByVal nNewLineStyle As enuLineStyle)
			' Values outside the range from solid to dash-dot-dot are rejected. The stored value
			' is copied into each recorded line, polyline and arc and used as the pen's dash style
			' when painting.
			If nNewLineStyle < enuLineStyle.enuLineStyleSolid OrElse nNewLineStyle > enuLineStyle.enuLineStyleDashDotDot Then
				Throw (New ApplicationException("Invalid line style: " & nNewLineStyle.ToString))
			End If

			mnLineStyle = nNewLineStyle
		End Set
	End Property

	''' <summary>
	''' Returns a handle for the image at a path and loads each path only once. A path matching one
	''' already loaded, ignoring case, returns that texture's handle. A new texture is appended with
	''' its pixel size and its transparent color, which is stored with the alpha byte cleared after
	''' the byte swap. Handles are the index plus TEXTUREHANDLEOFFSET; Texture subtracts the offset
	''' again.
	''' </summary>
	Private Function LoadTexture(ByVal sPath As String, ByVal nBitmapPixelSize As Short, ByVal nTransparentColor As Integer) As Integer Implements IOTPicture.LoadTexture
		Dim nIndex As Integer

		'Try to find a texture item with the current path
		For nIndex = 0 To mnNumTextures - 1
			If StrComp(matTextures(nIndex).sPath, sPath, CompareMethod.Text) = 0 Then
				Return nIndex + TEXTUREHANDLEOFFSET
			End If
		Next nIndex

		'We didn't find it - load it here
		ReDim Preserve matTextures(mnNumTextures)

		With matTextures(mnNumTextures)
			.sPath = sPath

			.oTransparentColor = System.Drawing.Color.FromArgb(ReverseColor(nTransparentColor) And &HFFFFFF)
			.nBitmapPixelSize = nBitmapPixelSize

			' FromFile throws if the file cannot be read. The count below is then not incremented,
			' so the next load overwrites this slot.
			.oImage = System.Drawing.Image.FromFile(sPath)
		End With

		mnNumTextures = mnNumTextures + 1

		'Return the proper index
		Return mnNumTextures - 1 + TEXTUREHANDLEOFFSET
	End Function

	''' <summary>
	''' Appends a piece of a loaded texture to the active buffer. The texture-unit rectangle from
	''' fTU1, fTV1 to fTU2, fTV2, plus the offsets, selects the source. fX, fY is the destination
	''' corner, which DrawPrimitiveTextures uses as device pixels. The handle is turned back into an
	''' array index here.
	''' </summary>
	Private Sub Texture(ByVal nTextureID As Integer, ByVal nColor As Integer, ByVal fTU1 As Single, ByVal fTV1 As Single, ByVal fTU2 As Single, ByVal fTV2 As Single, ByVal fOffsetX As Single, ByVal fOffsetY As Single, ByVal fX As Single, ByVal fY As Single, ByVal fWidth As Single, ByVal fHeight As Single) Implements IOTPicture.Texture
		With matBuffers(mnActiveBuffer)

			'Add a new texture into the buffer
			.nNumTextures = .nNumTextures + 1

			ReDim Preserve .atTextures(.nNumTextures - 1)

			With .atTextures(.nNumTextures - 1)
				.nTextureID = nTextureID - TEXTUREHANDLEOFFSET

				.fTU1 = fTU1
				.fTV1 = fTV1
				.fTU2 = fTU2
				.fTV2 = fTV2
				.fOffsetX = fOffsetX
				.fOffsetY = fOffsetY
				.fX = fX
				.fY = fY
			End With
		End With
	End Sub

	''' <summary>
	''' Builds new three-point arrays on every call and records them as a polygon.
	''' </summary>
	Private Sub Triangle(ByVal fX1 As Single, ByVal fY1 As Single, ByVal fX2 As Single, ByVal fY2 As Single, ByVal fX3 As Single, ByVal fY3 As Single, ByVal nLineColor As Integer, ByVal nFillColor As Integer) Implements IOTPicture.Triangle
		Dim fXCoord(2) As Single
		Dim fYCoord(2) As Single

		fXCoord(0) = fX1 : fYCoord(0) = fY1
		fXCoord(1) = fX2 : fYCoord(1) = fY2
		fXCoord(2) = fX3 : fYCoord(2) = fY3

		Polygon(fXCoord, fYCoord, 3, nLineColor, nFillColor)
	End Sub

	''' <summary>
	''' Appends a filled and outlined polygon to the active buffer, with both colors converted to
	''' opaque ARGB. The coordinate arrays are stored by reference, not copied, so a caller must not
	''' change them until the buffer is cleared. Triangle meets this by passing new arrays each
	''' time.
	''' </summary>
	Private Sub Polygon(ByRef afXCoord() As Single, ByRef afYCoord() As Single, ByVal nNumPoints As Integer, ByVal nLineColor As Integer, ByVal nFillColor As Integer) Implements IOTPicture.Polygon
		With matBuffers(mnActiveBuffer)

			.nNumPolygons = .nNumPolygons + 1
			ReDim Preserve .atPolygons(.nNumPolygons - 1)

			With .atPolygons(.nNumPolygons - 1)
				.oLineColor = System.Drawing.Color.FromArgb(ReverseColor(nLineColor) Or &HFF000000)
				.oFillColor = System.Drawing.Color.FromArgb(ReverseColor(nFillColor) Or &HFF000000)
				.nNumPoints = nNumPoints
				.afX = afXCoord : .afY = afYCoord
			End With
		End With
	End Sub

	''' <summary>
	''' Appends the ellipse's bounding box and both colors to the active buffer and always reports a
	''' count of 1.
	''' </summary>
	Private Sub Ellipse(ByVal fLeft As Single, ByVal fTop As Single, ByVal fRight As Single, ByVal fBottom As Single, ByVal nLineColor As Integer, ByVal nFillColor As Integer, ByVal fXPixelInUserScale As Single, ByVal fYPixelInUserScale As Single, ByRef nCount As Integer) Implements IOTPicture.Ellipse
		With matBuffers(mnActiveBuffer)
			'We will see if we need more than one ellipse later
			nCount = 1

			.nNumEllipses = .nNumEllipses + 1
			ReDim Preserve .atEllipses(.nNumEllipses - 1)

			With .atEllipses(.nNumEllipses - 1)
				.oLineColor = System.Drawing.Color.FromArgb(ReverseColor(nLineColor) Or &HFF000000)
				.oFillColor = System.Drawing.Color.FromArgb(ReverseColor(nFillColor) Or &HFF000000)
				'Get the ellipse coordinates
				.fLeft = fLeft
				.fTop = fTop
				.fRight = fRight
				.fBottom = fBottom
			End With
		End With
	End Sub

	''' <summary>
	''' Appends an arc to the active buffer with its bounding box in user coordinates, the current
	''' LineStyle, and both angles as given. nCount is always set to 1.
	''' </summary>
	Private Sub Arc(ByVal fLeft As Single, ByVal fTop As Single, ByVal fRight As Single, ByVal fBottom As Single, ByVal fStartAngle As Single, ByVal fEndingAngle As Single, ByVal nLineColor As Integer, ByVal fXOnePixelInUserScale As Single, ByVal fYOnePixelInUserScale As Single, ByRef nCount As Integer) Implements IOTPicture.Arc
		With matBuffers(mnActiveBuffer)

			'We will see if we need more than one Arc later
			nCount = 1

			.nNumArcs = .nNumArcs + 1
			ReDim Preserve .atArcs(.nNumArcs - 1)

			With .atArcs(.nNumArcs - 1)
				.oLineColor = System.Drawing.Color.FromArgb(ReverseColor(nLineColor) Or &HFF000000)
				.nLineStyle = mnLineStyle
				.fLeft = fLeft
				.fTop = fTop
				.fRight = fRight
				.fBottom = fBottom

				.fStartingAngle = fStartAngle
				.fEndingAngle = fEndingAngle
			End With
		End With
	End Sub

	''' <summary>
	''' Draws a signal marker centred on fX, fY, sized as 4 device pixels expressed in the active
	''' buffer's user units. Example: a user width of 100 over a device width of 400 gives a
	''' half-width of 4 × 1 × 100 / 400 = 1 user unit. Buy-type triangles put their base at fY plus
	''' the height and their apex at fY minus it; sell-type triangles do the reverse. The colors
	''' pass through Triangle and Line, so they are read in &amp;HBBGGRR form.
	''' </summary>
	Private Sub DrawSignal(ByVal nSignal As enuSignals, ByVal fX As Single, ByVal fY As Single) Implements IOTPicture.DrawSignal
		Dim fAdjustedWidth As Single
		Dim fAdjustedHeight As Single
		Dim nScale As Integer

		'Figure out exactly how big the pixel is on this particular spot
		'on the user's scale:
		nScale = matBuffers(mnActiveBuffer).nScale
		If matScales(nScale).bUsed Then
			fAdjustedWidth = 4 * mfOnePixelSizeX * matScales(nScale).tUserScale.fWidth / matScales(nScale).tDevScale.fWidth
			fAdjustedHeight = 4 * mfOnePixelSizeY * matScales(nScale).tUserScale.fHeight / matScales(nScale).tDevScale.fHeight
		Else
			' An unused scale slot falls back to plain pixel sizes.
			fAdjustedWidth = 4 * mfOnePixelSizeX
			fAdjustedHeight = 4 * mfOnePixelSizeY
		End If

		Select Case nSignal
			Case enuSignals.BuySignal
				Triangle(fX - fAdjustedWidth, fY + fAdjustedHeight, fX, fY - fAdjustedHeight, fX + fAdjustedWidth, fY + fAdjustedHeight, &HFF000000, &HFF00C000)
			Case enuSignals.SellSignal
				Triangle(fX - fAdjustedWidth, fY - fAdjustedHeight, fX + fAdjustedWidth, fY - fAdjustedHeight, fX, fY + fAdjustedHeight, &HFF000000, &HFF0000FF)
			Case enuSignals.IndicatorBuySignal
				Triangle(fX - fAdjustedWidth, fY + fAdjustedHeight, fX, fY - fAdjustedHeight, fX + fAdjustedWidth, fY + fAdjustedHeight, &HFF00C000, &HFFFFFFFF)
			Case enuSignals.IndicatorSellSignal
				Triangle(fX - fAdjustedWidth, fY - fAdjustedHeight, fX + fAdjustedWidth, fY - fAdjustedHeight, fX, fY + fAdjustedHeight, &HFF0000FF, &HFFFFFFFF)
			Case enuSignals.HollowSignal
				' The hollow marker is three quarters of the normal size and is drawn as a filled
				' rectangle followed by its frame.
				fAdjustedWidth = fAdjustedWidth * 3 / 4
				fAdjustedHeight = fAdjustedHeight * 3 / 4

				Line(enuLineFlags.FillRect, fX - fAdjustedWidth, fY - fAdjustedHeight, fX + fAdjustedWidth, fY + fAdjustedHeight, &HFF808000)
				Line(enuLineFlags.RectFrame, fX - fAdjustedWidth, fY - fAdjustedHeight, fX + fAdjustedWidth, fY + fAdjustedHeight, &HFF000000)
			Case enuSignals.PauseUpSignal
				' Pause signals draw a vertical stem plus two strokes from the sides that meet at
				' one end of the stem; the up and down forms differ only in which end and which
				' color.
				Line(0, fX, fY - fAdjustedHeight, fX, fY + fAdjustedHeight, &HFF00C000)
				Line(0, fX - (fAdjustedWidth * 2 / 3), fY, fX, fY - fAdjustedHeight, &HFF00C000)
				Line(0, fX + (fAdjustedWidth * 2 / 3), fY, fX, fY - fAdjustedHeight, &HFF00C000)

			Case enuSignals.PauseDownSignal
				Line(0, fX, fY - fAdjustedHeight, fX, fY + fAdjustedHeight, &HFF0000FF)
				Line(0, fX - (fAdjustedWidth * 2 / 3), fY, fX, fY + fAdjustedHeight, &HFF0000FF)
				Line(0, fX + (fAdjustedWidth * 2 / 3), fY, fX, fY + fAdjustedHeight, &HFF0000FF)
		End Select
	End Sub

	''' <summary>
	''' Not supported here: throws NotImplementedException, as do the members that follow unless
	''' noted otherwise.
	''' </summary>
	Private Sub AsyncSetFocus(ByVal lWndLostFocus As Integer) Implements IOTPicture.AsyncSetFocus
		Throw New NotImplementedException("CGDIPlus does not support IOTPicture.AsyncSetFocus")
	End Sub

	Private Property BackColor() As Integer Implements IOTPicture.BackColor
		Get
			Throw (New NotImplementedException("CGDIPlus does not support IOTPicture.BackColor"))
		End Get
		Set(ByVal Value As Integer)
			Throw (New NotImplementedException("CGDIPlus does not support IOTPicture.BackColor"))
		End Set
	End Property

	Private Sub CancelGraph(ByVal oGraph As IOTGraph) Implements IOTPicture.CancelGraph
		Throw (New NotImplementedException("CGDIPlus does not support IOTPicture.CancelGraph"))
	End Sub

	Private Function Create3DIdentityScale() As Integer Implements IOTPicture.Create3DIdentityScale
		Throw (New NotImplementedException("CGDIPlus does not support IOTPicture.Create3DIdentityScale"))
	End Function

	''' <summary>
	''' Throws inside its own Try. When the filter accepts the exception, it is logged and the
	''' function returns False; otherwise the exception propagates.
	''' </summary>
	Public Function SetChartAreaUserScaleFrom(ByVal nGraphZone As enuPCDChartZone, ByVal nFromScale As Integer) As Boolean Implements IOTPicture.SetChartAreaUserScaleFrom
		Dim sStack As String = String.Empty
		Try
			Throw (New NotImplementedException("CGDIPlus does not support IOTPicture.SetChartAreaUserScaleFrom"))
		Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sStack)
			modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStack, False)
		End Try
	End Function

	Private Function CreateScale(ByVal nGraphZone As enuPCDChartZone, ByVal fOriX As Single, ByVal fOriY As Single, ByVal fExtX As Single, ByVal fExtY As Single) As Integer Implements IOTPicture.CreateScale
		Throw (New NotImplementedException("CGDIPlus does not support IOTPicture.CreateScale"))
	End Function

	Private Property CurrentX() As Single Implements IOTPicture.CurrentX
		Get
			Throw (New NotImplementedException("CGDIPlus does not support IOTPicture.CurrentX"))
		End Get
		Set(ByVal Value As Single)
			Throw (New NotImplementedException("CGDIPlus does not support IOTPicture.CurrentX"))
		End Set
	End Property

	Private Property CurrentY() As Single Implements IOTPicture.CurrentY
		Get
			Throw (New NotImplementedException("CGDIPlus does not support IOTPicture.CurrentY"))
		End Get
		Set(ByVal Value As Single)
			Throw (New NotImplementedException("CGDIPlus does not support IOTPicture.CurrentY"))
		End Set
	End Property

	Private Sub DrawBitmap(ByVal oPicture As Object, ByVal fX As Single, ByVal fY As Single, ByVal Width As Single, ByVal Height As Single, ByVal TransparentColor As Object) Implements IOTPicture.DrawBitmap
		Throw (New NotImplementedException("CGDIPlus does not support IOTPicture.DrawBitmap"))
	End Sub

	Private Property DrawScale() As Integer Implements IOTPicture.DrawScale
		Get
			Throw (New NotImplementedException("CGDIPlus does not support IOTPicture.DrawScale"))
		End Get
		Set(ByVal Value As Integer)
			Throw (New NotImplementedException("CGDIPlus does not support IOTPicture.DrawScale"))
		End Set
	End Property

	Private Property FillColor() As Integer Implements IOTPicture.FillColor
		Get
			Throw (New NotImplementedException("CGDIPlus does not support IOTPicture.FillColor"))
		End Get
		Set(ByVal Value As Integer)
			Throw (New NotImplementedException("CGDIPlus does not support IOTPicture.FillColor"))
		End Set
	End Property

	Private Property FillStyle() As enuFillStyle Implements IOTPicture.FillStyle
		Get
			Throw (New NotImplementedException("CGDIPlus does not support IOTPicture.FillStyle"))
		End Get
		Set(ByVal Value As enuFillStyle)
			Throw (New NotImplementedException("CGDIPlus does not support IOTPicture.FillStyle"))
		End Set
	End Property

	Private Property ForeColor() As Integer Implements IOTPicture.ForeColor
		Get
			Throw (New NotImplementedException("CGDIPlus does not support IOTPicture.ForeColor"))
		End Get
		Set(ByVal Value As Integer)
			Throw (New NotImplementedException("CGDIPlus does not support IOTPicture.ForeColor"))
		End Set
	End Property

	Private Function GetDefaultSettings(ByVal nGraphType As enuGraphType, ByRef oSettings As Object) As Boolean Implements IOTPicture.GetDefaultSettings
		Throw (New NotImplementedException("CGDIPlus does not support IOTPicture.GetDefaultSettings"))
	End Function

	Private Function GetPlotArea(ByVal sCaption As String, ByVal nPlotType As enuPlotType) As enuPCDChartZone Implements IOTPicture.GetPlotArea
		Throw (New NotImplementedException("CGDIPlus does not support IOTPicture.GetPlotArea"))
	End Function

	Private Function GetScale(ByVal nGraphZone As enuPCDChartZone) As Integer Implements IOTPicture.GetScale
		Throw (New NotImplementedException("CGDIPlus does not support IOTPicture.GetScale"))
	End Function

	Private Sub GetScaleInfo(ByVal nScale As Integer, ByVal bUserScale As Boolean, ByRef fOriginX As Single, ByRef fOriginY As Single, ByRef fWidth As Single, ByRef fHeight As Single) Implements IOTPicture.GetScaleInfo
		Throw (New NotImplementedException("CGDIPlus does not support IOTPicture.GetScaleInfo"))
	End Sub

	Private ReadOnly Property UserScales(ByVal nScale As Integer) As TypeUserScale Implements IOTPicture.UserScales
		Get
			Throw (New NotImplementedException("CGDIPlus does not support IOTPicture.UserScales"))
		End Get
	End Property

	Private Function WithinArea(ByVal nScale As Integer, ByVal fX As Single, ByVal fY As Single, ByVal bIncludeBorder As Boolean) As Boolean Implements IOTPicture.WithinArea
		Throw (New NotImplementedException("CGDIPlus does not support IOTPicture.WithinArea"))
	End Function

	Private Sub GraphChange(ByRef oGraph As IOTGraph) Implements IOTPicture.GraphChange
		Throw (New NotImplementedException("CGDIPlus does not support IOTPicture.GraphChange"))
	End Sub

	Private Sub GraphSelChange(ByRef oGraph As IOTGraph) Implements IOTPicture.GraphSelChange
		Throw (New NotImplementedException("CGDIPlus does not support IOTPicture.GraphSelChange"))
	End Sub

	Private ReadOnly Property LeftTBO() As Integer Implements IOTPicture.LeftTBO
		Get
			Throw (New NotImplementedException("CGDIPlus does not support IOTPicture.LeftTBO"))
		End Get
	End Property

	Private Property LineWidth() As Short Implements IOTPicture.LineWidth
		Get
			Throw (New NotImplementedException("CGDIPlus does not support IOTPicture.LineWidth"))
		End Get
		Set(ByVal Value As Short)
			Throw (New NotImplementedException("CGDIPlus does not support IOTPicture.LineWidth"))
		End Set
	End Property

	Private Property MousePointer() As Integer Implements IOTPicture.MousePointer
		Get
			Throw (New NotImplementedException("CGDIPlus does not support IOTPicture.MousePointer"))
		End Get
		Set(ByVal Value As Integer)
			Throw (New NotImplementedException("CGDIPlus does not support IOTPicture.MousePointer"))
		End Set
	End Property

	Private Property Palette(ByVal nPaletteIndex As enuPCDPalette) As Integer Implements IOTPicture.Palette
		Get
			Throw (New NotImplementedException("CGDIPlus does not support IOTPicture.Palette"))
		End Get
		Set(ByVal Value As Integer)
			Throw (New NotImplementedException("CGDIPlus does not support IOTPicture.Palette"))
		End Set
	End Property

	Private Property PlotCaption(ByVal nPlotArea As enuPCDChartZone) As String Implements IOTPicture.PlotCaption
		Get
			Throw (New NotImplementedException("CGDIPlus does not support IOTPicture.PlotCaption"))
		End Get
		Set(ByVal Value As String)
			Throw (New NotImplementedException("CGDIPlus does not support IOTPicture.PlotCaption"))
		End Set
	End Property

	Private Function PointDevToUser(ByVal fDevX As Single, ByVal fDevY As Single, ByRef fUserX As Single, ByRef fUserY As Single, ByVal bPriceMagnet As Boolean, ByVal nScale As Integer) As Boolean Implements IOTPicture.PointDevToUser
		Throw (New NotImplementedException("CGDIPlus does not support IOTPicture.PointDevToUser"))
	End Function

	Private Function PointUserToDev(ByVal fUserX As Single, ByVal fUserY As Single, ByRef fDevX As Single, ByRef fDevY As Single, ByVal bPriceMagnet As Boolean, ByVal nScale As Integer) As Boolean Implements IOTPicture.PointUserToDev
		Throw (New NotImplementedException("CGDIPlus does not support IOTPicture.PointUserToDev"))
	End Function

	Private Function PointVisible(ByVal fX As Single, ByVal fY As Single, ByVal nScale As Integer) As Boolean Implements IOTPicture.PointVisible
		Throw (New NotImplementedException("CGDIPlus does not support IOTPicture.PointVisible"))
	End Function

	Private Property PriceMagnet() As Boolean Implements IOTPicture.PriceMagnet
		Get
			Throw (New NotImplementedException("CGDIPlus does not support IOTPicture.PriceMagnet"))
		End Get
		Set(ByVal Value As Boolean)
			Throw (New NotImplementedException("CGDIPlus does not support IOTPicture.PriceMagnet"))
		End Set
	End Property

	Private Property PriceScalePosition() As enuPriceScalePosition Implements IOTPicture.PriceScalePosition
		Get
			Throw (New NotImplementedException("CGDIPlus does not support IOTPicture.PriceScalePosition"))
		End Get
		Set(ByVal Value As enuPriceScalePosition)
			Throw (New NotImplementedException("CGDIPlus does not support IOTPicture.PriceScalePosition"))
		End Set
	End Property

	Private Sub RecalcChart(ByVal nRecalc As enuRecalcChart, ByRef oCallerPlot As IOTSystemPlotEx) Implements IOTPicture.RecalcChart
		Throw (New NotImplementedException("CGDIPlus does not support IOTPicture.RecalcChart"))
	End Sub

	Private Sub ReleasePlotArea(ByVal nPlotArea As enuPCDChartZone) Implements IOTPicture.ReleasePlotArea
		Throw (New NotImplementedException("CGDIPlus does not support IOTPicture.ReleasePlotArea"))
	End Sub

	Private ReadOnly Property RightTBO() As Integer Implements IOTPicture.RightTBO
		Get
			Throw (New NotImplementedException("CGDIPlus does not support IOTPicture.RightTBO"))
		End Get
	End Property

	Private Function SetDefaultSettings(ByVal nGraphType As enuGraphType, ByRef oSettings As Object) As Boolean Implements IOTPicture.SetDefaultSettings
		Throw (New NotImplementedException("CGDIPlus does not support IOTPicture.SetDefaultSettings"))
	End Function

	Private Property TextAlign() As Integer Implements IOTPicture.TextAlign
		Get
			Throw (New NotImplementedException("CGDIPlus does not support IOTPicture.TextAlign"))
		End Get
		Set(ByVal Value As Integer)
			Throw (New NotImplementedException("CGDIPlus does not support IOTPicture.TextAlign"))
		End Set
	End Property

	Private Property UseClip() As Boolean Implements IOTPicture.UseClip
		Get
			Throw (New NotImplementedException("CGDIPlus does not support IOTPicture.UseClip"))
		End Get
		Set(ByVal Value As Boolean)
			Throw (New NotImplementedException("CGDIPlus does not support IOTPicture.UseClip"))
		End Set
	End Property

	Private Sub VerticalMarker(ByVal nFlags As Short, ByVal fX1 As Single, ByVal fY1 As Single, ByVal fX2 As Single, ByVal fY2 As Single, ByVal lColor As Integer) Implements IOTPicture.VerticalMarker
		Throw (New NotImplementedException("CGDIPlus does not support IOTPicture.VerticalMarker"))
	End Sub

	Private Function XDevToUser(ByVal fDevX As Single, ByVal nScale As Integer) As Single Implements IOTPicture.XDevToUser
		Throw (New NotImplementedException("CGDIPlus does not support IOTPicture.XDevToUser"))
	End Function

	Private Function XUserToDev(ByVal fUserX As Single, ByVal nScale As Integer) As Single Implements IOTPicture.XUserToDev
		Throw (New NotImplementedException("CGDIPlus does not support IOTPicture.XUserToDev"))
	End Function

	Private Function YDevToUser(ByVal fDevY As Single, ByVal nScale As Integer) As Single Implements IOTPicture.YDevToUser
		Throw (New NotImplementedException("CGDIPlus does not support IOTPicture.YDevToUser"))
	End Function

	Private Function YUserToDev(ByVal fUserY As Single, ByVal nScale As Integer) As Single Implements IOTPicture.YUserToDev
		Throw (New NotImplementedException("CGDIPlus does not support IOTPicture.YUserToDev"))
	End Function

	''' <summary>
	''' Behaves like SetChartAreaUserScaleFrom: the exception is logged and False returned when the
	''' filter accepts it; otherwise it propagates.
	''' </summary>
	Public Function Clip(ByVal nChartZone As enuPCDChartZone, ByVal fUserX As Single, ByVal fUserY As Single, ByVal fDevWidth As Single, ByVal fDevHeight As Single, ByVal fHPixelOffset As Single, ByVal fVPixelOffset As Single) As Boolean Implements IOTPicture.Clip
		Dim sStack As String = String.Empty
		Try
			Throw (New NotImplementedException("CGDIPlus does not support IOTPicture.Clip"))
		Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sStack)
			modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStack, False)
		End Try
	End Function

	Private ReadOnly Property OnePixelSizeX() As Single Implements IOTPicture.OnePixelSizeX
		Get
			Throw (New NotImplementedException("CGDIPlus does not support IOTPicture.OnePixelSizeX"))
		End Get
	End Property

	Private ReadOnly Property OnePixelSizeY() As Single Implements IOTPicture.OnePixelSizeY
		Get
			Throw (New NotImplementedException("CGDIPlus does not support IOTPicture.OnePixelSizeY"))
		End Get
	End Property

#End Region

End Class
