' Initialize keeps copies of up to two curves' points, and OnPaint draws them. OnPaint draws the
' frame, the title and the X caption, then either the centred message or both curves. For the
' curves it finds one X range and one Y range over all points of both curves, writes the Y
' extremes beside the frame, and has DrawCurve map each curve's values into the frame. Setting
' CenterLabel, LabelMessage or Initialize repaints the control through Invalidate.
Option Strict On
Option Explicit On

Imports System.Drawing
Imports System.Windows.Forms

''' <summary>
''' A small chart of up to two curves (a long one in green, a short one in red) against the same
''' X axis, with a title and axis captions; with CenterLabel and no data it shows LabelMessage in
''' the middle instead ("Not Yet Trained").
''' </summary>
Public Class ctlCurvePlot
    Inherits VTBase80.ctlBase

    Private msTitle As String = ""
    Private msYLabel As String = ""
    Private msXLabel As String = ""
    Private mbCenterLabel As Boolean
    Private msLabelMessage As String = ""
    ''' <summary>
    ''' Each array is a copy cut to the count given to Initialize. A curve's X and Y arrays may
    ''' still differ in length; only the shorter length is used.
    ''' </summary>
    Private mafLongX() As Single
    Private mafLongY() As Single
    Private mafShortX() As Single
    Private mafShortY() As Single
    ''' <summary>
    ''' The number of decimals the Y scale labels are rounded to. Initialize keeps it at 0 or more,
    ''' because Math.Round rejects negative decimals.
    ''' </summary>
    Private mnDecimals As Integer

    Public Sub New()
        MyBase.New()
        ' Drawing goes to an off-screen buffer first, so the full redraw on each Invalidate does
        ' not flicker.
        DoubleBuffered = True
        BackColor = Color.White
        Size = New Size(300, 200)
    End Sub

    ''' <summary>True shows LabelMessage in the middle instead of the curves.</summary>
    Public Property CenterLabel() As Boolean
        Get
            Return mbCenterLabel
        End Get
        Set(ByVal value As Boolean)
            mbCenterLabel = value
            Invalidate()
        End Set
    End Property

    Public Property LabelMessage() As String
        Get
            Return msLabelMessage
        End Get
        Set(ByVal value As String)
            ' Nothing becomes "", so MeasureString and DrawString in OnPaint always get a string.
            msLabelMessage = If(value, "")
            Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' The title, the Y and X captions, the decimals of the Y scale, then the long curve's
    ''' nNumLong points (afLongX, afLongY; oReserved is not used) and the short curve's nNumShort
    ''' points. bLogScale and bReserved are not used.
    ''' </summary>
    Public Sub Initialize(ByVal sTitle As String, ByVal sYLabel As String, ByVal sXLabel As String, ByVal nDecimals As Integer, ByVal bLogScale As Boolean, _
                          ByVal nNumLong As Integer, ByVal oReserved As Object, ByVal afLongX() As Single, ByVal afLongY() As Single, _
                          ByVal nNumShort As Integer, ByVal afShortX() As Single, ByVal afShortY() As Single, ByVal bReserved As Boolean)
        msTitle = If(sTitle, "")
        msYLabel = If(sYLabel, "")
        msXLabel = If(sXLabel, "")
        mnDecimals = Math.Max(0, nDecimals)
        ' Each curve's X and Y arrays are copied, so the caller can reuse its arrays without
        ' changing the chart.
        mafLongX = Points(afLongX, nNumLong) : mafLongY = Points(afLongY, nNumLong)
        mafShortX = Points(afShortX, nNumShort) : mafShortY = Points(afShortY, nNumShort)
        Invalidate()
    End Sub

    Private Shared Function Points(ByVal afValues() As Single, ByVal nCount As Integer) As Single()
        ' A missing array or a count of 0 or less gives an empty curve, which OnPaint treats as no
        ' data.
        If afValues Is Nothing OrElse nCount <= 0 Then Return New Single() {}
        ' The count is capped at the array's length. For example, nCount 5 with 3 values gives a
        ' 3-element copy.
        Dim afPoints(Math.Min(nCount, afValues.Length) - 1) As Single
        Array.Copy(afValues, afPoints, afPoints.Length)
        Return afPoints
    End Function

    ''' <summary>The points of the curves shown (long, then short).</summary>
    Public ReadOnly Property NumPoints(ByVal bLong As Boolean) As Integer
        Get
            ' Uses the shorter of X and Y, the same count DrawCurve draws. For example, 4 X and 3
            ' Y values give 3.
            Return If(bLong, Math.Min(mafLongX.Length, mafLongY.Length), Math.Min(mafShortX.Length, mafShortY.Length))
        End Get
    End Property

    Public ReadOnly Property Title() As String
        Get
            Return msTitle
        End Get
    End Property

    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        MyBase.OnPaint(e)
        Dim g As Graphics = e.Graphics
        ' The frame leaves 40 px at the left for the Y labels, 20 at the top for the title and 25
        ' below for the X caption. At the default 300x200 it is (40,20) with a size of 250x155. It
        ' never shrinks below 10x10.
        Dim oArea As New Rectangle(40, 20, Math.Max(10, Width - 50), Math.Max(10, Height - 45))

        Using oBrush As New SolidBrush(ForeColor)
            g.DrawString(msTitle, Font, oBrush, 4, 2)
            g.DrawString(msXLabel, Font, oBrush, oArea.Left, oArea.Bottom + 6)
            g.DrawRectangle(Pens.Gray, oArea)
            ' The message replaces the curves when CenterLabel is set or neither curve has a
            ' point. Exit Sub inside Using still disposes the brush.
            If mbCenterLabel Or (NumPoints(True) = 0 And NumPoints(False) = 0) Then
                Dim oSize As SizeF = g.MeasureString(msLabelMessage, Font)
                g.DrawString(msLabelMessage, Font, oBrush, oArea.Left + (oArea.Width - oSize.Width) / 2, oArea.Top + (oArea.Height - oSize.Height) / 2)
                Exit Sub
            End If

            ' The ranges start at the opposite extremes, so the first value seen replaces both the
            ' minimum and the maximum.
            Dim fMinX As Single = Single.MaxValue, fMaxX As Single = Single.MinValue
            Dim fMinY As Single = Single.MaxValue, fMaxY As Single = Single.MinValue
            ' Both curves share one scale, so a long and a short value at the same X are drawn
            ' comparably.
            For Each afX As Single() In New Single()() {mafLongX, mafShortX}
                For Each f As Single In afX
                    fMinX = Math.Min(fMinX, f) : fMaxX = Math.Max(fMaxX, f)
                Next f
            Next afX
            For Each afY As Single() In New Single()() {mafLongY, mafShortY}
                For Each f As Single In afY
                    fMinY = Math.Min(fMinY, f) : fMaxY = Math.Max(fMaxY, f)
                Next f
            Next afY
            ' An empty range (a single point, or all values equal) is widened by 1 to avoid
            ' dividing by zero in DrawCurve. For example, all Y = 5 gives the range 5 to 6, and
            ' the curve lies on the frame's bottom edge.
            If fMaxX <= fMinX Then fMaxX = fMinX + 1
            If fMaxY <= fMinY Then fMaxY = fMinY + 1
            g.DrawString(Math.Round(fMaxY, mnDecimals).ToString, Font, oBrush, 2, oArea.Top)
            g.DrawString(Math.Round(fMinY, mnDecimals).ToString, Font, oBrush, 2, oArea.Bottom - Font.Height)

            DrawCurve(g, Pens.Green, mafLongX, mafLongY, oArea, fMinX, fMaxX, fMinY, fMaxY)
            DrawCurve(g, Pens.Red, mafShortX, mafShortY, oArea, fMinX, fMaxX, fMinY, fMaxY)
        End Using
    End Sub

    Private Shared Sub DrawCurve(ByVal g As Graphics, ByVal oPen As Pen, ByVal afX() As Single, ByVal afY() As Single, ByVal oArea As Rectangle, _
                                 ByVal fMinX As Single, ByVal fMaxX As Single, ByVal fMinY As Single, ByVal fMaxY As Single)
        Dim nCount As Integer = Math.Min(afX.Length, afY.Length)
        If nCount = 0 Then Exit Sub
        Dim aoPoints(nCount - 1) As PointF
        For n As Integer = 0 To nCount - 1
            ' X grows to the right from oArea.Left, while Y is flipped because screen Y grows
            ' downward. For example, with bottom 175, height 155 and a Y range of 0 to 10, Y = 5
            ' maps to 175 - 0.5*155 = 97.5.
            aoPoints(n) = New PointF(oArea.Left + (afX(n) - fMinX) / (fMaxX - fMinX) * oArea.Width, _
                                     oArea.Bottom - (afY(n) - fMinY) / (fMaxY - fMinY) * oArea.Height)
        Next n
        ' DrawLines needs two points or more, so a lone point is drawn as a small 4-pixel circle
        ' instead.
        If nCount = 1 Then
            g.DrawEllipse(oPen, aoPoints(0).X - 2, aoPoints(0).Y - 2, 4, 4)
        Else
            g.DrawLines(oPen, aoPoints)
        End If
    End Sub

End Class
