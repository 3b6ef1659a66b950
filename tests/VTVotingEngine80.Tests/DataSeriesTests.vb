''' <summary>
''' A symbol's bars as the data series cleans them.
''' </summary>
Public Class DataSeriesTests

    ''' With the 2008 bad-tick filter, a last bar whose prices are all zero is removed, and the
    ''' cleaning ends with the bars before it as they were.
    <Fact>
    Public Sub ZeroPricedLastBarIsRemoved()
        Using New CEngineFolder(False)
            If modUtilityMain.goGlobals Is Nothing Then modUtilityMain.goGlobals = New CGlobals
            Dim nFilter As enuBadTicksFilter = modUtilityMain.goGlobals.BadTicksFilter
            modUtilityMain.goGlobals.BadTicksFilter = enuBadTicksFilter.enuOT2008
            Try
                Dim oDP As CDP = CEngineFolder.NewDP("ABC", 10, Function(n) 100 + n)
                Dim afOpen(9), afHigh(9), afLow(9), afClose(9), afVolume(9), afOpenInt(9) As Single
                Dim adDate(9) As Date
                For n As Integer = 0 To 9
                    adDate(n) = oDP.Date(n)
                    If n < 9 Then afOpen(n) = oDP.Open(n) : afHigh(n) = oDP.High(n) : afLow(n) = oDP.Low(n) : afClose(n) = oDP.Close(n) : afVolume(n) = 1000
                Next
                oDP.SetPriceArr(10, afOpen, afHigh, afLow, afClose, afVolume, adDate, afOpenInt)
                Dim oCleaning As Task = Task.Run(Sub() oDP.ProcessDP(True, True, 0, False))
                Assert.True(oCleaning.Wait(30000), "the cleaning never ended")
                Assert.Equal(9, oDP.NumRec)
                Assert.Equal(108.0!, oDP.Close(8))
            Finally
                modUtilityMain.goGlobals.BadTicksFilter = nFilter
            End Try
        End Using
    End Sub

    ''' Bars of a tick period that come after the last stored bar are appended, each with its
    ''' date as its close date.
    <Fact>
    Public Sub LaterBarsAreAppendedToATickSeries()
        Using New CEngineFolder(False)
            If modUtilityMain.goGlobals Is Nothing Then modUtilityMain.goGlobals = New CGlobals
            Dim oDP As New CDP
            oDP.Initialize("ABC", "US", "NYSE", enuSymbolType.enuSymbolTypeStock, 0.01, New CPeriod(enuPeriodicity.enuPeriodTicks, 1), New CWeekdayTradePeriod, Nothing, Nothing, Nothing, False)
            For n As Integer = 0 To 1
                Dim adDate() As Date = {New Date(2023, 1, 2 + 2 * n), New Date(2023, 1, 3 + 2 * n)}
                Dim afOpen() As Single = {100 + 2 * n, 101 + 2 * n}, afClose() As Single = {100 + 2 * n, 101 + 2 * n}
                Dim afHigh() As Single = {104, 104}, afLow() As Single = {99, 99}, afVolume() As Single = {1000, 1000}, afOpenInt(1) As Single
                Assert.Equal(2, oDP.AddBarsToDP(2, afOpen, afHigh, afLow, afClose, afVolume, adDate, afOpenInt))
            Next
            Assert.Equal(4, oDP.NumRec)
            Assert.Equal(103.0!, oDP.Close(3))
            Assert.Equal(New Date(2023, 1, 5), oDP.CloseDate(3))
        End Using
    End Sub

    ''' A Saturday bar is dropped and two bars of one Monday merge into one, and each kept bar
    ''' has the open interest of its own day (the merged one that of its later bar).
    <Fact>
    Public Sub DroppedAndMergedBarsKeepTheirOpenInterest()
        Using New CEngineFolder(False)
            If modUtilityMain.goGlobals Is Nothing Then modUtilityMain.goGlobals = New CGlobals
            Dim oDP As New CDP
            oDP.Initialize("ABC", "US", "NYSE", enuSymbolType.enuSymbolTypeStock, 0.01, New CPeriod(enuPeriodicity.enuPeriodDaily, 1), New CWeekdayTradePeriod, Nothing, Nothing, Nothing, False)
            Dim adDate() As Date = {New Date(2023, 1, 6), New Date(2023, 1, 7), New Date(2023, 1, 9, 10, 0, 0), New Date(2023, 1, 9, 15, 0, 0)}
            Dim afOpen() As Single = {100, 101, 102, 103}, afHigh() As Single = {104, 104, 104, 104}, afLow() As Single = {99, 99, 99, 99}
            Dim afClose() As Single = {100, 101, 102, 103}, afVolume() As Single = {1000, 1000, 1000, 1000}, afOpenInt() As Single = {10, 20, 30, 40}
            Assert.Equal(2, oDP.AddBarsToDP(4, afOpen, afHigh, afLow, afClose, afVolume, adDate, afOpenInt))
            Assert.Equal(103.0!, oDP.Close(1))
            Assert.Equal(10.0!, oDP.OpenInt(0))
            Assert.Equal(40.0!, oDP.OpenInt(1))
        End Using
    End Sub

    ''' In bars of 100 shares, a tick of 200 shares on a bar of 50 fills it and two more bars:
    ''' 100, 100 and 50.
    <Fact>
    Public Sub VolumeOverTheSizeIsSplitIntoFurtherBars()
        Using New CEngineFolder(False)
            If modUtilityMain.goGlobals Is Nothing Then modUtilityMain.goGlobals = New CGlobals
            Dim oDP As New CDP
            Dim oPeriod As New CPeriod(enuPeriodicity.Shares, 1, enuPeriodicity.Tick, 1, CPeriod.BuildPeriodParamsString(100, enuPriceUnit.puPoints, 0, 0))
            oDP.Initialize("ABC", "US", "NYSE", enuSymbolType.enuSymbolTypeStock, 0.01, oPeriod, New CWeekdayTradePeriod, Nothing, Nothing, Nothing, False)
            Dim adTimes() As Date = {New Date(2023, 1, 4, 10, 0, 0), New Date(2023, 1, 4, 10, 1, 0)}
            Dim afPrices() As Single = {100, 101}, afVolume() As Single = {50, 200}
            oDP.ProcessTicks(adTimes, afPrices, afVolume, 2)
            Assert.Equal(3, oDP.NumRec)
            Assert.Equal({100.0!, 100.0!, 50.0!}, {oDP.Volume(0), oDP.Volume(1), oDP.Volume(2)})
        End Using
    End Sub

End Class
