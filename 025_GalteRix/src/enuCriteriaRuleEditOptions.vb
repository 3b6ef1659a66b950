''' <summary>
''' Three edit options, implicitly valued 0, 1 and 2 in declared order.
''' </summary>
Public Enum enuCriteriaRuleEditOptions
    enuEditLocalCopy
    enuEditGlobalFormula
    enuReplaceFromLibrary
End Enum
