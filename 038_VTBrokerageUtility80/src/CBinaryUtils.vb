Imports System.IO

''' <summary>
''' Strings in the order's binary form: BinaryWriter's own length-prefixed string, with Nothing
''' written as an empty string.
''' </summary>
Public Class CBinaryUtils

    Private Sub New()
    End Sub

    Public Shared Sub StringToBinary(ByVal sString As String, ByVal oWriter As BinaryWriter)
        If sString Is Nothing Then sString = ""
        oWriter.Write(sString)
    End Sub

    Public Shared Function StringFromBinary(ByVal oReader As BinaryReader) As String
        Return oReader.ReadString()
    End Function

End Class
