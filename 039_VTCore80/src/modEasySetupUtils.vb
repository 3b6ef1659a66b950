' Starts a new line in hand-indented XML output, writing a CRLF followed by three spaces for each
' indent level.
Imports System.Xml

Friend Module modEasySetupUtils

    '========================================================================
    ' Xml Document Utilities
    '========================================================================
    Public Sub XMLNewLine(ByVal xmlFile As XmlTextWriter, ByVal nIndent As Integer)

        ' For example, nIndent 2 writes a CRLF and 6 spaces. A zero or negative nIndent writes
        ' only the CRLF, so StrDup is never given a negative count.
        If nIndent > 0 Then
            xmlFile.WriteWhitespace(vbCrLf & StrDup(3 * nIndent, " "c))
        Else
            xmlFile.WriteWhitespace(vbCrLf)
        End If

    End Sub

End Module
