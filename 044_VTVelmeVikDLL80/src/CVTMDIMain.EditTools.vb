''' <summary>
''' File > Import and Test items handled here: the import of an OmniScans list (025 ctlOmniScans)
''' into the open profile; the Test menu's error handling tests, one library at a time or all of
''' them (the smoke and full tests), and the program's own runs (links, profiles, trade bar
''' offsets).
''' </summary>
Partial Public Class CVTMDIMain

    ''' <summary>
    ''' File > Import Symbols > OT Scans Groups/Lists: the list picked among OmniScans' lists
    ''' (025 ctlOmniScans) gives the open profile the symbols it lacks; returns how many.
    ''' </summary>
    Private Function ImportOmniScansList() As Integer
        If msProfilePath.Length = 0 Then
            MsgBox(TL("Open a profile first."), MsgBoxStyle.Exclamation)
            Return 0
        End If
        ' OmniData installed since the start is opened now.
        If Not mbOmniScansOpen Then StartOmniScans()
        Dim atSymbols() As tSymbol = Nothing
        Dim nSymbols As Integer
        Using frm As New Form With {.Text = TL("Import Symbols from OT Scans"), .ClientSize = New Drawing.Size(700, 460), .ShowInTaskbar = False}
            Dim ctlLists As New GalteRix.ctlOmniScans With {.Dock = DockStyle.Fill}
            Dim cmdOK As New Button With {.Text = TL("Import"), .DialogResult = DialogResult.OK, .Dock = DockStyle.Bottom}
            frm.Controls.Add(ctlLists)
            frm.Controls.Add(cmdOK)
            frm.AcceptButton = cmdOK
            ' The list picked, while the dialog still shows it.
            Dim oList As GalteRix.CSymbolList = Nothing
            AddHandler frm.FormClosing, Sub() oList = ctlLists.SelectedList
            If frm.ShowDialog(CType(moUI, IWin32Window)) <> DialogResult.OK OrElse oList Is Nothing Then Return 0
            If Not oList.GetSymbolsUsedInVb60(atSymbols, nSymbols) Then Return 0
        End Using

        Dim rsTarget As DAO.Recordset = goGlobals.gdbProfile.OpenRecordset(FOCUS_LIST_TABLE)
        Dim oHave As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        Do While Not rsTarget.EOF
            oHave.Add(SymbolKey(rsTarget.Fields("Symbol").Value, rsTarget.Fields("Country").Value, rsTarget.Fields("ExchangeName").Value))
            rsTarget.MoveNext()
        Loop
        Dim nAdded As Integer
        For Each tSymbol As tSymbol In atSymbols.Take(nSymbols)
            If oHave.Add(SymbolKey(tSymbol.sSymbol, tSymbol.sCountry, tSymbol.sExchange)) Then
                rsTarget.AddNew()
                rsTarget.Fields("Symbol").Value = tSymbol.sSymbol
                rsTarget.Fields("Country").Value = tSymbol.sCountry
                rsTarget.Fields("ExchangeName").Value = tSymbol.sExchange
                rsTarget.Fields("Type").Value = CShort(tSymbol.nSymbolType)
                rsTarget.Update()
                nAdded += 1
            End If
        Next
        rsTarget.Close()
        Log("Imported {0} symbols of the OT Scans list into {1}", nAdded, msProfilePath)
        Return nAdded
    End Function

