' Plots trade-plan step markers and fulcrum lines on a chart, builds trade-plan orders and stop
' settings, and stores each strategy's trade plan template as a binary blob in its own database
' table. PlotTradeStep draws a vertical marker for the active step and has each entry or re-entry
' condition plot its stop. PlotFulcrums collects horizontal lines per exiting order, with
' AddFulcrumDiplayLine keeping style arrays in step, and draws them in one multi-line call.
' LoadTemplateData creates the table if needed, checks its schema, reads the blob and deserializes
' and compiles it. SaveTemplateData empties the table before writing one row.
Option Strict On
Option Explicit On

Imports VTBase80
Imports VTBase80.modOTLibrary
Imports VTVotingEngineResource.My.Resources
Imports System.Data.OleDb
Imports System.Drawing
Imports System.Runtime.InteropServices
Imports VTBase80.CPlottable
Imports VTBase80.CPlottableBase
Imports VTVBA80
Imports VTUtility80
Imports VTUtility80.modUtility

Partial Public Class CBlockTradePlans
    Inherits CStrategyBlockBase
    Implements System.Runtime.Serialization.ISerializable

#Region "Trade Plans Plotting"
    Private Sub PlotTradeStep(oData As CTradePlanData, oSystemPlot As CSystemPlotBase, oDisplaySettings As INSDisplaySettings)
        Dim anLongScore(), anShortScore() As Short
        Dim nLineColor As Integer
        Dim nPlotEndRec As Integer
        Dim nSide As enuSignals
        Dim nCurrentSig As Integer
        Dim oCondition As ITradeCondition
        Dim oSignals As New CSignals
        Dim fPivotLevel As Single

        ' With no data or no records there is nothing to anchor markers to, so nothing is plotted.
        If oData.oDP Is Nothing OrElse oData.oDP.NumRec <= 0 Then Exit Sub

        ' Plot the active step conditions
        If oData.oCurrentStep.Started Then
            ' Start plotting from the start of this step not the signal rec.
            nCurrentSig = oData.nStartRec
            ' Example: nStartRec 10 and nSigRec 10 give nCurrentSig 11, so markers start on the
            ' bar after the signal.
            If nCurrentSig <= oData.nSigRec Then
                ' Begin plotting after current signal if plan started on signal.
                nCurrentSig += 1
            End If
            ' The setting comes back as an ARGB value (white by default) and is converted to an
            ' OLE color when the marker is plotted.
            nLineColor = oDisplaySettings.LineColor("ChartOptions", "ColorTPMarkersStrategies", Color.White.ToArgb)
            If oData.oTradePlan.LongSide Then
                nSide = enuSignals.clLongOpen
            Else
                nSide = enuSignals.clShortOpen
            End If
            ' Determine End rec for step markers
            If (oData.nPlotEndRec < oData.nRec) OrElse (oData.nPlotEndRec > nCurrentSig) Then
                nPlotEndRec = oData.nPlotEndRec
            ElseIf oData.nRec > nCurrentSig Then
                nPlotEndRec = oData.nRec
            Else
                nPlotEndRec = nCurrentSig
            End If
            ' Plot the vertical line for the currentstep anchored at the current signal to the current rec.
            ' ...unless we're on the last rec in the data and it's the same as the current signal rec.
            If (nPlotEndRec <> oData.oDP.NumRec - 1) OrElse (nPlotEndRec <> oData.nRec) Then _
                oSystemPlot.PlotPriceVerticalMarker(nPlotEndRec, oData.oDP.High(nPlotEndRec), oData.oDP.Low(nPlotEndRec), _
                                                    ColorTranslator.ToOle(System.Drawing.Color.FromArgb(nLineColor)), enuLineStyle.clSolid, 1)
            'For the current plan step plot all the conditions that have compiled stops (trailing stops)
            For Each oCondition In oData.oCurrentStep.Conditions
                ' Only entry and re-entry conditions carry stops that are plotted; exit conditions
                ' are skipped.
                If oCondition.ConditionType = ITradeCondition.enuConditionType.clEntryCondition OrElse _
                   oCondition.ConditionType = ITradeCondition.enuConditionType.clReEntryCondition Then
                    If oCondition.Stop IsNot Nothing Then
                        ' This tests the stored oData.nPlotEndRec rather than the local end rec,
                        ' so stops are plotted only when that record is at or after the start.
                        If (nCurrentSig >= 0) And (oData.nPlotEndRec >= nCurrentSig) Then
                            ' Position-based stops get the entry value and the open positions.
                            ' Other stops get a pivot price taken from the underlyer leg's orders.
                            If oCondition.Stop.PositionBased Then
                                oSignals.AddSignal(nSide, oData.fEntryValue, nCurrentSig, oData.aoPositions)
                                oSignals.AddSignal(enuSignals.clCurrentPos, oData.nPlotEndRec)
                            Else
                                ' When the underlyer leg has no position, fPivotLevel keeps
                                ' whatever it last held, which is 0 on the first pass through the
                                ' loop.
                                If oData.colPositions.ContainsKey(oData.nUnderlyerLegID) Then
                                    If oData.nStartRec = oData.nEndRec Then
                                        fPivotLevel = oData.colPositions(oData.nUnderlyerLegID).fLastOrderPrice
                                    Else
                                        fPivotLevel = oData.colPositions(oData.nUnderlyerLegID).fPrevOrderPrice
                                    End If
                                End If
                                oSignals.AddSignal(nSide, fPivotLevel, nCurrentSig)
                                oSignals.AddSignal(enuSignals.clCurrentPos, oData.nPlotEndRec)
                            End If
                            ' Let the step condition do the plotting as a VBA stop.
                            oCondition.Plot(oData.oDP, oSignals, modMain.goIndiLib, oSystemPlot, oDisplaySettings, anLongScore, anShortScore)
                            ' Reset after each plot so the signals of one condition do not carry
                            ' into the next.
                            oSignals.Reset()
                        End If
                    End If
                End If
            Next
        End If

    End Sub

    ''' <summary>
    ''' Keeps color, width and style arrays in step with the line count. The index nNumLines - 1 is
    ''' written, so the caller passes the count with the new line already included. The arrays are
    ''' ByRef because growing them replaces them.
    ''' </summary>
    Private Sub AddFulcrumDiplayLine(ByVal nNumLines As Integer, ByVal atFulcrumInfo As CPlottableBase.TypeFulcrumPlotInfo, _
                                     ByRef anLineColor() As Integer, ByRef anLineWidth() As Short, ByRef anLineStyle() As VTBase80.enuLineStyle)
        Dim nLinesAllocated As Integer

        If nNumLines = 0 Then Exit Sub

        If Not (anLineColor Is Nothing) Then
            nLinesAllocated = anLineColor.Length
        End If

        ' Growth is in blocks of 16, one slot early. Example: with 0 allocated and nNumLines 1,
        ' the arrays grow to 16 and index 0 is set; at nNumLines 16 the test 17 > 16 grows them to
        ' 32.
        If nNumLines + 1 > nLinesAllocated Then
            nLinesAllocated += 16
            ReDim Preserve anLineColor(nLinesAllocated - 1)
            ReDim Preserve anLineWidth(nLinesAllocated - 1)
            ReDim Preserve anLineStyle(nLinesAllocated - 1)
        End If

        anLineColor(nNumLines - 1) = atFulcrumInfo.nColor
        anLineWidth(nNumLines - 1) = atFulcrumInfo.nWidth
        anLineStyle(nNumLines - 1) = atFulcrumInfo.nStyle
    End Sub

    ''' <summary>
    ''' Builds every fulcrum line for the orders that exit inside the visible range, then plots them
    ''' all in one call across the whole data set.
    ''' </summary>
    Private Sub PlotFulcrums(ByVal sUniqueID As String, ByVal sStrategyName As String, ByVal oDP As CNSDPBase, ByVal nStartRec As Integer, _
                             ByVal nNumRec As Integer, ByVal oPlot As CSystemPlotExBase, ByVal bFulcrum As Boolean, ByVal oFulcrum As IFulcrum, _
                             ByVal oFulcrumMgr As IFulcrumManager, ByVal nEntryType As ITradePlan.enuEntryType, ByVal aoOrders() As COrderStrategy, ByVal oDisplaySettings As INSDisplaySettings)
        Dim afFulcrumLevels(), afPivotFulcrumLevels() As Single
        Dim afFulcrumLines()(), afPivotFulcrumLines()() As Single
        Dim anLineColor() As Integer
        Dim atLineStyle() As VTBase80.enuLineStyle
        Dim anLineWidth() As Short
        Dim anColor() As Integer
        Dim anWidth() As Short
        Dim atFulcrumInfo() As CPlottableBase.TypeFulcrumPlotInfo
        Dim bLong, bShort, bLongCalc, bShortCalc As Boolean
        Dim fUpperCushionLevel, fLowerCushionLevel As Single
        Dim nStyle As VTBase80.enuLineStyle
        Dim i As Integer
        Dim oOrder As COrderStrategy
        Dim nEntryRec As Integer
        Dim nNumLines As Integer

        ' Calculate the fulcrum value for each record.

        If bFulcrum Then
            ' Fills the long and pivot level arrays per record and reports which sides were
            ' calculated. A False result stops the plot.
            bFulcrum = CalculateFulcrumPosition(sStrategyName, sUniqueID, oDP, afFulcrumLevels, afPivotFulcrumLevels, bLongCalc, bShortCalc)
        End If

        If Not bFulcrum Then Exit Sub

        ' Create Display settings for each line.

        ReDim atFulcrumInfo(3)
        ' The four names key the display settings under "Fulcrum_<name>". Index 2 is shared by
        ' both trading cushion lines and index 3 by both fulcrum zone lines.
        atFulcrumInfo(0).sName = "Long Position"
        atFulcrumInfo(1).sName = "Short Position"
        atFulcrumInfo(2).sName = "Trade Cushion"
        atFulcrumInfo(3).sName = "Fulcrum Zone"
        nStyle = VTBase80.enuLineStyle.clSolid

        For i = 0 To atFulcrumInfo.Length - 1
            ' Retrieve the color setting...
            atFulcrumInfo(i).nColor = oDisplaySettings.LineColor("Fulcrum_" & (atFulcrumInfo(i).sName), "Color", _
                                                                 ColorTranslator.ToWin32(Color.Black))
            atFulcrumInfo(i).nWidth = oDisplaySettings.LineWidth("Fulcrum_" & (atFulcrumInfo(i).sName), "Width", CType(1, Short))

            ' nStyle stays dashed once set, so the two position lines default to solid and the two
            ' cushion lines default to dashed.
            If i > 1 Then nStyle = VTBase80.enuLineStyle.clDash
            atFulcrumInfo(i).nStyle = oDisplaySettings.LineStyle("Fulcrum_" & (atFulcrumInfo(i).sName), "Style", nStyle)
        Next

        For Each oOrder In aoOrders
            ' The range is inclusive. Example: nStartRec 100 and nNumRec 50 accept exit recs 100
            ' to 149.
            If oOrder.nExitRec >= nStartRec And oOrder.nExitRec <= nStartRec + nNumRec - 1 Then
                ' This order caused an exit.  Create a fulcrum based on the entry price
                ' of this order, and then calculate the plot information.

                ' If there's no valid fulcrum entered for this trade, then don't color code the exit rec.
                nEntryRec = oOrder.nFulcrumRec

                ' A fulcrum rec of 0 or less is treated as no valid fulcrum for the trade, so rec
                ' 0 is never plotted.
                If bFulcrum And nEntryRec > 0 Then
                    If bLongCalc Then
                        fUpperCushionLevel = afFulcrumLevels(nEntryRec)
                    End If
                    If bShortCalc Then
                        fLowerCushionLevel = afPivotFulcrumLevels(nEntryRec)
                    End If
                    ' Runs before the oFulcrum cushion flags and levels are read below, so those
                    ' values belong to this order's entry rec.
                    oFulcrumMgr.EstablishFulcrumLevels(oDP, nEntryRec, fUpperCushionLevel, fLowerCushionLevel, oFulcrum)

                    'Check if the plot should be displayed only if this is a valid entry.
                    bLong = bLongCalc AndAlso nEntryType <> ITradePlan.enuEntryType.clEnterShort AndAlso _
                        CBool(IIf(oFulcrum.RespectSignalDirection, oOrder.bLong, True))
                    ' A side is drawn only when it was calculated and the plan's entry type does
                    ' not exclude it. With RespectSignalDirection set, the order's own direction
                    ' must also match.
                    bShort = bShortCalc AndAlso nEntryType <> ITradePlan.enuEntryType.clEnterLong AndAlso _
                        CBool(IIf(oFulcrum.RespectSignalDirection, Not oOrder.bLong, True))

                    If bLong Then
                        ' Plot the fulcrum values on the chart from the date of the fill order, until
                        ' the exit date of this order.
                        PlotLine(nEntryRec, fUpperCushionLevel, oOrder.nFulcrumEndRec, fUpperCushionLevel, CShort(nNumLines), _
                                 afFulcrumLines, afPivotFulcrumLines, anColor, anWidth, nNumLines)
                        ' Each PlotLine call is paired with AddFulcrumDiplayLine at once, so the
                        ' style arrays share the line count that PlotLine left in nNumLines.
                        AddFulcrumDiplayLine(nNumLines, atFulcrumInfo(0), _
                                   anLineColor, anLineWidth, atLineStyle)
                    End If

                    If bShort Then
                        ' Plot the fulcrum values on the chart from the date of the fill order, until
                        ' the exit date of this order.
                        PlotLine(nEntryRec, fLowerCushionLevel, oOrder.nFulcrumEndRec, fLowerCushionLevel, CShort(nNumLines), _
                                 afFulcrumLines, afPivotFulcrumLines, anColor, anWidth, nNumLines)
                        AddFulcrumDiplayLine(nNumLines, atFulcrumInfo(1), _
                                   anLineColor, anLineWidth, atLineStyle)
                    End If

                    ' Cushion lines use the same span as the position lines, from the fulcrum rec
                    ' to the order's fulcrum end rec.
                    If oFulcrum.TradingCushionActive Then
                        If bLong Then
                            PlotLine(nEntryRec, oFulcrum.TradingUpperCushionLevel, oOrder.nFulcrumEndRec, oFulcrum.TradingUpperCushionLevel, CShort(nNumLines), _
                                     afFulcrumLines, afPivotFulcrumLines, anColor, anWidth, nNumLines)
                            AddFulcrumDiplayLine(nNumLines, atFulcrumInfo(2), _
                                   anLineColor, anLineWidth, atLineStyle)

                        End If
                        If bShort Then
                            PlotLine(nEntryRec, oFulcrum.TradingLowerCushionLevel, oOrder.nFulcrumEndRec, oFulcrum.TradingLowerCushionLevel, CShort(nNumLines), _
                                     afFulcrumLines, afPivotFulcrumLines, anColor, anWidth, nNumLines)
                            AddFulcrumDiplayLine(nNumLines, atFulcrumInfo(2), _
                                   anLineColor, anLineWidth, atLineStyle)
                        End If
                    End If

                    If oFulcrum.FulcrumCushionActive Then
                        If bLong Then
                            PlotLine(nEntryRec, oFulcrum.FulcrumUpperCushionLevel, oOrder.nFulcrumEndRec, oFulcrum.FulcrumUpperCushionLevel, CShort(nNumLines), _
                                     afFulcrumLines, afPivotFulcrumLines, anColor, anWidth, nNumLines)
                            AddFulcrumDiplayLine(nNumLines, atFulcrumInfo(3), _
                                   anLineColor, anLineWidth, atLineStyle)
                        End If

                        If bShort Then
                            PlotLine(nEntryRec, oFulcrum.FulcrumLowerCushionLevel, oOrder.nFulcrumEndRec, oFulcrum.FulcrumLowerCushionLevel, CShort(nNumLines), _
                                     afFulcrumLines, afPivotFulcrumLines, anColor, anWidth, nNumLines)
                            AddFulcrumDiplayLine(nNumLines, atFulcrumInfo(3), _
                                   anLineColor, anLineWidth, atLineStyle)
                        End If
                    End If
                End If
            End If
        Next
        ' Runs even when no order added a line, with nNumLines passed as 0.
        PlotPriceMultiLine(oPlot, 0, oDP.NumRec - 1, afFulcrumLines, afPivotFulcrumLines, anColor, anWidth, nNumLines, anLineColor, atLineStyle, anLineWidth)
    End Sub

    ''' <summary>
    ''' Selects an option contract only for call or put order classes. Other classes, and errors
    ''' filtered as native exceptions, return Nothing. Selection uses the order's in-the-money
    ''' offset, roll and expiration settings with the close and date at nRec.
    ''' </summary>
    Public Shared Function CreateOptionContractInOrder(ByVal oOrder As ITradePlanOrder, ByVal oDp As CNSDPBase, ByVal nRec As Integer) As IOptionContract
        Dim sErrMsg As String

        On Error GoTo PROC_ERR

        sErrMsg = String.Empty

        With oOrder
            If .OrderClass = IOrder.enuOrderClass.clOptionCall OrElse .OrderClass = IOrder.enuOrderClass.clOptionPut Then
                Return oDp.OptionData.GetContractsByInTheMoney(.OptionOffsetAmount, .OptionITM, .OptionOffset, .OptionRoll, .OptionExpiration,
                    CBool(IIf(.OrderClass = IOrder.enuOrderClass.clOptionCall, True, False)), oDp.Close(nRec), oDp.Date(nRec), oDp.Symbol, False)
            End If
        End With

