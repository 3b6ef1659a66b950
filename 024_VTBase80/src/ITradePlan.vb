Public Interface ITradePlan
    Enum enuValidationError
        None
    End Enum
    Enum enuEntryType
        clEnterLong
        clEnterShort
        clEnterBoth
        OnStandingQueue
    End Enum
    Structure TypeTradePlanState
        Dim bActive As Boolean
    End Structure
End Interface
