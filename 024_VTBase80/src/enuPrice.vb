''' <summary>
''' Identifies a bar's price field, numbered from 1 so that open through open interest run 1 to 6,
''' with -1 for none. The later members are aliases that reuse those six values.
''' </summary>
<Global.System.Runtime.InteropServices.Guid("EB8576C3-94B3-44CB-8A18-8172F7C88DC8")> Public Enum enuPrice
    enuInvalid = -1
    enuOpen = 1
    enuHigh
    enuLow
    enuClose
    enuVolume
    enuOpenInterest
    ' The names the voting engine (018) uses for these values:
    Open = enuOpen
    Opn = enuOpen
    PR_OPEN = enuOpen
    Hgh = enuHigh
    PR_HIGH = enuHigh
    Low = enuLow
    PR_LOW = enuLow
    Close = enuClose
    Cls = enuClose
    PriceClose = enuClose
    PR_CLOSE = enuClose
    PR_VOLUME = enuVolume
    PR_OPENINT = enuOpenInterest
End Enum
