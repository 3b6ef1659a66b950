Namespace Global.VTUtility80

    Partial Public Module modDBUtils

        ''' <summary>
        ''' A Boolean as Jet SQL text: True or False, whatever the user's locale.
        ''' </summary>
        Public Function BooleanToUS(ByVal bValue As Boolean) As String
            Return If(bValue, "True", "False")
        End Function

    End Module

End Namespace
