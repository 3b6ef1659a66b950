Namespace Global.VTUtility80

    ''' <summary>
    ''' A connection to a strategy or results database, opened from an OLE DB (Jet) connection
    ''' string; only its Data Source is used. The program calls it as VTUtility80.CADOConnection.
    ''' It stands here, beside modDBUtils, and works through the same DAO engine as CIni, so both
    ''' read and write the same file with the same SQL.
    ''' </summary>
    Public Class CADOConnection
        Implements IDisposable

        Private msPath As String
        Private moDB As dao.Database

        Public Sub New(ByVal sConnectionString As String)
            Dim oMatch As System.Text.RegularExpressions.Match = System.Text.RegularExpressions.Regex.Match(sConnectionString, "Data Source=([^;]*)", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
            msPath = oMatch.Groups(1).Value.Trim().Trim(""""c)
        End Sub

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

        ''' <summary>True when the open database has a table (or linked table) of that name.</summary>
        Public Function TableExists(ByVal sTableName As String) As Boolean
            Return modDBUtils.DAOTableExists(moDB, sTableName)
        End Function

        ''' <summary>Runs a statement that returns no rows and returns the number of rows it changed.</summary>
        Public Function ExecuteNonQuery(ByVal sSQL As String) As Integer
            moDB.Execute(sSQL)
            Return moDB.RecordsAffected
        End Function

        ''' <summary>
        ''' The rows of a query, as a table named sTableName. Each column takes the type of its
        ''' values (Object when the query returns no rows).
        ''' </summary>
        Public Function GetDataTable(ByVal sSQL As String, ByVal sTableName As String) As DataTable
            Dim oRecordset As dao.Recordset = moDB.OpenRecordset(sSQL, dao.RecordsetTypeEnum.dbOpenSnapshot)
            Dim oTable As New DataTable(sTableName)
            Dim nField As Integer
            Dim aoValues() As Object

            Try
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
            Finally
                oRecordset.Close()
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

    End Class

End Namespace
