' Turns entry and exit prices into commission costs and percentage returns for single trades, then
' rolls many trades into long, short and overall statistics. Commissions come from a fixed or
' percent-of-price scheme, except for forex, where a spread cost from the profit data is used
' instead. TypeProfit computes one trade's gross and net percent and net APR, reading capital,
' margin and exchange rate from the IProfitData object it is given. TypeProfitStats walks signal
' arrays or order lists, pairs entries with exits, feeds each finished trade into Accumulate, and
' finishes with CalculateDerivedStats. Every public method logs exceptions that
' FilterNativeException accepts, and all others reach the caller.
Option Strict Off
Option Explicit On
Imports VTBase80

''' <summary>
''' Only TypeProfit and TypeProfitStats hold state; the three module functions work purely on their
''' arguments and the profit data.
''' </summary>
Public Module modProfit
    ''' <summary>
    ''' Returns the round-trip cost of one unit, meaning entry plus exit commission plus slippage.
    ''' Forex symbols skip the commission table and use the spread cost. If an exception is caught,
    ''' the function returns its default of 0.
    ''' </summary>
    Public Function CalculateCommissions(ByVal tCommissions As TypeTradeCommissions, ByVal oProfitData As IProfitData, ByVal fEntryValue As Single, ByVal fExitValue As Single) As Double
        'used by TM and trade position, and STA
        Const cMethodName As String = "modProfit.CalculateCommissions"
        Dim nErrNum As Integer
        Dim sErrDesc As String
        Dim sNativeStackTrace As String = String.Empty

        Try
            ' The Forex check comes first, so tCommissions is ignored completely for forex
            ' symbols.
            If oProfitData.SymbolType <> enuSymbolType.Forex Then
                Dim fSpreadSlippageTotal As Double
                Dim fCommissionsTotal As Double
                Dim fCommissionEntry As Single
                Dim fCommissionExit As Single
                Dim fSlippageEntry As Single

                ' A calculation method matching neither case leaves both totals at 0, so the
                ' result is 0.
                Select Case tCommissions.nCalculationMethod
                    Case enuCalculationMethod.enuFixedAmount
                        ' Example: entry 5, exit 5 and slippage 2 give 12 per unit, whatever the
                        ' prices are.
                        fCommissionsTotal = tCommissions.fEntryCommission + tCommissions.fExitCommission
                        fSpreadSlippageTotal = tCommissions.fSlippage

                    ' Rates are percents of price. For example, 0.1% entry on 50 gives 0.05, 0.1%
                    ' exit on 60 gives 0.06, and 0.2% slippage on 50 gives 0.1, for a total of
                    ' 0.21.
                    Case enuCalculationMethod.enuPercentOfPrice
                        fCommissionEntry = tCommissions.fEntryCommission / 100 * fEntryValue
                        fSlippageEntry = tCommissions.fSlippage / 100 * fEntryValue
                        fCommissionExit = tCommissions.fExitCommission / 100 * fExitValue
                        fCommissionsTotal = fCommissionEntry + fCommissionExit
                        ' Slippage is charged only once, on the entry value, in both branches; the
                        ' exit side carries commission only.
                        fSpreadSlippageTotal = fSlippageEntry

                End Select

                ' The sum is in price units per unit of quantity, which matches how
                ' TypeProfit.Calculate subtracts it from a price-difference profit.
                CalculateCommissions = fCommissionsTotal + fSpreadSlippageTotal
            Else
                'special for forex
                CalculateCommissions = CalculateForexCommissions(oProfitData, fEntryValue)
            End If
        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeStackTrace)
            ' The filter clause decides whether the exception is logged here; when it returns
            ' False, the exception keeps propagating to the caller unlogged.
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.CrLf & ControlChars.CrLf & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.CrLf & sNativeStackTrace, False)
        End Try
    End Function

    ''' <summary>
    ''' Returns the cost of one leg, either entry or exit, scaled by the absolute quantity. This
    ''' lets the plan executor charge entry and exit separately instead of as a round trip.
    ''' </summary>
    Public Function CalcTradePlanCommissions(ByVal tCommissions As TypeTradeCommissions, ByVal oProfitData As IProfitData, ByVal fPrice As Single, ByVal fQuantity As Single, ByVal bEntry As Boolean) As Single
        'used specifically by the trade plan executor
        Const cMethodName As String = "modProfit.CalcTradePlanCommissions"
        Dim nErrNum As Integer
        Dim sErrDesc As String
        Dim sNativeStackTrace As String = String.Empty

        Try
            Dim dRawComm As Double
            Dim fComm As Single
            Dim fSlip As Single

            ' Forex legs go to the ElseIf chain. There, only the entry leg is charged the spread,
            ' and the exit leg costs nothing.
            If oProfitData.SymbolType <> enuSymbolType.Forex Then
                Select Case tCommissions.nCalculationMethod
                    Case enuCalculationMethod.enuFixedAmount
                        ' In fixed mode, slippage is added to the entry leg only, the same way
                        ' CalculateCommissions does it. On an exit, fSlip stays 0.
                        If bEntry Then
                            fComm = tCommissions.fEntryCommission
                            fSlip = tCommissions.fSlippage
                        Else
                            fComm = tCommissions.fExitCommission
                        End If
                    Case enuCalculationMethod.enuPercentOfPrice
                        If bEntry Then
                            ' For example, a 0.1% entry rate and a 0.2% slippage rate at a price
                            ' of 50 give 0.05 plus 0.1, or 0.15 per unit.
                            fComm = tCommissions.fEntryCommission / 100 * fPrice
                            fSlip = tCommissions.fSlippage / 100 * fPrice
                        Else
                            fComm = tCommissions.fExitCommission / 100 * fPrice
                        End If
                End Select

                ' An unknown calculation method leaves fComm and fSlip at 0, so the leg is free.
                dRawComm = fComm + fSlip
            ElseIf bEntry Then
                'special for forex
                dRawComm = CalculateForexCommissions(oProfitData, fPrice)
            Else
                ' The forex exit leg costs nothing, because the whole spread was already charged
                ' on entry.
                dRawComm = 0
            End If

            ' The absolute value makes short quantities cost the same as long ones. For example,
            ' fixed entry 5 plus slippage 2 at a quantity of -100 gives 700. The result is
            ' narrowed to Single before the multiplication.
            CalcTradePlanCommissions = CSng(dRawComm) * Math.Abs(fQuantity)
        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeStackTrace)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.CrLf & ControlChars.CrLf & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.CrLf & sNativeStackTrace, False)
        End Try
    End Function

    ''' <summary>
    ''' Computes the forex spread cost per unit from the profit data. The CurrencyIndicator value
    ''' picks the divisor that puts the result in the account's units.
    ''' </summary>
    Public Function CalculateForexCommissions(ByVal oProfitData As IProfitData, ByVal fEntryValue As Single) As Double
        Const cMethodName As String = "modProfit.CalculateForexCommissions"
        Dim nErrNum As Integer
        Dim sErrDesc As String
        Dim sNativeStackTrace As String = String.Empty

        Try
            Dim dSpread As Double

            ' Indicator 2 uses the raw product. For example, spread 2, pip 0.0001 and price factor
            ' 100000 give 20.
            If oProfitData.CurrencyIndicator = 2 Then
                dSpread = oProfitData.Spread * oProfitData.Pip * oProfitData.PriceFactor
            ElseIf oProfitData.CurrencyIndicator = 1 Then
                ' Indicator 1 divides by the entry price. With the numbers above and an entry of
                ' 1.25, the 20 becomes 16. A zero entry value gives a Double division by zero,
                ' which does not throw.
                dSpread = oProfitData.Spread * oProfitData.Pip * oProfitData.PriceFactor / fEntryValue
            Else
                ' Any other indicator divides by the profit data's current ExchangeRate. Callers
                ' therefore load the exchange rate first, for example through SetCalculatedFields
                ' or SetExchangeRate.
                dSpread = oProfitData.Spread * oProfitData.Pip * oProfitData.PriceFactor / oProfitData.ExchangeRate
            End If

            CalculateForexCommissions = dSpread
        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeStackTrace)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.CrLf & ControlChars.CrLf & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.CrLf & sNativeStackTrace, False)
        End Try
    End Function

    ''' <summary>
    ''' The fixed GUID keeps the structure's COM identity stable for code that marshals it.
    ''' </summary>
    <Runtime.InteropServices.Guid("4FBAF294-DCE3-4256-BBC2-1E858BEFF2A4")> _
    Public Structure TypeProfit
        ''' <summary>
        ''' Results of one trade, stored as percents rounded to two decimals by Calculate.
        ''' </summary>
        Dim fPctGross As Single
        Dim fPctNet As Single
        Dim fAPRNet As Single

        ''' <summary>
        ''' Resets all three results to 0, which is the same state Calculate leaves when it cannot
        ''' price a trade.
        ''' </summary>
        Public Sub Clear()
            Const cMethodName As String = "TypeProfit.Clear"
            Dim nErrNum As Integer
            Dim sErrDesc As String
            Dim sNativeStackTrace As String = String.Empty

            Try
                fPctGross = 0
                fPctNet = 0
                fAPRNet = 0
            Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeStackTrace)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.CrLf & ControlChars.CrLf & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.CrLf & sNativeStackTrace, False)
            End Try
        End Sub

        ''' <summary>
        ''' Core single-trade calculation that every other overload ends in. It prepares margin and
        ''' exchange rate on the profit data, picks the capital base, then derives gross percent,
        ''' net percent after commissions, and net APR from the bars held. It writes into this
        ''' instance's fields.
        ''' </summary>
        Public Sub Calculate(ByVal nBarsInTrade As Integer, ByVal nNumBarsPerYear As Integer, ByVal oProfitData As IProfitData, ByVal fCommissions As Double, ByVal nSigSign As enuSigSign, ByVal nBarEntry As Integer, ByVal fPriceEntry As Single, ByVal nBarExit As Integer, ByVal fPriceExit As Single)
            Const cMethodName As String = "profit calculation method"
            Dim nErrNum As Integer
            Dim sErrDesc As String
            Dim sNativeStackTrace As String = String.Empty

            Try
                Dim fCapitalRequired As Double
                Dim fProfit As Double
                Dim fExchangeRate As Double

                ' A negative entry bar skips SetMargin, so the margin already on the profit data
                ' is used. Callers that load it beforehand rely on this.
                If nBarEntry >= 0 Then
                    ' SetMargin must run before the capital choice below, because the
                    ' non-currency, non-unit-factor branch reads oProfitData.Margin.
                    If Not oProfitData.SetMargin(nBarEntry, fPriceEntry) Then
                        fAPRNet = 0
                        fPctGross = 0
                        fPctNet = 0
                        Exit Sub
                    End If
                End If

                If nBarExit >= 0 Then
                    ' A negative exit bar likewise keeps the exchange rate already on the profit
                    ' data. A False result zeroes all outputs, the same as a failed margin lookup.
                    If Not oProfitData.SetExchangeRate(nBarExit, fPriceExit) Then
                        fAPRNet = 0
                        fPctGross = 0
                        fPctNet = 0
                        Exit Sub
                    End If
                End If

                ' Currency symbols tie up the entry price times the price factor. Symbols with a
                ' factor of 1 tie up the entry price itself. All others tie up the margin.
                If oProfitData.SymbolType = enuSymbolType.Currency Then
                    fCapitalRequired = fPriceEntry * oProfitData.PriceFactor
                ElseIf oProfitData.PriceFactor = 1 Then
                    fCapitalRequired = fPriceEntry
                Else
                    fCapitalRequired = oProfitData.Margin
                End If

                ' A zero capital base would divide by zero below, and a signal with no direction
                ' has no profit, so both end with zeroed results. Or evaluates both sides, which
                ' is harmless here.
                If fCapitalRequired = 0 Or nSigSign = enuSigSign.enuNone Then
                    fAPRNet = 0
                    fPctGross = 0
                    fPctNet = 0
                    Exit Sub
                End If

                If oProfitData.SymbolType = enuSymbolType.Forex Then
                    fExchangeRate = oProfitData.ExchangeRate
                    ' Forex profit is converted by dividing by the exchange rate loaded for the
                    ' exit bar. The sign's value multiplies the price move, so shorts gain when
                    ' the price falls.
                    fProfit = (fPriceExit - fPriceEntry) / fExchangeRate * nSigSign * oProfitData.PriceFactor
                Else
                    fProfit = (fPriceExit - fPriceEntry) * nSigSign * oProfitData.PriceFactor
                End If

                ' Example: entry 50, exit 55, factor 1 and a sign of 1 give a profit of 5 on
                ' capital 50, or 10.00% gross.
                fPctGross = Math.Round(fProfit / fCapitalRequired * 100, 2)

                ' fProfit is reused. From here on it is net of commissions, so the gross figure
                ' must be taken before this line.
                fProfit = fProfit - fCommissions
                ' Continuing the example, a commission of 1 leaves 4 on 50, or 8.00% net.
                fPctNet = Math.Round(fProfit / fCapitalRequired * 100, 2)

                If nBarsInTrade > 0 Then
                    ' The net percent is annualised by bars held. For example, 8.00% over 20 bars
                    ' at 252 bars per year gives 100.8.
                    fAPRNet = Math.Round(fPctNet * nNumBarsPerYear / nBarsInTrade, 2)
                Else
                    ' A trade opened and closed within the same bar, or with reversed offsets,
                    ' gets an APR of 0 instead of dividing by zero.
                    fAPRNet = 0
                End If
            Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeStackTrace)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.CrLf & ControlChars.CrLf & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.CrLf & sNativeStackTrace, False)
            End Try
        End Sub

        ''' <summary>
        ''' Converts entry and exit record indexes into a bar count using the alTBO lookup, then
        ''' delegates. Both indexes must be valid positions in alTBO, because a negative index
        ''' throws here before the core overload's negative-bar checks are reached.
        ''' </summary>
        Public Sub Calculate(ByVal alTBO() As Integer, ByVal nNumBarsPerYear As Integer, ByVal oProfitData As IProfitData, ByVal fCommissions As Double, ByVal nSigSign As enuSigSign, ByVal nBarEntry As Integer, ByVal fPriceEntry As Single, ByVal nBarExit As Integer, ByVal fPriceExit As Single)
            Const cMethodName As String = "profit calculation from bar offsets"
            Dim nErrNum As Integer
            Dim sErrDesc As String
            Dim sNativeStackTrace As String = String.Empty

            Try
                ' For example, alTBO(40) = 120 and alTBO(30) = 100 give 20 bars in trade, even
                ' though the records are only 10 apart.
                Dim nNumBarsInTrade As Integer = alTBO(nBarExit) - alTBO(nBarEntry)

                Calculate(nNumBarsInTrade, nNumBarsPerYear, oProfitData, fCommissions, nSigSign, nBarEntry, fPriceEntry, nBarExit, fPriceExit)
            Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeStackTrace)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.CrLf & ControlChars.CrLf & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.CrLf & sNativeStackTrace, False)
            End Try
        End Sub

        ''' <summary>
        ''' Prices a stored order. It skips orders with a missing entry or exit value, loads the
        ''' order's margin and exit exchange rate into the profit data, computes round-trip
        ''' commissions, and writes the results back into the order.
        ''' </summary>
        Public Sub Calculate(ByVal alTBO() As Integer, ByVal nNumBarsPerYear As Integer, ByVal oProfitData As IProfitData, ByVal tCommissions As TypeTradeCommissions, ByRef oOrder As COrderStrategy)
            Const cMethodName As String = "basic profit calculation method (commissions as tradecommissions)"
            Dim nErrNum As Integer
            Dim sErrDesc As String
            Dim sNativeStackTrace As String = String.Empty

            Try
                ' A zero price means the order was never filled on one side. Its results are
                ' zeroed so stale figures don't linger.
                If oOrder.fEntryValue = 0 Or oOrder.fExitValue = 0 Then
                    oOrder.fProfitPctGross = 0
                    oOrder.fProfitPctNet = 0
                    oOrder.fAPR = 0
                    Exit Sub
                End If

                ' This runs before CalculateCommissions, so the forex spread and the later capital
                ' choice use this order's margin and exit exchange rate rather than those of an
                ' earlier trade.
                oProfitData.SetCalculatedFields(oOrder.fMargin, oOrder.fExitExchangeRate)

                Dim dCommissions As Double = CalculateCommissions(tCommissions, oProfitData, oOrder.fEntryValue, oOrder.fExitValue)
                ' The commissions are passed as a Double, which picks the overload below that
                ' fills in the order.
                Calculate(alTBO, nNumBarsPerYear, oProfitData, dCommissions, oOrder)
            Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeStackTrace)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.CrLf & ControlChars.CrLf & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.CrLf & sNativeStackTrace, False)
            End Try
        End Sub

        ''' <summary>
        ''' Takes direction and entry and exit from the order, runs the bar-offset overload, and
        ''' copies this instance's results into the order. Because the order is passed ByRef, the
        ''' copied values reach the caller's variable even when an array element is passed in.
        ''' </summary>
        Public Sub Calculate(ByVal alTBO() As Integer, ByVal nNumBarsPerYear As Integer, ByVal oProfitData As IProfitData, ByVal fCommissions As Double, ByRef oOrder As COrderStrategy)
            Const cMethodName As String = "basic profit calculation method (commissions as double)"
            Dim nErrNum As Integer
            Dim sErrDesc As String
            Dim sNativeStackTrace As String = String.Empty

            Try
                ' Any order that is not long is treated as short, so this path never produces
                ' enuNone.
                Dim nSigSign As enuSigSign = IIf(Not oOrder.bLong, enuSigSign.enuShort, enuSigSign.enuLong)

                Calculate(alTBO, nNumBarsPerYear, oProfitData, fCommissions, nSigSign, oOrder.nEntryRec, oOrder.fEntryValue, oOrder.nExitRec, oOrder.fExitValue)

                ' The results are read from this instance, which the Calculate call just above has
                ' written to.
                oOrder.fProfitPctGross = fPctGross
                oOrder.fProfitPctNet = fPctNet
                oOrder.fAPR = fAPRNet
            Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeStackTrace)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.CrLf & ControlChars.CrLf & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.CrLf & sNativeStackTrace, False)
            End Try
        End Sub
    End Structure

    ''' <summary>
    ''' As with TypeProfit, the GUID fixes the COM identity of the statistics structure.
    ''' </summary>
    <Runtime.InteropServices.Guid("28E6C677-7424-4758-BA1D-8DA921ECA54F")> _
    Public Structure TypeProfitStats
        ''' <summary>
        ''' Counts are Short, so the Accumulate additions throw an overflow beyond 32767 trades or
        ''' held bars.
        ''' </summary>
        Dim nNumLongs As Short
        Dim nNumProfLongs As Short
        Dim fLongAPRNet As Single

        Dim nNumShorts As Short
        Dim nNumProfShorts As Short
        Dim fShortAPRNet As Single

        ''' <summary>
        ''' fTotalAPRNet and fTotalNet are running sums of per-trade APR and net percent. fAPR,
        ''' fAvgPerTrade, fSignificanceRating and nHitRate are derived from them by
        ''' CalculateDerivedStats.
        ''' </summary>
        Dim fTotalAPRNet As Single
        Dim fTotalNet As Single
        Dim nDaysInTrade As Short
        Dim fAPR As Single
        Dim fAvgPerTrade As Single
        Dim fSignificanceRating As Single
        Dim nHitRate As Integer

        ''' <summary>
        ''' Every Calculate overload adds onto the existing totals. Call this first to start a fresh
        ''' set of statistics; the overloads call it themselves only when the record window is
        ''' empty.
        ''' </summary>
        Public Sub Clear()
            Const cMethodName As String = "TypeProfitStats.Clear"
            Dim nErrNum As Integer
            Dim sErrDesc As String
            Dim sNativeStackTrace As String = String.Empty

            Try
                nNumLongs = 0
                nNumProfLongs = 0
                fLongAPRNet = 0

                nNumShorts = 0
                nNumProfShorts = 0
                fShortAPRNet = 0

                fTotalAPRNet = 0
                fTotalNet = 0
                nDaysInTrade = 0
                fAPR = 0
                fAvgPerTrade = 0
                fSignificanceRating = 0
                nHitRate = 0
            Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeStackTrace)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.CrLf & ControlChars.CrLf & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.CrLf & sNativeStackTrace, False)
            End Try
        End Sub

        'layer over exsiting collection of orders
        Public Shared Sub CalculateOrders(ByVal alTBO() As Integer, ByVal nNumBarsPerYear As Integer, ByVal oProfitData As IProfitData, ByVal tCommisions As TypeTradeCommissions, ByVal aoOrders() As COrderStrategy, ByVal nNumOrders As Integer)
            Const cMethodName As String = "TypeProfitStats.CalculateOrders"
            Dim nErrNum As Integer
            Dim sErrDesc As String
            Dim sNativeStackTrace As String = String.Empty

            Try
                Dim lCurIndex As Integer
                Dim tProfit As TypeProfit

                For lCurIndex = 0 To nNumOrders - 1
                    ' An order needs a nonzero exit record, both executions and both prices before
                    ' it is priced. Unfilled orders keep whatever profit fields they already had.
                    If aoOrders(lCurIndex).nExitRec <> 0 AndAlso _
                       aoOrders(lCurIndex).nEntryExecution <> 0 And _
                       aoOrders(lCurIndex).nExitExecution <> 0 And _
                       aoOrders(lCurIndex).fEntryValue <> 0 And aoOrders(lCurIndex).fExitValue <> 0 Then

                        ' One local TypeProfit is reused for every order, because each call
                        ' overwrites all three of its fields.
                        tProfit.Calculate(alTBO, nNumBarsPerYear, oProfitData, tCommisions, aoOrders(lCurIndex))
                    End If
                Next lCurIndex
            Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeStackTrace)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.CrLf & ControlChars.CrLf & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.CrLf & sNativeStackTrace, False)
            End Try
        End Sub

        ''' <summary>
        ''' Collects statistics from a sparse signal list. anSig and anRec are parallel, and anRec
        ''' is expected to be ascending, because the loop stops at the first record past the window.
        ''' Trades run from an opening signal to the next closing signal and are priced at closing
        ''' prices with zero commissions.
        ''' </summary>
        Public Sub Calculate(ByVal anSig() As Integer, ByVal anRec() As Integer, ByVal nNumSignals As Integer, ByVal afClose() As Single, ByVal alTBO() As Integer, ByVal nNumBarsPerYear As Integer, ByVal oProfitData As IProfitData, ByVal nRecStart As Integer, ByVal nNumRec As Integer)
            Const cMethodName As String = "profit calculation for endpoint"
            Dim nErrNum As Integer
            Dim sErrDesc As String
            Dim sNativeStackTrace As String = String.Empty

            Try
                Dim nBarEntry, nBarExit As Integer

                ' An empty window clears the statistics and returns. A non-empty window leaves
                ' existing totals in place and adds to them.
                If nNumRec <= 0 Then
                    Call Clear()
                    Exit Sub
                End If

                ' This variable starts as the default enuSigSign value, used here as meaning no
                ' open position. It holds the direction of the currently open trade.
                Dim SigSignOrder As enuSigSign

                Dim nSigSign As enuSigSign
                Dim tProfit As New TypeProfit

                Dim nCurSig As Integer

                For nCurSig = 0 To nNumSignals - 1
                    ' Signals before nRecStart are skipped, not processed, so a position opened
                    ' before the window is never counted.
                    If anRec(nCurSig) >= nRecStart + nNumRec Then
                        Exit For
                    ElseIf anRec(nCurSig) >= nRecStart Then
                        ' Zero signals, and signals with bit 2097152 set, are ignored for both
                        ' closing and opening.
                        If anSig(nCurSig) <> 0 And (anSig(nCurSig) And 2097152) = 0 Then
                            ' Any of the 786432 bits closes an open position at this record. With
                            ' no open position, the bits have no effect.
                            If (anSig(nCurSig) And 786432) <> 0 And _
                               SigSignOrder <> enuSigSign.enuNone Then
                                nBarExit = anRec(nCurSig)

                                ' Commissions are 0 here, so net and gross percent come out equal.
                                ' Each close bar's price is taken from afClose by record index.
                                tProfit.Calculate(alTBO, nNumBarsPerYear, oProfitData, 0, SigSignOrder, nBarEntry, afClose(nBarEntry), nBarExit, afClose(nBarExit))

                                ' The days passed in are record differences. They can differ from
                                ' the alTBO bar count used for the trade's own APR.
                                Call Accumulate(SigSignOrder, nBarExit - nBarEntry, tProfit)

                                SigSignOrder = enuSigSign.enuNone
                            End If

                            ' When bit 1048576 is clear, the same signal can also open a new
                            ' position. A close and a reversal can therefore share one record.
                            If (anSig(nCurSig) And 1048576) = 0 Then
                                nSigSign = OrderSign(anSig(nCurSig))
                                ' A signal whose OrderSign is enuNone leaves any open position and
                                ' its entry record unchanged.
                                If nSigSign <> enuSigSign.enuNone Then
                                    SigSignOrder = nSigSign
                                    nBarEntry = anRec(nCurSig)
                                End If
                            End If
                        End If
                    End If
                Next nCurSig

                'in case of end of endpoint rec
                If SigSignOrder <> enuSigSign.enuNone Then
                    ' A trade still open at the end is closed on the window's last record, at that
                    ' record's close.
                    nBarExit = nRecStart + nNumRec - 1

                    ' When the entry falls on the last record itself, the trade is dropped instead
                    ' of being priced over zero bars.
                    If nBarExit > nBarEntry Then
                        Call tProfit.Calculate(alTBO, nNumBarsPerYear, oProfitData, 0, SigSignOrder, nBarEntry, afClose(nBarEntry), nBarExit, afClose(nBarExit))
                        Call Accumulate(SigSignOrder, nBarExit - nBarEntry, tProfit)
                    End If
                End If

                ' Derived figures are always recomputed from the totals, including totals carried
                ' in from before this call.
                Call CalculateDerivedStats(nNumBarsPerYear)
            Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeStackTrace)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.CrLf & ControlChars.CrLf & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.CrLf & sNativeStackTrace, False)
            End Try
        End Sub

        ''' <summary>
        ''' Does the same as the endpoint overload, but anSig is dense, with one entry per record.
        ''' The array index is itself the record, and no anRec list is needed.
        ''' </summary>
        Public Sub Calculate(ByVal anSig() As Integer, ByVal afClose() As Single, ByVal alTBO() As Integer, ByVal nNumBarsPerYear As Integer, ByVal oProfitData As IProfitData, ByVal nRecStart As Integer, ByVal nNumRec As Integer)
            Const cMethodName As String = "profit calculation for batch"
            Dim nErrNum As Integer
            Dim sErrDesc As String
            Dim sNativeStackTrace As String = String.Empty

            Try
                Dim nBarEntry, nBarExit As Integer

                If nNumRec <= 0 Then
                    Call Clear()
                    Exit Sub
                End If

                Dim SigSignOrder As enuSigSign

                Dim nSigSign As enuSigSign
                Dim tProfit As New TypeProfit

                Dim nCurSig As Integer

                ' The loop is bounded both by the array length and by the window end. A window
                ' that runs past the array simply stops at the last signal.
                For nCurSig = nRecStart To anSig.Length - 1
                    If nCurSig >= nRecStart + nNumRec Then
                        Exit For
                    Else
                        ' The flag tests and the close-then-open order are the same as in the
                        ' endpoint overload, so one signal can exit a trade and enter the next.
                        If anSig(nCurSig) <> 0 And (anSig(nCurSig) And 2097152) = 0 Then
                            If (anSig(nCurSig) And 786432) <> 0 And _
                               SigSignOrder <> enuSigSign.enuNone Then
                                nBarExit = nCurSig

                                tProfit.Calculate(alTBO, nNumBarsPerYear, oProfitData, 0, SigSignOrder, nBarEntry, afClose(nBarEntry), nBarExit, afClose(nBarExit))

                                Call Accumulate(SigSignOrder, nBarExit - nBarEntry, tProfit)

                                SigSignOrder = enuSigSign.enuNone
                            End If

                            If (anSig(nCurSig) And 1048576) = 0 Then
                                nSigSign = OrderSign(anSig(nCurSig))
                                If nSigSign <> enuSigSign.enuNone Then
                                    SigSignOrder = nSigSign
                                    nBarEntry = nCurSig
                                End If
                            End If
                        End If
                    End If
                Next nCurSig

                'in case of end of endpoint rec
                If SigSignOrder <> enuSigSign.enuNone Then
                    ' As above, an unclosed trade is closed on the window's last record, if that
                    ' record lies after the entry.
                    nBarExit = nRecStart + nNumRec - 1

                    If nBarExit > nBarEntry Then
                        Call tProfit.Calculate(alTBO, nNumBarsPerYear, oProfitData, 0, SigSignOrder, nBarEntry, afClose(nBarEntry), nBarExit, afClose(nBarExit))
                        Call Accumulate(SigSignOrder, nBarExit - nBarEntry, tProfit)
                    End If
                End If

                Call CalculateDerivedStats(nNumBarsPerYear)
            Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeStackTrace)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.CrLf & ControlChars.CrLf & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.CrLf & sNativeStackTrace, False)
            End Try
        End Sub

        ''' <summary>
        ''' Builds statistics from orders whose profit fields were already filled by the order
        ''' overloads of TypeProfit. It returns True only if at least one order was counted, and
        ''' False for an empty window or when nothing was counted.
        ''' </summary>
        Public Function Calculate(ByVal alTBO() As Integer, ByVal afClose() As Single, ByVal nNumBarsPerYear As Integer, ByVal oProfitData As IProfitData, ByVal aoOrders() As COrderStrategy, ByVal nNumOrders As Integer, ByVal nStartRec As Integer, ByVal nNumRec As Integer) As Boolean
            Const cMethodName As String = "profit calculation for orders"
            Dim nErrNum As Integer
            Dim sErrDesc As String
            Dim sNativeStackTrace As String = String.Empty

            Try
                Dim nCurOrder As Integer
                Dim nBarExit As Integer
                Dim nSigSign As enuSigSign
                Dim tProfit As TypeProfit
                Dim bSomethingWasAccumulated As Boolean

                If nNumRec <= 0 Then
                    Call Clear()
                    Return False
                End If

                For nCurOrder = 0 To nNumOrders - 1
                    ' Orders are expected in ascending entry order. The loop stops at the first
                    ' order entering on or after the window's last record, so an entry on that
                    ' final record is excluded.
                    If aoOrders(nCurOrder).nEntryRec >= nStartRec + nNumRec - 1 Then
                        Exit For
                    Else
                        If aoOrders(nCurOrder).nEntryRec >= nStartRec Then

                            ' Only orders with both executions are counted. Their stored profit
                            ' values are used as they are and are not recomputed.
                            If aoOrders(nCurOrder).nEntryExecution <> 0 And _
                                aoOrders(nCurOrder).nExitExecution <> 0 Then

                                ' A non-long order is counted as short, so Accumulate never
                                ' rejects an order for lacking a direction.
                                nSigSign = If(aoOrders(nCurOrder).bLong, enuSigSign.enuLong, enuSigSign.enuShort)

                                tProfit.fPctGross = aoOrders(nCurOrder).fProfitPctGross
                                tProfit.fPctNet = aoOrders(nCurOrder).fProfitPctNet
                                tProfit.fAPRNet = aoOrders(nCurOrder).fAPR

                                nBarExit = aoOrders(nCurOrder).nExitRec

                                ' Held days are the record distance from entry to exit. A negative
                                ' distance is silently dropped by Accumulate, yet the flag below
                                ' is still set.
                                Accumulate(nSigSign, nBarExit - aoOrders(nCurOrder).nEntryRec, tProfit)
                                bSomethingWasAccumulated = True
                            End If
                        End If
                    End If
                Next nCurOrder

                Call CalculateDerivedStats(nNumBarsPerYear)

                Return bSomethingWasAccumulated
            Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeStackTrace)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.CrLf & ControlChars.CrLf & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.CrLf & sNativeStackTrace, False)
            End Try
        End Function

        ''' <summary>
        ''' Adds one closed trade to the running totals. It rejects trades with no direction or a
        ''' negative duration, so those affect neither the counts nor the sums.
        ''' </summary>
        Private Sub Accumulate(ByVal nSigSign As enuSigSign, ByVal nNumDaysInTrade As Integer, ByVal tProfit As TypeProfit)
            Dim fProfitPctNet As Single = tProfit.fPctNet
            Dim fAPRNet As Single = tProfit.fAPRNet

            If nSigSign = enuSigSign.enuNone Then Exit Sub
            If nNumDaysInTrade < 0 Then Exit Sub

            fTotalAPRNet = fTotalAPRNet + fAPRNet
            fTotalNet = fTotalNet + fProfitPctNet
            ' CShort throws an overflow if the cumulative held duration passes 32767. There is no
            ' local handler here, so the calling overload's handler receives it.
            nDaysInTrade = nDaysInTrade + CShort(nNumDaysInTrade)

            If nSigSign = enuSigSign.enuLong Then
                nNumLongs += 1
                ' A trade is counted as profitable by its APR, not its net percent. A winning
                ' trade held zero bars has an APR of 0, so it is not counted as a win.
                nNumProfLongs = nNumProfLongs + CShort(IIf(fAPRNet > 0, 1, 0))
                fLongAPRNet = fLongAPRNet + fAPRNet
            Else
                nNumShorts += 1
                nNumProfShorts = nNumProfShorts + CShort(IIf(fAPRNet > 0, 1, 0))
                fShortAPRNet = fShortAPRNet + fAPRNet
            End If
        End Sub

        ''' <summary>
        ''' Turns the running totals into summary figures. It runs at the end of every statistics
        ''' overload and has no side effects beyond these four fields.
        ''' </summary>
        Private Sub CalculateDerivedStats(ByVal nNumBarsPerYear As Integer)
            If nDaysInTrade > 0 Then
                ' The summed net percent is annualised over the total bars held. For example, a
                ' total of 12 over 60 days at 252 bars per year gives 50.4.
                fAPR = Math.Round(fTotalNet * nNumBarsPerYear / nDaysInTrade, 2)
            Else
                fAPR = 0
            End If

            If (nNumLongs + nNumShorts) > 0 Then
                nHitRate = HitRate(nNumLongs + nNumShorts, nNumProfLongs + nNumProfShorts)
                ' For example, a net total of 12 over 10 trades gives 1.2 per trade.
                fAvgPerTrade = Math.Round(fTotalNet / (nNumLongs + nNumShorts), 2)
                fSignificanceRating = SignificanceRating(nNumLongs + nNumShorts, nNumProfLongs + nNumProfShorts)
            Else
                nHitRate = 0
                fAvgPerTrade = 0
                fSignificanceRating = 0
            End If
        End Sub

        ''' <summary>
        ''' Returns the winning share as a whole percent. Math.Round rounds halves to even by
        ''' default, so 1 win in 8 trades, which is 12.5, becomes 12.
        ''' </summary>
        Private Shared Function HitRate(ByVal nTotalTrades As Integer, ByVal nProfitTrades As Integer) As Integer
            If nTotalTrades = 0 Then
                Return 0
            Else
                Return Math.Round(nProfitTrades / nTotalTrades * 100)
            End If
        End Function

        ''' <summary>
        ''' Rates how unlikely the split of wins and losses is under a 50/50 coin model. It takes k
        ''' as the larger of wins and losses, computes the chance of at least k heads in n fair
        ''' tosses, and then caps that value against the plain win ratio.
        ''' </summary>
        Public Shared Function SignificanceRating(ByVal nTotalTrades As Integer, ByVal nProfitTrades As Integer) As Double
            Const cMethodName As String = "SignificanceRating"
            Dim nErrNum As Integer
            Dim sErrDesc As String
            Dim sNativeStackTrace As String = String.Empty

            Try
                Dim dRating As Double

                Dim fBestCaseChance, fBinomialProductPartial, fBinomialProductFull, fBinK, fPercentage As Double
                Dim nLoop, nLoop1, nCritSuccess As Integer

                ' k is the majority count, whether the majority is winners or losers. For example,
                ' 3 wins in 10 trades gives k = 7.
                If (nProfitTrades < (nTotalTrades - nProfitTrades)) Then
                    nCritSuccess = (nTotalTrades - nProfitTrades)
                Else
                    nCritSuccess = nProfitTrades
                End If

                fBinomialProductPartial = 1
                ' This loop multiplies every integer from nTotalTrades down to nCritSuccess + 1.
                ' The product is then divided by (nTotalTrades - nCritSuccess)! and by 2 ^
                ' nTotalTrades.
                For nLoop = nTotalTrades To nCritSuccess + 1 Step -1
                    fBinomialProductPartial = fBinomialProductPartial * nLoop
                Next

                fBinK = modMathUtils.Factorial(nTotalTrades - nCritSuccess)

                ' If Factorial returns (n−k)!, this is C(n, k). For n = 10 and k = 7, that is
                ' 10·9·8 / 6 = 120.
                fBinomialProductFull = fBinomialProductPartial / fBinK

                fBestCaseChance = 2 ^ nTotalTrades
                ' This is the probability of exactly k heads. For the example, 120 / 1024.
                fPercentage = fBinomialProductFull / fBestCaseChance

                For nLoop1 = nCritSuccess + 1 To nTotalTrades
                    ' Each pass uses the recurrence C(n, j) = C(n, j−1)·(n−j+1)/j. The loop adds
                    ' 45, 10 and 1, so the tail becomes 176 / 1024 = 0.171875.
                    fBinomialProductFull = fBinomialProductFull * ((nTotalTrades - (nLoop1 - 1)) / nLoop1)
                    fPercentage = fPercentage + fBinomialProductFull / fBestCaseChance
                Next

                Dim fInbetweenVar As Double

                fInbetweenVar = nProfitTrades / nTotalTrades
                ' When losers are the majority, the result is the larger of the tail and the win
                ' ratio. For 3 of 10 this is max(0.171875, 0.3) = 0.3, giving 30.
                If nProfitTrades < nCritSuccess Then
                    If fPercentage < fInbetweenVar Then fPercentage = fInbetweenVar
                Else
                    ' When winners are the majority or the split is a tie, the result is the
                    ' complement capped at the win ratio. For 7 of 10 this is min(0.828125, 0.7),
                    ' giving 70. For 2 of 4 it is min(1 − 11/16, 0.5), giving 31.25.
                    fPercentage = 1 - fPercentage
                    If fPercentage > fInbetweenVar Then fPercentage = fInbetweenVar
                End If

                fPercentage = (100 * fPercentage)
                dRating = Math.Round(fPercentage, 2)
                ' A rating that rounds to exactly 0 is reported as 50, the neutral value.
                If dRating = 0 Then dRating = 50

                Return dRating
            Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeStackTrace)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.CrLf & ControlChars.CrLf & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.CrLf & sNativeStackTrace, False)
            End Try
        End Function
    End Structure
End Module
