Option Compare Text
Option Strict Off
Option Explicit On 

Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports System.Runtime.InteropServices
Public Module modLocalize

#Region "Public Method: TL()"
''' <summary>
''' TL("hello %1", 555) returns "hello 555"; with no arguments UBound is -1, so only the escapes are
''' expanded.
''' </summary>
Public Function TL(ByVal sFormat As String, ByVal ParamArray asArguments() As Object) As String
    
    '---this routine calls the translator and does any argument substition
    'prior to returning the translated string.

    'example usage; TL("hello %1", 555)

    'output from php$ voc /merge  -hello %1:D:\VisTra60\templates\vistra
    ':60\vtapp.html->D:\vistra60\templates\locale\spanish.xml

    'msgid: hello %1
    'msgstr: buenas tarde %1

    Dim sHdr As String = String.Empty

    ' Only exceptions that pass FilterNativeException are caught; TL then returns Nothing, and any
    ' other exception reaches the caller.
    Try
        Dim sTempFormat As String
        Dim iLoop As Integer

        sFormat = TranslateString(sFormat)

        'translate any escapes, too
        sFormat = Replace(sFormat, "\n", vbCrLf)
        ' Escapes are expanded before arguments go in, so a "\n" inside an argument stays literal.
        sFormat = Replace(sFormat, "\t", Chr(9))

        'you can often avoid most of the following logic if you write your 'routine to simply use a counter as arg[0]  in your sFormat.  For 
        'most of my updates, an approach like this has been adequate, and 
        'much easier to follow.

        For iLoop = UBound(asArguments) To 0 Step -1
            ' Highest index first, so "%10" is filled before "%1"; otherwise "%1" would take its
            ' prefix and leave the first argument followed by "0".
            If asArguments(iLoop) Is Nothing Then
                sFormat = Replace(sFormat, "%" & CStr(iLoop + 1), "(nothing)", 1, -1, CompareMethod.Binary)
            Else
                sFormat = Replace(sFormat, "%" & CStr(iLoop + 1), asArguments(iLoop).ToString, 1, -1, CompareMethod.Binary)
            End If
        Next

        TL = sFormat

        Exit Function

    Catch ex As Exception When FilterNativeException(IntPtr.Zero, sHdr)
        ' //it IS a native exception - see catch for FilterNativeException
        LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sHdr, False)

    End Try
End Function
#End Region

#Region "Private Method: TranslateString"
Private Function TranslateString(ByVal sFormat As String) As String
    TranslateString = sFormat
End Function
#End Region

#Region "Public Method: InitializeLocalization()"
Public Sub InitializeLocalization(ByVal sPath As String, ByVal sADOCNS As String)
    Dim sHdr As String = String.Empty

    Try

    Catch ex As Exception When FilterNativeException(IntPtr.Zero, sHdr)
        ' //it IS a native exception - see catch for FilterNativeException
        LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sHdr, False)

    End Try
End Sub
#End Region

End Module
