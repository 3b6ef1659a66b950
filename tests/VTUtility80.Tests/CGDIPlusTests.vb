Imports System.Drawing
Imports System.Windows.Forms

Public Class CGDIPlusTests

    ''' A chart picture drawn through IOTPicture into a buffer and rendered into a bitmap: a red
    ''' line, a filled blue box, a green-bordered yellow triangle, the lower left quarter of the
    ''' circle (20,65)-(50,95) (an arc from 90 degrees sweeping 90) and a scaled line.
    <Fact>
    Public Sub ChartPictureRenderedIntoBitmap()
        modOTError.InitError(NewTempDir(), "Test.Log")
        Using oSurface As New Panel, oBitmap As New Bitmap(200, 100)
            oSurface.Size = New Size(200, 100)
            Dim oGDI As New CGDIPlus
            oGDI.Initialize(oSurface)
            Using oGraphics As Graphics = Graphics.FromImage(oBitmap)
                oGraphics.Clear(Color.White)
                oGDI.GraphicsObject = oGraphics
                Dim oPicture As IOTPicture = oGDI

                Dim nBuffer As Integer = oPicture.CreateBuffer(Nothing, enuZOrder.Charts, "test")
                oPicture.EnableBuffer(nBuffer, True, 0)
                oPicture.BufferDrawing = True
                ' Colours come as &HBBGGRR.
                oPicture.Line(0, 0, 10, 199, 10, &HFF)
                oPicture.Line(enuLineFlags.FillRect, 20, 20, 60, 60, &HFF0000)
                oPicture.Triangle(100, 90, 140, 90, 120, 50, &HFF00, &HFFFF)
                oPicture.Arc(20, 65, 50, 95, 90, 90, &HFF, 1, 1, 0)
                oPicture.DrawBuffer(nBuffer)
                oGDI.RenderBuffer(nBuffer)

                ' A second buffer on user scale 0..10 x 0..10 over the device box (150,20)-(190,60),
                ' where y grows upward: its line from (0,2.5) to (10,2.5) lies at device y 50.
                Dim nScaled As Integer = oPicture.CreateBuffer(Nothing, enuZOrder.Charts, "scaled")
                Dim nScale As Integer = oPicture.CreateUserDevScale(150, 20, 40, 40, 0, 0, 10, 10)
                oPicture.EnableBuffer(nScaled, True, nScale)
                oPicture.Line(0, 0, 2.5F, 10, 2.5F, &HFF)
                oPicture.DrawBuffer(nScaled)
                oGDI.RenderBuffer(nScaled)
            End Using
            Assert.Equal(Color.Red.ToArgb, oBitmap.GetPixel(100, 10).ToArgb)
            Assert.Equal(Color.White.ToArgb, oBitmap.GetPixel(100, 30).ToArgb)
            Assert.Equal(Color.Blue.ToArgb, oBitmap.GetPixel(40, 40).ToArgb)
            Assert.Equal(Color.Yellow.ToArgb, oBitmap.GetPixel(120, 80).ToArgb)
            Assert.Equal(Color.White.ToArgb, oBitmap.GetPixel(105, 55).ToArgb)
            Assert.Equal(Color.Red.ToArgb, oBitmap.GetPixel(170, 50).ToArgb)
            Assert.Equal(Color.White.ToArgb, oBitmap.GetPixel(170, 30).ToArgb)
            Dim fnDrawn = Function(x As Integer, y As Integer) Enumerable.Range(-1, 3).Any(Function(dx) Enumerable.Range(-1, 3).Any(Function(dy) oBitmap.GetPixel(x + dx, y + dy).ToArgb <> Color.White.ToArgb))
            Assert.True(fnDrawn(24, 91))
            Assert.False(fnDrawn(35, 65))
            Assert.False(fnDrawn(46, 91))
            oGDI.Terminate()
        End Using
    End Sub

End Class
