Imports System.IO
Imports VTBase80

''' <summary>
''' A trend line drawn on a chart: a segment between two points, a ray from the first through the
''' second, a full line through both, or a horizontal support/resistance line at the first point's
''' price. Points are in the chart's user units (X the bar's TBO, Y the price) on the graph's scale
''' (GraphScale); the line goes into the graph's own buffer of the chart picture (IOTPicture).
''' Placed with the mouse: the button down gives the first point, moving and letting go the second.
''' GetSettings gives the line as bytes that the chart saves with it, SetSettings puts it back.
''' </summary>
<ComClass(CDrawTrendlineClassId, CDrawTrendlineInterfaceId)>
Public Class CDrawTrendline
    Implements IOTGraph, IComparable

    Private Const SETTINGS_VERSION As Integer = 1
    Private Shared mnNextOrder As Integer

    Protected moPicture As IOTPicture
    Protected moGraphManager As IOTGraphManager
    Protected moDP As IOTDP
    Protected mnBuffer As Integer
    Private mnScale As Integer
    Private ReadOnly mnOrder As Integer
    Private mnType As enuGraphType = enuGraphType.enuGraphTypeSegment
    Protected mfX1, mfY1, mfX2, mfY2 As Single
    Private mnPointsPlaced As Integer
    Private mbPlacing As Boolean
    Private mnColor As Integer = &HFF0000
    Private mnLineStyle As enuLineStyle = enuLineStyle.enuLineStyleSolid
    Private mbSelected As Boolean
    Private mbDirty As Boolean
    Private moTag As Object
    ' The alert (037's alert manager) set from this line; 0 while none is.
    Private mnAlertID As Integer
    ' A graph of one point (a text, a signal) is placed by one click and draws no line.
    Protected mbOnePoint As Boolean

    Public Sub New()
        mnNextOrder += 1
        mnOrder = mnNextOrder
    End Sub

    ''' <summary>
    ''' Segment, ray, full line or support/resistance (enuGraphTypeSegment, Ray, Line, Support).
    ''' </summary>
    Public Property LineType() As enuGraphType
        Get
            Return mnType
        End Get
        Set(ByVal Value As enuGraphType)
            mnType = Value
            mbDirty = True
        End Set
    End Property

    ''' <summary>
    ''' The colour as &amp;HBBGGRR.
    ''' </summary>
    Public Property Color() As Integer
        Get
            Return mnColor
        End Get
        Set(ByVal Value As Integer)
            mnColor = Value
            mbDirty = True
        End Set
    End Property

    Public Property LineStyle() As enuLineStyle
        Get
            Return mnLineStyle
        End Get
        Set(ByVal Value As enuLineStyle)
            mnLineStyle = Value
            mbDirty = True
        End Set
    End Property

    ''' <summary>
    ''' Places both points at once (user units).
    ''' </summary>
    Public Sub SetPoints(ByVal fX1 As Single, ByVal fY1 As Single, ByVal fX2 As Single, ByVal fY2 As Single)
        mfX1 = fX1 : mfY1 = fY1 : mfX2 = fX2 : mfY2 = fY2
        mnPointsPlaced = 2
        mbDirty = True
    End Sub

    ''' <summary>
    ''' The line's price at a bar (TBO): its own price for support/resistance, otherwise on the line
    ''' through both points.
    ''' </summary>
    Public Function PriceAt(ByVal fX As Single) As Single
        If LineKind() = enuGraphType.enuGraphTypeSupport OrElse mfX2 = mfX1 Then Return mfY1
        Return mfY1 + (mfY2 - mfY1) * (fX - mfX1) / (mfX2 - mfX1)
    End Function

    ''' <summary>
    ''' The device rectangle and the records to draw: a ray and a full line reach the first and last
    ''' record given (nStartRec, nEndRec), else the data's first and last bar, else end at the points.
    ''' </summary>
    Private Sub Draw(ByVal Ori_X As Single, ByVal Ori_Y As Single, ByVal Width As Single, ByVal Height As Single, ByVal nStartRec As Integer, ByVal nEndRec As Integer) Implements IOTGraph.Draw
        Dim sNativeInfo As String = String.Empty

        Try
            If moPicture Is Nothing Then Exit Sub
            moPicture.ClearBuffer(mnBuffer)
            If mnPointsPlaced = 0 Then Exit Sub

            Dim fFirst As Single = Math.Min(mfX1, mfX2)
            Dim fLast As Single = Math.Max(mfX1, mfX2)
            If nStartRec >= 0 AndAlso nEndRec >= nStartRec Then
                fFirst = nStartRec : fLast = nEndRec
            ElseIf moDP IsNot Nothing AndAlso moDP.NumRec > 0 Then
                fFirst = moDP.TBO(0) : fLast = moDP.TBO(moDP.NumRec - 1)
            End If

            Dim fFromX As Single = mfX1
            Dim fToX As Single = mfX2
            Select Case LineKind()
                Case enuGraphType.enuGraphTypeSupport, enuGraphType.enuGraphTypeLine
                    fFromX = fFirst : fToX = fLast
                Case enuGraphType.enuGraphTypeRay
                    fToX = If(mfX2 >= mfX1, Math.Max(fLast, mfX2), Math.Min(fFirst, mfX2))
            End Select

            Dim bBuffered As Boolean = moPicture.BufferDrawing
            moPicture.BufferDrawing = True
            moPicture.EnableBuffer(mnBuffer, True, mnScale)
            Dim nStyle As enuLineStyle = moPicture.LineStyle
            moPicture.LineStyle = mnLineStyle
            If Not mbOnePoint Then moPicture.Line(0, fFromX, PriceAt(fFromX), fToX, PriceAt(fToX), If(mbSelected, SELECTEDCOLOR, mnColor))
            DrawMarks(Math.Max(fLast, Math.Max(mfX1, mfX2)), If(mbSelected, SELECTEDCOLOR, mnColor))
            moPicture.LineStyle = nStyle
            moPicture.EnableBuffer(mnBuffer, False, 0)
            moPicture.BufferDrawing = bBuffered
            moPicture.DrawBuffer(mnBuffer)
            mbDirty = False
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    ''' <summary>
    ''' The line an alert line is drawn as: a support/resistance line, a full line, a ray or a segment.
    ''' </summary>
    Private Function LineKind() As enuGraphType
        Select Case mnType
            Case enuGraphType.GRAPHTYPE_ALERT_LINE
                Return enuGraphType.enuGraphTypeSupport
            Case enuGraphType.GRAPHTYPE_ALERT_TRENDLINE
                Return enuGraphType.enuGraphTypeLine
            Case enuGraphType.GRAPHTYPE_ALERT_RAY
                Return enuGraphType.enuGraphTypeRay
        End Select
        Return mnType
    End Function

    ''' <summary>
    ''' What a kind of trend line draws besides the line, into the same buffer, in its colour (the
    ''' selection's while selected), up to the bar fLastX.
    ''' </summary>
    Protected Overridable Sub DrawMarks(ByVal fLastX As Single, ByVal nColor As Integer)
    End Sub

    ''' <summary>
    ''' True when the point (user units) is within a few pixels of the line (of the point of a
    ''' one-point graph). A picture that does not convert to pixels (a bare CGDIPlus, not a chart)
    ''' has no hits.
    ''' </summary>
    Protected Overridable Function HitTest(ByVal fX As Single, ByVal fY As Single) As Boolean
        If moPicture Is Nothing OrElse mnPointsPlaced < 2 Then Return False
        Dim fDevX, fDevY, fLineX, fLineY As Single
        Try
            moPicture.PointUserToDev(fX, fY, fDevX, fDevY, False, mnScale)
        Catch ex As NotImplementedException
            Return False
        End Try
        If mbOnePoint Then
            moPicture.PointUserToDev(mfX1, mfY1, fLineX, fLineY, False, mnScale)
            Return Math.Abs(fDevX - fLineX) <= 8 AndAlso Math.Abs(fDevY - fLineY) <= 8
        End If
        Dim bBetween As Boolean = fX >= Math.Min(mfX1, mfX2) - 1 AndAlso fX <= Math.Max(mfX1, mfX2) + 1
        If Not bBetween AndAlso Array.IndexOf(New enuGraphType() {enuGraphType.enuGraphTypeLine, enuGraphType.enuGraphTypeRay, enuGraphType.enuGraphTypeSupport}, LineKind()) < 0 Then Return False
        moPicture.PointUserToDev(fX, PriceAt(fX), fLineX, fLineY, False, mnScale)
        Return Math.Abs(fDevY - fLineY) <= 4
    End Function

    Private Sub Initialize(ByVal oPicture As IOTPicture, ByVal oGraphManager As IOTGraphManager, ByVal oDP As IOTDP) Implements IOTGraph.Initialize
        moPicture = oPicture
        moGraphManager = oGraphManager
        If oDP IsNot Nothing Then moDP = oDP
        mnBuffer = moPicture.CreateBuffer(Me, enuZOrder.enuZOrderFront, TL("Trendline"))
        OnInitialize()
    End Sub

    Protected Overridable Sub OnInitialize()
    End Sub

    Private Sub Terminate() Implements IOTGraph.Terminate
        If moPicture IsNot Nothing AndAlso mnBuffer > 0 Then moPicture.DestroyBuffer(mnBuffer)
        mnBuffer = 0
        moPicture = Nothing
        moGraphManager = Nothing
    End Sub

    ''' <summary>
    ''' While the line is not placed: the left button puts both points down, and the second follows
    ''' the mouse until the button is let go.
    ''' </summary>
    Private Function MouseDown(ByVal nButton As enuMouseButtons, ByVal nShift As enuKeyMasks, ByVal fX As Single, ByVal fY As Single, ByVal Ori_X As Single, ByVal Ori_Y As Single, ByVal Width As Single, ByVal Height As Single) As Boolean Implements IOTGraph.MouseDown
        ' A placed line takes the click that hits it (the chart selects it).
        If mnPointsPlaced = 2 Then Return HitTest(fX, fY)
        If nButton <> enuMouseButtons.enuLeftButton Then Return False
        mfX1 = fX : mfY1 = fY : mfX2 = fX : mfY2 = fY
        mnPointsPlaced = If(mbOnePoint, 2, 1)
        mbPlacing = Not mbOnePoint
        mbDirty = True
        Return True
    End Function

    Private Function MouseMove(ByVal nButton As enuMouseButtons, ByVal nShift As enuKeyMasks, ByVal fX As Single, ByVal fY As Single, ByVal Ori_X As Single, ByVal Ori_Y As Single, ByVal Width As Single, ByVal Height As Single) As Boolean Implements IOTGraph.MouseMove
        If Not mbPlacing Then Return False
        mfX2 = fX : mfY2 = fY
        mbDirty = True
        Return True
    End Function

    Private Function MouseUp(ByVal nButton As enuMouseButtons, ByVal nShift As enuKeyMasks, ByVal fX As Single, ByVal fY As Single, ByVal Ori_X As Single, ByVal Ori_Y As Single, ByVal Width As Single, ByVal Height As Single) As Boolean Implements IOTGraph.MouseUp
        If Not mbPlacing Then Return False
        mfX2 = fX : mfY2 = fY
        mbPlacing = False
        mnPointsPlaced = 2
        mbDirty = True
        Return True
    End Function

    Private Function MouseScroll(ByVal bScrollUp As Boolean, ByVal nKey As Short, ByVal fX As Single, ByVal fY As Single, ByVal Ori_X As Single, ByVal Ori_Y As Single) As Boolean Implements IOTGraph.MouseScroll
        Return False
    End Function

    ''' <summary>
    ''' A double click on the line opens its properties.
    ''' </summary>
    Private Function DblClick(ByVal fX As Single, ByVal fY As Single, ByVal Ori_X As Single, ByVal Ori_Y As Single, ByVal Width As Single, ByVal Height As Single) As Boolean Implements IOTGraph.DblClick
        If Not HitTest(fX, fY) Then Return False
        DoSettings(Nothing)
        Return True
    End Function

    Private Function KeyDown(ByVal nKeyCode As Short, ByVal nShift As enuKeyMasks) As Boolean Implements IOTGraph.KeyDown
        Return False
    End Function

    ''' <summary>
    ''' The selected line is the one deleted.
    ''' </summary>
    Private Function Delete(ByVal fX As Single, ByVal fY As Single, ByVal Ori_X As Single, ByVal Ori_Y As Single, ByVal Width As Single, ByVal Height As Single) As Boolean Implements IOTGraph.Delete
        Return mbSelected
    End Function

    ''' <summary>
    ''' The line's properties (frmGraphProperties): True when they were changed.
    ''' </summary>
    Private Function DoSettings(ByVal oParent As Object) As Boolean Implements IOTGraph.DoSettings
        Using frm As New frmGraphProperties
            If Not frm.EditGraph(Me, TryCast(oParent, Windows.Forms.IWin32Window)) Then Return False
        End Using
        mbDirty = True
        If moPicture IsNot Nothing Then moPicture.GraphChange(CType(Me, IOTGraph))
        Return True
    End Function

    Private Sub Refresh() Implements IOTGraph.Refresh
        mbDirty = True
    End Sub

    Private Function IsOutdated(ByVal oDP As IOTDP, ByVal dMinX As Date, ByVal dMaxX As Date, ByVal fX1 As Single, ByVal fY1 As Single, ByVal fX2 As Single, ByVal fYy As Single) As Boolean Implements IOTGraph.IsOutdated
        Return False
    End Function

    ''' <summary>
    ''' enuGraphType gives the kind of line, enuGraphPoints the points {X1, Y1, X2, Y2}.
    ''' </summary>
    Private Function GetProperties(ByVal nPropId As Short) As Object Implements IOTGraph.GetProperties
        Select Case nPropId
            Case enuGraphProp.enuGraphType
                Return mnType
            Case enuGraphProp.enuGraphPoints
                Return New Single() {mfX1, mfY1, mfX2, mfY2}
            Case enuTrendlineProp.enuLinePropAlert
                Return mnAlertID
            Case enuTrendlineProp.enuLinePropAlertEnabled
                Return mnAlertID > 0
        End Select
        Return Nothing
    End Function

    Private Sub SetProperties(ByVal nPropId As Short, ByVal oValue As Object) Implements IOTGraph.SetProperties
        Select Case nPropId
            Case enuGraphProp.enuGraphType
                LineType = CType(oValue, enuGraphType)
            Case enuGraphProp.enuGraphPoints
                Dim afPoints() As Single = CType(oValue, Single())
                SetPoints(afPoints(0), afPoints(1), afPoints(2), afPoints(3))
            Case enuTrendlineProp.enuLinePropAlert
                mnAlertID = CInt(oValue)
        End Select
    End Sub

    Private ReadOnly Property Type() As enuGraphType Implements IOTGraph.Type
        Get
            Return mnType
        End Get
    End Property

    Public Property GraphScale() As Integer Implements IOTGraph.GraphScale
        Get
            Return mnScale
        End Get
        Set(ByVal Value As Integer)
            mnScale = Value
            mbDirty = True
        End Set
    End Property

    Private ReadOnly Property Dirty() As Boolean Implements IOTGraph.Dirty
        Get
            Return mbDirty
        End Get
    End Property

    Public Property Selected() As Boolean Implements IOTGraph.Selected
        Get
            Return mbSelected
        End Get
        Set(ByVal Value As Boolean)
            mbSelected = Value
            mbDirty = True
        End Set
    End Property

    Public Property DataObject() As IOTDP Implements IOTGraph.DataObject
        Get
            Return moDP
        End Get
        Set(ByVal Value As IOTDP)
            moDP = Value
        End Set
    End Property

    Private ReadOnly Property PictureObject() As IOTPicture Implements IOTGraph.PictureObject
        Get
            Return moPicture
        End Get
    End Property

    ''' <summary>
    ''' The line as the chart saves it: version, kind, the four coordinates, colour, style, its
    ''' alert and what its kind keeps besides (WriteMore).
    ''' </summary>
    Public Function GetSettings() As Object Implements IOTGraph.GetSettings
        Using oStream As New MemoryStream, oWriter As New BinaryWriter(oStream)
            oWriter.Write(SETTINGS_VERSION)
            oWriter.Write(CInt(mnType))
            oWriter.Write(mfX1) : oWriter.Write(mfY1) : oWriter.Write(mfX2) : oWriter.Write(mfY2)
            oWriter.Write(mnColor)
            oWriter.Write(CInt(mnLineStyle))
            oWriter.Write(mnAlertID)
            WriteMore(oWriter)
            oWriter.Flush()
            Return oStream.ToArray()
        End Using
    End Function

    Public Sub SetSettings(ByVal oValue As Object) Implements IOTGraph.SetSettings
        Using oReader As New BinaryReader(New MemoryStream(CType(oValue, Byte())))
            If oReader.ReadInt32() <> SETTINGS_VERSION Then Throw New InvalidDataException(TL("These are not the settings of a trend line."))
            mnType = CType(oReader.ReadInt32(), enuGraphType)
            Dim fX1 As Single = oReader.ReadSingle(), fY1 As Single = oReader.ReadSingle()
            Dim fX2 As Single = oReader.ReadSingle(), fY2 As Single = oReader.ReadSingle()
            SetPoints(fX1, fY1, fX2, fY2)
            mnColor = oReader.ReadInt32()
            mnLineStyle = CType(oReader.ReadInt32(), enuLineStyle)
            ' Lines kept before they had an alert end here.
            If oReader.BaseStream.Position = oReader.BaseStream.Length Then Exit Sub
            mnAlertID = oReader.ReadInt32()
            ReadMore(oReader)
        End Using
    End Sub

    Protected Overridable Sub WriteMore(ByVal oWriter As BinaryWriter)
    End Sub

    Protected Overridable Sub ReadMore(ByVal oReader As BinaryReader)
    End Sub

    Private ReadOnly Property IsEmpty() As Boolean Implements IOTGraph.IsEmpty
        Get
            Return mnPointsPlaced < 2
        End Get
    End Property

    Private Function GetTag() As Object Implements IOTGraph.GetTag
        Return moTag
    End Function

    Private Sub SetTag(ByVal oValue As Object) Implements IOTGraph.SetTag
        moTag = oValue
    End Sub

    Protected Overridable ReadOnly Property Name() As String Implements IOTGraph.Name
        Get
            Return TL("Trendline")
        End Get
    End Property

    ''' <summary>
    ''' Moves the line by (fX, fY) user units; the width and height are not used by a line.
    ''' </summary>
    Private Sub Move(ByVal fX As Single, ByVal fY As Single, ByVal fWidth As Single, ByVal fHeight As Single) Implements IOTGraph.Move
        SetPoints(mfX1 + fX, mfY1 + fY, mfX2 + fX, mfY2 + fY)
    End Sub

    ''' <summary>
    ''' The chart's graph list (CGDIPlus) is sorted by the graphs themselves: they keep the order in
    ''' which they were made.
    ''' </summary>
    Private Function CompareTo(ByVal oOther As Object) As Integer Implements IComparable.CompareTo
        Dim oLine As CDrawTrendline = TryCast(oOther, CDrawTrendline)
        If oLine Is Nothing Then Return 1
        Return mnOrder.CompareTo(oLine.mnOrder)
    End Function

End Class
