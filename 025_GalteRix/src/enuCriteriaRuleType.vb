''' <summary>
''' Values start at 0 with enuBlank. Inserting a member shifts every later value.
''' </summary>
Public Enum enuCriteriaRuleType
    enuBlank                    ' Not a rule
    enuFundamentalFormula       ' Real-time fundamental data formula
    enuTechnicalFormula         ' Technical formula
    enuFundamentalRangeUpperOnly    ' Range of a fundamental field
    enuFundamentalRangeLowerOnly    ' Range of a fundamental field
    enuFundamentalRangeBoth     ' Range of a fundamental field
    enuFundamentalField         ' A base real-time fundamental field (FLD_xxxx).
End Enum
