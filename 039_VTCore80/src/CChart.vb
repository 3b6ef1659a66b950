' Implements the IOTPicture drawing surface for the chart and exposes a few read-only layout
' values. Most members forward text measurement, coordinate conversion, buffering and refresh to
' the host picture in moPicture, and they return default values while no host is attached.
' Coordinates for individual chart areas go through ConvertCoordinates, while the full-plot scale
' uses the host's screen scaling. Visibility tests and scale lookups read the per-area user and
' device rectangles in matScales. Plot areas are claimed and released against the counts in
' matPlotInfo, and each claim or release re-runs FixFullPlotSize. Errors are mostly logged through
' LogError rather than raised, so a failing call usually just yields zero, False or Nothing.
Option Strict On
Option Explicit On

Imports System.Drawing.Imaging
Imports VTBase80
Imports VTUtility80
Imports VTBase80.enuTemplateSource
Imports VTBase80.enuRecalcChart
Imports VTBase80.enuPCDChartZone
Imports VTBase80.enuPatternType
Imports VTBase80.enuTokens
Imports VTBase80.enuBandType
Imports VTBase80.enuSystemLineType
Imports VTSysTimings80.enuSysTimingsEvents
Imports VTBase80.enuDrawMode
Imports VTBase80.enuEasyLanguage
Imports VTBase80.enuTextExtend
Imports VTBase80.enuLabelPosition
Imports VTBase80.enuSettingsSource
Imports VTBase80.enuZoomStatus
Imports VTSysTimings80.enuSysTimingsNotifyType
Imports VTBase80.enuGraphType
Imports VTBase80.enuCapitalizationStyle
Imports VTBase80.enuExpandStatus
Imports VTVotingEngine80.enuVotingId
Imports VTBase80.enuGraphAxisType
Imports VTBase80.enuTerm
Imports VTBase80.enuPriceScalePosition
Imports VTBase80.enuLineStyle
Imports VTBase80.enuFillStyle
Imports VTBase80.enuNoteType
Imports VTBase80.enuAnnotationType

''
' ChartPlot control.  Manage general graph related operations to refresh and repaint data and analysis objects.
'
' Also handles mouse events for things like rubber band selection, drag and drop, and any
' mouse manipulation of the knowledge data (analysis objects).
'
' @remarks Superclasses USPicture.
<ComClass("70F3A3BD-8C95-43BB-972A-DE0919C8618B", "CF27C4D8-A5F6-4DD8-B5EC-5B56A70B9F6E", "1D5C7D8A-4FB8-4639-A6A2-DBCFC57082B2")> _
Partial Public Class CChart
	Implements VTBase80.INSChart, VTBase80.IOTGraph, VTBase80.IOTDataNotify, VTBase80.IOTAnalyzeNotify, VTBase80.IOTPicture, VTBase80.IOTGraphManager, VTBase80.IOTGraphNotify, IDisposable
	
#Region " IOTPicture - Imp "
	
	' Inherited CPicture routines
	Private Function IOTPicture_TextHeightEx(ByVal sText As String, ByVal oFont As Object) As Single Implements VTBase80.IOTPicture.TextHeightEx
		' Any error is logged by the handler and the function then returns 0, so a caller cannot
		' tell a failed measurement from a zero height.
		On Error GoTo ERROR_HANDLER
		
		' With no host picture attached, text cannot be measured and the result stays 0.
		If moPicture Is Nothing Then Exit Function
		
		IOTPicture_TextHeightEx = moPicture.TextHeightEx(sText, oFont)
		
		Exit Function
		
		'** Error handler
ERROR_HANDLER: 
		VTBase80.modOTError.LogError(Err, "CChart.IOTPicture_TextHeightEx")
	End Function
	
	Private Function IOTPicture_TextWidth(ByVal sText As String) As Single Implements VTBase80.IOTPicture.TextWidth
		' Measures with the host's current font, unlike TextWidthEx and TextHeightEx, which are
		' given an explicit font object.
		On Error GoTo ERROR_HANDLER
		
		If moPicture Is Nothing Then Exit Function
		
		IOTPicture_TextWidth = moPicture.TextWidth(sText)
		
		Exit Function
		
		'** Error handler
ERROR_HANDLER: 
		VTBase80.modOTError.LogError(Err, "CChart.IOTPicture_TextWidth")
	End Function
	
	Private Function IOTPicture_TextWidthEx(ByVal sText As String, ByVal oFont As Object) As Single Implements VTBase80.IOTPicture.TextWidthEx
		On Error GoTo ERROR_HANDLER
		
		If moPicture Is Nothing Then Exit Function
		
		IOTPicture_TextWidthEx = moPicture.TextWidthEx(sText, oFont)
		
		Exit Function
		
		'** Error handler
ERROR_HANDLER: 
		VTBase80.modOTError.LogError(Err, "CChart.IOTPicture_TextWidthEx")
	End Function
	
	' Unique to CPCD class
	Private Function IOTPicture_GetGraphFont() As Object Implements VTBase80.IOTPicture.GetGraphFont
		' Needs no host picture: it returns whatever SetGraphFont last stored, or Nothing if it
		' was never set.
		On Error GoTo ERROR_HANDLER
		
		IOTPicture_GetGraphFont = moGraphFont
		
		Exit Function
		
		'** Error handler
ERROR_HANDLER: 
		VTBase80.modOTError.LogError(Err, "CChart.IOTPicture_GetGraphFont")
	End Function
	
	Private Sub IOTPicture_SetGraphFont(ByVal oFont As Object) Implements VTBase80.IOTPicture.SetGraphFont
		On Error GoTo ERROR_HANDLER
		
		' An object that is not a stdole.Font fails this cast; the handler logs it and moGraphFont
		' keeps its previous value.
		moGraphFont = CType(oFont, stdole.Font)
		
		Exit Sub
		
		'** Error handler
