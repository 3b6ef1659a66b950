''' <summary>
''' A trade plan: its steps from entry to exit, the side it trades and the quantity it starts
''' with, and while it runs the step it is on. Its binary form holds the side, target and steps.
''' </summary>
Public Class CTradePlan
    Implements ITradePlan

    Private ReadOnly mcolSteps As New List(Of ITradeStep)

    Public ReadOnly Property Steps As List(Of ITradeStep) Implements ITradePlan.Steps
        Get
            Return mcolSteps
        End Get
    End Property

    Public Property Started As Boolean Implements ITradePlan.Started
    Public Property Completed As Boolean Implements ITradePlan.Completed
    Public Property CurrentStep As Integer Implements ITradePlan.CurrentStep
    Public Property PreviousStep As Integer Implements ITradePlan.PreviousStep
    Public Property LongSide As Boolean = True Implements ITradePlan.LongSide
    Public Property InitialQuantity As Single Implements ITradePlan.InitialQuantity
    Public Property TemplateTarget As ITradePlanTemplate.enuTemplateTarget Implements ITradePlan.TemplateTarget

    ''' <summary>The option space search of option plans, which this version does not hold.</summary>
    Public ReadOnly Property OptionSearchSettings As IOptionSearchSettings Implements ITradePlan.OptionSearchSettings
        Get
            Return Nothing
        End Get
    End Property

    ' The symbol's kind and time frame of the trade (set with the template's trade details).
    Public Property SymbolType As enuSymbolType Implements ITradePlan.SymbolType
    Public Property Periodicity As enuPeriodicity Implements ITradePlan.Periodicity
    Public Property Compression As Short Implements ITradePlan.Compression

    Public Sub ToBinary(ByVal oWriter As IO.BinaryWriter)
        oWriter.Write(LongSide)
        oWriter.Write(CInt(TemplateTarget))
        oWriter.Write(mcolSteps.Count)
        For Each oStep As ITradeStep In mcolSteps
            oStep.ToBinary(oWriter)
        Next
    End Sub

    Public Sub FromBinary(ByVal oReader As IO.BinaryReader, ByVal colStops As SortedList, ByVal oOTUtility As IOTUtility)
        LongSide = oReader.ReadBoolean
        TemplateTarget = CType(oReader.ReadInt32, ITradePlanTemplate.enuTemplateTarget)
        mcolSteps.Clear()
        For nStep As Integer = 1 To oReader.ReadInt32
            Dim oStep As New CTradeStep
            oStep.FromBinary(oReader, colStops, oOTUtility)
            mcolSteps.Add(oStep)
        Next
    End Sub

    ''' <summary>A copy of the plan's definition, with the quantity and trade details it has.</summary>
    Public Function Clone(ByVal colStops As SortedList, ByVal oOTUtility As IOTUtility) As CTradePlan
        Dim oCopy As CTradePlan = modTradePlanEngine.CopyOf(Of CTradePlan)(AddressOf ToBinary, Sub(oPlan, oReader) oPlan.FromBinary(oReader, colStops, oOTUtility))
        oCopy.InitialQuantity = InitialQuantity
        oCopy.SymbolType = SymbolType
        oCopy.Periodicity = Periodicity
        oCopy.Compression = Compression
        Return oCopy
    End Function

    Public Function CompareTo(ByVal oTradePlan As ITradePlan, ByVal bInvertVBAFormulae As Boolean) As Integer Implements ITradePlan.CompareTo
        Dim oOther As CTradePlan = TryCast(oTradePlan, CTradePlan)
        If oOther Is Nothing Then Return 1
        Return modTradePlanEngine.CompareBinary(AddressOf ToBinary, AddressOf oOther.ToBinary)
    End Function

    ''' <summary>
    ''' The plan trades long for a buy (or cover), short for a sell (or short sale): its entries
    ''' become buys or short sales and its exits sells or covers.
    ''' </summary>
    Public Sub SetPlanDirection(ByVal nAction As IOrder.enuOrderAction) Implements ITradePlan.SetPlanDirection
        LongSide = (nAction = IOrder.enuOrderAction.enuBuy OrElse nAction = IOrder.enuOrderAction.enuCover)
        For Each oOrder As ITradePlanOrder In AllOrders()
            Select Case oOrder.OrderAction
                Case IOrder.enuOrderAction.enuBuy, IOrder.enuOrderAction.enuSellShort
                    oOrder.OrderAction = If(LongSide, IOrder.enuOrderAction.enuBuy, IOrder.enuOrderAction.enuSellShort)
                Case IOrder.enuOrderAction.enuSell, IOrder.enuOrderAction.enuCover
                    oOrder.OrderAction = If(LongSide, IOrder.enuOrderAction.enuSell, IOrder.enuOrderAction.enuCover)
            End Select
        Next
    End Sub

    ''' <summary>The second leg's orders of a pair plan trade fRatio times their share.</summary>
    Public Sub ApplySpreadRatio(ByVal fRatio As Single) Implements ITradePlan.ApplySpreadRatio
        For Each oOrder As ITradePlanOrder In AllOrders()
            If oOrder.OrderClass = IOrder.enuOrderClass.enuSpreadB Then oOrder.QuantityPercent *= fRatio
        Next
    End Sub

    ''' <summary>The leg of the first order on the symbol itself (not an option), else 0.</summary>
    Public Function UnderlyerLegID() As Integer Implements ITradePlan.UnderlyerLegID
        Dim oOrder As ITradePlanOrder = AllOrders().Find(Function(o) o.OrderClass <> IOrder.enuOrderClass.enuCall AndAlso o.OrderClass <> IOrder.enuOrderClass.enuPut)
        Return If(oOrder Is Nothing, 0, oOrder.LegID)
    End Function

    ''' <summary>The orders of all the plan's conditions, step by step.</summary>
    Friend Function AllOrders() As List(Of ITradePlanOrder)
        Dim colOrders As New List(Of ITradePlanOrder)
        For Each oStep As ITradeStep In mcolSteps
            For Each oCondition As ITradeCondition In oStep.Conditions
                colOrders.AddRange(oCondition.Orders)
            Next
        Next
        Return colOrders
    End Function

    ''' <summary>The steps one after another must be valid, and the plan needs one at least.</summary>
    Friend Function Validate(ByVal bPaperBased As Boolean, ByVal sSymbol As String, ByVal sExchange As String, ByRef sError As String) As Boolean
        If mcolSteps.Count = 0 Then
            sError = TL("The %1 plan has no step.", If(LongSide, TL("long"), TL("short")))
            Return False
        End If
        For nStep As Integer = 0 To mcolSteps.Count - 1
            If Not mcolSteps(nStep).Validate(nStep, mcolSteps.Count, Started, False, bPaperBased, sSymbol, sExchange, sError) Then Return False
        Next
        Return True
    End Function

End Class
