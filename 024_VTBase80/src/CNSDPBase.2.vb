''' <summary>
''' The data pack's bars as the pattern finders read them: count, prices by record, whole series, and
''' the record of a date.
''' </summary>
Partial Public MustInherit Class CNSDPBase
    Public MustOverride ReadOnly Property NumRec() As Integer
    Public MustOverride ReadOnly Property Open(ByVal nRec As Integer) As Single
    Public MustOverride ReadOnly Property High(ByVal nRec As Integer) As Single
    Public MustOverride ReadOnly Property Low(ByVal nRec As Integer) As Single
    Public MustOverride ReadOnly Property Close(ByVal nRec As Integer) As Single
    Public MustOverride ReadOnly Property Volume(ByVal nRec As Integer) As Single
    Public MustOverride ReadOnly Property [Date](ByVal nRec As Integer) As Date
    Public MustOverride Function ArrOpen() As Single()
    Public MustOverride Function ArrHigh() As Single()
    Public MustOverride Function ArrLow() As Single()
    Public MustOverride Function ArrClose() As Single()
    Public MustOverride Function ArrVolume() As Single()
    ''' <summary>The record dated dDate, or -1 when there is none.</summary>
    Public MustOverride Function FindRecordByDate(ByVal dDate As Date) As Integer
End Class
