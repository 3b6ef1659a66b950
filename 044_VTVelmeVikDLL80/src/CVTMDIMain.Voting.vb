''' <summary>
''' The voting engine's strategies in the program: Edit > Strategies opens the strategy settings
''' (039 frmToDoList) of the open profile on its strategy manager (goVote): the strategies of
''' AppPath\Strategies to enable, make, edit (each block's own dialog) and delete, the strategy
''' voting (018 frmStrategyManager) and the test settings (a change analyses the symbols in use
''' again, 020 CAnalyzeServer); an end-of-day profile's list has its Actions too. The profile's
''' vote time frames, changed in Edit > Timeframes, reach the strategy manager.
''' </summary>
Partial Public Class CVTMDIMain

    Private Const TODO_SECTION As String = "ToDoList"

    ''' <summary>
    ''' The list opens on its Strategies tab (nTab 1); an end-of-day profile's on its Actions
    ''' (nTab 0) when it shows again after a task.
    ''' </summary>
    Private Sub EditStrategies(Optional ByVal nTab As Integer = 1)
        If ProfilePath.Length = 0 Then Exit Sub
        Dim frm As Object = CoreObject("frmToDoList", "mnuEditToDoListClick")
        If frm Is Nothing Then Exit Sub
        Dim bRunSignals, bTrain, bDirtySettings As Boolean
        Dim nNumBarsLoaded As Integer
        For i As Integer = 0 To goVote.NumPeriods - 1
            nNumBarsLoaded = Math.Max(nNumBarsLoaded, goVote.Period(i).MinRecs)
        Next
        If goProfile.IsEODProfile Then
            EditStrategiesEOD(frm, nNumBarsLoaded, nTab)
            Exit Sub
        End If
        frm.ShowRT(ProfilePath, IO.Path.GetFileNameWithoutExtension(ProfilePath), nTab, goVote, TL("Strategies"), nNumBarsLoaded, "", "", Nothing, bRunSignals, bTrain, bDirtySettings)
        frm.Dispose()
        StrategiesEdited(bRunSignals, bTrain, bDirtySettings)
    End Sub

    Private Sub StrategiesEdited(ByVal bRunSignals As Boolean, ByVal bTrain As Boolean, ByVal bDirtySettings As Boolean)
        Log("Strategies edited: {0} enabled, signals to run {1}, test settings changed {2}", goVote.NumStrategies, bRunSignals, bDirtySettings)
        ' The focus lists of strategies newly enabled, and the symbols in use analysed again.
        If bRunSignals Then goOTProcessCallback.UpdateAllStrategyTables()
        If bRunSignals OrElse bTrain Then VTProcess80.modMain.goAnalyzeServer.RunAllAnalysisQueued(enuSymbolCommand.enuSymbolAnalyze)
    End Sub

    ''' <summary>
    ''' The end-of-day list: its Actions show the date each task was last done (kept in the
    ''' profile), and the task chosen runs with the part that does it: Download data is File >
    ''' Import Data's batch download (all types with "All symbols", else those of the profile's
    ''' symbols), Analyze auto mode's analysis of the profile's symbols, Update portfolio auto
    ''' mode's portfolio update, Train (offered when the strategies are trainable) their analysis
    ''' again. No part of the program updates COT data, so the list is not offered it.
    ''' </summary>
    Private Sub EditStrategiesEOD(ByVal frm As Object, ByVal nNumBarsLoaded As Integer, ByVal nTab As Integer)
        Dim bDownloadData, bUpdateCOT, bUpdatePortfolio, bConfirmOrders, bDoTests, bDoSignals, bDoAll, bTrain, bDisplayAgain, bDirtySettings As Boolean
        Dim dDateSignals As Date
        frm.ShowEOD(ProfilePath, IO.Path.GetFileNameWithoutExtension(ProfilePath), goVote, Nothing, nNumBarsLoaded, nTab, TaskDate("DownloadData"), TaskDate("Analyze"), TaskDate("UpdatePortfolio"), TaskDate("ConfirmOrders"), False, Date.MinValue,
                    bDownloadData, bUpdateCOT, bUpdatePortfolio, bConfirmOrders, bDoTests, bDoSignals, bDoAll, bTrain, dDateSignals, bDisplayAgain, bDirtySettings)
        Dim bRunSignals As Boolean = frm.RunSignals
        frm.Dispose()
        If bDownloadData Then
            DownloadData(If(bDoAll, IMPORT_TYPES, FocusListSymbols().Select(Function(a) CType(CInt(a(3)), enuSymbolType)).Distinct().ToArray()))
            goProfileIni.SaveData(TODO_SECTION, "DownloadData", Now)
        End If
        StrategiesEdited(bRunSignals, bTrain, bDirtySettings)
        If bDoTests OrElse bDoSignals Then
            AnalyzeFocusList()
            goProfileIni.SaveData(TODO_SECTION, "Analyze", Now)
        End If
        If bUpdatePortfolio Then
            goBrokerManager.UpdatePortfolio()
            goProfileIni.SaveData(TODO_SECTION, "UpdatePortfolio", Now)
        End If
        If bDisplayAgain Then EditStrategies(0)
    End Sub

    Private Shared Function TaskDate(ByVal sTask As String) As Date
        Return goProfileIni.LoadData(TODO_SECTION, sTask, Date.MinValue)
    End Function

    ''' <summary>
    ''' The profile's vote time frames changed (Edit > Timeframes): the strategy manager takes
    ''' them, and its strategies and their focus lists are loaded on them.
    ''' </summary>
    Private Sub VoteTimeframesChanged()
        goProfileIni.Reload()
        LoadProfileStrategies(ProfilePath)
    End Sub

End Class
