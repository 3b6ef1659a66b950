''' <summary>
''' One trade of a strategy: entry and exit bars, prices and how they were executed, direction,
''' and the profit figures worked out for it.
''' </summary>
Public Class COrderStrategy
    Public bLong As Boolean
    Public nEntryRec As Integer
    Public nExitRec As Integer
    Public nEntryExecution As Integer
    Public nExitExecution As Integer
    Public fEntryValue As Single
    Public fExitValue As Single
    Public fExitExchangeRate As Single
    Public fMargin As Single
    Public fProfitPctGross As Single
    Public fProfitPctNet As Single
    Public fAPR As Single
End Class
