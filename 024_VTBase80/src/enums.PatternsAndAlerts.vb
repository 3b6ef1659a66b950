<Global.System.Runtime.InteropServices.Guid("E8684811-7FD4-4E68-A0ED-02ACD94F5783")> Public Enum enuPatternPower
    ''' <summary>
    ''' Levels 1 to 5 equal their own numbers and Off is 0; enuPatternPowerToolbarDefined (-1) lies
    ''' below that range.
    ''' </summary>
    enuPatternPowerToolbarDefined = -1
    enuPatternPowerOff = 0
    enuPatternPower1 = 1
    enuPatternPower2 = 2
    enuPatternPower3 = 3
    enuPatternPower4 = 4
    enuPatternPower5 = 5
    ' The same members under the names the brokerage engine uses.
    NoSupport = enuPatternPowerOff
    Disabled = enuPatternPowerOff
    ' The names the process library (020) uses for these values:
    Null = enuPatternPowerOff
End Enum

<Global.System.Runtime.InteropServices.Guid("B83D1E4C-78D2-4818-AC88-6D68B6B7B5EB")> Public Enum enuReleaseType
    ''' <summary>
    ''' Implicit values from 0 to 4, ALPHARELEASE first.
    ''' </summary>
    ALPHARELEASE ' for fixing general Release problems
    BETARELEASE  ' for fixing problems with the next Release
    AUTOBUILD ' for small autobuild fixing problems
    PRERELEASE
    OFFICIALRELEASE
    ' The names the other parts use for these values:
    RELEASE_PRODUCTION = OFFICIALRELEASE
    ' The names the chart core (039) uses for these values:
    RTEnumAlpha = ALPHARELEASE
    RTEnumBeta = BETARELEASE
    RTEnumAutoBuild = AUTOBUILD
    RTEnumReleaseCandidate = PRERELEASE
    RTEnumRelease = OFFICIALRELEASE
End Enum

<Global.System.Runtime.InteropServices.Guid("60D9D8E9-C607-4878-9408-7061295B6D17")> Public Enum enuSignalAlertDirections
    ''' <summary>
    ''' Both is 0, the value of a zero-initialised field.
    ''' </summary>
    Both
    SigLong
    SigShort
    ' The same members under the names the brokerage engine uses.
    LongOnly = SigLong
    ShortOnly = SigShort
    eSigAlertDirection_Both = Both
    eSigAlertDirection_LongOnly = SigLong
    eSigAlertDirection_ShortOnly = SigShort
End Enum

<Global.System.Runtime.InteropServices.Guid("02D6AB79-C1D3-4A68-8EEA-111A498307C1")> Public Enum enuSystemSignalsMethod
    ''' <summary>
    ''' Explicit values from 0 to 3, so inserting a member here does not renumber the others.
    ''' </summary>
    enuSystemSignalsMethodOFF = 0
    enuSystemSignalsMethodANY = 1
    enuSystemSignalsMethodALL = 2
    enuSystemSignalsMethodPERCENT = 3
End Enum

<Global.System.Runtime.InteropServices.Guid("D4030872-4F58-4A82-931A-2A5579E3A880")> Public Enum enuSortType
    enuDataSingle
    enuDataInteger
    enuDataString
End Enum

''' <summary>
''' The kinds of new signal a signal alert listens for, as bits of its AlertSignalType.
''' </summary>
Public Enum enuSignalAlertTypes
    eSigAlertType_BufferedFollow = 1
    eSigAlertType_Follow = 2
    eSigAlertType_Reinforce = 4
    eSigAlertType_PendingExit = 8
    eSigAlertType_FinalExit = 16
End Enum
