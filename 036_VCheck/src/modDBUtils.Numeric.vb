Namespace Global.VTUtility80

    Partial Public Module modDBUtils

        ''' <summary>
        ''' A number as SQL text, whatever the user's locale: 1234.5 gives "1234.5", never
        ''' "1234,5".
        ''' </summary>
        Public Function NumericToUS(ByVal vValue As Object) As String
            Return Convert.ToString(vValue, System.Globalization.CultureInfo.InvariantCulture)
        End Function

    End Module

End Namespace
