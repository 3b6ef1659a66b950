' Describes a chart contract in two halves: members the hosting container implements and the chart
' calls, and members the chart implements for its container.
Imports System.Runtime.InteropServices


<Guid("84049DA3-F455-4EBC-AFE0-E8D496DB93DC")> _
Public Interface INSChart

    Property NumRec() As Integer
    Property RightDate() As Date
    Property BTStartDate() As Date
    Property BTEndDate() As Date

    ReadOnly Property DP() As IOTDP
    ''' <summary>
    ''' As the Default property, it lets callers index the chart directly, as oChart(nPeriodicity,
    ''' nCompression), to get a provider for another time frame.
    ''' </summary>
    Default ReadOnly Property DPEx(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As IOTDP

#Region "Implemented by Container; Called by CNSChart"

    ' SUBROUTINE:
    '
    '   PeriodicityCompression
    '
    ' DESCRIPTION:
    '
    '   Called when the user or app changes the periodicity and/or compression of the data
    '           in the control

    Sub PeriodicityCompression(ByVal nPeriodicity As enuPeriodicity, _
            ByVal nCompression As Short)

    Sub SetDirty(ByVal sReason As String)

    Sub SetMenuEvent(ByVal oEvent As INSChartMenuEvents)
#End Region

#Region "Implemented by CNSChart; Called by Container"

    Property AutoScale() As Boolean
    Property AutoScaleLockVisible() As Boolean
    Property Template() As Object

    ''' <summary>
    ''' The handle is exposed as an Integer.
    ''' </summary>
    ReadOnly Property ChartHandle() As Integer

#End Region

End Interface
