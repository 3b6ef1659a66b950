''' <summary>
''' Six check box states: enuNone is 0 and the other five count up from 1.
''' </summary>
Public Enum enuCheckBoxState
    enuNone = 0
    enuUnchecked
    enuChecked
    enuMixed
    enuForceChecked
    enuLocked
End Enum
