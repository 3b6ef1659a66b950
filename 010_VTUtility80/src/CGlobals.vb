Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports VTD80 = VTBase80.modMain

Imports System.Windows.Forms

''' <summary>
''' COM clients find the class by this GUID, so changing it breaks existing registrations.
''' </summary>
<System.Runtime.InteropServices.Guid("316A9533-0AE4-4535-8E22-E94E09402D35")> _
<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None)> _
Public Class CGlobals

    ''' <summary>
    ''' Only GetTestingEnvironment produces these four values, and only OT_Now and UseLastBarOfData
    ''' consume them. A new member needs its own branch in both Select Case blocks; otherwise it
    ''' lands in their Case Else and behaves like the default environment, with the local clock and
    ''' the last bar kept.
    ''' </summary>
    Private Enum enuTestingEnvironment As Integer
        enuTestingEnvironmentDefault = 0
        enuTestingEnvironmentLab = 1
        enuTestingEnvironmentGame = 2
        enuTestingEnvironmentTestProfile = 3
    End Enum

    ''' <summary>
    ''' Current application mode. GetTestingEnvironment compares the global instance's copy with
    ''' ModeGame, ModeBacktest and ModeAnalysis, so this value decides which clock OT_Now uses.
    ''' Until it is assigned it holds the enum's zero value.
    ''' </summary>
    Private mnMode As VTBase80.enuMode
    ''' <summary>
    ''' Stored and returned unchanged through LimitBarsDaily. No range check is applied here, so
    ''' zero or negative values are accepted and any limit must be enforced by the code that reads
    ''' it.
    ''' </summary>
    Private mnLimitBarsDaily As Integer
    ''' <summary>
    ''' GetTestingEnvironment checks this lab flag first. While it is True the lab environment wins
    ''' over any Mode value, so OT_Now returns LabMarketDate and UseLastBarOfData returns False even
    ''' when Mode is ModeGame.
    ''' </summary>
    Private mbLabModeBegin As Boolean
    ''' <summary>
    ''' These display and session flags are plain Boolean stores. They default to False until
    ''' assigned, and nothing in this class reacts when they change.
    ''' </summary>
    Private mbEazyViewEnabled As Boolean
    Private mbSetupColumnPresent As Boolean
    Private mbLeadingIndiColumnPresent As Boolean
    Private mbAllSessions As Boolean
    ''' <summary>
    ''' Simulated current time for the game environment. OT_Now returns it exactly as stored,
    ''' without the trade-period adjustment the fixed-profile branch applies, so any time portion it
    ''' carries reaches callers. Until assigned it holds the Date default, the earliest value a Date
    ''' can represent.
    ''' </summary>
    Private mdGameMarketDate As Date
    ''' <summary>
    ''' Simulated current time for the lab environment, returned verbatim by OT_Now whenever the
    ''' global LabModeBegin is True. It has the same unassigned default as the game date.
    ''' </summary>
    Private mdLabMarketDate As Date
    ''' <summary>
    ''' Holds only the configuration database path as text. The open handle lives separately in
    ''' mdbConfig, and assigning one never updates the other.
    ''' </summary>
    Private msConfigDatabase As String
    Private mbGroupTrader As Boolean
    ''' <summary>
    ''' The single configuration object behind both goIni and goIniVB6. Setting either property
    ''' replaces the reference that both of them return afterwards.
    ''' </summary>
    Private moIni As CIni
    ''' <summary>
    ''' The three DAO handles are stored by reference through gdbProfile, gdbConfig and gdbSymbols.
    ''' This class never opens or closes them, so closing a database remains the job of whoever
    ''' assigned it, and setting a property to Nothing only drops this reference.
    ''' </summary>
    Private mdbProfile As DAO.Database
    Private mdbConfig As DAO.Database
    Private mdbSymbols As DAO.Database
    ''' <summary>
    ''' Directory text returned through SymbolDir. It is not checked for existence or for a trailing
    ''' separator.
    ''' </summary>
    Private msSymbolDir As String
    ''' <summary>
    ''' The two exit flags are independent fields. Setting one never changes the other, and the
    ''' class takes no action of its own when either changes.
    ''' </summary>
    Private mbExit As Boolean
    Private mbExitStarted As Boolean
    Private mnGraphMode As VTBase80.enuPCDGraphMode
    Private msChartTemplate As String
    ''' <summary>
    ''' The module objects are held through VTBase80 interfaces, so any implementation can be
    ''' plugged in. Until assigned they are Nothing, and callers must check for that before using
    ''' them.
    ''' </summary>
    Private moSeasonality As VTBase80.ISeasonalityModuleBase
    Private moMoneyZone As VTBase80.IMoneyZoneModuleBase
    ''' <summary>
    ''' The getter hands out this same SortedList instance, not a copy. Adding or removing entries
    ''' through a reference obtained from gcolProfiles therefore changes the list that every other
    ''' holder sees.
    ''' </summary>
    Private mcolProfiles As SortedList
    Private moPairTrader As VTBase80.IPairTraderModuleBase
    ''' <summary>
    ''' The lab options are stored as given. Nothing here ties LabModeStartDate to
    ''' LabModeEndDataDate, so a start after the end is accepted.
    ''' </summary>
    Private mbLabShowPatterns As Boolean
    Private mbLabmodeDump As Boolean
    Private mdLabModeStartDate As Date
    Private mdLabModeEndDataDate As Date
    Private mbLabModePatternStats As Boolean
    Private mbOmniScans As Boolean
    Private mbOnDemand As Boolean
    ''' <summary>
    ''' OT_Now's fixed-date branch reads the main periodicity and compression from the global
    ''' instance and passes them to CProfile.GetDefaultTP. They should therefore be set before
    ''' OT_Now runs with a fixed-date profile loaded.
    ''' </summary>
    Private mnMainPeriodicity As VTBase80.enuPeriodicity
    Private mnMainCompression As Short
    Private mbGeometryServer As Boolean
    ''' <summary>
    ''' Raw batch flag as last assigned. The BatchDownload getter combines it with the loaded
    ''' profile, so this field and the property can report different values.
    ''' </summary>
    Private mbBatchDownload As Boolean
    Private mbDownloadFLSymbolsOnly As Boolean
    ''' <summary>
    ''' Three separate load/save slots of the same interface type. Each property reads and writes
    ''' only its own field, so assigning one leaves the other two untouched.
    ''' </summary>
    Private moLoadSave As VTBase80.INSLoadSave
    Private moLSNSData As VTBase80.INSLoadSave
    Private moLSCSVData As VTBase80.INSLoadSave
    Private mbTraceData As Boolean
    Private mbBypassDataFilter As Boolean
    Private mnChartSpeed As VTBase80.enuChartSpeed
    ''' <summary>
    ''' Debug statistics are kept as pairs: a run or update count and an accumulated time. The class
    ''' stores them as given and computes no averages, so any total-divided-by-count must first
    ''' check that the count is above zero.
    ''' </summary>
    Private mbDebugStats As Boolean
    Private mnNumRunsSignals As Integer
    Private mdTotalTimeSignals As Double
    Private mnNumRunsPatterns As Integer
    Private mdTotalTimePatterns As Double
    Private mnNumUpdatesFL As Integer
    Private mdTotalTimeUpdateFL As Double
    Private mnNumUpdatesPS As Integer
    Private mdTotalTimeUpdatePS As Double
    Private mnNumAnalysis As Integer
    Private mdTotalTimeAnalysis As Double
    ''' <summary>
    ''' Both SWLive fields are exposed only through read-only properties. They cannot be changed
    ''' through the public surface, and until something inside the class assigns them they stay
    ''' False and Nothing.
    ''' </summary>
    Private mbSWLiveInstalled As Boolean
    Private msSWLivePath As String
    Private moUtility As CUtility
    ''' <summary>
    ''' Bad-ticks filter setting, stored unchecked. Any integer cast to the enum is accepted.
    ''' </summary>
    Private mnBadTicksFilter As VTBase80.enuBadTicksFilter

    ''' <summary>
    ''' Three separate adjustment flags. Each has its own property, and none of them affects the
    ''' others.
    ''' </summary>
    Private mbOmniDataSplitsAdjustment As Boolean
    Private mbOmniDataDividendsAdjustment As Boolean
    Private mbOmniDataDistributionsAdjustment As Boolean

    ''' <summary>
    ''' Option chain update interval, stored with no range check. Zero or negative values pass
    ''' straight through to whatever reads OptionChainUpdateInterval.
    ''' </summary>
    Private mnOptionChainUpdateInterval As Integer
    ''' <summary>
    ''' Stored and returned unchanged. Until assigned it holds the enum's zero value.
    ''' </summary>
    Private mnModelingDataUpdate As VTBase80.enuModelingDataUpdate

