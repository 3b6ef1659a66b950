' Runs one strategy as a tree of blocks: the voting tree loaded from the strategy file holds the
' blocks, which block feeds which, and a root whose signals become the strategy's. Load, save,
' edit and delete handle each block together with the tree table and the StrategyInfo section of
' the file's Ini table, so the classification flags stored there are derived from the blocks at
' save time. Analyze walks the tree depth first from the root, so each block runs after its
' inputs, while Plot and EditSettingsEx use the same post-order list and most other calls fan out
' to every block. The strategy's own results manager, created on load or when a results database
' is acquired, supplies the result every block analyzes with, and is disposed by
' ReleaseResultsDatabase or Dispose.
Option Strict Off
Option Explicit On

Imports System.Data.OleDb
Imports VTBase80
Imports VTUtility80
Imports VTDataStoreAPI80

''' <summary>
''' One strategy (a .ots file): the blocks of its voting tree, run in tree order over a data pack.
''' A block fed by one block works on the signals of that block (so a stops block replaces the
''' vote line of the signals block before it); a block fed by several gets one signals object with
''' theirs as children. The signals of the root block are the strategy's. Its classification
''' (mechanical exits, not optimized, dynamically optimized, uses options) and chart template are
''' kept in the file's Ini table under StrategyInfo; its results in its own results database.
''' </summary>
Public Class CStrategyMain
    Inherits CStrategyBlockBase
    Implements IDisposable

    ''' <summary>
    ''' Section of the strategy file's Ini table holding the classification flags, chart template
    ''' and ConfigDate; it must stay the same for existing files to be read by the shared helpers
    ''' below.
    ''' </summary>
    Private Const INI_STRATEGY_INFO As String = "StrategyInfo"
    ''' <summary>
    ''' Table in the strategy file that holds the voting tree; LoadSettings, SaveSettings and
    ''' DeleteSettings all address it by this name.
    ''' </summary>
    Private Const VOTING_TREE_TABLE As String = "_VotingTree"

    ''' <summary>
    ''' Holds the blocks keyed by UniqueID, the root ID and each block's inputs; nearly every member
    ''' iterates its GetStrategies collection.
    ''' </summary>
    Private moTree As New CVotingTree
    ''' <summary>
    ''' Created in LoadSettings or AcquireResultsDatabase; while it is Nothing, Analyze keeps the
    ''' caller's result and the delete and reset calls skip it.
    ''' </summary>
    Private moResultsMgr As CResultsMgr
    Private msStrategyPath As String = ""
    Private msStrategyPassWord As String = ""
    Private msChartTemplate As String = ""
    Private mbAllTimeframes As Boolean
    ''' <summary>
    ''' Keys and values are the same CPeriod, so lookups with a new CPeriod only succeed if CPeriod
    ''' compares by periodicity and compression.
    ''' </summary>
    Private mcolEnabledTimeframes As New SortedList

#Region "Identity"

    Public Overrides Function Name() As String
        Return "Strategy"
    End Function

    Public Overrides Function Description() As String
        Return TL("Strategy %1", msUniqueID)
    End Function

    Public Overrides Function LongDescription() As String
        ' The count is the size of the tree's block collection, so it includes blocks not
        ' reachable from the root.
        Return TL("Strategy %1 with %2 blocks", msUniqueID, CStr(moTree.GetStrategies.Count))
    End Function

    ''' <summary>The first symbol one of the blocks is bound to, else empty.</summary>
    Public Overrides ReadOnly Property Symbol() As String
        Get
            ' Returns the first non-empty symbol in the collection's enumeration order; blocks
            ' without a symbol are skipped.
            For Each oBlock As CStrategyBlockBase In moTree.GetStrategies.Values
                If Len(oBlock.Symbol) > 0 Then Return oBlock.Symbol
            Next
            Return ""
        End Get
    End Property

    Public Overrides ReadOnly Property Timeframe() As Integer
        Get
            Return 0
        End Get
    End Property

    Public ReadOnly Property ChartTemplate() As String
        Get
            Return msChartTemplate
        End Get
    End Property

    ''' <summary>The symbols the blocks are bound to, each once.</summary>
    Public Function GetBlockSymbols() As String()
        Dim colSymbols As New List(Of String)
        For Each oBlock As CStrategyBlockBase In moTree.GetStrategies.Values
            ' Contains keeps each symbol once and empty symbols are dropped; for example, blocks
            ' bound to A, empty, A and B give A and B.
            If Len(oBlock.Symbol) > 0 AndAlso Not colSymbols.Contains(oBlock.Symbol) Then colSymbols.Add(oBlock.Symbol)
        Next
        Return colSymbols.ToArray()
    End Function

    Public ReadOnly Property Tree() As CVotingTree
        Get
            Return moTree
        End Get
    End Property

#End Region

#Region "What the Strategy Offers"

    Private ReadOnly Property RootBlock() As CStrategyBlockBase
        Get
            ' An empty Root means the tree has no root block; every caller of this property checks
            ' for Nothing before using it.
            Dim sRoot As String = moTree.Root
            If sRoot.Length = 0 Then Return Nothing
            Return CType(moTree.GetStrategies(sRoot), CStrategyBlockBase)
        End Get
    End Property

    Public Overrides ReadOnly Property HasVote() As Boolean
        Get
            ' With no root the strategy offers no vote, tracks or filters, so an empty tree
            ' reports False for all three.
            Return RootBlock IsNot Nothing AndAlso RootBlock.HasVote
        End Get
    End Property

    Public Overrides ReadOnly Property HasTracks() As Boolean
        Get
            Return RootBlock IsNot Nothing AndAlso RootBlock.HasTracks
        End Get
    End Property

    Public Overrides ReadOnly Property HasFilters() As Boolean
        Get
            Return RootBlock IsNot Nothing AndAlso RootBlock.HasFilters
        End Get
    End Property

    Public Overrides ReadOnly Property AcceptsMultipleConnections() As Boolean
        Get
            Return False
        End Get
    End Property

    ''' <summary>Full training when any block needs it, else resumed training when any can.</summary>
    Public Overrides ReadOnly Property Trainable() As enuAITrain
        Get
            ' Full wins outright; otherwise one resumable block is enough. Example: None, Resume,
            ' None gives Resume; None, Resume, Full returns Full at the third block.
            Dim nTrain As enuAITrain = enuAITrain.enuAITrainNone
            For Each oBlock As CStrategyBlockBase In moTree.GetStrategies.Values
                If oBlock.Trainable = enuAITrain.enuAITrainFull Then Return enuAITrain.enuAITrainFull
                If oBlock.Trainable = enuAITrain.enuAITrainResumeTraining Then nTrain = enuAITrain.enuAITrainResumeTraining
            Next
            Return nTrain
        End Get
    End Property

    ''' <summary>The exits of the strategy are those of its root block.</summary>
    Public Overrides Function MechanicalExits() As Boolean
        Return RootBlock IsNot Nothing AndAlso RootBlock.MechanicalExits()
    End Function

    Public Overrides Function NoOptimization() As Boolean
        ' Every block must opt out of optimization, so an empty tree yields True; the result also
        ' becomes the NonOptimized flag written by SaveSettings.
        For Each oBlock As CStrategyBlockBase In moTree.GetStrategies.Values
            If Not oBlock.NoOptimization() Then Return False
        Next
        Return True
    End Function

    Public Overrides Function UsesOptions() As Boolean
        For Each oBlock As CStrategyBlockBase In moTree.GetStrategies.Values
            ' One block using options is enough; an empty tree yields False.
            If oBlock.UsesOptions() Then Return True
        Next
        Return False
    End Function

    Private Function FindBlock(ByVal oType As Type) As CStrategyBlockBase
        For Each oBlock As CStrategyBlockBase In moTree.GetStrategies.Values
            ' IsInstanceOfType also matches subclasses; the first match in collection order is
            ' returned, so a second block of the same type is not reachable through the getters
            ' below.
            If oType.IsInstanceOfType(oBlock) Then Return oBlock
        Next
        Return Nothing
    End Function

    Public Function GetStopsBlock() As CBlockStops
        ' Returns Nothing when no block is a CBlockStops or a subclass of it.
        Return CType(FindBlock(GetType(CBlockStops)), CBlockStops)
    End Function

    Public Function GetTradePlansBlock() As CBlockTradePlans
        Return CType(FindBlock(GetType(CBlockTradePlans)), CBlockTradePlans)
    End Function

    Public Function GetFulcrumBlock() As CBlockFulcrum
        Return CType(FindBlock(GetType(CBlockFulcrum)), CBlockFulcrum)
    End Function

    Public Function GetClassicOTVotingBlock() As CBlockClassicOTVoting
        Return CType(FindBlock(GetType(CBlockClassicOTVoting)), CBlockClassicOTVoting)
    End Function

#End Region

#Region "Strategy Info"

    ''' <summary>True when the strategy file's Ini table holds the strategy's classification.</summary>
    Public Shared Function HasStrategyInfo(ByVal oIni As CIni) As Boolean
        ' Only the section's existence is checked, not which keys it holds.
        Return oIni.IsExistSection(INI_STRATEGY_INFO)
    End Function

    ''' <summary>
    ''' Reads the classification of a strategy from its Ini table; False (and all False) when the
    ''' file doesn't hold it yet.
    ''' </summary>
    Public Shared Function GetStrategyInfo(ByVal oIni As CIni, ByRef bMechanicalExits As Boolean, ByRef bNonOptimized As Boolean, ByRef bDynOptimized As Boolean, ByRef bUsesOptions As Boolean) As Boolean
        If Not HasStrategyInfo(oIni) Then
            ' The outputs are cleared first, so callers get all False rather than their earlier
            ' values when the section is absent.
            bMechanicalExits = False : bNonOptimized = False : bDynOptimized = False : bUsesOptions = False
            Return False
        End If
        ' Each missing key falls back to False on its own, so a partly written section still makes
        ' the function return True.
        bMechanicalExits = oIni.LoadData(INI_STRATEGY_INFO, "MechanicalExits", False)
        bNonOptimized = oIni.LoadData(INI_STRATEGY_INFO, "NonOptimized", False)
        bDynOptimized = oIni.LoadData(INI_STRATEGY_INFO, "DynOptimized", False)
        bUsesOptions = oIni.LoadData(INI_STRATEGY_INFO, "UsesOptions", False)
        Return True
    End Function

