' Converts strings to and from Base64 text: one pair goes through ASCII bytes and the other
' through UTF-8 bytes. Each function stands alone and keeps no state. Input that is not valid
' Base64 makes System.Convert.FromBase64String throw.
Option Strict Off
Option Explicit On

Imports System.Text

Friend Module modTextUtils

    Public Function ConvertBase64StringToASCII(sBase64String As String) As String

        Dim yBinary() As Byte
        Dim sASCII As String

        yBinary = System.Convert.FromBase64String(sBase64String)
        ' ASCII decoding turns any byte above 127 into '?', so only 7-bit text survives.
        sASCII = ASCIIEncoding.ASCII.GetString(yBinary)

        Return sASCII

    End Function

    Public Function ConvertASCIIStringToBase64(sASCIIString As String) As String

        Dim yBinary() As Byte
        Dim sBase64 As String

        ' Non-ASCII characters are encoded as '?', so they are lost in an ASCII round trip.
        yBinary = Encoding.ASCII.GetBytes(sASCIIString)
        sBase64 = System.Convert.ToBase64String(yBinary)

        Return sBase64

    End Function

    Public Function ConvertBase64StringToUTF8(sBase64String As String) As String

        Dim yBinary() As Byte
        Dim sUTF8 As String

        yBinary = System.Convert.FromBase64String(sBase64String)
        sUTF8 = Encoding.UTF8.GetString(yBinary)

        Return sUTF8

    End Function

    Public Function ConvertUTF8StringToBase64(sUTF8String As String) As String

        Dim yBinary() As Byte
        Dim sBase64 As String

        yBinary = Encoding.UTF8.GetBytes(sUTF8String)
        sBase64 = System.Convert.ToBase64String(yBinary)

        Return sBase64

    End Function

End Module
