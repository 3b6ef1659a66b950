' A stand-in for Microsoft.VisualBasic.Compatibility.VB6 (the VB6 compatibility helpers of .NET
' Framework), which can't be had here: Mono does not ship it. Only the members the program calls.
Namespace Microsoft.VisualBasic.Compatibility.VB6

    ''' <summary>
    ''' VB6 measured windows in twips, 1440 to the inch; these convert between twips and the
    ''' screen's pixels at the screen's resolution (96 dpi: 15 twips to a pixel).
    ''' </summary>
    Public Module TwipsSupport

        Private Const TWIPS_PER_INCH As Double = 1440

        Public Function TwipsToPixelsX(ByVal X As Double) As Double
            Return X * ScreenDpi(True) / TWIPS_PER_INCH
        End Function

        Public Function TwipsToPixelsY(ByVal Y As Double) As Double
            Return Y * ScreenDpi(False) / TWIPS_PER_INCH
        End Function

        Public Function PixelsToTwipsX(ByVal X As Double) As Double
            Return X * TWIPS_PER_INCH / ScreenDpi(True)
        End Function

        Public Function PixelsToTwipsY(ByVal Y As Double) As Double
            Return Y * TWIPS_PER_INCH / ScreenDpi(False)
        End Function

        Private Function ScreenDpi(ByVal bHorizontal As Boolean) As Double
            Using oGraphics As System.Drawing.Graphics = System.Drawing.Graphics.FromHwnd(IntPtr.Zero)
                Return If(bHorizontal, oGraphics.DpiX, oGraphics.DpiY)
            End Using
        End Function

    End Module

End Namespace
