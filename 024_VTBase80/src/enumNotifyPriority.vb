<Global.System.Runtime.InteropServices.Guid("50382089-C34D-421F-956F-B0AAD5A12684")> Public Enum enumNotifyPriority
    ''' <summary>
    ''' Declared order gives enuHighest2 the value 2 and enuHighest1 the value 3, so enuHighest1 is
    ''' numerically highest.
    ''' </summary>
    enuLowest
    enuMedium
    enuHighest2
    enuHighest1
    ' The same members under the names the brokerage engine uses.
    High = enuHighest2
    ' The lowest and highest priority, the bounds the script IDE (028 CIDE) notifies between.
    First = enuLowest
    Last = enuHighest1
    ' The names the voting engine (018) uses for these values:
    NotifyPriorityNone = enuLowest
    ciVTBase80_NotifyPriorityMedium = enuMedium
    Strategy = enuMedium
    SCRIPT_NotifyBeforeCollections = enuHighest1
End Enum
