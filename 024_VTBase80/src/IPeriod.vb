Imports System
Imports System.Runtime.InteropServices


'*************************************
'Base interface for PeriodCollectionBase
'*************************************
<Guid("567F34B1-E3BE-44b8-8983-3A34936D8DF2")> Public Interface IPeriod

    ReadOnly Property Periodicity() As enuPeriodicity 'Type of time period -- minutes, days, weeks, monthes, years

    ''' <summary>
    ''' Compression is a Short, so a period size can be at most 32767 units.
    ''' </summary>
    ReadOnly Property Compression() As Short 'Time period size, not available for NonTime periods

    ReadOnly Property BasePeriodicity() As enuPeriodicity  'minutes, days, weeks, monthes, years

    ReadOnly Property BaseCompression() As Short 'Base period size, not available for NonTime periods

    ReadOnly Property Intraday() As Boolean

    ''' <summary>
    ''' When TimeBased is False, Compression and BaseCompression hold no meaning, as noted above.
    ''' </summary>
    ReadOnly Property TimeBased() As Boolean

    ReadOnly Property Calculated() As Boolean

    Property Description() As String 'Long description with current compression  

    Property DescriptionTL() As String 'Long description with current compression  

    Property ShortDescription() As String   'Short description with current compression  

    Property ShortDescriptionTL() As String 'Short description with current compression  

    Property XShortDescription() As String  'Extra Short description with current compression  

    Property XShortDescriptionTL() As String  'Extra Short description with current compression  

    Property NumBarsToLoad() As Integer 'Number of bars to load for existing record (historical) requests

    Property Parameters() As String 'Parameters of Indicator/System used if Calculated
End Interface
