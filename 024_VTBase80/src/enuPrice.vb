<Global.System.Runtime.InteropServices.Guid("EB8576C3-94B3-44CB-8A18-8172F7C88DC8")> Public Enum enuPrice
    ''' <summary>
    ''' enuOpen is 1 and enuOpenInterest is 6; 0 matches no price field.
    ''' </summary>
    enuInvalid = -1
    enuOpen = 1
    enuHigh
    enuLow
    enuClose
    enuVolume
    enuOpenInterest
End Enum
