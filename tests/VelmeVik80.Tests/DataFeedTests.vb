Imports System.IO

''' <summary>
''' Tools > Connect to Datafeed and Disconnect from Datafeed through the running program, against the
''' feed's stand-in servers that DALRIZA.INI names (in the machine's shared data folder, a temp
''' folder here). Part of the program's tests, so that it runs before the Exit test.
''' </summary>
Partial Public Class ProgramTests

    ''' <summary>
    ''' The program's log, read while the program goes on writing it: a reader that shares no
    ''' writing makes the program's next Log line fail (a sharing violation), e.g. in the handler of
    ''' a data feed event.
    ''' </summary>
    Private Function LogText() As String
        Using oReader As New StreamReader(New FileStream(Path.Combine(P.AppDir, "VelmeVik.Log"), FileMode.Open, FileAccess.Read, FileShare.ReadWrite))
            Return oReader.ReadToEnd()
        End Using
    End Function

    ''' <summary>
    ''' Tools > Connect to the feed's stand-in, started here, which DALRIZA.INI in sDir (the data
    ''' folder while the test runs) names; waits until the program says it is connected.
    ''' </summary>
    Private Sub ConnectDataFeed(ByVal sDir As String, ByVal oServer As NanexxServers.FeedServer)
        oServer.Start(0)
        Environment.SetEnvironmentVariable("XDG_DATA_DIRS", sDir)
        File.WriteAllText(Path.Combine(sDir, "DALRIZA.INI"), String.Format("[DalrizaRT]{0}SS1=127.0.0.1:{1}{0}HS1=127.0.0.1:{1}{0}", vbCrLf, oServer.Port))
        P.UI(Sub() P.Core.mnuToolsInitializeDatafeedClick())
        Dim dEnd As Date = Now.AddSeconds(15)
        Do Until LogText().Contains("Data feed connected")
            If Now > dEnd Then Throw New TimeoutException("The data feed did not connect: " & LogText())
            Threading.Thread.Sleep(50)
        Loop
    End Sub

    ''' <summary>
    ''' The feed's stand-in playing the quotes (written in a folder of that name; those after dStart
    ''' nDelay ms apart) is connected while oWork runs, then disconnected.
    ''' </summary>
    Private Sub WithDataFeed(ByVal sName As String, ByVal sQuotes As String, ByVal dStart As Date, ByVal nDelay As Integer, ByVal oWork As Action)
        Dim sDir As String = Path.Combine(P.AppDir, sName)
        Dim sOldDataDirs As String = Environment.GetEnvironmentVariable("XDG_DATA_DIRS")
        Directory.CreateDirectory(sDir)
        File.WriteAllText(Path.Combine(sDir, "quotes.csv"), sQuotes)
        Using oServer As New NanexxServers.FeedServer(Path.Combine(sDir, "quotes.csv"), dStart, nDelay)
            Try
                ConnectDataFeed(sDir, oServer)
                oWork()
            Finally
                P.UI(Sub() P.Core.mnuToolsDisconnectClick())
                Environment.SetEnvironmentVariable("XDG_DATA_DIRS", sOldDataDirs)
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub ToolsConnectsTheDataFeedAndDisconnects()
        Dim sDir As String = Path.Combine(P.AppDir, "Feed")
        Dim sOldDataDirs As String = Environment.GetEnvironmentVariable("XDG_DATA_DIRS")
        Directory.CreateDirectory(sDir)
        File.WriteAllText(Path.Combine(sDir, "quotes.csv"), "2025-11-04 09:30:10,IBM,T,100,100" & vbLf)
        Using oServer As New NanexxServers.FeedServer(Path.Combine(sDir, "quotes.csv"), Date.MinValue, 50)
            Try
                ConnectDataFeed(sDir, oServer)
                Assert.Contains("Connecting to the data feed (Nanex)", LogText())
                Assert.Contains("Data feed logon: enuSuccess", LogText())

                P.UI(Sub() P.Core.mnuToolsDisconnectClick())
                Assert.Contains("Disconnected from the data feed", LogText())
            Finally
                Environment.SetEnvironmentVariable("XDG_DATA_DIRS", sOldDataDirs)
            End Try
        End Using
    End Sub
End Class
