Option Strict On

''' <summary>
''' Reads and writes the script files (plain text).
''' </summary>
Public Class CFile

    Public Shared Function Load(ByVal sPath As String) As String
        Return IO.File.ReadAllText(sPath)
    End Function

    Public Shared Sub Save(ByVal sPath As String, ByVal sText As String)
        IO.File.WriteAllText(sPath, sText)
    End Sub

End Class
