' Describes a plot object bound to one graph manager, data pack and timeframe through Initialize
' and released through Terminate. Its drawing members follow IOTSystemPlot's price, volume and
' full-scale families and add price ellipses, arrows and PlotPriceSignals. The query section lets
' the host read the plot's type, name and caption, test mouse positions against it and walk the
' graphs it holds. IOTTesting.CreatePlot returns this interface from a plot name, a data pack and
' a graph manager.
Option Explicit On

Imports System.Runtime.InteropServices

''' <summary>
''' The Guid fixes this interface's COM identity. Changing it, or changing member order, breaks
''' early-bound COM clients built against it.
''' </summary>
<Guid("0814A2DA-9BED-4CB7-B0C3-9144E20551AA")> _
Public Interface IOTSystemPlotEx

#Region "Methods/Properties"

  ''' <summary>
  ''' GraphManager, Periodicity, Compression, Caption and PlotType have no setter on this interface,
  ''' so Initialize is the only member here through which those values enter.
  ''' </summary>
  Sub Initialize(ByVal oManager As IOTGraphManager, ByVal oDP As IOTDP, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal sCaption As String, _
                 ByVal nPlotType As enuPlotType, ByVal nPlotarea As enuPCDChartZone)
  ''' <summary>
  ''' DP is writable, unlike the other values Initialize takes, so the data pack can be replaced
  ''' after Initialize.
  ''' </summary>
  Property DP() As IOTDP
  ''' <summary>
  ''' Counterpart to Initialize. The bGraphsOnly flag lets the caller limit the teardown to graphs.
  ''' </summary>
  Sub Terminate(ByVal bGraphsOnly As Boolean)

  ''' <summary>
  ''' Returns the Manager object
  ''' </summary>
  ''' <value></value>
  ''' <returns>IOTGraphManager object</returns>
  ''' <remarks></remarks>
  ReadOnly Property GraphManager() As IOTGraphManager
  ''' <summary>
  ''' Read-only, and of the same type as the nPeriodicity argument to Initialize.
  ''' </summary>
  ReadOnly Property Periodicity() As enuPeriodicity
  ''' <summary>
  ''' Read-only, and of the same type as the nCompression argument to Initialize.
  ''' </summary>
  ReadOnly Property Compression() As Short
  ''' <summary>
  ''' GetChild and SetChild pass a late-bound Object, so anything can be attached and callers must
  ''' cast what GetChild returns.
  ''' </summary>
  Function GetChild() As Object
  Sub SetChild(ByVal oVal As Object)
  Property ProgID() As String
  Property PlotArea() As enuPCDChartZone
  Property DisablePlotting() As Boolean
  Property Selected() As Boolean
  ''' <summary>
  ''' Default indexed property, so plot.Palette(n) can also be written plot(n). It returns an
  ''' Integer, the same type the plot calls take for line colours.
  ''' </summary>
  Default ReadOnly Property Palette(ByVal nPalletIndex As enuPCDPalette) As Integer

#End Region

#Region "Plotting"

#Region "Price Plots"
  ''' <summary>
  ''' Price-zone signal call. IOTSystemPlot has no such member, and together with PlotVolumeSignals
  ''' and PlotFullSignals this gives one signal call per zone.
  ''' </summary>
  Sub PlotPriceSignals(ByVal oSignals As IOTSignals)

  ''' <summary>
  ''' Same arguments as IOTSystemPlot.PlotPriceLine.
  ''' </summary>
  Sub PlotPriceLine(ByVal lStartRecord As Integer, ByVal fStartValue As Single, ByVal lEndRecord As Integer, ByVal fEndValue As Single, _
                    ByVal lLineColor As Integer, ByVal nLineStyle As enuLineStyle, ByVal lLineWidth As Short)
  ''' <summary>
  ''' No point count is passed. The start and end records are the only bounds on the afValues range.
  ''' </summary>
  Sub PlotPriceIndicator(ByVal lStartRecord As Integer, ByVal lEndRecord As Integer, ByRef afValues() As Single, _
                        ByVal lLineColor As Integer, ByVal nLineStyle As enuLineStyle, ByVal lLineWidth As Short)

  ''' <summary>
  ''' Points arrive as two arrays plus the explicit count nNumValues, so the count and the arrays
  ''' must agree.
  ''' </summary>
  Sub PlotPricePolyLine(ByRef anRecords() As Integer, ByRef afValues() As Single, ByVal nNumValues As Integer, _
                        ByVal lLineColor As Integer, ByVal nLineStyle As enuLineStyle, ByVal lLineWidth As Short)

  ''' <summary>
  ''' Styled text overload, with late-bound colour and a ByRef font.
  ''' </summary>
  Sub PlotPriceText(ByVal lRecord As Integer, ByVal fValue As Single, ByVal sText As String, ByVal fWidth As Single, _
                    ByVal fHeight As Single, ByVal oColor As Object, ByRef ofont As Object, ByVal nFormat As enuTextFormat)
  ''' <summary>
  ''' Short text overload, leaving all styling to the implementation.
  ''' </summary>
  Sub PlotPriceText(ByVal lRecord As Integer, ByVal fValue As Single, ByVal sText As String)

  ''' <summary>
  ''' One call draws nNumLines lines. anNumPoints gives each line's point count, and the colour,
  ''' style and width arrays are indexed per line.
  ''' </summary>
  Sub PlotPriceMultiPolyLine(ByRef afX(,) As Single, ByRef afY(,) As Single, _
                             ByRef anBox() As Integer, ByRef anNumPoints() As Integer, ByRef anStyleIndex() As Short, _
                             ByVal nNumLines As Integer, ByRef alLineColor() As Integer, _
                             ByRef anLineStyle() As enuLineStyle, ByRef anLineWidth() As Short)

  ''' <summary>
  ''' Marks one record with a vertical span between fLow and fHigh.
  ''' </summary>
  Sub PlotPriceVerticalMarker(ByVal lRecords As Integer, ByVal fHigh As Single, ByVal fLow As Single, _
                              ByVal lLineColor As Integer, ByVal nLineStyle As enuLineStyle, ByVal lLineWidth As Short)

  ''' <summary>
  ''' Positioned by record nX1 and value fY1 with a single fRadius, so it takes one size rather than
  ''' separate width and height.
  ''' </summary>
  Sub PlotPriceEllipse(ByVal nX1 As Integer, ByVal fY1 As Single, ByVal fRadius As Single, _
                       ByVal nLineColor As Integer, ByVal nLineStyle As enuLineStyle, ByVal nLineWidth As Short)
  ''' <summary>
  ''' Plot at an expessive arrow to the y level point (using point as a base)
  ''' </summary>
  ''' <param name="nX1">Starting record</param>
  ''' <param name="fY1">Y point- where the arrow should point</param>
  ''' <param name="bArrowUp">Whether it is up or down</param>
  ''' <param name="nFillColor">The color for filling</param>
  ''' <remarks></remarks>
  Sub PlotPriceArrow(ByVal nX1 As Integer, ByVal fY1 As Single, ByVal bArrowUp As Boolean, ByVal nFillColor As Integer)

  ''' <summary>
  ''' Like PlotPriceLine, but each endpoint also carries an enuBarPos value.
  ''' </summary>
  Sub PlotPriceLineEx(ByVal lStartRecord As Integer, ByVal fStartValue As Single, ByVal nStartBarPos As enuBarPos, _
                      ByVal lEndRecord As Integer, ByVal fEndValue As Single, ByVal nEndBarPos As enuBarPos, _
                      ByVal lLineColor As Integer, ByVal nLineStyle As enuLineStyle, ByVal nLineWidth As Short)

#End Region

#Region "Volume Plots"
  ''' <summary>
  ''' Volume-zone signal call, matching PlotPriceSignals.
  ''' </summary>
  Sub PlotVolumeSignals(ByVal oSignal As IOTSignals)
  ''' <summary>
  ''' Volume-zone counterpart of PlotPriceLine.
  ''' </summary>
  Sub PlotVolumeLine(ByVal lStartRecord As Integer, ByVal fStartValue As Single, ByVal lEndRecord As Integer, ByVal fEndValue As Single, _
                  ByVal lLineColor As Integer, ByVal nLineStyle As enuLineStyle, ByVal lLineWidth As Short)
  ''' <summary>
  ''' Volume-zone counterpart of PlotPriceIndicator.
  ''' </summary>
  Sub PlotVolumeIndicator(ByVal lStartRecord As Integer, ByVal lEndRecord As Integer, ByRef afValues() As Single, _
                      ByVal lLineColor As Integer, ByVal nLineStyle As enuLineStyle, ByVal lLineWidth As Short)
  ''' <summary>
  ''' Volume-zone counterpart of PlotPricePolyLine.
  ''' </summary>
  Sub PlotVolumePolyLine(ByRef anRecords() As Integer, ByRef afValues() As Single, ByVal nNumValues As Integer, _
                          ByVal lLineColor As Integer, ByVal nLineStyle As enuLineStyle, ByVal lLineWidth As Short)

  ''' <summary>
  ''' Styled volume text overload.
  ''' </summary>
  Sub PlotVolumeText(ByVal lRecord As Integer, ByVal fValue As Single, ByVal sText As String, ByVal fWidth As Single, _
                    ByVal fHeight As Single, ByVal oColor As Object, ByRef ofont As Object, ByVal nFormat As enuTextFormat)
  ''' <summary>
  ''' Short volume text overload.
  ''' </summary>
  Sub PlotVolumeText(ByVal lRecord As Integer, ByVal fValue As Single, ByVal sText As String)

#End Region

#Region "Full Scale Plots"
  ''' <summary>
  ''' The scale arrays are ByRef, so values written into them carry over to the caller and to later
  ''' Full calls that share the arrays.
  ''' </summary>
  Sub PlotFullSignals(ByVal oSignal As IOTSignals, ByRef afScaleMinValue() As Single, ByRef afScaleMaxValue() As Single)
  ''' <summary>
  ''' Full-zone line, identical to PlotPriceLine apart from the trailing scale arrays.
  ''' </summary>
  Sub PlotFullLine(ByVal lStartRecord As Integer, ByVal fStartValue As Single, ByVal lEndRecord As Integer, ByVal fEndValue As Single, _
                  ByVal lLineColor As Integer, ByVal nLineStyle As enuLineStyle, ByVal lLineWidth As Short, ByRef afScaleMinValue() As Single, ByRef afScaleMaxValue() As Single)
  ''' <summary>
  ''' Full-zone indicator, with the scale arrays appended.
  ''' </summary>
  Sub PlotFullIndicator(ByVal lStartRecord As Integer, ByVal lEndRecord As Integer, ByRef afValues() As Single, _
                        ByVal lLineColor As Integer, ByVal nLineStyle As enuLineStyle, ByVal nLineWidth As Short, ByRef afScaleMinValue() As Single, ByRef afScaleMaxValue() As Single)
  ''' <summary>
  ''' Full-zone polyline, with the scale arrays appended after the two-arrays-plus-count layout.
  ''' </summary>
  Sub PlotFullPolyLine(ByRef anRecords() As Integer, ByRef afValues() As Single, ByVal nNumValues As Integer, _
                        ByVal lLineColor As Integer, ByVal nLineStyle As enuLineStyle, ByVal lLineWidth As Short, ByRef afScaleMinValue() As Single, ByRef afScaleMaxValue() As Single)

  ''' <summary>
  ''' In this overload the scale arrays come before the size, colour, font and format arguments.
  ''' </summary>
  Sub PlotFullText(ByVal lRecord As Integer, ByVal fValue As Single, ByVal sText As String, ByRef afScaleMinValue() As Single, ByRef afScaleMaxValue() As Single, ByVal fWidth As Single, _
                    ByVal fHeight As Single, ByVal oColor As Object, ByRef ofont As Object, ByVal nFormat As enuTextFormat)
  ''' <summary>
  ''' Short full-zone text overload, which still needs the scale arrays.
  ''' </summary>
  Sub PlotFullText(ByVal lRecord As Integer, ByVal fValue As Single, ByVal sText As String, ByRef afScaleMinValue() As Single, ByRef afScaleMaxValue() As Single)

  ''' <summary>
  ''' fLevel is one baseline value, separate from the per-record afValues.
  ''' </summary>
  Sub PlotFullHistogram(ByVal lStartRecord As Integer, ByVal lEndRecord As Integer, ByVal fLevel As Single, _
                      ByRef afValues() As Single, ByVal lLineColor As Integer, ByVal nLineStyle As enuLineStyle, _
                      ByVal nLineWidth As Short, ByRef afScaleMinValue() As Single, ByRef afScaleMaxValue() As Single)

  ''' <summary>
  ''' Takes only the scale arrays, with no ticks or labels from the caller.
  ''' </summary>
  Sub PlotFullScaleAuto(ByRef afScaleMinValue() As Single, ByRef afScaleMaxValue() As Single)

  ''' <summary>
  ''' nNumTicks counts the entries taken from afValues and asText, with bDefaultLabels and
  ''' lScaleColor given in the same call.
  ''' </summary>
  Sub PlotFullScaleCustom(ByVal nNumTicks As Short, ByRef afValues() As Single, ByRef asText() As String, _
                            ByRef afScaleMinValue() As Single, ByRef afScaleMaxValue() As Single, _
                            ByVal bDefaultLabels As Boolean, ByVal lScaleColor As Integer)

  ''' <summary>
  ''' Full-zone multi-line call, with the same per-line arrays as PlotPriceMultiPolyLine plus the
  ''' scale arrays.
  ''' </summary>
  Sub PlotFullMultiPolyLine(ByRef afX(,) As Single, ByRef afY(,) As Single, _
                          ByRef anBox() As Integer, ByRef anNumPoints() As Integer, ByRef anStyleIndex() As Short, _
                          ByVal nNumLines As Integer, ByRef alLineColor() As Integer, _
                          ByRef anLineStyle() As enuLineStyle, ByRef anLineWidth() As Short, _
                          ByRef afScaleMinValue() As Single, ByRef afScaleMaxValue() As Single)

  ''' <summary>
  ''' Drawn in the price zone even though it sits in this region. It takes a record span and a high
  ''' and low value.
  ''' </summary>
  Sub PlotPriceEngulfRect(ByVal lStartRec As Integer, ByVal lEndRec As Integer, _
                          ByVal fHighValue As Single, ByVal fLowValue As Single, ByVal lLineColor As Integer, _
                          ByVal nLineStyle As enuLineStyle, ByVal nLineWidth As Short)

