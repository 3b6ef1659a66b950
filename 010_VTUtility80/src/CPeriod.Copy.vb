Imports VTBase80

Partial Public Class CPeriod

    ''' <summary>
    ''' A period of this periodicity and compression, built from the given base period, with its
    ''' parameters (the process library's placeholder for a period the profile does not define).
    ''' </summary>
    Public Sub New(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nBasePeriodicity As enuPeriodicity, ByVal nBaseCompression As Short, ByVal sParameters As String)
        mnPeriodicity = nPeriodicity
        mnCompression = nCompression
        mnBasePeriodicity = nBasePeriodicity
        mnBaseCompression = nBaseCompression
        msParameters = sParameters
    End Sub

    ''' <summary>
    ''' A copy of another period: its time frame, base, parameters and analysis settings.
    ''' </summary>
    Public Sub New(ByVal oPeriod As CPeriod)
        mnPeriodicity = oPeriod.mnPeriodicity
        mnCompression = oPeriod.mnCompression
        mnBasePeriodicity = oPeriod.mnBasePeriodicity
        mnBaseCompression = oPeriod.mnBaseCompression
        msParameters = oPeriod.msParameters
        mnMinRecs = oPeriod.mnMinRecs
        mnLastBars = oPeriod.mnLastBars
        mbAnalyzeStrategies = oPeriod.mbAnalyzeStrategies
        mbAnalyzePatterns = oPeriod.mbAnalyzePatterns
    End Sub

End Class