PROC_EXIT:
        Exit Function


PROC_ERR:
        ' Native exceptions are logged and the function returns Nothing. Any other error goes to
        ' RaiseError.
        If FilterNativeException(IntPtr.Zero, sErrMsg) Then
            ' LOG THE ERROR.
            LogError(Err.GetException(), Err.Number, Err.Description, Err.GetException().StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sErrMsg, False)
        Else
            RaiseError(msMODULE_NAME, "CreateContractInOrder")
        End If
        Resume PROC_EXIT

    End Function

    ''' <summary>
    ''' The entry type must allow the direction, and clEnterBoth allows either. The signal must have
    ''' neither bit of &amp;H30000 set, or have bit &amp;H100000 set. Example: long, clEnterBoth,
    ''' nCurrentSig &amp;H10000 fails the mask and lacks &amp;H100000, so the result is False.
    ''' </summary>
    Private Function IsValidEntry(ByVal bLong As Boolean, ByVal nCurrentSig As Integer, ByVal nEntryType As ITradePlan.enuEntryType) As Boolean
        IsValidEntry = (((bLong AndAlso (nEntryType = ITradePlan.enuEntryType.clEnterLong Or nEntryType = ITradePlan.enuEntryType.clEnterBoth)) OrElse _
                    (Not bLong AndAlso (nEntryType = ITradePlan.enuEntryType.clEnterShort Or nEntryType = ITradePlan.enuEntryType.clEnterBoth)))) AndAlso _
                (((nCurrentSig And &H30000) = 0) OrElse ((nCurrentSig And &H100000) = &H100000))


    End Function

    ''' <summary>
    ''' Returns the largest order quantity across re-entry and exit conditions, in units of the
    ''' plan's initial quantity. Example: InitialQuantity 200 with orders at 50% and 25% gives 100
    ''' and 50, so the result is 100.
    ''' </summary>
    Private Function LargestExposure(ByVal oPlan As ITradePlan) As Single
        Dim oCondition As ITradeCondition
        Dim oStep As ITradeStep
        Dim oOrder As ITradePlanOrder
        Dim fExposure As Single, fMinExposure As Single

        ' Plans whose template targets a child per leg report a fixed exposure of 1.
        If oPlan.TemplateTarget = ITradePlanTemplate.enuTemplateTarget.clChildPerLeg Then Return 1

        For Each oStep In oPlan.Steps
            For Each oCondition In oStep.Conditions
                If oCondition.ConditionType = ITradeCondition.enuConditionType.clReEntryCondition Or _
                    oCondition.ConditionType = ITradeCondition.enuConditionType.clExitCondition Then
                    For Each oOrder In oCondition.Orders
                        fExposure = oPlan.InitialQuantity * (oOrder.QuantityPercent / 100)
                        ' fMinExposure starts at 0 and keeps the maximum, so a plan with no such
                        ' orders returns 0.
                        If fExposure > fMinExposure Then fMinExposure = fExposure

                    Next
                End If
            Next
        Next

        Return fMinExposure

    End Function

    ''' <summary>
    ''' Appends one trade-plan order at index nNumPlanOrders of oOrder's array and then increments
    ''' that count. Commissions, exchange rate, margin and price factor come from the position's
    ''' profit data.
    ''' </summary>
    Private Sub AppendOrder(ByVal oOrder As COrderStrategy, ByVal oPosition As CTradePlanPosition, ByVal fQuantity As Single, ByVal fFillPrice As Single, ByVal nRecord As Integer, _
                            ByVal dDate As Date, ByVal nTBO As Integer, ByVal nCurrentStep As Integer, ByVal nLegID As Integer, _
                            ByVal sCondition As String, ByVal tCommissions As TypeTradeCommissions, ByVal bEntry As Boolean, _
                            ByVal fUnderlyerPrice As Single, ByRef nNumPlanOrders As Integer)

        ' The array is re-dimensioned to upper bound nNumPlanOrders * 2 before the write, for
        ' example 6 when the count is 3.
        If oOrder.aoOrderTradePlan.Length >= nNumPlanOrders Then
            ReDim Preserve oOrder.aoOrderTradePlan(nNumPlanOrders * 2)
        End If
        ' Set the position data's exchange rate for this trade plan order.
        oPosition.oProfitData.SetExchangeRate(nRecord, fFillPrice)
        oOrder.aoOrderTradePlan(nNumPlanOrders) = New COrderTradePlan
        With oOrder.aoOrderTradePlan(nNumPlanOrders)
            .sSymbol = oPosition.sSymbol
            .sCountry = oPosition.sCountry
            .sExchange = oPosition.sExchange
            .nSymbolType = oPosition.nSymbolType
            .fQuantity = fQuantity
            .dDate = dDate      'For backwards compatibility.
            .nTBO = nTBO
            .fPrice = fFillPrice
            .fUnderlyerPrice = fUnderlyerPrice
            .sCondition = sCondition
            .fCommissions = VTUtility80.modProfit.CalcTradePlanCommissions(tCommissions, oPosition.oProfitData, fFillPrice, fQuantity, bEntry)
            .fExchangeRate = CSng(oPosition.oProfitData.ExchangeRate)
            .dMargin = oPosition.oProfitData.Margin
            .dPriceFactor = oPosition.oProfitData.PriceFactor
            .nStep = CShort(nCurrentStep)
            .nLegID = CShort(nLegID)
            ' An order without a symbol override trades the main symbol. Otherwise a clone of the
            ' override is stored on the order.
            .bMainSymbol = (oPosition.oSymbolX Is Nothing)
            If oPosition.oSymbolX IsNot Nothing Then
                .oTradeOnSymbolX = oPosition.oSymbolX.Clone()
            End If
        End With
        nNumPlanOrders += 1
    End Sub

    ''' <summary>
    ''' Returns the first order whose entry rec matches, or Nothing for a null array or no match.
    ''' </summary>
    Private Function FindOrder(ByVal aoOrders() As COrderStrategy, ByVal nEntryRec As Integer) As COrderStrategy
        Dim oOrder As COrderStrategy

        If aoOrders Is Nothing Then Return Nothing

        For Each oOrder In aoOrders
            If oOrder.nEntryRec = nEntryRec Then Return oOrder
        Next

        Return Nothing

    End Function

    Friend Sub PrepareVBAStops(ByVal oTradePlan As ITradePlan)
        Dim oCondition As ITradeCondition
        Dim oStep As ITradeStep
        Dim i As Integer

        ' Assign the Template's parameters for builtin/VBA stops to all matching tradeplans conditions.
        If oTradePlan Is Nothing Then Exit Sub

        For Each oStep In oTradePlan.Steps
            For Each oCondition In oStep.Conditions
                If oCondition.ConditionType = ITradeCondition.enuConditionType.clEntryCondition Or _
                        oCondition.ConditionType = ITradeCondition.enuConditionType.clReEntryCondition Then
                    ' Only compiled VBA stops are updated. Other stop types keep their own
                    ' settings.
                    If oCondition.Stop IsNot Nothing AndAlso TypeOf oCondition.Stop Is CVBAStop AndAlso CType(oCondition.Stop, CPlottableBase).Compiled Then
                        ' Parameter values are copied only when the counts agree, and then by
                        ' position, only where the names match case-insensitively. The calc
                        ' option, close-price flag and unit below are copied even when the counts
                        ' differ.
                        If CType(oCondition.Stop, CPlottableBase).NumParameters = oCondition.StopInfo.nNumParams Then
                            For i = 0 To oCondition.StopInfo.nNumParams - 1
                                If StrComp(oCondition.StopInfo.asParamNames(i), CType(oCondition.Stop, CPlottableBase).ParameterName(i), vbTextCompare) = 0 Then
                                    CType(oCondition.Stop, CPlottableBase).ParameterValue(i) = oCondition.StopInfo.afParamValues(i)
                                End If
                            Next
                        End If
                        oCondition.Stop.EntryCalcOption = oCondition.StopInfo.nEntryCalcOption
                        oCondition.Stop.UseClosePrice = oCondition.StopInfo.bUseClosePrice
                        oCondition.Stop.Unit = oCondition.StopInfo.nUnit
                    End If
                End If
            Next
        Next

    End Sub
