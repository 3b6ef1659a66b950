Imports VTBase80

''' <summary>
''' What a chart or a settings list keeps of one thing it plots: its kind, the ProgID it is made
''' from, the plottable itself (with the parameters and lines set on it) and the chart area it
''' goes in.
''' </summary>
Public Class CPlotTemplate

    Private ReadOnly mnType As enuPlotType
    Private msProgID As String = ""
    Private moPlottable As CPlottableBase
    Private mnPlotArea As enuPCDChartZone

    Public Sub New(ByVal nType As enuPlotType)
        mnType = nType
    End Sub

    Public ReadOnly Property Type() As enuPlotType
        Get
            Return mnType
        End Get
    End Property

    Public Property ProgID() As String
        Get
            Return msProgID
        End Get
        Set(ByVal Value As String)
            msProgID = Value
        End Set
    End Property

    Public Property Plottable() As CPlottableBase
        Get
            Return moPlottable
        End Get
        Set(ByVal Value As CPlottableBase)
            moPlottable = Value
        End Set
    End Property

    Public Property PlotArea() As enuPCDChartZone
        Get
            Return mnPlotArea
        End Get
        Set(ByVal Value As enuPCDChartZone)
            mnPlotArea = Value
        End Set
    End Property

End Class
