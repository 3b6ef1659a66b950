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
    ' The names the process library (020) uses for these values:
    Spread = SubtractionAB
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
    ' The names the process library (020) uses for these values:
    ' Methods of their own: the historical ratio, correlation, a ratio set by hand, and one from the
    ' current stock price asked of the user.
    HistoricalRatio = 5
    Correlation = 6
    Manual = 7
    PromptCurrentStockPrice = 8
End Enum
'-------------------------------------------------------------------------------
Public Enum enuPairRatioDateType
    BacketestEnd
    FloatDate
    Current
    Dynamic
    ' The names the process library (020) uses for these values:
    SetDateManually = FloatDate
End Enum
'-------------------------------------------------------------------------------
