' Holds the shared state and fixed values for the assembly: library and manager objects in public
' module fields, a trace switch, a caching flag, prefixes for downloaded item IDs, DLL and file
' extension names, and GUID strings for classes and interfaces. Because it is a Module, every
' member is shared and can be used without qualification anywhere in the project. The object
' fields have no initializers, so each stays Nothing until some code assigns it, and any code that
' reads them depends on that assignment happening first.
#Region "Imports"

#End Region

''' <summary>
''' Globals variables, constants for the VTOverCenter API
''' </summary>
''' <remarks></remarks>
Public Module modMain
#Region "Public Global Variables"
    ''' <summary>
    ''' There is one reference of each kind for the whole process, so replacing one changes what
    ''' every caller sees.
    ''' </summary>
    Public goIndiLib As VTBase80.CIndicatorLibBase
    Public goGeneticAlgorithmLib As VTGeneticAlgorithmSolver80.CGeneticAlgorithmLib
    Public goNeuralNetworkLib As VTNeuralNetworkSolver80.CNeuralNetworkLib
    Public goSecurity As VTBrokerageEngine80.CSecurity
    Public goTradePlanManager As VTBase80.ITradePlanManager
    Public goFulcrumManager As VTBase80.IFulcrumManager
    ''' <summary>
    ''' Equals the default value of Date, which is midnight on 1 January of year 1, so a Date
    ''' variable that was never assigned compares equal to it.
    ''' </summary>
    Friend Const DATE_INVALID As Date = #12:00:00 AM#
    ''' <summary>
    ''' The TraceSwitch reads its level from the application configuration under the name
    ''' "TraceOptimize". With no entry, its level is Off, so checks of its level stay false.
    ''' </summary>
    Public gtsOptimize As New TraceSwitch("TraceOptimize", "Is optimization information dumped")
    Friend Const PROJECT_NAME As String = "Voting Engine"
    Friend Const ASSEMBLY_GUID As String = "95C0F4ED-7A00-42EE-9F8B-8E4B0A8B0C44"

    Public gbCacheExits As Boolean = True

    'Downloaded Indicator/ Stops /Systems ID
    Friend Const VBAINDICATORID As String = "VBAIndicator." ' Excel VBA Prefix in Database
    ''' <summary>
    ''' Each prefix ends with a period, so a full ID is the prefix followed by the item's name. A
    ''' prefix test should include the dot so that it does not match a longer word.
    ''' </summary>
    Friend Const VBASYSTEMID As String = "VBASystem." ' Excel VBA Prefix in Database
    Friend Const VBASTOPID As String = "VBAStop." ' Excel VBA Prefix in Database
    Friend Const VB6INDICATORID As String = "VB6Indicator."
    Friend Const VB6SYSTEMID As String = "VB6System."
    Friend Const VB6STOPID As String = "VB6Stop."

    ' Stops/Indicators/Systems/Blocks dll name
    Friend Const INDIDLL As String = "\Dlls\VTIndicators80.dll"
    ''' <summary>
    ''' These paths start with a backslash and the Dlls folder instead of a drive, so they only
    ''' become full paths once appended to a base directory.
    ''' </summary>
    Friend Const STOPSDLL As String = "\Dlls\VTStops80.dll"
    Friend Const SYSTEMSSDLL As String = "\Dlls\VTSystems80.dll"
    Friend Const STRATEGYBLOCKSDLL As String = "\Dlls\VTVotingEngine80.dll"
    Friend Const MEASUREMENTSDLL As String = "\Dlls\VTMeasure80.dll"

    'File extension
    Friend Const LIBRARY_EXTENSION = ".nsl"
    ''' <summary>
    ''' Each extension includes its leading dot, so it can be compared with, or appended to, a file
    ''' name as is.
    ''' </summary>
    Friend Const STRATEGY_EXTENSION = ".ots"
    Friend Const PROFILE_EXTENSION = ".otp"

    Friend Const ATR_PERIOD As Integer = 14
    Friend Const MAX_STRATEGY_LEN As Integer = 34
#End Region

#Region "Public GUIDs"
    Friend Const VOTING_ENG_NAMESPACE As String = "VTVotingEngine80"
    Friend Const VOTING_ENG_RES_NAMSPACE As String = "VTVotingEngineResource80"



