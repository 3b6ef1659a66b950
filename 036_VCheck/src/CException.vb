Namespace Global.VTUtility80

    ''' <summary>
    ''' The program's own exception, thrown where a failure is passed on with its cause (and, from
    ''' the older code, an error number). The program calls it as VTUtility80.CException.
    ''' </summary>
    <Serializable()> _
    Public Class CException
        Inherits ApplicationException

        Private mnErrorNumber As Integer

        Public Sub New(ByVal sMessage As String)
            MyBase.New(sMessage)
        End Sub

        Public Sub New(ByVal sMessage As String, ByVal exInner As Exception)
            MyBase.New(sMessage, exInner)
        End Sub

        Public Sub New(ByVal nErrorNumber As Integer, ByVal sMessage As String, ByVal exInner As Exception)
            MyBase.New(sMessage, exInner)
            mnErrorNumber = nErrorNumber
        End Sub

        Protected Sub New(ByVal oInfo As System.Runtime.Serialization.SerializationInfo, ByVal oContext As System.Runtime.Serialization.StreamingContext)
            MyBase.New(oInfo, oContext)
        End Sub

    End Class

End Namespace
