''' <summary>
''' One column of a point and figure chart: a run of X boxes (rising) or O boxes (falling). Its
''' boxes are atBoxes(nFirstBox) to atBoxes(nFirstBox + nNumBoxes - 1), from the column's first box
''' in the direction of the move.
''' </summary>
Public Class CPNFColumn
    Public bRising As Boolean
    Public fBottom As Single
    Public fTop As Single
    Public nStartRec As Integer
    Public nEndRec As Integer
    Public nFirstBox As Integer
    Public nNumBoxes As Integer
End Class
