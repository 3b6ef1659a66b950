''' <summary>
''' Chooses how targets are computed: Fibonacci, Tirone, Fibonacci extensions or custom, valued 0 to
''' 3.
''' </summary>
<Global.System.Runtime.InteropServices.Guid("89F6AE52-718C-4BDB-A4C3-D35943C2B463")> Public Enum enuTargetMethod
    enuTargetFibonacci
    enuTargetTirone
    enuTargeFibExtensions
    enuTargetCustom
End Enum
