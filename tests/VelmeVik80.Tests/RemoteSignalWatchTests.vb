Imports System.Runtime.Remoting.Channels
Imports VTBase80

''' <summary>
''' The signal watch as a client on this machine reaches it: over the program's Remoting channel
''' (port 2001) at CCtrlSignalWatch, cast to IOTSignalWatch. Part of the program's tests, so that it
''' runs before the Exit test.
''' </summary>
Partial Public Class ProgramTests

    Private Shared Function RemoteWatch() As IOTSignalWatch
        ' The README's client, ahead of the program's own channel (these tests run in its process).
        If ChannelServices.GetChannel("http client") Is Nothing Then ChannelServices.RegisterChannel(New Http.HttpClientChannel(New Hashtable From {{"priority", 2}}, New BinaryClientFormatterSinkProvider With {.Next = New ClosingSink()}), False)
        Return CType(Activator.GetObject(GetType(IOTSignalWatch), "http://localhost:2001/CCtrlSignalWatch"), IOTSignalWatch)
    End Function

    ''' <summary>
    ''' Between the binary formatter and the HTTP transport: reads each answer and closes it, which
    ''' Mono's BinaryClientFormatterSink does not (its connections stay taken: the third call waits).
    ''' </summary>
    Private Class ClosingSink
        Implements IClientChannelSinkProvider, IClientChannelSink
        Private moNext As IClientChannelSink
        Public Property [Next] As IClientChannelSinkProvider Implements IClientChannelSinkProvider.Next
        Public Function CreateSink(ByVal oChannel As IChannelSender, ByVal sUrl As String, ByVal oData As Object) As IClientChannelSink Implements IClientChannelSinkProvider.CreateSink
            Return New ClosingSink With {.moNext = [Next].CreateSink(oChannel, sUrl, oData)}
        End Function
        Public Sub ProcessMessage(ByVal oMsg As Runtime.Remoting.Messaging.IMessage, ByVal oHeaders As ITransportHeaders, ByVal oStream As IO.Stream, ByRef oResponseHeaders As ITransportHeaders, ByRef oResponseStream As IO.Stream) Implements IClientChannelSink.ProcessMessage
            Dim oAnswer As IO.Stream = Nothing
            moNext.ProcessMessage(oMsg, oHeaders, oStream, oResponseHeaders, oAnswer)
            oResponseStream = New IO.MemoryStream
            oAnswer.CopyTo(oResponseStream)
            oAnswer.Close()
            oResponseStream.Position = 0
        End Sub
        Public Sub AsyncProcessRequest(ByVal oStack As IClientChannelSinkStack, ByVal oMsg As Runtime.Remoting.Messaging.IMessage, ByVal oHeaders As ITransportHeaders, ByVal oStream As IO.Stream) Implements IClientChannelSink.AsyncProcessRequest
            moNext.AsyncProcessRequest(oStack, oMsg, oHeaders, oStream)
        End Sub
        Public Sub AsyncProcessResponse(ByVal oStack As IClientResponseChannelSinkStack, ByVal oState As Object, ByVal oHeaders As ITransportHeaders, ByVal oStream As IO.Stream) Implements IClientChannelSink.AsyncProcessResponse
            oStack.AsyncProcessResponse(oHeaders, oStream)
        End Sub
        Public Function GetRequestStream(ByVal oMsg As Runtime.Remoting.Messaging.IMessage, ByVal oHeaders As ITransportHeaders) As IO.Stream Implements IClientChannelSink.GetRequestStream
            Return Nothing
        End Function
        Public ReadOnly Property NextChannelSink As IClientChannelSink Implements IClientChannelSink.NextChannelSink
            Get
                Return moNext
            End Get
        End Property
        Public ReadOnly Property Properties As IDictionary Implements IChannelSinkBase.Properties
            Get
                Return Nothing
            End Get
        End Property
    End Class

    <Fact>
    Public Sub RemoteSignalWatchOpensAProfileAddsSymbolsAndRunsTheAnalysis()
        Dim oWatch As IOTSignalWatch = RemoteWatch()
        P.UI(Sub() P.Core.mnuFileNewClick(P.ProfilePath("Remote")))
        oWatch.CloseProfile()

        Assert.False(oWatch.OpenProfile("NoSuchProfile", True))
        Assert.True(oWatch.OpenProfile("Remote", True))
        Assert.True(oWatch.AddSymbol("RMA", "US", "NYSE", enuSymbolType.enuSymbolTypeStock))
        Assert.True(oWatch.AddSymbol("RMB", "US", "NYSE", enuSymbolType.enuSymbolTypeStock))
        Assert.True(oWatch.SymbolExists("RMB"))
        oWatch.RunAutoMode(1, {"Remote"}, IOTSignalWatch.enuCheckState.enuUnchecked, IOTSignalWatch.enuCheckState.enuChecked, IOTSignalWatch.enuCheckState.enuChecked, IOTSignalWatch.enuCheckState.enuUnchecked)
        Assert.Contains("[Process] Analysis of 2 symbols done.", LogText())
        Assert.Equal(P.ProfilePath("Remote"), oWatch.ProfileName)
        ' What the core refuses reaches the client as the core's exception.
        Assert.Throws(Of NotSupportedException)(Sub() oWatch.SetDataSettings(IOTSignalWatch.enuCheckState.enuChecked, IOTSignalWatch.enuCheckState.enuChecked))
    End Sub

    ''' <summary>
    ''' A symbol of the profile that no window shows answers its field from the feed's quote.
    ''' </summary>
    <Fact>
    Public Sub RemoteSignalWatchAnswersAFieldOfTheFeed()
        Dim oWatch As IOTSignalWatch = RemoteWatch()
        WithDataFeed("RemoteFeed", String.Format("{0:yyyy-MM-dd HH:mm:ss},RFA,Q,106.9,3,107.2,4{1}", Now.AddMinutes(-1), vbLf), Now, 50,
                     Sub()
                         P.UI(Sub() P.Core.mnuFileNewClick(P.ProfilePath("RemoteFeed")))
                         Assert.True(oWatch.AddSymbol("RFA", "US", "NYSE", enuSymbolType.enuSymbolTypeStock))
                         Dim dEnd As Date = Now.AddSeconds(20)
                         Do Until Val(oWatch.GetRTField("RFA", enuField.enuFieldBid)) = 106.9 OrElse Now > dEnd
                             Threading.Thread.Sleep(100)
                         Loop
                         Assert.Equal(107.2, Val(oWatch.GetRTField("RFA", enuField.enuFieldAsk)))
                     End Sub)
    End Sub

    ''' <summary>
    ''' The chart window set up (the Dark colours, its size) shows a signal put on the last bar; a
    ''' chart book page gets the symbol's chart, saved as a picture of the whole chart at the size
    ''' asked, and goes.
    ''' </summary>
    <Fact>
    Public Sub RemoteSignalWatchSetsUpAChartWithASignalAndABookPage()
        Dim oWatch As IOTSignalWatch = RemoteWatch()
        Dim oWindow As Windows.Forms.Form = ChartSymbol("RemoteChart", "RMC", 40)
        Dim sPicture As String = IO.Path.Combine(P.AppDir, "RemoteChart.png")
        Dim dLast As Date = Today
        Do While dLast.DayOfWeek = DayOfWeek.Saturday OrElse dLast.DayOfWeek = DayOfWeek.Sunday
            dLast = dLast.AddDays(-1)
        Loop
        Try
            oWatch.SetupChart("Arial", 9, enuChartType.enuChartTypeBar, enuChartColorScheme.enuChartColorSchemeReversed, 320, 220)
            oWatch.AddSignalToChart("RMC", enuPeriodicity.Daily, 1, dLast, enuSignals.enuSignalsLong)
            Dim oImage As Drawing.Bitmap = ChartImage(oWindow)
            Assert.Equal(New Drawing.Size(320, 220), oImage.Size)
            Assert.True(CountColor(oImage, Drawing.Color.Black, New Drawing.Rectangle(0, 60, 264, 115)) > 10000)
            Assert.True(CountColor(oImage, Drawing.Color.FromArgb(0, 192, 0), New Drawing.Rectangle(0, 0, 320, 220)) > 10)

            Assert.True(oWatch.CreatePage("Remote Page"))
            Assert.False(oWatch.CreatePage("Remote Page"))
            Assert.True(oWatch.AddChart("Remote Page", "RMC", enuPeriodicity.Daily, 1, 200, 150, 40))
            oWatch.SaveChart("Remote Page", "RMC", enuPeriodicity.Daily, 1, sPicture)
            Using oPicture As New Drawing.Bitmap(sPicture)
                Assert.Equal(New Drawing.Size(200, 150), oPicture.Size)
                Assert.True(CountColor(oPicture, Drawing.Color.FromArgb(0, 255, 0), New Drawing.Rectangle(0, 0, 200, 150)) > 50)
                ' The whole chart at that size: the label of its last price on the price scale, at the right.
                Assert.True(Enumerable.Range(50, 80).Any(Function(y) CountColor(oPicture, Drawing.Color.FromArgb(0, 255, 0), New Drawing.Rectangle(150, y, 50, 1)) >= 40))
            End Using
            oWatch.DeletePage("Remote Page")
            Assert.False(oWatch.AddChart("Remote Page", "RMC", enuPeriodicity.Daily, 1, 200, 150, 40))
        Finally
            oWatch.SetupChart("Arial", 8.25, enuChartType.enuChartTypeBar, enuChartColorScheme.enuChartColorSchemeNormal, 300, 200)
            CloseCharts()
        End Try
    End Sub

    ''' <summary>
    ''' A profile named as PROFILES holds it answers its time frames and lists and opens; a wrong
    ''' name is answered 0 and False; neither leaves a file in the working folder.
    ''' </summary>
    <Fact>
    Public Sub RemoteSignalWatchTakesProfilesByNameWithoutMakingFiles()
        Dim oWatch As IOTSignalWatch = RemoteWatch()
        Dim anPeriodicity() As enuPeriodicity = Nothing, anCompression() As Integer = Nothing, abAnalysis() As Boolean = Nothing
        P.UI(Sub()
                 P.Core.mnuFileNewClick(P.ProfilePath("Named"))
                 SaveDailyTimeframe()
             End Sub)
        oWatch.CloseProfile()

        Assert.Equal(1, oWatch.GetProfileTimeframes("Named", anPeriodicity, anCompression, abAnalysis))
        Assert.Equal({enuPeriodicity.Daily}, anPeriodicity)
        Assert.Empty(oWatch.GetProfileLists("Named"))
        Assert.Equal(0, oWatch.GetProfileTimeframes("NoProfile", anPeriodicity, anCompression, abAnalysis))
        Assert.Empty(oWatch.GetProfileLists("NoProfile"))
        Assert.True(oWatch.OpenProfile("Named", True))
        Assert.Equal(P.ProfilePath("Named"), oWatch.ProfileName)
        Assert.False(IO.File.Exists("Named") OrElse IO.File.Exists("NoProfile"))
    End Sub

End Class
