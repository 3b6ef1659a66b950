''' <summary>
''' Commitments of Traders reports of one commodity, one record per report in ascending date
''' order: the long and short positions of each trader group.
''' </summary>
Public MustInherit Class CCOTCommodityDataBase
    Public MustOverride ReadOnly Property NumRecs() As Integer
    Public MustOverride ReadOnly Property [Date](ByVal nRec As Integer) As Date
    Public MustOverride ReadOnly Property CommercialLong(ByVal nRec As Integer) As Single
    Public MustOverride ReadOnly Property CommercialShort(ByVal nRec As Integer) As Single
    Public MustOverride ReadOnly Property NonCommercialLong(ByVal nRec As Integer) As Single
    Public MustOverride ReadOnly Property NonCommercialShort(ByVal nRec As Integer) As Single
    Public MustOverride ReadOnly Property UnreportableLong(ByVal nRec As Integer) As Single
    Public MustOverride ReadOnly Property UnreportableShort(ByVal nRec As Integer) As Single
End Class
