Imports System.IO
Imports System.Windows.Forms
Imports VTBase80

''' <summary>
''' The plug-ins that the voting engine's loader (018 modSDK) loaded at the program's start, and the
''' script IDE's build of a user's script, through the running program. Part of the program's
''' tests, so that they run before the Exit test.
''' </summary>
Partial Public Class ProgramTests

    ''' <summary>
    ''' The voting engine's loader lists the scripts of a kind ("Indicator", "System") as
    ''' VBA&lt;Kind&gt;.Name in its lists (modSDK.AddVBAScript, which the program calls behind the Pro
    ''' licence check; the licence stand-in refuses it).
    ''' </summary>
    Private Sub ListScripts(ByVal nType As enumVBAScriptType, ByVal sKind As String)
        Const FLAGS As Reflection.BindingFlags = Reflection.BindingFlags.Static Or Reflection.BindingFlags.Public Or Reflection.BindingFlags.NonPublic
        Dim tSDK As Type = GetType(VTVotingEngine80.modSDK)
        Dim aoLists() As Object = {nType, tSDK.GetField("gcolAll" & sKind & "s", FLAGS).GetValue(Nothing), tSDK.GetField("gcolAll" & sKind & "sPath", FLAGS).GetValue(Nothing), tSDK.GetField("gcolAll" & sKind & "Objects", FLAGS).GetValue(Nothing), "VBA" & sKind & "."}
        P.UI(Sub() tSDK.GetMethod("AddVBAScript", FLAGS).Invoke(Nothing, aoLists))
    End Sub

    ''' Woodies CCI, the money zones and the measurements came from the program's Plugins and Dlls
    ''' folders and compute on a data pack; without its licence MoneyZone 2 is not loaded.
    <Fact>
    Public Sub PlugInsLoadedAtStartComputeAndMoneyZone2StaysLicensed()
        Dim oDP As New PatternSeries.CSeriesDP
        For n As Integer = 0 To 39
            oDP.AddClose(New Single() {10, 12, 11, 13, 16, 15, 12, 11}(n Mod 8) + n \ 8, 1, 100)
        Next
        Dim asIndicators As List(Of String) = VTVotingEngine80.modSDK.gcolAllIndicators.Values.Cast(Of String).ToList
        Assert.DoesNotContain(asIndicators, Function(s) s.StartsWith("VTMoneyZoneTwo80."))
        For Each sProgID As String In {"VTWoodiesCCI80.CWoodiesCCI", "VTMoneyZone80.CMoneyZone", "VTMeasure80.CMeasureVelocity"}
            Dim oPlugIn As Object = VTVotingEngine80.CVotingEngineLib.CreatePlottableObject(sProgID)
            Assert.Contains(Path.GetFileName(oPlugIn.GetType.Assembly.Location), {"VTWoodiesCCI80.nsl.dll", "VTMoneyZone80.nsl.dll", "VTMeasure80.dll"})
            Dim afLong() As Single = Nothing, afShort() As Single = Nothing
            Assert.True(oPlugIn.GetEntryFilterData(oDP, New VTIndi80.CIndicatorLib, afLong, afShort, False), sProgID)
            Assert.Equal(oDP.NumRec, afLong.Length)
            If sProgID.StartsWith("VTMeasure80") Then Assert.Equal(New Single() {0, 2, -1, 2, 3, -1, -3, -1, 0}, afLong.Take(9).ToArray)
        Next
        Assert.Contains("VTWoodiesCCI80.CWoodiesCCI", asIndicators)
        Assert.Contains("VTMoneyZone80.CMoneyZone", asIndicators)
        Assert.Contains("VTMeasure80.CMeasureVelocity", VTVotingEngine80.modSDK.gcolAllMeasurements.Values.Cast(Of String).ToList)
    End Sub

    ''' The shipped indicator script (AppPath\VBA\Indicators\Range.txt), built by the script IDE at the
    ''' start, is made by the voting engine under its ProgID and computes High - Low on a data pack.
    <Fact>
    Public Sub VotingEngineRunsTheScriptIndicatorUnderItsProgID()
        Dim oDP As New PatternSeries.CSeriesDP
        For Each fClose As Single In {10, 12, 11}
            oDP.AddClose(fClose, 1)
        Next
        Dim afLong() As Single = P.UI(Function()
                                          Dim afData() As Single = Nothing
                                          Dim oScript As Object = VTVotingEngine80.CVotingEngineLib.CreatePlottableObject(Path.Combine(P.AppDir, "VBA", "Indicators", "Range.txt"), "VBAIndicator.Range")
                                          Assert.True(oScript.GetEntryFilterData(oDP, New VTIndi80.CIndicatorLib, afData, Nothing, False))
                                          oScript.Dispose()
                                          Return afData
                                      End Function)
        Assert.Equal(New Single() {2, 4, 3}, afLong)
    End Sub

    ''' The script IDE, made anew (as at the program's start), builds the user's scripts: one that does
    ''' not compile is listed in the IDE with its file and line, and without the Pro licence the IDE
    ''' cannot save or build.
    <Fact>
    Public Sub EditVBABuildsTheUsersScriptAndListsItsErrorByLine()
        Dim sScripts As String = Path.Combine(P.AppDir, "VBA", "Indicators")
        File.WriteAllText(Path.Combine(sScripts, "Broken.txt"), "#Indicator" & vbCrLf & "Return High - Factor")
        P.UI(Sub() VTVBA80.goIDE.Dispose())
        Try
            P.UI(Sub() P.Core.mnuEditVBAClick())
            Dim asIDE() As String = P.UI(Function()
                                               Dim frmIDE As Object = Application.OpenForms.Cast(Of Form).First(Function(f) f.Name = "frmIDE")
                                               Return New String() {frmIDE.BuildMessages, Member(Of ToolStripButton)(frmIDE, "cmdSave").Enabled.ToString, Member(Of ToolStripButton)(frmIDE, "cmdCompile").Enabled.ToString}
                                           End Function)
            Assert.Contains("FileName: Broken.txt; Line: 2;", asIDE(0))
            Assert.Contains("The Pro licence is needed to change and build scripts.", asIDE(0))
            Assert.Equal({"False", "False"}, asIDE.Skip(1).ToArray)
        Finally
            ' The IDE is made again without the broken script.
            File.Delete(Path.Combine(sScripts, "Broken.txt"))
            P.UI(Sub()
                     VTVBA80.goIDE.Dispose()
                     P.Core.mnuEditVBAClick()
                     Application.OpenForms.Cast(Of Form).First(Function(f) f.Name = "frmIDE").Close()
                 End Sub)
        End Try
    End Sub
End Class
