' Tests the results store against a results file in a fresh temp folder for each test. A saved
' item is found again only with the same strategy ID, symbol, country, exchange, symbol type,
' periodicity, compression, date and item name. The tests write byte arrays through one
' CResultsMgr and read them through a new one, so the file, not a manager's cache, is checked.
' goDBResults() is used as the DAO database to check tables directly and to run the stored delete
' query. Each of these tests ends by asserting that modOTError logged no error.
Imports System.IO
Imports VTBase80
Imports VTDataStoreAPI80

Public Class ResultsTests

    ''' A profile's results file in a temp folder; the error log goes beside it.
    Private Shared Function NewResultsPath() As String
        ' A GUID-named folder keeps tests apart. The Results subfolder is not created here; the
        ' file check below shows the managers make the file at this path.
        Dim sDir As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid.ToString("N"))
        Directory.CreateDirectory(sDir)
        ' The error log is set up before any manager opens, so failures while creating the file
        ' are caught by the final ErrorOccurred check.
        modOTError.InitError(sDir, "Results.Log")
        Return Path.Combine(sDir, "Results", "Profile1.otr")
    End Function

    <Fact>
    Public Sub ResultsAreStoredPerSymbolAndStrategyAndReadBack()
        Dim sPath As String = NewResultsPath()
        Dim dDate As New Date(2024, 3, 15)
        ' 250 checks that bytes above 127 are stored and read back unchanged.
        Dim abVote() As Byte = {1, 2, 3, 250}

        Dim oTrend As New CResultsMgr(sPath, "Trend")
        Dim oResult As CVotingResultBase = oTrend.GetResult("Trend", "MSFT", "US", "NASDAQ", enuSymbolType.enuSymbolTypeStock)
        oResult.SaveBinary(enuPeriodicity.enuPeriodDaily, 1, dDate, "_VoteLine", abVote)
        ' A second save under the same key replaces the first, which is why {9, 8} is read back.
        oResult.SaveBinary(enuPeriodicity.enuPeriodDaily, 1, dDate, "_VoteLine", New Byte() {9, 8})
        oResult.Dispose()
        ' A second strategy in the same file; its table is later checked to outlive the deletion
        ' of Trend's.
        Dim oSwing As New CResultsMgr(sPath, "Swing")
        Assert.True(File.Exists(sPath))

        ' A new manager reads from the file, not from the first one's cache.
        Dim oAgain As New CResultsMgr(sPath, "Trend")
        oResult = oAgain.GetResult("Trend", "MSFT", "US", "NASDAQ", enuSymbolType.enuSymbolTypeStock)
        Assert.Equal(New Byte() {9, 8}, oResult.LoadBinary(enuPeriodicity.enuPeriodDaily, 1, dDate, "_VoteLine"))
        ' Changing only the periodicity, or below only the date, gives a different key, so nothing
        ' is found.
        Assert.Null(oResult.LoadBinary(enuPeriodicity.enuPeriodWeekly, 1, dDate, "_VoteLine"))
        Assert.Null(oResult.LoadBinary(enuPeriodicity.enuPeriodDaily, 1, dDate.AddDays(1), "_VoteLine"))
        oResult.Dispose()
        ' GetResult still returns an object for an unknown symbol; only its LoadBinary comes back
        ' empty.
        Assert.Null(oAgain.GetResult("Trend", "IBM", "US", "NYSE", enuSymbolType.enuSymbolTypeStock).LoadBinary(enuPeriodicity.enuPeriodDaily, 1, dDate, "_VoteLine"))
        ' Same symbol and date but a different strategy: its results are kept apart.
        Assert.Null(oSwing.GetResult("Swing", "MSFT", "US", "NASDAQ", enuSymbolType.enuSymbolTypeStock).LoadBinary(enuPeriodicity.enuPeriodDaily, 1, dDate, "_VoteLine"))

        ' Deleting the symbol's results also empties the manager's cache.
        oAgain.DeleteSymbolResults("MSFT", "US", "NASDAQ", enuSymbolType.enuSymbolTypeStock)
        Assert.Null(oAgain.GetResult("Trend", "MSFT", "US", "NASDAQ", enuSymbolType.enuSymbolTypeStock).LoadBinary(enuPeriodicity.enuPeriodDaily, 1, dDate, "_VoteLine"))

        ' Dropping a strategy's table leaves the other strategy's results.
        CResultsMgr.DeleteAllResults(sPath, "Trend")
        ' Each strategy's results live in a table named "Results_" plus its unique ID.
        Assert.False(VTUtility80.modDBUtils.DAOTableExists(goDBResults(), "Results_Trend"))
        Assert.True(VTUtility80.modDBUtils.DAOTableExists(goDBResults(), "Results_Swing"))
        Assert.False(modOTError.ErrorOccurred())
    End Sub

    <Fact>
    Public Sub DeleteItemQueryRemovesOnlyThatTimeFrameAndDate()
        Dim sPath As String = NewResultsPath()
        Dim dDate As New Date(2024, 3, 15)
        ' Only the result is kept; its manager is not held.
        Dim oResult As CVotingResultBase = New CResultsMgr(sPath, "Trend").GetResult("Trend", "MSFT", "US", "NASDAQ", enuSymbolType.enuSymbolTypeStock)
        oResult.SaveBinary(enuPeriodicity.enuPeriodDaily, 1, dDate, "_VoteLine", New Byte() {1})
        oResult.SaveBinary(enuPeriodicity.enuPeriodWeekly, 1, dDate, "_VoteLine", New Byte() {2})
        oResult.SaveBinary(enuPeriodicity.enuPeriodDaily, 1, dDate.AddDays(1), "_VoteLine", New Byte() {3})
        oResult.Dispose()

        ' The stored delete query is looked up by name, and each parameter below is set by name.
        Dim oQuery As DAO.QueryDef = goDBResults().QueryDefs("Results_Trend_DELETE_ITEM_RESULTS")
        oQuery.Parameters("parUniqueID").Value = "Trend"
        oQuery.Parameters("parSymbol").Value = "MSFT"
        oQuery.Parameters("parCountry").Value = "US"
        oQuery.Parameters("parExchange").Value = "NASDAQ"
        oQuery.Parameters("parSymbolType").Value = enuSymbolType.enuSymbolTypeStock
        oQuery.Parameters("parPeriodicity").Value = enuPeriodicity.enuPeriodDaily
        oQuery.Parameters("parCompression").Value = 1
        oQuery.Parameters("parDate").Value = dDate
        oQuery.Parameters("parItem").Value = "_VoteLine"
        ' Only the daily row for dDate matches all parameters; the weekly row and the next day's
        ' row stay, as the reads below show.
        oQuery.Execute()

        oResult = New CResultsMgr(sPath, "Trend").GetResult("Trend", "MSFT", "US", "NASDAQ", enuSymbolType.enuSymbolTypeStock)
        Assert.Null(oResult.LoadBinary(enuPeriodicity.enuPeriodDaily, 1, dDate, "_VoteLine"))
        Assert.Equal(New Byte() {2}, oResult.LoadBinary(enuPeriodicity.enuPeriodWeekly, 1, dDate, "_VoteLine"))
        Assert.Equal(New Byte() {3}, oResult.LoadBinary(enuPeriodicity.enuPeriodDaily, 1, dDate.AddDays(1), "_VoteLine"))
        oResult.Dispose()
        Assert.False(modOTError.ErrorOccurred())
    End Sub

    <Fact>
    Public Sub EachSymbolAndTimeFrameKeepsOneIndex()
        Dim sPath As String = NewResultsPath()
        Dim oMgr As New CResultsMgr(sPath, "Trend")
        ' Made after oMgr has opened the results file, and given no path of its own.
        Dim oSymbols As New CResultSymbolMgr

        oSymbols.SetSymbolInfo("MSFT", "US", "NASDAQ", enuSymbolType.enuSymbolTypeStock, enuPeriodicity.enuPeriodDaily, 1)
        Dim nMSFT As Integer = oSymbols.SymbolIndex
        ' The key joins symbol, country, exchange, numeric symbol type, numeric periodicity and
        ' compression with semicolons, for example "MSFT;US;NASDAQ;" then both enum numbers and
        ' ";1".
        Assert.Equal("MSFT;US;NASDAQ;" & CInt(enuSymbolType.enuSymbolTypeStock) & ";" & CInt(enuPeriodicity.enuPeriodDaily) & ";1", oSymbols.Key)
        Assert.Equal(oSymbols.Key, CResultSymbolMgr.MakeKey("MSFT", "US", "NASDAQ", enuSymbolType.enuSymbolTypeStock, enuPeriodicity.enuPeriodDaily, 1))

        oSymbols.SetSymbolInfo("MSFT", "US", "NASDAQ", enuSymbolType.enuSymbolTypeStock, enuPeriodicity.enuPeriodWeekly, 1)
        Dim nWeekly As Integer = oSymbols.SymbolIndex
        oSymbols.SetSymbolInfo("msft", "US", "NASDAQ", enuSymbolType.enuSymbolTypeStock, enuPeriodicity.enuPeriodDaily, 1)
        Assert.NotEqual(nMSFT, nWeekly)
        ' Both indexes are positive and differ, because the periodicity is part of what identifies
        ' a row.
        Assert.True(nMSFT > 0 AndAlso nWeekly > 0)
        ' Jet compares text without case, so the lower-case name finds the same row.
        Assert.Equal(nMSFT, oSymbols.SymbolIndex)

        ' Kept in the file: a manager opened later finds the same indexes.
        Dim oLater As New CResultSymbolMgr
        ' A fresh manager finds the weekly row stored earlier instead of adding another.
        oLater.SetSymbolInfo("MSFT", "US", "NASDAQ", enuSymbolType.enuSymbolTypeStock, enuPeriodicity.enuPeriodWeekly, 1)
        Assert.Equal(nWeekly, oLater.SymbolIndex)
        Assert.False(modOTError.ErrorOccurred())
    End Sub

End Class
