Imports VTBase80

Partial Public Class CPeriod

    Public Sub New()
    End Sub

    ''' <summary>
    ''' A period of this periodicity and compression, its base period the same.
    ''' </summary>
    Public Sub New(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short)
        Initialize(nPeriodicity, nCompression)
    End Sub

End Class
