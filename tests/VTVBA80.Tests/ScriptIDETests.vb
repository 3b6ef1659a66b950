Imports System.IO
Imports VTIndi80

''' <summary>
''' The script IDE as the program uses it: scripts saved under a temp program folder, built into
''' DLLs with the errors listed by script line, and run on a data pack through the script language.
''' One class, so the IDE (goIDE) and the language's shared state serve one test at a time.
''' </summary>
Public Class ScriptIDETests
    Implements IDisposable

    Private ReadOnly msAppPath As String
    Private ReadOnly moIDE As CIDE

    Public Sub New()
        msAppPath = Path.Combine(Path.GetTempPath(), "VTVBA80.Tests." & Guid.NewGuid.ToString("N"))
        Directory.CreateDirectory(msAppPath)
        VCheck.modGlobals.gsAppPath = msAppPath
        modOTError.InitError(msAppPath, "VelmeVik.Log")
        goProcess = New CProcessStatus
        moIDE = New CIDE
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        moIDE.Dispose()
        VCheck.modGlobals.gsAppPath = Nothing
        Try
            Directory.Delete(msAppPath, True)
        Catch ex As IOException
        End Try
    End Sub

    Private Function SaveIndicator(ByVal sName As String, ByVal ParamArray asLines() As String) As String
        Return CIDE.SaveScript(enumVBAScriptType.enuIndicators, "", sName, String.Join(vbCrLf, asLines), True)
    End Function

    Private Function BuildGlobal(ByRef sErrors As String) As Boolean
        Return moIDE.Compile(enuVBACompileProject.enuGlobalAndOmniPilot, "", False, False, False, False, Nothing, sErrors)
    End Function

    Private Shared Function Bars(ByVal ParamArray afClose() As Single) As CSeriesDP
        Dim oDP As New CSeriesDP
        For Each fClose As Single In afClose
            oDP.AddClose(fClose)
        Next
        Return oDP
    End Function

    ''' A script is saved in its folder and built; a compiler error is listed with the script's own
    ''' line, and once mended and saved in the IDE the script builds; an unchanged script is not built
    ''' again (its build is found through the stats file).
    <Fact>
    Public Sub ScriptSavedBuiltAndErrorsListedByLine()
        Dim sErrors As String = Nothing
        Dim sPath As String = SaveIndicator("Spread", "#Indicator", "Dim fGap As Single = High - Low", "Return fGap * Factor")
        Assert.True(File.Exists(Path.Combine(msAppPath, "VBA", "Indicators", "Spread.txt")))

        Assert.False(BuildGlobal(sErrors))
        Dim tError As CIDE.VBAErrorMsg = CIDE.GetFailedFileVBAErrorMsg(sErrors).Single
        Assert.Equal("Spread.txt", tError.sName)
        Assert.Equal(3, tError.nLine)
        Assert.Contains("Factor", tError.sDescription)
        Assert.Contains("FileName: Spread.txt; Line: 3;", moIDE.mfrmIDE.BuildMessages)
        Assert.False(moIDE.GlobalCompiled)

        ' Mended in the IDE (with the Pro licence) and saved there: the script is written and built.
        moIDE.ShowIDE(True)
        moIDE.mfrmIDE.OpenScript(sPath)
        moIDE.mfrmIDE.GetEditor.Text = String.Join(vbCrLf, "#Indicator", "Dim fGap As Single = High - Low", "Return fGap * 2")
        moIDE.mfrmIDE.cmdSave.PerformClick()
        moIDE.HideIDE()
        Assert.EndsWith("Return fGap * 2", File.ReadAllText(sPath))
        Assert.True(moIDE.GlobalCompiled)

        Dim asBuilds() As String = Directory.GetFiles(Path.Combine(msAppPath, "VBA", "Temp"), "*.dll")
        Assert.True(BuildGlobal(sErrors))
        Assert.Equal("", sErrors)
        Assert.Equal(asBuilds, Directory.GetFiles(Path.Combine(msAppPath, "VBA", "Temp"), "*.dll"))
    End Sub

    ''' An indicator script runs on a data pack: its parameter comes from "#Param", Close[n] reads n
    ''' bars back (nothing before the first bar) and SMA is the script language's function.
    <Fact>
    Public Sub IndicatorScriptRunsOnDataPack()
        Dim sErrors As String = Nothing
        Dim afLong() As Single = Nothing, afShort() As Single = Nothing
        Dim bSeparate As Boolean = True
        Dim sPath As String = SaveIndicator("Lagged", "#Indicator", "#Param Bars, 1", "Return SMA(Close, 2) - Close[Params(0)]")
        Assert.True(BuildGlobal(sErrors), sErrors)

        Dim oIndicator As New CVBAIndicator(sPath)
        Assert.True(oIndicator.Compiled)
        Assert.Equal("Bars", oIndicator.ParameterName(0))
        oIndicator.ParameterValue(0) = 2
        Assert.True(oIndicator.GetEntryFilterData(Bars(10, 12, 14, 13, 17), New CIndicatorLib, afLong, afShort, bSeparate))
        Assert.False(bSeparate)
        Assert.Equal(New Single() {11, 13 - 10, 13.5F - 12, 15 - 14}, afLong.Skip(1).ToArray)
        oIndicator.Dispose()
        Assert.Equal(0, moIDE.NumNotifyObjects)
    End Sub

    ''' A stop script works out where a long trade leaves: on the first bar after the entry whose low
    ''' reaches the level the script gave the bar before (entry price less its "Loss" parameter).
    <Fact>
    Public Sub StopScriptGivesTheExit()
        Dim sErrors As String = Nothing
        Dim tExit As New INSStops.TypeExitInfo
        Dim sPath As String = CIDE.SaveScript(enumVBAScriptType.enuStops, "", "EntryLoss", String.Join(vbCrLf, "#Stop", "#Param Loss, 2", "If IsLong Then Return EntryPrice - Params(0) Else Return EntryPrice + Params(0)"), True)
        Assert.True(BuildGlobal(sErrors), sErrors)

        Dim oStop As New CVBAStop(sPath)
        tExit.nExitBar = 5
        oStop.CalculateExit(True, Bars(10, 11, 12, 11, 9, 8), New CIndicatorLib, 1, 11, False, Nothing, Nothing, tExit)
        Assert.Equal(4, tExit.nExitBar)
        Assert.Equal(enuStops.enuStopUserDefined, tExit.nSigExit)
        Assert.Equal(9.0F, tExit.fCurrentLossLevel)
        oStop.Dispose()
    End Sub

    ''' A script with a syntax error is stopped by the IDE's parser, which lists it by line; nothing
    ''' is built and nothing throws (the log has no error).
    <Fact>
    Public Sub SyntaxErrorGivesTheIDEsError()
        Dim sErrors As String = Nothing
        SaveIndicator("Broken", "#Indicator", "Return (Close + 1", "' done")
        Assert.False(BuildGlobal(sErrors))
        Assert.Contains("FileName: Broken.txt; Line: 2; ')' expected.", sErrors)
        Assert.Equal(2, CIDE.GetFailedFileVBAErrorMsg(sErrors).Single.nLine)
        Assert.Contains("')' expected.", moIDE.mfrmIDE.BuildMessages)
        Assert.DoesNotContain("ERROR", File.ReadAllText(Path.Combine(msAppPath, "VelmeVik.Log")))
        Assert.Empty(Directory.GetFiles(Path.Combine(msAppPath, "VBA", "Temp"), "*.dll"))
    End Sub

    ''' Building everything builds a strategy apart from the custom project of the same name: the
    ''' project's own function is still found afterwards.
    <Fact>
    Public Sub BuildAllKeepsACustomProjectBesideItsNamesakeStrategy()
        Dim sErrors As String = Nothing
        Directory.CreateDirectory(Path.Combine(msAppPath, "VBA", "Alpha"))
        File.WriteAllText(Path.Combine(msAppPath, "VBA", "Alpha", "Tools.vb"), String.Join(vbCrLf, "'#NATIVE", "Public Module Tools", "Public Function Twice(ByVal x As Double) As Double", "Return 2 * x", "End Function", "End Module"))
        CIDE.SaveScript(enumVBAScriptType.enuStrategyBool, "Alpha", "Rising", String.Join(vbCrLf, "#Boolean", "Return Close > Open"), True)
        Assert.True(moIDE.Compile(enuVBACompileProject.enuAllTemplates, "", False, False, False, False, Nothing, sErrors), sErrors)

        Dim fTwice = CType(moIDE.GetDelegate("Tools", "Twice", GetType(Func(Of Double, Double)), {GetType(Double)}, GetType(Double)), Func(Of Double, Double))
        Assert.NotNull(fTwice)
        Assert.Equal(6.0, fTwice(3))
    End Sub

    ''' The IDE opens on the first script, read-only without the Pro licence; a script deleted in it
    ''' is gone from disk and from its list, and the script listeners are told its ProgID.
    <Fact>
    Public Sub IDEOpensOnAScriptAndDeletesOne()
        Dim oListener As New CScriptListener
        SaveIndicator("Keep", "#Indicator", "Return Close")
        Dim sOld As String = SaveIndicator("Old", "#Indicator", "Return Open")
        moIDE.AddVBAScriptNotification(oListener)

        moIDE.ShowIDE(False)
        Assert.True(moIDE.mfrmIDE.Visible)
        Assert.Equal("Keep.txt", Path.GetFileName(moIDE.mfrmIDE.CurrentFile))
        Assert.True(moIDE.mfrmIDE.GetEditor.ReadOnly)
        Assert.Contains("Old.txt", moIDE.mfrmIDE.Files.Select(AddressOf Path.GetFileName))

        moIDE.mfrmIDE.DeleteScript(sOld)
        Assert.False(File.Exists(sOld))
        Assert.DoesNotContain("Old.txt", moIDE.mfrmIDE.Files.Select(AddressOf Path.GetFileName))
        Assert.Equal({"Keep.txt"}, CIDE.GetScriptFiles(enumVBAScriptType.enuAllScriptTypes).Select(AddressOf Path.GetFileName))
        Assert.Equal("VBAIndicator.Old", oListener.sDeleted)
        moIDE.HideIDE()
    End Sub

    Private Class CScriptListener
        Implements IOTVBAScriptNotify
        Public sDeleted As String = ""

        Public ReadOnly Property VBAScriptNotifyName As String Implements IOTVBAScriptNotify.VBAScriptNotifyName
            Get
                Return "Test"
            End Get
        End Property
        Public Property VBAScriptNotifyUniqueID As Integer Implements IOTVBAScriptNotify.VBAScriptNotifyUniqueID
        Public ReadOnly Property VBAScriptNotifyPriority As enumNotifyPriority Implements IOTVBAScriptNotify.VBAScriptNotifyPriority
            Get
                Return enumNotifyPriority.enuMedium
            End Get
        End Property
        Public Sub VBAScriptDeleted(ByVal nType As enumVBAScriptType, ByVal sProgID As String) Implements IOTVBAScriptNotify.VBAScriptDeleted
            If nType = enumVBAScriptType.enuIndicators Then sDeleted = sProgID
        End Sub
        Public Sub VBAScriptChanged(ByRef anType() As enumVBAScriptType, ByRef asProgID() As String) Implements IOTVBAScriptNotify.VBAScriptChanged
        End Sub
        Public Sub VBAScriptChangedFinalCall() Implements IOTVBAScriptNotify.VBAScriptChangedFinalCall
        End Sub
        Public Sub DelegatesUpdated(ByVal nType As enuVBACompileProject) Implements IOTVBAScriptNotify.DelegatesUpdated
        End Sub
    End Class

End Class
