<Global.System.Runtime.InteropServices.Guid("277BC1E9-5588-4AA7-8EE2-3C66C907241E")> Public Enum enuPositionUnit
    enuDollars
    enuShares
End Enum

<Global.System.Runtime.InteropServices.Guid("4DA35129-3F52-4AF3-803C-4D6611AA0898")> Public Enum enuTerm 'The number is picked to use INotifySystemProperty enum values
    ''' <summary>
    ''' enuTermNone is -1, so a zero-initialised field reads as enuTermShort.
    ''' </summary>
    enuTermNone = -1
    enuTermShort = 0
    enuTermMedium = 1
    enuTermLong = 2
    ' The names the voting engine (018) uses for these values:
    [Short] = enuTermShort
    ShortTerm = enuTermShort
    enuShortTerm = enuTermShort
    TERM_REGULAR = enuTermShort
    Medium = enuTermMedium
    MediumTerm = enuTermMedium
    [Long] = enuTermLong
    LongTerm = enuTermLong
    None = enuTermNone
End Enum

<Global.System.Runtime.InteropServices.Guid("91BF1B04-2BC3-46FC-9F09-FBCD9586F746")> Public Enum enuTrackType
    enuTrackTypeVote
    enuTrackTypeSystem
    enuTrackTypeFilter
End Enum
