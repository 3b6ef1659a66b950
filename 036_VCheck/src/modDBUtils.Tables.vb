Namespace Global.VTUtility80

    Partial Public Module modDBUtils

        ''' <summary>
        ''' A name that Jet accepts as a table name: the characters it forbids there (. ! ` [ ] and
        ''' control characters) become "_". "Orders_My.Strategy" gives "Orders_My_Strategy".
        ''' </summary>
        Public Function SafeTableName(ByVal sName As String) As String
            Dim sSafe As String = If(sName, "")
            Dim nPos As Integer
            For nPos = 0 To sSafe.Length - 1
                If ".!`[]".IndexOf(sSafe(nPos)) >= 0 OrElse AscW(sSafe(nPos)) < 32 Then
                    sSafe = sSafe.Substring(0, nPos) & "_" & sSafe.Substring(nPos + 1)
                End If
            Next
            Return sSafe
        End Function

        ''' <summary>
        ''' Links sSourceTable of the database file sSourceDBPath into oDB under the name sLinkName.
        ''' </summary>
        Public Sub DAOCreateLinkedTable(ByVal oDB As dao.Database, ByVal sLinkName As String, ByVal sSourceTable As String, ByVal sSourceDBPath As String)
            Dim oTableDef As dao.TableDef

            oTableDef = oDB.CreateTableDef(sLinkName)
            oTableDef.Connect = ";DATABASE=" & sSourceDBPath
            oTableDef.SourceTableName = sSourceTable
            oDB.TableDefs.Append(oTableDef)
        End Sub

        ''' <summary>
        ''' Drops the table (or removes the link) when oDB has it; nothing happens otherwise.
        ''' </summary>
        Public Sub DAODeleteTable(ByVal oDB As dao.Database, ByVal sTableName As String)
            If DAOTableExists(oDB, sTableName) Then
                oDB.TableDefs.Delete(sTableName)
            End If
        End Sub

        ''' <summary>
        ''' A new table definition; it is made in oDB when appended to oDB.TableDefs after its fields.
        ''' </summary>
        Public Function DAOCreateTable(ByVal oDB As dao.Database, ByVal sTableName As String) As dao.TableDef
            Return oDB.CreateTableDef(sTableName)
        End Function

        Public Sub CreateDBFieldText(ByVal oTableDef As dao.TableDef, ByVal sName As String, ByVal nSize As Integer, ByVal bRequired As Boolean, ByVal sDefault As String)
            Dim oField As dao.Field

            oField = oTableDef.CreateField(sName, dao.DataTypeEnum.dbText, nSize)
            oField.Required = bRequired
            If Len(sDefault) > 0 Then oField.DefaultValue = sDefault
            oTableDef.Fields.Append(oField)
        End Sub

        Public Sub CreateDBField(ByVal oTableDef As dao.TableDef, ByVal sName As String, ByVal nType As dao.DataTypeEnum, ByVal bRequired As Boolean, ByVal sDefault As String)
            Dim oField As dao.Field

            oField = oTableDef.CreateField(sName, nType)
            oField.Required = bRequired
            If Len(sDefault) > 0 Then oField.DefaultValue = sDefault
            oTableDef.Fields.Append(oField)
        End Sub

    End Module

End Namespace
