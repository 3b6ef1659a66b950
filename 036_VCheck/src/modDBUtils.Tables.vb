' Builds new Jet tables through DAO. DAOCreateTable returns a definition that is not yet saved.
' The two CreateDBField helpers create a field with its required flag and optional default and
' append it to that definition. The caller then appends the definition to the database's
' TableDefs.
Namespace Global.VTUtility80

    Partial Public Module modDBUtils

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
            ' A default that is empty or Nothing leaves the field without one, since Len of
            ' Nothing is 0.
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