#Region "Test menu: error handling"

    ''' <summary>
    ''' The libraries whose error handling the Test menu tries, by the names its items give them
    ''' (VelmeVik is the program's core itself).
    ''' </summary>
    Private Shared ReadOnly masTestLibraries() As String = {"VelmeVik", "ExchangeMgr", "LoadSave", "Graphs", "Indicator", "Measure", "Controls", "ReportingEngine"}

    ''' <summary>
    ''' The library object of a library the Test menu names: the process library (020) loads and
    ''' saves the data; the indicators and measurements are the plug-ins of the program's Dlls
    ''' folder, made as the voting engine makes them.
    ''' </summary>
    Private Function TestLibrary(ByVal sLibrary As String) As Object
        Select Case sLibrary
            Case "ExchangeMgr" : Return New VTExchangeMgr80.CExchangeMgrLib
            Case "LoadSave" : Return moProcessLib
            Case "Graphs" : Return New VTGraphs80.COTGraphsLib
            Case "Indicator" : Return PluginLibrary("VTIndicators80", "CIndicatorsLibrary")
            Case "Measure" : Return PluginLibrary("VTMeasure80", "CMeasureLibrary")
            Case "Controls" : Return New VTControls80.CVTControlsLib
            Case "ReportingEngine" : Return New VTReportingEngine80.CReportingEngineLib
            Case Else : Return Me
        End Select
    End Function

    Private Function PluginLibrary(ByVal sAssembly As String, ByVal sClass As String) As CLibraryBase
        Dim sPath As String = IO.Path.Combine(IO.Path.Combine(msAppPath, "Dlls"), sAssembly & ".dll")
        Dim oLibrary As CLibraryBase = CType(Activator.CreateInstanceFrom(sPath, sAssembly & "." & sClass).Unwrap, CLibraryBase)
        oLibrary.AppPath = msAppPath
        oLibrary.InitError(IO.Path.GetDirectoryName(LogFile), IO.Path.GetFileName(LogFile))
        Return oLibrary
    End Function

    ''' <summary>
    ''' The core's own error handling test: error -1 (a solved bug) or -2 (an unsolved one) into
    ''' the program's log.
    ''' </summary>
    Public Sub TestErrorHandling(ByVal bErrorHasBeenSolved As Boolean)
        Dim sNativeInfo As String = String.Empty
        Try
            Err.Raise(CInt(IIf(bErrorHasBeenSolved, -1, -2)), "CVTMDIMain.TestErrorHandling", "Testing error handling")
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    ''' <summary>
    ''' Each library's error handling test, with solved bugs (and unsolved ones when bFull): a
    ''' library whose handler logged no error fails. The failures go in sDiagnosticMsg, the seconds
    ''' taken in fTotalRunTime; True when none failed.
    ''' </summary>
    Private Function RunErrorHandlingTests(ByVal bFull As Boolean, ByRef sDiagnosticMsg As String, ByRef fTotalRunTime As Single) As Boolean
        Dim oWatch As Stopwatch = Stopwatch.StartNew()
        Dim colFailed As New List(Of String)
        For Each sLibrary As String In masTestLibraries
            For Each bSolved As Boolean In If(bFull, {True, False}, {True})
                ResetError()
                TestLibrary(sLibrary).TestErrorHandling(bSolved)
                If Not ErrorOccurred() Then colFailed.Add(TL("%1: the %2 bug was not logged", sLibrary, If(bSolved, "solved", "unsolved")))
            Next
        Next
        ResetError()
        fTotalRunTime = CSng(oWatch.Elapsed.TotalSeconds)
        sDiagnosticMsg = If(colFailed.Count = 0, TL("%1 libraries passed.", masTestLibraries.Length), String.Join(vbCrLf, colFailed))
        Log("{0} test: {1} ({2:0.00} s)", If(bFull, "Full", "Smoke"), sDiagnosticMsg, fTotalRunTime)
        Return colFailed.Count = 0
    End Function

    ''' <summary>
    ''' Test > All: the smoke or full test, its result told.
    ''' </summary>
    Private Sub ShowTestRun(ByVal bFull As Boolean)
        Dim sDiagnosticMsg As String = String.Empty
        Dim fTotalRunTime As Single
        Dim bPassed As Boolean = If(bFull, RunFullTest(sDiagnosticMsg, fTotalRunTime, ""), RunSmokeTest(sDiagnosticMsg, fTotalRunTime))
        MsgBox(sDiagnosticMsg, If(bPassed, MsgBoxStyle.Information, MsgBoxStyle.Exclamation), TL(If(bFull, "Full Test", "Smoke Test")))
    End Sub

#End Region

#Region "Test menu: the program's own runs"

    ''' <summary>
    ''' The pages of the Help menu (web.ini [WebPages]).
    ''' </summary>
    Private Shared ReadOnly masHelpPages() As String = {"Contents", "Indicators", "Tutorials", "WhatsNew", "Home", "Support", "Forum", "Club", "GXTraderQuickStart"}

    ''' <summary>
    ''' Test > Links to WWW: each page of the Help menu goes to the system's opener; a page without
    ''' an address fails.
    ''' </summary>
    Private Sub TestLinks()
        Dim colFailed As New List(Of String)
        For Each sPage As String In masHelpPages
            If WebPage(sPage).Length = 0 Then colFailed.Add(TL("%1: no address", sPage)) Else OpenWebPage(sPage)
        Next
        ShowTestResult(TL("Links to WWW"), colFailed)
    End Sub

    ''' <summary>
    ''' Test > Profiles: a test profile made, saved under a second name, opened again and both
    ''' deleted through the File menu's members; a step that leaves the wrong profile open or the
    ''' wrong files fails.
    ''' </summary>
    Private Sub TestProfiles()
        Dim sFirst As String = IO.Path.Combine(ProfilesFolder, "Test Profile" & PROFILE_EXT)
        Dim sSecond As String = IO.Path.Combine(ProfilesFolder, "Test Profile 2" & PROFILE_EXT)
        Dim colFailed As New List(Of String)
        mnuFileNewClick(sFirst)
        If msProfilePath <> sFirst Then colFailed.Add(TL("New"))
        mnuFileSaveAsClick(sSecond)
        If msProfilePath <> sSecond OrElse Not IO.File.Exists(sFirst) Then colFailed.Add(TL("Save As"))
        mnuFileOpenClick(sFirst)
        If msProfilePath <> sFirst Then colFailed.Add(TL("Open"))
        mnuFileDeleteClick(sFirst)
        mnuFileDeleteClick(sSecond)
        If IO.File.Exists(sFirst) OrElse IO.File.Exists(sSecond) OrElse msProfilePath.Length > 0 Then colFailed.Add(TL("Delete"))
        ShowTestResult(TL("Profiles"), colFailed)
    End Sub

    ''' <summary>
    ''' Test > TBOs: over the last year of the main time frame's default trade period (020
    ''' CTradePeriodMgr), each trade bar offset turned into its date turns back into itself.
    ''' </summary>
    Private Sub TestTBOs()
        Dim oTP As INSTradePeriodPC = goTradePeriodMgr.DefaultTP(goGlobals.MainPeriodicity, goGlobals.MainCompression)
        Dim colFailed As New List(Of String)
        Dim nLast As Integer = oTP.ConvertDateToTBO(Today)
        For nTBO As Integer = nLast - oTP.NumTradeBarsBetween(Today.AddYears(-1), Today) To nLast
            Dim dDate As Date = oTP.ConvertTBOToDate(nTBO)
            If oTP.ConvertDateToTBO(dDate) <> nTBO Then colFailed.Add(TL("%1 gives %2, which gives %3", nTBO, dDate, oTP.ConvertDateToTBO(dDate)))
        Next
        ShowTestResult(TL("TBOs"), colFailed)
    End Sub

    ''' <summary>
    ''' The result of a Test menu run, logged and told.
    ''' </summary>
    Private Sub ShowTestResult(ByVal sTest As String, ByVal colFailed As List(Of String))
        Dim sResult As String = If(colFailed.Count = 0, TL("%1: passed.", sTest), TL("%1: failed:", sTest) & vbCrLf & String.Join(vbCrLf, colFailed))
        Log("Test {0}", sResult)
        MsgBox(sResult, If(colFailed.Count = 0, MsgBoxStyle.Information, MsgBoxStyle.Exclamation), sTest)
    End Sub

#End Region

End Class
