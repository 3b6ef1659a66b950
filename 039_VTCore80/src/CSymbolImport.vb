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
