' Builds the voting advisor report for a single bar and manages the strategy manager's set of
' enabled timeframes. DoAdvisor scans the voted orders for the requested periodicity and
' compression. It picks the order that enters at the bar and the order that exits there, and
' builds two parallel text columns: one of labels and one of values. It can show these in a modal
' advisor form, and it returns the vote value active at that bar. PlotOrders, GetActiveStops and
' StrategyTemplate use each order's source id to find the child strategy that produced it. The
' period members read and change the shared mcolPeriods collection, which is keyed by CPeriod
' objects.
Imports System.Collections.Generic
Imports VTBase80
Imports VTUtility80
Imports VTBase80.modUtility
Imports System.Runtime.InteropServices
Imports System.Runtime.CompilerServices
Imports VTBase80.modConst
Imports VTBase80.IGlobalEvents
Imports VTBase80.IStrategyManager
Imports VTBase80.IStrategyBlock
Imports VTBase80.IOrderTradePlan
Imports VTBase80.CGlobals
Imports VTUtility80.modSignals
Imports VTUtility80.modConst
Imports VTBase80.modOTError

Partial Public Class CStrategyManager
    Inherits CStrategyBlockBase
    Implements VTUtility80.IStrategyManager

#Region "  Class Variables  "

#End Region

#Region "  Class Methods  "

