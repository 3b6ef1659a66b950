Imports System.Runtime.Remoting.Channels
Imports VTBase80

''' <summary>
''' The signal watch as a client on this machine reaches it: over the program's Remoting channel
''' (port 2001) at CCtrlSignalWatch, cast to IOTSignalWatch. Part of the program's tests, so that it
''' runs before the Exit test.
''' </summary>
Partial Public Class ProgramTests

    <Fact>
    Public Sub RemoteSignalWatchOpensAProfileAddsSymbolsAndRunsTheAnalysis()
        If ChannelServices.GetChannel("http client") Is Nothing Then ChannelServices.RegisterChannel(New Http.HttpClientChannel(), False)
        Dim oWatch As IOTSignalWatch = CType(Activator.GetObject(GetType(IOTSignalWatch), "http://localhost:2001/CCtrlSignalWatch"), IOTSignalWatch)
        P.UI(Sub() P.Core.mnuFileNewClick(P.ProfilePath("Remote")))
        oWatch.CloseProfile()

        Assert.False(oWatch.OpenProfile("NoSuchProfile", True))
        Assert.True(oWatch.OpenProfile("Remote", True))
        Assert.True(oWatch.AddSymbol("RMA", "US", "NYSE", enuSymbolType.enuSymbolTypeStock))
        Assert.True(oWatch.AddSymbol("RMB", "US", "NYSE", enuSymbolType.enuSymbolTypeStock))
        Assert.True(oWatch.SymbolExists("RMB"))
        oWatch.RunAutoMode(1, {"Remote"}, IOTSignalWatch.enuCheckState.enuUnchecked, IOTSignalWatch.enuCheckState.enuUnchecked, IOTSignalWatch.enuCheckState.enuChecked, IOTSignalWatch.enuCheckState.enuUnchecked)
        Assert.Contains("[Process] Analysis of 2 symbols done.", LogText())
        Assert.Equal(P.ProfilePath("Remote"), oWatch.ProfileName)
        ' What the core refuses reaches the client as the core's exception.
        Assert.Throws(Of NotSupportedException)(Sub() oWatch.SetDataSettings(IOTSignalWatch.enuCheckState.enuChecked, IOTSignalWatch.enuCheckState.enuChecked))
    End Sub

End Class
