' Defines the drawing surface a trading system draws into, and IOTSystem.CreatePlot receives one
' of these together with the data pack, signals and indicator library. Its calls fall into three
' families by zone. Price and Volume members place shapes at record numbers and values, while
' every Full member also carries afScaleMinValue and afScaleMaxValue arrays by reference. Lines,
' indicators, polylines, histograms and markers all take the same colour, enuLineStyle and width
' arguments, so one set of style settings can be reused across zones.
Option Explicit On

Imports System.Runtime.InteropServices

''' <summary>
''' The Guid fixes this interface's COM identity. Early-bound COM clients bind by member slot order,
''' so changing the Guid, or reordering, inserting or removing members, breaks clients built against
''' it.
''' </summary>
<Guid("29BECBC2-2471-4583-99C0-E42AB5FD07B6")> _
Public Interface IOTSystemPlot

  ''' <summary>
  ''' Draws a line between the given records and values in the Price Chart.
  ''' </summary>
  ''' <param name="lStartRecord">The starting record number to plot to.</param>
  ''' <param name="fStartValue">The starting value to plot to.</param>
  ''' <param name="lEndRecord">The ending record number to plot to.</param>
  ''' <param name="fEndValue">The ending value to plot to.</param>
  ''' <param name="lLineColor">The color of the line to be drawn (as an OLE_COLOR).</param>
  ''' <param name="nLineStyle">The style of the line to be drawn.</param>
  ''' <param name="lLineWidth">The width of the line to be drawn.</param>
  ''' <remarks></remarks>
  Sub PlotPriceLine(ByVal lStartRecord As Integer, ByVal fStartValue As Single, ByVal lEndRecord As Integer, ByVal fEndValue As Single, _
                    ByVal lLineColor As Integer, ByVal nLineStyle As enuLineStyle, ByVal lLineWidth As Short)
  ''' <summary>
  ''' Same arguments as PlotPriceLine, except that each endpoint also takes an enuBarPos value next
  ''' to its record and value.
  ''' </summary>
  Sub PlotPriceLineEx(ByVal lStartRecord As Integer, ByVal fStartValue As Single, ByVal nStartBarPos As enuBarPos, _
                      ByVal lEndRecord As Integer, ByVal fEndValue As Single, ByVal nEndBarPos As enuBarPos, _
                      ByVal lLineColor As Integer, ByVal nLineStyle As enuLineStyle, ByVal nLineWidth As Short)
  ''' <summary>
  ''' The record arguments are Single here rather than Integer, so a caller can pass a position such
  ''' as 12.5, which falls between records 12 and 13.
  ''' </summary>
  Sub PlotPriceLineExEx(ByVal fStartRecord As Single, ByVal fStartValue As Single, ByVal fEndRecord As Single, ByVal fEndValue As Single, _
                        ByVal lLineColor As Integer, ByVal nLineStyle As enuLineStyle, ByVal nLineWidth As Short)
  ''' <summary>
  ''' No point count is passed. The start and end records are the only bounds given for the stretch
  ''' the afValues array covers.
  ''' </summary>
  Sub PlotPriceIndicator(ByVal lStartRecord As Integer, ByVal lEndRecord As Integer, ByRef afValues() As Single, _
                        ByVal lLineColor As Integer, ByVal nLineStyle As enuLineStyle, ByVal lLineWidth As Short)

  ''' <summary>
  ''' Points arrive as two arrays plus an explicit count, nNumValues, rather than relying on the
  ''' array lengths, so the count and the arrays must agree.
  ''' </summary>
  Sub PlotPricePolyLine(ByRef anRecords() As Integer, ByRef afValues() As Single, ByVal nNumValues As Integer, _
                        ByVal lLineColor As Integer, ByVal nLineStyle As enuLineStyle, ByVal lLineWidth As Short)
  ''' <summary>
  ''' This is the fully styled overload. fWidth and fHeight size the text, colour and font arrive
  ''' late-bound as Object instead of typed values, and the font is passed ByRef.
  ''' </summary>
  Sub PlotPriceText(ByVal lRecord As Integer, ByVal fValue As Single, ByVal sText As String, ByVal fWidth As Single, _
                    ByVal fHeight As Single, ByVal oColor As Object, ByRef ofont As Object, ByVal nFormat As enuTextFormat)

  ''' <summary>
  ''' This is the short overload, with only a position and the text. Size, colour, font and format
  ''' are left to the implementation.
  ''' </summary>
  Sub PlotPriceText(ByVal lRecord As Integer, ByVal fValue As Single, ByVal sText As String)


  ''' <summary>
  ''' Draws nNumLines lines in one call. afX and afY are two-dimensional point grids, anNumPoints
  ''' holds each line's point count, and alLineColor, anLineStyle and anLineWidth supply per-line
  ''' styling indexed by line.
  ''' </summary>
  Sub PlotPriceMultiPolyLine(ByRef afX(,) As Single, ByRef afY(,) As Single, _
                             ByRef anBox() As Integer, ByRef anNumPoints() As Integer, ByRef anStyleIndex() As Short, _
                             ByVal nNumLines As Integer, ByRef alLineColor() As Integer, _
                             ByRef anLineStyle() As enuLineStyle, ByRef anLineWidth() As Short)

  ''' <summary>
  ''' Marks one record with a vertical span running from fLow up to fHigh, rather than a line
  ''' between two records.
  ''' </summary>
  Sub PlotPriceVerticalMarker(ByVal lRecords As Integer, ByVal fHigh As Single, ByVal fLow As Single, _
                              ByVal lLineColor As Integer, ByVal nLineStyle As enuLineStyle, ByVal lLineWidth As Short)

  '-------------

  Sub PlotVolumeSignals(ByVal oSignal As IOTSignals)
  ''' <summary>
  ''' Volume-zone counterpart of PlotPriceLine, with the same argument order.
  ''' </summary>
  Sub PlotVolumeLine(ByVal lStartRecord As Integer, ByVal fStartValue As Single, ByVal lEndRecord As Integer, ByVal fEndValue As Single, _
                    ByVal lLineColor As Integer, ByVal nLineStyle As enuLineStyle, ByVal lLineWidth As Short)
  ''' <summary>
  ''' Volume-zone counterpart of PlotPriceIndicator. As there, no count is passed beyond the two
  ''' record bounds.
  ''' </summary>
  Sub PlotVolumeIndicator(ByVal lStartRecord As Integer, ByVal lEndRecord As Integer, ByRef afValues() As Single, _
                        ByVal lLineColor As Integer, ByVal nLineStyle As enuLineStyle, ByVal lLineWidth As Short)
  ''' <summary>
  ''' Volume-zone counterpart of PlotPricePolyLine, using the same two-arrays-plus-count layout.
  ''' </summary>
  Sub PlotVolumePolyLine(ByRef anRecords() As Integer, ByRef afValues() As Single, ByVal nNumValues As Integer, _
                        ByVal lLineColor As Integer, ByVal nLineStyle As enuLineStyle, ByVal lLineWidth As Short)
  ''' <summary>
  ''' Styled volume text, with late-bound colour and a ByRef font, matching the price overload.
  ''' </summary>
  Sub PlotVolumeText(ByVal lRecord As Integer, ByVal fValue As Single, ByVal sText As String, ByVal fWidth As Single, _
                    ByVal fHeight As Single, ByVal oColor As Object, ByRef ofont As Object, ByVal nFormat As enuTextFormat)

   ''' <summary>
   ''' Short volume text overload, taking only a position and the text.
   ''' </summary>
   Sub PlotVolumeText(ByVal lRecord As Integer, ByVal fValue As Single, ByVal sText As String)


  ''' <summary>
  ''' The scale arrays are passed ByRef, so anything this call writes into them is visible to the
  ''' caller and to later Full calls given the same arrays.
  ''' </summary>
  Sub PlotFullSignals(ByVal oSignal As IOTSignals, ByRef afScaleMinValue() As Single, ByRef afScaleMaxValue() As Single)
  ''' <summary>
  ''' Full-zone line, identical to PlotPriceLine apart from the trailing scale arrays.
  ''' </summary>
  Sub PlotFullLine(ByVal lStartRecord As Integer, ByVal fStartValue As Single, ByVal lEndRecord As Integer, ByVal fEndValue As Single, _
                  ByVal lLineColor As Integer, ByVal nLineStyle As enuLineStyle, ByVal lLineWidth As Short, ByRef afScaleMinValue() As Single, ByRef afScaleMaxValue() As Single)
  ''' <summary>
  ''' Full-zone indicator. The argument order matches PlotPriceIndicator, with the scale arrays
  ''' appended.
  ''' </summary>
  Sub PlotFullIndicator(ByVal lStartRecord As Integer, ByVal lEndRecord As Integer, ByRef afValues() As Single, _
                        ByVal lLineColor As Integer, ByVal nLineStyle As enuLineStyle, ByVal nLineWidth As Short, ByRef afScaleMinValue() As Single, ByRef afScaleMaxValue() As Single)
  ''' <summary>
  ''' Full-zone polyline. The point layout matches PlotPricePolyLine, with the scale arrays
  ''' appended.
  ''' </summary>
  Sub PlotFullPolyLine(ByRef anRecords() As Integer, ByRef afValues() As Single, ByVal nNumValues As Integer, _
                        ByVal lLineColor As Integer, ByVal nLineStyle As enuLineStyle, ByVal lLineWidth As Short, ByRef afScaleMinValue() As Single, ByRef afScaleMaxValue() As Single)
  ''' <summary>
  ''' In the styled full-zone text overload, the scale arrays come before the size, colour, font and
  ''' format arguments, unlike the price overload's order.
  ''' </summary>
  Sub PlotFullText(ByVal lRecord As Integer, ByVal fValue As Single, ByVal sText As String, ByRef afScaleMinValue() As Single, ByRef afScaleMaxValue() As Single, ByVal fWidth As Single, _
                    ByVal fHeight As Single, ByVal oColor As Object, ByRef ofont As Object, ByVal nFormat As enuTextFormat)
   ''' <summary>
   ''' Short full-zone text overload: a position, the text and the scale arrays.
   ''' </summary>
   Sub PlotFullText(ByVal lRecord As Integer, ByVal fValue As Single, ByVal sText As String, ByRef afScaleMinValue() As Single, ByRef afScaleMaxValue() As Single)

  ''' <summary>
  ''' fLevel is one baseline value, given separately from the per-record afValues over lStartRecord
  ''' to lEndRecord.
  ''' </summary>
  Sub PlotFullHistogram(ByVal lStartRecord As Integer, ByVal lEndRecord As Integer, ByVal fLevel As Single, _
                        ByRef afValues() As Single, ByVal lLineColor As Integer, ByVal nLineStyle As enuLineStyle, _
                        ByVal nLineWidth As Short, ByRef afScaleMinValue() As Single, ByRef afScaleMaxValue() As Single)

  ''' <summary>
  ''' Takes nothing but the two scale arrays, so no ticks or labels are supplied by the caller.
  ''' </summary>
  Sub PlotFullScaleAuto(ByRef afScaleMinValue() As Single, ByRef afScaleMaxValue() As Single)

  ''' <summary>
  ''' nNumTicks counts the entries used from afValues and asText. bDefaultLabels and lScaleColor are
  ''' passed alongside them in a single call.
  ''' </summary>
  Sub PlotFullScaleCustom(ByVal nNumTicks As Short, ByRef afValues() As Single, ByRef asText() As String, ByRef afScaleMinValue() As Single, _
                          ByRef afScaleMaxValue() As Single, ByVal bDefaultLabels As Boolean, ByVal lScaleColor As Integer)

  ''' <summary>
  ''' Full-zone form of PlotPriceMultiPolyLine, with the same per-line arrays and the scale arrays
  ''' appended.
  ''' </summary>
  Sub PlotFullMultiPolyLine(ByRef afX(,) As Single, ByRef afY(,) As Single, _
                            ByRef anBox() As Integer, ByRef anNumPoints() As Integer, ByRef anStyleIndex() As Short, _
                            ByVal nNumLines As Integer, ByRef alLineColor() As Integer, _
                            ByRef anLineStyle() As enuLineStyle, ByRef anLineWidth() As Short, ByRef afScaleMinValue() As Single, ByRef afScaleMaxValue() As Single)

  ''' <summary>
  ''' Add an engulf rectangle from rectangle start to end records going from the HighValue to LowValue
  ''' </summary>
  ''' <param name="lStartRec"></param>
  ''' <param name="lEndRec"></param>
  ''' <param name="fHighValue"></param>
  ''' <param name="fLowValue"></param>
  ''' <param name="lLineColor"></param>
  ''' <param name="nLineStyle"></param>
  ''' <param name="nLineWidth"></param>
  ''' <remarks></remarks>
  Sub PlotPriceEngulfRect(ByVal lStartRec As Integer, ByVal lEndRec As Integer, _
                          ByVal fHighValue As Single, ByVal fLowValue As Single, ByVal lLineColor As Integer, _
                          ByVal nLineStyle As enuLineStyle, ByVal nLineWidth As Short)


End Interface
