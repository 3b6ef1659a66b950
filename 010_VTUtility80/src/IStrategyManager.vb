Imports VTBase80

''' <summary>
''' The strategy (voting) manager as the libraries see it through goVote: its strategies, their
''' timeframes and results. CStrategyManager implements it.
''' </summary>
Public Interface IStrategyManager
    Function GetSFParameterList() As CSFData
    Sub SetSFParameters(ByVal oSFParameters As CSFData)
    Function GetResult(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As CVotingResultBase
    Function GetSignals(ByVal oBinReader As System.IO.BinaryReader) As CVotingSignalsBase
    Sub DeleteSymbolOrders(ByVal sProfileName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal nSymbolType As enuSymbolType)
    Property BestStrategy() As String
    Function GetTimeFrameDescription(ByVal sStrategy As String) As String
    Function IsTimeFrameEnabledForStrategy(ByVal sStrategy As String, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Boolean
    Sub ClearPeriods()
    Sub AddPeriod(ByVal oPeriod As CPeriod)
    ReadOnly Property NumPeriods() As Integer
    ReadOnly Property Period(ByVal nIndex As Integer) As CPeriod
    Function LoadStrategies(ByVal sProfilePath As String, ByVal nProfileMode As enuProfileMode, ByVal oSymbol As INSSymbol, ByVal bValidateStrategySymbols As Boolean) As String
    Function NumStrategies() As Integer
    Function Strategy(ByVal nIndex As Integer) As String
    Function StrategyLoaded(ByVal sStrategy As String) As Boolean
    Function GetStrategyByUniqueId(ByVal sUniqueId As String) As CStrategyBlockBase
    Sub DisableStrategy(ByVal sStrategy As String)
    Sub EnableStrategy(ByVal sStrategy As String)
    Function IsStrategyEnabled(ByVal sStrategy As String) As Boolean
    Sub Reset()
    ' What the process library (020) asks of the strategy manager: when its settings last changed,
    ' its timeframe of a periodicity and compression, the names of its strategies, and the
    ' analysis of a data pack by all of them.
    ReadOnly Property SettingsDate() As Date
    ReadOnly Property Period(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As CPeriod
    Function GetStrategyNames(ByRef asStrategyNames() As String) As Integer
    Sub Analyze(ByVal oDP As CNSDPBase, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByVal bOptimize As Boolean, ByRef tSettings As TypeAnalyzeSettings, ByVal oSymbol As INSSymbol, ByVal oResult As CVotingResultBase, ByRef oSignals As CVotingSignalsBase)
End Interface
