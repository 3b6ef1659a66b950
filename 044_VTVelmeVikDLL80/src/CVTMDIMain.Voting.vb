''' <summary>
''' The voting engine's strategies in the program: Edit > Strategies opens the strategy settings
''' (039 frmToDoList) of the open profile on its strategy manager (goVote), as a real-time profile
''' opens them: the strategies of AppPath\Strategies to enable, make, edit (each block's own
''' dialog) and delete, the strategy voting (018 frmStrategyManager) and the test settings (a
''' change analyses the symbols in use again, 020 CAnalyzeServer); the
''' profile's vote time frames, changed in Edit > Timeframes, reach the strategy manager.
''' </summary>
Partial Public Class CVTMDIMain

    Private Sub EditStrategies()
        If ProfilePath.Length = 0 Then Exit Sub
        Dim frm As Object = CoreObject("frmToDoList", "mnuEditToDoListClick")
        If frm Is Nothing Then Exit Sub
        Dim bRunSignals, bTrain, bDirtySettings As Boolean
        Dim nNumBarsLoaded As Integer
        For i As Integer = 0 To goVote.NumPeriods - 1
            nNumBarsLoaded = Math.Max(nNumBarsLoaded, goVote.Period(i).MinRecs)
        Next
        frm.ShowRT(ProfilePath, IO.Path.GetFileNameWithoutExtension(ProfilePath), 0, goVote, TL("Strategies"), nNumBarsLoaded, "", "", Nothing, bRunSignals, bTrain, bDirtySettings)
        frm.Dispose()
        Log("Strategies edited: {0} enabled, signals to run {1}, test settings changed {2}", goVote.NumStrategies, bRunSignals, bDirtySettings)
        ' The focus lists of strategies newly enabled, and the symbols in use analysed again.
        If bRunSignals Then goOTProcessCallback.UpdateAllStrategyTables()
        If bRunSignals OrElse bTrain Then VTProcess80.modMain.goAnalyzeServer.RunAllAnalysisQueued(enuSymbolCommand.enuSymbolAnalyze)
    End Sub

    ''' <summary>
    ''' The profile's vote time frames changed (Edit > Timeframes): the strategy manager takes
    ''' them, and its strategies and their focus lists are loaded on them.
    ''' </summary>
    Private Sub VoteTimeframesChanged()
        goProfileIni.Reload()
        LoadProfileStrategies(ProfilePath)
    End Sub

End Class
