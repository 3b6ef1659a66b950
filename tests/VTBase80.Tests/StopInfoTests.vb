Imports VTBase80

''' <summary>A stop plug-in with one parameter, as the stop libraries declare theirs.</summary>
Public Class CTestStop
    Inherits CStopBase
    Public Sub New(ByVal fBars As Single)
        msName = "N Bars"
        AddParameter("Bars", enuParamType.enuParamTypeInteger, fBars)
    End Sub
    Public Overrides Sub CalculateExit(ByVal bLong As Boolean, ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal nEntryRec As Integer, ByVal fEntryValue As Single, ByVal bCloseThruStop As Boolean, ByRef anLongAdvisor() As Short, ByRef anShortAdvisor() As Short, ByRef tExitInfo As INSStops.TypeExitInfo)
    End Sub
    Public Overrides Sub Plot(ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase, ByRef anLongAdvisor() As Short, ByRef anShortAdvisor() As Short)
    End Sub
    Public Overrides ReadOnly Property StopLossType() As Boolean
        Get
            Return True
        End Get
    End Property
End Class

''' <summary>The current stops of a strategy, kept as a list as the program's stop info keeps them.</summary>
Public Class CTestStopInfo
    Inherits CStopInfoBase
    Private ReadOnly moStops As New List(Of CStopBase)
    Public Overrides Sub Dispose()
        moStops.Clear()
    End Sub
    Public Overrides Sub AddStop(ByVal oStop As CStopBase)
        moStops.Add(oStop)
    End Sub
    Public Overrides ReadOnly Property NumStops() As Integer
        Get
            Return moStops.Count
        End Get
    End Property
    Public Overrides ReadOnly Property Unit(ByVal nStop As Integer) As enuPriceUnit
        Get
            Return moStops(nStop).Unit
        End Get
    End Property
    Public Overrides ReadOnly Property UsesClose(ByVal nStop As Integer) As Boolean
        Get
            Return moStops(nStop).UseClosePrice
        End Get
    End Property
    Public Overrides ReadOnly Property EntryCalcOption(ByVal nStop As Integer) As INSStops.enuEntryCalcOptions
        Get
            Return moStops(nStop).EntryCalcOption
        End Get
    End Property
    Public Overrides ReadOnly Property NumParams(ByVal nStop As Integer) As Integer
        Get
            Return moStops(nStop).NumParameters
        End Get
    End Property
    Public Overrides ReadOnly Property ParamValue(ByVal nStop As Integer, ByVal nParam As Integer) As Single
        Get
            Return moStops(nStop).ParameterValue(nParam)
        End Get
    End Property
End Class

''' <summary>A plottable that is not a stop.</summary>
Public Class CTestPlottable
    Implements INSPlottable
    Public ReadOnly Property Name() As String Implements INSPlottable.Name
        Get
            Return "MA"
        End Get
    End Property
    Public ReadOnly Property NumParameters() As Integer Implements INSPlottable.NumParameters
        Get
            Return 0
        End Get
    End Property
    Public ReadOnly Property ParameterName(ByVal nIndex As Integer) As String Implements INSPlottable.ParameterName
        Get
            Return ""
        End Get
    End Property
    Public ReadOnly Property ParameterType(ByVal nIndex As Integer) As enuParamType Implements INSPlottable.ParameterType
        Get
            Return enuParamType.enuParamTypeFloat
        End Get
    End Property
End Class

Public Class StopInfoTests
    ''' A block hands its stops to INSStopInfo; they are answered with the stop's settings and parameters.
    <Fact>
    Public Sub StopsAddedThroughTheInterfaceAreReported()
        Dim oInfo As INSStopInfo = New CTestStopInfo
        Dim oStop As New CTestStop(5) With {.Unit = enuPriceUnit.enuPriceUnitATR, .UseClosePrice = True}
        oInfo.AddStop(oStop)
        Assert.Equal(1, oInfo.NumStops)
        Assert.Equal(enuPriceUnit.enuPriceUnitATR, oInfo.Unit(0))
        Assert.True(oInfo.UsesClose(0))
        Assert.Equal(1, oInfo.NumParams(0))
        Assert.Equal(5.0F, oInfo.ParamValue(0, 0))
    End Sub

    ''' Only stops are taken: another plottable is refused.
    <Fact>
    Public Sub APlottableThatIsNotAStopIsRefused()
        Dim oInfo As INSStopInfo = New CTestStopInfo
        Assert.Throws(Of InvalidCastException)(Function() oInfo.AddStop(New CTestPlottable))
        Assert.Equal(0, oInfo.NumStops)
    End Sub
End Class
