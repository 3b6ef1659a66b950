Imports VTUtility80
Imports VTCore80
Imports VCheck

''' <summary>
''' A chart in a window, as the core joins it: the window's picture (010 CGDIPlus) with the chart
''' (CChart) as its graph, the chart's template and the symbol's bars; rendered into a bitmap.
''' </summary>
Public Class ChartTests
    Implements IDisposable

    Private ReadOnly moSettings As New CProgramSettings
    Private ReadOnly moWindow As New Form With {.ClientSize = New Size(640, 420), .ShowInTaskbar = False}
    Private ReadOnly moPicture As New CGDIPlus
    Private ReadOnly moChart As New CChart
    Private ReadOnly moTemplate As New CChartTemplate("Chart test")

    Private Shared ReadOnly BAR_UP As Color = ColorTranslator.FromOle(&H8000&)
    Private Shared ReadOnly BAR_DOWN As Color = ColorTranslator.FromOle(&HFF&)
    Private Shared ReadOnly GRID As Color = ColorTranslator.FromOle(&HE0E0E0)
    Private Shared ReadOnly INDICATOR As Color = ColorTranslator.FromOle(&HC00000)

    Public Sub New()
        moWindow.Show()
        moPicture.Initialize(moWindow)
        CType(moPicture, IOTGraphManager).AddGraph(moChart, enuPCDChartZone.enuChartZoneNone)
        moTemplate.AddPlot("VTIndi80.CExpMovAvg", enuPlotType.enuPlotTypeIndicator)
        moChart.Template = moTemplate
        CType(moChart, IOTGraph).DataObject = New CDailyBars(120)
    End Sub

    ''' <summary>
    ''' Renders the window and counts the pixels of each colour asked for.
    ''' </summary>
    Private Function Render(ByVal ParamArray aoColors() As Color) As Integer()
        Dim anCount(aoColors.Length - 1) As Integer
        Using oBitmap As New Bitmap(moWindow.Width, moWindow.Height), oGraphics As Graphics = Graphics.FromImage(oBitmap)
            moPicture.GraphicsObject = oGraphics
            moPicture.Render()
            For x As Integer = 0 To oBitmap.Width - 1
                For y As Integer = 0 To oBitmap.Height - 1
                    Dim nArgb As Integer = oBitmap.GetPixel(x, y).ToArgb()
                    For i As Integer = 0 To aoColors.Length - 1
                        If nArgb = aoColors(i).ToArgb() Then anCount(i) += 1
                    Next
                Next
            Next
        End Using
        Return anCount
    End Function

    ''' <summary>
    ''' The chart draws the bars (up and down), the volume under them, the grid, the price and date
    ''' labels and the template's moving average.
    ''' </summary>
    <Fact>
    Public Sub DrawsBarsVolumeGridScalesAndIndicators()
        Dim anCount() As Integer = Render(BAR_UP, BAR_DOWN, GRID, INDICATOR, Color.Black)
        Assert.True(anCount(0) > 300, "up bars and volume: " & anCount(0))
        Assert.True(anCount(1) > 300, "down bars and volume: " & anCount(1))
        Assert.True(anCount(2) > 500, "grid: " & anCount(2))
        Assert.True(anCount(3) > 100, "moving average: " & anCount(3))
        Assert.True(anCount(4) > 100, "scale and title text: " & anCount(4))
    End Sub

    ''' <summary>
    ''' The template's options reach the chart when it is refreshed: without the grid and the
    ''' volume those pixels go, a black background takes the white.
    ''' </summary>
    <Fact>
    Public Sub AppliesTheTemplatesOptions()
        Dim anBefore() As Integer = Render(BAR_UP, GRID, Color.White, Color.Black)
        moTemplate.DisplayGrid = False
        moTemplate.ShowVolume = False
        moTemplate.Color("Background") = &H0
        moTemplate.Refresh()
        Dim anAfter() As Integer = Render(BAR_UP, GRID, Color.White, Color.Black)

        Assert.Equal(0, anAfter(1))
        Assert.True(anAfter(0) < anBefore(0) * 3 \ 4, "volume still drawn: " & anBefore(0) & " -> " & anAfter(0))
        Assert.True(anAfter(3) > anBefore(2) \ 2, "background not black")
    End Sub

    ''' <summary>
    ''' Without bars the chart says so instead of drawing.
    ''' </summary>
    <Fact>
    Public Sub WithoutBarsShowsNoData()
        CType(moChart, IOTGraph).DataObject = Nothing
        Dim anCount() As Integer = Render(BAR_UP, BAR_DOWN, Color.Black)
        Assert.Equal(0, anCount(0) + anCount(1))
        Assert.True(anCount(2) > 20)
        Assert.Equal(TL("No Data"), moChart.TitleText())
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        moChart.Dispose()
        moWindow.Dispose()
        moSettings.Dispose()
    End Sub
End Class
