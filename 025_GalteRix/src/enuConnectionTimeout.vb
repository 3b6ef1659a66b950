''' <summary>
''' Holds one timeout value, enuInfinite, set to Integer.MaxValue.
''' </summary>
Public Enum enuConnectionTimeout
    enuInfinite = Integer.MaxValue
End Enum
