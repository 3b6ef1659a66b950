''' <summary>
''' A trade plan: the steps a position goes through from entry to exit (each with its conditions,
''' orders and stops), which step it is on, the side it trades and the quantity it starts with. The
''' trade plan engine implements it; strategy blocks run it bar by bar.
''' </summary>
<System.Runtime.InteropServices.Guid("94371B23-9843-4FD4-9DBD-DDB7539279AD")> _
Public Interface ITradePlan
    Enum enuValidationError
        None
    End Enum
    Enum enuEntryType
        clEnterLong
        clEnterShort
        clEnterBoth
        OnStandingQueue
    End Enum
    Structure TypeTradePlanState
        Dim bActive As Boolean
    End Structure

    ReadOnly Property Steps() As List(Of ITradeStep)
    Property Started() As Boolean
    Property Completed() As Boolean
    Property CurrentStep() As Integer
    Property PreviousStep() As Integer

    Property LongSide() As Boolean
    Property InitialQuantity() As Single
    Property TemplateTarget() As ITradePlanTemplate.enuTemplateTarget
    ReadOnly Property OptionSearchSettings() As IOptionSearchSettings
    ReadOnly Property SymbolType() As enuSymbolType
    ReadOnly Property Periodicity() As enuPeriodicity
    ReadOnly Property Compression() As Short

    ' Turns the plan's orders to trade in nAction's direction.
    Sub SetPlanDirection(ByVal nAction As IOrder.enuOrderAction)
    ' Scales the second leg of a pair plan by the pair's weight.
    Sub ApplySpreadRatio(ByVal fRatio As Single)
    ' The leg on the underlyer of an option plan.
    Function UnderlyerLegID() As Integer
    ' 0 when both plans are the same.
    Function CompareTo(ByVal oTradePlan As ITradePlan, ByVal bInvertVBAFormulae As Boolean) As Integer
End Interface
