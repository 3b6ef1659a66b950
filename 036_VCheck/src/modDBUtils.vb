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
