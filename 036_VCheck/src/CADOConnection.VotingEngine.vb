Namespace Global.VTUtility80

    ''' <summary>
    ''' The members of the connection the voting engine's blocks use to open, check and read their
    ''' strategy tables.
    ''' </summary>
    Partial Public Class CADOConnection

        ''' <summary>
        ''' A connection to the Data Source of sConnectionString. The files of this engine carry no
        ''' password, so sPassword opens them as any other.
        ''' </summary>
        Public Sub New(ByVal sConnectionString As String, ByVal sPassword As String)
            Me.New(sConnectionString)
        End Sub

        ''' <summary>A connection to the same file as an OLE DB connection.</summary>
        Public Sub New(ByVal oConnection As System.Data.OleDb.OleDbConnection)
            Me.New(oConnection.ConnectionString)
        End Sub

        Public ReadOnly Property State() As ConnectionState
            Get
                If moDB Is Nothing Then Return ConnectionState.Closed
                Return ConnectionState.Open
            End Get
        End Property

        ''' <summary>True when the table has a field of that name.</summary>
        Public Function FieldExists(ByVal sTableName As String, ByVal sFieldName As String) As Boolean
            Return FindColumn(TableColumns(sTableName), sFieldName) IsNot Nothing
        End Function

        ''' <summary>The rows of a query, read forward only.</summary>
        Public Function GetDataReader(ByVal sSQL As String) As System.Data.Common.DbDataReader
            Return GetDataReaderEx(sSQL)
        End Function

        ''' <summary>The rows of a query as a view of a table named sTableName.</summary>
        Public Function GetDataView(ByVal sSQL As String, ByVal sTableName As String) As DataView
            Return GetDataTable(sSQL, sTableName).DefaultView
        End Function

        ''' <summary>FieldTypeCheck for a field that needs no auto increment and no default.</summary>
        Public Function FieldTypeCheck(ByVal sTableName As String, ByVal sFieldName As String, ByVal nType As System.Data.OleDb.OleDbType, ByVal nSize As Integer, ByVal bRequired As Boolean) As Boolean
            Return FieldTypeCheck(sTableName, sFieldName, nType, nSize, bRequired, False, Nothing)
        End Function

        ''' <summary>True when every one of the fields is part of the table's primary key.</summary>
        Public Function PrimaryKeyCheck(ByVal sTableName As String, ByVal ParamArray asFieldNames() As String) As Boolean
            Dim oColumns As DataTable = TableColumns(sTableName)
            For Each sFieldName As String In asFieldNames
                Dim oColumn As DataRow = FindColumn(oColumns, sFieldName)
                If oColumn Is Nothing OrElse CInt(oColumn("pk")) = 0 Then Return False
            Next
            Return True
        End Function

        ''' <summary>
        ''' A data set of the two tables, the child's rows related to the parent's on the two
        ''' columns (the relation sRelation; no constraints, so either table may be edited alone).
        ''' </summary>
        Public Shared Function ConnectTables(ByVal sRelation As String, ByVal dtParent As DataTable, ByVal sParentColumn As String, ByVal dtChild As DataTable, ByVal sChildColumn As String) As DataSet
            Dim oDataSet As New DataSet
            For Each dt As DataTable In New DataTable() {dtParent, dtChild}
                If dt.DataSet IsNot Nothing Then
                    dt.DataSet.Relations.Clear()
                    dt.DataSet.Tables.Remove(dt)
                End If
                oDataSet.Tables.Add(dt)
            Next
            oDataSet.Relations.Add(sRelation, dtParent.Columns(sParentColumn), dtChild.Columns(sChildColumn), False)
            Return oDataSet
        End Function

    End Class

End Namespace
