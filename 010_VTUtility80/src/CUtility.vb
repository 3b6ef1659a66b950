''' <summary>
''' Formatting and program helpers that the parts call as VTUtility80.CUtility.
''' </summary>
Public Class CUtility
End Class
