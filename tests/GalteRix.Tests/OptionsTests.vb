' Exercises the options data classes on the shared program folder. The first test checks that each
' COptionsDataManager entry point refuses data: one returns False, the others return Nothing. The
' second writes a data folder and starts an OmniDataServer.Server on it, then points the program
' folder at that server's gateway. It logs on through CBatchDownload.Initialize and downloads a
' chain through the global goOmniDataDownload, filters it as the manager merges, then saves and
' reloads it through COptionable. The last test checks COptionable's historical chain before and
' after ClearHistChain.
Imports System.IO

''' <summary>Options data: the options module licence, and chains from the data service.</summary>
<Collection("OmniData")>
Public Class OptionsTests

    Private ReadOnly moFixture As COmniDataFixture

    Public Sub New(ByVal oFixture As COmniDataFixture)
        moFixture = oFixture
    End Sub

    <Fact>
    Public Sub OptionsDataNeedsTheOptionsModule()
        Dim oManager As New COptionsDataManager
        ' Initialized on the shared root; nothing else is set up, so the refusals below come from
        ' the manager alone.
        oManager.Initialize(moFixture.Folder.RootPath)
        Assert.Null(oManager.LoadOptionable("AAA", "US", "NYSE", enuSymbolType.enuSymbolTypeStock))
        Assert.False(oManager.UpdateOptionable("AAA", "US", "NYSE", enuSymbolType.enuSymbolTypeStock, True, True, True))
        Assert.Null(oManager.BeginUpdateOptionable("AAA", "US", "NYSE", enuSymbolType.enuSymbolTypeStock, True, True, Nothing, Nothing))
    End Sub

    <Fact>
    Public Sub ChainFromTheServerIsKeptInTheChainFileWithoutWeeklyContracts()
        ' Eight days before a third Saturday is the Friday of the week before, so the weekly
        ' contract never shares the monthly expiry.
        Dim dMonthly As Date = MakeMonthThirdSaturday(Date.Today.AddMonths(2))
        Dim dWeekly As Date = dMonthly.AddDays(-8)
        Dim sData As String = Path.Combine(moFixture.Folder.AppFolder, "OptionsServer")
        Directory.CreateDirectory(Path.Combine(sData, "options"))
        ' The demo login written here is what Initialize passes below; the server reads its
        ' accounts from this file.
        File.WriteAllText(Path.Combine(sData, "accounts.txt"), "demo,secret" & vbCrLf)
        ' Each row is a Dalriza option symbol and then its quote fields; the asserts below read
        ' the first row's 2.1 as Bid and 1000 as OpenInterest. The third row is the weekly call at
        ' 55.
        File.WriteAllLines(Path.Combine(Path.Combine(sData, "options"), "AAA.csv"), New String() {
            BuildOptionSymbolDalriza(True, "AAA", dMonthly, 50) & ",100,2.1,2.3,2,2.5,1.9,2.2,2,120,90,1000,0.3,0.55,0.05,-0.02,0.1,2024-01-02",
            BuildOptionSymbolDalriza(False, "AAA", dMonthly, 50) & ",100,1.1,1.3,1,1.5,0.9,1.2,1,80,60,700,0.32,-0.45,0.05,-0.02,0.1,2024-01-02",
            BuildOptionSymbolDalriza(True, "AAA", dWeekly, 55) & ",100,0.5,0.6,0.5,0.6,0.4,0.55,0.5,10,5,50,0.35,0.2,0.04,-0.03,0.05,2024-01-02"})
        Dim oServer As New OmniDataServer.Server(sData)
        oServer.Start(0, 0)
        ' The folder is pointed at whatever gateway port the server reports once started, so the
        ' test needs no fixed port.
        moFixture.Folder.UseServer(oServer.GatewayPort)
        Try
            Dim oDownload As New CBatchDownload
            ' Runs before the chain request, which goes through the global goOmniDataDownload
            ' rather than this object.
            oDownload.Initialize(moFixture.Folder.RootPath, "demo", "secret", False)
            Dim colChain As IList(Of IOptionContract) = modDataGlobal.goOmniDataDownload.DownloadOptionChain("AAA", "US", "NYSE", enuSymbolType.enuSymbolTypeOptionableEquity, Date.Today, Date.MinValue)
            ' All three rows arrive, the weekly one included: the download itself doesn't filter.
            Assert.Equal(3, colChain.Count)

            ' As the options manager merges a chain: valid contracts only, then kept in the chain file.
            Dim oOptionable As New COptionable("AAA", "US", "NYSE")
            For Each oContract As COptionContract In colChain
                ' The type has to be set from the expiry before IsValidOption runs. Here that
                ' drops the weekly call, leaving one call and one put.
                oContract.Contract.Type = DetermineOptionType(oContract.Contract.ExpirationDate)
                If oOptionable.IsValidOption(oContract.Contract) Then oOptionable.AddContract(oContract)
            Next
            Dim sFile As String = Path.Combine(moFixture.Folder.AppFolder, "AAA.xml")
            oOptionable.Save(sFile)

            ' A fresh object proves the counts and fields come from the file, not from what was
            ' added in memory.
            Dim oLoaded As New COptionable("AAA", "US", "NYSE")
            oLoaded.Load(sFile)
            Assert.True(oLoaded.HasChain)
            Assert.Equal(1, oLoaded.Chain(True).Count)
            Assert.Equal(1, oLoaded.Chain(False).Count)
            Dim oCall As IOptionContract = oLoaded.Chain(True)(0)
            Assert.Equal(50.0F, oCall.Contract.StrikePrice)
            Assert.Equal(dMonthly, oCall.Contract.ExpirationDate)
            Assert.Equal(2.1F, oCall.Bid)
            Assert.Equal(1000.0F, oCall.OpenInterest)
        Finally
            ' Stopped in Finally so a failed assert doesn't leave the server running for the other
            ' tests in the collection.
            oServer.Stop()
        End Try
    End Sub

    ''' <summary>A historical chain cleared groups nothing; loaded again with as many contracts, it groups the new one.</summary>
    <Fact>
    Public Sub ClearedHistoricalChainGroupsOnlyWhatIsLoadedAfterIt()
        Dim oOptionable As New COptionable("AAA", "US", "NYSE")
        oOptionable.BuildHistContractFromOptionSymbol(BuildOptionSymbolDalriza(True, "AAA", #3/20/2026#, 50))
        ' Groups are keyed by expiry date, so the one call gives one key.
        Assert.Equal(#3/20/2026#, oOptionable.GetSortedHistChainGroupedByDate(True).Keys(0))
        oOptionable.ClearHistChain()
        ' Once cleared, the grouping gives Nothing rather than an empty list.
        Assert.Null(oOptionable.GetSortedHistChainGroupedByDate(True))
        oOptionable.BuildHistContractFromOptionSymbol(BuildOptionSymbolDalriza(True, "AAA", #4/17/2026#, 55))
        Dim colGroups As SortedList(Of Date, IOptionContract()) = oOptionable.GetSortedHistChainGroupedByDate(True)
        Assert.Equal(#4/17/2026#, colGroups.Keys(0))
        ' Only the 55 strike is grouped, so nothing from before the clear survives.
        Assert.Equal(55.0F, colGroups.Values(0)(0).Contract.StrikePrice)
    End Sub

End Class
