Namespace Global.VTUtility80

    ''' <summary>
    ''' A connection to a strategy or results database, opened from an OLE DB (Jet) connection
    ''' string; only its Data Source is used. The program calls it as VTUtility80.CADOConnection.
    ''' It stands here, beside modDBUtils, and works through the same DAO engine as CIni, so both
    ''' read and write the same file with the same SQL.
    ''' </summary>
    Partial Public Class CADOConnection
        Implements IDisposable

        Private msPath As String
        Private moDB As dao.Database

        Public Sub New(ByVal sConnectionString As String)
            Dim oMatch As System.Text.RegularExpressions.Match = System.Text.RegularExpressions.Regex.Match(sConnectionString, "Data Source=([^;]*)", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
            msPath = oMatch.Groups(1).Value.Trim().Trim(""""c)
        End Sub

        ''' <summary>A connection that Open(connection string) opens later.</summary>
        Public Sub New()
        End Sub

        ''' <summary>Opens the database that the connection string's Data Source names.</summary>
        Public Sub Open(ByVal connectionString As String)
            Dim oMatch As System.Text.RegularExpressions.Match = System.Text.RegularExpressions.Regex.Match(connectionString, "Data Source=([^;]*)", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
            msPath = oMatch.Groups(1).Value.Trim().Trim(""""c)
            Open()
        End Sub

        ''' <summary>The connection string (its Data Source) of this connection.</summary>
        Public ReadOnly Property Connection() As CConnectionInfo
            Get
                Dim oBuilder As New CConnectionInfo(Me)
                oBuilder.Add("Data Source", msPath)
                Return oBuilder
            End Get
        End Property

        ''' <summary>
        ''' The connection string of a connection, and the schema of its database as an OLE DB
        ''' connection gives it.
        ''' </summary>
        Public Class CConnectionInfo
            Inherits System.Data.Common.DbConnectionStringBuilder

            Private ReadOnly moConnection As CADOConnection

            Friend Sub New(ByVal oConnection As CADOConnection)
                moConnection = oConnection
            End Sub

            ''' <summary>
            ''' The columns schema (OleDbSchemaGuid.Columns): one row per column, with TABLE_NAME,
            ''' COLUMN_NAME and ORDINAL_POSITION, of the table the third restriction names.
            ''' </summary>
            Public Function GetOleDbSchemaTable(ByVal oSchema As Guid, ByVal aoRestrictions() As Object) As DataTable
                If oSchema <> System.Data.OleDb.OleDbSchemaGuid.Columns Then Throw New NotSupportedException("Only the columns schema is available.")
                Dim sTable As String = CStr(aoRestrictions(2))
                Dim oSchemaTable As New DataTable("Columns")
                oSchemaTable.Columns.Add("TABLE_NAME", GetType(String))
                oSchemaTable.Columns.Add("COLUMN_NAME", GetType(String))
                oSchemaTable.Columns.Add("ORDINAL_POSITION", GetType(Long))
                Dim oColumns As DataColumnCollection = moConnection.GetDataTable("SELECT * FROM [" & sTable & "] WHERE 1=0", sTable).Columns
                For nColumn As Integer = 0 To oColumns.Count - 1
                    oSchemaTable.Rows.Add(sTable, oColumns(nColumn).ColumnName, CLng(nColumn + 1))
                Next
                Return oSchemaTable
            End Function

        End Class

        ''' <summary>The rows of a query, read forward only.</summary>
        Public Function GetDataReaderEx(ByVal sSQL As String) As System.Data.Common.DbDataReader
            Return GetDataTable(sSQL, "").CreateDataReader()
        End Function

        ''' <summary>Opens the database file; a missing file raises the engine's error.</summary>
        Public Sub Open()
            moDB = VCheck.modGlobals.goDBEngine.OpenDatabase(msPath, False, False)
        End Sub

        Public Sub Close()
            If moDB IsNot Nothing Then
                moDB.Close()
                moDB = Nothing
            End If
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Close()
        End Sub

        ''' <summary>Begins a transaction of the open database; Close rolls back one not committed.</summary>
        Public Sub BeginTrans()
            moDB.BeginTrans()
        End Sub

        Public Sub CommitTrans()
            moDB.CommitTrans()
        End Sub

        ''' <summary>True when the open database has a table (or linked table) of that name.</summary>
        Public Function TableExists(ByVal sTableName As String) As Boolean
            Return modDBUtils.DAOTableExists(moDB, sTableName)
        End Function

        ''' <summary>
        ''' Runs a statement that returns no rows and returns the number of rows it changed. A
        ''' statement that declares PARAMETERS takes their values in order.
        ''' </summary>
        Public Function ExecuteNonQuery(ByVal sSQL As String, ByVal ParamArray aoValues() As Object) As Integer
            If aoValues.Length = 0 Then
                moDB.Execute(sSQL)
                Return moDB.RecordsAffected
            End If
            Dim oQuery As dao.QueryDef = ParameterQuery(sSQL, aoValues)
            oQuery.Execute()
            Return oQuery.RecordsAffected
        End Function

        ''' <summary>A temporary query of the statement, with its PARAMETERS set in order.</summary>
        Private Function ParameterQuery(ByVal sSQL As String, ByVal aoValues() As Object) As dao.QueryDef
            Dim oQuery As dao.QueryDef = moDB.CreateQueryDef("", sSQL)
            For nParam As Integer = 0 To aoValues.Length - 1
                oQuery.Parameters(nParam).Value = aoValues(nParam)
            Next nParam
            Return oQuery
        End Function

        ''' <summary>The first column of the first row of a query; Nothing when it returns no rows.</summary>
        Public Function ExecuteScalar(ByVal sSQL As String, ByVal ParamArray aoValues() As Object) As Object
            Dim oTable As DataTable = GetDataTable(sSQL, "", aoValues)
            If oTable.Rows.Count = 0 OrElse oTable.Columns.Count = 0 Then Return Nothing
            Return oTable.Rows(0)(0)
        End Function

        ''' <summary>The number of fields (columns) of the table.</summary>
        Public Function GetFieldCount(ByVal sTableName As String) As Integer
            Return GetDataTable("SELECT * FROM [" & sTableName & "] WHERE 1=0", "").Columns.Count
        End Function

        ''' <summary>
        ''' The rows of a query, as a table named sTableName. Each column takes the type of its
        ''' values (Object when the query returns no rows).
        ''' </summary>
        Public Function GetDataTable(ByVal sSQL As String, ByVal sTableName As String, ByVal ParamArray aoParameters() As Object) As DataTable
            ' Like a data adapter, it opens a closed connection for the query and closes it again.
            Dim bOpened As Boolean = (moDB Is Nothing)
            If bOpened Then Open()
            Dim oRecordset As dao.Recordset
            Dim oTable As New DataTable(sTableName)
            Dim nField As Integer
            Dim aoValues() As Object

            Try
                oRecordset = If(aoParameters.Length = 0, moDB.OpenRecordset(sSQL, dao.RecordsetTypeEnum.dbOpenSnapshot), ParameterQuery(sSQL, aoParameters).OpenRecordset())
                For nField = 0 To oRecordset.Fields.Count - 1
                    oTable.Columns.Add(oRecordset.Fields(nField).Name, GetType(Object))
                Next nField

                Do While Not oRecordset.EOF
                    ReDim aoValues(oRecordset.Fields.Count - 1)
                    For nField = 0 To oRecordset.Fields.Count - 1
                        aoValues(nField) = oRecordset.Fields(nField).Value
                    Next nField
                    oTable.Rows.Add(aoValues)
                    oRecordset.MoveNext()
                Loop
                oRecordset.Close()
            Finally
                If bOpened Then Close()
            End Try

            ' Columns become typed after their first value, as the provider would give them.
            If oTable.Rows.Count > 0 Then
                Dim oTyped As DataTable = oTable.Clone()
                For nField = 0 To oTable.Columns.Count - 1
                    For Each oRow As DataRow In oTable.Rows
                        If Not IsDBNull(oRow(nField)) Then
                            oTyped.Columns(nField).DataType = oRow(nField).GetType()
                            Exit For
                        End If
                    Next
                Next nField
                For Each oRow As DataRow In oTable.Rows
                    oTyped.ImportRow(oRow)
                Next
                oTable = oTyped
            End If
            oTable.AcceptChanges()
            Return oTable
        End Function

        ''' <summary>The rows of a query in a data set of their own, as a table named sTableName.</summary>
        Public Function GetDataSet(ByVal sSQL As String, ByVal sTableName As String) As DataSet
            Dim oDataSet As New DataSet
            oDataSet.Tables.Add(GetDataTable(sSQL, sTableName))
            Return oDataSet
        End Function

        ''' <summary>
        ''' Writes the added, changed and deleted rows of oTable into the table that sSQL reads (added
        ''' rows are the ones CopyAdd makes); the columns are matched by name. As a data adapter's
        ''' Update, it leaves oTable's rows accepted.
        ''' </summary>
        Public Sub Update(ByVal oTable As DataTable, ByVal sSQL As String)
            ' Like a data adapter, it opens a closed connection for the update and closes it again.
            Dim bOpened As Boolean = (moDB Is Nothing)
            If bOpened Then Open()
            Dim oRecordset As dao.Recordset
            Try
                oRecordset = moDB.OpenRecordset(sSQL, dao.RecordsetTypeEnum.dbOpenDynaset)
                For Each oRow As DataRow In oTable.Rows
                    If oRow.RowState = DataRowState.Added Then
                        oRecordset.AddNew()
                        For Each oColumn As DataColumn In oTable.Columns
                            oRecordset.Fields(oColumn.ColumnName).Value = oRow(oColumn)
                        Next
                        oRecordset.Update()
                    ElseIf oRow.RowState = DataRowState.Modified Or oRow.RowState = DataRowState.Deleted Then
                        ' As a data adapter's generated commands do: the stored row is the one that
                        ' holds every original value; it takes the new values, or goes.
                        If FindOriginalRow(oRecordset, oRow) Then
                            If oRow.RowState = DataRowState.Deleted Then
                                oRecordset.Delete()
                            Else
                                oRecordset.Edit()
                                For Each oColumn As DataColumn In oTable.Columns
                                    oRecordset.Fields(oColumn.ColumnName).Value = oRow(oColumn)
                                Next
                                oRecordset.Update()
                            End If
                        End If
                    End If
                Next
                oRecordset.Close()
                oTable.AcceptChanges()
            Finally
                If bOpened Then Close()
            End Try
        End Sub

        Private Shared Function FindOriginalRow(ByVal oRecordset As dao.Recordset, ByVal oRow As DataRow) As Boolean
            If oRecordset.EOF And oRecordset.BOF Then Return False
            oRecordset.MoveFirst()
            Do While Not oRecordset.EOF
                Dim bSame As Boolean = True
                For Each oColumn As DataColumn In oRow.Table.Columns
                    Dim oStored As Object = oRecordset.Fields(oColumn.ColumnName).Value
                    Dim oOriginal As Object = oRow(oColumn, DataRowVersion.Original)
                    If IsDBNull(oStored) Or IsDBNull(oOriginal) Then
                        bSame = IsDBNull(oStored) And IsDBNull(oOriginal)
                    Else
                        bSame = Object.Equals(Convert.ChangeType(oStored, oOriginal.GetType, Globalization.CultureInfo.InvariantCulture), oOriginal)
                    End If
                    If Not bSame Then Exit For
                Next
                If bSame Then Return True
                oRecordset.MoveNext()
            Loop
            Return False
        End Function

        ''' <summary>A copy of oTable whose rows are all new, for Update to insert into another table.</summary>
        Public Shared Function CopyAdd(ByVal oTable As DataTable) As DataTable
            Dim oCopy As DataTable = oTable.Clone()
            For Each oRow As DataRow In oTable.Rows
                oCopy.LoadDataRow(oRow.ItemArray, False)
            Next
            Return oCopy
        End Function

        ''' <summary>The columns of a table as the engine declares them: name, type and pk.</summary>
        Private Function TableColumns(ByVal sTableName As String) As DataTable
            Return GetDataTable("PARAMETERS [parTable] Text; SELECT name, type, pk FROM pragma_table_info([parTable])", sTableName, sTableName)
        End Function

        Private Function FindColumn(ByVal oColumns As DataTable, ByVal sFieldName As String) As DataRow
            For Each oRow As DataRow In oColumns.Rows
                If String.Compare(CStr(oRow("name")), sFieldName, StringComparison.OrdinalIgnoreCase) = 0 Then Return oRow
            Next
            Return Nothing
        End Function

        ''' <summary>
        ''' True when the table has the field with a type that holds nType (and, for text with
        ''' nSize above 0, that length). The last three arguments are not checked.
        ''' </summary>
        Public Function FieldTypeCheck(ByVal sTableName As String, ByVal sFieldName As String, ByVal nType As System.Data.OleDb.OleDbType, ByVal nSize As Integer, ByVal bRequired As Boolean, ByVal bAutoIncrement As Boolean, ByVal oDefault As Object) As Boolean
            Dim oColumn As DataRow = FindColumn(TableColumns(sTableName), sFieldName)
            If oColumn Is Nothing Then Return False

            Dim sDeclared As String = CStr(oColumn("type")).ToUpperInvariant()
            Dim sBase As String = System.Text.RegularExpressions.Regex.Replace(sDeclared, "\(.*$", "").Trim()
            Dim asTypes() As String
            Select Case nType
                Case System.Data.OleDb.OleDbType.Integer
                    asTypes = {"INT", "INTEGER", "LONG", "COUNTER"}
                Case System.Data.OleDb.OleDbType.SmallInt
                    asTypes = {"SHORT", "SMALLINT"}
                Case System.Data.OleDb.OleDbType.Double
                    asTypes = {"FLOAT", "DOUBLE"}
                Case System.Data.OleDb.OleDbType.Single
                    asTypes = {"REAL", "SINGLE"}
                Case System.Data.OleDb.OleDbType.WChar, System.Data.OleDb.OleDbType.VarWChar, System.Data.OleDb.OleDbType.LongVarWChar
                    asTypes = {"TEXT", "CHAR", "VARCHAR", "LONGTEXT", "MEMO"}
                Case System.Data.OleDb.OleDbType.Date
                    asTypes = {"DATE", "DATETIME"}
                Case System.Data.OleDb.OleDbType.Boolean
                    asTypes = {"BIT", "YESNO", "BOOLEAN"}
                Case System.Data.OleDb.OleDbType.Binary, System.Data.OleDb.OleDbType.LongVarBinary
                    asTypes = {"IMAGE", "LONGBINARY", "OLEOBJECT", "BINARY", "BLOB"}
                Case Else
                    Return False
            End Select
            If Array.IndexOf(asTypes, sBase) < 0 Then Return False

            If nSize > 0 And sDeclared.Contains("(") Then
                Return sDeclared.Contains("(" & nSize & ")")
            End If
            Return True
        End Function

        ''' <summary>True when sFieldName is (part of) the table's primary key.</summary>
        Public Function PrimaryKeyCheck(ByVal sTableName As String, ByVal sFieldName As String) As Boolean
            Dim oColumn As DataRow = FindColumn(TableColumns(sTableName), sFieldName)
            Return oColumn IsNot Nothing AndAlso CInt(oColumn("pk")) > 0
        End Function

        ''' <summary>True when the table has exactly nFields fields.</summary>
        Public Function NumFieldCheck(ByVal sTableName As String, ByVal nFields As Integer) As Boolean
            Return TableColumns(sTableName).Rows.Count = nFields
        End Function

    End Class

End Namespace