#End Region

#Region "Settings"

    Public Overrides ReadOnly Property Dirty() As Boolean
        Get
            ' The strategy counts as changed when its own flag is set or any block is dirty;
            ' clearing mbDirty alone does not make it clean.
            If mbDirty Then Return True
            For Each oBlock As CStrategyBlockBase In moTree.GetStrategies.Values
                If oBlock.Dirty Then Return True
            Next
            Return False
        End Get
    End Property

    ''' <summary>The latest settings date of the strategy and its blocks.</summary>
    Public Overrides ReadOnly Property SettingsDate() As Date
        Get
            ' Starts from the strategy's own date and keeps the latest, so a block saved after the
            ' strategy raises the result.
            Dim dDate As Date = mdSettingsDate
            For Each oBlock As CStrategyBlockBase In moTree.GetStrategies.Values
                If oBlock.SettingsDate > dDate Then dDate = oBlock.SettingsDate
            Next
            Return dDate
        End Get
    End Property

    Public Overrides Sub LoadSettings(ByVal sStrategyPath As String, ByVal sProfilePath As String, ByVal sResultsPath As String, ByVal sStrategyPassWord As String)
        ' Passing no database or connection makes the blocks and the Ini table open the file by
        ' path.
        LoadSettings(sStrategyPath, sProfilePath, sResultsPath, sStrategyPassWord, Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Reads the voting tree, loads every block from the strategy file and opens the strategy's
    ''' results.
    ''' </summary>
    Public Overrides Sub LoadSettings(ByVal sStrategyPath As String, ByVal sProfilePath As String, ByVal sResultsPath As String, ByVal sStrategyPassWord As String, ByVal oDB As dao.Database, ByVal oADOConn As OleDbConnection)
        Dim sNativeStack As String = String.Empty
        Try
            Dim oIni As CIni

            msStrategyPath = sStrategyPath
            msStrategyPassWord = sStrategyPassWord
            ' An open database overrides the path argument, so later saves and ClickVote use the
            ' database's own file name.
            If oDB IsNot Nothing Then msStrategyPath = oDB.Name

            ' The previous results manager is disposed before being replaced, so a reload does not
            ' leave the old one open.
            If Not moResultsMgr Is Nothing Then moResultsMgr.Dispose()
            moResultsMgr = New CResultsMgr(sResultsPath, msUniqueID)

            ' The tree must load first: it creates the block objects that the loop below then
            ' fills from the same file.
            moTree.Load(msStrategyPath, VOTING_TREE_TABLE, sStrategyPassWord, oDB)
            For Each oBlock As CStrategyBlockBase In moTree.GetStrategies.Values
                oBlock.LoadSettings(msStrategyPath, sProfilePath, sResultsPath, sStrategyPassWord, oDB, oADOConn)
            Next

            ' Read after the blocks; ConfigDate falls back to the literal default when the file
            ' holds no saved date yet.
            oIni = New CIni(msStrategyPath, "Ini", sStrategyPassWord, oDB)
            msChartTemplate = oIni.LoadData(INI_STRATEGY_INFO, "ChartTemplate", "")
            mdSettingsDate = oIni.LoadData(INI_STRATEGY_INFO, "ConfigDate", #1/1/1970#)
            oIni.Dispose()
            ' Only the strategy's own flag is cleared; Dirty still asks each block.
            mbDirty = False

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
        End Try
    End Sub

    ''' <summary>
    ''' Saves every block, the voting tree and the strategy's classification to the strategy file
    ''' (sPath, or the file it was loaded from when empty).
    ''' </summary>
    Public Overrides Sub SaveSettings(ByVal sPath As String, ByVal bReSave As Boolean)
        Dim sNativeStack As String = String.Empty
        Try
            Dim oIni As CIni

            ' An empty path means saving back to the file this strategy was loaded from.
            If Len(sPath) = 0 Then sPath = msStrategyPath
            For Each oBlock As CStrategyBlockBase In moTree.GetStrategies.Values
                ' Blocks are saved before the classification below is computed, since those flags
                ' are read from the blocks.
                oBlock.SaveSettings(sPath, bReSave)
            Next
            moTree.Save(sPath, VOTING_TREE_TABLE, msStrategyPassWord)

            oIni = New CIni(sPath, "Ini", msStrategyPassWord)
            oIni.SaveData(INI_STRATEGY_INFO, "MechanicalExits", MechanicalExits())
            oIni.SaveData(INI_STRATEGY_INFO, "NonOptimized", NoOptimization())
            ' DynOptimized is stored as True for any trainability, full or resumed.
            oIni.SaveData(INI_STRATEGY_INFO, "DynOptimized", Trainable <> enuAITrain.enuAITrainNone)
            oIni.SaveData(INI_STRATEGY_INFO, "UsesOptions", UsesOptions())
            oIni.SaveData(INI_STRATEGY_INFO, "ChartTemplate", msChartTemplate)
            ' The in-memory date is the same value written as ConfigDate, so SettingsDate matches
            ' the file until a block changes.
            mdSettingsDate = Now
            oIni.SaveData(INI_STRATEGY_INFO, "ConfigDate", mdSettingsDate)
            oIni.Dispose()
            mbDirty = False

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
        End Try
    End Sub

    Public Overrides Sub DeleteSettings(ByVal sPath As String)
        Dim sNativeStack As String = String.Empty
        Try
            Dim oIni As CIni

            ' Blocks delete their own settings first; then the tree table is dropped and only the
            ' StrategyInfo section is removed, leaving other Ini sections in place.
            For Each oBlock As CStrategyBlockBase In moTree.GetStrategies.Values
                oBlock.DeleteSettings(sPath)
            Next
            oIni = New CIni(sPath, VOTING_TREE_TABLE, msStrategyPassWord)
            oIni.DropTable()
            oIni.Dispose()
            oIni = New CIni(sPath, "Ini", msStrategyPassWord)
            oIni.DeleteSection(INI_STRATEGY_INFO)
            oIni.Dispose()

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
        End Try
    End Sub

    Public Overrides Function EditSettings(ByVal sProfileName As String, ByVal sStrategyPath As String, ByVal delAddBlock As DelegateAddStrategyMakerBlock) As Boolean
        ' Editing at the strategy level passes no parameter delegate to the blocks.
        Return EditSettingsEx(sProfileName, sStrategyPath, Nothing, delAddBlock)
    End Function

    ''' <summary>
    ''' Edits the blocks in tree order, the root last; the strategy is saved when any of them
    ''' changed.
    ''' </summary>
    Public Overrides Function EditSettingsEx(ByVal sProfileName As String, ByVal sPath As String, ByVal delAddParam As DelegateAddStrategyFinderParameter, ByVal delAddBlock As DelegateAddStrategyMakerBlock) As Boolean
        Dim bChanged As Boolean
        ' BlockOrder puts each block after the blocks feeding it and the root last, and also
        ' includes blocks not reachable from the root.
        For Each sUniqueID As String In BlockOrder()
            Dim oBlock As CStrategyBlockBase = CType(moTree.GetStrategies(sUniqueID), CStrategyBlockBase)
            ' Each block takes the strategy's read-only state before it is edited.
            oBlock.BlockReadOnly = BlockReadOnly
            If oBlock.EditSettingsEx(sProfileName, sPath, delAddParam, delAddBlock) Then bChanged = True
        Next
        ' One save covers all blocks; with an empty sPath SaveSettings writes to the loaded file.
        If bChanged Then SaveSettings(sPath, False)
        Return bChanged
    End Function

    ''' <summary>The time frames the strategy may run on; every block is told them.</summary>
    Public Overrides Sub SetTimeFrames(ByVal nNumPCs As Short, ByRef anPeriodicity() As enuPeriodicity, ByRef anCompression() As Short)
        ' The list is rebuilt rather than merged, and repeated pairs are kept once: pairs (P,1),
        ' (P,1), (Q,1) give two entries. The blocks still receive the raw arrays, repeats
        ' included.
        mcolTimeframes = New SortedList
        For i As Integer = 0 To nNumPCs - 1
            Dim oPeriod As New CPeriod(anPeriodicity(i), anCompression(i))
            If Not mcolTimeframes.ContainsKey(oPeriod) Then mcolTimeframes.Add(oPeriod, oPeriod)
        Next i
        For Each oBlock As CStrategyBlockBase In moTree.GetStrategies.Values
            oBlock.SetTimeFrames(nNumPCs, anPeriodicity, anCompression)
        Next
    End Sub

    ''' <summary>Each block's parameters, in a list under its UniqueID.</summary>
    Public Overrides Sub GetParameterList(ByVal colList As SortedList)
        For Each oBlock As CStrategyBlockBase In moTree.GetStrategies.Values
            Dim colBlock As New SortedList
            oBlock.GetParameterList(colBlock)
            ' Keyed by UniqueID, so a block's list replaces any entry already in colList under
            ' that key.
            colList(oBlock.UniqueID) = colBlock
        Next
    End Sub

    Public Overrides Sub SetParameters(ByVal colList As SortedList)
        For Each oBlock As CStrategyBlockBase In moTree.GetStrategies.Values
            ' Blocks without an entry in colList keep their current parameters.
            If colList.ContainsKey(oBlock.UniqueID) Then oBlock.SetParameters(CType(colList(oBlock.UniqueID), SortedList))
        Next
    End Sub

    Public Overrides Sub SetBlocks(ByVal sBaseStrategy As String, ByVal asBaseUniqueID() As String, ByVal asStrategy() As String, ByVal asUniqueID() As String, ByVal nIndex As Integer, ByVal bSaveSettings As Boolean)
        For Each oBlock As CStrategyBlockBase In moTree.GetStrategies.Values
            oBlock.SetBlocks(sBaseStrategy, asBaseUniqueID, asStrategy, asUniqueID, nIndex, bSaveSettings)
        Next
        ' Saving with an empty path writes to the file the strategy was loaded from.
        If bSaveSettings Then SaveSettings("", False)
    End Sub

    ''' <summary>
    ''' Compiles the strategy's own scripts, when it has any.
    ''' </summary>
    Public Sub CompileStrategy(ByVal sStrategy As String)
        Dim sNativeStack As String = String.Empty
        Try
            Dim sException As String = ""
            ' Compiles only when the strategies project has script files for this strategy;
            ' compile errors come back in sException and are logged, not thrown.
            If VTVBA80.CIDE.GetScriptFilesForProject(enuVBACompileProject.enuCompileStrategies, sStrategy).Length > 0 Then
                VTVBA80.CIDE.GetInstance.Compile(enuVBACompileProject.enuCompileStrategies, sStrategy, False, False, False, False, Nothing, sException)
                If Len(sException) > 0 Then Log("CompileStrategy " & sStrategy & ": " & sException)
            End If
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
        End Try
    End Sub