ERROR_HANDLER: 
		VTBase80.modOTError.LogError(Err, "CChart.IOTPicture_SetGraphFont")
	End Sub
	
	Private Function IOTPicture_XDevToUser(ByVal fDevX As Single, ByVal lScale As Integer) As Single Implements VTBase80.IOTPicture.XDevToUser
		' Converts one device X into user X for scale lScale; the Y half of the two-axis
		' conversion is computed and discarded.
		On Error GoTo ERROR_HANDLER
		' Receives the Y output that both conversion routines always produce; only the X result is
		' returned.
		Dim fUserY As Single
		
		If moPicture Is Nothing Then Exit Function
		
		' The FLT_CEIL and FLT_FLOOR sentinels skip conversion entirely, so for those inputs the
		' function returns 0 rather than a converted value.
		If fDevX <> FLT_CEIL And fDevX <> FLT_FLOOR Then
			
			' Each chart area except the full plot has its own scale handled by
			' ConvertCoordinates; the full plot uses the host's screen scaling. False selects the
			' device-to-user direction in both routines.
			If lScale <> CChart.enuChartArea.enuChartAreaFullPlot Then
				Call Me.ConvertCoordinates(CType(lScale, CChart.enuChartArea), False, fDevX, 0, IOTPicture_XDevToUser, fUserY)
			Else
				' Convert scaling to device.
				Call moPicture.ScaleScreenCoordinates(False, fDevX, 0, IOTPicture_XDevToUser, fUserY)
			End If
			
		End If
		
		Exit Function
		
		'** Error handler
ERROR_HANDLER: 
		VTBase80.modOTError.LogError(Err, "CChart.IOTPicture_XDevToUser")
	End Function
	
	Private Function IOTPicture_XUserToDev(ByVal fUserX As Single, ByVal lScale As Integer) As Single Implements VTBase80.IOTPicture.XUserToDev
		' Mirror of XDevToUser: True selects the user-to-device direction, and the Y output is
		' discarded.
		On Error GoTo ERROR_HANDLER
		Dim fDevY As Single
		
		If moPicture Is Nothing Then Exit Function
		
		If fUserX <> FLT_CEIL And fUserX <> FLT_FLOOR Then
			
			If lScale <> CChart.enuChartArea.enuChartAreaFullPlot Then
				Call Me.ConvertCoordinates(CType(lScale, CChart.enuChartArea), True, fUserX, 0, IOTPicture_XUserToDev, fDevY)
			Else
				' Convert scaling to device.
				Call moPicture.ScaleScreenCoordinates(True, fUserX, 0, IOTPicture_XUserToDev, fDevY)
			End If
			
		End If
		
		Exit Function
		
		'** Error handler
ERROR_HANDLER: 
		VTBase80.modOTError.LogError(Err, "CChart.IOTPicture_XUserToDev")
	End Function
	
	Private Function IOTPicture_YDevToUser(ByVal fDevY As Single, ByVal lScale As Integer) As Single Implements VTBase80.IOTPicture.YDevToUser
		' Same pattern as XDevToUser, but it converts only the Y axis and passes 0 for X.
		On Error GoTo ERROR_HANDLER
		Dim fUserX As Single
		
		If moPicture Is Nothing Then Exit Function
		
		If fDevY <> FLT_CEIL And fDevY <> FLT_FLOOR Then
			
			If lScale <> CChart.enuChartArea.enuChartAreaFullPlot Then
				Call Me.ConvertCoordinates(CType(lScale, CChart.enuChartArea), False, 0, fDevY, fUserX, IOTPicture_YDevToUser)
			Else
				' Convert scaling to device.
				Call moPicture.ScaleScreenCoordinates(False, 0, fDevY, fUserX, IOTPicture_YDevToUser)
			End If
			
		End If
		
		Exit Function
		
		'** Error handler
ERROR_HANDLER: 
		VTBase80.modOTError.LogError(Err, "CChart.IOTPicture_YDevToUser")
	End Function
	
	Private Function IOTPicture_YUserToDev(ByVal fUserY As Single, ByVal lScale As Integer) As Single Implements VTBase80.IOTPicture.YUserToDev
		' Same pattern as XUserToDev, but it converts only the Y axis and returns the device Y.
		On Error GoTo ERROR_HANDLER
		Dim fDevX As Single
		
		If moPicture Is Nothing Then Exit Function
		
		If fUserY <> FLT_CEIL And fUserY <> FLT_FLOOR Then
			
			If lScale <> CChart.enuChartArea.enuChartAreaFullPlot Then
				Call Me.ConvertCoordinates(CType(lScale, CChart.enuChartArea), True, 0, fUserY, fDevX, IOTPicture_YUserToDev)
			Else
				' Convert scaling to device.
				Call moPicture.ScaleScreenCoordinates(True, 0, fUserY, fDevX, IOTPicture_YUserToDev)
			End If
			
		End If
		
		Exit Function
		
		'** Error handler
ERROR_HANDLER: 
		VTBase80.modOTError.LogError(Err, "CChart.IOTPicture_YUserToDev")
	End Function
	
	Private Function IOTPicture_PointDevToUser(ByVal fDevX As Single, ByVal fDevY As Single, ByRef fUserX As Single, ByRef fUserY As Single, ByVal PriceMagnet As Boolean, ByVal lScale As Integer) As Boolean Implements VTBase80.IOTPicture.PointDevToUser
		' Converts both axes in one call. PriceMagnet is accepted but does not affect the result
		' here. It returns True once conversion has run, and False with no host or after a logged
		' error.
		On Error GoTo ERROR_HANDLER
		
		If moPicture Is Nothing Then Exit Function
		
		If lScale <> CChart.enuChartArea.enuChartAreaFullPlot Then
			Call Me.ConvertCoordinates(CType(lScale, CChart.enuChartArea), False, fDevX, fDevY, fUserX, fUserY)
		Else
			' Convert scaling to device.
			Call moPicture.ScaleScreenCoordinates(False, fDevX, fDevY, fUserX, fUserY)
		End If
		
		IOTPicture_PointDevToUser = True
		
		Exit Function
		
		'** Error handler
