' Supplies an in-memory signal list behind the program's signal base class and tests it through
' both interfaces. Signals stay in the order they were added, and GetNextTradeEx pairs each entry
' with the next stored signal. Setting bFail makes trade lookup throw. The second test uses this
' to show that GetNextTrade logs and swallows the failure while IOTSignalsEx callers see it.
Imports VTBase80

''' <summary>Signals kept as the program's signal collections keep them: one entry and one exit per trade.</summary>
Public Class CTestSignals
    Inherits CSignalsExBase

    ''' <summary>
    ''' Pairs of record number and signal, kept in call order. Nothing sorts them, so lookups depend
    ''' on signals having been added by ascending record.
    ''' </summary>
    Public ReadOnly Signals As New List(Of KeyValuePair(Of Integer, enuSignals))
    ''' <summary>
    ''' When True, GetNextTradeEx throws before any search is made.
    ''' </summary>
    Public bFail As Boolean

    Public Overrides Property AcceptableSignals() As enumAcceptableSignals
    Public Overrides Sub Reset()
        Signals.Clear()
    End Sub
    Public Overrides Sub AddSignal(ByVal nSignal As enuSignals, ByVal nRec As Integer)
        Signals.Add(New KeyValuePair(Of Integer, enuSignals)(nRec, nSignal))
    End Sub
    ''' <summary>
    ''' Every AddSignal overload and AddSignalToPlot keep only the signal and its record; values,
    ''' positions and zones are dropped.
    ''' </summary>
    Public Overrides Sub AddSignal(ByVal nSignal As enuSignals, ByVal nRec As Integer, ByVal aoPositions() As CPositionInfo)
        AddSignal(nSignal, nRec)
    End Sub
    Public Overrides Sub AddSignal(ByVal nSignal As enuSignals, ByVal fValue As Single, ByVal nRec As Integer, ByVal aoPositions() As CPositionInfo)
        AddSignal(nSignal, nRec)
    End Sub
    Public Overrides Sub AddSignal(ByVal nSignal As enuSignals, ByVal fValue As Single, ByVal nRec As Integer)
        AddSignal(nSignal, nRec)
    End Sub
    Public Overrides Sub AddSignalToPlot(ByVal nSignal As enuSignals, ByVal nRec As Integer, ByVal fPlotAtValue As Single, ByVal nZone As enuPCDChartZone)
        AddSignal(nSignal, nRec)
    End Sub
    Public Overrides Function GetNextTradeEx(ByVal nStartRec As Integer, ByRef nEntryRec As Integer, ByRef nExitRec As Integer, ByRef nNextEntryRec As Integer, ByRef nLastExitRec As Integer, ByRef fEntryValue As Single, ByRef bLong As Boolean) As Boolean
        If bFail Then Throw New InvalidOperationException("signals lost")
        ' The entry is the first stored signal at or after nStartRec that is not an exit, whether
        ' long or short.
        Dim nEntry As Integer = Signals.FindIndex(Function(t) t.Key >= nStartRec AndAlso t.Value <> enuSignals.enuSignalsExit)
        If nEntry < 0 Then Return False
        nEntryRec = Signals(nEntry).Key
        bLong = Signals(nEntry).Value = enuSignals.enuSignalsLong
        ' The exit is whatever signal is stored next, or -1 when the entry is last. With (3,
        ' Short) and (7, Exit), a start of 0 gives entry 3, exit 7 and bLong False. nNextEntryRec,
        ' nLastExitRec and fEntryValue keep the values passed in.
        nExitRec = If(nEntry + 1 < Signals.Count, Signals(nEntry + 1).Key, -1)
        Return True
    End Function
    Public Overrides ReadOnly Property NumberOfSignals() As Integer
        Get
            Return Signals.Count
        End Get
    End Property
    Public Overrides ReadOnly Property ArrPlotAtValues() As Single()
        Get
            ' Returns a zero-filled array sized to the signal count. On an empty list Single(-1)
            ' yields an empty array rather than failing.
            Return New Single(Signals.Count - 1) {}
        End Get
    End Property
    Public Overrides ReadOnly Property ArrRecordNumbers() As Integer()
        Get
            Return Signals.Select(Function(t) t.Key).ToArray
        End Get
    End Property
    Public Overrides ReadOnly Property ArrSignals() As enuSignals()
        Get
            Return Signals.Select(Function(t) t.Value).ToArray
        End Get
    End Property
    Public Overrides ReadOnly Property ArrZone() As enuPCDChartZone()
        Get
            Return New enuPCDChartZone(Signals.Count - 1) {}
        End Get
    End Property
    Public Overrides ReadOnly Property LastSignal() As enuSignals
        Get
            ' With no signals, the list indexer throws ArgumentOutOfRangeException.
            Return Signals(Signals.Count - 1).Value
        End Get
    End Property
End Class

<Collection("Error log")>
Public Class SignalsTests
    ''' A system adds its signals through IOTSignals and the chart reads the trades back through GetNextTrade.
    <Fact>
    Public Sub SignalsAddedThroughTheInterfaceComeBackAsTrades()
        Dim oSignals As New CTestSignals
        Dim oSystem As IOTSignals = oSignals
        oSystem.Reset()
        oSystem.AddSignal(enuSignals.enuSignalsShort, 3)
        oSystem.AddSignal(enuSignals.enuSignalsExit, 7)
        ' bLong starts True, so the later assertion shows that the short entry actually set it.
        Dim nEntry, nExit, nNext, nLast As Integer, fValue As Single, bLong As Boolean = True
        Assert.True(oSignals.GetNextTrade(0, nEntry, nExit, nNext, nLast, fValue, bLong, Nothing))
        Assert.Equal(3, nEntry)
        Assert.Equal(7, nExit)
        Assert.False(bLong)
        ' Starting past record 7 finds no non-exit signal, so the lookup answers False.
        Assert.False(oSignals.GetNextTrade(8, nEntry, nExit, nNext, nLast, fValue, bLong, Nothing))
    End Sub

    ''' GetNextTrade logs a failure and answers "no more trades"; IOTSignalsEx passes the failure on.
    <Fact>
    Public Sub FailureIsLoggedByGetNextTradeButReachesIOTSignalsExCallers()
        Dim sDir As String = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid.ToString("N"))
        IO.Directory.CreateDirectory(sDir)
        modOTError.InitError(sDir, "Signals.Log")
        Dim oSignals As New CTestSignals With {.bFail = True}
        Dim nEntry, nExit, nNext, nLast As Integer, fValue As Single, bLong As Boolean
        ' The test expects GetNextTrade to catch the thrown exception, write its message to the
        ' log that InitError named, and answer False.
        Assert.False(oSignals.GetNextTrade(0, nEntry, nExit, nNext, nLast, fValue, bLong, Nothing))
        Assert.Contains("signals lost", IO.File.ReadAllText(IO.Path.Combine(sDir, "Signals.Log")))
        Dim oEx As IOTSignalsEx = oSignals
        Assert.Throws(Of InvalidOperationException)(Function() oEx.GetNextTradeEx(0, nEntry, nExit, nNext, nLast, fValue, bLong))
    End Sub
End Class
