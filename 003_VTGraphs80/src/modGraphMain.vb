' Holds shared constants and helpers: exception logging behind a native filter, a texture loader
' that runs only while the handle is -1, and TBO-to-date conversions through the given IOTDP.
Option Strict On

Imports System.Runtime.InteropServices
Imports VTBase80
Imports VTUtility80

Friend Module modGraphMain

    Public Const BOX_DIM As Short = 3
    Public Const SELECTEDCOLOR As Integer = -192
    Public Const BITMAPPATH As String = "\Textures\AlertGraph.bmp"
    Public Const BITMAPSIZE As Short = 32
    Friend Const PROJECT_NAME As String = "Graph Library"

    Public Sub Main()

        Dim sEx As String = String.Empty

        Try

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sEx)

            ' sEx was passed to the When filter, which runs before the stack unwinds; its text is
            ' logged after the managed stack trace.
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sEx, True)

        End Try

    End Sub

    Public Sub InitTexture(ByVal oPicture As IOTPicture, ByRef lTexture As Integer)
        If lTexture = -1 Then
            ' ToOle(Magenta) is &H00FF00FF; Or with &HFF000000 gives &HFFFF00FF, which as Integer
            ' is -65281. The ByRef handle keeps the result, so later calls skip loading.
            lTexture = oPicture.LoadTexture(AppPath & BITMAPPATH, BITMAPSIZE, System.Drawing.ColorTranslator.ToOle(System.Drawing.Color.Magenta) Or &HFF000000)
        End If
    End Sub

    Friend Function ConvertTBOToDate(ByVal fTBO As Single, ByVal oDp As IOTDP, ByVal bShowAcrossTimeframes As Boolean, ByVal nPeriodInSettings As enuPeriodicity, ByVal nCompressionInSettings As Short) As Date
        'This routine does not require settings info.
        ConvertTBOToDate = oDp.ConvertTBOToDate(CInt(fTBO), oDp.Periodicity, oDp.Compression)
    End Function

    Friend Function ConvertDateToTBO(ByVal dDate As Date, ByVal oDp As IOTDP, ByVal bShowAcrossTimeframes As Boolean, ByVal nPeriodInSettings As Integer, ByVal nCompressionInSettings As Short) As Single
        'This routine does not require settings info.
        ConvertDateToTBO = oDp.ConvertDateToTBO(dDate, oDp.Periodicity, oDp.Compression)
    End Function

End Module
