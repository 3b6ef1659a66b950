Imports System.IO

''' <summary>
''' The voting engine's plug-in loader on a program folder laid out as the build lays it out.
''' </summary>
Public Class PluginLoaderTests

    ''' The shipped indicators, stops, systems, measurements and strategy blocks are found by their
    ''' base types and registered by name and ProgId; each can be created again from its ProgId;
    ''' a plug-in file that is no assembly is renamed out of the scan; the plug-in libraries are
    ''' counted by file, and without its licence MoneyZone 2's indicators stay out.
    <Fact>
    Public Sub LoaderRegistersShippedPluginsAndRenamesAnIncompatibleFile()
        Using oFolder As New CEngineFolder(True)
            Dim sBroken As String = Path.Combine(oFolder.AppPath, "Plugins", "Broken.nsl.dll")
            File.WriteAllText(sBroken, "not an assembly")
            Dim colPaths As New SortedList(New CaseInsensitiveComparer)

            CVotingEngineLib.Initialize(oFolder.AppPath, "VotingEngine.Log", colPaths)

            Assert.True(gcolAllIndicators.ContainsKey("Moving Average"))
            Assert.True(gcolAllStops.ContainsKey("N-Bar") And gcolAllStops.ContainsKey("Next Pivot Point"))
            Assert.True(gcolAllMeasurements.ContainsKey("Trend"))
            Assert.True(gcolAllStrategyBlocks.ContainsKey("Orders") And gcolAllStrategyBlocks.ContainsKey("GA Signals"))
            Dim bFound As Boolean
            Dim sProgID As String = GetProgIDFromName("Trend", enuPlotType.ciPlotMeasurement, bFound)
            Assert.True(bFound)
            Assert.Equal("Trend", CVotingEngineLib.CreatePlottableObject(sProgID).Name)
            Assert.Equal("N-Bar", CVotingEngineLib.CreateStopObject(CStr(gcolAllStops("N-Bar"))).Name)
            Assert.True(gcolAllSystems.Count > 0)

            Assert.False(File.Exists(sBroken))
            Assert.True(File.Exists(sBroken & ".IncompatibleVersion"))
            Assert.True(colPaths.ContainsKey("VTWoodiesCCI80.nsl.dll"))
            Assert.DoesNotContain(gcolAllIndicators.Values.Cast(Of String), Function(s) s.StartsWith("VTMoneyZoneTwo80."))
        End Using
    End Sub

End Class
