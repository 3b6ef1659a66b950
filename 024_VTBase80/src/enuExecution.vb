''' <summary>
''' How an order's entry or exit was executed (COrderStrategy.nEntryExecution/nExitExecution); 0
''' when it was not.
''' </summary>
Public Enum enuExecution
    exNone = 0
End Enum
