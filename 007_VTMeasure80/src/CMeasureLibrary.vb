''' <summary>
''' The library object of the program's measurements, whose error handling the Test menu tries.
''' </summary>
Public Class CMeasureLibrary
    Inherits CLibraryBase

    Public Overrides ReadOnly Property Name() As String
        Get
            Return "VTMeasure80"
        End Get
    End Property

End Class
