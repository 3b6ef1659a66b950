Public Class TrendlineTests

    Private Shared Function NewTempDir() As String
        Dim sDir As String = IO.Path.Combine(IO.Path.GetTempPath(), "VTGraphs80.Tests", Guid.NewGuid.ToString("N"))
        IO.Directory.CreateDirectory(sDir)
        Return sDir
    End Function

    ''' A trend line placed with the mouse on a chart picture (CGDIPlus, user scale bars 0..100 and
    ''' prices 0..50 over 200x100 pixels) is rendered into the bitmap; its settings, saved and put
    ''' into a new line as a ray, draw it again and on past its second point to the last record.
    <Fact>
    Public Sub TrendlineDrawnOnChartAndSavedWithIt()
        modOTError.InitError(NewTempDir(), "Test.Log")
        Dim abSettings() As Byte
        Using oSurface As New Panel, oBitmap As New Bitmap(200, 100)
            oSurface.Size = New Size(200, 100)
            Dim oGDI As New CGDIPlus
            oGDI.Initialize(oSurface)
            Dim oManager As IOTGraphManager = oGDI
            Dim oPicture As IOTPicture = oGDI
            Dim nScale As Integer = oPicture.CreateUserDevScale(0, 0, 200, 100, 0, 0, 100, 50)

            Dim oLine As New CDrawTrendline
            oManager.AddGraph(oLine, enuPCDChartZone.enuChartZonePricePlot)
            oLine.GraphScale = nScale
            Assert.True(CType(oLine, IOTGraph).IsEmpty)
            oManager.MouseDown(enuMouseButtons.enuLeftButton, 0, 10, 10)
            oManager.MouseMove(enuMouseButtons.enuLeftButton, 0, 40, 20)
            oManager.MouseUp(enuMouseButtons.enuLeftButton, 0, 60, 35)
            Assert.False(CType(oLine, IOTGraph).IsEmpty)
            ' A second click on the chart does not move a placed line.
            Assert.False(oManager.MouseDown(enuMouseButtons.enuLeftButton, 0, 90, 5))

            Using oGraphics As Graphics = Graphics.FromImage(oBitmap)
                oGraphics.Clear(Drawing.Color.White)
                oGDI.GraphicsObject = oGraphics
                oGDI.Render()
            End Using
            ' (35, 22.5) lies on the line: device (70, 55); (80, 45) past its end stays white.
            Assert.Equal(Drawing.Color.Blue.ToArgb, oBitmap.GetPixel(70, 55).ToArgb)
            Assert.Equal(Drawing.Color.White.ToArgb, oBitmap.GetPixel(70, 40).ToArgb)
            Assert.Equal(Drawing.Color.White.ToArgb, oBitmap.GetPixel(160, 10).ToArgb)
            Assert.Equal(22.5F, oLine.PriceAt(35))

            oLine.LineType = enuGraphType.enuGraphTypeRay
            abSettings = CType(CType(oLine, IOTGraph).GetSettings(), Byte())
            oManager.DeleteGraph(Nothing)

            Dim oAgain As New CDrawTrendline
            oManager.AddGraph(oAgain, enuPCDChartZone.enuChartZonePricePlot)
            oAgain.GraphScale = nScale
            CType(oAgain, IOTGraph).SetSettings(abSettings)
            Assert.Equal(New Single() {10, 10, 60, 35}, CType(CType(oAgain, IOTGraph).GetProperties(enuGraphProp.enuGraphPoints), Single()))
            Using oGraphics As Graphics = Graphics.FromImage(oBitmap)
                oGraphics.Clear(Drawing.Color.White)
                oGDI.GraphicsObject = oGraphics
                ' The chart draws its graphs over the records it shows; the line's buffer is the
                ' first after the picture's own two.
                CType(oAgain, IOTGraph).Draw(0, 0, 200, 100, 0, 99)
                oGDI.RenderBuffer(2)
            End Using
            Assert.Equal(Drawing.Color.Blue.ToArgb, oBitmap.GetPixel(70, 55).ToArgb)
            ' (80, 45): device (160, 10), beyond the second point on the ray.
            Assert.Equal(Drawing.Color.Blue.ToArgb, oBitmap.GetPixel(160, 10).ToArgb)
            Assert.False(modOTError.ErrorOccurred())
            oGDI.Terminate()
        End Using
    End Sub

    ''' The library's error plumbing: a raised test error is logged to the file InitError names
    ''' and reported by ErrorOccurred until ResetError.
    <Fact>
    Public Sub TestErrorIsLoggedUntilReset()
        Dim sDir As String = NewTempDir()
        Dim oLib As New COTGraphsLib
        oLib.InitError(sDir, "Graphs.Log")
        Assert.False(oLib.ErrorOccurred())
        oLib.TestErrorHandling(False)
        Assert.True(oLib.ErrorOccurred())
        Assert.Contains("Testing error handling", IO.File.ReadAllText(IO.Path.Combine(sDir, "Graphs.Log")))
        oLib.ResetError()
        Assert.False(oLib.ErrorOccurred())
    End Sub

End Class
