''' <summary>
''' The open profile's world (in the program, the analysis engine's): an end-of-day profile analysed
''' daily, whose analysis settings are the ones given.
''' </summary>
Public Class CTestWorld
    Implements IWorld

    ''' <summary>
    ''' The analysis settings given to the constructor. GetAnalyzeSettings hands them back for every
    ''' request, so each analysis run against this world uses the same settings.
    ''' </summary>
    Private mtSettings As TypeAnalyzeSettings

    ''' <summary>
    ''' Stores the settings to hand out. PlotTests builds it from the settings it analyses with and
    ''' sets it as modUtilityMain.goWorld before plotting.
    ''' </summary>
    Public Sub New(ByVal tSettings As TypeAnalyzeSettings)
        mtSettings = tSettings
    End Sub

    ''' <summary>
    ''' Name is the only member that can be set. IsRTProfile and IsTestProfile have no initializer,
    ''' so they stay False.
    ''' </summary>
    Public Property Name As String = "Test" Implements IWorld.Name
    Public ReadOnly Property MinPeriodicity As enuPeriodicity = enuPeriodicity.enuPeriodDaily Implements IWorld.MinPeriodicity
    Public ReadOnly Property MinCompression As Short = 1 Implements IWorld.MinCompression
    Public ReadOnly Property ProfileMode As enuProfileMode = enuProfileMode.enuEOD Implements IWorld.ProfileMode
    Public ReadOnly Property IsEODProfile As Boolean = True Implements IWorld.IsEODProfile
    Public ReadOnly Property IsRTProfile As Boolean Implements IWorld.IsRTProfile
    Public ReadOnly Property IsTestProfile As Boolean Implements IWorld.IsTestProfile
    ''' <summary>
    ''' One periodicity/compression pair, daily with compression 1, matching MinPeriodicity,
    ''' MinCompression, PCAnalyzed and PCByIndex.
    ''' </summary>
    Public ReadOnly Property NumPCS As Integer = 1 Implements IWorld.NumPCS

    ''' <summary>
    ''' Ignores the trade period and the periodicity/compression asked for, and always reports
    ''' success with the stored settings.
    ''' </summary>
    Public Function GetAnalyzeSettings(ByVal oTP As INSTradePeriodPC, ByVal nMinPeriodicity As enuPeriodicity, ByVal nMinCompression As Short, ByRef tSettings As TypeAnalyzeSettings) As Boolean Implements IWorld.GetAnalyzeSettings
        tSettings = mtSettings
        Return True
    End Function
    ''' <summary>
    ''' There is no real-time data: no group is returned, and GroupExists is False for any name.
    ''' </summary>
    Public Function GetRTDataGroup(ByVal sGroup As String) As IOTRTData Implements IWorld.GetRTDataGroup
        Return Nothing
    End Function
    Public Function GroupExists(ByVal sGroup As String) As Boolean Implements IWorld.GroupExists
        Return False
    End Function
    ''' <summary>
    ''' True only for daily with compression 1. For example, (daily, 2) gives False, and so does
    ''' (weekly, 1).
    ''' </summary>
    Public Function PCAnalyzed(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Boolean Implements IWorld.PCAnalyzed
        Return nPeriodicity = enuPeriodicity.enuPeriodDaily And nCompression = 1
    End Function
    ''' <summary>
    ''' Ignores nIndex, so any index describes the single pair: strategies analysed, patterns not.
    ''' </summary>
    Public Sub PCByIndex(ByVal nIndex As Integer, ByRef nPeriodicity As enuPeriodicity, ByRef nCompression As Short, ByRef bAnalyzeStrategies As Boolean, ByRef bAnalyzePatterns As Boolean) Implements IWorld.PCByIndex
        nPeriodicity = enuPeriodicity.enuPeriodDaily : nCompression = 1 : bAnalyzeStrategies = True : bAnalyzePatterns = False
    End Sub
    ''' <summary>
    ''' Transform, UpdateWorld and UpdatePlots do nothing here.
    ''' </summary>
    Public Sub Transform() Implements IWorld.Transform
    End Sub
    Public Sub UpdateWorld(ByVal bForced As Boolean) Implements IWorld.UpdateWorld
    End Sub
    Public Sub UpdatePlots() Implements IWorld.UpdatePlots
    End Sub
    ''' <summary>
    ''' Never finds a symbol; the ByRef outputs are left as the caller passed them.
    ''' </summary>
    Public Function FindSymbolEx(ByVal sSymbol As String, ByRef sBaseSymbol As String, ByRef sName As String, ByRef sCountry As String, ByRef sExchange As String, ByRef sGroup As String, ByRef nSymbolType As enuSymbolType) As Boolean Implements IWorld.FindSymbolEx
        Return False
    End Function
    ''' <summary>
    ''' ClickVote, the statistics reset, the data-source check and both group-trader settings calls
    ''' do nothing. LoadGroupTraderSettings leaves tSettings unchanged.
    ''' </summary>
    Public Sub ClickVote(ByVal nButton As enuMouseButtons, ByVal nShift As enuKeyMasks, ByVal nRec As Integer, ByVal oDP As IOTDP, ByVal oAnalyze As IAnalyze, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) Implements IWorld.ClickVote
    End Sub
    Public Sub ResetDataLoadStatistics(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) Implements IWorld.ResetDataLoadStatistics
    End Sub
    Public Sub CheckSymbolsDataSource(ByVal sService As String) Implements IWorld.CheckSymbolsDataSource
    End Sub
    Public Sub LoadGroupTraderSettings(ByVal bETF As Boolean, ByRef tSettings As TypeGroupTraderSettings) Implements IWorld.LoadGroupTraderSettings
    End Sub
    Public Sub SaveGroupTraderSettings(ByVal bETF As Boolean, ByRef tSettings As TypeGroupTraderSettings) Implements IWorld.SaveGroupTraderSettings
    End Sub
    ''' <summary>
    ''' Both symbol lists are empty: the counts are 0 and atSymbols is not touched. The list is also
    ''' reported as not editable.
    ''' </summary>
    Public Function GetAllSymbols(ByRef atSymbols() As tSymbol) As Integer Implements IWorld.GetAllSymbols
        Return 0
    End Function
    Public Function IsSymbolsListEditable() As Boolean Implements IWorld.IsSymbolsListEditable
        Return False
    End Function
    Public Function GetMySymbols(ByRef atSymbols() As tSymbol) As Integer Implements IWorld.GetMySymbols
        Return 0
    End Function
    ''' <summary>
    ''' Charting a group does nothing.
    ''' </summary>
    Public Sub ChartGroup(ByVal sGroup As String) Implements IWorld.ChartGroup
    End Sub
End Class
