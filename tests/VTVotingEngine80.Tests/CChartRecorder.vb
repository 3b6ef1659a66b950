''' <summary>
''' A trade-system plot on a chart (in the program, the chart's plot object): keeps each line and
''' rectangle drawn on it, under the name the plot had when it was drawn.
''' </summary>
Public Class CChartRecorder
    Inherits CSystemPlotExBase

    ''' <summary>
    ''' Each entry is (plot name when drawn, start record, start value, end record, end value);
    ''' colour, style and width are dropped, so only the geometry can be checked.
    ''' </summary>
    Public ReadOnly Lines As New List(Of Tuple(Of String, Integer, Single, Integer, Single))
    ''' <summary>
    ''' Entries are (start record, end record, high, low), with no plot name, unlike Lines.
    ''' </summary>
    Public ReadOnly Rects As New List(Of Tuple(Of Integer, Integer, Single, Single))
    ''' <summary>
    ''' Keeps each signals object handed in, in call order; one handed in twice appears twice.
    ''' </summary>
    Public ReadOnly Signals As New List(Of CSignalsBase)
    ''' <summary>
    ''' Starts empty, so lines drawn before any name is set are recorded under "".
    ''' </summary>
    Private msName As String = ""

    Public Overrides ReadOnly Property PlotType() As enuPlotType
        Get
            Return enuPlotType.TradeSystemPlot
        End Get
    End Property

    ''' <summary>
    ''' Setting the name affects only lines drawn afterwards; lines already recorded keep the name
    ''' they were drawn under.
    ''' </summary>
    Public Overrides Property Name() As String
        Get
            Return msName
        End Get
        Set(ByVal value As String)
            msName = value
        End Set
    End Property

    Public Overrides Sub PlotPriceSignals(ByVal oSignals As CSignalsBase)
        Signals.Add(oSignals)
    End Sub

    Public Overrides Sub PlotPriceLine(ByVal lStartRecord As Integer, ByVal fStartValue As Single, ByVal lEndRecord As Integer, ByVal fEndValue As Single, ByVal lLineColor As Integer, ByVal nLineStyle As enuLineStyle, ByVal lLineWidth As Short)
        Lines.Add(Tuple.Create(msName, lStartRecord, fStartValue, lEndRecord, fEndValue))
    End Sub

    Public Overrides Sub PlotPriceEngulfRect(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal fHighValue As Single, ByVal fLowValue As Single, ByVal lLineColor As Integer, ByVal nLineStyle As enuLineStyle, ByVal nLineWidth As Short)
        Rects.Add(Tuple.Create(lStartRec, lEndRec, fHighValue, fLowValue))
    End Sub

    ''' <summary>
    ''' A marker is stored as a rectangle whose start and end record are both lRecords, e.g. record
    ''' 7 from 12 down to 10 gives (7, 7, 12, 10), so Rects holds both kinds alike.
    ''' </summary>
    Public Overrides Sub PlotPriceVerticalMarker(ByVal lRecords As Integer, ByVal fHigh As Single, ByVal fLow As Single, ByVal lLineColor As Integer, ByVal nLineStyle As enuLineStyle, ByVal lLineWidth As Short)
        Rects.Add(Tuple.Create(lRecords, lRecords, fHigh, fLow))
    End Sub

End Class

''' <summary>Display settings that give every line its default colour, width and style.</summary>
Public Class CDefaultDisplaySettings
    Implements INSDisplaySettings

    ''' <summary>
    ''' Each method returns the default passed in and ignores section and item, so every line draws
    ''' with its caller's own default.
    ''' </summary>
    Public Function LineWidth(ByVal sSection As String, ByVal sItem As String, ByVal nDefaultLineWidth As Short) As Short Implements INSDisplaySettings.LineWidth
        Return nDefaultLineWidth
    End Function
    Public Function LineColor(ByVal sSection As String, ByVal sItem As String, ByVal lDefaultColor As Integer) As Integer Implements INSDisplaySettings.LineColor
        Return lDefaultColor
    End Function
    Public Function LineStyle(ByVal sSection As String, ByVal sItem As String, ByVal nDefaultLineStyle As enuLineStyle) As enuLineStyle Implements INSDisplaySettings.LineStyle
        Return nDefaultLineStyle
    End Function
End Class
