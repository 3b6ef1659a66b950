''' <summary>
''' One day of an optionable symbol's history: the interest rate and the implied volatility,
''' volume and open interest figures of its calls and its puts.
''' </summary>
Public Structure TypeOptionableHistoryRecord
    Dim [Date] As Date
    Dim fInterestRate As Single
    Dim tParamsCalls As TypeIVParams
    Dim tParamsPuts As TypeIVParams
End Structure
