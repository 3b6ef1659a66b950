''' <summary>
''' One symbol's daily bars in a small data world a test makes. Other symbols and symbol lists are
''' looked up in the world, as the program's data pack manager would.
''' </summary>
Public Class CScriptDP
    Inherits CSeriesDP

    ''' <summary>
    ''' Key under which the pack registers itself in the world, and the value Symbol returns.
    ''' </summary>
    Private ReadOnly msSymbol As String
    Private ReadOnly moWorld As CScriptWorld
    ''' <summary>
    ''' Bar dates, kept parallel to the closes held by the base class: entry n is the date of close
    ''' n.
    ''' </summary>
    Private ReadOnly madDate As New List(Of Date)

    ''' <summary>
    ''' Registering here makes the pack findable by other packs at once; a second pack built with
    ''' the same symbol replaces the first in the dictionary.
    ''' </summary>
    Public Sub New(ByVal sSymbol As String, ByVal oWorld As CScriptWorld)
        msSymbol = sSymbol
        moWorld = oWorld
        oWorld.colSymbols(sSymbol) = Me
    End Sub

    ''' <summary>
    ''' Appending the close and then its date keeps both lists the same length; a close added
    ''' through the base overload alone gets no date, so every later bar's date would be taken from
    ''' the wrong entry.
    ''' </summary>
    Public Overloads Sub AddClose(ByVal dDate As Date, ByVal fClose As Single)
        AddClose(fClose)
        madDate.Add(dDate)
    End Sub

    ''' <summary>
    ''' An nRec outside the added bars throws ArgumentOutOfRangeException from the list.
    ''' </summary>
    Public Overrides ReadOnly Property [Date](ByVal nRec As Integer) As Date
        Get
            Return madDate(nRec)
        End Get
    End Property
    ''' <summary>
    ''' A new array on each call, so callers can change it freely.
    ''' </summary>
    Public Overrides Function ArrDate() As Date()
        Return madDate.ToArray
    End Function
    Public Overrides ReadOnly Property Symbol() As String
        Get
            Return msSymbol
        End Get
    End Property
    Public Overrides ReadOnly Property Country() As String
        Get
            Return ""
        End Get
    End Property
    Public Overrides ReadOnly Property Exchange() As String
        Get
            Return ""
        End Get
    End Property
    ''' <summary>
    ''' Every pack describes itself as a daily stock with compression 1, whatever data it holds.
    ''' </summary>
    Public Overrides ReadOnly Property SymbolType() As enuSymbolType
        Get
            Return enuSymbolType.enuSymbolTypeStock
        End Get
    End Property
    Public Overrides ReadOnly Property Periodicity() As enuPeriodicity
        Get
            Return enuPeriodicity.enuPeriodDaily
        End Get
    End Property
    Public Overrides ReadOnly Property Compression() As Short
        Get
            Return 1
        End Get
    End Property
    ''' <summary>
    ''' Looks up by symbol alone, ignoring country, exchange, type, periodicity, compression and
    ''' bKeepReference; an unknown symbol leaves oDP at Nothing, and for it GetClose gives zeros in
    ''' the cross-symbol test.
    ''' </summary>
    Public Overrides Function GetDPExEx(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal bKeepReference As Boolean) As CNSDPBase
        Dim oDP As CScriptDP = Nothing
        moWorld.colSymbols.TryGetValue(sSymbol, oDP)
        Return oDP
    End Function
    ''' <summary>
    ''' Hands back the world, so list questions asked through the pack reach CScriptWorld.InList.
    ''' </summary>
    Public Overrides Function GetDPMgr() As IOTDPMgr
        Return moWorld
    End Function
End Class

''' <summary>The symbols and symbol lists of a test; answers only InList.</summary>
Public Class CScriptWorld
    Implements IOTDPMgr

    ''' <summary>
    ''' Symbol to pack, filled by each CScriptDP constructor; keys compare case-sensitively.
    ''' </summary>
    Public ReadOnly colSymbols As New Dictionary(Of String, CScriptDP)
    ''' <summary>
    ''' List name to member symbols, filled directly by tests.
    ''' </summary>
    Public ReadOnly colLists As New Dictionary(Of String, HashSet(Of String))

    ''' <summary>
    ''' Only the list name and symbol count; an unknown list gives False because AndAlso skips the
    ''' indexer lookup that would throw.
    ''' </summary>
    Public Function InList(ByVal sList As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As Boolean Implements IOTDPMgr.InList
        Return colLists.ContainsKey(sList) AndAlso colLists(sList).Contains(sSymbol)
    End Function

    ''' <summary>
    ''' This and every member below throws NotSupportedException, so a script path that needs them
    ''' fails the test instead of running on made-up data.
    ''' </summary>
    Public Function GetDPEx(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByRef tDPSymbol As tSymbol, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal bUselDP As Boolean) As IOTDP Implements IOTDPMgr.GetDPEx
        Throw New NotSupportedException()
    End Function
    Public Function GetDPExEx(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByRef tDPSymbol As tSymbol, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal bUselDP As Boolean, ByVal bKeepReference As Boolean) As IOTDP Implements IOTDPMgr.GetDPExEx
        Throw New NotSupportedException()
    End Function
    Public Function GetDataReference(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByRef tDPSymbol As tSymbol, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal bUselDP As Boolean, ByRef oRTData As IOTRTData) As IOTDP Implements IOTDPMgr.GetDataReference
        Throw New NotSupportedException()
    End Function
    Public Sub FreeDataReference(ByVal oRTData As IOTRTData) Implements IOTDPMgr.FreeDataReference
        Throw New NotSupportedException()
    End Sub
    Public Function GetTradePeriod(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As INSTradePeriodPC Implements IOTDPMgr.GetTradePeriod
        Throw New NotSupportedException()
    End Function
    Public Sub GetConfirmingSymbolOT(ByVal nType As enuDPConfirmation, ByVal sDPSymbol As String, ByVal sDPCountry As String, ByVal sDPExchange As String, ByVal nDPSymbolType As enuSymbolType, ByRef sSymbol As String, ByRef sCountry As String, ByRef sExchange As String, ByRef nSymbolType As enuSymbolType) Implements IOTDPMgr.GetConfirmingSymbolOT
        Throw New NotSupportedException()
    End Sub
    Public Function GetSymbolObject(ByVal oDP As IOTDP) As INSSymbol Implements IOTDPMgr.GetSymbolObject
        Throw New NotSupportedException()
    End Function
    Public Function CreateDP(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal oTimeframe As IPeriod) As IOTDP Implements IOTDPMgr.CreateDP
        Throw New NotSupportedException()
    End Function
    Public Function ResolveSymbol(ByRef tSymbolToResolve As tSymbol, ByRef tRefSymbol As tSymbol, ByRef tSymbolResolved As tSymbol) As Boolean Implements IOTDPMgr.ResolveSymbol
        Throw New NotSupportedException()
    End Function
End Class
