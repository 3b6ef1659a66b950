Imports VTBase80

''' <summary>
''' The open profile (goProfile): its kind, and the market date it runs at when that date is fixed.
''' </summary>
Partial Public Class CProfile

    Public Property Name As String = ""
    Public Property ProfileMode As enuProfileMode = enuProfileMode.enuEOD
    Public Property FixedMarketDate As Boolean
    Public Property MarketDate As Date

    Public ReadOnly Property IsEODProfile() As Boolean
        Get
            Return ProfileMode = enuProfileMode.enuEOD
        End Get
    End Property

    ''' <summary>
    ''' The trade period of the default market at a periodicity and compression.
    ''' </summary>
    Public Shared Function GetDefaultTP(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As INSTradePeriodPC
        Return goTradePeriodMgr.GetReference("", goTradePeriodMgr.DefaultCountry, goTradePeriodMgr.DefaultExchange, nPeriodicity, nCompression)
    End Function

    ''' <summary>
    ''' A period at a periodicity and compression, its base the same.
    ''' </summary>
    Public Shared Function GetPeriod(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As CPeriod
        Dim oPeriod As New CPeriod
        oPeriod.Initialize(nPeriodicity, nCompression)
        Return oPeriod
    End Function

End Class
