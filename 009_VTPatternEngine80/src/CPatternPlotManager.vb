Imports VTBase80

''' <summary>
''' The pattern assistant of a chart: the graph that PlotPatterns adds to a chart's plot. It draws
''' the stored patterns of the chart's symbol (results of CPatternResults) with each finder's own
''' lines, and tags each shown pattern with the finder's short name, as its settings say: which
''' patterns and tags are shown (all, those ending within the right edge, the most recent of each
''' finder, none), the strength, dates, pattern and key asked for, and whether forming patterns show.
''' Points are in the chart's user units (X the bar's TBO, Y the price) on the graph's scale.
''' </summary>
Public Class CPatternPlotManager
    Implements IOTGraph

    ''' <summary>The terms a pattern setting keeps (flags: short up to 16 bars, medium to 32, long beyond).</summary>
    <Flags()> _
    Public Enum enuPatternTerm
        enuPatternTermOff = 0
        enuPatternTermShort = 1
        enuPatternTermMedium = 2
        enuPatternTermLong = 4
        enuPatternTermSML = enuPatternTermShort Or enuPatternTermMedium Or enuPatternTermLong
    End Enum

    ''' <summary>Which patterns (or tags) are shown; right edge is the default a dialog falls back to.</summary>
    Public Enum enuPatternVisibility
        enuPatternVisibilityRightEdge = 0
        enuPatternVisibilityAll = 1
        enuPatternVisibilityMostRecent = 2
        enuPatternVisibilityNone = 3
    End Enum

    ''' <summary>What PlotPatterns hands to the chart's pattern assistant.</summary>
    Public Structure TypePatternPlotSettings
        Public sProfileName As String
        Public dStartDate As Date
        Public dEndDate As Date
        Public nStrength As enuPatternPower
        ''' <summary>The finder (UniqueID) to show alone; empty for every finder.</summary>
        Public sPatternName As String
        ''' <summary>The key to show alone; empty for every key.</summary>
        Public sPatternKey As String
        Public oIndicatorLib As CIndicatorLibBase
        Public atPatternsToPlot() As CPatternSettings
        Public oDisplaySettings As INSDisplaySettings
        Public nAssistantVisibility As enuPatternVisibility
        Public nPatternVisibility As enuPatternVisibility
        Public nRightEdge As Integer
        Public nPivotTerm As enuTerm
        Public bDisplayForming As Boolean
        Public nAssistantTextColor As Integer
        Friend oResults As CPatternResults
    End Structure

    Private mtSettings As TypePatternPlotSettings
    Private moPicture As IOTPicture
    Private moGraphManager As IOTGraphManager
    Private moDP As IOTDP
    Private mnBuffer As Integer
    Private mnScale As Integer
    Private mbSelected As Boolean
    Private mbDirty As Boolean
    Private moTag As Object

    Public Property PatternPlotSettings() As TypePatternPlotSettings
        Get
            Return mtSettings
        End Get
        Set(ByVal Value As TypePatternPlotSettings)
            mtSettings = Value
            mbDirty = True
        End Set
    End Property

    ''' <summary>
    ''' The stored patterns of the chart's data that the settings show, oldest first, each with the
    ''' position of its finder's settings in atPatternsToPlot; tags get those the tag visibility shows.
    ''' </summary>
    Friend Function PatternsToShow(ByVal oDP As CNSDPBase, ByVal nVisibility As enuPatternVisibility, ByVal nLastRec As Integer) As List(Of KeyValuePair(Of Integer, CPatternBase.TypePatternResult))
        Dim oShown As New List(Of KeyValuePair(Of Integer, CPatternBase.TypePatternResult))
        Dim atResults() As CPatternBase.TypePatternResult
        Dim dStart As Date = mtSettings.dStartDate
        Dim dEnd As Date = mtSettings.dEndDate
        Dim nIndex As Integer
        Dim nEndRec As Integer
        Dim colNewest As New Dictionary(Of Integer, CPatternBase.TypePatternResult)

        If nVisibility = enuPatternVisibility.enuPatternVisibilityNone OrElse mtSettings.oResults Is Nothing OrElse mtSettings.atPatternsToPlot Is Nothing Then Return oShown
        If oDP Is Nothing OrElse oDP.NumRec <= 0 Then Return oShown
        If dStart = Date.MinValue Then dStart = oDP.Date(0)
        If dEnd = Date.MinValue Then dEnd = oDP.Date(oDP.NumRec - 1)

        atResults = mtSettings.oResults.LoadResults(dStart, dEnd, mtSettings.nStrength, oDP)
        If atResults Is Nothing Then Return oShown

        For Each tResult As CPatternBase.TypePatternResult In atResults
            nIndex = CPatternUtils.PatternIndex(tResult.sPatternName)
            If nIndex < 0 OrElse nIndex >= mtSettings.atPatternsToPlot.Length Then Continue For
            If Not mtSettings.atPatternsToPlot(nIndex).bEnabled Then Continue For
            If Not String.IsNullOrEmpty(mtSettings.sPatternName) AndAlso StrComp(tResult.sPatternName, mtSettings.sPatternName, CompareMethod.Text) <> 0 Then Continue For
            If Not String.IsNullOrEmpty(mtSettings.sPatternKey) AndAlso tResult.sPatternKey <> mtSettings.sPatternKey Then Continue For
            If tResult.nType = CPatternBase.enuPatternType.FORMING AndAlso Not mtSettings.bDisplayForming Then Continue For
            nEndRec = oDP.FindRecordByDate(tResult.dEndDate)
            If nEndRec < 0 OrElse nEndRec > nLastRec Then Continue For
            ' Right edge: patterns that end within the last nRightEdge bars of those drawn.
            If nVisibility = enuPatternVisibility.enuPatternVisibilityRightEdge AndAlso nEndRec <= nLastRec - mtSettings.nRightEdge Then Continue For

            If nVisibility = enuPatternVisibility.enuPatternVisibilityMostRecent Then
                ' Results come oldest first, so a later one of the same finder replaces the earlier.
                colNewest(nIndex) = tResult
            Else
                oShown.Add(New KeyValuePair(Of Integer, CPatternBase.TypePatternResult)(nIndex, tResult))
            End If
        Next
        For Each oNewest As KeyValuePair(Of Integer, CPatternBase.TypePatternResult) In colNewest
            oShown.Add(oNewest)
        Next
        Return oShown
    End Function

    ''' <summary>
    ''' Draws the shown patterns with their finders' lines and then the tags, into the graph's buffer.
    ''' nEndRec is the last record drawn (the right edge); below 0 the data's last bar.
    ''' </summary>
    Private Sub Draw(ByVal Ori_X As Single, ByVal Ori_Y As Single, ByVal Width As Single, ByVal Height As Single, ByVal nStartRec As Integer, ByVal nEndRec As Integer) Implements IOTGraph.Draw
        Dim sNativeInfo As String = String.Empty
        Dim oDP As CNSDPBase
        Dim oPlot As CPicturePlot
        Dim nLastRec As Integer
        Dim bBuffered As Boolean

        Try
            If moPicture Is Nothing Then Exit Sub
            moPicture.ClearBuffer(mnBuffer)
            oDP = TryCast(moDP, CNSDPBase)
            If oDP Is Nothing OrElse oDP.NumRec <= 0 Then Exit Sub
            nLastRec = If(nEndRec >= 0 AndAlso nEndRec < oDP.NumRec, nEndRec, oDP.NumRec - 1)
            oPlot = New CPicturePlot(moPicture, CType(oDP, IOTDP).ArrTBO)

            bBuffered = moPicture.BufferDrawing
            moPicture.BufferDrawing = True
            moPicture.EnableBuffer(mnBuffer, True, mnScale)
            For Each oShown As KeyValuePair(Of Integer, CPatternBase.TypePatternResult) In PatternsToShow(oDP, mtSettings.nPatternVisibility, nLastRec)
                mtSettings.atPatternsToPlot(oShown.Key).Pattern.PlotSpecificPattern(oDP, mtSettings.oIndicatorLib, oPlot, oShown.Value, oDP.FindRecordByDate(oShown.Value.dStartDate), oDP.FindRecordByDate(oShown.Value.dEndDate))
            Next
            For Each oShown As KeyValuePair(Of Integer, CPatternBase.TypePatternResult) In PatternsToShow(oDP, mtSettings.nAssistantVisibility, nLastRec)
                Dim nTagRec As Integer = oDP.FindRecordByDate(oShown.Value.dEndDate)
                moPicture.Text(mtSettings.atPatternsToPlot(oShown.Key).Pattern.ShortName, oPlot.X(nTagRec), oDP.High(nTagRec), 0, 0, mtSettings.nAssistantTextColor, Nothing, enuTextFormat.enuTextFormatHCenter Or enuTextFormat.enuTextFormatBottom)
            Next
            moPicture.EnableBuffer(mnBuffer, False, 0)
            moPicture.BufferDrawing = bBuffered
            moPicture.DrawBuffer(mnBuffer)
            mbDirty = False
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    ''' <summary>
    ''' The plot a finder draws a pattern on (PlotSpecificPattern), drawn into the chart's picture:
    ''' records become the bars' TBOs.
    ''' </summary>
    Private Class CPicturePlot
        Inherits CSystemPlotBase

        Private ReadOnly moPicture As IOTPicture
        Private ReadOnly manTBO() As Integer

        Public Sub New(ByVal oPicture As IOTPicture, ByVal anTBO() As Integer)
            moPicture = oPicture
            manTBO = anTBO
        End Sub

        Public Function X(ByVal nRec As Integer) As Single
            If manTBO Is Nothing OrElse nRec < 0 OrElse nRec >= manTBO.Length Then Return nRec
            Return manTBO(nRec)
        End Function

        Private Sub SetLine(ByVal nLineStyle As enuLineStyle, ByVal nLineWidth As Short)
            moPicture.LineStyle = nLineStyle
            moPicture.LineWidth = nLineWidth
        End Sub

        Public Overrides Sub PlotPriceLine(ByVal lStartRecord As Integer, ByVal fStartValue As Single, ByVal lEndRecord As Integer, ByVal fEndValue As Single, ByVal lLineColor As Integer, ByVal nLineStyle As enuLineStyle, ByVal lLineWidth As Short)
            SetLine(nLineStyle, lLineWidth)
            moPicture.Line(0, X(lStartRecord), fStartValue, X(lEndRecord), fEndValue, lLineColor)
        End Sub

        Public Overrides Sub PlotPriceEngulfRect(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal fHighValue As Single, ByVal fLowValue As Single, ByVal lLineColor As Integer, ByVal nLineStyle As enuLineStyle, ByVal nLineWidth As Short)
            SetLine(nLineStyle, nLineWidth)
            moPicture.Line(0, X(lStartRec), fHighValue, X(lEndRec), fHighValue, lLineColor)
            moPicture.Line(0, X(lEndRec), fHighValue, X(lEndRec), fLowValue, lLineColor)
            moPicture.Line(0, X(lEndRec), fLowValue, X(lStartRec), fLowValue, lLineColor)
            moPicture.Line(0, X(lStartRec), fLowValue, X(lStartRec), fHighValue, lLineColor)
        End Sub

        Public Overrides Sub PlotPriceVerticalMarker(ByVal lRecords As Integer, ByVal fHigh As Single, ByVal fLow As Single, ByVal lLineColor As Integer, ByVal nLineStyle As enuLineStyle, ByVal lLineWidth As Short)
            SetLine(nLineStyle, lLineWidth)
            moPicture.Line(0, X(lRecords), fHigh, X(lRecords), fLow, lLineColor)
        End Sub
    End Class

#Region "IOTGraph"
    Private Sub Initialize(ByVal oPicture As IOTPicture, ByVal oGraphManager As IOTGraphManager, ByVal oDP As IOTDP) Implements IOTGraph.Initialize
        moPicture = oPicture
        moGraphManager = oGraphManager
        If oDP IsNot Nothing Then moDP = oDP
        mnBuffer = moPicture.CreateBuffer(Me, enuZOrder.enuZOrderFront, TL("Patterns"))
    End Sub

    Private Sub Terminate() Implements IOTGraph.Terminate
        If moPicture IsNot Nothing AndAlso mnBuffer > 0 Then moPicture.DestroyBuffer(mnBuffer)
        mnBuffer = 0
        moPicture = Nothing
        moGraphManager = Nothing
    End Sub

    Private Function MouseDown(ByVal nButton As enuMouseButtons, ByVal nShift As enuKeyMasks, ByVal fX As Single, ByVal fY As Single, ByVal Ori_X As Single, ByVal Ori_Y As Single, ByVal Width As Single, ByVal Height As Single) As Boolean Implements IOTGraph.MouseDown
        Return False
    End Function

    Private Function MouseMove(ByVal nButton As enuMouseButtons, ByVal nShift As enuKeyMasks, ByVal fX As Single, ByVal fY As Single, ByVal Ori_X As Single, ByVal Ori_Y As Single, ByVal Width As Single, ByVal Height As Single) As Boolean Implements IOTGraph.MouseMove
        Return False
    End Function

    Private Function MouseUp(ByVal nButton As enuMouseButtons, ByVal nShift As enuKeyMasks, ByVal fX As Single, ByVal fY As Single, ByVal Ori_X As Single, ByVal Ori_Y As Single, ByVal Width As Single, ByVal Height As Single) As Boolean Implements IOTGraph.MouseUp
        Return False
    End Function

    Private Function MouseScroll(ByVal bScrollUp As Boolean, ByVal nKey As Short, ByVal fX As Single, ByVal fY As Single, ByVal Ori_X As Single, ByVal Ori_Y As Single) As Boolean Implements IOTGraph.MouseScroll
        Return False
    End Function

    Private Function DblClick(ByVal fX As Single, ByVal fY As Single, ByVal Ori_X As Single, ByVal Ori_Y As Single, ByVal Width As Single, ByVal Height As Single) As Boolean Implements IOTGraph.DblClick
        Return False
    End Function

    Private Function KeyDown(ByVal nKeyCode As Short, ByVal nShift As enuKeyMasks) As Boolean Implements IOTGraph.KeyDown
        Return False
    End Function

    ''' <summary>The assistant belongs to the chart's pattern settings: it is not deleted on its own.</summary>
    Private Function Delete(ByVal fX As Single, ByVal fY As Single, ByVal Ori_X As Single, ByVal Ori_Y As Single, ByVal Width As Single, ByVal Height As Single) As Boolean Implements IOTGraph.Delete
        Return False
    End Function

    Private Function DoSettings(ByVal oParent As Object) As Boolean Implements IOTGraph.DoSettings
        Return False
    End Function

    Private Sub Refresh() Implements IOTGraph.Refresh
        mbDirty = True
    End Sub

    Private Function IsOutdated(ByVal oDP As IOTDP, ByVal dMinX As Date, ByVal dMaxX As Date, ByVal fX1 As Single, ByVal fY1 As Single, ByVal fX2 As Single, ByVal fYy As Single) As Boolean Implements IOTGraph.IsOutdated
        Return False
    End Function

    Private Function GetProperties(ByVal nPropId As Short) As Object Implements IOTGraph.GetProperties
        Return Nothing
    End Function

    Private Sub SetProperties(ByVal nPropId As Short, ByVal oValue As Object) Implements IOTGraph.SetProperties
    End Sub

    Private ReadOnly Property Type() As enuGraphType Implements IOTGraph.Type
        Get
            Return enuGraphType.enuGraphTypePatternAssistant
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
        End Set
    End Property

    Public Property DataObject() As IOTDP Implements IOTGraph.DataObject
        Get
            Return moDP
        End Get
        Set(ByVal Value As IOTDP)
            moDP = Value
            mbDirty = True
        End Set
    End Property

    Private ReadOnly Property PictureObject() As IOTPicture Implements IOTGraph.PictureObject
        Get
            Return moPicture
        End Get
    End Property

    ''' <summary>The assistant is made anew from the profile's settings each time, so it saves nothing with the chart.</summary>
    Private Function GetSettings() As Object Implements IOTGraph.GetSettings
        Return Nothing
    End Function

    Private Sub SetSettings(ByVal oValue As Object) Implements IOTGraph.SetSettings
    End Sub

    Private ReadOnly Property IsEmpty() As Boolean Implements IOTGraph.IsEmpty
        Get
            Return False
        End Get
    End Property

    Private Function GetTag() As Object Implements IOTGraph.GetTag
        Return moTag
    End Function

    Private Sub SetTag(ByVal oValue As Object) Implements IOTGraph.SetTag
        moTag = oValue
    End Sub

    Private ReadOnly Property Name() As String Implements IOTGraph.Name
        Get
            Return TL("Patterns")
        End Get
    End Property

    Private Sub Move(ByVal fX As Single, ByVal fY As Single, ByVal fWidth As Single, ByVal fHeight As Single) Implements IOTGraph.Move
    End Sub
#End Region

End Class
