' Two classes of 039 VTCore80 that the program (022) names and that no part holds yet. They stand
' here, in their own namespace, until 039 compiles; then they move there (and leave this file).
Namespace Global.VTCore80

    ''' <summary>
    ''' A chart window that floats on its own beside the main window (Plot Floating in the focus
    ''' list's menu). The main window closes all of them with Window > Close All Charts.
    ''' </summary>
    Public Class frmChartFloating
        Inherits VTBase80.frmBase
    End Class

    ''' <summary>
    ''' The files symbols can be imported from, for the import dialogs' filters.
    ''' </summary>
    Public Class CSymbolImport

        ''' <summary>
        ''' The dialog filter (description|pattern) of an import type; empty for a type that cannot
        ''' be read here (Excel).
        ''' </summary>
        Public Function FileFilterInfo(ByVal nType As enuImportType) As String
            Select Case nType
                Case enuImportType.enuImportTypeMDB
                    Return TL("Access Databases (*%1)|*%2", ".mdb", ".mdb")
                Case enuImportType.enuImportTypeText
                    Return TL("Text Files (*%1;*%2)|*%1;*%2", ".txt", ".csv")
                Case Else
                    Return String.Empty
            End Select
        End Function

    End Class

End Namespace