#End Region

#Region "Time Frames"

    Public Property AllTimeframes() As Boolean
        Get
            Return mbAllTimeframes
        End Get
        Set(ByVal bValue As Boolean)
            mbAllTimeframes = bValue
        End Set
    End Property

    Public Sub ClearEnabledTimeframes()
        mcolEnabledTimeframes.Clear()
    End Sub

    Public Sub EnableTimeframe(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short)
        Dim oPeriod As New CPeriod(nPeriodicity, nCompression)
        ' The ContainsKey check makes repeated enables harmless, since SortedList.Add throws on a
        ' duplicate key.
        If Not mcolEnabledTimeframes.ContainsKey(oPeriod) Then mcolEnabledTimeframes.Add(oPeriod, oPeriod)
    End Sub

    Public Function TimeframeEnabled(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Boolean
        Return mcolEnabledTimeframes.ContainsKey(New CPeriod(nPeriodicity, nCompression))
    End Function

    Public ReadOnly Property NumEnabledTimeframes() As Integer
        Get
            Return mcolEnabledTimeframes.Count
        End Get
    End Property

    Public Function GetEnabledTimeframe(ByVal nIndex As Integer) As CPeriod
        ' The index is a position in sorted key order, from 0 to NumEnabledTimeframes - 1, not an
        ' insertion position.
        Return CType(mcolEnabledTimeframes.GetByIndex(nIndex), CPeriod)
    End Function

#End Region

#Region "Analysis and Display"

    ' The UniqueIDs of the blocks, each after the blocks that feed it; the root comes last.
    Private Function BlockOrder() As List(Of String)
        ' The post-order walk from the root fills colOrder; blocks not reached are then inserted
        ' at the front, each before the previous one. Example: root R fed by A and B, A fed by C,
        ' plus unreached X then Y in key order, gives Y, X, C, A, B, R.
        Dim colOrder As New List(Of String)
        Dim sRoot As String = moTree.Root
        If sRoot.Length > 0 Then AddInOrder(sRoot, colOrder)
        For Each sUniqueID As String In moTree.GetStrategies.Keys
            If Not colOrder.Contains(sUniqueID) Then colOrder.Insert(0, sUniqueID)
        Next
        Return colOrder
    End Function

    Private Sub AddInOrder(ByVal sUniqueID As String, ByVal colOrder As List(Of String))
        ' The visited check stops repeats and cycles, and IDs named as inputs but absent from the
        ' block collection are skipped.
        If colOrder.Contains(sUniqueID) OrElse Not moTree.GetStrategies.ContainsKey(sUniqueID) Then Exit Sub
        For Each sInput As String In moTree.Inputs(sUniqueID)
            AddInOrder(sInput, colOrder)
        Next
        ' Added only after all its inputs, which is what places the root last.
        colOrder.Add(sUniqueID)
    End Sub

    ' Runs a block after the blocks that feed it and returns the signals it leaves.
    Private Function AnalyzeBlock(ByVal sUniqueID As String, ByVal colDone As List(Of String), ByVal oDP As CNSDPBase, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByVal bOptimize As Boolean, ByRef tSettings As TypeAnalyzeSettings, ByVal oSymbol As INSSymbol, ByVal oResult As CVotingResultBase) As CVotingSignalsBase
        Dim oBlock As CStrategyBlockBase = CType(moTree.GetStrategies(sUniqueID), CStrategyBlockBase)
        Dim asInputs() As String = moTree.Inputs(sUniqueID)
        Dim oSignals As CVotingSignalsBase

        ' Marked done before recursing, so a block reached again through another path, or through
        ' a cycle, is not analyzed twice.
        colDone.Add(sUniqueID)
        ' A single input not yet run is chained: its signals object is returned up and this block
        ' works on it directly instead of wrapping it.
        If asInputs.Length = 1 AndAlso Not colDone.Contains(asInputs(0)) Then
            oSignals = AnalyzeBlock(asInputs(0), colDone, oDP, nPeriodicity, nCompression, lStartRec, lNumRec, bOptimize, tSettings, oSymbol, oResult)
        Else
            ' With several inputs, no inputs, or one input already run, a fresh signals object
            ' gets one child slot per input; a slot stays Nothing when its input was already
            ' analyzed elsewhere.
            oSignals = New CVotingSignals(sUniqueID, oBlock.HasVote, oBlock.HasTracks, oBlock.HasFilters, asInputs.Length)
            For i As Integer = 0 To asInputs.Length - 1
                If Not colDone.Contains(asInputs(i)) Then
                    oSignals.ChildSignals(i) = AnalyzeBlock(asInputs(i), colDone, oDP, nPeriodicity, nCompression, lStartRec, lNumRec, bOptimize, tSettings, oSymbol, oResult)
                End If
            Next i
        End If
        ' Symbol details are set from the data pack every time, including on chained signals
        ' reused from an input.
        With oSignals
            .SetSymbol(oDP.Symbol)
            .SetCountry(oDP.Country)
            .SetExchange(oDP.Exchange)
            .SetSymbolType(oDP.SymbolType)
        End With
        ' The block runs last, after its inputs have filled the signals it receives.
        oBlock.Analyze(oDP, nPeriodicity, nCompression, lStartRec, lNumRec, bOptimize, tSettings, oSymbol, oResult, oSignals)
        Return oSignals
    End Function

    ''' <summary>
    ''' Runs the blocks over the data pack, each with the strategy's own results, and hands back
    ''' the root block's signals.
    ''' </summary>
    Public Overrides Sub Analyze(ByVal oDP As CNSDPBase, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByVal bOptimize As Boolean, ByRef tSettings As TypeAnalyzeSettings, ByVal oSymbol As INSSymbol, ByVal oResult As CVotingResultBase, ByRef oSignals As CVotingSignalsBase)
        Dim sNativeStack As String = String.Empty
        Try
            ' Keeps the caller's result unless a results manager exists below.
            Dim oMyResult As CVotingResultBase = oResult
            Dim sRoot As String = moTree.Root

            If sRoot.Length = 0 Then
                ' With no root, callers still get a signals object, one with no children that
                ' offers nothing.
                oSignals = New CVotingSignals(msUniqueID, False, False, False, 0)
                Exit Sub
            End If
            If moResultsMgr IsNot Nothing Then
                ' Each symbol's result comes from the strategy's own results database, keyed by
                ' this strategy's UniqueID.
                oMyResult = moResultsMgr.GetResult(msUniqueID, oDP.Symbol, oDP.Country, oDP.Exchange, oDP.SymbolType)
            End If
            ' A fresh done-list per call lets every reachable block run once per Analyze.
            oSignals = AnalyzeBlock(sRoot, New List(Of String), oDP, nPeriodicity, nCompression, lStartRec, lNumRec, bOptimize, tSettings, oSymbol, oMyResult)

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
        End Try
    End Sub

    ' The strategy's signals within the manager's: the child of the entry under this strategy's ID.
    Private Function OwnSignals(ByVal oSignals As CVotingSignalsBase) As CVotingSignalsBase
        If oSignals Is Nothing Then Return Nothing
        ' When no entry carries this strategy's ID, the given signals are used as they are; when
        ' the entry has a first child, that child is used instead.
        Dim oMine As CVotingSignalsBase = oSignals.GetSignals(msUniqueID)
        If oMine Is Nothing Then Return oSignals
        If oMine.NumChildSignals > 0 AndAlso oMine.ChildSignals(0) IsNot Nothing Then Return oMine.ChildSignals(0)
        Return oMine
    End Function

    ''' <summary>Every block draws its part (signals, stops, trade plans) from the strategy's signals.</summary>
    Public Overrides Sub Plot(ByVal sUniqueID As String, ByVal sName As String, ByVal oDP As CNSDPBase, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByVal oSymbol As INSSymbol, ByVal oResult As CVotingResultBase, ByVal oSignals As CVotingSignalsBase, ByVal oPlot As CSystemPlotExBase, ByVal oDisplaySettings As INSDisplaySettings, ByRef tSettings As TypeAnalyzeSettings)
        Dim sNativeStack As String = String.Empty
        Try
            Dim oMine As CVotingSignalsBase = OwnSignals(oSignals)
            ' Nothing is drawn when no signals were passed.
            If oMine Is Nothing Then Exit Sub
            ' Every block draws from the same signals object, in BlockOrder with the root last.
            For Each sBlock As String In BlockOrder()
                Dim oBlock As CStrategyBlockBase = CType(moTree.GetStrategies(sBlock), CStrategyBlockBase)
                oBlock.Plot(sBlock, sName, oDP, nPeriodicity, nCompression, nStartRec, nNumRec, oSymbol, oResult, oMine, oPlot, oDisplaySettings, tSettings)
            Next
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
        End Try
    End Sub

    Public Overrides Sub ClickVote(ByVal nButton As Short, ByVal nShift As Short, ByVal sStrategyID As String, ByVal sBlockID As String, ByVal oDP As CNSDPBase, ByVal oResult As CVotingResultBase, ByVal oSignals As CVotingSignalsBase, ByRef tSettings As TypeAnalyzeSettings, ByVal oSymbol As INSSymbol, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal lRec As Integer, ByVal sStrategyPath As String)
        Dim oBlock As CStrategyBlockBase
        ' A known block ID routes the click to that block, and an empty or unknown ID goes to the
        ' root; the strategy's own path replaces the caller's sStrategyPath.
        If Len(sBlockID) > 0 AndAlso moTree.GetStrategies.ContainsKey(sBlockID) Then
            oBlock = CType(moTree.GetStrategies(sBlockID), CStrategyBlockBase)
        Else
            oBlock = RootBlock
        End If
        If oBlock IsNot Nothing Then oBlock.ClickVote(nButton, nShift, sStrategyID, sBlockID, oDP, oResult, OwnSignals(oSignals), tSettings, oSymbol, nPeriodicity, nCompression, lRec, msStrategyPath)
    End Sub

    Public Overrides Sub ClickTrack(ByVal nButton As Short, ByVal nShift As Short, ByVal sUniqueID As String, ByVal oDP As CNSDPBase, ByVal oResult As CVotingResultBase, ByVal oSignals As CVotingSignalsBase, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef tSettings As TypeAnalyzeSettings, ByVal sName As String, ByVal nType As enuTrackType)
        For Each oBlock As CStrategyBlockBase In moTree.GetStrategies.Values
            ' Only blocks that report tracks receive the click, each with the strategy's own
            ' signals.
            If oBlock.HasTracks Then oBlock.ClickTrack(nButton, nShift, sUniqueID, oDP, oResult, OwnSignals(oSignals), nPeriodicity, nCompression, tSettings, sName, nType)
        Next
    End Sub

    Public Overrides Sub GetCurrentStops(ByVal sUniqueId As String, ByVal oDP As CNSDPBase, ByVal oSignals As CVotingSignalsBase, ByVal oResult As CVotingResultBase, ByRef tSettings As TypeAnalyzeSettings, ByVal oStopInfo As CStopInfoBase)
        ' Every block is handed the same oStopInfo, so each may add its stops to it.
        For Each oBlock As CStrategyBlockBase In moTree.GetStrategies.Values
            oBlock.GetCurrentStops(sUniqueId, oDP, OwnSignals(oSignals), oResult, tSettings, oStopInfo)
        Next
    End Sub

    Public Overrides Function CurrentOrderDetails(ByVal oDP As CNSDPBase, ByVal oSignals As CVotingSignalsBase, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef dSignalDate As Date, ByRef dEntryDate As Date, ByRef nAdvisor As Integer, ByRef sClosestStop As String, ByRef fClosestStopLevel As Single, ByRef sChartTemplate As String) As Boolean
        If RootBlock Is Nothing Then Return False
        ' Preset to the strategy's template; the root receives it ByRef and may replace it.
        sChartTemplate = msChartTemplate
        Return RootBlock.CurrentOrderDetails(oDP, OwnSignals(oSignals), nPeriodicity, nCompression, dSignalDate, dEntryDate, nAdvisor, sClosestStop, fClosestStopLevel, sChartTemplate)
    End Function

#End Region

#Region "Results"

    Public Overrides Sub AcquireResultsDatabase(ByVal sResultsDB As String)
        ' Blocks are pointed at the database first; an existing results manager is reinitialized
        ' rather than replaced.
        For Each oBlock As CStrategyBlockBase In moTree.GetStrategies.Values
            oBlock.AcquireResultsDatabase(sResultsDB)
        Next
        If moResultsMgr Is Nothing Then
            moResultsMgr = New CResultsMgr(sResultsDB, msUniqueID)
        Else
            moResultsMgr.Initialize(sResultsDB, msUniqueID)
        End If
    End Sub

    Public Overrides Sub ReleaseResultsDatabase()
        For Each oBlock As CStrategyBlockBase In moTree.GetStrategies.Values
            oBlock.ReleaseResultsDatabase()
        Next
        ' The manager is disposed but the reference is kept, so a later AcquireResultsDatabase
        ' calls Initialize on it instead of creating a new one.
        If moResultsMgr IsNot Nothing Then moResultsMgr.Dispose()
    End Sub

    Public Overrides Sub DeleteSymbolResults(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType)
        For Each oBlock As CStrategyBlockBase In moTree.GetStrategies.Values
            oBlock.DeleteSymbolResults(sSymbol, sCountry, sExchange, nSymbolType)
        Next
        ' Blocks clear their results first, then the strategy's own results for that symbol.
        If moResultsMgr IsNot Nothing Then moResultsMgr.DeleteSymbolResults(sSymbol, sCountry, sExchange, nSymbolType)
    End Sub

    ''' <summary>Removes the results of symbols no longer in the profile's focus list.</summary>
    Public Sub DeleteResultsNotInFL(ByVal sProfileDBPath As String)
        ' Does nothing while no results manager exists.
        If moResultsMgr IsNot Nothing Then moResultsMgr.DeleteResultsNotInFL(sProfileDBPath, "")
    End Sub

    Public Sub DeleteResultsByFilter(ByVal sProfileDBPath As String, ByVal sOmniDataDBPath As String, ByVal sKeepFilter As String, ByVal bStaticList As Boolean)
        If moResultsMgr IsNot Nothing Then moResultsMgr.DeleteResultsByFilter(sProfileDBPath, sOmniDataDBPath, "", sKeepFilter, bStaticList)
    End Sub

    Public Overrides Sub ResetCache()
        For Each oBlock As CStrategyBlockBase In moTree.GetStrategies.Values
            oBlock.ResetCache()
        Next
        ' Each block's cache is reset before the results manager's.
        If moResultsMgr IsNot Nothing Then moResultsMgr.ResetCache()
    End Sub

#End Region

#Region "IOTVBAScriptNotify"

    Public Overrides ReadOnly Property VBAScriptNotifyName() As String
        Get
            ' Adds the UniqueID so each strategy has its own notify name.
            Return Name() & " " & msUniqueID
        End Get
    End Property

    Public Overrides ReadOnly Property VBAScriptNotifyPriority() As enumNotifyPriority
        Get
            Return enumNotifyPriority.Strategy
        End Get
    End Property

    Public Overrides Sub VBAScriptDeleted(ByVal nType As enumVBAScriptType, ByVal sProgID As String)
        ' Script notifications are passed unchanged to every block.
        For Each oBlock As CStrategyBlockBase In moTree.GetStrategies.Values
            oBlock.VBAScriptDeleted(nType, sProgID)
        Next
    End Sub

    Public Overrides Sub VBAScriptChanged(ByRef anType() As enumVBAScriptType, ByRef asProgID() As String)
        For Each oBlock As CStrategyBlockBase In moTree.GetStrategies.Values
            oBlock.VBAScriptChanged(anType, asProgID)
        Next
    End Sub

    Public Overrides Sub VBAScriptChangedFinalCall()
        For Each oBlock As CStrategyBlockBase In moTree.GetStrategies.Values
            oBlock.VBAScriptChangedFinalCall()
        Next
    End Sub

    Public Overrides Sub DelegatesUpdated(ByVal nType As enuVBACompileProject)
        For Each oBlock As CStrategyBlockBase In moTree.GetStrategies.Values
            oBlock.DelegatesUpdated(nType)
        Next
    End Sub

#End Region

    Public Sub Dispose() Implements IDisposable.Dispose
        For Each oBlock As CStrategyBlockBase In moTree.GetStrategies.Values
            ' Only blocks implementing IDisposable are disposed; the collection is cleared
            ' afterwards, so later loops over the tree see no blocks.
            If TypeOf oBlock Is IDisposable Then CType(oBlock, IDisposable).Dispose()
        Next
        moTree.GetStrategies.Clear()
        If moResultsMgr IsNot Nothing Then
            moResultsMgr.Dispose()
            ' Set to Nothing so the Nothing checks in other members skip the disposed manager.
            moResultsMgr = Nothing
        End If
    End Sub

End Class
