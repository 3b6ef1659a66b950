' Declares the drawing surface that graphs draw on: lines, polylines, shapes, text, bitmaps and
' textures, along with conversions between device and user units. Integer scale values come back
' from CreateScale, GetScale, CreateUserDevScale, CreateUserDevScaleEx and Create3DIdentityScale,
' and they match the nScale parameters of the converters, GetScaleInfo, WithinArea, UserScales and
' DestroyScale. Integer buffer values from CreateBuffer are taken as lHandle by EnableBuffer,
' ClearBuffer, DrawBuffer, DrawBufferEx and DestroyBuffer. Colors, line style, fill, font and
' clipping are held as properties, apart from the per-call arguments.
Option Explicit On

Imports System
Imports System.Runtime.InteropServices
Imports System.ComponentModel
Imports Microsoft.VisualBasic

<Guid("A115FA4F-7660-4B2C-8E6F-90DCC159FBBC")> _
Public Interface IOTPicture
    ''' <summary>
    ''' LineIntoMargin takes exactly the same parameter list as Line, so the two are chosen by name
    ''' alone.
    ''' </summary>
    Sub Line(ByVal nFlags As Short, ByVal fX1 As Single, ByVal fY1 As Single, _
                       ByVal fX2 As Single, ByVal fY2 As Single, _
                       ByVal lColor As Integer)
    Sub LineIntoMargin(ByVal nFlags As Short, ByVal fX1 As Single, ByVal fY1 As Single, _
                       ByVal fX2 As Single, ByVal fY2 As Single, _
                       ByVal lColor As Integer)
    ''' <summary>
    ''' The coordinate arrays are passed ByRef and paired by index, so point i is (afArrXCoord(i),
    ''' afArrYCoord(i)); lNumPoints is passed apart from the arrays' own lengths.
    ''' </summary>
    Sub PolyLine(ByRef afArrXCoord As Single(), ByRef afArrYCoord As Single(), _
                ByVal lNumPoints As Integer, ByVal lColor As Integer)
    Sub PolyLineIntoMargin(ByRef afArrXCoord As Single(), ByRef afArrYCoord As Single(), _
            ByVal lNumPoints As Integer, ByVal lColor As Integer)
    ''' <summary>
    ''' Color and Font are typed Object, so their types are checked only at run time by the
    ''' implementation, not by the compiler.
    ''' </summary>
    Sub Text(ByVal sText As String, ByVal fX As Single, ByVal fY As Single, _
        ByVal Width As Single, ByVal Height As Single, _
        ByVal Color As Object, ByVal Font As Object, _
        ByVal Format As enuTextFormat)
    ''' <summary>
    ''' The Ex variants of TextWidth and TextHeight take an explicit font as Object, while the plain
    ''' ones take only the text.
    ''' </summary>
    Function TextWidth(ByVal sText As String) As Single
    Function TextWidthEx(ByVal sText As String, ByVal oFont As Object) As Single
    Function TextHeight(ByVal sText As String) As Single
    Function TextHeightEx(ByVal sText As String, ByVal oFont As Object) As Single
    Sub DrawSignal(ByVal nSignal As enuSignals, ByVal fX As Single, ByVal fY As Single)
    Sub DrawBitmap(ByVal oPicture As Object, _
                    ByVal fX As Single, ByVal fY As Single, ByVal Width As Single, ByVal Height As Single, _
                    ByVal TransparentColor As Object)
    ''' <summary>
    ''' Each converter works on one axis and takes the scale value it converts under, so the same
    ''' coordinate maps differently for different nScale values.
    ''' </summary>
    Function XDevToUser(ByVal fDevX As Single, ByVal nScale As Integer) As Single
    Function YDevToUser(ByVal fDevY As Single, ByVal nScale As Integer) As Single
    Function XUserToDev(ByVal fUserX As Single, ByVal nScale As Integer) As Single
    Function YUserToDev(ByVal fUserY As Single, ByVal nScale As Integer) As Single
    ''' <summary>
    ''' The point converters write their results through the two ByRef outputs and also return a
    ''' Boolean; bPriceMagnet is given per call, beside the PriceMagnet property.
    ''' </summary>
    Function PointDevToUser(ByVal fDevX As Single, ByVal fDevY As Single, _
         ByRef fUserX As Single, ByRef fUserY As Single, _
         ByVal bPriceMagnet As Boolean, _
         ByVal nScale As Integer) As Boolean
    Function PointUserToDev(ByVal fUserX As Single, ByVal fUserY As Single, _
         ByRef fDevX As Single, ByRef fDevY As Single, _
         ByVal bPriceMagnet As Boolean, _
         ByVal nScale As Integer) As Boolean
    Function PointVisible(ByVal fX As Single, ByVal fY As Single, ByVal nScale As Integer) As Boolean
    Sub Refresh()
    ''' <summary>
    ''' CreateScale returns an Integer built from an origin and an extent inside a chart zone, of
    ''' the same type that the nScale parameters take.
    ''' </summary>
    Function CreateScale(ByVal nGraphZone As enuPCDChartZone, _
            ByVal fOriX As Single, _
            ByVal fOriY As Single, _
            ByVal fExtX As Single, _
            ByVal fExtY As Single) As Integer
    Function SetChartAreaUserScaleFrom(ByVal nGraphZone As enuPCDChartZone, _
                                        ByVal nFromScale As Integer) As Boolean
    Sub DestroyScale(ByVal nScale As Integer)
    ''' <summary>
    ''' GetScaleInfo writes all four results through ByRef parameters, and bUserScale selects which
    ''' set of values is reported.
    ''' </summary>
    Sub GetScaleInfo(ByVal nScale As Integer, ByVal bUserScale As Boolean, _
            ByRef fOriginX As Single, ByRef fOriginY As Single, _
            ByRef fWidth As Single, ByRef fHeight As Single)
    Function GetScale(ByVal nGraphZone As enuPCDChartZone) As Integer
    ''' <summary>
    ''' GraphChange and GraphSelChange take the graph ByRef, while CancelGraph takes it ByVal, so
    ''' only the first two can replace the caller's reference.
    ''' </summary>
    Sub GraphChange(ByRef oGraph As IOTGraph)
    Sub GraphSelChange(ByRef oGraph As IOTGraph)
    Sub CancelGraph(ByVal oGraph As IOTGraph)
    ''' <summary>
    ''' Default settings pass in both directions through a ByRef Object per graph type, and both
    ''' calls return a Boolean.
    ''' </summary>
    Function GetDefaultSettings(ByVal nGraphType As enuGraphType, ByRef oSettings As Object) As Boolean
    Function SetDefaultSettings(ByVal nGraphType As enuGraphType, ByRef oSettings As Object) As Boolean
    Sub Triangle(ByVal fX1 As Single, ByVal fY1 As Single, _
                ByVal fX2 As Single, ByVal fY2 As Single, _
                ByVal fX3 As Single, ByVal fY3 As Single, _
                ByVal lLineColor As Integer, ByVal lFillColor As Integer)
    Sub Polygon(ByRef afArrXCoord As Single(), ByRef afYCoord As Single(), _
                    ByVal lNumPoints As Integer, _
                    ByVal lLineColor As Integer, ByVal lFillColor As Integer)
    ''' <summary>
    ''' Ellipse and Arc take the size of one pixel in user units on each axis, and they write a
    ''' count back through ByRef nCount.
    ''' </summary>
    Sub Ellipse(ByVal fLeft As Single, ByVal fTop As Single, _
                 ByVal fRight As Single, ByVal fBottom As Single, _
                 ByVal lLineColor As Integer, ByVal lFillColor As Integer, _
                 ByVal fXOnePixelInUserScale As Single, ByVal fYOnePixelInUserScale As Single, _
                 ByRef nCount As Integer)
    Sub Arc(ByVal fLeft As Single, ByVal fTop As Single, _
                 ByVal fRight As Single, ByVal fBottom As Single, _
                 ByVal fStartAngle As Single, ByVal fSweepAngle As Single, _
                 ByVal lLineColor As Integer, _
                 ByVal fXOnePixelInUserScale As Single, ByVal fYOnePixelInUserScale As Single, _
                 ByRef nCount As Integer)
    ''' <summary>
    ''' GetPlotArea returns a chart zone for a caption and plot type, ReleasePlotArea takes a zone,
    ''' and PlotCaption is indexed by the same zone type.
    ''' </summary>
    Function GetPlotArea(ByVal sCaption As String, ByVal nPlotType As enuPlotType) As enuPCDChartZone
    Sub ReleasePlotArea(ByVal nPlotArea As enuPCDChartZone)
    ''' <summary>
    ''' anArrColors is passed ByRef beside the two coordinate arrays, with one count, lNumPoints,
    ''' for all three.
    ''' </summary>
    Sub PolyLineWithColors(ByRef afArrXCoord As Single(), ByRef afYCoord As Single(), _
                    ByVal lNumPoints As Integer, ByRef anArrColors As Integer())
    Sub VerticalMarker(ByVal nFlags As Short, ByVal fX1 As Single, ByVal fY1 As Single, _
                       ByVal fX2 As Single, ByVal fY2 As Single, _
                       ByVal lColor As Integer)
    Sub ClipText(ByVal fX As Single, ByVal fY As Single, _
            ByVal nOption As Integer, _
            ByVal fLeft As Single, ByVal fRight As Single, _
            ByVal fTop As Single, ByVal fBottom As Single, _
            ByVal sText As String, _
            ByVal lColor As Integer, ByRef oFont As Object)
    ''' <summary>
    ''' Clip mixes unit systems in one call: a point in user units, plus a size in device units and
    ''' pixel offsets.
    ''' </summary>
    Function Clip(ByVal nChartZone As enuPCDChartZone, _
                    ByVal fUserX As Single, ByVal fUserY As Single, _
                    ByVal fDevWidth As Single, ByVal fDevHeight As Single, _
                    ByVal fHPixelOffset As Single, ByVal fVPixelOffset As Single) As Boolean

    Property PriceScalePosition() As enuPriceScalePosition

    ''' <summary>
    ''' PlotCaption is the Default property, so picture(zone) reads or writes a caption without
    ''' naming the property.
    ''' </summary>
    Default Property [PlotCaption](ByVal nPlotArea As enuPCDChartZone) As String
    Property CurrentX() As Single
    Property CurrentY() As Single
    Property DrawMode() As enuPCDDrawMode
    Property LineStyle() As enuLineStyle
    Property LineWidth() As Short
    Property TextAlign() As Integer
    Property FillColor() As Integer
    Property FillStyle() As enuFillStyle
    Property BackColor() As Integer
    Property ForeColor() As Integer
    Property hDC() As Integer
    ReadOnly Property hWnd() As Integer
    Property DrawScale() As Integer
    Function GetGraphFont() As Object
    Sub SetGraphFont(ByVal oFont As Object)
    Property MousePointer() As Integer
    ''' <summary>
    ''' Palette is a parameterized property, indexed by palette slot, that reads and writes an
    ''' Integer color.
    ''' </summary>
    Property Palette(ByVal nPaletteIndex As enuPCDPalette) As Integer
    Property PriceMagnet() As Boolean
    Property UseClip() As Boolean
    ReadOnly Property LeftTBO() As Integer
    ReadOnly Property RightTBO() As Integer
    ''' <summary>
    ''' LoadTexture returns an Integer of the type Texture takes as lTextureId; Texture then takes
    ''' its coordinates in three groups: the TU/TV pairs, an offset pair, and a target X, Y, width
    ''' and height.
    ''' </summary>
    Function LoadTexture(ByVal sPath As String, ByVal nBitmapPixelSize As Short, _
                        ByVal lTransparentColor As Integer) As Integer
    Sub Texture(ByVal lTextureId As Integer, ByVal lColor As Integer, _
                ByVal fTU1 As Single, ByVal fTV1 As Single, ByVal fTU2 As Single, ByVal fTV2 As Single, _
                ByVal fOffsetX As Single, ByVal fOffsetY As Single, _
                ByVal fX As Single, ByVal fY As Single, ByVal fWidth As Single, ByVal fHeight As Single)
    ''' <summary>
    ''' CreateBuffer returns an Integer tied to a graph, a z-order and a description, of the type
    ''' the other buffer calls take as lHandle.
    ''' </summary>
    Function CreateBuffer(ByVal oGraph As IOTGraph, ByVal lZOrder As enuZOrder, _
                          ByVal sDescription As String) As Integer
    Sub DestroyBuffer(ByVal lHandle As Integer)
    Sub EnableBuffer(ByVal lHandle As Integer, ByVal bEnable As Boolean, ByVal lScale As Integer)
    Sub ClearBuffer(ByVal lHandle As Integer)
    Sub DrawBuffer(ByVal lHandle As Integer)
    ''' <summary>
    ''' DrawBufferEx takes a start and a count each for vertices, lines and arcs, where DrawBuffer
    ''' takes only the handle.
    ''' </summary>
    Sub DrawBufferEx(ByVal lHandle As Integer, ByVal lDrawStartVertex As Integer, ByVal lDrawNumVertices As Integer, ByVal lDrawStartLine As Integer, ByVal lDrawNumLines As Integer, ByVal nDrawStartArc As Integer, ByVal nDrawNumArcs As Integer)
    ''' <summary>
    ''' CreateUserDevScaleEx adds bLog ahead of the same eight arguments as this call: device origin
    ''' and size first, then user origin and size.
    ''' </summary>
    Function CreateUserDevScale(ByVal fDevX As Single, ByVal fDevY As Single, ByVal fDevWidth As Single, ByVal fDevHeight As Single, ByVal fUserX As Single, ByVal fUserY As Single, ByVal fUserWidth As Single, ByVal fUserHeight As Single) As Integer
    Function CreateUserDevScaleEx(ByVal bLog As Boolean, ByVal fDevX As Single, ByVal fDevY As Single, ByVal fDevWidth As Single, ByVal fDevHeight As Single, ByVal fUserX As Single, ByVal fUserY As Single, ByVal fUserWidth As Single, ByVal fUserHeight As Single) As Integer
    Function Create3DIdentityScale() As Integer
    Function WithinArea(ByVal nScale As Integer, ByVal fX As Single, ByVal fY As Single, ByVal bIncludeBorder As Boolean) As Boolean
    ''' <summary>
    ''' UserScales is read-only and parameterized by scale value, and it returns a TypeUserScale.
    ''' </summary>
    ReadOnly Property UserScales(ByVal nScale As Integer) As TypeUserScale
    ''' <summary>
    ''' The adjusted point comes back only through the two ByRef outputs, and the Boolean chooses
    ''' the direction of the conversion.
    ''' </summary>
    Sub ScaleScreenCoordinates(ByVal bConvertToMonitorCoordinates As Boolean, _
                                ByVal fX As Single, ByVal fY As Single, _
                                ByRef fXAdjusted As Single, ByRef fYAdjusted As Single)
    Sub AsyncSetFocus(ByVal lWndLostFocus As Integer)
    Sub SetCrossHairs(ByVal bVisible As Boolean, ByVal lX As Integer)
    Property BufferDrawing() As Boolean

    ''' <summary>
    ''' oCallerPlot is ByRef, so RecalcChart can replace the caller's plot reference.
    ''' </summary>
    Sub RecalcChart(ByVal nRecalc As enuRecalcChart, ByRef oCallerPlot As IOTSystemPlotEx)
    ReadOnly Property API() As Boolean
    ReadOnly Property OnePixelSizeX() As Single
    ReadOnly Property OnePixelSizeY() As Single
End Interface
