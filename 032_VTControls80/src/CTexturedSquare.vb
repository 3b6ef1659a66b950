' Each CTexturedSquare describes how one control style is cut from the shared controls bitmap. It
' holds pixel sizes, the offsets for each visual state, the bitmap size, a transparency mask and
' four (U,V) texture coordinate pairs. CVTControlsLib.InitializeTexture fills the Friend and
' public fields in one pass. Outside the assembly, callers read the public fields directly and
' read the Friend values through the read-only properties. Each property getter copies its backing
' field inside a Try block. If FilterNativeException accepts an exception, the getter logs it and
' returns the type's default, 0.
Imports System.Math
Imports System.Runtime.InteropServices
Imports VTBase80.modOTError

Public Class CTexturedSquare    'Concrete class
    'Interface Variables:
    Friend mlTransparentColor As Integer  'Mask
    ''' <summary>
    ''' This is the pixel edge length of the square bitmap, 256 as set by InitializeTexture. Every
    ''' texture coordinate below is divided by it.
    ''' </summary>
    Friend mnBitmapSize As Integer
    ''' <summary>
    ''' These hold normalized coordinates computed as (pixel + 0.5) / mnBitmapSize, so they point at
    ''' pixel centres. For example, pixel 10 gives 10.5 / 256, about 0.041.
    ''' </summary>
    Friend mfTU1, mfTV1, mfTU2, mfTV2 As Single
    Friend mfTU3, mfTV3, mfTU4, mfTV4 As Single
    
    ''' <summary>
    ''' The size and offset fields below are copied unchanged from the InitializeTexture arguments
    ''' of the same names.
    ''' </summary>
    Public nWidth As Integer
    Public nHeight As Integer
    Public bCaptionUsesBorder As Boolean
    Public nBorderWidth As Integer
    Public nBorderHeight As Integer
    Public nOffsetX_Clicked As Integer
    Public nOffsetY_Clicked As Integer
    Public nOffsetX_MouseOver As Integer
    Public nOffsetY_MouseOver As Integer


'HScrollbars & VScrollbars
    Public nPXHeight As Integer  'Scrollbar height  (== nBorderHeight)
    Public nPXWidthArrow As Single   'Arrow width    (== nBorderWidth)
    Public nPXWidthBand As Single   'Band width     (== nWidth)
    Public nPXWidthSlider As Single   'Slider width   (== nWidth2)
    ''' <summary>
    ''' This always equals nOffsetX_Clicked after InitializeTexture.
    ''' </summary>
    Public nOffsetX_LeftRightClicked As Integer
    Public nOffsetY_LeftRightClicked As Integer
'VScrollbars
    Public nPXWidth As Integer  '(== nBorderWidth)
    Public nPXHeightArrow As Single  '(== nBorderHeight)
    Public nPXHeightBand As Single  '(== nHeight)
    Public nPXHeightSlider As Single  '(== nHeight2)
    Public nOffsetX_TopBottomClicked As Integer
    Public nOffsetY_TopBottomClicked As Integer

'Option Buttons (State1)
    Public nOffsetX_Selected As Integer  'Selected option button (== nOffsetX_State1)
    Public nOffsetY_Selected As Integer  '(== nOffsetY_State1)
Public nOffsetX_Checked As Integer  'Checked checkbox (== nOffsetX_State1)
    Public nOffsetY_Checked As Integer  '(== nOffsetY_State1)
''' <summary>
''' The grayed offsets come from the State2 pair.
''' </summary>
Public nOffsetX_Grayed As Integer   'Grayed/Unavailable (option) buttons (== nOffsetX_State2)
    Public nOffsetY_Grayed As Integer   '(== nOffsetY_State2)

    ''' <summary>
    ''' Returns 0 while the object has not been through InitializeTexture.
    ''' </summary>
    Public ReadOnly Property nBitmapSize() As Integer
        Get
            ' This buffer is handed to the exception filter, and its contents are appended to the
            ' logged stack text.
            Dim sNativeInfo As String = String.Empty

            Try
                nBitmapSize = mnBitmapSize
            Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try

        End Get
    End Property

    ''' <summary>
    ''' fTU1 pairs with fTV1 to form the first of four (U,V) corners. Each pair matches the
    ''' nTUn/nTVn arguments of InitializeTexture.
    ''' </summary>
    Public ReadOnly Property fTU1() As Single
        Get
            Dim sNativeInfo As String = String.Empty

            Try
                fTU1 = mfTU1
            Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try

        End Get
    End Property


    Public ReadOnly Property fTV1() As Single
        Get
            Dim sNativeInfo As String = String.Empty

            Try
                fTV1 = mfTV1
            Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try

        End Get
    End Property

    Public ReadOnly Property fTU2() As Single
        Get
            Dim sNativeInfo As String = String.Empty

            Try
                fTU2 = mfTU2
            Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try

        End Get
    End Property

    Public ReadOnly Property fTV2() As Single
        Get
            Dim sNativeInfo As String = String.Empty

            Try
                fTV2 = mfTV2
            Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try

        End Get
    End Property

    ''' <summary>
    ''' The third and fourth pairs follow the same (pixel + 0.5) / size rule as the first two.
    ''' </summary>
    Public ReadOnly Property fTU3() As Single
        Get
            Dim sNativeInfo As String = String.Empty

            Try
                fTU3 = mfTU3
            Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try

        End Get
    End Property

    Public ReadOnly Property fTV3() As Single
        Get
            Dim sNativeInfo As String = String.Empty

            Try
                fTV3 = mfTV3
            Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try

        End Get
    End Property

    Public ReadOnly Property fTU4() As Single
        Get
            Dim sNativeInfo As String = String.Empty

            Try
                fTU4 = mfTU4
            Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try

        End Get
    End Property

    ''' <summary>
    ''' fTV4 is the last coordinate. All eight getters share the same log-and-return-default
    ''' handling.
    ''' </summary>
    Public ReadOnly Property fTV4() As Single
        Get
            Dim sNativeInfo As String = String.Empty

            Try
                fTV4 = mfTV4
            Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try

        End Get
    End Property

End Class