ERROR_HANDLER: 
		VTBase80.modOTError.LogError(Err, "CChart.IOTPicture_PointDevToUser")
	End Function
	
	Private Function IOTPicture_PointUserToDev(ByVal fUserX As Single, ByVal fUserY As Single, ByRef fDevX As Single, ByRef fDevY As Single, ByVal bPriceMagnet As Boolean, ByVal lScale As Integer) As Boolean Implements VTBase80.IOTPicture.PointUserToDev
		' User-to-device counterpart of PointDevToUser; bPriceMagnet is likewise not used, and
		' there is no sentinel check for FLT_CEIL or FLT_FLOOR.
		On Error GoTo ERROR_HANDLER
		
		If moPicture Is Nothing Then Exit Function
		
		If lScale <> CChart.enuChartArea.enuChartAreaFullPlot Then
			Call Me.ConvertCoordinates(CType(lScale, CChart.enuChartArea), True, fUserX, fUserY, fDevX, fDevY)
		Else
			' Convert scaling to device.
			Call moPicture.ScaleScreenCoordinates(True, fUserX, fUserY, fDevX, fDevY)
		End If
		
		IOTPicture_PointUserToDev = True
		
		Exit Function
		
		'** Error handler
ERROR_HANDLER: 
		VTBase80.modOTError.LogError(Err, "CChart.IOTPicture_PointUserToDev")
	End Function
	
	Private Sub IOTPicture_ScaleScreenCoordinates(ByVal bConvertToMonitorCoordinates As Boolean, ByVal fX As Single, ByVal fY As Single, ByRef fXAdjusted As Single, ByRef fYAdjusted As Single) Implements VTBase80.IOTPicture.ScaleScreenCoordinates
		' Passes straight through to the host; the direction flag and the by-reference outputs
		' keep the host's meaning.
		On Error GoTo ERROR_HANDLER
		
		If moPicture Is Nothing Then Exit Sub
		
		moPicture.ScaleScreenCoordinates(bConvertToMonitorCoordinates, fX, fY, fXAdjusted, fYAdjusted)
		
		Exit Sub
		
		'** Error handler
ERROR_HANDLER: 
		VTBase80.modOTError.LogError(Err, "CChart.IOTPicture_ScaleScreenCoordinates")
	End Sub
	
	Private Function IOTPicture_PointVisible(ByVal fUserX As Single, ByVal fUserY As Single, ByVal lScale As Integer) As Boolean Implements VTBase80.IOTPicture.PointVisible
		' Tests a user-space point against the user rectangle of scale lScale. Unlike its
		' neighbours it does not need a host picture, because it only reads matScales.
		On Error GoTo ERROR_HANDLER
		
		' lScale indexes matScales directly; an index outside the array raises, and the handler
		' logs it and returns False.
		With matScales(lScale).tUserScale
			
			' The X range runs from fOriginX to fOriginX + fWidth, so a point is visible only when
			' the width is non-negative and the point lies inside.
			If fUserX >= .fOriginX And fUserX <= .fOriginX + .fWidth Then
				' A positive height means Y grows upward from the origin. For example, origin 10
				' and height 40 accept any Y from 10 to 50.
				If .fHeight > 0 Then
					If fUserY >= .fOriginY And fUserY <= .fOriginY + .fHeight Then
						IOTPicture_PointVisible = True
					End If
				Else
					' A negative height means the Y axis is flipped. For example, origin 100 and
					' height -50 accept any Y from 50 to 100.
					If fUserY <= .fOriginY And fUserY >= .fOriginY + .fHeight Then
						IOTPicture_PointVisible = True
					End If
				End If
			End If
			
		End With
		
		Exit Function
		
		'** Error handler
ERROR_HANDLER: 
		VTBase80.modOTError.LogError(Err, "CChart.IOTPicture_PointVisible")
	End Function
	
	
	''
	' Returns the saved default settings blob for the given graph type.
	'
	Private Function IOTPicture_GetDefaultSettings(ByVal nGraphType As enuGraphType, ByRef vSettings As Object) As Boolean Implements VTBase80.IOTPicture.GetDefaultSettings
		' Reads a saved blob under INI_SECT_DEF_GRAPH_SETTINGS, keyed by the numeric graph type as
		' text. SetDefaultSettings writes the same key, so the two round-trip.
		On Error GoTo ERROR_HANDLER
		
		'** Call the ini file object to load the blob for this object in this chart.
		vSettings = goGlobals.goIniVB6.LoadBlob(INI_SECT_DEF_GRAPH_SETTINGS, CStr(nGraphType), Nothing)
		
		' Success means only that a blob came back; its contents are not checked.
		IOTPicture_GetDefaultSettings = (vSettings IsNot Nothing)
		
		Exit Function
		
		'** Error Handler
ERROR_HANDLER: 
		VTBase80.modOTError.LogError(Err, "CChart.IOTPicture_GetDefaultSettings")
	End Function
	
	Private Function IOTPicture_SetDefaultSettings(ByVal nGraphType As enuGraphType, ByRef vSettings As Object) As Boolean Implements VTBase80.IOTPicture.SetDefaultSettings
		' vSettings must hold a Byte array. Any other value fails the cast, is logged, and returns
		' False without saving anything.
		On Error GoTo ERROR_HANDLER
		Dim byBlob() As Byte
		
		byBlob = CType(vSettings, Byte())
		Call goGlobals.goIniVB6.SaveBlob(INI_SECT_DEF_GRAPH_SETTINGS, CStr(nGraphType), byBlob)
		
		IOTPicture_SetDefaultSettings = True
		
		Exit Function
		
		'** Error Handler
ERROR_HANDLER: 
		VTBase80.modOTError.LogError(Err, "CChart.IOTPicture_SetDefaultSettings")
	End Function
	
	Private Sub IOTPicture_GraphChange(ByRef oGraph As VTBase80.IOTGraph) Implements VTBase80.IOTPicture.GraphChange
		' Forwards a change notification to GraphChanged only for graphs this chart owns.
		On Error GoTo ERROR_HANDLER
		
		' Ignores graphs not in mcolGraphs and every notification once shutdown has begun
		' (gbExit). VB's Or evaluates both operands, so Contains runs even while exiting.
		If Not mcolGraphs.Contains(oGraph) Or goGlobals.gbExit Then Exit Sub
		
		'** Continue the process.
		Call GraphChanged(oGraph)
		
		Exit Sub
		
ERROR_HANDLER: 
		VTBase80.modOTError.LogError(Err, "CChart.IOTPicture_GraphChange")
	End Sub
	
	Private Sub IOTPicture_GraphSelChange(ByRef oGraph As VTBase80.IOTGraph) Implements VTBase80.IOTPicture.GraphSelChange
		' Deactivation runs first, so the previously active graph is released before oGraph is
		' activated.
		On Error GoTo ERROR_HANDLER
		
		'** Deactivate the selected graph.
		Call GraphDeActivate()
		
		'** Activate the selected graph.
		Call GraphActivate(oGraph)
		
		Exit Sub
		
