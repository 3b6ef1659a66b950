''' <summary>
''' Read side of a vote line, with each member keyed by periodicity and compression. It counts and
''' fetches voted signals and COrderStrategy orders, and it copies statistics into a TSTATS. All
''' five members repeat, with identical signatures, members of INSVotingSignals.
''' </summary>
<System.Runtime.InteropServices.Guid("B3C360E6-A3B2-438E-963E-755CEBE81F91")> _
Public Interface INSVoteLine

    Function NumVotedSignals(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Integer
    Function VotedSignals(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef anSig() As Integer, ByRef anRec() As Integer, ByRef anLongScore() As Short, ByRef anShortScore() As Short) As Integer

    Function NumOrders(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Integer
    Function GetOrders(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef atOrders() As COrderStrategy) As Integer

    Sub VotedStatistics(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef tStats As TSTATS)

End Interface
