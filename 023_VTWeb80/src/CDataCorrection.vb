''' <summary>
''' Fields match the GetOmniDataCorrections arrays; its enum values arrive as Short.
''' </summary>
Public Class CDataCorrection
    Public Country As String
    Public Exchange As String
    Public SymbolType As VTBase80.enuSymbolType
    Public Symbol As String
    Public Periodicity As VTBase80.enuPeriodicity
    Public Compression As Short
End Class