ERROR_HANDLER: 
		VTBase80.modOTError.LogError(Err, "CChart.IOTPicture_GraphSelChange")
	End Sub
	
	' Does own DrawBuffer call so refresh does not kill background buffer.
	Private Sub IOTPicture_Refresh() Implements VTBase80.IOTPicture.Refresh
		' Order matters here. The chart is marked dirty, DrawGraphs renders into the graph buffer,
		' DrawBuffer copies mlGraphBuffer to the surface, broker buffers are drawn over it, and
		' finally the host is refreshed to show the result.
		On Error GoTo ERROR_HANDLER
		
		If moPicture Is Nothing Then Exit Sub
		
		'** Mark the graph object as dirty.
		Call SetDirty("IOTPicture_Refresh")
		
		Call DrawGraphs()
		Call moPicture.DrawBuffer(mlGraphBuffer)
		
		' Draw broker data if there is any
		Call DrawBrokerBuffers()
		
		Call moPicture.Refresh()
		
		Exit Sub
		
		'** Error handler
ERROR_HANDLER: 
		VTBase80.modOTError.LogError(Err, "CChart.IOTPicture_Refresh")
	End Sub
	
	''
	' Recalculates dimensions of chart.
	'
	' @remarks A quick and dirty way to force a recalculation of the chart
	' dimensions such as number of seconds/bars on screen and plot estimation
	' values.
	'
	Private Sub IOTPicture_RecalcChart(ByVal nRecalc As VTBase80.enuRecalcChart, ByRef oPlot As VTBase80.IOTSystemPlotEx) Implements VTBase80.IOTPicture.RecalcChart
		' Handles three cases. A template recalculation reapplies every template part. A plot-size
		' recalculation terminates and re-plots only oPlot. Any other value just marks the chart
		' dirty and refreshes.
		On Error GoTo ERROR_HANDLER
		
		If moPicture Is Nothing Then Exit Sub
		
		If nRecalc = enuRecalcChart.enuRecalcChartTemplate Then
			
			' Passes enuAll, so every template section is reapplied, not just sizes.
			Call ApplyTemplate(True, True, CChartTemplate.enuTemplateUpdate.enuAll)
			
		ElseIf nRecalc = enuRecalcChart.enuRecalcChartPlotSizes Then 
			
			' oPlot is used only in this branch, so it must be non-null when plot sizes are
			' requested; otherwise the error is logged and nothing is redrawn.
			Call oPlot.Terminate(True)
			
			' Redraw the chart.
			Call PlotPlotObject(oPlot)
			
			' Needed to update the scale index if grid lines being drawn.
			Call moPicture.Refresh()
			
		Else
			
			'** Mark the graph object as dirty.
			Call SetDirty("IOTPicture_RecalcChart")
			
			' No immediate redraw is done here; marking the chart dirty leaves the repaint to the
			' normal render path triggered by the refresh.
			Call moPicture.Refresh()
			
		End If
		
		Exit Sub
		
		'** Error handler
