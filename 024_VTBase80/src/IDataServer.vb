' Exposes a detector feature flag and, as its default property, an IPeriod per periodicity and
' compression.
Imports System.Runtime.InteropServices

<Guid("AA3E4F15-6DEA-4D49-8530-2206C653BC6E")> _
Public Interface IDataServer

    Property UIDetectorFeatureEnabled() As Boolean
    Default ReadOnly Property Period(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As IPeriod

End Interface
