''' <summary>
''' The drawing members of IOTPicture that the graphs and plots on the chart use. The chart draws
''' through its own picture (010 CGDIPlus); a scale a graph names is a chart area, which the chart
''' turns into the picture's scale of that area.
''' </summary>
Partial Public Class CChart

    ' The picture's scale of each area that a graph or plot has drawn in.
    Private manAreaScales() As Integer

    ''' <summary>
    ''' The picture's scale that maps an area's user coordinates onto its place on the picture,
    ''' made (or made again after a new layout) from the area's scales.
    ''' </summary>
    Friend Function PictureScaleOf(ByVal nArea As enuChartArea) As Integer
        ' Area zero gets picture scale 0. Price and volume reuse the chart's own bar and volume
        ' scales when those are set. Every other area, and price or volume while its scale is
        ' still 0, gets a per-area scale from manAreaScales, made on first request.
        Select Case nArea
            Case enuChartArea.enuChartAreaZMin
                Return 0
            Case enuChartArea.enuChartAreaPrice
                ' When mlBarScale is 0, the Select ends and price falls through to the per-area
                ' cache below, the same as any other area.
                If mlBarScale <> 0 Then Return mlBarScale
            Case enuChartArea.enuChartAreaVolume
                If mlVolumeScale <> 0 Then Return mlVolumeScale
        End Select
        ' The cache is made on first use with one slot per chart area, indexed by the area number.
        If manAreaScales Is Nothing Then ReDim manAreaScales(enuChartArea.enuChartAreaNumAreas - 1)
        ' An area outside the cache gets 0, the same value area zero gets, and no scale is made
        ' for it.
        If nArea < 0 OrElse nArea >= manAreaScales.Length Then Return 0
        ' A slot holding 0 means no scale has been made yet. DestroyAreaScales and
        ' SetChartAreaUserScaleFrom put 0 back, so the next call rebuilds the scale from the
        ' current matScales entry.
        If manAreaScales(nArea) = 0 Then
            With matScales(nArea)
                ' The device origin is moved to the area's bottom and the height is negated, so
                ' user Y grows upward. Example: device top 100 and height 50 give origin 150 and
                ' height -50, so the user origin lands at y 150. The area's log flag is passed
                ' along.
                manAreaScales(nArea) = moPicture.CreateUserDevScaleEx(.bLogScale, .tDevScale.fOriginX, .tDevScale.fOriginY + .tDevScale.fHeight, .tDevScale.fWidth, -.tDevScale.fHeight, .tUserScale.fOriginX, .tUserScale.fOriginY, .tUserScale.fWidth, .tUserScale.fHeight)
            End With
        End If
        Return manAreaScales(nArea)
    End Function

    ''' <summary>
    ''' The areas' picture scales are made again from the next layout.
    ''' </summary>
    Private Sub DestroyAreaScales()
        ' There is nothing to release before any scale has been made, or without a picture.
        If manAreaScales Is Nothing OrElse moPicture Is Nothing Then Exit Sub
        For i As Integer = 0 To manAreaScales.Length - 1
            ' Each scale that was made is released on the picture before its slot is zeroed, so
            ' PictureScaleOf makes a new one from the next layout's matScales.
            If manAreaScales(i) <> 0 Then moPicture.DestroyScale(manAreaScales(i))
            manAreaScales(i) = 0
        Next
    End Sub

    ''' <summary>
    ''' Like most drawing members below, this passes its arguments straight to the chart's picture
    ''' without converting them.
    ''' </summary>
    Private Sub IOTPicture_Line(ByVal nFlags As Short, ByVal fX1 As Single, ByVal fY1 As Single, ByVal fX2 As Single, ByVal fY2 As Single, ByVal lColor As Integer) Implements IOTPicture.Line
        moPicture.Line(nFlags, fX1, fY1, fX2, fY2, lColor)
    End Sub

    Private Sub IOTPicture_LineIntoMargin(ByVal nFlags As Short, ByVal fX1 As Single, ByVal fY1 As Single, ByVal fX2 As Single, ByVal fY2 As Single, ByVal lColor As Integer) Implements IOTPicture.LineIntoMargin
        moPicture.LineIntoMargin(nFlags, fX1, fY1, fX2, fY2, lColor)
    End Sub

    Private Sub IOTPicture_PolyLine(ByRef afArrXCoord() As Single, ByRef afArrYCoord() As Single, ByVal lNumPoints As Integer, ByVal lColor As Integer) Implements IOTPicture.PolyLine
        moPicture.PolyLine(afArrXCoord, afArrYCoord, lNumPoints, lColor)
    End Sub

    Private Sub IOTPicture_PolyLineIntoMargin(ByRef afArrXCoord() As Single, ByRef afArrYCoord() As Single, ByVal lNumPoints As Integer, ByVal lColor As Integer) Implements IOTPicture.PolyLineIntoMargin
        moPicture.PolyLineIntoMargin(afArrXCoord, afArrYCoord, lNumPoints, lColor)
    End Sub

    Private Sub IOTPicture_PolyLineWithColors(ByRef afArrXCoord() As Single, ByRef afYCoord() As Single, ByVal lNumPoints As Integer, ByRef anArrColors() As Integer) Implements IOTPicture.PolyLineWithColors
        moPicture.PolyLineWithColors(afArrXCoord, afYCoord, lNumPoints, anArrColors)
    End Sub

    Private Sub IOTPicture_Polygon(ByRef afArrXCoord() As Single, ByRef afYCoord() As Single, ByVal lNumPoints As Integer, ByVal lLineColor As Integer, ByVal lFillColor As Integer) Implements IOTPicture.Polygon
        moPicture.Polygon(afArrXCoord, afYCoord, lNumPoints, lLineColor, lFillColor)
    End Sub

    Private Sub IOTPicture_Triangle(ByVal fX1 As Single, ByVal fY1 As Single, ByVal fX2 As Single, ByVal fY2 As Single, ByVal fX3 As Single, ByVal fY3 As Single, ByVal lLineColor As Integer, ByVal lFillColor As Integer) Implements IOTPicture.Triangle
        moPicture.Triangle(fX1, fY1, fX2, fY2, fX3, fY3, lLineColor, lFillColor)
    End Sub

    Private Sub IOTPicture_Ellipse(ByVal fLeft As Single, ByVal fTop As Single, ByVal fRight As Single, ByVal fBottom As Single, ByVal lLineColor As Integer, ByVal lFillColor As Integer, ByVal fXOnePixelInUserScale As Single, ByVal fYOnePixelInUserScale As Single, ByRef nCount As Integer) Implements IOTPicture.Ellipse
        moPicture.Ellipse(fLeft, fTop, fRight, fBottom, lLineColor, lFillColor, fXOnePixelInUserScale, fYOnePixelInUserScale, nCount)
    End Sub

    Private Sub IOTPicture_Arc(ByVal fLeft As Single, ByVal fTop As Single, ByVal fRight As Single, ByVal fBottom As Single, ByVal fStartAngle As Single, ByVal fSweepAngle As Single, ByVal lLineColor As Integer, ByVal fXOnePixelInUserScale As Single, ByVal fYOnePixelInUserScale As Single, ByRef nCount As Integer) Implements IOTPicture.Arc
        moPicture.Arc(fLeft, fTop, fRight, fBottom, fStartAngle, fSweepAngle, lLineColor, fXOnePixelInUserScale, fYOnePixelInUserScale, nCount)
    End Sub

    Private Sub IOTPicture_VerticalMarker(ByVal nFlags As Short, ByVal fX1 As Single, ByVal fY1 As Single, ByVal fX2 As Single, ByVal fY2 As Single, ByVal lColor As Integer) Implements IOTPicture.VerticalMarker
        moPicture.VerticalMarker(nFlags, fX1, fY1, fX2, fY2, lColor)
    End Sub

    Private Sub IOTPicture_Text(ByVal sText As String, ByVal fX As Single, ByVal fY As Single, ByVal Width As Single, ByVal Height As Single, ByVal Color As Object, ByVal Font As Object, ByVal Format As enuTextFormat) Implements IOTPicture.Text
        ' A null font falls back to the chart's own moFont, so a graph can draw text without
        ' holding a font.
        moPicture.Text(sText, fX, fY, Width, Height, Color, If(Font, CObj(moFont)), Format)
    End Sub

    Private Sub IOTPicture_ClipText(ByVal fX As Single, ByVal fY As Single, ByVal nOption As Integer, ByVal fLeft As Single, ByVal fRight As Single, ByVal fTop As Single, ByVal fBottom As Single, ByVal sText As String, ByVal lColor As Integer, ByRef oFont As Object) Implements IOTPicture.ClipText
        moPicture.ClipText(fX, fY, nOption, fLeft, fRight, fTop, fBottom, sText, lColor, oFont)
    End Sub

    Private Function IOTPicture_TextHeight(ByVal sText As String) As Single Implements IOTPicture.TextHeight
        ' With no picture the text height is 0, so callers can measure before a picture exists.
        If moPicture Is Nothing Then Return 0
        Return moPicture.TextHeight(sText)
    End Function

    Private Sub IOTPicture_DrawSignal(ByVal nSignal As enuSignals, ByVal fX As Single, ByVal fY As Single) Implements IOTPicture.DrawSignal
        moPicture.DrawSignal(nSignal, fX, fY)
    End Sub

    Private Function IOTPicture_LoadTexture(ByVal sPath As String, ByVal nBitmapPixelSize As Short, ByVal lTransparentColor As Integer) As Integer Implements IOTPicture.LoadTexture
        ' The texture id comes from the picture and is handed back unchanged for use in
        ' IOTPicture_Texture.
        Return moPicture.LoadTexture(sPath, nBitmapPixelSize, lTransparentColor)
    End Function

    Private Sub IOTPicture_Texture(ByVal lTextureId As Integer, ByVal lColor As Integer, ByVal fTU1 As Single, ByVal fTV1 As Single, ByVal fTU2 As Single, ByVal fTV2 As Single, ByVal fOffsetX As Single, ByVal fOffsetY As Single, ByVal fX As Single, ByVal fY As Single, ByVal fWidth As Single, ByVal fHeight As Single) Implements IOTPicture.Texture
        moPicture.Texture(lTextureId, lColor, fTU1, fTV1, fTU2, fTV2, fOffsetX, fOffsetY, fX, fY, fWidth, fHeight)
    End Sub

    Private Function IOTPicture_CreateBuffer(ByVal oGraph As IOTGraph, ByVal lZOrder As enuZOrder, ByVal sDescription As String) As Integer Implements IOTPicture.CreateBuffer
        Return moPicture.CreateBuffer(oGraph, lZOrder, sDescription)
    End Function

    Private Sub IOTPicture_DestroyBuffer(ByVal lHandle As Integer) Implements IOTPicture.DestroyBuffer
        ' Does nothing when there is no picture.
        If moPicture IsNot Nothing Then moPicture.DestroyBuffer(lHandle)
    End Sub

    Private Sub IOTPicture_ClearBuffer(ByVal lHandle As Integer) Implements IOTPicture.ClearBuffer
        moPicture.ClearBuffer(lHandle)
    End Sub

    ''' <summary>
    ''' A graph draws into its buffer in one of the chart's areas (lScale); the buffer is given the
    ''' picture's scale of that area.
    ''' </summary>
    Private Sub IOTPicture_EnableBuffer(ByVal lHandle As Integer, ByVal bEnable As Boolean, ByVal lScale As Integer) Implements IOTPicture.EnableBuffer
        ' lScale arrives as a chart area number, not a picture scale. PictureScaleOf turns it into
        ' the picture's scale, making that scale if it does not exist yet.
        moPicture.EnableBuffer(lHandle, bEnable, PictureScaleOf(CType(lScale, enuChartArea)))
    End Sub

    Private Sub IOTPicture_DrawBuffer(ByVal lHandle As Integer) Implements IOTPicture.DrawBuffer
        moPicture.DrawBuffer(lHandle)
    End Sub

    Private Sub IOTPicture_DrawBufferEx(ByVal lHandle As Integer, ByVal lDrawStartVertex As Integer, ByVal lDrawNumVertices As Integer, ByVal lDrawStartLine As Integer, ByVal lDrawNumLines As Integer, ByVal nDrawStartArc As Integer, ByVal nDrawNumArcs As Integer) Implements IOTPicture.DrawBufferEx
        ' The start and count pairs select a sub-range of the buffer's vertices, lines and arcs.
        ' DrawChart uses this with running totals per record.
        moPicture.DrawBufferEx(lHandle, lDrawStartVertex, lDrawNumVertices, lDrawStartLine, lDrawNumLines, nDrawStartArc, nDrawNumArcs)
    End Sub

    Private Function IOTPicture_CreateUserDevScale(ByVal fDevX As Single, ByVal fDevY As Single, ByVal fDevWidth As Single, ByVal fDevHeight As Single, ByVal fUserX As Single, ByVal fUserY As Single, ByVal fUserWidth As Single, ByVal fUserHeight As Single) As Integer Implements IOTPicture.CreateUserDevScale
        ' Scales made here are not stored in manAreaScales, so DestroyAreaScales never releases
        ' them.
        Return moPicture.CreateUserDevScale(fDevX, fDevY, fDevWidth, fDevHeight, fUserX, fUserY, fUserWidth, fUserHeight)
    End Function

    Private Function IOTPicture_CreateUserDevScaleEx(ByVal bLog As Boolean, ByVal fDevX As Single, ByVal fDevY As Single, ByVal fDevWidth As Single, ByVal fDevHeight As Single, ByVal fUserX As Single, ByVal fUserY As Single, ByVal fUserWidth As Single, ByVal fUserHeight As Single) As Integer Implements IOTPicture.CreateUserDevScaleEx
        Return moPicture.CreateUserDevScaleEx(bLog, fDevX, fDevY, fDevWidth, fDevHeight, fUserX, fUserY, fUserWidth, fUserHeight)
    End Function

    ''' <summary>
    ''' A scale over the device place of a zone's area with the user extents given.
    ''' </summary>
    Private Function IOTPicture_CreateScale(ByVal nGraphZone As enuPCDChartZone, ByVal fOriX As Single, ByVal fOriY As Single, ByVal fExtX As Single, ByVal fExtY As Single) As Integer Implements IOTPicture.CreateScale
        ' The zone is first mapped to an area. The area's device place is flipped the same way as
        ' in PictureScaleOf, and the caller's user extents are used instead of the area's. The
        ' scale is linear, because the non-Ex call carries no log flag.
        With matScales(IOTPicture_GetScale(nGraphZone)).tDevScale
            Return moPicture.CreateUserDevScale(.fOriginX, .fOriginY + .fHeight, .fWidth, -.fHeight, fOriX, fOriY, fExtX, fExtY)
        End With
    End Function

    ''' <summary>
    ''' Gives a zone's area the user scale of another area.
    ''' </summary>
    Private Function IOTPicture_SetChartAreaUserScaleFrom(ByVal nGraphZone As enuPCDChartZone, ByVal nFromScale As Integer) As Boolean Implements IOTPicture.SetChartAreaUserScaleFrom
        Dim nArea As Integer = IOTPicture_GetScale(nGraphZone)
        ' A source outside matScales returns False and leaves the target area unchanged.
        If nFromScale < 0 OrElse nFromScale >= matScales.Length Then Return False
        ' Both the user extents and the log flag are copied, so the target area maps values
        ' exactly as the source does.
        matScales(nArea).tUserScale = matScales(nFromScale).tUserScale
        matScales(nArea).bLogScale = matScales(nFromScale).bLogScale
        ' The target's cached picture scale is released so the next PictureScaleOf rebuilds it
        ' from the copied settings. Price and volume still return mlBarScale or mlVolumeScale
        ' while those are non-zero.
        If manAreaScales IsNot Nothing AndAlso manAreaScales(nArea) <> 0 Then
            moPicture.DestroyScale(manAreaScales(nArea))
            manAreaScales(nArea) = 0
        End If
        Return True
    End Function

    Private Sub IOTPicture_DestroyScale(ByVal nScale As Integer) Implements IOTPicture.DestroyScale
        If moPicture IsNot Nothing Then moPicture.DestroyScale(nScale)
    End Sub

    Private ReadOnly Property IOTPicture_UserScales(ByVal nScale As Integer) As TypeUserScale Implements IOTPicture.UserScales
        Get
            ' Returns the area's matScales record, indexed directly by nScale with no range check
            ' here.
            Return matScales(nScale)
        End Get
    End Property

    ''' <summary>
    ''' True when the device point lies in the area (on its edge too when bIncludeBorder).
    ''' </summary>
    Friend Function WithinArea(ByVal nScale As Integer, ByVal fX As Single, ByVal fY As Single, ByVal bIncludeBorder As Boolean) As Boolean Implements IOTPicture.WithinArea
        Dim fLeft, fTop, fRight, fBottom As Single
        ' The area's device bounds are compared with the point, which is taken to be in device
        ' units.
        GetAreaCoordinates(CType(nScale, enuChartArea), fLeft, fTop, fRight, fBottom)
        If bIncludeBorder Then
            ' Edges count as inside here. Example: with left 10 and right 20, x = 10 is inside
            ' only with bIncludeBorder. All four comparisons are evaluated, because And does not
            ' short-circuit.
            Return fX >= fLeft And fX <= fRight And fY >= fTop And fY <= fBottom
        End If
        Return fX > fLeft And fX < fRight And fY > fTop And fY < fBottom
    End Function

    Private ReadOnly Property IOTPicture_API() As Boolean Implements IOTPicture.API
        Get
            ' Reports True when there is no picture.
            If moPicture Is Nothing Then Return True
            Return moPicture.API
        End Get
    End Property

    Private ReadOnly Property IOTPicture_OnePixelSizeX() As Single Implements IOTPicture.OnePixelSizeX
        Get
            ' Returns the stored size of one pixel in user units; it is not recomputed here.
            Return mfOnePixelSizeX
        End Get
    End Property

    Private ReadOnly Property IOTPicture_OnePixelSizeY() As Single Implements IOTPicture.OnePixelSizeY
        Get
            Return mfOnePixelSizeY
        End Get
    End Property

    Private Function IOTPicture_Clip(ByVal nChartZone As enuPCDChartZone, ByVal fUserX As Single, ByVal fUserY As Single, ByVal fDevWidth As Single, ByVal fDevHeight As Single, ByVal fHPixelOffset As Single, ByVal fVPixelOffset As Single) As Boolean Implements IOTPicture.Clip
        Dim fDevX, fDevY As Single
        Dim fLeft, fTop, fRight, fBottom As Single
        ' The zone becomes the chart area whose scale and bounds the test uses.
        Dim nArea As enuChartArea = CType(IOTPicture_GetScale(nChartZone), enuChartArea)
        ' True when the text box at the user point (moved by the offsets) reaches out of the area.
        ConvertCoordinates(nArea, True, fUserX, fUserY, fDevX, fDevY)
        ' The offsets are added after conversion, so they are in device pixels and not in user
        ' units.
        fDevX += fHPixelOffset
        fDevY += fVPixelOffset
        GetAreaCoordinates(nArea, fLeft, fTop, fRight, fBottom)
        ' True when any side of the box lies outside the area. The box runs from the shifted point
        ' over fDevWidth and fDevHeight. Example: left 0, right 100, fDevX 90 and width 20 reach
        ' 110, which is past 100, so it returns True.
        Return fDevX < fLeft Or fDevX + fDevWidth > fRight Or fDevY < fTop Or fDevY + fDevHeight > fBottom
    End Function

End Class
