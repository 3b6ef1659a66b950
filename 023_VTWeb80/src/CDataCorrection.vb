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

    ''' <summary>
    ''' Copies each argument into the field of the same name with no checks, so Nothing strings,
    ''' empty strings and enum values with no named member are all stored exactly as given.
    ''' </summary>
    Public Sub New(ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As VTBase80.enuSymbolType, ByVal sSymbol As String, ByVal nPeriodicity As VTBase80.enuPeriodicity, ByVal nCompression As Short)
        Country = sCountry
        Exchange = sExchange
        SymbolType = nSymbolType
        Symbol = sSymbol
        Periodicity = nPeriodicity
        Compression = nCompression
    End Sub
End Class
