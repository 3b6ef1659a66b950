''' <summary>
''' Six list types, implicitly numbered 0 through 5 in declared order.
''' </summary>
Public Enum enuListType
    enuSystemList
    enuCustomList
    enuIndustryGroupList
    enuStaticSymbolList
    enuCustomGroup
    enuPairTrader
End Enum
