''' <summary>
''' The library object of the program's stops; the loader hands it to each stop it creates.
''' </summary>
Public Class CStopsLibrary
    Inherits CLibraryBase

    Public Overrides ReadOnly Property Name() As String
        Get
            Return "VTStops80"
        End Get
    End Property

End Class
