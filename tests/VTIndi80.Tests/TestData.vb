' Builds Moq mocks of the data pack and commodity report classes over arrays a test passes in, and
' adds an approximate series check. Every mocked member reads the captured arrays when it is
' called, so a change a test makes to those arrays after building shows in later calls.
Imports Moq
Imports VTBase80

''' <summary>Data packs and commodity reports over series the tests make.</summary>
Friend Module TestData

    ''' <summary>
    ''' Every price array must have as many entries as adDate, since NumRec comes from adDate alone
    ''' and nothing checks the others.
    ''' </summary>
    Friend Function MakeDP(ByVal adDate() As Date, ByVal afOpen() As Single, ByVal afHigh() As Single, ByVal afLow() As Single, ByVal afClose() As Single, Optional ByVal afVolume() As Single = Nothing, Optional ByVal oCOT As CCOTCommodityDataBase = Nothing) As COTDPBase
        Dim oDP As New Mock(Of COTDPBase)
        oDP.SetupGet(Function(d) d.NumRec).Returns(adDate.Length)
        ' Each call returns a fresh copy, so a calculation that writes into the array it receives
        ' leaves the next call's data untouched.
        oDP.Setup(Function(d) d.ArrDate()).Returns(Function() CType(adDate.Clone(), Date()))
        oDP.Setup(Function(d) d.ArrOpen()).Returns(Function() CType(afOpen.Clone(), Single()))
        oDP.Setup(Function(d) d.ArrHigh()).Returns(Function() CType(afHigh.Clone(), Single()))
        oDP.Setup(Function(d) d.ArrLow()).Returns(Function() CType(afLow.Clone(), Single()))
        oDP.Setup(Function(d) d.ArrClose()).Returns(Function() CType(afClose.Clone(), Single()))
        ' Without volumes, each call gets a zero-filled array with one entry per date.
        oDP.Setup(Function(d) d.ArrVolume()).Returns(Function() CType(If(afVolume, New Single(adDate.Length - 1) {}).Clone(), Single()))
        ' oCOT may be Nothing; the pack then reports no commodity data, which the net-longs test
        ' relies on to get False.
        oDP.Setup(Function(d) d.COTCmdtyData()).Returns(oCOT)
        Return oDP.Object
    End Function

    ''' <summary>Daily bars from dFirst whose open, high, low and close are all the given closes.</summary>
    Friend Function MakeDP(ByVal dFirst As Date, ByVal afClose() As Single) As COTDPBase
        ' Dates run one calendar day apart, weekends included.
        Dim adDate(afClose.Length - 1) As Date
        For i As Integer = 0 To afClose.Length - 1
            adDate(i) = dFirst.AddDays(i)
        Next
        Return MakeDP(adDate, afClose, afClose, afClose, afClose)
    End Function

    ''' <summary>Reports on the given dates; each row is commercial, non-commercial, unreportable long and short.</summary>
    Friend Function MakeCOT(ByVal adDate() As Date, ByVal aafRows()() As Single) As CCOTCommodityDataBase
        Dim oCOT As New Mock(Of CCOTCommodityDataBase)
        oCOT.SetupGet(Function(c) c.NumRecs).Returns(adDate.Length)
        ' Each member indexes the captured arrays by report number; rows are long/short pairs, so
        ' columns 0 and 1 are commercial, 2 and 3 non-commercial, 4 and 5 unreportable, and an
        ' index at or past NumRecs throws.
        oCOT.Setup(Function(c) c.Date(It.IsAny(Of Integer))).Returns(New Func(Of Integer, Date)(Function(n) adDate(n)))
        oCOT.Setup(Function(c) c.CommercialLong(It.IsAny(Of Integer))).Returns(New Func(Of Integer, Single)(Function(n) aafRows(n)(0)))
        oCOT.Setup(Function(c) c.CommercialShort(It.IsAny(Of Integer))).Returns(New Func(Of Integer, Single)(Function(n) aafRows(n)(1)))
        oCOT.Setup(Function(c) c.NonCommercialLong(It.IsAny(Of Integer))).Returns(New Func(Of Integer, Single)(Function(n) aafRows(n)(2)))
        oCOT.Setup(Function(c) c.NonCommercialShort(It.IsAny(Of Integer))).Returns(New Func(Of Integer, Single)(Function(n) aafRows(n)(3)))
        oCOT.Setup(Function(c) c.UnreportableLong(It.IsAny(Of Integer))).Returns(New Func(Of Integer, Single)(Function(n) aafRows(n)(4)))
        oCOT.Setup(Function(c) c.UnreportableShort(It.IsAny(Of Integer))).Returns(New Func(Of Integer, Single)(Function(n) aafRows(n)(5)))
        Return oCOT.Object
    End Function

    ''' <summary>
    ''' Only the first adExpected.Length values are checked, so a longer actual series passes; each
    ''' must be within 0.001, e.g. expected 8.6667 against 8.666667 differs by 0.00003.
    ''' </summary>
    Friend Sub AssertSeries(ByVal adExpected() As Double, ByVal afActual() As Single)
        Assert.NotNull(afActual)
        Assert.True(afActual.Length >= adExpected.Length, "series too short: " & afActual.Length)
        For i As Integer = 0 To adExpected.Length - 1
            Assert.True(Math.Abs(adExpected(i) - afActual(i)) < 0.001, "bar " & i & ": expected " & adExpected(i) & ", got " & afActual(i))
        Next
    End Sub

End Module
