''' <summary>
''' The stored results of one strategy for one symbol: binary items (such as "_VoteLine") kept
''' per time frame and date in the results database. The results manager hands one out per symbol
''' (CResult in VTDataStoreAPI80); the caller disposes it when done.
''' </summary>
Public MustInherit Class CVotingResultBase

    ' Nothing when no item is stored under these keys.
    Public MustOverride Function LoadBinary(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal dDate As Date, ByVal sItem As String) As Byte()
    Public MustOverride Sub SaveBinary(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal dDate As Date, ByVal sItem As String, ByVal abBuffer() As Byte)
    Public MustOverride Sub Dispose()

End Class
