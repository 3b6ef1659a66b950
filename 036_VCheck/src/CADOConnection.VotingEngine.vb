Namespace Global.VTUtility80

    ''' <summary>
    ''' Members of the connection its callers use to check a database: whether it is open and
    ''' whether a table has a field.
    ''' </summary>
    Partial Public Class CADOConnection

        Public ReadOnly Property State() As ConnectionState
            Get
                If moDB Is Nothing Then Return ConnectionState.Closed
                Return ConnectionState.Open
            End Get
        End Property

        ''' <summary>True when the table has a field of that name.</summary>
        Public Function FieldExists(ByVal sTableName As String, ByVal sFieldName As String) As Boolean
            Return GetDataTable("SELECT * FROM [" & sTableName & "] WHERE 1=0", "").Columns.Contains(sFieldName)
        End Function

    End Class

End Namespace
