''' <summary>
''' Unlike the other enums in this namespace, these three carry no Guid attribute. In each one the
''' first member is 0.
''' </summary>
Public Enum enuSpreadOperation
    None
    Addition
    SubtractionAB
    SubtractionBA
    Multiplication
    DivisionAB
    DivisionBA
    ' The names the voting engine (018) uses for these values:
    nsoAdd = Addition
    nsoSubtract = SubtractionAB
    nsoInverseSubtract = SubtractionBA
    nsoMultiply = Multiplication
    nsoDivide = DivisionAB
    nsoInverseDivide = DivisionBA
End Enum
'-------------------------------------------------------------------------------

Public Enum enuSymPairRatioMethod
    PriceRatio
    BetaRatio
    Division
    ATRRatio
    SDRRatio
End Enum
'-------------------------------------------------------------------------------
Public Enum enuPairRatioDateType
    BacketestEnd
    FloatDate
    Current
    Dynamic
End Enum
'-------------------------------------------------------------------------------
