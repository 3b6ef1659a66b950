Namespace Global.VTUtility80

    ''' <summary>
    ''' Database helpers that the whole program calls as VTUtility80.modDBUtils. They stand here,
    ''' beside CIni, because CIni needs them and VTUtility80 builds on this library.
    ''' </summary>
    Public Module modDBUtils

        ''' <summary>
        ''' Makes text safe inside a single-quoted SQL literal by doubling its quotes: O'Neil gives
        ''' O''Neil.
        ''' </summary>
        Public Function SQLFixup(ByVal sText As String) As String
            If sText Is Nothing Then
                Return ""
            End If
            Return sText.Replace("'", "''")
        End Function

        ''' <summary>
        ''' True when the database has a table (or linked table) of that name, in any letter case.
        ''' </summary>
        Public Function DAOTableExists(ByVal oDB As dao.Database, ByVal sTableName As String) As Boolean
            Dim nIt As Integer
            oDB.TableDefs.Refresh()
            For nIt = 0 To oDB.TableDefs.Count - 1
                If String.Compare(oDB.TableDefs(nIt).Name, sTableName, StringComparison.OrdinalIgnoreCase) = 0 Then
                    Return True
                End If
            Next nIt
            Return False
        End Function

        ''' <summary>
        ''' A field value, or vDefault when it is Null (DBNull or Nothing).
        ''' </summary>
        Public Function ScreenForNull(ByVal vValue As Object, ByVal vDefault As Object) As Object
            If vValue Is Nothing OrElse IsDBNull(vValue) Then
                Return vDefault
            End If
            Return vValue
        End Function

        ''' <summary>
        ''' A name usable as a table name: each character a table name cannot hold ('"[]|`.!;, as
        ''' the strategy name checks tell the user) becomes "_".
        ''' </summary>
        Public Function SafeTableName(ByVal sName As String) As String
            Dim oName As New System.Text.StringBuilder
            Dim sText As String = If(sName, "")
            Dim nIt As Integer
            For nIt = 0 To sText.Length - 1
                If "'""[]|`.!;".IndexOf(sText(nIt)) < 0 Then
                    oName.Append(sText(nIt))
                Else
                    oName.Append("_"c)
                End If
            Next nIt
            Return oName.ToString
        End Function

        ''' <summary>
        ''' A date as Jet's #...# literals take it: month/day/year and the time.
        ''' </summary>
        Public Function DateFormatToUS(ByVal dDate As Date) As String
            Return dDate.ToString("MM/dd/yyyy HH:mm:ss", Globalization.CultureInfo.InvariantCulture)
        End Function

        ''' <summary>
        ''' Drops a table (or linked table) when the database has it.
        ''' </summary>
        Public Sub DAODeleteTable(ByVal oDB As dao.Database, ByVal sTableName As String)
            If DAOTableExists(oDB, sTableName) Then
                oDB.TableDefs.Delete(sTableName)
            End If
        End Sub

        ''' <summary>
        ''' Links table sSourceTable of the database file sSourcePath into oDB as sLinkName,
        ''' replacing a link of that name.
        ''' </summary>
        Public Sub DAOCreateLinkedTable(ByVal oDB As dao.Database, ByVal sLinkName As String, ByVal sSourceTable As String, ByVal sSourcePath As String)
            Dim oTableDef As dao.TableDef
            DAODeleteTable(oDB, sLinkName)
            oTableDef = oDB.CreateTableDef(sLinkName)
            oTableDef.Connect = ";DATABASE=" & sSourcePath
            oTableDef.SourceTableName = sSourceTable
            oDB.TableDefs.Append(oTableDef)
        End Sub

        ''' <summary>
        ''' A number as SQL and stored strings need it: invariant culture, so 1234.5 never becomes
        ''' 1234,5.
        ''' </summary>
        Public Function NumericToUS(ByVal vNumber As Object) As String
            Return Convert.ToString(vNumber, Globalization.CultureInfo.InvariantCulture)
        End Function

        ''' <summary>
        ''' Reads a number written by NumericToUS; an empty or non-numeric text gives 0.
        ''' </summary>
        Public Function StringToDecimalUS(ByVal sText As String) As Decimal
            Dim dValue As Decimal
            Decimal.TryParse(sText, Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, dValue)
            Return dValue
        End Function

        Public Function StringToIntegerUS(ByVal sText As String) As Integer
            Return CInt(Math.Round(StringToDecimalUS(sText)))
        End Function

    End Module

End Namespace
