''' <summary>
''' A step of a trade plan: its conditions, the first of which to be satisfied takes the plan on
''' (to the condition's next step), and when the step started and completed.
''' </summary>
Public Class CTradeStep
    Implements ITradeStep

    ''' <summary>
    ''' The list is created once and never replaced; Conditions returns this same object, so callers
    ''' such as the template editor add and remove conditions in place.
    ''' </summary>
    Private ReadOnly mcolConditions As New List(Of ITradeCondition)

    Public ReadOnly Property Conditions As List(Of ITradeCondition) Implements ITradeStep.Conditions
        Get
            Return mcolConditions
        End Get
    End Property

    Public Property Started As Boolean Implements ITradeStep.Started
    Public Property Completed As Boolean Implements ITradeStep.Completed
    Public Property StartDate As Date Implements ITradeStep.StartDate
    Public Property CompletedDate As Date Implements ITradeStep.CompletedDate
    Public Property UnderlyerClose As Single Implements ITradeStep.UnderlyerClose

    ''' <summary>
    ''' Only the conditions are written: Started, Completed, the two dates and UnderlyerClose are
    ''' not, so a step rebuilt by FromBinary (as Clone's is) starts with them at their defaults.
    ''' </summary>
    Public Sub ToBinary(ByVal oWriter As IO.BinaryWriter) Implements ITradeStep.ToBinary
        oWriter.Write(mcolConditions.Count)
        For Each oCondition As ITradeCondition In mcolConditions
            oCondition.ToBinary(oWriter)
        Next
    End Sub

    Public Sub FromBinary(ByVal oReader As IO.BinaryReader, ByVal colStops As SortedList, ByVal oOTUtility As IOTUtility) Implements ITradeStep.FromBinary
        ' Clearing first means reading into a step that already has conditions replaces them
        ' instead of appending.
        mcolConditions.Clear()
        ' The count is read once as the loop's upper bound; a count of 0 gives the range 1 To 0,
        ' which adds no condition.
        For nCondition As Integer = 1 To oReader.ReadInt32
            ' Each condition is rebuilt as a CTradeCondition, whatever ITradeCondition type was
            ' written.
            Dim oCondition As New CTradeCondition
            oCondition.FromBinary(oReader, colStops, oOTUtility)
            mcolConditions.Add(oCondition)
        Next
    End Sub

    Public Function Clone(ByVal colStops As SortedList, ByVal oOTUtility As IOTUtility) As ITradeStep Implements ITradeStep.Clone
        Return modTradePlanEngine.CopyOf(Of CTradeStep)(AddressOf ToBinary, Sub(oCopy, oReader) oCopy.FromBinary(oReader, colStops, oOTUtility))
    End Function

    Public Function CompareTo(ByVal oTradeStep As ITradeStep, ByVal bInvertVBAFormulae As Boolean) As Integer Implements ITradeStep.CompareTo
        Return modTradePlanEngine.CompareBinary(AddressOf ToBinary, AddressOf oTradeStep.ToBinary)
    End Function

    ''' <summary>
    ''' Resets the run state of the step and of each condition while keeping the conditions
    ''' themselves, so the step can run again from the start.
    ''' </summary>
    Public Sub Clean() Implements ITradeStep.Clean
        Started = False
        Completed = False
        StartDate = Nothing
        CompletedDate = Nothing
        For Each oCondition As ITradeCondition In mcolConditions
            oCondition.Clean()
        Next
    End Sub

    Public Function HasFilledOrder() As Boolean Implements ITradeStep.HasFilledOrder
        ' True when at least one condition has an executed order; a step without conditions gives
        ' False.
        Return mcolConditions.Exists(Function(oCondition) oCondition.ExecutedOrders.Count > 0)
    End Function

    Public Function HasSubmittedOrder() As Boolean Implements ITradeStep.HasSubmittedOrder
        Return mcolConditions.Exists(Function(oCondition) oCondition.SubmittedOrders.Count > 0)
    End Function

    ''' <summary>True when the step places a single order (in one condition), which is then found.</summary>
    Public Function HasOneOrderCondition(ByRef nConditionIndex As Integer, ByRef nOrderIndex As Integer) As Boolean Implements ITradeStep.HasOneOrderCondition
        ' The indexes end on the last condition that has orders, with order index 0, and the
        ' result is True only when the total is exactly 1. With orders counted 0, 1, 0 the result
        ' is True with condition index 1; with 1 and 2 it is False (3 orders) and condition index
        ' 1. When no condition has orders, the ByRef arguments keep the caller's values.
        Dim nOrders As Integer
        For nCondition As Integer = 0 To mcolConditions.Count - 1
            If mcolConditions(nCondition).Orders.Count > 0 Then
                nOrders += mcolConditions(nCondition).Orders.Count
                nConditionIndex = nCondition
                nOrderIndex = 0
            End If
        Next
        Return nOrders = 1
    End Function

    ''' <summary>A step needs a condition, and each of its conditions must be valid.</summary>
    Public Function Validate(ByVal nCurrentStep As Integer, ByVal nTotalSteps As Integer, ByVal bStarted As Boolean, ByVal bCustom As Boolean, ByVal bPaperBased As Boolean, ByVal sSymbol As String, ByVal sExchange As String, ByRef sError As String) As Boolean Implements ITradeStep.Validate
        If mcolConditions.Count = 0 Then
            ' nCurrentStep is 0-based, so the message shows it 1-based: step index 0 reads as Step
            ' 1.
            sError = TL("Step %1 has no condition.", nCurrentStep + 1)
            Return False
        End If
        For nCondition As Integer = 0 To mcolConditions.Count - 1
            ' Stops at the first invalid condition, leaving that condition's message in sError.
            If Not mcolConditions(nCondition).ValidateCondition(nCurrentStep, nCondition, nTotalSteps, bCustom, sError) Then Return False
        Next
        Return True
    End Function

End Class
