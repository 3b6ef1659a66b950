Option Explicit On
Imports System.Runtime.InteropServices
Imports ADODB
Imports VTIndicators80
Imports VTProcess80
Imports VTEditor80
Imports VTPatternEngine80
Imports VTVotingEngine80
Imports VTBase80
Imports VTUtility80


''' <summary>
'''   CChart
''' </summary>
Partial Public Class CChart
	Implements INSChart, IOTGraph, IOTDataNotify, IOTAnalyzeNotify, IOTPicture, IOTGraphManager, IOTGraphNotify, IDisposable

#Region "Private Function"
	''' <summary>
	'''  Check whether a graph type is a persistent graph.
	''' </summary>
	''' <param name="nType">Graph type to be chcked whether it is a persistent graph</param>
	Private Function IsPersistentGraph(ByVal nType As enuGraphType) As Boolean
		' These are the graph types that DeleteGraphInternal removes as the active graph when no
		' plot is selected. A type left out here cannot be deleted that way.
		IsPersistentGraph = nType = enuGraphType.GRAPHTYPE_ALERT_LINE Or nType = enuGraphType.GRAPHTYPE_ALERT_SEGMENT Or nType = enuGraphType.GRAPHTYPE_ALERT_TRENDLINE Or nType = enuGraphType.GRAPHTYPE_ALERT_RAY Or nType = enuGraphType.GRAPHTYPE_ALERT_EIGHTS Or nType = enuGraphType.GRAPHTYPE_RANGEBAR Or nType = enuGraphType.GRAPHTYPE_CHANNEL Or nType = enuGraphType.GRAPHTYPE_EIGHTS Or nType = enuGraphType.GRAPHTYPE_LINE Or nType = enuGraphType.GRAPHTYPE_SEGMENT Or nType = enuGraphType.GRAPHTYPE_RAY Or nType = enuGraphType.GRAPHTYPE_FULCRUM Or nType = enuGraphType.GRAPHTYPE_FULCRUMBLOCK Or nType = enuGraphType.GRAPHTYPE_ALERT_FULCRUM Or nType = enuGraphType.GRAPHTYPE_ALERT_FULCRUMBLOCK Or nType = enuGraphType.GRAPHTYPE_FIBONACCI_RETRACEMENT Or nType = enuGraphType.GRAPHTYPE_DOUBLETOP Or nType = enuGraphType.GRAPHTYPE_ENCLOSUREBAR Or nType = enuGraphType.GRAPHTYPE_FFREABIDF Or nType = enuGraphType.GRAPHTYPE_FIBAREAWIDTHPX Or nType = enuGraphType.GRAPHTYPE_GAPSTAR Or nType = enuGraphType.GRAPHTYPE_LASTPTSPECTRUM Or nType = enuGraphType.GRAPHTYPE_LONGMOMOCONTACT Or nType = enuGraphType.GRAPHTYPE_MAXSPECTRUM Or nType = enuGraphType.GRAPHTYPE_MAXSPECTRUMCONTACT Or nType = enuGraphType.GRAPHTYPE_MINVOLUMEPIXELS Or nType = enuGraphType.GRAPHTYPE_OPTIONGENERAL Or nType = enuGraphType.GRAPHTYPE_OPTIONSIMPLETARGET Or nType = enuGraphType.GRAPHTYPE_OPTIONSTWODOTS Or nType = enuGraphType.GRAPHTYPE_OPENTARGETCONTACT Or nType = enuGraphType.GRAPHTYPE_OPTIONMULTISPECTRUM Or nType = enuGraphType.GRAPHTYPE_OPTIONSPECTRUM Or nType = enuGraphType.GRAPHTYPE_SHORTMOMOCONTACT Or nType = enuGraphType.GRAPHTYPE_VOLUMEBAR Or nType = enuGraphType.GRAPHTYPE_VOLUMEPIXELS Or nType = enuGraphType.GRAPHTYPE_TARGETPOINTS Or nType = enuGraphType.GRAPHTYPE_TARGETPOINTSVIX Or nType = enuGraphType.GRAPHTYPE_VOTEDSIGNALBAR Or nType = enuGraphType.GRAPHTYPE_DOUBLEBOTTOM
	End Function

	''' <summary>
	''' Check if a Graph type is a signal alert.
	''' </summary>
	''' <param name="nType">Graph type.</param>
	''' <returns>Boolean </returns>
	Private Function IsAlertType(ByVal nType As enuGraphType) As Boolean
		IsAlertType = nType = enuGraphType.GRAPHTYPE_ALERT_LINE Or nType = enuGraphType.GRAPHTYPE_ALERT_RAY Or nType = enuGraphType.GRAPHTYPE_ALERT_TRENDLINE Or nType = enuGraphType.GRAPHTYPE_ALERT_EIGHTS Or nType = enuGraphType.GRAPHTYPE_ALERT_SEGMENT
	End Function

	''' <summary>
	'''   Ask user if he wants to delete all the graphs in the chart area before adding
	'''   another system/indicator.
	'''   Return false if user decides to cancel adding the system/indicator.
	''' </summary>
	''' <param name="nChartArea"></param>
	''' <returns></returns>
	''' <remarks>
	'''   If existing graphs exists when adding another Indicator/System, should all graphs
	'''   in the chart area be cleared first?
	''' </remarks>
	Public Function ProcessAddPlotWhenGraphExists(ByVal nChartArea As enuChartArea) As Boolean
		Dim sText As String
		Dim nMessageBoxResult As MsgBoxResult

		sText = String.Empty
		Try
			' Only Yes clears the area and returns True. No, or a caught exception, leaves the
			' function at its default, False.
			nMessageBoxResult = MsgBox("There is Graph in the chart area that you are adding another Indicator/System." & vbNewLine & "This action requires delete all graphs currently in the chart area." & vbNewLine & "Do you want to continue?", MsgBoxStyle.YesNo + MsgBoxStyle.Question, "Delete all graphs in chart area.")
			If nMessageBoxResult = MsgBoxResult.Yes Then
				' The area value is cast to enuPCDChartZone by its number, not mapped through
				' CovnertPCDChartZoneToChartArea, so it only reaches the right zone where both
				' enums give that area the same value.
				DeleteAllGraphsInArea(CType(nChartArea, enuPCDChartZone))
				ProcessAddPlotWhenGraphExists = True
			Else
				ProcessAddPlotWhenGraphExists = False
			End If

		Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sText)
			modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sText, False)
		End Try

	End Function

	''' <summary>
	'''   Ask users if they want to create custom chart when a template plot
	'''   is going to be added with a saved custom indicator/system.
	''' </summary>
	Public Sub SwitchToCustomIfApplicable()
		Dim sText As String
		sText = String.Empty
		Try

			' Only a non-custom template can be switched; a custom template is edited in place.
			If moTemplate.Custom = False Then
				Dim bSwitchToCustom As Boolean
				Dim nChoice As MsgBoxResult

				If goChartTemplateMgr.EditChartBehaviour = CChartTemplateMgr.enuEditChart.EditChartAsk Then
					nChoice = MsgBox("Do you want to update the template?", MsgBoxStyle.YesNo + MsgBoxStyle.Question, "Update template, or create custom template")
					goOTProcessCallback.PreventShadows(True)
					' Answering No creates a custom template; answering Yes keeps editing the
					' current one.
					bSwitchToCustom = (nChoice = MsgBoxResult.No)
				Else
					'--- When user set the preference of editing a chart to create a custom temlate.
					bSwitchToCustom = (goChartTemplateMgr.EditChartBehaviour = CChartTemplateMgr.enuEditChart.EditChartCreateCustomTemplate)
				End If

				If bSwitchToCustom Then
					' Cloning first means SetToCustom changes the copy, and moTemplate stops
					' referring to the earlier template object.
					moTemplate = moTemplate.Clone
					moTemplate.SetToCustom()
				End If
			End If

			' Both flags are cleared on every call, including when the template is already custom
			' or no switch happens.
			mbWasDeleteGraph = False
			mbWasRightClicked = False

		Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sText)
			modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sText, False)
		End Try

	End Sub
	
	Private Function AreaIDString(ByVal nArea As enuChartArea) As String
		With Me
			Select Case nArea
				Case enuChartArea.enuChartAreaPrice
					' enuChartAreaPriceScale has its own empty Case, so it returns Nothing rather
					' than an AREA id. Other areas give, for example, "|AREA3|" for value 3.
					AreaIDString = "|PRICE|"
				Case enuChartArea.enuChartAreaVolume
					AreaIDString = "|VOLUME|"
				Case enuChartArea.enuChartAreaPriceScale
				Case Else
					AreaIDString = "|AREA" & CStr(nArea) & "|"
			End Select
		End With
	End Function

	Private Sub RefreshGraphs()
		Dim oGraph As IOTGraph
		Dim tDevScale As tScale

		'---Rescale AsTemplate Scales
		For Each oGraph In mcolGraphs
			If IsValidGraph(oGraph) Then
				' GraphScale indexes matScales, so each graph is rescaled from its own device
				' scale just before it refreshes. Invalid graphs are skipped.
				tDevScale = matScales(oGraph.GraphScale).tDevScale
				MakeScreenScale(tDevScale)
				oGraph.Refresh()
			End If
		Next
	End Sub

	''' <summary>
	'''   (HARDCURRENTLOCK or HARDLOCK or UNLOCK) (Game)Symbol(s)
	''' </summary>
	''' <param name="bShortButtons"></param>
	''' <returns></returns>
	''' <history>
	'''   Rev Id#    Rev Date   Description
	'''   14590      06/23/08   Add HARDHISTORICAL.
	''' </history>
	Private Function LockSymbolText(ByVal bShortButtons As Boolean) As String
		' In trade mode an unlocked chart is labelled as a game symbol. In other modes only
		' HardHistorical shows the real symbol, and every other lock type gets the generic label.
		If goGlobals.Mode = enuMode.TradeMode Then
			If mnLockType = enuLockType.Unlock Then
				LockSymbolText = TIIf(bShortButtons, TL("G Sym"), TL("Game Symbol"))
			Else
				LockSymbolText = TIIf(bShortButtons, TL("Sym"), TL("Symbol"))
			End If
		Else
			Select Case mnLockType
				Case enuLockType.Unlock
					LockSymbolText = TIIf(bShortButtons, TL("Sym"), TL("Symbol"))
				Case enuLockType.HardHistorical
					LockSymbolText = mtSymbolInfo.sSymbol
				Case enuLockType.HardCurrent20min, enuLockType.HardCurrentKill, enuLockType.HardCurrentLock, enuLockType.HardLock
					LockSymbolText = TIIf(bShortButtons, TL("Sym"), TL("Symbol"))
				Case Else
					LockSymbolText = TIIf(bShortButtons, TL("Sym"), TL("Symbol"))
			End Select
		End If
	End Function

	''' <summary>
	'''   Remove template plot from template collection so that it will not be plotted 
	'''   when VT restarts.  Any plots not saved in template will be loose.
	''' </summary>
	''' <param name="oPlot"></param>
	''' <history>
	'''   Rev Id#    Rev Date   Description
	'''   17267      09/15/09   Don't remove VotedSignals or DynamicTargets.
	''' </history>
	Public Function RemoveTemplatePlot(ByVal oPlot As IOTSystemPlotEx) As Boolean
		Dim sText As String
		Dim bTemp As Boolean

		sText = String.Empty
		Try

			' Plots whose child name contains either text are kept in the template, and the
			' function returns False without calling RemovePlot. GetChild must be a CPlottableBase
			' or the cast throws. InStr here is case-sensitive.
			If InStr(CType(oPlot.GetChild(), CPlottableBase).Name, "Voted Signals") <> 0 OrElse InStr(CType(oPlot.GetChild(), CPlottableBase).Name, "Dynamic Target") <> 0 Then
				Return False
			End If

			' RemovePlot reports its result through the ByRef bTemp.
			moTemplate.RemovePlot(oPlot, bTemp)
			RemoveTemplatePlot = bTemp

		Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sText)
			modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sText, False)
		End Try

	End Function

	Public Function TotalBars() As Integer
		Dim sText As String
		Dim dtGUITrdDate As DateTime
		Dim dtTmp As DateTime

		sText = String.Empty
		Try

			' With no data provider the result is the Integer default, 0.
			If moDP Is Nothing Then
				Exit Function
			End If

			With moDP.TradePeriodPC
				dtGUITrdDate = .MakeTradeDate(Now)
				dtTmp = FirstBarDate
				' A date on or before 1/1/1970 is treated as unset and yields 0 bars. Otherwise
				' the count runs from the first bar to the trade date of the current time.
				If dtGUITrdDate > #1/1/1970# And dtTmp > #1/1/1970# Then
					TotalBars = .NumTradeBarsBetween(dtTmp, dtGUITrdDate)
				Else
					TotalBars = 0
				End If
			End With

		Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sText)
			modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sText, False)
		End Try
	End Function

	Private Function CovnertPCDChartZoneToChartArea(ByVal nChartZone As enuPCDChartZone) As CChart.enuChartArea
		Dim nChartArea As CChart.enuChartArea
		
		' Any zone not listed below falls through to enuChartAreaZMin.
		nChartArea = enuChartArea.enuChartAreaZMin

		Select Case nChartZone
			Case enuPCDChartZone.enuPCDZoneMainPlot
				nChartArea = enuChartArea.enuChartAreaPrice

			Case enuPCDChartZone.enuPCDZonePrimaryScaleArea
				nChartArea = enuChartArea.enuChartAreaPriceScale

			Case enuPCDChartZone.enuPCDZoneSecondaryPlot
				nChartArea = enuChartArea.enuChartAreaVolume

			Case enuPCDChartZone.enuPCDZoneSecondaryScaleArea
				nChartArea = enuChartArea.enuChartAreaVolumeScale

			' This range Case and the one below depend on the declared order of enuPCDChartZone.
			' Every zone between the two bounds maps to the full-plot area.
			Case enuPCDChartZone.enuPCDZoneThirdPlot To enuPCDChartZone.enuPCDZoneThreeFourths
				nChartArea = enuChartArea.enuChartAreaFullPlot

			Case enuPCDChartZone.enuPCDZoneThirdScaleArea To enuPCDChartZone.enuPCDZoneThreeFourthsScale
				nChartArea = enuChartArea.enuChartAreaFullPlotScale

			Case enuPCDChartZone.enuPCDZoneNone
				nChartArea = enuChartArea.enuChartAreaZMin
		End Select

		CovnertPCDChartZoneToChartArea = nChartArea
	End Function

	Private Sub DrawDashedLine(ByVal fX1 As Single, ByVal fY1 As Single, ByVal fX2 As Single, ByVal fY2 As Single, _
							 ByVal lLineColor As Integer, ByRef lNumLines As Integer)
		Dim fSegX As Single
		Dim lSeg As Integer
		Dim i As Integer

		'---Calculate one pixel using the 0.0 x 0.0 and 1000.0 x 1000.0 coordinate values.
		CalculatePixelInUserScale(enuChartArea.enuChartAreaIndicatorsRemove, fSegX, 0)
		If fSegX = 0 Then fSegX = 1
		'---Scale dash size up 5x
		fSegX = fSegX * 5

		'---Segment the line into "dash on" and "dash off" sections
		lSeg = CInt(Math.Abs(fX2 - fX1) / fSegX)

		'---Draw the dashed line
		For i = 1 To lSeg Step 2
			moPicture.Line(0, fX1 + (fSegX * (i - 1)), fY1, fX1 + (fSegX * (i)), fY1, lLineColor)
			' lNumLines is ByRef and adds one per dash, so the caller's running count grows; it is
			' not reset here.
			lNumLines += 1
		Next i
	End Sub
	
	''' <summary>
	'''   Calculate that Area's (a Picture's) user's scale system. The Pixel's value is relative
	'''   to the currently-set user scale system. It represents the size of one device pixel in 
	'''   user scale system. To use the output for pixel calculations, take the total length of
	'''   the space in user system and divide it by the number of pixels in that space.
	''' </summary>
	''' <param name="nArea"></param>
	''' <param name="fXPixel"></param>
	''' <param name="fYPixel"></param>
	Public Sub CalculatePixelInUserScale(ByVal nArea As enuChartArea, ByRef fXPixel As Single, ByRef fYPixel As Single)
		Dim sText As String
		Dim fX1, fX2, fY1, fY2 As Single

		sText = String.Empty
		Try

			'---Convert both sides of corner (0, 0) to device.
			ConvertCoordinates(nArea, False, 0, 0, fX1, fY1)
			'---Convert both sides of corner (1000, 1000) to device.
			ConvertCoordinates(nArea, False, 1000, 1000, fX2, fY2)

			' Two points 1000 units apart are converted and the gap is divided by 1000. Example: X
			' of 100 and 600 give fXPixel 0.5. X keeps its sign, while Y takes the absolute value
			' so a flipped vertical axis still gives a positive size. If an exception is caught,
			' the ByRef outputs keep whatever the caller passed in.
			fXPixel = ((fX2 - fX1) / 1000)
			fYPixel = (Math.Abs(fY2 - fY1) / 1000)

		Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sText)
			modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sText, False)
		End Try
	End Sub

	''' <summary>
	'''   Check whether a signal on the given bar is a pending signal on the last bar.
	''' </summary>
	''' <param name="lTBO"></param>
	''' <param name="lSig"></param>
	Private Function IsPendingSignal(ByVal lTBO As Integer, ByVal lSig As Integer) As Boolean
		' True only when the bar is the last record's TBO and at least one bit of &HF0000 is set
		' in lSig. moDP must not be Nothing.
		IsPendingSignal = TIIf(lTBO = moDP.TBO(CType(moDP, CNSDPBase).NumRec - 1) And Not (lSig And &HF0000) = 0, True, False)
	End Function

	''' <summary>
	'''   Delete graphs from the chart.
	''' </summary>
	''' <param name="bDisplaySwitchToCustom">When true, a msg box appears asking user
	'''   if they want to update template.  This is done to prevent double msg box displays.
	''' </param>
	''' <returns>True if something was deleted, false if no graphs selected to delete</returns>
	''' <history>
	'''   Rev Id#    Rev Date   Description
	'''   14841      06/05/08   GRAPHTYPE_ENCLOSUREBAR
	'''   15433      06/13/08   Remove multispectrum.
	'''   15957      08/07/08   Add GRAPHTYPE_VOTEDSIGNALBAR.
	''' </history>
	Private Function DeleteGraphInternal(ByVal bDisplaySwitchToCustom As Boolean) As Boolean
		Dim bSomethingSelected As Boolean
		Dim oPlot As IOTSystemPlotEx

		' This flag is set before anything else. SwitchToCustomIfApplicable clears it again.
		mbWasDeleteGraph = True

		'---Loop thru the plot collection to find the selected plot
		For Each oPlot In mcolPlots
			' Backlog, detail and time-segment plots are never deleted, even when selected. Only
			' the first matching plot is handled, because of the Exit For below.
			If oPlot.Selected() = True And _
			 oPlot.PlotType <> enuPlotType.PLOTTYPE_BACKLOG And _
			 oPlot.PlotType <> enuPlotType.PLOTTYPE_DETAIL And _
			 oPlot.PlotType <> enuPlotType.PLOTTYPE_TIMESEGMENT Then
				'---Found One: delete it
				bSomethingSelected = True

				'---If not main price plot
				If oPlot.PlotArea <> enuPCDChartZone.enuPCDZoneMainPlot Then
					' A plot outside the main price zone takes every graph in its zone with it.
					' Graphs drawn on the main plot survive.
					DeleteAllGraphsInArea(oPlot.PlotArea)
				End If

				If bDisplaySwitchToCustom Then
					SwitchToCustomIfApplicable()
				End If
				' The return value is ignored. Voted Signals and Dynamic Target plots stay in the
				' template, yet the template is still refreshed and saved.
				RemoveTemplatePlot(oPlot)
				moTemplate.Refresh()
				moTemplate.Save()
				Exit For
			End If
		Next oPlot

		' The active graph is considered only when no plot was deleted. A non-persistent graph is
		' left alone, and the function then returns False.
		If bSomethingSelected = False Then
			If moActiveGraph IsNot Nothing Then
				If IsPersistentGraph(moActiveGraph.Type) = True Then
					DeleteGraphObj(moActiveGraph)
					bSomethingSelected = True
				End If
			End If
		End If

		If bSomethingSelected Then
			GraphDeActivate()
			mbDirtyGraphs = True
			mbRender = True
			DeleteGraphInternal = True
		End If
	End Function

	Public Sub CreateChartMenus(ByRef oChartMenu As CContextMenu)
		Dim sText As String
		Dim oContextMenu As CMenuItem
		Dim oSubMenu As CMenuItem
		Dim bGraphExists, bPlotExists As Boolean
		Dim sSymbol As String
		Dim oSymbolProcess As CSymbol
		Dim oGraph As IOTGraph

		sText = String.Empty
		Try

			'---Create the context menu
			oContextMenu = New CMenuItem
			With oContextMenu
				.Initialize("Main Menu", "mnuChartMenu", False)

				'---BEGIN ADD SYSTEMS MENU ---
				.AddItem(TL("Add &Alert..."), "mnuAddAlert", False)
				' Adding an alert is disabled in historical and trade modes.
				.Item("mnuAddAlert").Enabled = (goGlobals.Mode <> enuMode.HistoricalMode And goGlobals.Mode <> enuMode.TradeMode)
				.AddItem(TL("&Print"), "mnuPrint", False)
				.AddItem(TL("&Reload Data"), "mnuReloadData", False)
				' The item appears only in real-time mode with an RT profile and live data. Its
				' label names the view the user would switch to, and both labels share one key.
				If goGlobals.Mode = enuMode.RealTimeMode AndAlso goWorld IsNot Nothing AndAlso goWorld.IsRTProfile AndAlso moRTData IsNot Nothing Then
					If moRTData.AllSessions = True Then
						.AddItem(TL("&View Floor Sessions"), "mnuViewAllSessions", False)
					Else
						.AddItem(TL("&View All Sessions"), "mnuViewAllSessions", False)
					End If
				End If
				.AddItem("-", "mnuSep1", False)

				'---Add Indicator(s)
				.AddItem(TL("Add Color Chart"), "mnuColorChart", False)
				oContextMenu.AddItem(CreateIndicatorsMenu(TL("Add Indicator"), "mnuAddIndicator"))
				.AddItem(CreateSystemsMenu(TL("Add System"), "mnuAddSystem"))
				.AddItem(CreateMeasurementsMenu(TL("Add Measurement"), "mnuAddMeasurement"))
				oSubMenu = New CMenuItem
				oSubMenu.Initialize(TL("Pane"), "mnuPane", False)
				oSubMenu.AddItem(TL("Insert"), "mnuPaneInsert", False)
				oSubMenu.AddItem(TL("Remove"), "mnuPaneRemove", False)
				oSubMenu.AddItem(TL("Size Equal"), "mnuPaneSizeEqual", False)
				.AddItem(oSubMenu)
				oSubMenu = New CMenuItem
				oSubMenu.Initialize(TL("Template"), "mnuTemplate", False)

				oSubMenu.AddItem(CreateTemplateApplyMenu(Me, TL("Apply"), "mnuTemplateApply"))
				oSubMenu.AddItem(TL("Save As"), "mnuTemplateSaveAs", False)
				oSubMenu.AddItem("-", "mnuSep2", False)
				oSubMenu.AddItem(TL("Manage"), "mnuTemplateManage", False)
				.AddItem(oSubMenu)
				
				oSubMenu = New CMenuItem
				oSubMenu.Initialize(TL("OptionFinder"), "mnuOptionFinder", False)
				oSubMenu.AddItem(TL("Target"), "mnuOptionFinderTarget", False)
				oSubMenu.AddItem(TL("Range"), "mnuOptionFinderRange", False)
				oSubMenu.AddItem(TL("Double Range"), "mnuOptionFinderDoubleRange", False)
				.AddItem(oSubMenu)

				oSubMenu.Enabled = goSecurity.AuthorizedOptionsModule

				.AddItem("-", "mnuSep3", False)

				.AddItem(TL("Draw Trendline with A&lert..."), "mnuAlert", False)
				.AddItem(TL("Draw Support/Resistance line with Alert..."), "mnuSupportAlert", False)
				.AddItem(TL("Draw ""Rule of Eights"" with Alert..."), "mnuEightsAlert", False)
				.AddItem("-", "mnuSep4", False)
				.AddItem(TL("Draw &Support/Resistance Line"), "mnuSupport", False)
				.AddItem(TL("Draw Trendline Seg&ment"), "mnuSegment", False)
				.AddItem(TL("Draw &Trendline Ray"), "mnuRay", False)
				.AddItem(TL("Draw Trendline (&Full line)"), "mnuLine", False)
				.AddItem(TL("Draw ""Rule of &Eights"""), "mnuEights", False)
				.AddItem(TL("Draw Re&ward Risk"), "mnuRewardRisk", False)

				' Fulcrum drawing needs either fulcrum authorization.
				If (goSecurity.AuthorizedFulcrum = True Or goSecurity.AuthorizedFulcrumBlock = True) Then
					.AddItem(TL("Draw &Fulcrum"), "mnuFulcrum", False)
				End If
				' Reward Risk stays in the menu by key but is hidden and disabled.
				.Item("mnuRewardRisk").Visible = False
				.Item("mnuRewardRisk").Enabled = False

				.AddItem(TL("Draw &Fibonacci Retracement"), "mnuFibonacciRetracement", False)

				.AddItem(TL("Add Te&xt"), "mnuTextLabel", False)

				oSubMenu = New CMenuItem
				oSubMenu.Initialize(TL("Add Si&gnal"), "mnuAddSignal", False)
				oSubMenu.AddItem(TL("&Long"), "mnuLongSignal", False)
				oSubMenu.AddItem(TL("&Short"), "mnuShortSignal", False)
				oSubMenu.AddItem(TL("&Reinforcing Long"), "mnuReinforcingLongSignal", False)
				oSubMenu.AddItem(TL("R&einforcing Short"), "mnuReinforcingShortSignal", False)
				.AddItem(oSubMenu)


				.AddItem("-", "mnuSep5", False)
				.AddItem(TL("Set as Alert L&ine..."), "mnuSetAsAlertLine", False)
				.AddItem(TL("Pr&operties..."), "mnuGraphProperties", False)
				.AddItem("-", "", False)

				.AddItem(TL("&Delete"), "mnuDeleteGraph", False)
				.AddItem(TL("Delete All"), "mnuDeleteAllAnnotations", False)
			End With

			' The caller's menu object is reused: its old contents are disposed before it is
			' rebuilt from the new tree.
			oChartMenu.Dispose()
			oChartMenu.Initialize(oContextMenu)

			'---Now enable/disable the mnuDeleteGraph item depending
			'   on if there is an active graph to delete, or an active plot to delete
			oGraph = CType(Me, IOTGraphManager).SelectedGraph
			bGraphExists = oGraph IsNot Nothing
			bPlotExists = (SelectedPlot IsNot Nothing)
			' Delete is enabled for a selected graph or a selected plot, which mirrors the two
			' paths in DeleteGraphInternal.
			oChartMenu.Menu("mnuDeleteGraph").Enabled = (bGraphExists Or bPlotExists)

			If bGraphExists Then
				' Only these four alert types enable the item. The text toggles on the graph's
				' GRAPHPROPERTY_DECODE_ALERT value.
				If (oGraph.Type = enuGraphType.GRAPHTYPE_ALERT_TRENDLINE Or _
				oGraph.Type = enuGraphType.GRAPHTYPE_ALERT_RAY Or _
				oGraph.Type = enuGraphType.GRAPHTYPE_ALERT_EIGHTS Or _
				oGraph.Type = enuGraphType.GRAPHTYPE_ALERT_SEGMENT) And bGraphExists Then
					oChartMenu.Menu("mnuSetAsAlertLine").Enabled = True
					oChartMenu.Menu("mnuSetAsAlertLine").Text = TIIf(CBool(oGraph.GetProperties(enuGraphProperties.GRAPHPROPERTY_DECODE_ALERT)), TL("Reset Alert Line"), TL("Set as Alert Line"))
				Else
					oChartMenu.Menu("mnuSetAsAlertLine").Text = TL("Set as Alert Line")
					oChartMenu.Menu("mnuSetAsAlertLine").Enabled = False
				End If
			Else
				oChartMenu.Menu("mnuSetAsAlertLine").Text = TL("Set as Alert Line")
				oChartMenu.Menu("mnuSetAsAlertLine").Enabled = False
			End If

			oSymbolProcess = New CSymbol
			oSymbolProcess.Symbol = SymbolInfo.sSymbol
			' Reload Data is disabled when the symbol has a path index and its format is "M",
			' compared case-insensitively.
			If oSymbolProcess.PathIndex() > 0 Then
				sSymbol = oSymbolProcess.Format
				If StrComp(sSymbol, "M", vbTextCompare) = 0 Then
					oChartMenu.Menu("mnuReloadData").Enabled = False
				End If
			End If
			oSymbolProcess.Dispose()

		Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sText)
			modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sText, False)
		End Try
	End Sub
	

	Public Sub PlotOPtionContract()
		Dim sText As String

		sText = String.Empty
		Try

		Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sText)
			modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sText, False)
		End Try
	End Sub

	Public Sub PlotOptionTradePlan()
		Dim sText As String

		sText = String.Empty
		Try

		Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sText)
			modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sText, False)
		End Try
	End Sub

#End Region

End Class
