''' <summary>
''' Three event classes, implicitly valued 0, 1 and 2 in declared order.
''' </summary>
Public Enum enuEventClass
    enuNormal
    enuWarning
    enuFatal
End Enum
