Public Class ControlsLibTests

    ''' A texture set up through the library lands in its slot: sizes, the state offsets (State1 for
    ''' selected and checked, State2 for grayed), the scrollbar metrics and the texel centres of the
    ''' 256-pixel texture file; a slot set up again keeps its object and takes the new values.
    <Fact>
    Public Sub TextureSetUpInItsSlot()
        Dim oLib As New CVTControlsLib
        oLib.InitializeTexture(IVTControls.enuTextureID.enuTextureHScrollbar, True, 4, 16, 20, 18, 12, 14, 1, 2, 3, 4, 5, 6, 7, 8, 0, 10, 255, 30, 40, 50, 60, 70)
        Dim oTexture As CTexturedSquare = oLib.Textures(IVTControls.enuTextureID.enuTextureHScrollbar)
        Assert.True(oTexture.bCaptionUsesBorder)
        Assert.Equal(256, oTexture.nBitmapSize)
        Assert.Equal({20, 18, 4, 16}, {oTexture.nWidth, oTexture.nHeight, oTexture.nBorderWidth, oTexture.nBorderHeight})
        Assert.Equal({1, 2, 3, 4}, {oTexture.nOffsetX_MouseOver, oTexture.nOffsetY_MouseOver, oTexture.nOffsetX_Clicked, oTexture.nOffsetY_Clicked})
        Assert.Equal({5, 6, 5, 6, 7, 8}, {oTexture.nOffsetX_Selected, oTexture.nOffsetY_Selected, oTexture.nOffsetX_Checked, oTexture.nOffsetY_Checked, oTexture.nOffsetX_Grayed, oTexture.nOffsetY_Grayed})
        Assert.Equal({4.0F, 20, 12, 14}, {oTexture.nPXWidthArrow, oTexture.nPXWidthBand, oTexture.nPXWidthSlider, oTexture.nPXHeightSlider})
        Assert.Equal(0.5F / 256, oTexture.fTU1)
        Assert.Equal(10.5F / 256, oTexture.fTV1)
        Assert.Equal(255.5F / 256, oTexture.fTU2)
        Assert.Equal(70.5F / 256, oTexture.fTV4)
        Assert.Null(oLib.Textures(IVTControls.enuTextureID.enuTextureFrame))

        oLib.InitializeTexture(IVTControls.enuTextureID.enuTextureHScrollbar, False, 4, 16, 21, 18, 12, 14, 1, 2, 3, 4, 5, 6, 7, 8, 0, 10, 255, 30, 40, 50, 60, 70)
        Assert.Same(oTexture, oLib.Textures(IVTControls.enuTextureID.enuTextureHScrollbar))
        Assert.Equal(21, oTexture.nWidth)
    End Sub

    ''' The library's error plumbing: the test error is logged into the file InitError names and
    ''' reported by ErrorOccurred until ResetError.
    <Fact>
    Public Sub TestErrorIsLoggedUntilReset()
        Dim sDir As String = IO.Path.Combine(IO.Path.GetTempPath(), "VTControls80.Tests", Guid.NewGuid.ToString("N"))
        IO.Directory.CreateDirectory(sDir)
        Dim oLib As New CVTControlsLib
        oLib.InitError(sDir, "Controls.Log")
        Assert.False(oLib.ErrorOccurred())
        oLib.TestErrorHandling(True)
        Assert.True(oLib.ErrorOccurred())
        Assert.Contains("Testing error handling", IO.File.ReadAllText(IO.Path.Combine(sDir, "Controls.Log")))
        oLib.ResetError()
        Assert.False(oLib.ErrorOccurred())
    End Sub

End Class
