''' <summary>
''' Represents one time zone by its enuNSTimeZone id and bias values, tests whether a date falls in
''' its daylight range, and converts dates to or from another INSTimeZone, with each conversion
''' taking a bUseDST flag.
''' </summary>
<System.Runtime.InteropServices.Guid("882F3F8F-CD0B-4A9C-A846-FC7C4B6C81F7")> _
Public Interface INSTimeZone

    ReadOnly Property Id() As enuNSTimeZone
    Function DateInDaylightRange(ByVal dDate As DateTime) As Boolean

    ReadOnly Property Bias() As Double
    ReadOnly Property StandardBias() As Double
    ReadOnly Property DaylightBias() As Double
    ReadOnly Property DiffGMT() As Double

    Function ConvertDateFrom(ByVal dDate As Date, ByVal oTimeZoneFrom As INSTimeZone, ByVal bUseDST As Boolean) As Date
    Function ConvertDateTo(ByVal dDate As Date, ByVal oTimeZoneTo As INSTimeZone, ByVal bUseDST As Boolean) As Date

End Interface