#End Region


#End Region

  '-------------------------------------------------------------------------------------------------------------------- 
  '
  ' Data Commands
  '
  ' The Analyze Engine asks the SDK questions (commands) from the SDK using these functions
  '
  '--------------------------------------------------------------------------------------------------------------------

#Region "Plot Setup & Query Implementation"

  ''' <summary>
  ''' Defines the type of the graph.  User will define these graph as being a client program.
  ''' </summary>
  ''' <value></value>
  ''' <returns></returns>
  ''' <remarks></remarks>
  ReadOnly Property PlotType() As enuPlotType


  ''' <summary>
  ''' The maximum length of the name is set to enuMaxPlotItemName
  ''' </summary>
  Property Name() As String

  ''' <summary>
  ''' The maximum length of the caption is set to enuMaxPlotItemCaption
  ''' </summary>
  ReadOnly Property Caption() As String

  ''' <summary>
  ''' Receives a point (fX, fY) along with an origin (fOri_X, fOri_Y) and a size (fWidth, fHeight),
  ''' and answers with a Boolean.
  ''' </summary>
  Function MouseHandled(ByVal fX As Single, ByVal fY As Single, ByVal fOri_X As Single, ByVal fOri_Y As Single, _
                          ByVal fWidth As Single, ByVal fHeight As Single) As Boolean

  ''' <summary>
  ''' Checks whether a given graph object is among those this plot holds.
  ''' </summary>
  Function ContainsGraph(ByVal oFindGraph As IOTGraph) As Boolean

  ''' <summary>
  ''' The zone is chosen per graph by nZone, separately from the plot's own PlotArea property.
  ''' </summary>
  Sub AddGraph(ByVal oGraphToAdd As IOTGraph, ByVal nZone As enuPCDChartZone)

  ''' <summary>
  ''' NumGraphs and GetGraph together allow walking the held graphs by index.
  ''' </summary>
  Function NumGraphs() As Integer

  Function GetGraph(ByVal lIndex As Integer) As IOTGraph
#End Region
End Interface
