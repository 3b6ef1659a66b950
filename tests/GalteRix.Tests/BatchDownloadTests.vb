' Runs a batch download against a local data server that is started for each test in its own data
' folder. StartServer writes the server's account and quote files, zips one day, starts the server
' and points the fixture's settings at its port. Download runs CBatchDownload for stocks and
' collects every status event as "status: message". The tests then read the stored history back
' through CLSNSData and the global symbols database, or check the logon and connection errors.
' Through the "OmniData" collection, the tests share one fixture and do not run in parallel with
' the other tests in that collection.
Imports System.IO

''' <summary>
''' A batch download of the stocks' history from the stand-in data server into the OmniData
''' stores, read back as the program's data source reads it.
''' </summary>
<Collection("OmniData")>
Public Class BatchDownloadTests

    ''' <summary>
    ''' This is shared by every test in the collection, so each server gets a data folder with its
    ''' own GUID instead of reusing one.
    ''' </summary>
    Private ReadOnly moFixture As COmniDataFixture

    Public Sub New(ByVal oFixture As COmniDataFixture)
        moFixture = oFixture
    End Sub

    ''' <summary>The server's data folder: an account and two days of quotes, the second zipped.</summary>
    Private Function StartServer() As OmniDataServer.Server
        Dim sData As String = Path.Combine(moFixture.Folder.AppFolder, "ServerData" & Guid.NewGuid.ToString("N"))
        Dim sStocks As String = Path.Combine(Path.Combine(sData, "US"), "Stocks")
        Directory.CreateDirectory(sStocks)
        ' This is the logon the tests use: "demo" with "secret" succeeds, while "demo" with
        ' "wrong" is refused.
        File.WriteAllText(Path.Combine(sData, "accounts.txt"), "demo,secret,OmniScans:US:1" & vbCrLf)
        ' The assertions below bear out the field order symbol, exchange, open, high, low, close,
        ' volume: AAA closes at 10.5 here and at 11.75 the next day. NEW appears only in this
        ' file.
        File.WriteAllText(Path.Combine(sStocks, "Q20240102.txt"), "AAA,NYSE,10,11,9,10.5,1000" & vbCrLf & "NEW,NASDAQ,5,6,4,5.5,300" & vbCrLf)
        ' The text file is written at the data root, and only its zip is placed under Stocks.
        Dim sZipped As String = Path.Combine(sData, "Q20240103.txt")
        File.WriteAllText(sZipped, "AAA,NYSE,10.5,12,10,11.75,1500" & vbCrLf)
        Dim oZip As New ICSharpCode.SharpZipLib.Zip.FastZip
        ' FastZip adds to the zip the files directly in sData whose names match the regular
        ' expression, here only the second day's text, without recursing into subfolders.
        oZip.CreateZip(Path.Combine(sStocks, "Q20240103.zip"), sData, False, "Q20240103\.txt$")
        Dim oServer As New OmniDataServer.Server(sData)
        ' The port is read back from GatewayPort after Start, so the settings get the port the
        ' server really listens on.
        oServer.Start(0, 0)
        moFixture.Folder.UseServer(oServer.GatewayPort)
        Return oServer
    End Function

    Private Function Download(ByVal sUser As String, ByVal sPassword As String, ByVal colStatus As List(Of String)) As Boolean
        Dim oDownload As New CBatchDownload
        oDownload.Initialize(moFixture.Folder.RootPath, sUser, sPassword, False)
        ' Each status is recorded as its enum name, a colon and the message, which is the form the
        ' assertions match.
        AddHandler oDownload.DownloadStatus, Sub(oSender, nStatus, sMessage) colStatus.Add(nStatus.ToString() & ": " & sMessage)
        Dim anTypes() As enuSymbolType = {enuSymbolType.enuSymbolTypeStock}
        Dim abSymbolsDB() As Boolean = Nothing, abFields() As Boolean = Nothing
        Return oDownload.DownloadBatch(0, True, anTypes, 1, True, abSymbolsDB, abFields)
    End Function

    <Fact>
    Public Sub BatchDownloadWritesTheHistoryTheDataSourceReads()
        Dim oServer As OmniDataServer.Server = StartServer()
        Try
            Dim colStatus As New List(Of String)
            ' The collected statuses become the assertion message, so a failed download shows why
            ' it failed.
            Assert.True(Download("demo", "secret", colStatus), String.Join(" / ", colStatus))

            Dim adDate() As Date = Nothing, afOpen() As Single = Nothing, afHigh() As Single = Nothing, afLow() As Single = Nothing
            Dim afClose() As Single = Nothing, afVolume() As Single = Nothing, afOpenInt() As Single = Nothing, dLastUpdated As Date
            Dim nBars As Integer = New CLSNSData().LoadData("AAA", "US", "NYSE", enuSymbolType.enuSymbolTypeStock, "", enuProfileMode.enuEOD, 0, Now,
                enuPeriodicity.enuPeriodDaily, 1, adDate, afOpen, afHigh, afLow, afClose, afVolume, afOpenInt, dLastUpdated)
            ' Two bars show that both the plain day and the zipped day were stored.
            Assert.Equal(2, nBars)
            Assert.Equal(New Date() {#1/2/2024#, #1/3/2024#}, adDate)
            Assert.Equal(New Single() {10.5F, 11.75F}, afClose)
            Assert.Equal(1500.0F, afVolume(1))

            ' The complete date the server gave is kept, and a symbol new to the database is added.
            Assert.Equal(#1/3/2024#, modDataGlobal.goDBCD.LastCompleteDate("US", enuSymbolType.enuSymbolTypeStock))
            Dim tInfo As TypeHistoryInfo
            ' tInfo is filled through the call. The symbol NEW exists only because the download
            ' added it.
            Assert.True(modDataGlobal.goDBCD.GetSymbolInfo("US", "NEW", tInfo))
            Assert.Equal("NASDAQ", tInfo.tSymbol.sExchange)
        Finally
            ' The server is stopped in Finally, even when an assertion fails, so it does not
            ' outlive the test.
            oServer.Stop()
        End Try
    End Sub

    <Fact>
    Public Sub ServerThatRefusesTheUserOrIsDownGivesTheLogonError()
        Dim oServer As OmniDataServer.Server = StartServer()
        Dim colStatus As New List(Of String)
        Try
            ' With the server up, a wrong password gives the logon failure.
            Assert.False(Download("demo", "wrong", colStatus))
            Assert.Contains("enuLoginFailed: Logon into the gateway server failed: Invalid user name or password.", colStatus)
        Finally
            oServer.Stop()
        End Try

        ' The list is cleared so that only this attempt is checked. With the server stopped, the
        ' same good logon fails with a "not available" error.
        colStatus.Clear()
        Assert.False(Download("demo", "secret", colStatus))
        Assert.Contains(colStatus, Function(s) s.StartsWith("enuError: ") AndAlso s.Contains("is not available"))
    End Sub

    ''' <summary>A split ratio read back as text: each of the table's ratios gives its own text.</summary>
    <Fact>
    Public Sub SplitRatiosGiveTheirOwnText()
        ' Each ratio must come back from ParseRatio and RatioToString as the same text, so no two
        ' ratios can share one text.
        For Each sRatio As String In {"2:1", "3:1", "3:2", "5:4", "4:1", "5:3", "8:3", "11:10"}
            Assert.Equal(sRatio, RatioToString(ParseRatio(sRatio)))
        Next
    End Sub

End Class