#Region "REGION Variables"

    ''' <summary>
    ''' Returns the same literal on every call, so the three list IDs ("0", "1" and "2") act as
    ''' constants. They are strings rather than integers, and comparisons against them are done on
    ''' text.
    ''' </summary>
    Public ReadOnly Property ALL_ANALYZED_LIST_ID() As String
        Get
            Dim sNativeExceptionInfo As String = String.Empty
            Try
                ALL_ANALYZED_LIST_ID = "1"
            Catch ex As System.Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sNativeExceptionInfo)
                VTBase80.modOTError.LogError(ex, VB.Err.Number, VB.Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeExceptionInfo, False)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Fixed list identifier, returned as text on every call. It follows the same
    ''' literal-and-filter pattern as ALL_ANALYZED_LIST_ID.
    ''' </summary>
    Public ReadOnly Property STATIC_SYMBOLS_LIST_ID() As String
        Get
            Dim sNativeExceptionInfo As String = String.Empty
            Try
                STATIC_SYMBOLS_LIST_ID = "0"
            Catch ex As System.Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sNativeExceptionInfo)
                VTBase80.modOTError.LogError(ex, VB.Err.Number, VB.Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeExceptionInfo, False)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Fixed list identifier, returned as text on every call. If an error is swallowed by the
    ''' handler, the property returns Nothing rather than the ID.
    ''' </summary>
    Public ReadOnly Property POSITIONS_LIST_ID() As String
        Get
            Dim sNativeExceptionInfo As String = String.Empty
            Try
                POSITIONS_LIST_ID = "2"
            Catch ex As System.Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sNativeExceptionInfo)
                VTBase80.modOTError.LogError(ex, VB.Err.Number, VB.Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeExceptionInfo, False)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Read by GetTestingEnvironment on every call to OT_Now or UseLastBarOfData through the global
    ''' instance, so a change takes effect immediately, with no cached environment to refresh.
    ''' </summary>
    Public Property Mode() As VTBase80.enuMode
        Get
            Dim sNativeExceptionInfo As String = String.Empty
            Try
                Mode = mnMode
            Catch ex As System.Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sNativeExceptionInfo)
                VTBase80.modOTError.LogError(ex, VB.Err.Number, VB.Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeExceptionInfo, False)
            End Try
        End Get
        Set(ByVal Value As VTBase80.enuMode)
            ' The setter stores the value without a Try and without validation, so any integer
            ' cast to enuMode is accepted. Unlike the getter, an exception raised here would go to
            ' the caller with nothing logged.
            mnMode = Value
        End Set
    End Property

    ''' <summary>
    ''' Maps a data-source name to a one-letter format code by testing its leading text.
    ''' GetDataSourcePath and GetDataSourceID keep their own prefix lists with the same structure,
    ''' so a new source needs a branch in each of the three functions.
    ''' </summary>
    Public Function GetDataSourceFormat(ByVal sDataSource As String) As String

        Dim sNativeExceptionInfo As String = String.Empty
        Try
            ' Tests run top to bottom and the first matching prefix wins, ignoring case under the
            ' current culture. For example, "OMNI feed" and "omnidata" both give "B" and "csv
            ' export" gives "V", while "My CSV" matches nothing because only the start of the
            ' string is tested. A Nothing argument makes StartsWith throw, and that exception goes
            ' through the filter like any other.
            If sDataSource.StartsWith("omni", StringComparison.CurrentCultureIgnoreCase) Then
                GetDataSourceFormat = "B"
            ElseIf sDataSource.StartsWith("Metastock", StringComparison.CurrentCultureIgnoreCase) Then
                GetDataSourceFormat = "M"
            ElseIf sDataSource.StartsWith("AIQ", StringComparison.CurrentCultureIgnoreCase) Then
                GetDataSourceFormat = "A"
            ElseIf sDataSource.StartsWith("Worden", StringComparison.CurrentCultureIgnoreCase) Then
                GetDataSourceFormat = "W"
            ElseIf sDataSource.StartsWith("CSI", StringComparison.CurrentCultureIgnoreCase) Then
                GetDataSourceFormat = "C"
            ElseIf sDataSource.StartsWith("CSV", StringComparison.CurrentCultureIgnoreCase) Then
                GetDataSourceFormat = "V"
            Else
                ' An unrecognized source yields an empty string. A swallowed exception instead
                ' leaves the result as Nothing, so String.IsNullOrEmpty covers both outcomes while
                ' comparing with "" under Option Strict Off also treats Nothing as equal.
                GetDataSourceFormat = ""
            End If
        Catch ex As System.Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sNativeExceptionInfo)
            VTBase80.modOTError.LogError(ex, VB.Err.Number, VB.Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeExceptionInfo, False)
        End Try

    End Function

    ''' <summary>
    ''' Maps a data-source name to a folder-style name using four prefix tests, in the same
    ''' first-match, case-insensitive way. Two of the six prefixes that GetDataSourceFormat
    ''' recognizes are not tested here, so those sources get a format letter but an empty path. For
    ''' example, "csv export" gives "CSV".
    ''' </summary>
    Public Function GetDataSourcePath(ByVal sDataSource As String) As String

        Dim sNativeExceptionInfo As String = String.Empty
        Try
            If sDataSource.StartsWith("omni", StringComparison.CurrentCultureIgnoreCase) Then
                GetDataSourcePath = "OMNIDATA"
            ElseIf sDataSource.StartsWith("AIQ", StringComparison.CurrentCultureIgnoreCase) Then
                GetDataSourcePath = "AIQ 32"
            ElseIf sDataSource.StartsWith("Worden", StringComparison.CurrentCultureIgnoreCase) Then
                GetDataSourcePath = "TC2000 V4"
            ElseIf sDataSource.StartsWith("CSV", StringComparison.CurrentCultureIgnoreCase) Then
                GetDataSourcePath = "CSV"
            Else
                ' Empty result for unknown sources, including the two prefixes that only
                ' GetDataSourceFormat knows. Callers that build a path from it should test for
                ' empty first.
                GetDataSourcePath = ""
            End If
        Catch ex As System.Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sNativeExceptionInfo)
            VTBase80.modOTError.LogError(ex, VB.Err.Number, VB.Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeExceptionInfo, False)
        End Try

    End Function

    ''' <summary>
    ''' Maps a data-source name to a fixed integer code using the same four prefixes, in the same
    ''' order, as GetDataSourcePath. For example, "omni feed" gives 1010 and "Unknown" gives 0. A
    ''' swallowed exception also leaves 0, so callers cannot tell a failure from an unrecognized
    ''' name.
    ''' </summary>
    Public Function GetDataSourceID(ByVal sDataSource As String) As Integer

        Dim sNativeExceptionInfo As String = String.Empty
        Try
            If sDataSource.StartsWith("omni", StringComparison.CurrentCultureIgnoreCase) Then
                GetDataSourceID = 1010
            ElseIf sDataSource.StartsWith("AIQ", StringComparison.CurrentCultureIgnoreCase) Then
                GetDataSourceID = 1002
            ElseIf sDataSource.StartsWith("Worden", StringComparison.CurrentCultureIgnoreCase) Then
                GetDataSourceID = 1001
            ElseIf sDataSource.StartsWith("CSV", StringComparison.CurrentCultureIgnoreCase) Then
                GetDataSourceID = 1003
            Else
                ' Zero is the "no match" code. Keeping it out of the recognized codes lets callers
                ' test for it directly.
                GetDataSourceID = 0
            End If
        Catch ex As System.Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sNativeExceptionInfo)
            VTBase80.modOTError.LogError(ex, VB.Err.Number, VB.Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeExceptionInfo, False)
        End Try

    End Function

    ''' <summary>
    ''' Plain Integer store with no clamping. The value a caller sets is the value the next caller
    ''' reads.
    ''' </summary>
    Public Property LimitBarsDaily() As Integer
        Get
            Dim sNativeExceptionInfo As String = String.Empty
            Try
                LimitBarsDaily = mnLimitBarsDaily
            Catch ex As System.Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sNativeExceptionInfo)
                VTBase80.modOTError.LogError(ex, VB.Err.Number, VB.Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeExceptionInfo, False)
            End Try
        End Get
        Set(ByVal Value As Integer)
            mnLimitBarsDaily = Value
        End Set
    End Property

    ''' <summary>
    ''' Enum store with no validation. Until assigned it holds the enum's zero value.
    ''' </summary>
    Public Property ChartSpeed() As VTBase80.enuChartSpeed
        Get
            Dim sNativeExceptionInfo As String = String.Empty
            Try
                ChartSpeed = mnChartSpeed
            Catch ex As System.Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sNativeExceptionInfo)
                VTBase80.modOTError.LogError(ex, VB.Err.Number, VB.Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeExceptionInfo, False)
            End Try
        End Get
        Set(ByVal Value As VTBase80.enuChartSpeed)
            mnChartSpeed = Value
        End Set
    End Property

    ''' <summary>
    ''' Setting this to True switches OT_Now and UseLastBarOfData into lab behaviour on their next
    ''' call, as long as this is the global instance, because GetTestingEnvironment reads the flag
    ''' every time.
    ''' </summary>
    Public Property LabModeBegin() As Boolean
        Get
            Dim sNativeExceptionInfo As String = String.Empty
            Try
                LabModeBegin = mbLabModeBegin
            Catch ex As System.Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sNativeExceptionInfo)
                VTBase80.modOTError.LogError(ex, VB.Err.Number, VB.Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeExceptionInfo, False)
            End Try
        End Get
        Set(ByVal Value As Boolean)
            mbLabModeBegin = Value
        End Set
    End Property

    ''' <summary>
    ''' Boolean flag stored as given. It has no effect on the time or environment logic in this
    ''' class.
    ''' </summary>
    Public Property EazyViewEnabled() As Boolean
        Get
            Dim sNativeExceptionInfo As String = String.Empty
            Try
                EazyViewEnabled = mbEazyViewEnabled
            Catch ex As System.Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sNativeExceptionInfo)
                VTBase80.modOTError.LogError(ex, VB.Err.Number, VB.Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeExceptionInfo, False)
            End Try
        End Get
        Set(ByVal Value As Boolean)
            mbEazyViewEnabled = Value
        End Set
    End Property

    ''' <summary>
    ''' Records whether the setup column is present. It is stored as given, and nothing in this
    ''' class reads it back.
    ''' </summary>
    Public Property SetupColumnPresent() As Boolean
        Get
            Dim sNativeExceptionInfo As String = String.Empty
            Try
                SetupColumnPresent = mbSetupColumnPresent
            Catch ex As System.Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sNativeExceptionInfo)
                VTBase80.modOTError.LogError(ex, VB.Err.Number, VB.Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeExceptionInfo, False)
            End Try
        End Get
        Set(ByVal Value As Boolean)
            mbSetupColumnPresent = Value
        End Set
    End Property

    ''' <summary>
    ''' The property name differs from its field name (mbLeadingIndiColumnPresent), so a search for
    ''' one will not find the other.
    ''' </summary>
    Public Property LeadingIndicatorColumnPresent() As Boolean
        Get
            Dim sNativeExceptionInfo As String = String.Empty
            Try
                LeadingIndicatorColumnPresent = mbLeadingIndiColumnPresent
            Catch ex As System.Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sNativeExceptionInfo)
                VTBase80.modOTError.LogError(ex, VB.Err.Number, VB.Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeExceptionInfo, False)
            End Try
        End Get
        Set(ByVal Value As Boolean)
            mbLeadingIndiColumnPresent = Value
        End Set
    End Property

    ''' <summary>
    ''' Boolean session flag stored as given. It defaults to False until assigned.
    ''' </summary>
    Public Property AllSessions() As Boolean
        Get
            Dim sNativeExceptionInfo As String = String.Empty
            Try
                AllSessions = mbAllSessions
            Catch ex As System.Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sNativeExceptionInfo)
                VTBase80.modOTError.LogError(ex, VB.Err.Number, VB.Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeExceptionInfo, False)
            End Try
        End Get
        Set(ByVal Value As Boolean)
            mbAllSessions = Value
        End Set
    End Property

    ''' <summary>
    ''' The property is named in the singular while its field is plural
    ''' (mbOmniDataSplitsAdjustment). Code that refers to it must use the property spelling.
    ''' </summary>
    Public Property OmniDataSplitAdjustment() As Boolean
        Get
            Dim sNativeExceptionInfo As String = String.Empty
            Try
                OmniDataSplitAdjustment = mbOmniDataSplitsAdjustment
            Catch ex As System.Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sNativeExceptionInfo)
                VTBase80.modOTError.LogError(ex, VB.Err.Number, VB.Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeExceptionInfo, False)
            End Try
        End Get
        Set(ByVal Value As Boolean)
            mbOmniDataSplitsAdjustment = Value
        End Set
    End Property

    ''' <summary>
    ''' Stored independently of the splits and distributions flags. Changing it never alters them.
    ''' </summary>
    Public Property OmniDataDividendsAdjustment() As Boolean
        Get
            Dim sNativeExceptionInfo As String = String.Empty
            Try
                OmniDataDividendsAdjustment = mbOmniDataDividendsAdjustment
            Catch ex As System.Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sNativeExceptionInfo)
                VTBase80.modOTError.LogError(ex, VB.Err.Number, VB.Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeExceptionInfo, False)
            End Try
        End Get
        Set(ByVal Value As Boolean)
            mbOmniDataDividendsAdjustment = Value
        End Set
    End Property

    ''' <summary>
    ''' The third adjustment flag. Like the other two, it is a plain store with no cross-checks.
    ''' </summary>
    Public Property OmniDataDistributionsAdjustment() As Boolean
        Get
            Dim sNativeExceptionInfo As String = String.Empty
            Try
                OmniDataDistributionsAdjustment = mbOmniDataDistributionsAdjustment
            Catch ex As System.Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sNativeExceptionInfo)
                VTBase80.modOTError.LogError(ex, VB.Err.Number, VB.Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeExceptionInfo, False)
            End Try
        End Get
        Set(ByVal Value As Boolean)
            mbOmniDataDistributionsAdjustment = Value
        End Set
    End Property

    ''' <summary>
    ''' The setter parameter is named nValue, but the behaviour is the same as the other setters: a
    ''' direct store with no validation.
    ''' </summary>
    Public Property BadTicksFilter() As VTBase80.enuBadTicksFilter
        Get
            Dim sNativeExceptionInfo As String = String.Empty
            Try
                BadTicksFilter = mnBadTicksFilter
            Catch ex As System.Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sNativeExceptionInfo)
                VTBase80.modOTError.LogError(ex, VB.Err.Number, VB.Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeExceptionInfo, False)
            End Try
        End Get
        Set(ByVal nValue As VTBase80.enuBadTicksFilter)
            mnBadTicksFilter = nValue
        End Set
    End Property

    ''' <summary>
    ''' OT_Now returns this value directly while Mode is ModeGame and lab mode is off, so assigning
    ''' it moves the application's notion of "now" at once.
    ''' </summary>
    Public Property GameMarketDate() As Date
        Get
            Dim sNativeExceptionInfo As String = String.Empty
            Try
                GameMarketDate = mdGameMarketDate
            Catch ex As System.Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sNativeExceptionInfo)
                VTBase80.modOTError.LogError(ex, VB.Err.Number, VB.Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeExceptionInfo, False)
            End Try
        End Get
        Set(ByVal Value As Date)
            mdGameMarketDate = Value
        End Set
    End Property

    ''' <summary>
    ''' OT_Now returns this value directly while the global LabModeBegin is True, regardless of
    ''' Mode.
    ''' </summary>
    Public Property LabMarketDate() As Date
        Get
            Dim sNativeExceptionInfo As String = String.Empty
            Try
                LabMarketDate = mdLabMarketDate
            Catch ex As System.Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sNativeExceptionInfo)
                VTBase80.modOTError.LogError(ex, VB.Err.Number, VB.Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeExceptionInfo, False)
            End Try
        End Get
        Set(ByVal Value As Date)
            mdLabMarketDate = Value
        End Set
    End Property

    ''' <summary>
    ''' Path text only. Assigning it does not open, close or replace the handle exposed by
    ''' gdbConfig.
    ''' </summary>
    Public Property ConfigDatabasePath() As String
        Get
            Dim sNativeExceptionInfo As String = String.Empty
            Try
                ConfigDatabasePath = msConfigDatabase
            Catch ex As System.Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sNativeExceptionInfo)
                VTBase80.modOTError.LogError(ex, VB.Err.Number, VB.Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeExceptionInfo, False)
            End Try
        End Get
        Set(ByVal Value As String)
            msConfigDatabase = Value
        End Set
    End Property

    ''' <summary>
    ''' Returns the stored DAO handle by reference. Assigning Nothing through the setter forgets the
    ''' reference but does not close the database.
    ''' </summary>
    <CLSCompliant(False)> _
    Public Property gdbProfile() As DAO.Database
        Get
            Dim sNativeExceptionInfo As String = String.Empty
            Try
                gdbProfile = mdbProfile
            Catch ex As System.Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sNativeExceptionInfo)
                VTBase80.modOTError.LogError(ex, VB.Err.Number, VB.Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeExceptionInfo, False)
            End Try
        End Get
        Set(ByVal Value As DAO.Database)
            mdbProfile = Value
        End Set
    End Property

    ''' <summary>
    ''' Separate from ConfigDatabasePath. Keeping the two consistent is the responsibility of the
    ''' code that assigns them.
    ''' </summary>
    <CLSCompliant(False)> _
    Public Property gdbConfig() As DAO.Database
        Get
            Dim sNativeExceptionInfo As String = String.Empty
            Try
                gdbConfig = mdbConfig
            Catch ex As System.Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sNativeExceptionInfo)
                VTBase80.modOTError.LogError(ex, VB.Err.Number, VB.Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeExceptionInfo, False)
            End Try
        End Get
        Set(ByVal Value As DAO.Database)
            mdbConfig = Value
        End Set
    End Property

    ''' <summary>
    ''' Boolean flag stored as given. It defaults to False until assigned.
    ''' </summary>
    Public Property GroupTrader() As Boolean
        Get
            Dim sNativeExceptionInfo As String = String.Empty
            Try
                GroupTrader = mbGroupTrader
            Catch ex As System.Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sNativeExceptionInfo)
                VTBase80.modOTError.LogError(ex, VB.Err.Number, VB.Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeExceptionInfo, False)
            End Try
        End Get
        Set(ByVal Value As Boolean)
            mbGroupTrader = Value
        End Set
    End Property

    ''' <summary>
    ''' Exit request flag. The class only records it; any shutdown logic lives in the code that
    ''' reads it.
    ''' </summary>
    Public Property gbExit() As Boolean
        Get
            Dim sNativeExceptionInfo As String = String.Empty
            Try
                gbExit = mbExit
            Catch ex As System.Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sNativeExceptionInfo)
                VTBase80.modOTError.LogError(ex, VB.Err.Number, VB.Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeExceptionInfo, False)
            End Try
        End Get
        Set(ByVal Value As Boolean)
            mbExit = Value
        End Set
    End Property

    ''' <summary>
    ''' Independent of gbExit. Each flag must be set explicitly, because neither setter touches the
    ''' other field.
    ''' </summary>
    Public Property ExitStarted() As Boolean
        Get
            Dim sNativeExceptionInfo As String = String.Empty
            Try
                ExitStarted = mbExitStarted
            Catch ex As System.Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sNativeExceptionInfo)
                VTBase80.modOTError.LogError(ex, VB.Err.Number, VB.Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeExceptionInfo, False)
            End Try
        End Get
        Set(ByVal Value As Boolean)
            mbExitStarted = Value
        End Set
    End Property

    ''' <summary>
    ''' Lab option stored as given. It does not itself switch lab mode on, since that is controlled
    ''' only by LabModeBegin.
    ''' </summary>
    Public Property LabShowPatterns() As Boolean
        Get
            Dim sNativeExceptionInfo As String = String.Empty
            Try
                LabShowPatterns = mbLabShowPatterns
            Catch ex As System.Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sNativeExceptionInfo)
                VTBase80.modOTError.LogError(ex, VB.Err.Number, VB.Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeExceptionInfo, False)
            End Try
        End Get
        Set(ByVal Value As Boolean)
            mbLabShowPatterns = Value
        End Set
    End Property

    ''' <summary>
    ''' Lab dump flag stored as given. It has no effect on GetTestingEnvironment.
    ''' </summary>
    Public Property LabmodeDump() As Boolean
        Get
            Dim sNativeExceptionInfo As String = String.Empty
            Try
                LabmodeDump = mbLabmodeDump
            Catch ex As System.Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sNativeExceptionInfo)
                VTBase80.modOTError.LogError(ex, VB.Err.Number, VB.Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeExceptionInfo, False)
            End Try
        End Get
        Set(ByVal Value As Boolean)
            mbLabmodeDump = Value
        End Set
    End Property

    ''' <summary>
    ''' Start date stored as given. No ordering against LabModeEndDataDate is enforced here.
    ''' </summary>
    Public Property LabModeStartDate() As Date
        Get
            Dim sNativeExceptionInfo As String = String.Empty
            Try
                LabModeStartDate = mdLabModeStartDate
            Catch ex As System.Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sNativeExceptionInfo)
                VTBase80.modOTError.LogError(ex, VB.Err.Number, VB.Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeExceptionInfo, False)
            End Try
        End Get
        Set(ByVal Value As Date)
            mdLabModeStartDate = Value
        End Set
    End Property

    ''' <summary>
    ''' End date stored as given. OT_Now uses LabMarketDate instead, so this value does not change
    ''' the lab clock.
    ''' </summary>
    Public Property LabModeEndDataDate() As Date
        Get
            Dim sNativeExceptionInfo As String = String.Empty
            Try
                LabModeEndDataDate = mdLabModeEndDataDate
            Catch ex As System.Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sNativeExceptionInfo)
                VTBase80.modOTError.LogError(ex, VB.Err.Number, VB.Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeExceptionInfo, False)
            End Try
        End Get
        Set(ByVal Value As Date)
            mdLabModeEndDataDate = Value
        End Set
    End Property

    ''' <summary>
    ''' Lab statistics flag stored as given. It defaults to False until assigned.
    ''' </summary>
    Public Property LabModePatternStats() As Boolean
        Get
            Dim sNativeExceptionInfo As String = String.Empty
            Try
                LabModePatternStats = mbLabModePatternStats
            Catch ex As System.Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sNativeExceptionInfo)
                VTBase80.modOTError.LogError(ex, VB.Err.Number, VB.Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeExceptionInfo, False)
            End Try
        End Get
        Set(ByVal Value As Boolean)
            mbLabModePatternStats = Value
        End Set
    End Property

    ''' <summary>
    ''' Boolean flag stored as given. It defaults to False until assigned.
    ''' </summary>
    Public Property OmniScans() As Boolean
        Get
            Dim sNativeExceptionInfo As String = String.Empty
            Try
                OmniScans = mbOmniScans
            Catch ex As System.Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sNativeExceptionInfo)
                VTBase80.modOTError.LogError(ex, VB.Err.Number, VB.Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeExceptionInfo, False)
            End Try
        End Get
        Set(ByVal Value As Boolean)
            mbOmniScans = Value
        End Set
    End Property

    ''' <summary>
    ''' Boolean flag stored as given. It defaults to False until assigned.
    ''' </summary>
    Public Property OnDemand() As Boolean
        Get
            Dim sNativeExceptionInfo As String = String.Empty
            Try
                OnDemand = mbOnDemand
            Catch ex As System.Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sNativeExceptionInfo)
                VTBase80.modOTError.LogError(ex, VB.Err.Number, VB.Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeExceptionInfo, False)
            End Try
        End Get
        Set(ByVal Value As Boolean)
            mbOnDemand = Value
        End Set
    End Property

    ''' <summary>
    ''' Combined with MainCompression in OT_Now's fixed-date branch to choose the default trading
    ''' period that MakeTradeDate applies.
    ''' </summary>
    Public Property MainPeriodicity() As VTBase80.enuPeriodicity
        Get
            Dim sNativeExceptionInfo As String = String.Empty
            Try
                MainPeriodicity = mnMainPeriodicity
            Catch ex As System.Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sNativeExceptionInfo)
                VTBase80.modOTError.LogError(ex, VB.Err.Number, VB.Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeExceptionInfo, False)
            End Try
        End Get
        Set(ByVal Value As VTBase80.enuPeriodicity)
            mnMainPeriodicity = Value
        End Set
    End Property

    ''' <summary>
    ''' The property is typed Short. Under Option Strict Off, a caller assigning an Integer above
    ''' 32767 or below -32768 gets an OverflowException at the assignment, outside this property's
    ''' Try.
    ''' </summary>
    Public Property MainCompression() As Short
        Get
            Dim sNativeExceptionInfo As String = String.Empty
            Try
                MainCompression = mnMainCompression
            Catch ex As System.Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sNativeExceptionInfo)
                VTBase80.modOTError.LogError(ex, VB.Err.Number, VB.Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeExceptionInfo, False)
            End Try
        End Get
        Set(ByVal Value As Short)
            mnMainCompression = Value
        End Set
    End Property

    ''' <summary>
    ''' Directory string stored as given. It is separate from gdbSymbols, and changing one does not
    ''' update the other.
    ''' </summary>
    Public Property SymbolDir() As String
        Get
            Dim sNativeExceptionInfo As String = String.Empty
            Try
                SymbolDir = msSymbolDir
            Catch ex As System.Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sNativeExceptionInfo)
                VTBase80.modOTError.LogError(ex, VB.Err.Number, VB.Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeExceptionInfo, False)
            End Try
        End Get
        Set(ByVal Value As String)
            msSymbolDir = Value
        End Set
    End Property

    ''' <summary>
    ''' Stored DAO handle. The getter returns the same reference every time, and the setter never
    ''' closes a handle it replaces.
    ''' </summary>
    <CLSCompliant(False)> _
    Public Property gdbSymbols() As DAO.Database
        Get
            Dim sNativeExceptionInfo As String = String.Empty
            Try
                gdbSymbols = mdbSymbols
            Catch ex As System.Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sNativeExceptionInfo)
                VTBase80.modOTError.LogError(ex, VB.Err.Number, VB.Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeExceptionInfo, False)
            End Try
        End Get
        Set(ByVal Value As DAO.Database)
            mdbSymbols = Value
        End Set
    End Property

    ''' <summary>
    ''' Returns the shared SortedList itself. Callers that iterate it while another caller modifies
    ''' it get the usual SortedList enumeration exception.
    ''' </summary>
    Public Property gcolProfiles() As SortedList
        Get
            Dim sNativeExceptionInfo As String = String.Empty
            Try
                gcolProfiles = mcolProfiles
            Catch ex As System.Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sNativeExceptionInfo)
                VTBase80.modOTError.LogError(ex, VB.Err.Number, VB.Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeExceptionInfo, False)
            End Try
        End Get
        Set(ByVal Value As SortedList)
            mcolProfiles = Value
        End Set
    End Property

    ''' <summary>
    ''' Holds no field of its own: both accessors forward to VTD80.goMouse, so a value set here is
    ''' the same one module code reads. The Obsolete attribute makes .NET callers get a compiler
    ''' warning.
    ''' </summary>
    <Obsolete("Use goMouse directly!")> Public Property goMouseVB6() As CBusy
        Get
            Dim sNativeExceptionInfo As String = String.Empty
            Try
                goMouseVB6 = VTD80.goMouse
            Catch ex As System.Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sNativeExceptionInfo)
                VTBase80.modOTError.LogError(ex, VB.Err.Number, VB.Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeExceptionInfo, False)
            End Try
        End Get
        Set(ByVal Value As CBusy)
            VTD80.goMouse = Value
        End Set
    End Property

    ''' <summary>
    ''' Very ugly to have to cast the INSINI interface only available in VTBase80 assembly, 
    ''' but it's for VB6 compatibility so the unmanaged VB6 part of the program still can 
    ''' access the one single source of configuration values (at runtime) regardless in which 
    ''' assembly the value was actually set. Cannot use INSINI directly in CGlobals because VTBase80 can't
    ''' reference this assembly (circular reference), so anywhere in .Net code the direct access is through
    ''' the CIni implementation instance goIniImpl.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property goIni() As CIni
        Get
            Dim sNativeExceptionInfo As String = String.Empty
            Try
                ' Returns the shared CIni instance, which goIniVB6 also exposes under its
                ' interface type.
                goIni = moIni
            Catch ex As System.Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sNativeExceptionInfo)
                VTBase80.modOTError.LogError(ex, VB.Err.Number, VB.Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeExceptionInfo, False)
            End Try
        End Get
        Set(ByVal nValue As CIni)
            ' Replaces the single configuration object for both goIni and goIniVB6.
            moIni = nValue
        End Set
    End Property

    <Obsolete("Please use goIni / CIni")> _
    Public Property goIniVB6() As VTBase80.INSINI
        Get
            Dim sNativeExceptionInfo As String = String.Empty
            Try
                ' Hands out the same moIni object typed as VTBase80.INSINI. With Option Strict Off
                ' the conversion is checked as it runs, and a failure there goes through the
                ' getter's filter.
                goIniVB6 = moIni
            Catch ex As System.Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sNativeExceptionInfo)
                VTBase80.modOTError.LogError(ex, VB.Err.Number, VB.Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeExceptionInfo, False)
            End Try
        End Get
        Set(ByVal nValue As VTBase80.INSINI)
            ' Storing an INSINI into the CIni field is a narrowing conversion that Option Strict
            ' Off accepts at compile time. At run time the object must actually be a CIni,
            ' otherwise InvalidCastException reaches the caller, because this setter has no Try.
            ' Nothing is accepted.
            moIni = nValue
        End Set
    End Property

    Public Property goSeasonalityModule() As VTBase80.ISeasonalityModuleBase
        Get
            Dim sNativeExceptionInfo As String = String.Empty
            Try
                ' Returns the stored interface reference, or Nothing if no seasonality module has
                ' been assigned.
                goSeasonalityModule = moSeasonality
            Catch ex As System.Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sNativeExceptionInfo)
                VTBase80.modOTError.LogError(ex, VB.Err.Number, VB.Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeExceptionInfo, False)
            End Try
        End Get
        Set(ByVal Value As VTBase80.ISeasonalityModuleBase)
            moSeasonality = Value
        End Set
    End Property

    Public Property goMoneyZoneModule() As VTBase80.IMoneyZoneModuleBase
        Get
            Dim sNativeExceptionInfo As String = String.Empty
            Try
                ' Returns the stored interface reference, or Nothing if no module has been
                ' assigned.
                goMoneyZoneModule = moMoneyZone
            Catch ex As System.Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sNativeExceptionInfo)
                VTBase80.modOTError.LogError(ex, VB.Err.Number, VB.Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeExceptionInfo, False)
            End Try
        End Get
        Set(ByVal Value As VTBase80.IMoneyZoneModuleBase)
            moMoneyZone = Value
        End Set
    End Property

    Public Property goPairTraderModule() As VTBase80.IPairTraderModuleBase
        Get
            Dim sNativeExceptionInfo As String = String.Empty
            Try
                ' Returns the stored interface reference, or Nothing if no module has been
                ' assigned.
                goPairTraderModule = moPairTrader
            Catch ex As System.Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sNativeExceptionInfo)
                VTBase80.modOTError.LogError(ex, VB.Err.Number, VB.Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeExceptionInfo, False)
            End Try
        End Get
        Set(ByVal Value As VTBase80.IPairTraderModuleBase)
            moPairTrader = Value
        End Set
    End Property

    Public Property goOmniDataDownload() As VTBase80.IOmniDataDownload
        Get
            Dim sNativeExceptionInfo As String = String.Empty
            Try
                ' No copy is kept here: both accessors forward to
                ' modUtilityMain.goOmniDataDownload, so .NET code reading the module field and
                ' callers using this property always see the same object.
                goOmniDataDownload = modUtilityMain.goOmniDataDownload
            Catch ex As System.Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sNativeExceptionInfo)
                VTBase80.modOTError.LogError(ex, VB.Err.Number, VB.Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeExceptionInfo, False)
            End Try
        End Get
        Set(ByVal Value As VTBase80.IOmniDataDownload)
            modUtilityMain.goOmniDataDownload = Value
        End Set
    End Property

    Public Property goOmniDataBatchDownload() As VTBase80.IOmniDataBatchDownload
        Get
            Dim sNativeExceptionInfo As String = String.Empty
            Try
                ' Forwards to modUtilityMain.goOmniDataBatchDownload, which is a separate object
                ' from the single-download one above.
                goOmniDataBatchDownload = modUtilityMain.goOmniDataBatchDownload
            Catch ex As System.Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sNativeExceptionInfo)
                VTBase80.modOTError.LogError(ex, VB.Err.Number, VB.Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeExceptionInfo, False)
            End Try
        End Get
        Set(ByVal Value As VTBase80.IOmniDataBatchDownload)
            modUtilityMain.goOmniDataBatchDownload = Value
        End Set
    End Property

    Public Property goOptionsDataManager() As VTBase80.IOptionsDataManager
        Get
            Dim sNativeExceptionInfo As String = String.Empty
            Try
                ' Forwards to modUtilityMain.goOptionsDataManager. Assigning through this property
                ' replaces the module variable for all users.
                goOptionsDataManager = modUtilityMain.goOptionsDataManager
            Catch ex As System.Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sNativeExceptionInfo)
                VTBase80.modOTError.LogError(ex, VB.Err.Number, VB.Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeExceptionInfo, False)
            End Try
        End Get
        Set(ByVal Value As VTBase80.IOptionsDataManager)
            modUtilityMain.goOptionsDataManager = Value
        End Set
    End Property

    ''' <summary>
    ''' Boolean flag stored as given. It defaults to False until assigned.
    ''' </summary>
    Public Property TraceData() As Boolean
        Get
            Dim sNativeExceptionInfo As String = String.Empty
            Try
                TraceData = mbTraceData
            Catch ex As System.Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sNativeExceptionInfo)
                VTBase80.modOTError.LogError(ex, VB.Err.Number, VB.Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeExceptionInfo, False)
            End Try
        End Get
        Set(ByVal Value As Boolean)
            mbTraceData = Value
        End Set
    End Property

    ''' <summary>
    ''' Boolean flag stored as given. Nothing in this class consults it.
    ''' </summary>
    Public Property BypassDataFilter() As Boolean
        Get
            Dim sNativeExceptionInfo As String = String.Empty
            Try
                BypassDataFilter = mbBypassDataFilter
            Catch ex As System.Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sNativeExceptionInfo)
                VTBase80.modOTError.LogError(ex, VB.Err.Number, VB.Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeExceptionInfo, False)
            End Try
        End Get
        Set(ByVal Value As Boolean)
            mbBypassDataFilter = Value
        End Set
    End Property

    ''' <summary>
    ''' Boolean flag stored as given. The counters below are plain stores that change only when a
    ''' caller assigns them, whatever this flag holds.
    ''' </summary>
    Public Property DebugStats() As Boolean
        Get
            Dim sNativeExceptionInfo As String = String.Empty
            Try
                DebugStats = mbDebugStats
            Catch ex As System.Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sNativeExceptionInfo)
                VTBase80.modOTError.LogError(ex, VB.Err.Number, VB.Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeExceptionInfo, False)
            End Try
        End Get
        Set(ByVal Value As Boolean)
            mbDebugStats = Value
        End Set
    End Property

    ''' <summary>
    ''' Count half of the signals pair. Updating it is a read, add and write done by the caller
    ''' through two property calls with no lock, so concurrent updates can lose increments.
    ''' </summary>
    Public Property NumRunsSignals() As Integer
        Get
            Dim sNativeExceptionInfo As String = String.Empty
            Try
                NumRunsSignals = mnNumRunsSignals
            Catch ex As System.Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sNativeExceptionInfo)
                VTBase80.modOTError.LogError(ex, VB.Err.Number, VB.Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeExceptionInfo, False)
            End Try
        End Get
        Set(ByVal Value As Integer)
            mnNumRunsSignals = Value
        End Set
    End Property

    ''' <summary>
    ''' Accumulated time for signal runs, to be divided by NumRunsSignals. For example, 4 runs with
    ''' a total of 10 give 2.5 per run; with 0 runs the division yields Infinity or NaN for a
    ''' Double.
    ''' </summary>
    Public Property TotalTimeSignals() As Double
        Get
            Dim sNativeExceptionInfo As String = String.Empty
            Try
                TotalTimeSignals = mdTotalTimeSignals
            Catch ex As System.Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sNativeExceptionInfo)
                VTBase80.modOTError.LogError(ex, VB.Err.Number, VB.Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeExceptionInfo, False)
            End Try
        End Get
        Set(ByVal Value As Double)
            mdTotalTimeSignals = Value
        End Set
    End Property

    ''' <summary>
    ''' Count half of the patterns pair. It is replaced wholesale on each set.
    ''' </summary>
    Public Property NumRunsPatterns() As Integer
        Get
            Dim sNativeExceptionInfo As String = String.Empty
            Try
                NumRunsPatterns = mnNumRunsPatterns
            Catch ex As System.Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sNativeExceptionInfo)
                VTBase80.modOTError.LogError(ex, VB.Err.Number, VB.Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeExceptionInfo, False)
            End Try
        End Get
        Set(ByVal Value As Integer)
            mnNumRunsPatterns = Value
        End Set
    End Property

    ''' <summary>
    ''' Accumulated time for pattern runs. The average is TotalTimePatterns / NumRunsPatterns, valid
    ''' only when the count is above zero.
    ''' </summary>
    Public Property TotalTimePatterns() As Double
        Get
            Dim sNativeExceptionInfo As String = String.Empty
            Try
                TotalTimePatterns = mdTotalTimePatterns
            Catch ex As System.Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sNativeExceptionInfo)
                VTBase80.modOTError.LogError(ex, VB.Err.Number, VB.Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeExceptionInfo, False)
            End Try
        End Get
        Set(ByVal Value As Double)
            mdTotalTimePatterns = Value
        End Set
    End Property

    ''' <summary>
    ''' Count of the updates tracked with TotalTimeUpdateFL. It is a plain Integer store.
    ''' </summary>
    Public Property NumUpdatesFL() As Integer
        Get
            Dim sNativeExceptionInfo As String = String.Empty
            Try
                NumUpdatesFL = mnNumUpdatesFL
            Catch ex As System.Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sNativeExceptionInfo)
                VTBase80.modOTError.LogError(ex, VB.Err.Number, VB.Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeExceptionInfo, False)
            End Try
        End Get
        Set(ByVal Value As Integer)
            mnNumUpdatesFL = Value
        End Set
    End Property

    ''' <summary>
    ''' Accumulated time matching NumUpdatesFL. It is stored as given and never reset by the class.
    ''' </summary>
    Public Property TotalTimeUpdateFL() As Double
        Get
            Dim sNativeExceptionInfo As String = String.Empty
            Try
                TotalTimeUpdateFL = mdTotalTimeUpdateFL
            Catch ex As System.Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sNativeExceptionInfo)
                VTBase80.modOTError.LogError(ex, VB.Err.Number, VB.Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeExceptionInfo, False)
            End Try
        End Get
        Set(ByVal Value As Double)
            mdTotalTimeUpdateFL = Value
        End Set
    End Property

    ''' <summary>
    ''' Count of the updates tracked with TotalTimeUpdatePS. It is a plain Integer store.
    ''' </summary>
    Public Property NumUpdatesPS() As Integer
        Get
            Dim sNativeExceptionInfo As String = String.Empty
            Try
                NumUpdatesPS = mnNumUpdatesPS
            Catch ex As System.Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sNativeExceptionInfo)
                VTBase80.modOTError.LogError(ex, VB.Err.Number, VB.Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeExceptionInfo, False)
            End Try
        End Get
        Set(ByVal Value As Integer)
            mnNumUpdatesPS = Value
        End Set
    End Property

    ''' <summary>
    ''' Accumulated time matching NumUpdatesPS. It is stored as given and never reset by the class.
    ''' </summary>
    Public Property TotalTimeUpdatePS() As Double
        Get
            Dim sNativeExceptionInfo As String = String.Empty
            Try
                TotalTimeUpdatePS = mdTotalTimeUpdatePS
            Catch ex As System.Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sNativeExceptionInfo)
                VTBase80.modOTError.LogError(ex, VB.Err.Number, VB.Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeExceptionInfo, False)
            End Try
        End Get
        Set(ByVal Value As Double)
            mdTotalTimeUpdatePS = Value
        End Set
    End Property

    ''' <summary>
    ''' Count of analysis runs. It pairs with TotalTimeAnalysis the same way as the other counters.
    ''' </summary>
    Public Property NumAnalysis() As Integer
        Get
            Dim sNativeExceptionInfo As String = String.Empty
            Try
                NumAnalysis = mnNumAnalysis
            Catch ex As System.Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sNativeExceptionInfo)
                VTBase80.modOTError.LogError(ex, VB.Err.Number, VB.Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeExceptionInfo, False)
            End Try
        End Get
        Set(ByVal Value As Integer)
            mnNumAnalysis = Value
        End Set
    End Property

    ''' <summary>
    ''' Accumulated analysis time. For example, 3 analyses with a total of 9 average 3 each.
    ''' </summary>
    Public Property TotalTimeAnalysis() As Double
        Get
            Dim sNativeExceptionInfo As String = String.Empty
            Try
                TotalTimeAnalysis = mdTotalTimeAnalysis
            Catch ex As System.Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sNativeExceptionInfo)
                VTBase80.modOTError.LogError(ex, VB.Err.Number, VB.Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeExceptionInfo, False)
            End Try
        End Get
        Set(ByVal Value As Double)
            mdTotalTimeAnalysis = Value
        End Set
    End Property


    ''' <summary>
    ''' The getter does not simply echo the stored flag: while a profile is loaded, the result is
    ''' the stored flag And the profile's IsEODProfile. For example, after setting True with a
    ''' non-EOD profile loaded, the getter reads False; with no profile loaded it reads True.
    ''' </summary>
    Public Property BatchDownload() As Boolean
        Get
            Dim sNativeExceptionInfo As String = String.Empty
            Try
                If Not modUtilityMain.goProfile Is Nothing Then
                    ' AndAlso short-circuits, so IsEODProfile is read only when the stored flag is
                    ' True.
                    BatchDownload = mbBatchDownload AndAlso modUtilityMain.goProfile.IsEODProfile
                Else
                    BatchDownload = mbBatchDownload
                End If
            Catch ex As System.Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sNativeExceptionInfo)
                VTBase80.modOTError.LogError(ex, VB.Err.Number, VB.Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeExceptionInfo, False)
            End Try
        End Get
        Set(ByVal Value As Boolean)
            ' Stores the raw request. Whether it takes effect depends on the profile that is
            ' loaded when the getter is next read.
            mbBatchDownload = Value
        End Set
    End Property

    Public Property DownloadFLSymbolsOnly() As Boolean
        Get
            Dim sNativeExceptionInfo As String = String.Empty
            Try
                ' Boolean flag stored as given. Unlike BatchDownload, it is not combined with the
                ' profile.
                DownloadFLSymbolsOnly = mbDownloadFLSymbolsOnly
            Catch ex As System.Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sNativeExceptionInfo)
                VTBase80.modOTError.LogError(ex, VB.Err.Number, VB.Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeExceptionInfo, False)
            End Try
        End Get
        Set(ByVal Value As Boolean)
            mbDownloadFLSymbolsOnly = Value
        End Set
    End Property

    Public Property GeometryServer() As Boolean
        Get
            Dim sNativeExceptionInfo As String = String.Empty
            Try
                ' Boolean flag stored as given. It defaults to False until assigned.
                GeometryServer = mbGeometryServer
            Catch ex As System.Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sNativeExceptionInfo)
                VTBase80.modOTError.LogError(ex, VB.Err.Number, VB.Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeExceptionInfo, False)
            End Try
        End Get
        Set(ByVal Value As Boolean)
            mbGeometryServer = Value
        End Set
    End Property

    Public Property goLoadSave() As VTBase80.INSLoadSave
        Get
            Dim sNativeExceptionInfo As String = String.Empty
            Try
                ' Returns the stored load/save implementation, or Nothing if none has been
                ' assigned.
                goLoadSave = moLoadSave
            Catch ex As System.Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sNativeExceptionInfo)
                VTBase80.modOTError.LogError(ex, VB.Err.Number, VB.Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeExceptionInfo, False)
            End Try
        End Get
        Set(ByVal Value As VTBase80.INSLoadSave)
            moLoadSave = Value
        End Set
    End Property

    Public Property goLSNSData() As VTBase80.INSLoadSave
        Get
            Dim sNativeExceptionInfo As String = String.Empty
            Try
                ' A separate slot from goLoadSave and goLSCSVData. Each holds whatever instance
                ' was assigned to it.
                goLSNSData = moLSNSData
            Catch ex As System.Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sNativeExceptionInfo)
                VTBase80.modOTError.LogError(ex, VB.Err.Number, VB.Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeExceptionInfo, False)
            End Try
        End Get
        Set(ByVal Value As VTBase80.INSLoadSave)
            moLSNSData = Value
        End Set
    End Property

    Public Property goLSCSVData() As VTBase80.INSLoadSave
        Get
            Dim sNativeExceptionInfo As String = String.Empty
            Try
                ' A separate slot from the other two load/save properties.
                goLSCSVData = moLSCSVData
            Catch ex As System.Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sNativeExceptionInfo)
                VTBase80.modOTError.LogError(ex, VB.Err.Number, VB.Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeExceptionInfo, False)
            End Try
        End Get
        Set(ByVal Value As VTBase80.INSLoadSave)
            moLSCSVData = Value
        End Set
    End Property

    Public ReadOnly Property DISPLAY_VER() As String
        Get
            Dim sNativeExceptionInfo As String = String.Empty
            Try
                ' Constant display version text, returned on every call.
                DISPLAY_VER = "8.0"
            Catch ex As System.Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sNativeExceptionInfo)
                VTBase80.modOTError.LogError(ex, VB.Err.Number, VB.Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeExceptionInfo, False)
            End Try
        End Get
    End Property

    Public ReadOnly Property PRODUCT_MAJOR() As String
        Get
            Dim sNativeExceptionInfo As String = String.Empty
            Try
                ' Constant major number, returned as a string.
                PRODUCT_MAJOR = "8"
            Catch ex As System.Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sNativeExceptionInfo)
                VTBase80.modOTError.LogError(ex, VB.Err.Number, VB.Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeExceptionInfo, False)
            End Try
        End Get
    End Property

    Public ReadOnly Property PRODUCT_DRIVE() As String
        Get
            Dim sNativeExceptionInfo As String = String.Empty
            Try
                ' Constant drive string, returned on every call. It is not checked against the
                ' drives present on the machine.
                PRODUCT_DRIVE = "U:"
            Catch ex As System.Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sNativeExceptionInfo)
                VTBase80.modOTError.LogError(ex, VB.Err.Number, VB.Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeExceptionInfo, False)
            End Try
        End Get
    End Property

    Public ReadOnly Property PRODUCT_VERSION_RELEASE() As String
        Get
            Dim sNativeExceptionInfo As String = String.Empty
            Try
                ' Constant release text. REVISION converts it with CInt, so it must stay a numeric
                ' string or REVISION's conversion fails.
                PRODUCT_VERSION_RELEASE = "3"
            Catch ex As System.Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sNativeExceptionInfo)
                VTBase80.modOTError.LogError(ex, VB.Err.Number, VB.Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeExceptionInfo, False)
            End Try
        End Get
    End Property

    Public ReadOnly Property PRODUCT_DISPLAY_VER() As String
        Get
            Dim sNativeExceptionInfo As String = String.Empty
            Try
                ' Constant display text, returned on every call.
                PRODUCT_DISPLAY_VER = "80"
            Catch ex As System.Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sNativeExceptionInfo)
                VTBase80.modOTError.LogError(ex, VB.Err.Number, VB.Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeExceptionInfo, False)
            End Try
        End Get
    End Property

    Public ReadOnly Property REVISION_LETTER() As String
        Get
            Dim sNativeExceptionInfo As String = String.Empty
            Try
                ' Constant revision letter, returned on every call.
                REVISION_LETTER = "H"
            Catch ex As System.Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sNativeExceptionInfo)
                VTBase80.modOTError.LogError(ex, VB.Err.Number, VB.Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeExceptionInfo, False)
            End Try
        End Get
    End Property

    Public ReadOnly Property BUILD_NUMBER() As Integer
        Get
            Dim sNativeExceptionInfo As String = String.Empty
            Try
                ' The property is typed Integer but assigns the string "53". Option Strict Off
                ' converts it at run time to 53. Non-numeric text here would still compile, but it
                ' would throw on every read, and the filter could then make the property return 0.
                BUILD_NUMBER = "53"
            Catch ex As System.Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sNativeExceptionInfo)
                VTBase80.modOTError.LogError(ex, VB.Err.Number, VB.Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeExceptionInfo, False)
            End Try
        End Get
    End Property

    Public ReadOnly Property REVISION() As Integer
        Get
            Dim sNativeExceptionInfo As String = String.Empty
            Try
                ' Worked value: CInt("3") * 1000 + CInt("53") = 3000 + 53 = 3053. The build part
                ' is its own literal rather than BUILD_NUMBER, so both literals must be edited
                ' together for the two properties to agree.
                REVISION = CInt(PRODUCT_VERSION_RELEASE) * 1000 + CInt("53")
            Catch ex As System.Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sNativeExceptionInfo)
                VTBase80.modOTError.LogError(ex, VB.Err.Number, VB.Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeExceptionInfo, False)
            End Try
        End Get
    End Property

    Public ReadOnly Property BUILD_OFFSET() As Integer
        Get
            Dim sNativeExceptionInfo As String = String.Empty
            Try
                ' Constant zero. It is independent of BUILD_NUMBER and REVISION.
                BUILD_OFFSET = 0
            Catch ex As System.Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sNativeExceptionInfo)
                VTBase80.modOTError.LogError(ex, VB.Err.Number, VB.Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeExceptionInfo, False)
            End Try
        End Get
    End Property

    Public ReadOnly Property RELEASE_TYPE() As VTBase80.enuReleaseType
        Get
            Dim sNativeExceptionInfo As String = String.Empty
            Try
                ' Always reports the production release type. There is no build-time switch here.
                RELEASE_TYPE = VTBase80.enuReleaseType.RELEASE_PRODUCTION
            Catch ex As System.Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sNativeExceptionInfo)
                VTBase80.modOTError.LogError(ex, VB.Err.Number, VB.Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeExceptionInfo, False)
            End Try
        End Get
    End Property

    Public Property GraphMode() As VTBase80.enuPCDGraphMode
        Get
            Dim sNativeExceptionInfo As String = String.Empty
            Try
                ' Enum store with no validation. Until assigned it holds the enum's zero value.
                GraphMode = mnGraphMode
            Catch ex As System.Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sNativeExceptionInfo)
                VTBase80.modOTError.LogError(ex, VB.Err.Number, VB.Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeExceptionInfo, False)
            End Try
        End Get
        Set(ByVal Value As VTBase80.enuPCDGraphMode)
            mnGraphMode = Value
        End Set
    End Property

    Public Property ChartTemplate() As String
        Get
            Dim sNativeExceptionInfo As String = String.Empty
            Try
                ' Template text stored as given. It is not checked for existence.
                ChartTemplate = msChartTemplate
            Catch ex As System.Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sNativeExceptionInfo)
                VTBase80.modOTError.LogError(ex, VB.Err.Number, VB.Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeExceptionInfo, False)
            End Try
        End Get
        Set(ByVal Value As String)
            msChartTemplate = Value
        End Set
    End Property


    Public Property AutoTesting() As Boolean
        Get
            Dim sNativeExceptionInfo As String = String.Empty
            Try
                ' Holds no field of its own: both accessors forward to VTD80.gbAutoTesting, so
                ' module code and callers of this property share one flag.
                AutoTesting = VTD80.gbAutoTesting
            Catch ex As System.Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sNativeExceptionInfo)
                VTBase80.modOTError.LogError(ex, VB.Err.Number, VB.Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeExceptionInfo, False)
            End Try
        End Get
        Set(ByVal Value As Boolean)
            VTD80.gbAutoTesting = Value
        End Set
    End Property

    Public Property InternetTimeOut() As Integer
        Get
            Dim sNativeExceptionInfo As String = String.Empty
            Try
                ' Forwards to VTD80.gnInternetTimeOut with no range check, so the module sees
                ' exactly what was assigned here.
                InternetTimeOut = VTD80.gnInternetTimeOut
            Catch ex As System.Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sNativeExceptionInfo)
                VTBase80.modOTError.LogError(ex, VB.Err.Number, VB.Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeExceptionInfo, False)
            End Try
        End Get
        Set(ByVal Value As Integer)
            VTD80.gnInternetTimeOut = Value
        End Set
    End Property

    Public Property Utility() As CUtility
        Get
            Dim sNativeExceptionInfo As String = String.Empty
            Try
                ' Returns the stored CUtility instance, or Nothing until one has been assigned.
                Utility = moUtility
            Catch ex As System.Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sNativeExceptionInfo)
                VTBase80.modOTError.LogError(ex, VB.Err.Number, VB.Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeExceptionInfo, False)
            End Try
        End Get
        Set(ByVal Value As CUtility)
            moUtility = Value
        End Set
    End Property

    <Obsolete(".Net should use goBrokerManager directly!")> _
    Public Property goBrokerManager() As VTBase80.IBrokerManager
        Get
            Dim sNativeExceptionInfo As String = String.Empty
            Try
                ' Forwards to modUtilityMain.goBrokerManager. The Obsolete attribute only warns
                ' .NET callers; it does not change what the property does.
                goBrokerManager = modUtilityMain.goBrokerManager
            Catch ex As System.Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sNativeExceptionInfo)
                VTBase80.modOTError.LogError(ex, VB.Err.Number, VB.Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeExceptionInfo, False)
            End Try
        End Get
        Set(ByVal Value As VTBase80.IBrokerManager)
            modUtilityMain.goBrokerManager = Value
        End Set
    End Property

    <Obsolete(".Net should use goAlertManager directly!")> _
    Public Property goAlertManager() As VTBase80.IAlertManager
        Get
            Dim sNativeExceptionInfo As String = String.Empty
            Try
                ' Forwards to modUtilityMain.goAlertManager, so the property and the module field
                ' always refer to the same object.
                goAlertManager = modUtilityMain.goAlertManager
            Catch ex As System.Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sNativeExceptionInfo)
                VTBase80.modOTError.LogError(ex, VB.Err.Number, VB.Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeExceptionInfo, False)
            End Try
        End Get
        Set(ByVal Value As VTBase80.IAlertManager)
            modUtilityMain.goAlertManager = Value
        End Set
    End Property

    <Obsolete(".Net should use goMainWindow directly!")> _
    Public Property goMainWindow() As VTBase80.IWindowInfo
        Get
            Dim sNativeExceptionInfo As String = String.Empty
            Try
                ' Forwards to modUtilityMain.goMainWindow. Assigning here replaces the module
                ' variable for every user.
                goMainWindow = modUtilityMain.goMainWindow
            Catch ex As System.Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sNativeExceptionInfo)
                VTBase80.modOTError.LogError(ex, VB.Err.Number, VB.Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeExceptionInfo, False)
            End Try
        End Get
        Set(ByVal Value As VTBase80.IWindowInfo)
            modUtilityMain.goMainWindow = Value
        End Set
    End Property

    ''' <summary>
    ''' Intented for VB6 access only - .Net should use goMainWindow directly!
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Obsolete("Intented for VB6 access only - .Net should use goMainWindow directly!")> _
    Public ReadOnly Property EasySetupsManagerVB6() As VTBase80.IEasySetupManager
        Get
            Dim sNativeExceptionInfo As String = String.Empty
            Try
                ' Read-only forward of modUtilityMain.goEasySetupManager. The manager can be
                ' replaced only through the module, not through this class.
                EasySetupsManagerVB6 = modUtilityMain.goEasySetupManager
            Catch ex As System.Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sNativeExceptionInfo)
                VTBase80.modOTError.LogError(ex, VB.Err.Number, VB.Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeExceptionInfo, False)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Flag if current build of SWLive is installed
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    ''' <roadmap version="7">10472</roadmap>
    ''' <roadmap version="8">29236</roadmap>
    Public ReadOnly Property SWLiveInstalled() As Boolean
        Get
            Dim sNativeExceptionInfo As String = String.Empty
            Try
                ' Returns the field's current value, which is False unless something inside the
                ' class has assigned it.
                SWLiveInstalled = mbSWLiveInstalled
            Catch ex As System.Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sNativeExceptionInfo)
                VTBase80.modOTError.LogError(ex, VB.Err.Number, VB.Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeExceptionInfo, False)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' The root path to SWLive startup files
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    ''' <roadmap version="7">10472</roadmap>
    ''' <roadmap version="8">29236</roadmap>
    Public ReadOnly Property SWLivePath() As String
        Get
            Dim sNativeExceptionInfo As String = String.Empty
            Try
                ' Returns the stored path text, or Nothing if it was never assigned.
                SWLivePath = msSWLivePath
            Catch ex As System.Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sNativeExceptionInfo)
                VTBase80.modOTError.LogError(ex, VB.Err.Number, VB.Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeExceptionInfo, False)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' The update interval of option chain in the OptionChainTicker
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    ''' <roadmap version="8">27096</roadmap>
    Public Property OptionChainUpdateInterval() As Integer
        Get
            Dim sNativeExceptionInfo As String = String.Empty
            Try
                ' Returns the interval as stored. The setter below accepts any Integer.
                OptionChainUpdateInterval = mnOptionChainUpdateInterval
            Catch ex As System.Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sNativeExceptionInfo)
                VTBase80.modOTError.LogError(ex, VB.Err.Number, VB.Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeExceptionInfo, False)
            End Try
        End Get
        Set(ByVal nValue As Integer)
            mnOptionChainUpdateInterval = nValue
        End Set
    End Property

    ''' <summary>
    ''' None, Once or if Modeling Data is available
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    ''' <roadmap version="8">31424</roadmap>
    Public Property ModelingDataUpdate() As VTBase80.enuModelingDataUpdate
        Get
            Dim sNativeExceptionInfo As String = String.Empty
            Try
                ' Returns the enum value as stored. Until assigned it holds the enum's zero value.
                ModelingDataUpdate = mnModelingDataUpdate
            Catch ex As System.Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sNativeExceptionInfo)
                VTBase80.modOTError.LogError(ex, VB.Err.Number, VB.Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeExceptionInfo, False)
            End Try
        End Get
        Set(ByVal nValue As VTBase80.enuModelingDataUpdate)
            mnModelingDataUpdate = nValue
        End Set
    End Property

#End Region

#Region " Methods "

    ''' <summary>
    ''' Returns the time the rest of the program should treat as current. In the lab and game
    ''' environments it is a stored date, in the test-profile environment it is the profile's market
    ''' date, and otherwise it is either a trade-period date derived from a fixed-date profile or
    ''' the local clock.
    ''' </summary>
    Public Function OT_Now() As Date
        Dim sNativeExceptionInfo As String = String.Empty
        Try
            ' The environment is worked out once per call, from the global instance's flags at
            ' that moment. Two calls in a row can take different branches if something changes
            ' LabModeBegin, Mode or the loaded profile in between.
            Select Case GetTestingEnvironment()
                Case enuTestingEnvironment.enuTestingEnvironmentLab
                    ' Reads through modUtilityMain.goGlobals rather than Me, as
                    ' GetTestingEnvironment does. On an instance that is not the global one, its
                    ' own date fields are ignored.
                    OT_Now = modUtilityMain.goGlobals.LabMarketDate
                Case enuTestingEnvironment.enuTestingEnvironmentGame
                    OT_Now = modUtilityMain.goGlobals.GameMarketDate
                Case enuTestingEnvironment.enuTestingEnvironmentTestProfile
                    ' goProfile cannot be Nothing here, because GetTestingEnvironment returns
                    ' TestProfile only after checking it. The market date is returned as stored,
                    ' with its time portion and without a trade-period adjustment.
                    OT_Now = modUtilityMain.goProfile.MarketDate
                Case enuTestingEnvironment.enuTestingEnvironmentDefault
                    ' With no profile loaded, the default environment falls through to the local
                    ' clock below.
                    If Not modUtilityMain.goProfile Is Nothing Then
                        If modUtilityMain.goProfile.FixedMarketDate Then
                            'if Profile happened to be set to elapsed time or today's date we don't
                            'follow the last bar of data but local time of today...
                            'this also allows us to set profiles for test and live 
                            '(we save the date portion of it in the profile but filter out the time portion)
                            'ex: we start a profile with a fixed date that is just date. (we may have accidentally included a time):
                            'we don't want to follow the real time which is the default,
                            'but the last bar of data of the given trade period which if this is
                            'a daily profile is midnight of the last bar date but if it's intraday it's the last bar for the given date.
                            'so even if the system happens to run on the current date it constantly follows last bar of data
                            'until we reach real time in the middle of the market when live starts.
                            Dim dToday As Date
                            dToday = modUtilityMain.goProfile.MarketDate
                            ' A market date at exactly midnight is moved to 23:59 of the same day
                            ' (1439 = 24 × 60 − 1 minutes), so a date saved without a time is read
                            ' as the end of that day. For example, a stored day at 00:00 becomes
                            ' 23:59 of that day, while one at 10:30 passes through unchanged.
                            If dToday.TimeOfDay.Ticks = 0 Then
                                dToday = dToday.AddMinutes(1439)
                            End If
                            ' MakeTradeDate maps the adjusted date onto the default trading period
                            ' for the main periodicity and compression, read from the global
                            ' instance. Exit Function then skips the VB.Now assignment below.
                            OT_Now = CProfile.GetDefaultTP(modUtilityMain.goGlobals.MainPeriodicity, modUtilityMain.goGlobals.MainCompression).MakeTradeDate(dToday)
                            Exit Function
                        End If

                    End If
                    ' Reached when no profile is loaded or the profile's date is not fixed. The
                    ' result is the local system clock, including the time of day.
                    OT_Now = VB.Now
                Case Else
                    ' Any value outside the four environments also falls back to the local clock.
                    OT_Now = VB.Now
            End Select
        Catch ex As System.Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sNativeExceptionInfo)
            ' When the filter swallows an error, OT_Now returns the Date default, the earliest
            ' representable date, rather than the current time. Comparisons against "now" then see
            ' a very old date.
            VTBase80.modOTError.LogError(ex, VB.Err.Number, VB.Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeExceptionInfo, False)
        End Try

    End Function

    ''' <summary>
    ''' Tells if we should trim last bar of data... usually in game modes the last bar of data could be the future!
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    ''' <roadmap version="7">9616</roadmap>
    Public Function UseLastBarOfData() As Boolean

        Dim sNativeExceptionInfo As String = String.Empty
        Try
            ' Returns False in the lab, game and test-profile environments and True only in the
            ' default environment or for any other value. These are the same three environments in
            ' which OT_Now replaces the clock with a stored date. A swallowed error leaves the
            ' result False.
            Select Case GetTestingEnvironment()
                Case enuTestingEnvironment.enuTestingEnvironmentLab
                    UseLastBarOfData = False
                Case enuTestingEnvironment.enuTestingEnvironmentGame
                    UseLastBarOfData = False
                Case enuTestingEnvironment.enuTestingEnvironmentTestProfile
                    UseLastBarOfData = False
                Case enuTestingEnvironment.enuTestingEnvironmentDefault
                    UseLastBarOfData = True
                Case Else
                    UseLastBarOfData = True
            End Select
        Catch ex As System.Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sNativeExceptionInfo)
            VTBase80.modOTError.LogError(ex, VB.Err.Number, VB.Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeExceptionInfo, False)
        End Try

    End Function