#Region "OneTick interface(INS) GUIDs"
    ''' <summary>
    ''' These interface GUIDs are written with braces, while the class and interface IDs below are
    ''' bare, so any comparison must use the same form.
    ''' </summary>
    Friend Const gsINSLoadSaveGUID As String = "{92C157D6-29A7-40CC-A58B-937F147D6C38}"
    Friend Const gsOTBaseGUID As String = "{BE6BFAE1-8EA6-45CA-B396-B9C81B417CD0}"
    Friend Const gsINSPlottableGUID As String = "{6E838F6C-8041-4725-B5C4-4605244FE050}"
#End Region

#Region "Security Class"
    ''' <summary>
    ''' Each region below pairs a class ID with an interface ID as bare GUID strings. Security also
    ''' has an event ID and a descriptor pair. Friend keeps all of them inside this assembly.
    ''' </summary>
    Friend Const CSecurityClassId As String = "44154055-53C7-4FB1-9BA6-6CBD5E1742EE"
    Friend Const CSecurityInterfaceId As String = "85F18638-BCA9-4B89-A85F-40F3887AB44A"
    Friend Const CSecurityEventID As String = "28415E93-C8EA-4752-A361-AC6F5F1148EB"
    Friend Const CSecurityDescriptorClassId As String = "3D3891F9-DCE0-4714-858E-9EF82568DA29"
    Friend Const CSecurityDescriptorInterfaceId As String = "17F3C345-EDA1-4F1C-AB9B-95950BCCBBC5"
#End Region
#Region "Data Previder Class"
    Friend Const CDPClassId As String = "DB3FC111-E028-40C1-94DF-8AB1170A5BD9"
    Friend Const CDPInterfaceId As String = "0D8942EB-F644-4642-8762-0A80EF4CB5CB"
#End Region
#Region "Voting Engine Library Class"
    Friend Const CVotingEngineLibClassId As String = "226D854F-3214-4566-95D7-6AC8E68B14C0"
    Friend Const CVotingEngineLibInterfaceId As String = "0D96D334-8090-45B7-9764-81E69121395C"
#End Region

#Region "Profile Import Class"
    Friend Const CProfileImportClassID As String = "2ABC66CA-66EE-46FB-916B-C1E5EB0B27B2"
    Friend Const CProfileImportInterfaceID As String = "FFAB3D31-C3FA-4344-97B1-FFA42127E52E"
#End Region

#Region "Strategy Manager Class"
    Friend Const CStrategyManagerClassId As String = "1D02AEDD-7EA9-45CA-8C09-E3DEC5FF9391"
    Friend Const CStrategyManagerInterfaceId As String = "D550C216-17AB-4E36-8B5A-AB3D7C07244E"
#End Region

#Region "Testing Class"
    Friend Const CTestingClassId As String = "9F97FEE9-5DD4-41C1-B225-7100BE0B37A7"
    Friend Const CTestingInterfaceId As String = "0B67E742-170D-4A0B-9D83-CC083E6B5127"
#End Region

#Region "Period Class"
    Friend Const CPeriodClassId As String = "27CBEF7B-D900-46FF-B5E5-F14EA4A44EB3"
    Friend Const CPeriodInterfaceId As String = "2BD81C21-A5D3-478E-B101-BA42873F85EA"
#End Region

#Region "ToDoList Form"
    Friend Const frmToDoListClassId As String = "5D234B96-7371-467D-B9A1-7B33A241B197"
    Friend Const frmToDoListInterfaceId As String = "62260987-CAF5-4502-B1F3-67CE7204AE6C"
#End Region

#Region "CSignalWithStops Class"
    Friend Const CSignalWithStops_ClassId As String = "8BF3FE1A-633D-4131-8C33-57B7E65FF334"
    Friend Const CSignalWithStops_InterfaceId As String = "3D71698D-15FE-45E8-AF08-36B3A39C54B1"
#End Region

#Region "CStopInfo Class"
    Friend Const CStopInfoClassId As String = "6B5E9BB0-62E3-4FC3-A935-6000088849F6"
    Friend Const CStopInfoInterfaceId As String = "78AB9124-FB42-4577-B8AC-CD253497FB48"
#End Region
#End Region
End Module
