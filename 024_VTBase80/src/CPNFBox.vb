''' <summary>
''' One box of a point and figure chart: the price at its bottom edge, the column it stands in and
''' the bar that filled it.
''' </summary>
Public Class CPNFBox
    Public fPrice As Single
    Public nColumn As Integer
    Public nRec As Integer
End Class
