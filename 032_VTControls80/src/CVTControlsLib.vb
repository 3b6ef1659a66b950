' CVTControlsLib is the COM-visible entry point of the controls library. It sets up error logging
' and fills the shared texture table. InitError stores the application path and starts the shared
' error log, so it belongs before other calls whose failures should be logged. InitializeTexture
' builds or refreshes one CTexturedSquare per texture style in the module array gaoTexture.
' Textures hands those same instances to callers. ErrorOccurred, ResetError and TestErrorHandling
' forward to the shared error module. Every member wraps its work in a Try whose filtered Catch
' logs native exceptions instead of letting them reach the COM caller.
Imports System.Runtime.InteropServices
Imports VTBase80.modOTError
Imports VTUtility80.modAppUtils
Imports VTUtility80.modUtility
Imports System.Math

''' <summary>
''' The three IDs give the class, interface and event identities for COM registration. Changing them
''' breaks clients already bound to them.
''' </summary>
<ComClass(CVTControlsLibClassID, CVTControlsLibInterfaceID, CVTControlsLibEventID)> _
Public Class CVTControlsLib
    ''' <summary>
    ''' nIndex is a texture style value and is used directly as an array index. A style not yet
    ''' passed to InitializeTexture returns Nothing.
    ''' </summary>
    Public ReadOnly Property Textures(ByVal nIndex As Short) As CTexturedSquare
        Get
            Dim sNativeInfo As String = String.Empty

            Try
                ' This returns the stored instance itself, so a later InitializeTexture on the
                ' same style changes the object a caller already holds.
                Textures = gaoTexture(nIndex)
            Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try

        End Get
    End Property

    Public Sub InitError(sAppPath As String, sLogFileName As String)
        Dim sNativeInfo As String = String.Empty

        Try
            ' The path is kept in gsAppPath before logging is started.
            gsAppPath = sAppPath
            VTBase80.modOTError.InitError(sAppPath, sLogFileName)
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Sub

    ''' <summary>
    ''' Returns False if the forwarded call throws and the exception is logged, because that is the
    ''' default Boolean result.
    ''' </summary>
    Public Function ErrorOccurred() As Boolean
        Dim sNativeInfo As String = String.Empty

        Try
            ErrorOccurred = VTBase80.modOTError.ErrorOccurred()
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Function

    Public Sub ResetError()
        Dim sNativeInfo As String = String.Empty

        Try
            VTBase80.modOTError.ResetError()
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Sub

    Public Sub TestErrorHandling(bErrorHasBeenSolved As Boolean)
        ' This text is passed as the Source of the raised test error.
        Const sUnhandled As String = "CVTControls.TestErrorHandling"
        Dim sNativeInfo As String = String.Empty

        Try
            ' The inner Catch logs the raised error, so the method returns normally for either
            ' flag value. The error number is -1 when bErrorHasBeenSolved is True and -2
            ' otherwise.
            Try
                Err.Raise(TIIf(bErrorHasBeenSolved, -1, -2), sUnhandled, "Testing error handling")
            Catch exTest As Exception
                LogError(exTest, Err.Number, Err.Description, False)
            End Try
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    ''' <summary>
    ''' All pixel arguments are in bitmap pixels. The nTU/nTV arguments are pixel corners that are
    ''' turned into normalized coordinates. nWidth2 and nHeight2 are used only for the scrollbar
    ''' slider sizes.
    ''' </summary>
    Public Sub InitializeTexture( _
        ByVal nStyle As IVTControls.enuTextureID, _
        ByVal bCaptionUsesBorder As Boolean, _
        ByVal nBorderWidth As Integer, _
        ByVal nBorderHeight As Integer, _
        ByVal nWidth As Integer, _
        ByVal nHeight As Integer, _
        ByVal nWidth2 As Integer, _
        ByVal nHeight2 As Integer, _
        ByVal nOffsetX_MouseOver As Integer, ByVal nOffsetY_MouseOver As Integer, _
        ByVal nOffsetX_Clicked As Integer, ByVal nOffsetY_Clicked As Integer, _
        ByVal nOffsetX_State1 As Integer, ByVal nOffsetY_State1 As Integer, _
        ByVal nOffsetX_State2 As Integer, ByVal nOffsetY_State2 As Integer, _
        ByVal nTU1 As Integer, ByVal nTV1 As Integer, _
        ByVal nTU2 As Integer, ByVal nTV2 As Integer, _
        ByVal nTU3 As Integer, ByVal nTV3 As Integer, _
        ByVal nTU4 As Integer, ByVal nTV4 As Integer _
        )
        Dim sNativeInfo As String = String.Empty

        Try
            Dim sPath As String
            Dim nSize As Integer
            sPath = AppPath & "\Textures\Controls.bmp"
            ' This equals TEXTURESIZE in modMain. Every coordinate below is divided by it, so it
            ' must match the real bitmap edge.
            nSize = 256

            ' Array elements start as Nothing: the slot gets its CTexturedSquare the first time.
            If gaoTexture(nStyle) Is Nothing Then gaoTexture(nStyle) = New CTexturedSquare
            ' A repeated call for the same style overwrites the fields of the existing object
            ' instead of replacing it.
            With gaoTexture(nStyle)
                .mnBitmapSize = nSize
                .mlTransparentColor = -65281 'RGB(255, 0, 255)
                .bCaptionUsesBorder = bCaptionUsesBorder
                .nWidth = nWidth
                .nHeight = nHeight
                .nBorderWidth = nBorderWidth
                .nBorderHeight = nBorderHeight
                .nOffsetX_MouseOver = nOffsetX_MouseOver
                .nOffsetY_MouseOver = nOffsetY_MouseOver
                .nOffsetX_Clicked = nOffsetX_Clicked
                .nOffsetY_Clicked = nOffsetY_Clicked
                ' State1 feeds both the selected and the checked offsets, and State2 feeds the
                ' grayed offsets.
                .nOffsetX_Selected = nOffsetX_State1
                .nOffsetY_Selected = nOffsetY_State1
                .nOffsetX_Checked = nOffsetX_State1
                .nOffsetY_Checked = nOffsetY_State1
                .nOffsetX_Grayed = nOffsetX_State2
                .nOffsetY_Grayed = nOffsetY_State2

                ' Scrollbar sizes reuse the general arguments: arrows take the border size, the
                ' band takes nWidth or nHeight, and the slider takes nWidth2 or nHeight2.
                .nPXWidthArrow = nBorderWidth  'Arrow width
                .nPXHeight = nBorderHeight  'Scrollbar height
                .nPXWidthBand = nWidth  'HScrollbar band width
                .nPXWidthSlider = nWidth2  'HScrollbar slider width
                .nOffsetX_LeftRightClicked = nOffsetX_Clicked
                .nOffsetY_LeftRightClicked = nOffsetY_Clicked

                ' The vertical scrollbar mirrors the horizontal block with height and width
                ' swapped. Its clicked offsets also come from the general clicked pair.
                .nPXWidth = nBorderWidth  'VScrollbar button width == nBorderWidth
                .nPXHeightArrow = nBorderHeight ' Arrow height  == nBorderHeight
                .nPXHeightBand = nHeight  'Band height == nHeight
                .nPXHeightSlider = nHeight2  'Slider height == nHeight2
                .nOffsetX_TopBottomClicked = nOffsetX_Clicked  '== nOffsetX_Clicked
                .nOffsetY_TopBottomClicked = nOffsetY_Clicked  '== nOffsetY_Clicked

                ' The +0.5F makes the arithmetic Single and centres the sample on the pixel. For
                ' example, nTU1 = 64 gives 64.5 / 256 = 0.251953125.
                .mfTU1 = (nTU1 + 0.5F) / nSize
                .mfTV1 = (nTV1 + 0.5F) / nSize
                .mfTU2 = (nTU2 + 0.5F) / nSize
                .mfTV2 = (nTV2 + 0.5F) / nSize
                .mfTU3 = (nTU3 + 0.5F) / nSize
                .mfTV3 = (nTV3 + 0.5F) / nSize
                .mfTU4 = (nTU4 + 0.5F) / nSize
                .mfTV4 = (nTV4 + 0.5F) / nSize

            End With
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Sub

End Class
