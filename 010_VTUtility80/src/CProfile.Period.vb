Imports VTBase80

Partial Public Class CProfile

    ''' <summary>
    ''' The time frame of a periodicity and compression, for its descriptions (Daily, 5 Minute...).
    ''' </summary>
    Public Shared Function GetPeriod(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As CPeriod
        Dim oPeriod As New CPeriod

        oPeriod.Periodicity = nPeriodicity
        oPeriod.Compression = nCompression
        Return oPeriod
    End Function

End Class