#End Region

#Region " Helper Methods "

    ''' <summary>
    ''' Since .Net global instance it's always the same the environment is defined by the state of the variables at the moment
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    ''' <roadmap version="7">8100</roadmap>
    Private Function GetTestingEnvironment() As enuTestingEnvironment
        ' Checks run in a fixed order of precedence: the lab flag, then game mode, then backtest
        ' or analysis mode with a profile loaded, and finally the default. For example,
        ' LabModeBegin True with Mode ModeGame gives Lab, and ModeBacktest with no profile gives
        ' Default. There is no Try here, so errors surface in the caller's handler.
        If modUtilityMain.goGlobals.LabModeBegin Then
            GetTestingEnvironment = enuTestingEnvironment.enuTestingEnvironmentLab
        ElseIf modUtilityMain.goGlobals.Mode = VTBase80.enuMode.ModeGame Then
            GetTestingEnvironment = enuTestingEnvironment.enuTestingEnvironmentGame
        ElseIf ((modUtilityMain.goGlobals.Mode = VTBase80.enuMode.ModeBacktest) Or (modUtilityMain.goGlobals.Mode = VTBase80.enuMode.ModeAnalysis)) And Not modUtilityMain.goProfile Is Nothing Then
            If modUtilityMain.goProfile.ProfileMode = VTBase80.enuProfileMode.ProfileModeTest Then
                GetTestingEnvironment = enuTestingEnvironment.enuTestingEnvironmentTestProfile
            Else
                ' A backtest or analysis profile that is not in test mode counts as Default, so
                ' OT_Now can still take its fixed-market-date branch for it.
                GetTestingEnvironment = enuTestingEnvironment.enuTestingEnvironmentDefault
            End If
        Else
            ' Any other mode, or backtest or analysis with no profile loaded, counts as the
            ' default environment.
            GetTestingEnvironment = enuTestingEnvironment.enuTestingEnvironmentDefault
        End If
    End Function
#End Region

End Class
