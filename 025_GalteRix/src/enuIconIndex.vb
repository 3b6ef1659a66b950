''' <summary>
''' Implicit values 0 to 3; reordering changes each member's index.
''' </summary>
Public Enum enuIconIndex
    enuFOLDER   ' Not an order list
    enuLIST     ' A normal orderlist
    enuLISTFOLDER   ' A listFolder was expanded
    enuAddList  ' Add New List Icon
End Enum
