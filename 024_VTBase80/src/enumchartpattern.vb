<Global.System.Runtime.InteropServices.Guid("4E2F84EA-3103-49A5-B8C3-A28F3F82BB2E")> Public Enum enuPivotPointType
    ''' <summary>
    ''' enuAny is its own value 2, not enuPeak Or enuValley.
    ''' </summary>
    enuPeak = &H0
    enuValley = &H1
    enuAny = &H2
    ' The names the voting engine (018) uses for these values:
    PIVOT_TOP = enuPeak
    PIVOT_BOTTOM = enuValley
End Enum

<Global.System.Runtime.InteropServices.Guid("9CCD7873-6E99-44D5-BD21-FD145A9D236B")> Public Enum enuPatternDirection
    ''' <summary>
    ''' Every value is negative, so 0 matches no direction.
    ''' </summary>
    enuLongCurrent = -1
    enuLongRecent = -2
    enuLongDistant = -3
    enuShortCurrent = -4
    enuShortRecent = -5
    enuShortDistant = -6
    enuNone = -7
    enuBoth = -8
End Enum