ERROR_HANDLER: 
		VTBase80.modOTError.LogError(Err, "CChart.IOTPicture_RecalcChart")
	End Sub
	
	''' <summary>
	''' Stores the active drawing scale as an enuChartArea. The setter casts any integer without a
	''' range check.
	''' </summary>
	Private Property IOTPicture_DrawScale() As Integer Implements VTBase80.IOTPicture.DrawScale
		Get
			
			IOTPicture_DrawScale = CInt(mlDrawScale)
			
		End Get
		Set(ByVal Value As Integer)
			
			mlDrawScale = CType(Value, CChart.enuChartArea)
			
		End Set
	End Property
	
	''' <summary>
	''' The line width is only stored. Unlike LineStyle, it is not pushed to the host picture.
	''' </summary>
	Private Property IOTPicture_LineWidth() As Short Implements VTBase80.IOTPicture.LineWidth
		Get
			
			IOTPicture_LineWidth = mnLineWidth
			
		End Get
		Set(ByVal Value As Short)
			
			mnLineWidth = Value
			
		End Set
	End Property
	
	
	''' <summary>
	''' Up, down, highlight, quote and box-whisker lines use fixed colours, while background, grid
	''' and chart text come from the chart's colour fields. The setter ignores its value.
	''' </summary>
	Private Property IOTPicture_PaletteIndex(ByVal nPaletteIndex As VTBase80.enuPCDPalette) As Integer Implements VTBase80.IOTPicture.Palette
		Get
			
			'** Assign the default color in the standard palette.
			Select Case nPaletteIndex
				Case VTBase80.enuPCDPalette.enuPCDPColorLineUp
					IOTPicture_PaletteIndex = RGB(0, 127, 0)
				Case VTBase80.enuPCDPalette.enuPCDPColorLineDown
					IOTPicture_PaletteIndex = RGB(255, 0, 0)
				Case VTBase80.enuPCDPalette.enuPCDPColorLineHighlight
					IOTPicture_PaletteIndex = RGB(0, 0, 255)
				Case VTBase80.enuPCDPalette.enuPCDPColorLineQuote
					IOTPicture_PaletteIndex = RGB(0, 255, 255)
				Case VTBase80.enuPCDPalette.enuPCDPColorBack
					IOTPicture_PaletteIndex = mlColorBackground
				Case VTBase80.enuPCDPalette.enuPCDPColorAxisScale
					' Picks a grey that contrasts with the background. A background of exactly
					' &H808080 gets &HC0C0C0; any other background gets &H808080. The high byte of
					' the background is masked off before the comparison.
					IOTPicture_PaletteIndex = VTUtility80.modUtility.TIIf((mlColorBackground And &HFFFFFF) = &H808080, &HC0C0C0, &H808080)
				Case VTBase80.enuPCDPalette.enuPCDPColorGridLine
					IOTPicture_PaletteIndex = mlColorText
				Case VTBase80.enuPCDPalette.enuPCDPColorLineBoxWhisker
					IOTPicture_PaletteIndex = RGB(0, 0, 255)
				Case VTBase80.enuPCDPalette.enuPCDPColorChartText
					IOTPicture_PaletteIndex = mlColorText
				Case Else
					' Unlisted entries get the 24-bit complement of the background. For example,
					' white &HFFFFFF gives 0 (black), and &H102030 gives &HEFDFCF.
					IOTPicture_PaletteIndex = &HFFFFFF Xor (mlColorBackground And &HFFFFFF)
			End Select
			
		End Get
		Set(ByVal Value As Integer)
			
		End Set
	End Property
	
	Private Property IOTPicture_PriceMagnet() As Boolean Implements VTBase80.IOTPicture.PriceMagnet
		Get
			
		End Get
		Set(ByVal Value As Boolean)
			
		End Set
	End Property
	
	
	''' <summary>
	''' Returns 0 when no host picture is attached.
	''' </summary>
	Private ReadOnly Property IOTPicture_hWnd() As Integer Implements VTBase80.IOTPicture.hWnd
		Get
			
			'** Just return the current window.
			If moPicture IsNot Nothing Then
				Return moPicture.hWnd
			End If
			
		End Get
	End Property
	
	
	Private Property IOTPicture_hDC() As Integer Implements VTBase80.IOTPicture.hDC
		Get
			
			'** Return the device context.
			If moPicture IsNot Nothing Then
				' Returns the host's device context, or 0 without a host. Assigning this property
				' raises a not-implemented error to the caller.
				Return moPicture.hDC
			End If
			
		End Get
		Set(ByVal Value As Integer)
			Err.Raise(ERROR_NOTIMPL, "CD3DPCD.IOTPicture_hDC (Let)", "Automation error: not implemented.")
		End Set
	End Property
	
	
	''' <summary>
	''' The right-edge TBO is backed off by the date-offset pixel width, and it is pulled forward
	''' only by a negative lab-mode adjustment.
	''' </summary>
	Private ReadOnly Property IOTPicture_RightTBO() As Integer Implements VTBase80.IOTPicture.RightTBO
		Get
			
			'==============================================================================
			' Method: RightTBO
			' Description: Returns the TBO of the right chart edge.
			'==============================================================================
			
			'** Need to back up TBO offset by half bar of pixels, plus the adjust date offset value to give cleaner pattern lines onto labs...
			'** There may be an adjustment for saved labs which might shift the lines (keyed off of date offset adjustment).
			IOTPicture_RightTBO = (mlTBORightDate - DateOffsetPixelToTBO - CInt(VTUtility80.modUtility.TIIf(mfAdjustDateOffsetLabmode < 0, mfAdjustDateOffsetLabmode, 0)))
			
		End Get
	End Property
	
	
	' properties based on scale
	Private ReadOnly Property IOTPicture_LeftTBO() As Integer Implements VTBase80.IOTPicture.LeftTBO
		Get
			
			' Returned as stored, with none of the offsets applied to RightTBO.
			IOTPicture_LeftTBO = mlTBOLeftDate
			
		End Get
	End Property
	
	
	Private Function IOTPicture_GetScale(ByVal nChartZone As VTBase80.enuPCDChartZone) As Integer Implements VTBase80.IOTPicture.GetScale
		' Maps a chart zone to the chart area whose scale draws it. Every plot, additional-plot,
		' bar-counter and time-scale zone shares the full-plot scale, and their "Scale"
		' counterparts share the full-plot-scale area.
		On Error GoTo ERROR_HANDLER
		Dim nScale As CChart.enuChartArea
		
		' Starting at ZMin means the All zone and any zone not listed both end up with ZMin.
		nScale = CChart.enuChartArea.enuChartAreaZMin
		
		Select Case nChartZone
			Case VTBase80.enuPCDChartZone.enuChartZonePrices
				
				nScale = CChart.enuChartArea.enuChartAreaPrice
				
			Case VTBase80.enuPCDChartZone.enuChartZonePriceScale
				
				nScale = CChart.enuChartArea.enuChartAreaPriceScale
				
			Case VTBase80.enuPCDChartZone.enuChartZoneVolume
				
				nScale = CChart.enuChartArea.enuChartAreaVolume
				
			Case VTBase80.enuPCDChartZone.enuChartZoneVolumeScale
				
				nScale = CChart.enuChartArea.enuChartAreaVolumeScale
				
			Case VTBase80.enuPCDChartZone.enuChartZonePlots, VTBase80.enuPCDChartZone.enuChartZoneBarCounter, VTBase80.enuPCDChartZone.enuChartZoneTimeScale, enuPCDChartZone.enuChartZoneAdditionalPlots1, enuPCDChartZone.enuChartZoneAdditionalPlots2, enuPCDChartZone.enuChartZoneAdditionalPlots3, enuPCDChartZone.enuChartZoneAdditionalPlots4, enuPCDChartZone.enuChartZonePlot1, enuPCDChartZone.enuChartZonePlot2, enuPCDChartZone.enuChartZonePlot3, enuPCDChartZone.enuChartZonePlot4, enuPCDChartZone.enuChartZonePlot5, enuPCDChartZone.enuChartZonePlot6, enuPCDChartZone.enuChartZonePlot7, enuPCDChartZone.enuChartZonePlot8, enuPCDChartZone.enuChartZoneAdditionalPlots5, enuPCDChartZone.enuChartZoneAdditionalPlots6, enuPCDChartZone.enuChartZoneAdditionalPlots7, enuPCDChartZone.enuChartZoneAdditionalPlots8
				
				nScale = CChart.enuChartArea.enuChartAreaFullPlot
				
			Case VTBase80.enuPCDChartZone.enuChartZonePlotsScale, VTBase80.enuPCDChartZone.enuChartZoneBarCounterScale, VTBase80.enuPCDChartZone.enuChartZoneTimeScaleScale, enuPCDChartZone.enuChartZonePlot1Scale, enuPCDChartZone.enuChartZonePlot2Scale, enuPCDChartZone.enuChartZonePlot3Scale, enuPCDChartZone.enuChartZonePlot4Scale, enuPCDChartZone.enuChartZonePlot5Scale, enuPCDChartZone.enuChartZonePlot6Scale, enuPCDChartZone.enuChartZonePlot7Scale, enuPCDChartZone.enuChartZonePlot8Scale, enuPCDChartZone.enuChartZoneAdditionalPlots1Scale, enuPCDChartZone.enuChartZoneAdditionalPlots2Scale, enuPCDChartZone.enuChartZoneAdditionalPlots3Scale, enuPCDChartZone.enuChartZoneAdditionalPlots4Scale, enuPCDChartZone.enuChartZoneAdditionalPlots5Scale, enuPCDChartZone.enuChartZoneAdditionalPlots6Scale, enuPCDChartZone.enuChartZoneAdditionalPlots7Scale, enuPCDChartZone.enuChartZoneAdditionalPlots8Scale
				
				nScale = CChart.enuChartArea.enuChartAreaFullPlotScale
				
			Case VTBase80.enuPCDChartZone.enuChartZoneAll
				' Should return a global scale encompassing all zones
				nScale = CChart.enuChartArea.enuChartAreaZMin
				
				
			' Stops raises here. The handler logs it, and the function returns the Integer default
			' instead of any chart area.
			Case VTBase80.enuPCDChartZone.enuChartZoneStops
				' Error: Stops not currently implemented
				Err.Raise(ERROR_NOTIMPL, "CChart.IOTPicture_GetScale", "Automation error: enuPCDChartZone.enuChartZoneStops not implemented.")
				
				
			Case Else
				' No scale
		End Select
		
		IOTPicture_GetScale = nScale
		
		Exit Function
		
		'** Error handler