#Region "    New Class Methods  "

    ''' <summary>
    ''' Returns the nADV of the last order whose span, from signal entry to exit (an exit of 0
    ''' counts as open), contains lRec, or 0 when none does. The message columns are built in pairs:
    ''' every label appended to sLongMsg or sExitMsg gets one value line appended to sLongSigSymbol
    ''' or sExitSigSymbol, so the form can show them side by side.
    ''' </summary>
    Public Shared Function DoAdvisor(ByVal oDP As CNSDPBase, ByVal oSignals As INSVotingSignals, ByVal oSymbol As INSSymbol, _
                                     ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal lRec As Integer, _
                                     ByVal bShowForm As Boolean) As Integer

        Dim sMsg As String = String.Empty
        Try

            Dim nADV As Short
            Dim oOrder As COrderStrategy = Nothing
            Dim oOrders() As COrderStrategy
            Dim oExOrders() As COrderStrategy
            Dim oExOrder As COrderStrategy = Nothing
            Dim alSigs() As Integer
            Dim alRecs() As Integer
            Dim anChildADVs() As Short
            Dim asSource() As String
            Dim nSigSign As enuSigSign
            Dim nBarCount As Integer
            Dim nIndex As Integer
            Dim nStopIndex As Integer
            Dim lStops As Long
            Dim sSymbolCurrency As String
            Dim sLongMsg As String = Nothing
            Dim sExitMsg As String = Nothing
            Dim nVotedSignalsSource As Integer
            Dim nNumRecs As Integer

            Dim bIsTradePlan As Boolean
            Dim bIsWhenCondition As Boolean

            Dim bIntradayPeriod As Boolean
            Dim fProfit As Single

            Dim oExSig As COrderStrategy
            Dim nCount As Integer

            Dim sDateFormat As String = "ddd MMM d, yyyy"
            Dim sLongSource As String = String.Empty
            Dim sExitSource As String = String.Empty
            Dim sLongSigSymbol As String = Nothing
            Dim sExitSigSymbol As String = Nothing
            Dim sTotalLongTitle As String = Nothing
            Dim sTotalExitTitle As String = Nothing

            ' asSource is filled here and read below only when the voted source is not 0, which
            ' stands for all children.
            nVotedSignalsSource = oSignals.VotedSignalsSource(nPeriodicity, nCompression, asSource)
            nADV = 0
            ' nBarCount is the number of orders returned and is the bound for the order loop
            ' below.
            nBarCount = oSignals.GetOrders(nPeriodicity, nCompression, oOrders)

            ' Without orders there is nothing to report and no form is shown.
            If nBarCount <= 0 Then
                Return 0
            Else
                ' alSigs and alRecs are read as parallel arrays, where alRecs(i) is the bar record
                ' of signal alSigs(i); the first nNumRecs entries are searched below.
                nNumRecs = oSignals.VotedSignals(nPeriodicity, nCompression, alSigs, alRecs, anChildADVs, anChildADVs)
                ' The loop below reads from this copy of the orders array, sized to the same
                ' length.
                ReDim oExOrders(oOrders.GetLength(0) - 1)
                oOrders.CopyTo(oExOrders, 0)
                ' Only currency symbols get the culture's currency sign in front of prices and
                ' values; all other symbols get an empty prefix.
                If oSignals.SymbolType = enuSymbolType.CURRENCY Or oSignals.SymbolType = enuSymbolType.CURRENCY_SPOT Then
                    sSymbolCurrency = System.Globalization.CultureInfo.CurrentCulture.NumberFormat.CurrencySymbol
                Else
                    sSymbolCurrency = ""
                End If

                ' One pass over all orders does three things: it finds the vote value active at
                ' lRec, the order entering at lRec and the order exiting at lRec. A later match
                ' overwrites an earlier one.
                For nIndex = 0 To nBarCount - 1
                    oOrder = oExOrders(nIndex)
                    ' Example: for orders spanning 10–20 and 25–open (nExitRec 0), lRec 30 takes
                    ' the nADV of the second order. lRec 22 matches neither, so nADV stays 0.
                    If oOrder.nSigEntryRec <= lRec And (lRec <= oOrder.nExitRec Or oOrder.nExitRec = 0) Then
                        nADV = oOrder.nADV
                    End If
                    ' Either the signalled entry bar or the actual entry bar can match, so an
                    ' order whose fill lags its signal is found on both bars.
                    If oOrder.nSigEntryRec = lRec Or oOrder.nEntryRec = lRec Then
                        oExOrder = oOrder
                        'Get the source name
                        If nVotedSignalsSource = 0 Then 'ALL CHILDREN
                            sLongSource = oSignals.UniqueId
                        Else
                            ' The source name is the one stored for the first voted record at
                            ' lRec; if no record matches, sLongSource stays empty and no entry
                            ' section is built.
                            For nCount = 0 To nNumRecs - 1
                                If CInt(alRecs.GetValue(nCount)) = lRec Then
                                    sLongSource = CStr(asSource.GetValue(nCount))
                                    Exit For
                                End If
                            Next
                        End If
                    End If
                    ' Exit reporting needs a non-empty trade plan, because exit prices and profit
                    ' are read from it later.
                    If (oOrder.nSigExitRec = lRec Or oOrder.nExitRec = lRec) AndAlso _
                      Not oOrder.aoOrderTradePlan Is Nothing AndAlso oOrder.aoOrderTradePlan.Length > 0 Then
                        'Get the exit parameters...
                        For nCount = 0 To nNumRecs - 1
                            ' Only the first voted record at lRec is used; it sets the exit
                            ' source, the exit order and the start index for the stop search.
                            If CInt(alRecs.GetValue(nCount)) = lRec Then
                                If nVotedSignalsSource = 0 Then 'ALL CHILDREN
                                    sExitSource = oSignals.UniqueId
                                Else
                                    sExitSource = CStr(asSource.GetValue(nCount))
                                End If
                                oExSig = oOrder
                                lStops = 0
                                nStopIndex = nCount
                                ' Walk back from the matching record to the nearest signal with
                                ' any bit of mask 496 set, and keep that signal as the stop word.
                                ' lStops stays 0 if none is found. The walk continues down to
                                ' and including index 0.
                                Do
                                    If (CLng(alSigs.GetValue(nStopIndex)) And 496L) <> 0 Then
                                        lStops = CLng(alSigs.GetValue(nStopIndex))
                                    End If
                                    nStopIndex = nStopIndex - 1
                                Loop While nStopIndex >= 0 And lStops = 0
                                Exit For
                            End If
                        Next
                    End If
                Next

                'Get the Long and Exit Messages
                bIntradayPeriod = CPeriod.IsIntradayPeriodicity(oDP.Period.BasePeriodicity)

                ' Intraday data adds the time of day to every date shown, for example "Mon Mar 4,
                ' 2024 9:30 AM" against "Mon Mar 4, 2024".
                If bIntradayPeriod = True Then
                    sDateFormat = sDateFormat & " h:mm tt"
                End If

                ' An empty long source means no order entered at lRec, so the entry section is
                ' left out and only an exit section, if any, is shown.
                If sLongSource <> "" Then 'Put this in to be sure we're blocking out not talking about adv and showing an exit only.
                    bIsTradePlan = False
                    bIsWhenCondition = False
                    Dim bDoOrders As Boolean
                    ' Orders without a trade plan show only a signal date, with no price or value
                    ' line.
                    If Not oExOrder.aoOrderTradePlan Is Nothing AndAlso oExOrder.aoOrderTradePlan.Length > 0 Then
                        bDoOrders = True
                    Else
                        bDoOrders = False
                    End If

                    If bDoOrders = True Then
                        ' A trade plan counts as an indicator plan when any of its entries trades
                        ' on an INDICATOR symbol; that case reports values instead of prices.
                        For nIndex = 0 To oExOrder.aoOrderTradePlan.Length - 1
                            If Not (oExOrder.aoOrderTradePlan(nIndex).oTradeOnSymbolX Is Nothing) AndAlso _
                              oExOrder.aoOrderTradePlan(nIndex).oTradeOnSymbolX.nSymbolType = enuSymbolType.INDICATOR Then
                                bIsTradePlan = True
                                Exit For
                            End If
                        Next
                        ' The WHEN test is a case-insensitive text search of the first plan
                        ' entry's condition for the WHEN order-type name; when it matches, the
                        ' signal bar's date is shown as the entry date.
                        bIsWhenCondition = InStr(oExOrder.aoOrderTradePlan(0).sCondition, COrderUtils.OrderTypeToString(IOrder.enuOrderType.WHEN), CompareMethod.Text) > 0
                    End If

                    ' The sign sent to the form is chosen here: BuyBell for long orders and DnBell
                    ' for short orders.
                    If oExOrder.bLong = True Then
                        nSigSign = enuSigSign.BuyBell
                        sLongMsg = "LONG SIGNAL: " & vbCrLf
                        sLongSigSymbol = oDP.Symbol & vbCrLf
                    Else
                        nSigSign = enuSigSign.DnBell
                        sLongMsg = "SHORT SIGNAL: " & vbCrLf
                        sLongSigSymbol = oDP.Symbol & vbCrLf
                    End If
                    sLongMsg = sLongMsg & "Strategy:" & vbCrLf
                    sLongSigSymbol = sLongSigSymbol & sLongSource & vbCrLf
                    ' The signalled date is listed only when the signal bar and the fill bar
                    ' differ.
                    If oExOrder.nSigEntryRec <> oExOrder.nEntryRec Then
                        sLongMsg = sLongMsg & "Signaled Entry Date:" & vbCrLf
                        sLongSigSymbol = sLongSigSymbol & Format(oDP.Date(oExOrder.nSigEntryRec), sDateFormat) & vbCrLf
                    End If

                    ' The date and price lines are added only when nExitRec is not before
                    ' nEntryRec.
                    If oExOrder.nExitRec >= oExOrder.nEntryRec Then
                        If bDoOrders = True Then
                            sLongMsg = sLongMsg & "Entry Date:" & vbCrLf
                        Else
                            sLongMsg = sLongMsg & "Signal Date:" & vbCrLf
                        End If
                        If bIsWhenCondition = True Then
                            sLongSigSymbol = sLongSigSymbol & Format(oDP.Date(oExOrder.nSigEntryRec), sDateFormat) & vbCrLf
                        Else
                            sLongSigSymbol = sLongSigSymbol & Format(oDP.Date(oExOrder.nEntryRec), sDateFormat) & vbCrLf
                        End If

                        ' Indicator plans show the order's stored entry value; other plans show
                        ' the price of the first plan entry.
                        If bDoOrders = True AndAlso bIsTradePlan = True Then
                            sLongMsg = sLongMsg & "Entry Value:" & vbCrLf
                            sLongSigSymbol = sLongSigSymbol & sSymbolCurrency & CStr(oExOrder.fEntryValue) & vbCrLf
                        ElseIf bDoOrders = True Then 'Else we have a simple strategy possibly with an order statement
                            sLongMsg = sLongMsg & "Entry Price:" & vbCrLf
                            sLongSigSymbol = sLongSigSymbol & sSymbolCurrency
                            If (Not oExOrder.aoOrderTradePlan Is Nothing) AndAlso (oExOrder.aoOrderTradePlan.Length > 0) Then
                                If oDP.IsPairTrader = True Then
                                    ' Pair trading shows the spread of the first two plan prices,
                                    ' weighted by the pair weights at the signal entry bar; this
                                    ' needs at least two plan entries.
                                    sLongSigSymbol = sLongSigSymbol & CUtility.CalculateSpreadValue(oExOrder.aoOrderTradePlan(0).fPrice, oExOrder.aoOrderTradePlan(1).fPrice, oDP.PairWeight1(oExOrder.nSigEntryRec), oDP.PairWeight2(oExOrder.nSigEntryRec), oDP.SpreadOperation, CSng(oExOrder.aoOrderTradePlan(0).dPriceFactor), CSng(oExOrder.aoOrderTradePlan(1).dPriceFactor), oDP.IsPairTrader).ToString
                                Else
                                    sLongSigSymbol = sLongSigSymbol & oExOrder.aoOrderTradePlan(0).fPrice.ToString
                                End If
                            Else
                                sLongSigSymbol = sLongSigSymbol & "0"
                            End If
                            sLongSigSymbol = sLongSigSymbol & vbCrLf
                        End If

                    End If
                End If

                ' The exit section depends on oExSig, which is set in the order loop whenever
                ' sExitSource is set.
                If sExitSource <> "" Then 'Put this in to be sure we're blocking out not talking about adv and showing an exit only.
                    If Not oExSig.aoOrderTradePlan Is Nothing AndAlso oExSig.aoOrderTradePlan.Length > 0 Then
                        bIsTradePlan = False
                        bIsWhenCondition = False
                        ' The flags are computed again for the exit order because it can be a
                        ' different order from the entry order.
                        For nIndex = 0 To oExSig.aoOrderTradePlan.Length - 1
                            If Not (oExSig.aoOrderTradePlan(nIndex).oTradeOnSymbolX Is Nothing) AndAlso _
                              oExSig.aoOrderTradePlan(nIndex).oTradeOnSymbolX.nSymbolType = enuSymbolType.INDICATOR Then
                                bIsTradePlan = True
                                Exit For
                            End If
                        Next
                        bIsWhenCondition = InStr(oExSig.aoOrderTradePlan(0).sCondition, COrderUtils.OrderTypeToString(IOrder.enuOrderType.WHEN), CompareMethod.Text) > 0
                        If oExSig.bLong = True Then
                            sExitMsg = "LONG SIGNAL: " & vbCrLf
                            sExitSigSymbol = oDP.Symbol & vbCrLf
                        Else
                            sExitMsg = "SHORT SIGNAL: " & vbCrLf
                            sExitSigSymbol = oDP.Symbol & vbCrLf
                        End If
                        sExitMsg = sExitMsg & "Strategy:" & vbCrLf
                        sExitSigSymbol = sExitSigSymbol & sExitSource & vbCrLf
                        ' This label says "Signal Date", while the entry section uses "Signaled
                        ' Entry Date" for the same bar.
                        If oExSig.nSigEntryRec <> oExSig.nEntryRec Then
                            sExitMsg = sExitMsg & "Signal Date:" & vbCrLf
                            sExitSigSymbol = sExitSigSymbol & Format(oDP.Date(oExSig.nSigEntryRec), sDateFormat) & vbCrLf
                        End If
                        sExitMsg = sExitMsg & "Entry Date:" & vbCrLf
                        If bIsWhenCondition = True Then
                            sExitSigSymbol = sExitSigSymbol & Format(oDP.Date(oExSig.nSigEntryRec), sDateFormat) & vbCrLf
                        Else
                            sExitSigSymbol = sExitSigSymbol & Format(oDP.Date(oExSig.nEntryRec), sDateFormat) & vbCrLf
                        End If

                        ' As in the entry section, indicator plans report stored values, and other
                        ' plans report plan prices, spreads or "0".
                        If bIsTradePlan = True Then
                            sExitMsg = sExitMsg & "Entry Value:" & vbCrLf
                            sExitSigSymbol = sExitSigSymbol & sSymbolCurrency & CStr(oExSig.fEntryValue) & vbCrLf
                        Else
                            sExitMsg = sExitMsg & "Entry Price:" & vbCrLf
                            sExitSigSymbol = sExitSigSymbol & sSymbolCurrency
                            If (Not oExSig.aoOrderTradePlan Is Nothing) AndAlso (oExSig.aoOrderTradePlan.Length > 0) Then
                                If oDP.IsPairTrader = True Then
                                    sExitSigSymbol = sExitSigSymbol & CUtility.CalculateSpreadValue(oExSig.aoOrderTradePlan(0).fPrice, oExSig.aoOrderTradePlan(1).fPrice, _
                                      oDP.PairWeight1(oExSig.nSigEntryRec), _
                                      oDP.PairWeight2(oExSig.nSigEntryRec), oDP.SpreadOperation, _
                                      CSng(oExSig.aoOrderTradePlan(0).dPriceFactor), CSng(oExSig.aoOrderTradePlan(1).dPriceFactor), oDP.IsPairTrader).ToString
                                Else
                                    sExitSigSymbol = sExitSigSymbol & oExSig.aoOrderTradePlan(0).fPrice.ToString
                                End If

                            Else
                                sExitSigSymbol = sExitSigSymbol & "0"
                            End If
                            sExitSigSymbol = sExitSigSymbol & vbCrLf
                        End If

                        ' Only a stop word with every bit of mask 496 set is reported as an open
                        ' trade. A word with only some of those bits set, or the 0 left when the
                        ' search found nothing, leads to the exit date, exit price and stop name.
                        If (lStops And 496L) = 496L Then

                            sExitMsg = sExitMsg & "Status:" & vbCrLf
                            sExitSigSymbol = sExitSigSymbol & "Currently trading." & vbCrLf

                        Else
                            sExitMsg = sExitMsg & "Exit Date:" & vbCrLf
                            sExitSigSymbol = sExitSigSymbol & Format(oDP.Date(oExSig.nExitRec), sDateFormat) & vbCrLf

                            If bIsTradePlan = True Then
                                sExitMsg = sExitMsg & "Exit Value:" & vbCrLf
                                sExitSigSymbol = sExitSigSymbol & sSymbolCurrency & CStr(oExSig.fExitValue) & vbCrLf
                            Else
                                sExitMsg = sExitMsg & "Exit Price:" & vbCrLf
                                sExitSigSymbol = sExitSigSymbol & sSymbolCurrency
                                If (Not oExSig.aoOrderTradePlan Is Nothing) AndAlso (oExSig.aoOrderTradePlan.Length > 0) Then
                                    If oDP.IsPairTrader = True Then
                                        ' Exit prices come from the last two plan entries for a
                                        ' pair trade, and from the last entry otherwise. The pair
                                        ' weights are still taken at the signal entry bar.
                                        sExitSigSymbol = sExitSigSymbol & CUtility.CalculateSpreadValue(oExSig.aoOrderTradePlan(oExSig.aoOrderTradePlan.Length - 2).fPrice, _
                                          oExSig.aoOrderTradePlan(oExSig.aoOrderTradePlan.Length - 1).fPrice, _
                                          oDP.PairWeight1(oExSig.nSigEntryRec), oDP.PairWeight2(oExSig.nSigEntryRec), _
                                          oDP.SpreadOperation, CSng(oExSig.aoOrderTradePlan(oExSig.aoOrderTradePlan.Length - 2).dPriceFactor), CSng(oExSig.aoOrderTradePlan(oExSig.aoOrderTradePlan.Length - 1).dPriceFactor), oDP.IsPairTrader).ToString
                                    Else
                                        sExitSigSymbol = sExitSigSymbol & oExSig.aoOrderTradePlan(oExSig.aoOrderTradePlan.Length - 1).fPrice.ToString
                                    End If
                                Else
                                    sExitSigSymbol = sExitSigSymbol & "0"
                                End If
                                sExitSigSymbol = sExitSigSymbol & vbCrLf
                            End If

                            sExitMsg = sExitMsg & "Stop Name:" & vbCrLf
                            ' The stop name is derived from the whole stop word found by the
                            ' backward search.
                            sExitSigSymbol = sExitSigSymbol & Trim(SigExitName(lStops)) & " Stop" & vbCrLf
                        End If
                        ' In the open-trade case, the word "Current " goes before the next label,
                        ' which is either Margin or Gain/Loss.
                        If (lStops And 496L) = 496L Then
                            sExitMsg = sExitMsg & "Current "
                        End If
                        ' Margin is reported only for indicator plans and is computed from the
                        ' whole trade plan for the symbol, country and exchange.
                        If bIsTradePlan = True Then
                            sExitMsg = sExitMsg & "Margin:" & vbCrLf
                            sExitSigSymbol = sExitSigSymbol & sSymbolCurrency & CStr(CSng(VTUtility80.CTradeStats.Margin(oExSig.aoOrderTradePlan, 1, oDP.Symbol, oDP.Country, oDP.Exchange))) & vbCrLf
                        End If
                        ' The Gain or Loss label follows the sign of the result without costs,
                        ' while that figure is printed as an absolute value. The figure with
                        ' commission and slippage that follows keeps its sign.
                        fProfit = VTReportingEngine80.COrders.CalculateProfitPercentUnWeighted(oExSig, oDP.Symbol, oDP.Country, oDP.Exchange, oDP.SymbolType, oDP.ProfitData.PriceFactor, oExSig.fMargin, False)
                        sExitMsg = sExitMsg & CStr(IIf(fProfit >= 0.0!, "Gain:", "Loss:")) & vbCrLf
                        sExitSigSymbol = sExitSigSymbol & Format(Math.Abs(fProfit), "0.00%") & " ("

                        ' The final True argument includes commission and slippage; the call is
                        ' otherwise the same as the one above.
                        fProfit = VTReportingEngine80.COrders.CalculateProfitPercentUnWeighted(oExSig, oDP.Symbol, oDP.Country, oDP.Exchange, oDP.SymbolType, oDP.ProfitData.PriceFactor, oExSig.fMargin, True)
                        sExitSigSymbol = sExitSigSymbol & Format(fProfit, "0.00%") & " with commission and slippage)" & vbCrLf

                        ' The weighted figures are added only when the largest investment differs
                        ' between the True and False forms of the plan. When they are equal, the
                        ' weighted result would add nothing.
                        If VTReportingEngine80.COrders.LargestInvestment(oExSig.aoOrderTradePlan, True) <> VTReportingEngine80.COrders.LargestInvestment(oExSig.aoOrderTradePlan, False) Then
                            fProfit = VTReportingEngine80.COrders.CalculateProfitPercent(oExSig, oDP.Symbol, oDP.Country, oDP.Exchange, oDP.SymbolType, oDP.ProfitData.PriceFactor, oExSig.fMargin, False)
                            sExitMsg = sExitMsg & CStr(IIf(fProfit >= 0.0!, "Gain (weighted):", "Loss (weighted):"))
                            sExitSigSymbol = sExitSigSymbol & Format(Math.Abs(fProfit), "0.00%") & " ("

                            fProfit = VTReportingEngine80.COrders.CalculateProfitPercent(oExSig, oDP.Symbol, oDP.Country, oDP.Exchange, oDP.SymbolType, oDP.ProfitData.PriceFactor, oExSig.fMargin, True)
                            sExitSigSymbol = sExitSigSymbol & Format(fProfit, "0.00%") & " with commission and slippage)"
                        End If
                    End If
                End If

                ' The form is shown only when bShowForm is set and an entry or exit section was
                ' built; nADV is returned either way.
                If (sLongSource <> "" Or sExitSource <> "") And bShowForm Then
                    If sLongSource <> "" And sExitSource <> "" Then
                        sTotalLongTitle = sLongMsg & vbCrLf & vbCrLf & vbCrLf & sExitMsg
                        sTotalExitTitle = sLongSigSymbol & vbCrLf & vbCrLf & vbCrLf & sExitSigSymbol
                    ElseIf sLongSource <> "" And sExitSource = "" Then
                        sTotalLongTitle = sLongMsg
                        sTotalExitTitle = sLongSigSymbol
                    ElseIf sLongSource = "" And sExitSource <> "" Then
                        sTotalLongTitle = sExitMsg
                        sTotalExitTitle = sExitSigSymbol
                    End If

                    ' The title uses the date of the requested bar, in the same format as the
                    ' message lines.
                    Dim sTitle As String = "Advisor for " & Format(oDP.Date(lRec), sDateFormat)
                    Dim fAdvisorForm As frmVotingAdvisor
                    fAdvisorForm = New frmVotingAdvisor(sTitle, sTotalLongTitle, sTotalExitTitle, CShort(nSigSign), nADV, oExOrder, oExSig, oDP, sSymbolCurrency)
                    ' ShowDialog blocks until the user closes the form, so the return value is
                    ' delivered only after that.
                    fAdvisorForm.ShowDialog()
                End If

                ' This is the vote value found in the order loop and does not depend on whether
                ' the form was shown.
                Return nADV
            End If

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sMsg)
            ' Exceptions accepted by FilterNativeException are logged, and the function then falls
            ' through to return the default of 0. Exceptions the filter rejects propagate to the
            ' caller.
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sMsg)

        End Try

    End Function 'DoAdvisor

