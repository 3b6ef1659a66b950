''' <summary>
''' Three range kinds, implicitly valued 0, 1 and 2 in declared order.
''' </summary>
Public Enum enuRangeType
    enuBothUpperandLower
    enuUpperRangeOnly
    enuLowerRangeOnly
End Enum
