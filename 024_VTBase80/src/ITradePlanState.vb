' Declares a plan's current state as counts, flags and indexed lists of orders, stops and step
' records. AddOrder, AddStop and AddStepRecord append entries, and the indexed read-only
' properties read them back by position. EditMode, CurrentStep and CurrentCondition track an
' editing position, and Terminate ends the object's use.
Imports System.Runtime.InteropServices

<Guid("9B745AC0-783D-4E1A-A030-AA18C5FEBBD6")> _
Public Interface ITradePlanState

    'Plan template properties
    Property Periodicity() As enuPeriodicity
    Property Compression() As Short

    'Current plan state properties
    Property LastEntryPrice() As Double
    Property LastOrderAbbrev() As String
    Property InitialError() As Boolean
    Property NumSteps() As Integer
    Property NumOrders() As Integer
    Property Active() As Boolean
    Property Exists() As Boolean

    ''' <summary>
    ''' Each indexed property corresponds to one argument of AddOrder or AddStop.
    ''' </summary>
    ReadOnly Property OrderIndexes(ByVal nIndex As Integer) As Integer
    ''' <summary>
    ''' As the Default property, state(i) means state.OrderAbbrev(i).
    ''' </summary>
    Default ReadOnly Property OrderAbbrev(ByVal nIndex As Integer) As String
    ReadOnly Property OrderLevel(ByVal nIndex As Integer) As Double
    ReadOnly Property OrderLossType(ByVal nIndex As Integer) As Boolean
    ReadOnly Property OrderError(ByVal nIndex As Integer) As Boolean
    ReadOnly Property StopAbbrev(ByVal nIndex As Integer) As String
    Property NumStops() As Integer
    Property IsLong() As Boolean
    ReadOnly Property StopIndexes(ByVal nIndex As Integer) As Integer
    ReadOnly Property StopLevel(ByVal nIndex As Integer) As Double
    ReadOnly Property StopLossType(ByVal nIndex As Integer) As Boolean
    ReadOnly Property PriceBased(ByVal nIndex As Integer) As Boolean
    ReadOnly Property StepRecs(ByVal nIndex As Integer) As Integer
    ReadOnly Property OrderSteps(ByVal nIndex As Integer) As Integer
    ReadOnly Property StopSteps(ByVal nIndex As Integer) As Integer

    Property EditMode() As Boolean
    Property CurrentStep() As Integer
    Property CurrentCondition() As Integer

    Sub AddStepRecord(ByVal nRec As Integer)
    ''' <summary>
    ''' fStopLevel arrives as a Single but StopLevel returns Double. A level of 12.34 passed in
    ''' therefore reads back as about 12.340000152587891, not 12.34.
    ''' </summary>
    Sub AddStop(ByVal nStopIndex As Integer, ByVal nStopStep As Integer, ByVal sStopAbbrev As String, _
                ByVal fStopLevel As Single, ByVal bPriceBased As Boolean, ByVal bStopLossType As Boolean)
    ''' <summary>
    ''' Unlike AddStop, the level here is a Double, so OrderLevel keeps full precision.
    ''' </summary>
    Sub AddOrder(ByVal nOrderIndex As Integer, ByVal nOrderStep As Integer, ByVal sOrderAbbrev As String, _
                 ByVal dOrderLevel As Double, ByVal bOrderError As Boolean, ByVal bOrderLossType As Boolean)
    Sub Terminate()

End Interface