ERROR_HANDLER: 
		VTBase80.modOTError.LogError(Err, "CChart.IOTPicture_GetScale")
	End Function
	
	
	''' <summary>
	''' Has no error handler, so an nScale outside matScales raises straight to the caller.
	''' Otherwise it copies out either the user rectangle or the device rectangle of that scale.
	''' </summary>
	Private Sub IOTPicture_GetScaleInfo(ByVal nScale As Integer, ByVal bUserScale As Boolean, ByRef fOriginX As Single, ByRef fOriginY As Single, ByRef fWidth As Single, ByRef fHeight As Single) Implements VTBase80.IOTPicture.GetScaleInfo
		
		If bUserScale Then
			' Fill in user scale values.
			fOriginX = matScales(nScale).tUserScale.fOriginX
			fOriginY = matScales(nScale).tUserScale.fOriginY
			fWidth = matScales(nScale).tUserScale.fWidth
			fHeight = matScales(nScale).tUserScale.fHeight
		Else
			' Fill in dev scale values.
			fOriginX = matScales(nScale).tDevScale.fOriginX
			fOriginY = matScales(nScale).tDevScale.fOriginY
			fWidth = matScales(nScale).tDevScale.fWidth
			fHeight = matScales(nScale).tDevScale.fHeight
		End If
		
	End Sub
	
	
	' methods
	Private Function IOTPicture_GetPlotArea(ByVal sCaption As String, ByVal nPlotType As VTBase80.enuPlotType) As VTBase80.enuPCDChartZone Implements VTBase80.IOTPicture.GetPlotArea
		' Claims a plot area for a new plot; sCaption and nPlotType are not used in choosing it.
		' The chosen area has its count raised, is made visible, gets a default height share, and
		' the full-plot sizes are recomputed.
		On Error GoTo ERROR_HANDLER
		Dim nPlotArea As VTBase80.enuPCDChartZone
		Dim nPlotCntr As CChart.enuChartArea
		
		'** Loop to find the first empty plot. (Priority is on the smallest plot.)
		nPlotArea = VTBase80.enuPCDChartZone.enuChartZoneNone
		' Scans the chart areas from Plot1 up to FullPlot in order and takes the first one holding
		' no plots. The enuChartArea value is cast directly to enuPCDChartZone, so the two enums
		' must share numbering over this range.
		For nPlotCntr = CChart.enuChartArea.enuChartAreaPlot1 To CChart.enuChartArea.enuChartAreaFullPlot
			If matPlotInfo(nPlotCntr).nNumPlots = 0 Then
				nPlotArea = CType(nPlotCntr, VTBase80.enuPCDChartZone)
				Exit For
			End If
		Next nPlotCntr
		
		' When every scanned area is occupied, further plots all stack into AdditionalPlots8,
		' whose count keeps growing.
		If nPlotArea = VTBase80.enuPCDChartZone.enuChartZoneNone Then
			nPlotArea = VTBase80.enuPCDChartZone.enuChartZoneAdditionalPlots8
		End If
		
		' mark the plot as used by incrementing the number of plots in the plot
		matPlotInfo(nPlotArea).nNumPlots = matPlotInfo(nPlotArea).nNumPlots + 1
		
		' make sure the plot area is visible
		matPlotInfo(nPlotArea).bVisible = True
		
		' make the full plot default to the same height as any other (only need to do this once
		' for the first plot that is grabbed, other times will just do nothing.
		' +5 is to account for volume, time scale, and 2 price scales.
		' (1 / number of full plots + 5 gives % height to fill).
		matPlotInfo(nPlotArea).fHeightPercent = 1! / (mnNumFullPlots + 5)
		
		' Must run after the new share is set, because it redistributes mfTotalUsableHeight across
		' the areas using matPlotInfo.
		Call FixFullPlotSize(mfTotalUsableHeight)
		
		' return plot area
		IOTPicture_GetPlotArea = nPlotArea
		
		Exit Function
		
		'** Error handler
