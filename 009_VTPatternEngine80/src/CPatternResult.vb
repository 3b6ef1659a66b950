' Holds one symbol's pattern-scan outcome: identifying fields fixed at construction, a replaceable
' array of pattern results, and a table of per-pattern dates keyed by pattern name.
' SaveAnalysisStats inserts or updates an entry, GetStatInfo reads it back with a found flag,
' DeleteStat drops it, and Statistics exposes the stored entries. A missing key reads as Nothing
' from Hashtable.Item, which is how both the save and lookup paths tell new patterns from known
' ones.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports VTBase80
Imports VTBase80.CPatternBase

Friend Class CPatternResult
	
	
	Private mnSymbolIndex As Integer
	Private msSymbol As String
	Private msCountry As String
	Private msExchange As String
	Private mnSymbolType As enuSymbolType
	Private mnPeriodicity As enuPeriodicity
	Private mnCompression As Short
	
	Private matResults() As TypePatternResult
	Private mcolStats As Hashtable
	
	Public Sub New(ByVal nSymbolIndex As Integer, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal atResults() As TypePatternResult, ByVal nNumPatterns As Integer)
        mnSymbolIndex = nSymbolIndex
        msSymbol = sSymbol
        msCountry = sCountry
        msExchange = sExchange
        mnSymbolType = nSymbolType
        mnPeriodicity = nPeriodicity
        mnCompression = nCompression
        ' The pattern count only sets the table's starting capacity; more entries can still be
        ' added.
        mcolStats = New Hashtable(nNumPatterns)
        ' The caller's array is kept by reference, so later changes to its elements show through
        ' Results.
        matResults = atResults
    End Sub

    Public Sub SaveAnalysisStats(ByVal sPatternName As String, ByVal dLastBarDate As Date, ByVal dAnalysisDate As Date)
        Dim oStat As CPatternStatistic

        ' Option Strict Off lets the Object from the Hashtable be assigned without a cast; keys
        ' match by exact string.
        oStat = mcolStats.Item(sPatternName)
        If oStat Is Nothing Then
            mcolStats.Add(sPatternName, New CPatternStatistic(sPatternName, dLastBarDate, dAnalysisDate))
        Else
            ' The stored object is changed in place, so it does not need to be added again.
            oStat.LastBarDate = dLastBarDate
            oStat.LastAnalyzed = dAnalysisDate
        End If
    End Sub

    ''' <summary>
    ''' Removing a name that is not in the table leaves the table unchanged.
    ''' </summary>
    Public Sub DeleteStat(ByVal sPatternName As String)
        mcolStats.Remove(sPatternName)
    End Sub

    Public Function GetStatInfo(ByVal sPatternName As String, ByRef dLastBarDate As Date, ByRef dLastAnalyzed As Date) As Boolean
        Dim oStat As CPatternStatistic

        oStat = mcolStats.Item(sPatternName)
        If oStat Is Nothing Then
            ' MinValue is returned together with False so callers get defined dates for a pattern
            ' that was never saved.
            dLastBarDate = Date.MinValue
            dLastAnalyzed = Date.MinValue
            Return False
        End If

        dLastBarDate = oStat.LastBarDate
        dLastAnalyzed = oStat.LastAnalyzed
        Return True
    End Function

    Public ReadOnly Property SymbolIndex() As Integer
        Get
            SymbolIndex = mnSymbolIndex
        End Get
    End Property

    Public ReadOnly Property Symbol() As String
        Get
            Symbol = msSymbol
        End Get
    End Property

    Public ReadOnly Property Country() As String
        Get
            Country = msCountry
        End Get
    End Property

    Public ReadOnly Property Exchange() As String
        Get
            Exchange = msExchange
        End Get
    End Property

    Public ReadOnly Property SymbolType() As enuSymbolType
        Get
            SymbolType = mnSymbolType
        End Get
    End Property

    Public ReadOnly Property Periodicity() As enuPeriodicity
        Get
            Periodicity = mnPeriodicity
        End Get
    End Property

    Public ReadOnly Property Compression() As Short
        Get
            Compression = mnCompression
        End Get
    End Property

    Public Property Results() As TypePatternResult()
        Get
            Results = matResults
        End Get
        Set(ByVal Value As TypePatternResult())
            matResults = Value
        End Set
    End Property

    Public ReadOnly Property Statistics() As ICollection
        Get
            ' A Hashtable does not keep insertion order, so entries may come back in any order.
            Statistics = mcolStats.Values
        End Get
    End Property
End Class