#End Region

#Region "Trade Plan Database"

    ''' <summary>
    ''' Brackets the identifier and doubles any "]" so the ID cannot end it early. Example: "A]B"
    ''' becomes "[A]]B_Data]".
    ''' </summary>
    Private Function TradePlanTableName(ByVal sUniqueID As String) As String
        Return "[" & (sUniqueID & "_Data").Replace("]", "]]") & "]"
    End Function

    ''' <summary>
    ''' Returns True only when it creates the table. An existing table is left untouched and gives
    ''' False.
    ''' </summary>
    Friend Function CreateTradePlanTable(ByVal sUniqueID As String, ByVal oConn As CADOConnection) As Boolean
        Dim sSQL As String

        If oConn.TableExists(sUniqueID & "_Data") Then Return False

        sSQL = "CREATE TABLE " & TradePlanTableName(sUniqueID) & " ([TemplateBase]  TEXT(255) NOT NULL, " & _
                " [TradePlanData] IMAGE, Primary Key ([TemplateBase]))"
        oConn.ExecuteNonQuery(sSQL)

        Return True
    End Function

    ''' <summary>
    ''' The table is emptied first, so it ends with at most one row. It stays empty when the
    ''' template is Nothing or has no name.
    ''' </summary>
    Friend Sub SaveTemplateData(ByVal oConn As CADOConnection, ByVal oTemplate As ITradePlanTemplate, ByVal sUniqueID As String)
        Dim sSQL As String
        Dim anTradePlanData() As Byte

        ' Delete all previous analysis rows.
        ClearPlans(oConn, sUniqueID)

        ' A Nothing template gives Nothing data, which ends the save after the clear.
        TemplateToBinary(oTemplate, anTradePlanData)

        ' Insert specified analysis data
        If anTradePlanData Is Nothing OrElse String.IsNullOrEmpty(oTemplate.TemplateName) Then Exit Sub

        ' OLE DB can't be had here: the row goes in through the connection's recordset, the
        ' template name and the binary data as the row's values.
        Dim dtPlan As New DataTable
        dtPlan.Columns.Add("TemplateBase", GetType(String))
        dtPlan.Columns.Add("TradePlanData", GetType(Byte()))
        dtPlan.Rows.Add(oTemplate.TemplateName, anTradePlanData)
        oConn.Update(dtPlan, "Select [TemplateBase], [TradePlanData] From " & TradePlanTableName(sUniqueID))

    End Sub

    ''' <summary>
    ''' The template is cloned into moTemplate whether or not it validates. mbTemplateValid is False
    ''' for a Nothing template.
    ''' </summary>
    Friend Sub TemplateValid(ByVal oBaseTemplate As ITradePlanTemplate)
        Dim nValidationError As ITradePlan.enuValidationError
        Dim sValidationError As String

        moTemplate = moTradePlanMgr.CloneTemplate(oBaseTemplate)
        mbTemplateValid = (oBaseTemplate IsNot Nothing) AndAlso oBaseTemplate.ValidateForStrategies(nValidationError, sValidationError)
    End Sub

    Friend Function LoadTemplateData(ByVal oTradePlanMgr As ITradePlanManager, ByVal sStrategyDisplayName As String, ByVal sUniqueID As String, ByVal oConn As CADOConnection) As ITradePlanTemplate
        Dim sTemplateBase As String = Nothing
        Dim anTradePlanData As Byte()
        Dim bHasOldData As Boolean
        Dim oTemplate As ITradePlanTemplate
        Dim sErrorVBA As String

        ' The table must exist before the schema check, which raises an error on a mismatch and
        ' stops the load.
        bHasOldData = CreateTradePlanTable(sUniqueID, oConn)
        ValidateTradePlanTables(sUniqueID, oConn)

        LoadTradePlanData(sUniqueID, oConn, sTemplateBase, anTradePlanData)
        oTemplate = TemplateFromBinary(sUniqueID, oTradePlanMgr, sStrategyDisplayName, anTradePlanData)
        ' Missing data, empty data, or data that does not give a template all fall back to the
        ' manager's default template (its empty one when it keeps none), which is compiled here.
        If oTemplate Is Nothing Then
            oTemplate = oTradePlanMgr.TradePlanTemplate(oTradePlanMgr.DefaultTemplate)
            If oTemplate Is Nothing Then oTemplate = oTradePlanMgr.EmptyTemplate
            If Not CompileTemplate(sStrategyDisplayName, sUniqueID, oTemplate, sErrorVBA) Then
                MsgBox(TL("A compiler error was encountered with your VBA Script: '%1'", sErrorVBA), MsgBoxStyle.Information, TL("VBA Compiler Error"))
            End If
        End If

        Return oTemplate            'May be nothing if no plans.

    End Function

    ''' <summary>
    ''' Null or empty data gives Nothing without compiling. A compile failure is shown to the user,
    ''' but the deserialized template is still returned.
    ''' </summary>
    Friend Function TemplateFromBinary(ByVal sUniqueID As String, ByVal oTradePlanMgr As ITradePlanManager, _
                                       ByVal sStrategyDisplayName As String, ByVal anTradePlanData() As Byte) As ITradePlanTemplate
        Dim oStream As System.IO.MemoryStream
        Dim oReader As System.IO.BinaryReader
        Dim oTemplate As ITradePlanTemplate = Nothing
        Dim sErrorVBA As String

        If anTradePlanData IsNot Nothing AndAlso anTradePlanData.Length > 0 Then
            oStream = New System.IO.MemoryStream(anTradePlanData)
            oReader = New System.IO.BinaryReader(oStream)
            oTemplate = oTradePlanMgr.TemplateFromBinary(oReader)
            ' Closing the reader also closes the memory stream it wraps.
            oReader.Close()
            If Not CompileTemplate(sStrategyDisplayName, sUniqueID, oTemplate, sErrorVBA) Then
                MsgBox(TL("A compiler error was encountered with your VBA Script: '%1'", sErrorVBA), MsgBoxStyle.Information, TL("VBA Compiler Error"))
            End If
        End If
        Return oTemplate
    End Function

    Friend Sub TemplateToBinary(ByVal oTemplate As ITradePlanTemplate, ByRef anTradePlanData() As Byte)
        Dim oStream As System.IO.MemoryStream
        Dim oWriter As System.IO.BinaryWriter

        If oTemplate Is Nothing Then
            anTradePlanData = Nothing
            Exit Sub
        End If

        oStream = New System.IO.MemoryStream
        oWriter = New System.IO.BinaryWriter(oStream)
        oTemplate.ToBinary(oWriter)
        ' GetBuffer returns the stream's whole internal buffer, which can be longer than the data
        ' written, so only oStream.Length bytes are copied.
        ReDim anTradePlanData(CInt(oStream.Length))
        Array.Copy(oStream.GetBuffer(), anTradePlanData, oStream.Length)
        oWriter.Close()
    End Sub

    ''' <summary>
    ''' Reads the blob from the first row only, in 1024-byte chunks. Data stays Nothing for an empty
    ''' table or a null blob, and sTemplateBase is set only when the blob is present.
    ''' </summary>
    Private Sub LoadTradePlanData(ByVal sUniqueID As String, ByVal oConn As CADOConnection, ByRef sTemplateBase As String, ByRef anTradePlanData() As Byte)
        Dim oRS As System.Data.Common.DbDataReader
        Dim anBytes() As Byte
        Dim dwBufferIndex As Integer
        Dim dwDataIndex As Integer
        Dim nReadSize As Integer
        Dim sSQL As String

        anTradePlanData = Nothing

        sSQL = "Select [TradePlanData], [TemplateBase] From " & TradePlanTableName(sUniqueID)
        oRS = oConn.GetDataReaderEx(sSQL)
        If oRS.HasRows Then
            oRS.Read()
            If Not Convert.IsDBNull(oRS("TradePlanData")) Then
                anBytes = New Byte(1024) {}
                nReadSize = CInt(oRS.GetBytes(0, dwDataIndex, anBytes, dwBufferIndex, 1024))
                dwDataIndex += nReadSize
                ' Each pass grows the array to the bytes read so far and copies the chunk to the
                ' end. Example: a 1500-byte blob reads 1024 at offset 0, then 476 at offset 1024,
                ' then 0, which ends the loop.
                While (nReadSize > 0)
                    ReDim Preserve anTradePlanData(dwDataIndex)
                    Array.Copy(anBytes, 0, anTradePlanData, dwDataIndex - nReadSize, nReadSize)
                    anBytes = New Byte(1024) {}
                    nReadSize = CInt(oRS.GetBytes(0, dwDataIndex, anBytes, 0, 1024))
                    dwDataIndex += nReadSize
                End While
                sTemplateBase = CType(oRS("TemplateBase"), String)
            End If
        End If
        oRS.Close()
    End Sub

    Private Sub ValidateTradePlanTables(ByVal sUniqueID As String, ByVal oConn As CADOConnection)
        Dim bValid As Boolean

        ' And rather than AndAlso runs every check. Both column types, the TemplateBase primary
        ' key and a field count of 2 must all pass.
        bValid = oConn.FieldTypeCheck(sUniqueID & "_Data", "TemplateBase", OleDbType.WChar, 255, True, False, Nothing) And _
                 oConn.FieldTypeCheck(sUniqueID & "_Data", "TradePlanData", OleDbType.Binary, 0, False, False, Nothing)

        bValid = bValid And oConn.PrimaryKeyCheck(sUniqueID & "_Data", "TemplateBase")
        bValid = bValid And oConn.NumFieldCheck(sUniqueID & "_Data", 2)

        If Not bValid Then Err.Raise(-1, "CBlockTradePlans.ValidateTables", "The strategy database has an incorrect schema, and cannot be loaded!")

    End Sub

    ''' <summary>
    ''' Removes every row, so the next save writes the single template row into an empty table.
    ''' </summary>
    Private Sub ClearPlans(ByVal oConn As CADOConnection, ByVal sUniqueID As String)
        Dim sSQL As String

        sSQL = "Delete FROM " & TradePlanTableName(sUniqueID)
        oConn.ExecuteNonQuery(sSQL)
    End Sub

#End Region


End Class