#End Region 'New Class Methods

    ''' <summary>
    ''' Passes each voted order to the strategy that produced it, so that strategy draws only the
    ''' bars of that trade.
    ''' </summary>
    Private Sub PlotOrders(ByVal sUniqueID As String, ByVal sName As String, ByVal oDP As CNSDPBase, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByVal oSymbol As INSSymbol, ByVal oResult As CVotingResultBase, ByVal oSignals As CVotingSignalsBase, ByVal oPlot As CSystemPlotExBase, ByVal oDisplaySettings As INSDisplaySettings, ByRef tSettings As TypeAnalyzeSettings)

        Dim nIndex As Integer
        Dim oStrategy As CStrategyBlockBase
        Dim oOrders() As COrderStrategy
        Dim nCount As Integer

        ' A zero count means there are no orders to draw, so the routine exits before any
        ' indexing.
        nCount = oSignals.GetOrders(nPeriodicity, nCompression, oOrders)
        If nCount = 0 Then Exit Sub

        For nIndex = 0 To nCount - 1
            ' Orders whose source id matches no known strategy are skipped without drawing.
            oStrategy = CType(GetStrategyByUniqueId(oOrders(nIndex).sSource), CStrategyBlockBase)
            If Not oStrategy Is Nothing Then
                ' The record count covers the signal bar through the exit bar inclusive; for
                ' example, signal entry 10 and exit 14 give 5 records.
                oStrategy.Plot(sUniqueID, sName, oDP, nPeriodicity, nCompression, oOrders(nIndex).nSigEntryRec, oOrders(nIndex).nExitRec - oOrders(nIndex).nSigEntryRec + 1, oSymbol, oResult, oSignals, oPlot, oDisplaySettings, tSettings)
            End If
        Next nIndex

    End Sub

    ''' <summary>
    ''' Asks the strategy behind the most recent order to fill oStopInfo with its current stops.
    ''' This happens only while that order is still running at the last bar.
    ''' </summary>
    Private Sub GetActiveStops(ByVal sUniqueID As String, ByVal oDP As CNSDPBase, ByVal oSignals As CVotingSignalsBase, ByVal oResult As CVotingResultBase, ByRef tSettings As TypeAnalyzeSettings, ByVal oStopInfo As CStopInfoBase)

        Dim oOrder As COrderStrategy
        Dim oOrders() As COrderStrategy
        Dim nOrders As Integer
        Dim oStrategy As CStrategyBlockBase
        Dim oStrategySigs As CVotingSignalsBase

        nOrders = oSignals.GetOrders(oDP.Periodicity, oDP.Compression, oOrders)
        If nOrders = 0 Then Exit Sub

        ' Only the final element of the array is checked, on the assumption that it is the most
        ' recent trade.
        oOrder = oOrders(oOrders.Length - 1)

        ' The order must end on the last loaded bar (NumRec − 1); otherwise it closed earlier and
        ' has no active stops.
        If oOrder.nExitRec <> oDP.NumRec - 1 Then Exit Sub

        oStrategy = CType(GetStrategyByUniqueId(oOrder.sSource), CStrategyBlockBase)
        If oStrategy Is Nothing Then Exit Sub

        ' The strategy gets its own signals taken from the voted set, not the combined voted
        ' signals.
        oStrategySigs = oSignals.GetSignals(oStrategy.UniqueID)
        oStrategy.GetCurrentStops(sUniqueID, oDP, oStrategySigs, oResult, tSettings, oStopInfo)

    End Sub

    ''' <summary>
    ''' Chooses a chart template: that of the order's source strategy when child signals exist and
    ''' that strategy is loaded, otherwise that of the voting block itself, or an empty string when
    ''' the block has no id.
    ''' </summary>
    Private Function StrategyTemplate(ByVal oSignals As CVotingSignalsBase, ByVal oOrder As COrderStrategy) As String
        ' With And, StrategyLoaded is evaluated even when NumChildSignals is 0, because both
        ' operands are always evaluated.
        If oSignals.NumChildSignals > 0 And StrategyLoaded(oOrder.sSource) = True Then
            Return Strategy(oOrder.sSource).ChartTemplate
        ElseIf oSignals.UniqueID.Length > 0 Then
            Return Strategy(oSignals.UniqueID).ChartTemplate
        Else
            Return ""
        End If
    End Function

#Region "    Interface Property Get Methods "

    ''' <summary>
    ''' Looks up a period by its position in mcolPeriods. If the filter accepts an exception, for
    ''' example from an index out of range, the error is logged and Nothing is returned.
    ''' </summary>
    Public ReadOnly Property Period(ByVal nIndex As Integer) As CPeriod Implements VTUtility80.IStrategyManager.Period
        Get
            Dim sMsg As String = String.Empty
            Try
                Return CType(mcolPeriods.GetByIndex(nIndex), CPeriod)
            Catch ex As Exception When FilterNativeException(IntPtr.Zero, sMsg)
                LogError(ex, _
                    Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sMsg)

            End Try
        End Get

    End Property

    ''' <summary>
    ''' A lookup by value: a new CPeriod is built as the key, so a match depends on how mcolPeriods
    ''' compares CPeriod keys, not on object identity.
    ''' </summary>
    Public ReadOnly Property Period(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As CPeriod Implements VTUtility80.IStrategyManager.Period
        Get
            Dim sMsg As String = String.Empty
            Try
                Dim oPeriod As New CPeriod(nPeriodicity, nCompression)
                If mcolPeriods.ContainsKey(oPeriod) = True Then
                    Return CType(mcolPeriods.Item(oPeriod), CPeriod)
                Else
                    Return Nothing
                End If
            Catch ex As Exception When FilterNativeException(IntPtr.Zero, sMsg)
                LogError(ex, _
                    Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sMsg)

            End Try
        End Get

    End Property
#End Region 'Interface Property Get Methods

#Region "    Interface Method Declarations "

    ''' <summary>
    ''' Uses the same key test as the Period lookup above; when the filter accepts an exception, it
    ''' is logged and the function returns False.
    ''' </summary>
    Public Function IsTimeframeEnabled(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Boolean

        Dim sMsg As String = String.Empty
        Try
            Return mcolPeriods.ContainsKey(New CPeriod(nPeriodicity, nCompression))
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sMsg)
            LogError(ex, _
                Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sMsg)
        End Try

    End Function

    ''' <summary>
    ''' Fills two parallel arrays, with periodicity i matching compression i, in the order the
    ''' collection enumerates its values.
    ''' </summary>
    Public Sub PCArrays(ByRef anPeriods() As enuPeriodicity, ByRef anCompressions() As Short)

        Dim sMsg As String = String.Empty
        Try

            Dim nIndex As Integer
            Dim oPeriod As CPeriod
            ' With an empty collection the loop never runs, and the ByRef arrays are returned as
            ' they came in.
            For Each oPeriod In mcolPeriods.Values
                ' The arrays grow by one element on each pass. For example, three periods give
                ' length 3 after the third pass, with earlier entries kept by Preserve.
                ReDim Preserve anPeriods(nIndex), anCompressions(nIndex)
                anPeriods(nIndex) = oPeriod.Periodicity
                anCompressions(nIndex) = oPeriod.Compression
                nIndex = nIndex + 1
            Next
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sMsg)
            LogError(ex, _
                Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sMsg)
        End Try

    End Sub

    ''' <summary>
    ''' Shadows hides the base class member of the same name, so calls through a base-class
    ''' reference do not reach this method.
    ''' </summary>
    Public Shadows Sub ClearPeriods() Implements VTUtility80.IStrategyManager.ClearPeriods

        Dim sMsg As String = String.Empty
        Try
            mcolPeriods.Clear()
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sMsg)
            LogError(ex, _
                Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sMsg)
        End Try

    End Sub

    ''' <summary>
    ''' Adds the period under itself as the key, which lets the Period and IsTimeframeEnabled
    ''' lookups find it again with an equal CPeriod.
    ''' </summary>
    Public Shadows Sub AddPeriod(ByVal oPeriod As CPeriod) Implements VTUtility80.IStrategyManager.AddPeriod

        Dim sMsg As String = String.Empty
        Try
            mcolPeriods.Add(oPeriod, oPeriod)
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sMsg)
            LogError(ex, _
                Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sMsg)
        End Try

    End Sub

#End Region 'Interface Method Declarations

#Region "    Interface Property Let Methods "

    ''' <summary>
    ''' Gives the number of enabled timeframes, which is also the number of elements PCArrays will
    ''' fill.
    ''' </summary>
    Public ReadOnly Property NumPeriods() As Integer Implements VTUtility80.IStrategyManager.NumPeriods
        Get
            Dim sMsg As String = String.Empty
            Try
                Return mcolPeriods.Count
            Catch ex As Exception When FilterNativeException(IntPtr.Zero, sMsg)
                LogError(ex, _
                    Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sMsg)
            End Try
        End Get
    End Property

#End Region 'Interface Property Let Methods

    ''' <summary>
    ''' Hands out the class's own symbol array without copying it. Because arrays are reference
    ''' types, changes the caller makes to its elements show up in matSymbols. The returned count
    ''' comes from mnNumSymbols, not from the array.
    ''' </summary>
    Public Function GetBlockSymbols(ByRef atSymbols() As tSymbol) As Integer

        Dim sMsg As String = String.Empty
        Try
            atSymbols = matSymbols
            Return mnNumSymbols
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sMsg)
            LogError(ex, _
                Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sMsg)
        End Try

    End Function

    ''' <summary>
    ''' The script notification name is the block's Name; errors accepted by the filter are logged,
    ''' and Nothing is returned.
    ''' </summary>
    Public Overrides ReadOnly Property VBAScriptNotifyName() As String
        Get
            Dim sMsg As String = String.Empty
            Try
                Return Name()
            Catch ex As Exception When FilterNativeException(IntPtr.Zero, sMsg)
                LogError(ex, _
                    Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sMsg)
            End Try
        End Get
    End Property

#End Region 'Class Methods

End Class 'CStrategyManager
