Option Strict Off
Option Explicit On
Imports VTBase80

''' <summary>
''' The analysis result of one symbol in one list (a scan's row): the signal of the chart's time
''' frame and of each time frame analysed, the strategy that gave it, its statistics, the bars since
''' its entry and the pattern found. The analysis (CAnalyze.Vote) writes it; the list shows it.
''' </summary>
<ComClass(CGeometry.ClassId, CGeometry.InterfaceId)> _
Public Class CGeometry

    Public Const ClassId As String = "75C67FCD-D2C8-4B21-AE3A-B8B3E91228EB"
    Public Const InterfaceId As String = "9D22A273-880F-4A4C-ACDC-A2CD73ABF4DF"

    Private ReadOnly mcolSignalsPC As New SortedList(Of String, Integer)
    Private mnSignal As Integer
    Private mnSignalFlags As Integer

    ''' <summary>
    ''' Raised whenever the row's results change, so that a list showing it can redraw it.
    ''' </summary>
    Public Event Changed(ByVal oGeometry As CGeometry)

    Friend Sub New(ByVal sList As String, ByVal sSymbol As String, ByVal sName As String, ByVal sCountry As String, ByVal sExchange As String, ByVal sGroup As String, ByVal nSymbolType As enuSymbolType)
        List = sList
        Symbol = sSymbol
        Name = sName
        Country = sCountry
        Exchange = sExchange
        Group = sGroup
        SymbolType = nSymbolType
        Bars = -1
    End Sub

    Public ReadOnly Property List As String
    Public ReadOnly Property Symbol As String
    Public ReadOnly Property Name As String
    Public ReadOnly Property Country As String
    Public ReadOnly Property Exchange As String
    Public ReadOnly Property Group As String
    Public ReadOnly Property SymbolType As enuSymbolType

    ''' <summary>
    ''' The signal of the chart's time frame and its flags.
    ''' </summary>
    Public Sub SetSignalData(ByVal nSignal As Integer, ByVal nFlags As Integer)
        mnSignal = nSignal
        mnSignalFlags = nFlags
        RaiseEvent Changed(Me)
    End Sub

    ''' <summary>
    ''' The signal of one time frame.
    ''' </summary>
    Public Sub SetSignalDataPC(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nSignal As Integer, ByVal nFlags As Integer)
        SyncLock mcolSignalsPC
            mcolSignalsPC(KeyPC(nPeriodicity, nCompression)) = nSignal
        End SyncLock
        RaiseEvent Changed(Me)
    End Sub

    Public ReadOnly Property Signal() As Integer
        Get
            Return mnSignal
        End Get
    End Property

    Public ReadOnly Property SignalFlags() As Integer
        Get
            Return mnSignalFlags
        End Get
    End Property

    ''' <summary>
    ''' The signal of a time frame (0 when it has none).
    ''' </summary>
    Public ReadOnly Property SignalPC(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Integer
        Get
            Dim nSignal As Integer
            SyncLock mcolSignalsPC
                mcolSignalsPC.TryGetValue(KeyPC(nPeriodicity, nCompression), nSignal)
            End SyncLock
            Return nSignal
        End Get
    End Property

    ''' <summary>
    ''' The bars since the last order's entry; -1 without orders.
    ''' </summary>
    Public Property Bars As Integer
    Public Property Stats As TSTATS
    Public Property StrategyName As String = ""
    Public Property PatternData As VTPatternEngine80.CPatternInfo

    Private Shared Function KeyPC(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As String
        Return CInt(nPeriodicity) & "_" & nCompression
    End Function

End Class
