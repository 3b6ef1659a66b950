''' <summary>
''' Stored as Short, with four categories explicitly valued 0 through 3.
''' </summary>
Public Enum enuEventCategory As Short
    enuSystem = 0
    enuCommunication = 1
    enuSecurity = 2
    enuOther = 3
End Enum
