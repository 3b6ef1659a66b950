Option Strict Off
Option Explicit On
Imports VTBase80

''' <summary>
''' Helpers the process library's pieces share.
''' </summary>
Friend NotInheritable Class CProcessUtils

    ''' <summary>
    ''' The key of a symbol in the data server's, the analysis server's and a group's collections:
    ''' symbol, country, exchange and type, upper case, so that one symbol has one key.
    ''' </summary>
    Public Shared Function Key(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As String
        Return UCase(sSymbol & "|" & sCountry & "|" & sExchange & "|" & CInt(nSymbolType))
    End Function

End Class
