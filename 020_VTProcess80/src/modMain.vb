Option Strict Off
Option Explicit On

Imports VCheck.modGlobals

Public Module modMain

    Public Const NATIVEDATASOURCE As String = "Dalriza"
    Public Const COMPRESSION_LOADDATA As Short = 1
    Public Const ALLSTRATEGIES As String = "All Strategies"
    Public Const PAT_STATS_TABLE As String = "PatternStats"
    Public Const INI_SECT_TASK_LIST As String = "To Do List"
    Public Const INI_ITEM_DATE_LAST_TESTSYSTEMS As String = "LastTestSystems Date"

    Friend Const PROJECT_NAME As String = "Process Library"
    Friend Const PROJECT_NAME_SHORT As String = "Process"
    Friend Const PROJECT_NAMESPACE As String = "VTProcess80"

    Public goAnalyzeServer As CAnalyzeServer
    ''' <summary>
    ''' The data server that hands out each symbol's data (CRTData) and passes the real-time
    ''' manager's quotes and bars to it.
    ''' </summary>
    Public goDataServer As New CDataServer
    Public goTransform As New CTransform
    ''' <summary>
    ''' The indicator library the pattern engine's analysis of this library's data packs uses.
    ''' </summary>
    Friend goIndiLib As VTBase80.CIndicatorLibBase = New VTIndi80.CIndicatorLib
    Friend goCOTData As CCOTData
    Public goOmniScans As GalteRix.COmniScans
    ''' <summary>
    ''' Only the symbol manager is created when the module starts. Every other shared object here is
    ''' Nothing until it is assigned.
    ''' </summary>
    Public goSymbolMgr As CSymbolMgr = New CSymbolMgr
    Public goDataSymbolObject As CSymbol

    ''' <summary>
    ''' VB date literals are written month/day/year.
    ''' </summary>
    Public Const RootDate As Date = #1/1/1970#
    Public Const DEF_DATE As Date = #1/1/1998#
    Public goGraphicalObjects As CGraphicalObjects
    Public goUserInterface As VTBase80.IVTUserInterface

    Friend gbTraceData As Boolean = False
    ''' <summary>
    ''' The trace level comes from the "DebugRealTime" switch in the application configuration. It
    ''' stays Off when that switch is not set.
    ''' </summary>
    Friend gtsDebugRealTime As New System.Diagnostics.TraceSwitch("DebugRealTime", "RealTime Tracing")
    ''' <summary>
    ''' The data requests are traced at the level of the "TraceData" switch (Off when not set).
    ''' </summary>
    Friend goTraceSwitch As New System.Diagnostics.TraceSwitch("TraceData", "Data Request Tracing")
    ''' <summary>
    ''' The prefix of the procedure names that the real-time handlers log.
    ''' </summary>
    Friend Const gksFILE_NAME As String = PROJECT_NAMESPACE & "."
    Friend goSeasonality As CSeasonality
    Friend goSecurity As CSecurity

    Friend Const COTDATABASE As String = "\Database\cot32.otd"
    Friend Const SEASONALITYDATABASE As String = "\Database\season32.otd"
End Module
