''' <summary>
''' Base of the strategy blocks (signals, stops, trade plans, the strategy manager itself). A block
''' loads and saves its settings under its UniqueID, analyzes a data pack into voting signals, plots
''' them and answers clicks on them. The base keeps the state every block shares: the unique id, the
''' dirty flag and settings date, the time frames it runs on and the strategy finder callback of the
''' current edit. Blocks are told of changed scripts through IOTVBAScriptNotify.
''' </summary>
Public MustInherit Class CStrategyBlockBase
    Implements IOTVBAScriptNotify

    Public Delegate Sub DelegateAddStrategyFinderParameter()
    Public Delegate Sub DelegateAddStrategyMakerBlock()

    Protected msUniqueID As String = ""
    ' True once the settings changed since they were loaded or saved.
    Protected mbDirty As Boolean
    Protected mdSettingsDate As Date
    ' The time frames set by SetTimeFrames, keyed and valued by period.
    Protected mcolTimeframes As SortedList
    ' The strategy finder callback handed to the current EditSettingsEx, or Nothing.
    Protected mdelAddParam As DelegateAddStrategyFinderParameter

#Region "Identity"

    Public MustOverride Function Name() As String
    Public MustOverride Function Description() As String
    Public MustOverride Function LongDescription() As String
    Public MustOverride ReadOnly Property Symbol() As String
    Public MustOverride ReadOnly Property Timeframe() As Integer

    ' The settings file name of the block within its strategy.
    Public Property UniqueID() As String
        Get
            Return msUniqueID
        End Get
        Set(ByVal sValue As String)
            msUniqueID = sValue
        End Set
    End Property

    ' The easy setup a strategy names; empty when it names none.
    Public Overridable ReadOnly Property Setup() As String
        Get
            Return ""
        End Get
    End Property

    ' True while the block's settings may be viewed but not changed.
    Public Property BlockReadOnly() As Boolean

#End Region

#Region "What the Block Offers"

    Public MustOverride ReadOnly Property HasVote() As Boolean
    Public MustOverride ReadOnly Property HasTracks() As Boolean
    Public MustOverride ReadOnly Property HasFilters() As Boolean
    Public MustOverride ReadOnly Property AcceptsMultipleConnections() As Boolean

    Public Overridable ReadOnly Property AllowedAsLastBlock() As Boolean
        Get
            Return False
        End Get
    End Property

    Public Overridable ReadOnly Property Trainable() As enuAITrain
        Get
            Return enuAITrain.enuAITrainNone
        End Get
    End Property

    ' True when the block's exits stay the same while a signal repeats.
    Public Overridable Function MechanicalExits() As Boolean
        Return False
    End Function

    Public Overridable Function NoOptimization() As Boolean
        Return False
    End Function

    Public Overridable Function UsesOptions() As Boolean
        Return False
    End Function

#End Region

#Region "Settings"

    Public Overridable ReadOnly Property Dirty() As Boolean
        Get
            Return mbDirty
        End Get
    End Property

    Public Overridable ReadOnly Property SettingsDate() As Date
        Get
            Return mdSettingsDate
        End Get
    End Property

    Public MustOverride Sub LoadSettings(ByVal sStrategyPath As String, ByVal sProfilePath As String, ByVal sResultsPath As String, ByVal sStrategyPassWord As String)
    Public MustOverride Sub LoadSettings(ByVal sStrategyPath As String, ByVal sProfilePath As String, ByVal sResultsPath As String, ByVal sStrategyPassWord As String, ByVal oDB As dao.Database, ByVal oADOConn As System.Data.OleDb.OleDbConnection)
    Public MustOverride Sub SaveSettings(ByVal sPath As String, ByVal bReSave As Boolean)
    Public MustOverride Sub DeleteSettings(ByVal sPath As String)
    Public MustOverride Function EditSettings(ByVal sProfileName As String, ByVal sStrategyPath As String, ByVal delAddBlock As DelegateAddStrategyMakerBlock) As Boolean
    Public MustOverride Function EditSettingsEx(ByVal sProfileName As String, ByVal sPath As String, ByVal delAddParam As DelegateAddStrategyFinderParameter, ByVal delAddBlock As DelegateAddStrategyMakerBlock) As Boolean

    ' Handed to the editors as the block's strategy finder callback: passes on to the callback of
    ' the current edit, if there is one.
    Protected Sub AddStrategyFinderParameters()
        If mdelAddParam IsNot Nothing Then mdelAddParam.Invoke()
    End Sub

    Public MustOverride Sub SetTimeFrames(ByVal nNumPCs As Short, ByRef anPeriodicity() As enuPeriodicity, ByRef anCompression() As Short)
    Public MustOverride Sub GetParameterList(ByVal colList As SortedList)
    Public MustOverride Sub SetParameters(ByVal colList As SortedList)
    Public MustOverride Sub SetBlocks(ByVal sBaseStrategy As String, ByVal asBaseUniqueID() As String, ByVal asStrategy() As String, ByVal asUniqueID() As String, ByVal nIndex As Integer, ByVal bSaveSettings As Boolean)

#End Region

#Region "Analysis and Display"

    Public MustOverride Sub Analyze(ByVal oDP As CNSDPBase, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByVal bOptimize As Boolean, ByRef tSettings As TypeAnalyzeSettings, ByVal oSymbol As INSSymbol, ByVal oResult As CVotingResultBase, ByRef oSignals As CVotingSignalsBase)
    Public MustOverride Sub Plot(ByVal sUniqueID As String, ByVal sName As String, ByVal oDP As CNSDPBase, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByVal oSymbol As INSSymbol, ByVal oResult As CVotingResultBase, ByVal oSignals As CVotingSignalsBase, ByVal oPlot As CSystemPlotExBase, ByVal oDisplaySettings As INSDisplaySettings, ByRef tSettings As TypeAnalyzeSettings)
    Public MustOverride Sub ClickVote(ByVal nButton As Short, ByVal nShift As Short, ByVal sStrategyID As String, ByVal sBlockID As String, ByVal oDP As CNSDPBase, ByVal oResult As CVotingResultBase, ByVal oSignals As CVotingSignalsBase, ByRef tSettings As TypeAnalyzeSettings, ByVal oSymbol As INSSymbol, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal lRec As Integer, ByVal sStrategyPath As String)
    Public MustOverride Sub ClickTrack(ByVal nButton As Short, ByVal nShift As Short, ByVal sUniqueID As String, ByVal oDP As CNSDPBase, ByVal oResult As CVotingResultBase, ByVal oSignals As CVotingSignalsBase, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef tSettings As TypeAnalyzeSettings, ByVal sName As String, ByVal nType As enuTrackType)

    ' Adds the block's current stop levels to oStopInfo; a block without stops adds none.
    Public Overridable Sub GetCurrentStops(ByVal sUniqueId As String, ByVal oDP As CNSDPBase, ByVal oSignals As CVotingSignalsBase, ByVal oResult As CVotingResultBase, ByRef tSettings As TypeAnalyzeSettings, ByVal oStopInfo As CStopInfoBase)
    End Sub

    ' False: the block has no order to report.
    Public Overridable Function CurrentOrderDetails(ByVal oDP As CNSDPBase, ByVal oSignals As CVotingSignalsBase, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef dSignalDate As Date, ByRef dEntryDate As Date, ByRef nAdvisor As Integer, ByRef sClosestStop As String, ByRef fClosestStopLevel As Single, ByRef sChartTemplate As String) As Boolean
        Return False
    End Function

#End Region

#Region "Results"

    ' A block that keeps no results of its own has nothing to do here.
    Public Overridable Sub AcquireResultsDatabase(ByVal sResultsDB As String)
    End Sub

    Public Overridable Sub ReleaseResultsDatabase()
    End Sub

    Public Overridable Sub DeleteSymbolResults(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType)
    End Sub

    Public Overridable Sub ResetCache()
    End Sub

#End Region

#Region "IOTVBAScriptNotify"

    Public MustOverride ReadOnly Property VBAScriptNotifyName() As String Implements IOTVBAScriptNotify.VBAScriptNotifyName
    Public MustOverride ReadOnly Property VBAScriptNotifyPriority() As enumNotifyPriority Implements IOTVBAScriptNotify.VBAScriptNotifyPriority
    Public Property VBAScriptNotifyUniqueID() As Integer Implements IOTVBAScriptNotify.VBAScriptNotifyUniqueID
    Public MustOverride Sub VBAScriptDeleted(ByVal nType As enumVBAScriptType, ByVal sProgID As String) Implements IOTVBAScriptNotify.VBAScriptDeleted
    Public MustOverride Sub VBAScriptChanged(ByRef anType() As enumVBAScriptType, ByRef asProgID() As String) Implements IOTVBAScriptNotify.VBAScriptChanged
    Public MustOverride Sub VBAScriptChangedFinalCall() Implements IOTVBAScriptNotify.VBAScriptChangedFinalCall

    Public Overridable Sub DelegatesUpdated(ByVal nType As enuVBACompileProject) Implements IOTVBAScriptNotify.DelegatesUpdated
    End Sub

#End Region

End Class
