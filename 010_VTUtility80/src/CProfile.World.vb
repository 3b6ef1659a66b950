Imports VTBase80

''' <summary>
''' The open profile as the program's world (goWorld): its time frames are the strategy manager's
''' (goVote), its symbols those of its focus list (table FocusList of the profile database).
''' </summary>
Partial Public Class CProfile

    Private Const WORLD_FOCUS_LIST As String = "FocusList"

    Public Function PCAnalyzed(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Boolean Implements IWorld.PCAnalyzed
        If goVote Is Nothing Then Return False
        Dim oPeriod As CPeriod = goVote.Period(nPeriodicity, nCompression)
        Return oPeriod IsNot Nothing AndAlso oPeriod.Analyze
    End Function

    Public ReadOnly Property NumPCS() As Integer Implements IWorld.NumPCS
        Get
            If goVote Is Nothing Then Return 0
            Return goVote.NumPeriods
        End Get
    End Property

    Public Sub PCByIndex(ByVal nIndex As Integer, ByRef nPeriodicity As enuPeriodicity, ByRef nCompression As Short, ByRef bAnalyzeStrategies As Boolean, ByRef bAnalyzePatterns As Boolean) Implements IWorld.PCByIndex
        Dim oPeriod As CPeriod = goVote.Period(nIndex)
        nPeriodicity = oPeriod.Periodicity
        nCompression = oPeriod.Compression
        bAnalyzeStrategies = oPeriod.AnalyzeStrategies
        bAnalyzePatterns = oPeriod.AnalyzePatterns
    End Sub

    ''' <summary>
    ''' The profile holds no symbol groups of its own.
    ''' </summary>
    Public Function GroupExists(ByVal sGroup As String) As Boolean Implements IWorld.GroupExists
        Return False
    End Function

    Public Function GetRTDataGroup(ByVal sGroup As String) As IOTRTData Implements IWorld.GetRTDataGroup
        Return Nothing
    End Function

    ''' <summary>
    ''' The focus list's record of a symbol: its country, exchange and type (its base symbol and
    ''' name are the symbol itself, its group none).
    ''' </summary>
    Public Function FindSymbolEx(ByVal sSymbol As String, ByRef sBaseSymbol As String, ByRef sName As String, ByRef sCountry As String, ByRef sExchange As String, ByRef sGroup As String, ByRef nSymbolType As enuSymbolType) As Boolean Implements IWorld.FindSymbolEx
        Dim oDB As DAO.Database = goGlobals.gdbProfile
        If oDB Is Nothing OrElse Not DAOTableExists(oDB, WORLD_FOCUS_LIST) Then Return False
        Dim rs As DAO.Recordset = oDB.OpenRecordset("SELECT * FROM [" & WORLD_FOCUS_LIST & "]")
        Try
            Do While Not rs.EOF AndAlso String.Compare(ScreenForNull(rs.Fields("Symbol").Value, ""), sSymbol, StringComparison.OrdinalIgnoreCase) <> 0
                rs.MoveNext()
            Loop
            If rs.EOF Then Return False
            sBaseSymbol = sSymbol
            sName = sSymbol
            sCountry = ScreenForNull(rs.Fields("Country").Value, "")
            sExchange = ScreenForNull(rs.Fields("ExchangeName").Value, "")
            sGroup = ""
            nSymbolType = ScreenForNull(rs.Fields("Type").Value, 0)
            Return True
        Finally
            rs.Close()
        End Try
    End Function

    ''' <summary>
    ''' The symbols of the focus list (all of them are the user's).
    ''' </summary>
    Public Function GetAllSymbols(ByRef atSymbols() As tSymbol) As Integer Implements IWorld.GetAllSymbols
        Dim colSymbols As New List(Of tSymbol)
        Dim oDB As DAO.Database = goGlobals.gdbProfile
        If oDB IsNot Nothing AndAlso DAOTableExists(oDB, WORLD_FOCUS_LIST) Then
            Dim rs As DAO.Recordset = oDB.OpenRecordset("SELECT * FROM [" & WORLD_FOCUS_LIST & "] ORDER BY [Symbol]")
            Try
                Do While Not rs.EOF
                    Dim tSym As tSymbol
                    tSym.sSymbol = ScreenForNull(rs.Fields("Symbol").Value, "")
                    tSym.sCountry = ScreenForNull(rs.Fields("Country").Value, "")
                    tSym.sExchange = ScreenForNull(rs.Fields("ExchangeName").Value, "")
                    tSym.nSymbolType = ScreenForNull(rs.Fields("Type").Value, 0)
                    colSymbols.Add(tSym)
                    rs.MoveNext()
                Loop
            Finally
                rs.Close()
            End Try
        End If
        atSymbols = colSymbols.ToArray()
        Return atSymbols.Length
    End Function

    Public Function GetMySymbols(ByRef atSymbols() As tSymbol) As Integer Implements IWorld.GetMySymbols
        Return GetAllSymbols(atSymbols)
    End Function

    ''' <summary>
    ''' The symbols can be edited while a profile is open.
    ''' </summary>
    Public Function IsSymbolsListEditable() As Boolean Implements IWorld.IsSymbolsListEditable
        Return goGlobals IsNot Nothing AndAlso goGlobals.gdbProfile IsNot Nothing
    End Function

    Public Sub SaveGroupTraderSettings(ByVal bETF As Boolean, ByRef tSettings As TypeGroupTraderSettings) Implements IWorld.SaveGroupTraderSettings
        Dim sSection As String = IIf(bETF, "GroupTrader Members", "GroupTrader")
        If goProfileIni Is Nothing Then Exit Sub
        With tSettings
            goProfileIni.SaveData(sSection, "SortField", .sSortField)
            goProfileIni.SaveData(sSection, "CalcField", .sCalcField)
            goProfileIni.SaveData(sSection, "ChartsPlotted", .nChartsPlotted)
            goProfileIni.SaveData(sSection, "TopCharts", .nTopCharts)
            goProfileIni.SaveData(sSection, "LoopBack", .nLoopBack)
            goProfileIni.SaveData(sSection, "VotingMethod", CInt(.nVotingMethod))
            goProfileIni.SaveData(sSection, "Percentage", .fPercentage)
            goProfileIni.SaveData(sSection, "WeightedVoting", .bWeightedVoting)
            goProfileIni.SaveData(sSection, "AnalyzeAll", .bAnalyzeAll)
            goProfileIni.SaveData(sSection, "UseNewAndReinforced", .bUseNewAndReinforced)
            goProfileIni.SaveData(sSection, "PlotGroupChart", .bPlotGroupChart)
            goProfileIni.SaveData(sSection, "FastPlotting", .bFastPlotting)
            goProfileIni.SaveData(sSection, "PlotMainSymbolOnly", .bPlotMainSymbolOnly)
            goProfileIni.SaveData(sSection, "RunStrategiesOnGroupSymbols", .bRunStrategiesOnGroupSymbols)
        End With
    End Sub

    ' The profile draws nothing itself: the charts redraw, transform and vote on their own, and the
    ' data keeps its own load statistics and sources.
    Public Sub Transform() Implements IWorld.Transform
    End Sub

    Public Sub UpdateWorld(ByVal bForced As Boolean) Implements IWorld.UpdateWorld
    End Sub

    Public Sub UpdatePlots() Implements IWorld.UpdatePlots
    End Sub

    ''' <summary>
    ''' A click on a chart's vote line goes to the strategy manager (goVote) on the bar clicked,
    ''' with the symbol's result and the analysis's signals of the time frame (all strategies').
    ''' </summary>
    Public Sub ClickVote(ByVal nButton As enuMouseButtons, ByVal nShift As enuKeyMasks, ByVal nRec As Integer, ByVal oDP As IOTDP, ByVal oAnalyze As IAnalyze, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) Implements IWorld.ClickVote
        If goVote Is Nothing OrElse oAnalyze Is Nothing Then Exit Sub
        Dim tSettings As TypeAnalyzeSettings
        GetAnalyzeSettings(Nothing, nPeriodicity, nCompression, tSettings)
        Dim oSignals As CVotingSignalsBase = CObj(oAnalyze).SignalsPC("", nPeriodicity, nCompression)
        CType(goVote, CStrategyBlockBase).ClickVote(nButton, nShift, "", "", oDP, goVote.GetResult(oAnalyze.Symbol, oAnalyze.Country, oAnalyze.Exchange, oAnalyze.SymbolType), oSignals, tSettings, Nothing, nPeriodicity, nCompression, nRec, "")
    End Sub

    Public Sub ResetDataLoadStatistics(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) Implements IWorld.ResetDataLoadStatistics
    End Sub

    Public Sub CheckSymbolsDataSource(ByVal sService As String) Implements IWorld.CheckSymbolsDataSource
    End Sub

    Public Sub ChartGroup(ByVal sGroup As String) Implements IWorld.ChartGroup
    End Sub

End Class
