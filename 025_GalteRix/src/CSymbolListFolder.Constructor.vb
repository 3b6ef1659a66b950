Option Strict On
Option Explicit On

Partial Public Class CSymbolListFolder

    ''' <summary>A folder of the name; its ID and flags are set by whoever adds it.</summary>
    Public Sub New(ByVal sFolderName As String)
        msFolderName = sFolderName
        msFolderID = ""
    End Sub

End Class
