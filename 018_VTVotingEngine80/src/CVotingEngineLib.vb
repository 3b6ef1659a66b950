Option Strict Off
Option Explicit On

Imports VTBase80

''' <summary>
''' Creates the plug-ins the loader registered (indicators, stops, systems, measurements, strategy
''' blocks): from the file and type name the loader found them under, or from their ProgID alone,
''' whose file the loader's lists give. A script's ProgID (VBAIndicator.Name...) is made by the
''' script IDE's class of its kind on the script's file; any other as the program's class of that
''' ProgID.
''' </summary>
Public Module CVotingEngineLib

    ' The file a ProgID was registered from, in any of the loader's lists.
    Private Function PathOfProgID(ByVal sProgID As String) As String
        For Each colPaths As SortedList In New SortedList() {gcolAllIndicatorsPath, gcolAllStopsPath, gcolAllSystemsPath, gcolAllMeasurementsPath, gcolAllfiltersPath}
            If colPaths IsNot Nothing AndAlso colPaths.ContainsKey(sProgID) Then Return CStr(colPaths(sProgID))
        Next
        Return ""
    End Function

    Private Function IsAssemblyFile(ByVal sPath As String) As Boolean
        Dim sExt As String = IO.Path.GetExtension(sPath)
        Return StrComp(sExt, ".dll", CompareMethod.Text) = 0 OrElse StrComp(sExt, ".nsl", CompareMethod.Text) = 0 OrElse StrComp(sExt, ".exe", CompareMethod.Text) = 0
    End Function

    ''' <summary>The plottable of type (or ProgID) sName in the file sPath.</summary>
    Public Function CreatePlottableObject(ByVal sPath As String, ByVal sName As String) As CPlottableBase
        If Len(sPath) > 0 AndAlso IsAssemblyFile(sPath) Then
            Return CType(Activator.CreateInstanceFrom(sPath, sName).Unwrap, CPlottableBase)
        End If
        If sName.StartsWith(VBAINDICATORID) Then Return New VTVBA80.CVBAIndicator(sPath)
        If sName.StartsWith(VBASTOPID) Then Return New VTVBA80.CVBAStop(sPath)
        If sName.StartsWith(VBASYSTEMID) Then Return New VTVBA80.CVBASystem(sPath)
        Return CType(CreateObject(sName), CPlottableBase)
    End Function

    ''' <summary>The plottable registered under sProgID.</summary>
    Public Function CreatePlottableObject(ByVal sProgID As String) As CPlottableBase
        Return CreatePlottableObject(PathOfProgID(sProgID), sProgID)
    End Function

    Public Function CreateStopObject(ByVal sProgID As String) As CStopBase
        Return CType(CreatePlottableObject(sProgID), CStopBase)
    End Function

    Public Function CreateIndicatorObject(ByVal sProgID As String) As CIndicatorBase
        Return CType(CreatePlottableObject(sProgID), CIndicatorBase)
    End Function

    ''' <summary>The strategy block of type sTypeName in the file sPath.</summary>
    Public Function CreateStrategyBlock(ByVal sPath As String, ByVal sTypeName As String) As CStrategyBlockBase
        Return CType(Activator.CreateInstanceFrom(sPath, sTypeName).Unwrap, CStrategyBlockBase)
    End Function

    ''' <summary>
    ''' The strategy block of type sTypeName: one of the voting engine's own, else one the loader
    ''' found in a plug-in. Nothing for an unknown type.
    ''' </summary>
    Public Function CreateStrategyBlock(ByVal sTypeName As String) As CStrategyBlockBase
        Dim oType As Type = GetType(CStrategyBlockBase).Assembly.GetType(sTypeName)
        If oType Is Nothing Then oType = GetType(CVotingEngineLib).Assembly.GetType(sTypeName)
        If oType IsNot Nothing Then Return CType(Activator.CreateInstance(oType), CStrategyBlockBase)
        If gcolAllStrategyBlocksPath IsNot Nothing AndAlso gcolAllStrategyBlocksPath.ContainsKey(sTypeName) Then
            Return CreateStrategyBlock(gcolAllStrategyBlocksPath(sTypeName), sTypeName)
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Starts the voting engine in the program folder sAppPath: takes the brokerage engine's licence
    ''' and the program's indicators when none were given, checks the type library reader,
    ''' names the log the plug-in libraries write to, then loads the indicators, stops, filters,
    ''' systems, measurements and strategy blocks from AppPath\Dlls, \Plugins and \SDK (and the
    ''' scripts), in that order. colPaths counts the plug-ins each plug-in file gave.
    ''' </summary>
    Public Sub Initialize(ByVal sAppPath As String, ByVal sLogFileName As String, ByVal colPaths As SortedList)
        ' The licence the brokerage engine holds (as the pattern engine takes it), and the
        ' program's indicators, unless the program gave others.
        If goSecurity Is Nothing Then goSecurity = VTBrokerageEngine80.modBrokerageEngine.goSecurity
        If goIndiLib Is Nothing Then goIndiLib = New VTIndi80.CIndicatorLib
        ValidateTLIIsInstalled()
        SetLogFileName(sLogFileName)
        InitializeIndicators(sAppPath, colPaths)
        InitializeStops(sAppPath, colPaths)
        InitializeFilters(sAppPath, colPaths)
        InitializeSystems(sAppPath, colPaths)
        InitializeMeasurements(sAppPath, colPaths)
        InitializeStrategyBlocks(sAppPath, colPaths)
    End Sub

    ''' <summary>Frees what the blocks released, before a strategy file is written again.</summary>
    Public Sub ForceGCShared()
        GC.Collect()
        GC.WaitForPendingFinalizers()
    End Sub

End Module
