' Declares the contract of a world: its name, profile mode and lowest periodicity and compression,
' which periodicity/compression pairs it analyzes, real-time data groups, symbol lookups and
' lists, group trader settings, and update and plotting calls. Results come back as return values
' or through ByRef parameters that the implementation fills.
Option Strict On
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
<System.Runtime.InteropServices.Guid("E682E38B-D55A-471E-A247-AD19CF1D0CA3")> _
Public Interface IWorld
	
	Property Name() As String
	ReadOnly Property MinPeriodicity() As enuPeriodicity
	ReadOnly Property MinCompression() As Short
	
	''' <summary>
	''' tSettings is ByRef so the implementation fills the caller's TypeAnalyzeSettings in place;
	''' passed ByVal, the structure would be copied and the changes lost.
	''' </summary>
	Function GetAnalyzeSettings(ByVal oTP As INSTradePeriodPC, ByVal nMinPeriodicity As enuPeriodicity, ByVal nMinCompression As Short, ByRef tSettings As TypeAnalyzeSettings) As Boolean
	
	Function GetRTDataGroup(ByVal sGroup As String) As IOTRTData
	
	Function GroupExists(ByVal sGroup As String) As Boolean
	ReadOnly Property ProfileMode() As enuProfileMode
	
	ReadOnly Property IsEODProfile() As Boolean
	
	ReadOnly Property IsRTProfile() As Boolean
	
	ReadOnly Property IsTestProfile() As Boolean
	
	Function PCAnalyzed(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Boolean
	''' <summary>
	''' NumPCS and PCByIndex go together: a caller steps nIndex across the count and gets each
	''' pair's periodicity, compression and analysis flags through the ByRef arguments.
	''' </summary>
	ReadOnly Property NumPCS() As Integer
	
	Sub PCByIndex(ByVal nIndex As Integer, ByRef nPeriodicity As enuPeriodicity, ByRef nCompression As Short, ByRef bAnalyzeStrategies As Boolean, ByRef bAnalyzePatterns As Boolean)
    Sub Transform()
    Sub UpdateWorld(ByVal bForced As Boolean)
    Sub UpdatePlots()
    Function FindSymbolEx(ByVal sSymbol As String, ByRef sBaseSymbol As String, ByRef sName As String, ByRef sCountry As String, ByRef sExchange As String, ByRef sGroup As String, ByRef nSymbolType As enuSymbolType) As Boolean
    Sub ClickVote(ByVal nButton As enuMouseButtons, ByVal nShift As enuKeyMasks, ByVal nRec As Integer, ByVal oDP As IOTDP, ByVal oAnalyze As IAnalyze, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short)
    Sub ResetDataLoadStatistics(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short)
    Sub CheckSymbolsDataSource(ByVal sService As String)
    Sub LoadGroupTraderSettings(ByVal bETF As Boolean, ByRef tSettings As TypeGroupTraderSettings)
    Sub SaveGroupTraderSettings(ByVal bETF As Boolean, ByRef tSettings As TypeGroupTraderSettings)
    ''' <summary>
    ''' Both take the tSymbol array ByRef, so the implementation can resize or replace it, and
    ''' return an Integer.
    ''' </summary>
    Function GetAllSymbols(ByRef atSymbols() As tSymbol) As Integer
    Function IsSymbolsListEditable() As Boolean
    Function GetMySymbols(ByRef atSymbols() As tSymbol) As Integer

    Sub ChartGroup(ByVal sGroup As String)
End Interface
