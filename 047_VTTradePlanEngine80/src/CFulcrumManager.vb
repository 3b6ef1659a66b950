''' <summary>
''' The fulcrums (price pivots that arm a trade plan) of one trade plan manager, by fulcrum ID.
''' Fulcrums are made by the fulcrum editor and analysis of the trade plan engine, which this
''' version does not hold, so none is ever added: what needs them reports that they are not
''' available.
''' </summary>
Public Class CFulcrumManager
    Implements IFulcrumManager, INSAnalyzeNotify

    ''' <summary>
    ''' Fulcrums keyed by fulcrum ID. Fulcrums returns this list object itself rather than a copy,
    ''' and ShowFulcrumList hands it to the list form, so DeleteFulcrum, ClearFulcrums and Dispose
    ''' change what those holders see.
    ''' </summary>
    Private mcolFulcrums As New SortedList

    ''' <summary>
    ''' Always False, whatever the symbol, so callers treat no symbol as having an active fulcrum.
    ''' </summary>
    Private Function ActiveFulcrumExists(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As Boolean Implements IFulcrumManager.ActiveFulcrumExists
        Return False
    End Function

    ''' <summary>
    ''' Nothing is added to mcolFulcrums. The call only logs the not-available message, so the list
    ''' stays empty for later lookups.
    ''' </summary>
    Private Sub AddFulcrum(ByVal oGraph As IOTGraph, ByVal oSymbol As INSSymbol, ByVal oDP As CNSDPBase, ByVal dCreationDate As Date, ByVal sProfile As String) Implements IFulcrumManager.AddFulcrum
        Log(CTradePlanManager.NOT_AVAILABLE)
    End Sub

    Private Sub BringEditorToFront() Implements IFulcrumManager.BringEditorToFront
    End Sub

    ''' <summary>
    ''' Returns False for any data and graph, so callers see no update.
    ''' </summary>
    Private Function UpdateFulcrum(ByVal oDP As CNSDPBase, ByVal oGraph As IOTGraph) As Boolean Implements IFulcrumManager.UpdateFulcrum
        Return False
    End Function

    ''' <summary>
    ''' The ID is not looked up; the result is False even for an ID that FulcrumLoaded reports as
    ''' present.
    ''' </summary>
    Private Function EditFulcrum(ByVal nFulcrumID As Integer, ByVal oSymbol As INSSymbol, ByVal oDP As CNSDPBase, ByVal sProfile As String) As Boolean Implements IFulcrumManager.EditFulcrum
        Return False
    End Function

    ''' <summary>
    ''' The ByRef arguments come back exactly as passed, and the result is False.
    ''' </summary>
    Private Function EditStrategyFulcrum(ByRef oFulcrum As IFulcrum, ByRef oTemplate As ITradePlanTemplate, ByRef nEntryType As ITradePlan.enuEntryType, ByRef sPositionLong As String, ByRef sPositionShort As String, ByVal sPath As String, ByVal sUniqueID As String, ByVal delAddParam As CStrategyBlockBase.DelegateAddStrategyFinderParameter, ByVal bBlockReadOnly As Boolean) As Boolean Implements IFulcrumManager.EditStrategyFulcrum
        Return False
    End Function

    ''' <summary>
    ''' Callers receive Nothing and must not use it as a fulcrum.
    ''' </summary>
    Private Function InitializeFulcrum() As IFulcrum Implements IFulcrumManager.InitializeFulcrum
        Return Nothing
    End Function

    ''' <summary>
    ''' Every call yields enuNoAction, and fOrderCushionLevel is left as the caller set it.
    ''' </summary>
    Private Function AnalyzeFulcrum(ByVal oFulcrum As IFulcrum, ByVal oDP As CNSDPBase, ByVal nActivatedRec As Integer, ByVal nCurrentRec As Integer, ByVal bStrategyBlock As Boolean, ByRef fOrderCushionLevel As Single) As IOrder.enuOrderAction Implements IFulcrumManager.AnalyzeFulcrum
        Return IOrder.enuOrderAction.enuNoAction
    End Function

    ''' <summary>
    ''' No price or cushion makes a fulcrum armed here.
    ''' </summary>
    Private Function Armed(ByVal oFulcrum As IFulcrum, ByVal fPrice As Single, ByVal fFulcrumLowerCushionLevel As Single, ByVal fFulcrumUpperCushionLevel As Single, ByVal bLong As Boolean) As Boolean Implements IFulcrumManager.Armed
        Return False
    End Function

    ''' <summary>
    ''' No levels are worked out for any date or record, so the result is always False.
    ''' </summary>
    Private Function CalculateFulcrumLevels(ByVal oFulcrum As IFulcrum, ByVal oDP As CNSDPBase, ByVal dCalcDate As Date, ByVal nActivatedRec As Integer) As Boolean Implements IFulcrumManager.CalculateFulcrumLevels
        Return False
    End Function

    ''' <summary>
    ''' oFulcrum comes back unchanged.
    ''' </summary>
    Private Sub EstablishFulcrumLevels(ByVal oDP As CNSDPBase, ByVal nRec As Integer, ByVal fPositionLong As Single, ByVal fPositionShort As Single, ByRef oFulcrum As IFulcrum) Implements IFulcrumManager.EstablishFulcrumLevels
    End Sub

    Private Function DeleteFulcrum(ByVal nFulcrumID As Integer) As Boolean Implements IFulcrumManager.DeleteFulcrum
        ' The Contains check turns a missing ID into False. For example, on the empty list
        ' DeleteFulcrum(5) returns False and removes nothing.
        If Not mcolFulcrums.Contains(nFulcrumID) Then Return False
        mcolFulcrums.Remove(nFulcrumID)
        Return True
    End Function

    ''' <summary>
    ''' Drops every fulcrum (a new game starts without any).
    ''' </summary>
    Private Function ClearFulcrums() As Boolean Implements IFulcrumManager.ClearFulcrums
        ' Always succeeds, even on an empty list.
        mcolFulcrums.Clear()
        Return True
    End Function

    ''' <summary>View > Fulcrum Manager: the list of the fulcrums.</summary>
    Private Sub ShowFulcrumList() Implements IFulcrumManager.ShowFulcrumList
        ' A new form is made on each call, so repeated calls open several list windows over the
        ' same collection.
        Dim oList As New frmFulcrums(mcolFulcrums)
        oList.Show()
    End Sub

    Private Sub CloseEditSession(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) Implements IFulcrumManager.CloseEditSession
    End Sub

    Private Sub CloseAnyEditSession() Implements IFulcrumManager.CloseAnyEditSession
    End Sub

    ''' <summary>
    ''' Only bActive is written; every other field of tStateInfo keeps the caller's value.
    ''' </summary>
    Private Sub FulcrumState(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByRef tStateInfo As ITradePlan.TypeTradePlanState) Implements IFulcrumManager.FulcrumState
        tStateInfo.bActive = False
    End Sub

    Private Function FulcrumLoaded(ByVal nFulcrumID As Integer) As Boolean Implements IFulcrumManager.FulcrumLoaded
        ' True only for an ID key present in mcolFulcrums; with the list empty, every ID gives
        ' False.
        Return mcolFulcrums.Contains(nFulcrumID)
    End Function

    Private Function UpdateGraph(ByVal oDP As CNSDPBase, ByVal oGraph As IOTGraph) As Boolean Implements IFulcrumManager.UpdateGraph
        Return False
    End Function

    Private Function Fulcrums() As SortedList Implements IFulcrumManager.Fulcrums
        Return mcolFulcrums
    End Function

    Private Sub Dispose() Implements IDisposable.Dispose
        ' Dispose only empties the list, so calling it twice does no harm.
        mcolFulcrums.Clear()
    End Sub

#Region " INSAnalyzeNotify "

    ' A bar's vote (lab mode, the analysis) evaluates the fulcrums of the symbol: there are none here.
    Private ReadOnly Property NotifyName() As String Implements INSAnalyzeNotify.Name
        Get
            ' A fixed name that identifies this listener to the analysis.
            Return "FulcrumManager"
        End Get
    End Property

    ''' <summary>
    ''' The vote's arguments are not kept or evaluated.
    ''' </summary>
    Private Sub NotifyVote(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal sProfile As String, ByVal sStrategy As String, ByVal nCurrentSignal As Integer, ByVal nCurrentAdv As Short, ByVal nPreviousSignal As Integer, ByVal nPreviousAdv As Short, ByVal nCurrentSignalOP As Integer, ByVal nPreviousSignalOP As Integer, ByVal nCurrentSignalEnum As enuSignals, ByVal nPevSignalEnum As enuSignals) Implements INSAnalyzeNotify.NotifyVote
    End Sub

    ''' <summary>
    ''' atPatternInfo is passed ByRef but is returned untouched.
    ''' </summary>
    Private Sub NotifyPattern(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal sProfile As String, ByRef atPatternInfo() As TypePatternInfo) Implements INSAnalyzeNotify.NotifyPattern
    End Sub

    Private Sub NotifyThrottle() Implements INSAnalyzeNotify.NotifyThrottle
    End Sub

#End Region

End Class
