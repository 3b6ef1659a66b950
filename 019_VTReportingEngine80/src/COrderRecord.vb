Imports System.IO
Imports VTBase80

''' <summary>
''' One stored trade of a symbol (COrderData.aoOrders): when it entered and left, at what values,
''' long or short, whether it fell in the backtest, the price extremes while it was open and its
''' trade plan fills. Its figures come from the fills through COrders' shared trade-plan maths.
''' </summary>
Public Class COrderRecord
    Public bBackTest As Boolean
    Public fHighestHigh As Single
    Public fLowestLow As Single
    Public dEntryDate As Date
    Public dExitDate As Date
    Public dMargin As Double
    Public fEntryValue As Single
    Public fExitValue As Single
    Public bLong As Boolean
    Public nADV As Integer
    Public nNumOrderTradePlan As Integer
    Public aoOrderTradePlan() As COrderTradePlan

    Public ReadOnly Property IsLong() As Boolean
        Get
            Return bLong
        End Get
    End Property

    Public ReadOnly Property EntryValue() As Single
        Get
            Return fEntryValue
        End Get
    End Property

    Public ReadOnly Property ExitValue() As Single
        Get
            Return fExitValue
        End Get
    End Property

    ''' <summary>
    ''' Bars from the first fill to the last, as time bar ordinals (TBO) count them. No fills gives 0.
    ''' </summary>
    Public Function BarsInTrade() As Integer
        Dim nFirst As Integer = Integer.MaxValue
        Dim nLast As Integer = Integer.MinValue

        If aoOrderTradePlan Is Nothing Then Return 0
        For Each oStep As COrderTradePlan In aoOrderTradePlan
            If oStep Is Nothing Then Continue For
            nFirst = Math.Min(nFirst, oStep.nTBO)
            nLast = Math.Max(nLast, oStep.nTBO)
        Next
        If nFirst > nLast Then Return 0
        Return nLast - nFirst
    End Function

    ''' <summary>
    ''' Bars in the market weighted by how much of the largest position was open: after each step
    ''' the open quantity, over the largest one, times the bars to the next step. A plain entry and
    ''' exit gives BarsInTrade; scaling out halfway through gives less.
    ''' </summary>
    Public ReadOnly Property Exposure() As Single
        Get
            Dim anQuantity()() As Single = Nothing
            Dim anStepTBO() As Integer
            Dim fLargest As Single
            Dim fExposure As Single
            Dim fOpen As Single
            Dim nStep As Integer

            If aoOrderTradePlan Is Nothing OrElse aoOrderTradePlan.Length = 0 Then Return 0
            COrders.GetClosableQuantityForEachLegPerStep(aoOrderTradePlan, anQuantity)
            fLargest = COrders.LargestInvestment(aoOrderTradePlan, False)
            If anQuantity Is Nothing OrElse fLargest = 0 Then Return 0

            ReDim anStepTBO(anQuantity.Length - 1)
            For Each oStep As COrderTradePlan In aoOrderTradePlan
                If Not oStep Is Nothing Then anStepTBO(oStep.nStep) = oStep.nTBO
            Next
            For nStep = 0 To anQuantity.Length - 2
                fOpen = 0
                If Not anQuantity(nStep) Is Nothing Then
                    For Each fQuantity As Single In anQuantity(nStep)
                        fOpen += Math.Abs(fQuantity)
                    Next
                End If
                fExposure += fOpen / fLargest * (anStepTBO(nStep + 1) - anStepTBO(nStep))
            Next
            Return fExposure
        End Get
    End Property

    ''' <summary>
    ''' Money made by the fills after commissions.
    ''' </summary>
    Public Function NetProfit(ByVal nSymbolType As enuSymbolType, ByVal dPriceFactor As Double) As Single
        Return COrders.CalculateProfit(aoOrderTradePlan, nSymbolType, dPriceFactor, True, True)
    End Function

    ''' <summary>
    ''' Net profit as a percent of the capital the trade tied up (CalculateProfitPercent times 100):
    ''' buying 100 at 10 and selling at 12 with 5 of commissions gives 195 / 1000 = 19.5.
    ''' </summary>
    Public Function PctNetProfit(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal dPriceFactor As Double) As Single
        Return COrders.CalculateProfitPercent(aoOrderTradePlan, sSymbol, sCountry, sExchange, nSymbolType, dPriceFactor, dMargin, True) * 100
    End Function

    ''' <summary>
    ''' PctNetProfit with the symbol's keys and price factor taken from its COrderData.
    ''' </summary>
    Public Function PctNetProfitSimple(ByVal tData As COrderData, ByVal nBarsPerYear As Integer) As Single
        Return PctNetProfit(tData.sSymbol, tData.sCountry, tData.sExchange, tData.nSymbolType, tData.dPriceFactor)
    End Function

    ''' <summary>
    ''' Annual rate of the trade, not compounded: PctNetProfit times bars per year over the bars in
    ''' the trade (19.5 over 10 bars at 250 bars a year gives 487.5). A trade of 0 bars gives 0.
    ''' </summary>
    Public Function APR(ByVal nBarsPerYear As Integer, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal dPriceFactor As Double) As Single
        Dim nBars As Integer = BarsInTrade()

        If nBars <= 0 Then Return 0
        Return PctNetProfit(sSymbol, sCountry, sExchange, nSymbolType, dPriceFactor) * nBarsPerYear / nBars
    End Function

    Public Function WDD() As Single
        Return COrders.WDD(Me, fHighestHigh, fLowestLow)
    End Function

    Public Function Efficiency() As Single
        Return COrders.Efficiency(Me, fHighestHigh, fLowestLow)
    End Function

    Public Function UnrealizedGain() As Single
        Return COrders.UnrealizedGain(Me, fHighestHigh, fLowestLow)
    End Function

    ''' <summary>
    ''' A copy whose fills array is shared with this record.
    ''' </summary>
    Public Function Clone() As COrderRecord
        Return CType(MemberwiseClone(), COrderRecord)
    End Function

    ''' <summary>
    ''' Writes the record; each fill's condition is stored as its index in ConditionInfo.
    ''' </summary>
    Friend Sub ToBinary(ByVal oBin As BinaryWriter, ByVal oConditionMgr As CConditionManager)
        oBin.Write(bBackTest)
        oBin.Write(fHighestHigh)
        oBin.Write(fLowestLow)
        oBin.Write(dEntryDate.ToBinary())
        oBin.Write(dExitDate.ToBinary())
        oBin.Write(dMargin)
        oBin.Write(fEntryValue)
        oBin.Write(fExitValue)
        oBin.Write(bLong)
        oBin.Write(nADV)
        oBin.Write(If(aoOrderTradePlan Is Nothing, -1, aoOrderTradePlan.Length))
        If aoOrderTradePlan Is Nothing Then Exit Sub
        For Each oStep As COrderTradePlan In aoOrderTradePlan
            oBin.Write(Not oStep Is Nothing)
            If oStep Is Nothing Then Continue For
            With oStep
                oBin.Write(If(.sSymbol, ""))
                oBin.Write(If(.sCountry, ""))
                oBin.Write(If(.sExchange, ""))
                oBin.Write(CInt(.nSymbolType))
                oBin.Write(.fQuantity)
                oBin.Write(.dDate.ToBinary())
                oBin.Write(.nTBO)
                oBin.Write(.fPrice)
                oBin.Write(.fUnderlyerPrice)
                oConditionMgr.SetCondition(.sCondition)
                oBin.Write(oConditionMgr.ConditionIndex)
                oBin.Write(.fCommissions)
                oBin.Write(.fExchangeRate)
                oBin.Write(.dMargin)
                oBin.Write(.dPriceFactor)
                oBin.Write(.nStep)
                oBin.Write(.nLegID)
                oBin.Write(.bMainSymbol)
                oBin.Write(Not .oTradeOnSymbolX Is Nothing)
                If Not .oTradeOnSymbolX Is Nothing Then
                    oBin.Write(If(.oTradeOnSymbolX.sSymbol, ""))
                    oBin.Write(If(.oTradeOnSymbolX.sCountry, ""))
                    oBin.Write(If(.oTradeOnSymbolX.sExchange, ""))
                    oBin.Write(CInt(.oTradeOnSymbolX.nSymbolType))
                    oBin.Write(.oTradeOnSymbolX.dblPriceFactor)
                End If
            End With
        Next
    End Sub

    ''' <summary>
    ''' Reads what ToBinary wrote, the conditions back from their indexes.
    ''' </summary>
    Friend Sub FromBinary(ByVal oBin As BinaryReader, ByVal oConditionMgr As CConditionManager)
        Dim nCount As Integer
        Dim nCondition As Integer

        bBackTest = oBin.ReadBoolean()
        fHighestHigh = oBin.ReadSingle()
        fLowestLow = oBin.ReadSingle()
        dEntryDate = Date.FromBinary(oBin.ReadInt64())
        dExitDate = Date.FromBinary(oBin.ReadInt64())
        dMargin = oBin.ReadDouble()
        fEntryValue = oBin.ReadSingle()
        fExitValue = oBin.ReadSingle()
        bLong = oBin.ReadBoolean()
        nADV = oBin.ReadInt32()
        nCount = oBin.ReadInt32()
        aoOrderTradePlan = Nothing
        nNumOrderTradePlan = 0
        If nCount < 0 Then Exit Sub
        ReDim aoOrderTradePlan(nCount - 1)
        nNumOrderTradePlan = nCount
        For nStep As Integer = 0 To nCount - 1
            If Not oBin.ReadBoolean() Then Continue For
            aoOrderTradePlan(nStep) = New COrderTradePlan
            With aoOrderTradePlan(nStep)
                .sSymbol = oBin.ReadString()
                .sCountry = oBin.ReadString()
                .sExchange = oBin.ReadString()
                .nSymbolType = CType(oBin.ReadInt32(), enuSymbolType)
                .fQuantity = oBin.ReadSingle()
                .dDate = Date.FromBinary(oBin.ReadInt64())
                .nTBO = oBin.ReadInt32()
                .fPrice = oBin.ReadSingle()
                .fUnderlyerPrice = oBin.ReadSingle()
                nCondition = oBin.ReadInt32()
                .sCondition = If(nCondition < 0, "", oConditionMgr.GetCondition(nCondition))
                .fCommissions = oBin.ReadSingle()
                .fExchangeRate = oBin.ReadSingle()
                .dMargin = oBin.ReadDouble()
                .dPriceFactor = oBin.ReadDouble()
                .nStep = oBin.ReadInt16()
                .nLegID = oBin.ReadInt16()
                .bMainSymbol = oBin.ReadBoolean()
                If oBin.ReadBoolean() Then
                    .oTradeOnSymbolX = New CSymbolX
                    .oTradeOnSymbolX.sSymbol = oBin.ReadString()
                    .oTradeOnSymbolX.sCountry = oBin.ReadString()
                    .oTradeOnSymbolX.sExchange = oBin.ReadString()
                    .oTradeOnSymbolX.nSymbolType = CType(oBin.ReadInt32(), enuSymbolType)
                    .oTradeOnSymbolX.dblPriceFactor = oBin.ReadDouble()
                End If
            End With
        Next
    End Sub
End Class
