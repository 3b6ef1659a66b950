' Defines whether a test period floats or stays fixed.
Imports VB = Microsoft.VisualBasic
'--------------------------------------------------------------------------------------------------
<Global.System.Runtime.InteropServices.Guid("2BE806AA-C668-4B17-A9D3-9163EA2C479B")> Public Enum enuTestPeriodType
    enuTestPeriodTypeFloating = 0
    ''' <summary>
    ''' Fixed is defined as Floating plus one, so it stays 1, next to Floating.
    ''' </summary>
    enuTestPeriodTypeFixed = enuTestPeriodTypeFloating + 1
End Enum
