''' <summary>
''' The Test menu's runs on data sets: the chart core's (039 CTesting: charting, sizing, paging,
''' graphical objects, indicators, measurements, transforms, exchange information, data store)
''' and the core's own over a test profile of data-set symbols that CTesting makes through the File
''' menu: the symbol list, the File menu, alerts and random use of a chart window. Each tells its
''' result as the other Test menu runs do (ShowTestResult).
''' </summary>
Partial Public Class CVTMDIMain

    Private Const INI_SECT_TESTING As String = "Testing"
    Private Const TEST_PROFILE_BARS As Integer = 300
    Private Const UI_RANDOM_STEPS As Integer = 60

    ''' <summary>
    ''' A test run of the chart core (039 CTesting), joined to the core; Nothing without the part.
    ''' </summary>
    Private Function NewTesting(ByVal sMember As String) As Object
        Dim oTesting As Object = CoreObject("CTesting", sMember)
        If oTesting IsNot Nothing Then oTesting.Core = Me
        Return oTesting
    End Function

    ''' <summary>
    ''' The runs of the chart core that sTests names (a full run with bFull), their result told.
    ''' </summary>
    Private Sub RunCoreTests(ByVal sTitle As String, ByVal sTests As String, Optional ByVal bFull As Boolean = False)
        Dim oTesting As Object = NewTesting("Test " & sTitle)
        If oTesting Is Nothing Then Exit Sub
        oTesting.Tests = sTests
        oTesting.FullRun = bFull
        Dim sResults As String = String.Empty
        Dim nFailed As Integer
        Dim colFailed As New List(Of String)
        If Not CType(oTesting, IOTTesting).RunTests(sResults, nFailed) Then colFailed.AddRange(sResults.Split({vbCrLf}, StringSplitOptions.None))
        ShowTestResult(sTitle, colFailed)
    End Sub

    ''' <summary>
    ''' Test > Measurements lists each measurement of the program (by class name) to run alone.
    ''' </summary>
    Private Sub InitializeTestMenus()
        Dim asNames() As String = AppDomain.CurrentDomain.GetAssemblies().SelectMany(Function(a) LoadableTypes(a)) _
            .Where(Function(t) t.IsClass AndAlso t.IsPublic AndAlso Not t.IsAbstract AndAlso GetType(CMeasurementBase).IsAssignableFrom(t)) _
            .Select(Function(t) t.Name).OrderBy(Function(s) s).ToArray()
        moUI.InitializeTestMenus(asNames)
    End Sub

    Private Shared Function LoadableTypes(ByVal oAssembly As Reflection.Assembly) As IEnumerable(Of Type)
        Try
            Return oAssembly.GetTypes()
        Catch ex As Reflection.ReflectionTypeLoadException
            Return ex.Types.Where(Function(t) t IsNot Nothing)
        End Try
    End Function

    ''' <summary>
    ''' A run of the core over a test profile of the data sets' symbols (made by CTesting, removed
    ''' afterwards): oRun fills the failures.
    ''' </summary>
    Private Sub RunProfileTest(ByVal sTitle As String, ByVal oRun As Action(Of IOTTesting, String, List(Of String)))
        Dim oTesting As IOTTesting = CType(NewTesting("Test " & sTitle), IOTTesting)
        If oTesting Is Nothing Then Exit Sub
        Dim sProfile As String = IO.Path.Combine(ProfilesFolder, "Test " & sTitle & PROFILE_EXT)
        Dim colFailed As New List(Of String)
        Dim sNativeInfo As String = String.Empty
        oTesting.Testing = True
        Try
            oTesting.CreateStandardProfile(IO.Path.GetFileNameWithoutExtension(sProfile), False, "", TEST_PROFILE_BARS)
            oRun(oTesting, sProfile, colFailed)
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            colFailed.Add(ex.Message)
        Finally
            oTesting.Testing = False
            mnuWindowCloseAllChartsClick()
            mnuFileDeleteClick(sProfile)
        End Try
        ShowTestResult(sTitle, colFailed)
    End Sub

    Private Shared ReadOnly masTestSymbols() As String = {"TEST0", "TEST1", "TEST2", "TEST3"}

    ''' <summary>
    ''' Edit List: the test profile lists its four symbols; one added again is not listed twice; a
    ''' new one typed into the symbol box is added and charted.
    ''' </summary>
    Private Sub TestEditList(ByVal oTesting As IOTTesting, ByVal sProfile As String, ByVal colFailed As List(Of String))
        Dim oWatch As IOTSignalWatch = Me
        For Each sSymbol As String In masTestSymbols
            If Not oWatch.SymbolExists(sSymbol) Then colFailed.Add(TL("%1 is not listed", sSymbol))
        Next
        oWatch.AddSymbol("TEST0", "US", "NYSE", enuSymbolType.enuSymbolTypeStock)
        If FocusListCount() <> masTestSymbols.Length Then colFailed.Add(TL("A symbol added again is listed %1 times", FocusListCount() - masTestSymbols.Length + 1))
        txtSymbolKeyPress("test4")
        If Not oWatch.SymbolExists("TEST4") OrElse FocusListCount() <> masTestSymbols.Length + 1 Then colFailed.Add(TL("A symbol typed in is not added"))
        If Not String.Equals(msChartSymbol, "TEST4", StringComparison.OrdinalIgnoreCase) Then colFailed.Add(TL("A symbol typed in is not charted"))
    End Sub

    Private Function FocusListCount() As Integer
        Dim rs As DAO.Recordset = goGlobals.gdbProfile.OpenRecordset(FOCUS_LIST_TABLE)
        Dim nCount As Integer
        Do While Not rs.EOF
            nCount += 1
            rs.MoveNext()
        Loop
        rs.Close()
        Return nCount
    End Function

    ''' <summary>
    ''' File Menus: the test profile saved under a second name keeps its symbols there; opened
    ''' again it is the open one; both deleted, none is open.
    ''' </summary>
    Private Sub TestFileMenus(ByVal oTesting As IOTTesting, ByVal sProfile As String, ByVal colFailed As List(Of String))
        Dim sCopy As String = IO.Path.Combine(ProfilesFolder, "Test File Menus Copy" & PROFILE_EXT)
        Dim oWatch As IOTSignalWatch = Me
        mnuFileSaveAsClick(sCopy)
        If msProfilePath <> sCopy OrElse Not masTestSymbols.All(Function(s) oWatch.SymbolExists(s)) Then colFailed.Add(TL("Save As: the copy lacks the symbols"))
        mnuFileOpenClick(sProfile)
        If msProfilePath <> sProfile Then colFailed.Add(TL("Open: %1 is open", msProfilePath))
        mnuFileDeleteClick(sCopy)
        mnuFileDeleteClick(sProfile)
        If IO.File.Exists(sCopy) OrElse IO.File.Exists(sProfile) OrElse msProfilePath.Length > 0 Then colFailed.Add(TL("Delete: a profile is left"))
    End Sub

    ''' <summary>
    ''' Alerts: a level alert of the alert manager on the rising and the falling data set, watched
    ''' from below and from above, fires at the first close that reaches its level, at that bar.
    ''' </summary>
    Private Sub TestAlerts(ByVal oTesting As IOTTesting, ByVal sProfile As String, ByVal colFailed As List(Of String))
        Const LEVEL As Single = 150
        If Not TypeOf goBrokerManager.AlertManager Is VTBrokerageEngine80.CVTAlertManager Then
            colFailed.Add(TL("The alert manager is not in the program"))
            Exit Sub
        End If
        For nDataSet As Integer = 0 To 1
            Dim oDP As IOTDP = New VTVotingEngine80.CDP
            oTesting.CreateDataSet(nDataSet, oDP, TEST_PROFILE_BARS, enuPeriodicity.Daily, 1, False)
            Dim bAbove As Boolean = (nDataSet = 0)
            Dim nBand As Short
            Dim nAlertID As Integer = ProgramAlertManager.AddTrendlineAlert(oDP.Symbol, "US", "NYSE", enuSymbolType.enuSymbolTypeStock, enuPeriodicity.Daily, 1, Now, oDP.Date(0), LEVEL, oDP.Date(oDP.NumRec - 1), LEVEL, 0, nBand, bAbove)
            Dim oAlert As VTBrokerageEngine80.CVTAlert = ProgramAlertManager.GetAlert(nAlertID)
            If oAlert Is Nothing Then
                colFailed.Add(TL("%1: the alert is not kept", oDP.Symbol))
                Continue For
            End If
            bAbove = (nDataSet = 0)
            oAlert.EditTrendlineAlert(oDP.Date(0), LEVEL, oDP.Date(oDP.NumRec - 1), LEVEL, False, bAbove, Nothing)
            Dim nExpected As Integer = Enumerable.Range(0, oDP.NumRec).First(Function(i) If(bAbove, oDP.Close(i) >= LEVEL, oDP.Close(i) <= LEVEL))
            For nRec As Integer = 0 To oDP.NumRec - 1
                oAlert.CheckAlert(oDP.Close(nRec), oDP.Date(nRec), enuMode.LAB_MODE)
            Next
            If Not oAlert.Fired OrElse oAlert.DateFired <> oDP.Date(nExpected) OrElse oAlert.FiredAt <> oDP.Close(nExpected) Then
                colFailed.Add(TL("%1: fired %2 at %3 on %4; expected at %5 on %6", oDP.Symbol, oAlert.Fired, oAlert.FiredAt, oAlert.DateFired, oDP.Close(nExpected), oDP.Date(nExpected)))
            End If
            ProgramAlertManager.RemoveAlert(nAlertID)
        Next
    End Sub

    ''' <summary>
    ''' User Interface Random: a chart window on a symbol of the test profile picked at random gets
    ''' random keys, mouse drags and wheel turns and sizes, as its window would pass them; a step
    ''' after which an error is logged fails. The seed is kept ([Testing] Seed), so that Specific
    ''' Random plays the same run again.
    ''' </summary>
    Private Sub TestUserInterfaceRandom(ByVal oTesting As IOTTesting, ByVal nSeed As Integer, ByVal colFailed As List(Of String))
        goGlobals.goIni.SaveData(INI_SECT_TESTING, "Seed", nSeed)
        Log("User interface random run, seed {0}", nSeed)
        Dim oRandom As New Random(nSeed)
        CType(oTesting, Object).Seed = nSeed
        Dim sSymbol As String = String.Empty, sCountry As String = String.Empty, sExchange As String = String.Empty
        Dim nType As enuSymbolType
        If Not oTesting.FLRandomSymbol(sSymbol, sCountry, sExchange, nType) Then
            colFailed.Add(TL("The test profile has no symbols"))
            Exit Sub
        End If
        txtSymbolKeyPress(sSymbol)
        If moChartViews.Count = 0 Then
            colFailed.Add(TL("%1 is not charted", sSymbol))
            Exit Sub
        End If
        Dim nWindowID As Short = moChartViews.Keys.First()
        Dim oWindow As Control = moChartViews(nWindowID).Window
        Dim anKeys() As Keys = {Keys.Left, Keys.Right, Keys.Home, Keys.End, Keys.PageUp, Keys.PageDown, Keys.Add, Keys.Subtract}
        For nStep As Integer = 1 To UI_RANDOM_STEPS
            ResetError()
            Dim fX As Single = oRandom.Next(oWindow.ClientSize.Width), fY As Single = oRandom.Next(oWindow.ClientSize.Height)
            Dim nButton As Short = enuMouseButtons.enuLeftButton, nShift As Short = 0
            Dim sStep As String
            Select Case oRandom.Next(4)
                Case 0
                    Dim nKey As Short = CShort(anKeys(oRandom.Next(anKeys.Length)))
                    sStep = TL("key %1", CType(nKey, Keys))
                    FormKeyDown(nWindowID, nKey, nShift)
                Case 1
                    Dim fX2 As Single = oRandom.Next(oWindow.ClientSize.Width), fY2 As Single = oRandom.Next(oWindow.ClientSize.Height)
                    sStep = TL("drag from %1,%2 to %3,%4", fX, fY, fX2, fY2)
                    FormMouseDown(nWindowID, nButton, nShift, fX, fY)
                    FormMouseMove(nWindowID, nButton, nShift, fX2, fY2)
                    FormMouseUp(nWindowID, nButton, nShift, fX2, fY2)
                Case 2
                    Dim nDelta As Integer = If(oRandom.Next(2) = 0, 120, -120)
                    sStep = TL("wheel %1 at %2,%3", nDelta, fX, fY)
                    FormMouseWheel(nWindowID, 0, 0, nDelta, fX, fY)
                Case Else
                    Dim oSize As New Size(100 + oRandom.Next(700), 80 + oRandom.Next(500))
                    sStep = TL("size %1 x %2", oSize.Width, oSize.Height)
                    CType(oWindow, Form).WindowState = FormWindowState.Normal
                    oWindow.ClientSize = oSize
                    FormResize(nWindowID)
            End Select
            PresentDirectX()
            If ErrorOccurred() Then colFailed.Add(TL("Step %1 (%2) logged an error", nStep, sStep))
        Next
        ResetError()
    End Sub

End Class