ERROR_HANDLER: 
		VTBase80.modOTError.LogError(Err, "CChart.IOTPicture_GetPlotArea")
	End Function
	
	''' <summary>
	''' Releases one plot from an area claimed by GetPlotArea. Zones outside AdditionalPlots1
	''' through AdditionalPlots8 are ignored with no error.
	''' </summary>
	Private Sub IOTPicture_ReleasePlotArea(ByVal nPlotArea As VTBase80.enuPCDChartZone) Implements VTBase80.IOTPicture.ReleasePlotArea
		
		
		' Don't try to release a full plot
		If nPlotArea < VTBase80.enuPCDChartZone.enuChartZoneAdditionalPlots1 Or nPlotArea > VTBase80.enuPCDChartZone.enuChartZoneAdditionalPlots8 Then
			Exit Sub
		End If
		
		
		' Each release removes one of the plots counted by GetPlotArea; the area is emptied only
		' when the last one goes.
		matPlotInfo(nPlotArea).nNumPlots = matPlotInfo(nPlotArea).nNumPlots - 1
		
		' if the number of plots in this area goes below zero, set to zero, clear other values
		If matPlotInfo(nPlotArea).nNumPlots <= 0 Then
			matPlotInfo(nPlotArea).nNumPlots = 0
			matPlotInfo(nPlotArea).bVisible = False
			matPlotInfo(nPlotArea).colPlottable = New List(Of INSPlottable)
			matPlotInfo(nPlotArea).fHeightPercent = 0
		End If
		
		' Sizes are recomputed immediately, but the repaint is only requested through SetDirty,
		' not forced.
		Call FixFullPlotSize(mfTotalUsableHeight)
		
		' redraw the chart
		Call SetDirty("IOTPicture_ReleasePlotArea")
		
	End Sub
	
	''' <summary>
	''' Posts WM_SETFOCUS (message 7) to the chart's own window, with the window that lost focus as
	''' wParam. PostMessage queues the message, so focus moves after the current message is handled.
	''' The return value is not checked.
	''' </summary>
	Private Sub IOTPicture_AsyncSetFocus(ByVal lWndLostFocus As Integer) Implements VTBase80.IOTPicture.AsyncSetFocus
		Const WM_SETFOCUS As Integer = 7
		Dim lret As Integer
		
		lret = modMain.PostMessage(Me.hWnd, WM_SETFOCUS, lWndLostFocus, 0)
		
	End Sub
	
	
	''' <summary>
	''' Reported from mbScaleAtLeft. Setting the position to right is accepted as a no-op, and any
	''' other value raises; the setter never changes mbScaleAtLeft.
	''' </summary>
	Private Property IOTPicture_PriceScalePosition() As VTBase80.enuPriceScalePosition Implements VTBase80.IOTPicture.PriceScalePosition
		Get
			
			IOTPicture_PriceScalePosition = CType(VTUtility80.modUtility.TIIf(mbScaleAtLeft, enuPriceScalePosition.enuPriceScaleLeft, enuPriceScalePosition.enuPriceScaleRight), VTBase80.enuPriceScalePosition)
			
		End Get
		Set(ByVal Value As VTBase80.enuPriceScalePosition)
			
			If Value <> enuPriceScalePosition.enuPriceScaleRight Then
				Err.Raise(ERROR_NOTIMPL, "CChart.IOTPicture_PriceScalePosition (Let)", "Automation error: not implemented.")
			End If
			
		End Set
	End Property
	
	
	''' <summary>
	''' Keeps the style locally and also applies it to the host when one is attached, so later host
	''' drawing uses it.
	''' </summary>
	Private Property IOTPicture_LineStyle() As VTBase80.enuLineStyle Implements VTBase80.IOTPicture.LineStyle
		Get
			
			IOTPicture_LineStyle = mnLineStyle
			
		End Get
		Set(ByVal Value As VTBase80.enuLineStyle)
			
			mnLineStyle = Value
			If moPicture IsNot Nothing Then moPicture.LineStyle = Value
			
		End Set
	End Property
	
	Private Property IOTPicture_MousePointer() As Integer Implements VTBase80.IOTPicture.MousePointer
		Get
			
			
		End Get
		Set(ByVal Value As Integer)
			
		End Set
	End Property
	
	''' <summary>
	''' Only the low 24 bits of the background are returned, which drops any high byte held in
	''' mlColorBackground. Assigning this property raises.
	''' </summary>
	Private Property IOTPicture_BackColor() As Integer Implements VTBase80.IOTPicture.BackColor
		Get
			
			'** Return the back color for here
			IOTPicture_BackColor = mlColorBackground And &HFFFFFF
			
		End Get
		Set(ByVal Value As Integer)
			
			Err.Raise(ERROR_NOTIMPL, "CD3DPCD.IOTPicture_BackColor", "Automation error: not implemented.")
			
		End Set
	End Property
	
	
	Private Property IOTPicture_DrawMode() As VTBase80.enuPCDDrawMode Implements VTBase80.IOTPicture.DrawMode
		Get
			
			Return Nothing
			
		End Get
		Set(ByVal value As enuPCDDrawMode)
			
		End Set
	End Property
	
	Private Property IOTPicture_ForeColor() As Integer Implements VTBase80.IOTPicture.ForeColor
		Get
			
			IOTPicture_ForeColor = Nothing
			
		End Get
		Set(ByVal Value As Integer)
			
		End Set
	End Property
	
	Private Sub IOTPicture_DrawBitmap(ByVal Picture As Object, ByVal X As Single, ByVal Y As Single, ByVal Width As Single, ByVal Height As Single, ByVal TransparentColor As Object) Implements VTBase80.IOTPicture.DrawBitmap
		
		Err.Raise(ERROR_NOTIMPL, "CD3DPCD.IOTPicture_DrawBitmap", "Automation error: not implemented.")
		
	End Sub
	
	Private Property IOTPicture_PlotCaption(ByVal nPlotArea As VTBase80.enuPCDChartZone) As String Implements VTBase80.IOTPicture.PlotCaption
		Get
			
			Err.Raise(ERROR_NOTIMPL, "CD3DPCD.IOTPicture_PlotCaption", "Automation error: not implemented.")
			
		End Get
		Set(ByVal Value As String)
			
			Err.Raise(ERROR_NOTIMPL, "CD3DPCD.IOTPicture_PlotCaption", "Automation error: not implemented.")
			
		End Set
	End Property
	
	Private Sub IOTPicture_CancelGraph(ByVal Graph As VTBase80.IOTGraph) Implements VTBase80.IOTPicture.CancelGraph
		
		Err.Raise(ERROR_NOTIMPL, "CD3DPCD.IOTPicture_CancelGraph", "Automation error: not implemented.")
		
	End Sub
	
	Private Property IOTPicture_CurrentX() As Single Implements VTBase80.IOTPicture.CurrentX
		Get
			
			Err.Raise(ERROR_NOTIMPL, "CD3DPCD.IOTPicture_CurrentX", "Automation error: not implemented.")
			
		End Get
		Set(ByVal Value As Single)
			
			Err.Raise(ERROR_NOTIMPL, "CD3DPCD.IOTPicture_CurrentX", "Automation error: not implemented.")
			
		End Set
	End Property
	
	Private Property IOTPicture_CurrentY() As Single Implements VTBase80.IOTPicture.CurrentY
		Get
			
			Err.Raise(ERROR_NOTIMPL, "CD3DPCD.IOTPicture_CurrentY", "Automation error: not implemented.")
			
		End Get
		Set(ByVal Value As Single)
			
			Err.Raise(ERROR_NOTIMPL, "CD3DPCD.IOTPicture_CurrentY", "Automation error: not implemented.")
			
		End Set
	End Property
	
	Private Sub IOTPicture_SetCrossHairs(ByVal bVisible As Boolean, ByVal lX As Integer) Implements VTBase80.IOTPicture.SetCrossHairs
		
		Err.Raise(ERROR_NOTIMPL, "CD3DPCD.IOTPicture_SetCrossHairs", "Automation error: not implemented.")
		
	End Sub
	
	Private Property IOTPicture_FillColor() As Integer Implements VTBase80.IOTPicture.FillColor
		Get
			
			Err.Raise(ERROR_NOTIMPL, "CD3DPCD.IOTPicture_FillColor", "Automation error: not implemented.")
			
		End Get
		Set(ByVal Value As Integer)
			
			Err.Raise(ERROR_NOTIMPL, "CD3DPCD.IOTPicture_FillColor", "Automation error: not implemented.")
			
		End Set
	End Property
	
	Private Property IOTPicture_FillStyle() As VTBase80.enuFillStyle Implements VTBase80.IOTPicture.FillStyle
		Get
			
			Err.Raise(ERROR_NOTIMPL, "CD3DPCD.IOTPicture_FillStyle", "Automation error: not implemented.")
			
		End Get
		Set(ByVal Value As VTBase80.enuFillStyle)
			
			Err.Raise(ERROR_NOTIMPL, "CD3DPCD.IOTPicture_FillStyle", "Automation error: not implemented.")
			
		End Set
	End Property
	
	Private Property IOTPicture_TextAlign() As Integer Implements VTBase80.IOTPicture.TextAlign
		Get
			
			Err.Raise(ERROR_NOTIMPL, "CD3DPCD.IOTPicture_TextAlign", "Automation error: not implemented.")
			
		End Get
		Set(ByVal Value As Integer)
			
			Err.Raise(ERROR_NOTIMPL, "CD3DPCD.IOTPicture_TextAlign", "Automation error: not implemented.")
			
		End Set
	End Property
	
	Private Property IOTPicture_UseClip() As Boolean Implements VTBase80.IOTPicture.UseClip
		Get
			
			IOTPicture_UseClip = False
			
		End Get
		Set(ByVal Value As Boolean)
			
		End Set
	End Property
	
	''' <summary>
	''' Unlike the guarded members, this reads and writes moPicture directly, so a host must be
	''' attached before it is used.
	''' </summary>
	Private Property IOTPicture_BufferDrawing() As Boolean Implements VTBase80.IOTPicture.BufferDrawing
		Get
			
			Return moPicture.BufferDrawing
			
		End Get
		Set(ByVal Value As Boolean)
			
			moPicture.BufferDrawing = Value
			
		End Set
	End Property
	
	Private Function IOTPicture_Create3DIdentityScale() As Integer Implements VTBase80.IOTPicture.Create3DIdentityScale
		
		Err.Raise(ERROR_NOTIMPL, "CChart.IOTPicture_Create3DIdentityScale", "Automation error: not implemented.")
		
	End Function
	
#End Region
	
	''' <summary>
	''' Reports the mbRender flag. When FilterNativeException accepts an exception, it fills
	''' sNativeInfo, the exception is logged with that native detail, and the getter returns False.
	''' </summary>
	Public ReadOnly Property Dirty() As Boolean
		Get
			Dim sNativeInfo As String = String.Empty
			
			Try
				Return mbRender
			Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
				VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
			End Try
		End Get
	End Property
	
	''' <summary>
	''' Adds one mnFIBAREAWIDTHPX column for each of the short, intermediate and long terms that has
	''' Fibonacci enabled.
	''' </summary>
	Public ReadOnly Property FibonacciWidth() As Integer
		Get
			Dim sNativeInfo As String = String.Empty
			Dim nWidth As Integer
			
			' Example: with only the short and long terms enabled and a column width of 40, the
			' result is 80; with none enabled it is 0.
			Try
				If modMain.goPatternMgr.FibonacciEnabled(enuTerm.enuTermShort) Then
					nWidth = mnFIBAREAWIDTHPX
				End If
				If modMain.goPatternMgr.FibonacciEnabled(enuTerm.enuTermIntermediate) Then
					nWidth = nWidth + mnFIBAREAWIDTHPX
				End If
				If modMain.goPatternMgr.FibonacciEnabled(enuTerm.enuTermLong) Then
					nWidth = nWidth + mnFIBAREAWIDTHPX
				End If
				Return nWidth
			Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
				VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
			End Try
		End Get
	End Property
	
	''' <summary>
	''' Returns the fixed chevron width field; the try block exists only to log a filtered native
	''' exception, in which case 0 is returned.
	''' </summary>
	Public ReadOnly Property ChevronWidth() As Integer
		Get
			Dim sNativeInfo As String = String.Empty
			
			Try
				Return mnCHEVRONWIDTHPX
			Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
				VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
			End Try
		End Get
	End Property
	
	''' <summary>
	''' Left, Top and Width all read the device rectangle of the first entry in matScales, so they
	''' change whenever that scale is recomputed.
	''' </summary>
	Public ReadOnly Property Left() As Single
		Get
			Dim sNativeInfo As String = String.Empty
			
			Try
				Return matScales(0).tDevScale.fOriginX
			Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
				VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
			End Try
		End Get
	End Property
	
	Public ReadOnly Property Top() As Single
		Get
			Dim sNativeInfo As String = String.Empty
			
			Try
				Return matScales(0).tDevScale.fOriginY
			Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
				VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
			End Try
		End Get
	End Property
	
	Public ReadOnly Property Width() As Single
		Get
			Dim sNativeInfo As String = String.Empty
			
			Try
				Return matScales(0).tDevScale.fWidth
			Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
				VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
			End Try
		End Get
	End Property
	
End Class
