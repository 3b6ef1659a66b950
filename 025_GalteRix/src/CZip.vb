Option Strict Off
Option Explicit On

''' <summary>Zip archives the data service sends files in (SharpZipLib does the work).</summary>
Public Class CZip

    ''' <summary>Extracts every file of the archive into sFolder.</summary>
    Public Shared Sub UnZip(ByVal sZipFile As String, ByVal sFolder As String)
        Dim oZip As New ICSharpCode.SharpZipLib.Zip.FastZip
        oZip.ExtractZip(sZipFile, sFolder, Nothing)
    End Sub

End Class
