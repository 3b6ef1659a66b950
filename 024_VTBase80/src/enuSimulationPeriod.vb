''' <summary>
''' Selects the test period: back test, forward test, both, or a date range, numbered 0 to 3.
''' </summary>
<Global.System.Runtime.InteropServices.Guid("3DB0D6E3-ACA7-4A29-9950-3B0B766192E2")> Public Enum enuSimulationPeriod
    enuBackTest
    enuForwardTest
    enuBoth
    enuDateRange
End Enum
