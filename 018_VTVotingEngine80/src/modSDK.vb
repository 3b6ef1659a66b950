' Builds the engine's registries of plug-in stops, filters, indicators, systems, measurements and
' strategy blocks by scanning the built-in DLL under Dlls, then every *.nsl* file under Plugins
' and SDK, then VBA scripts. Each Initialize routine first replaces its module-level collections,
' loads the built-in DLL and raises CriticalError if that registered nothing. It then walks the
' folders, adding each file's exported type count to the caller's colPaths map, and renames files
' the type scan rejects. Three maps per kind are kept: display name to ProgID, ProgID to file
' path, and for stops, indicators and systems display name to a live object. SetLogFileName should
' run first, because GetLibraryByPath hands the stored log name to every library it creates, and
' the Terminate routines dispose the live objects.
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices
Imports VTBase80
Imports VTUtility80

Public Module modSDK

    ''' <summary>
    ''' Stop registry: display name to ProgID (the class name the type scan returned, or a
    ''' "VBAStop." script name). Its companion path map goes from that ProgID to the file that
    ''' defines it.
    ''' </summary>
    Public gcolAllStops As SortedList
    Friend gcolAllStopsPath As SortedList
    ''' <summary>
    ''' Live stop objects keyed by the same display name as gcolAllStops, created once at load time;
    ''' TerminateStops disposes them and swaps in an empty list.
    ''' </summary>
    Public gcolAllStopObjects As System.Collections.Generic.SortedList(Of String, CPlottableBase)


    ''' <summary>
    ''' Filters come only from VBA scripts, so this pair holds name to ProgID and ProgID to script
    ''' path, with no live-object map.
    ''' </summary>
    Friend gcolAllFilters As SortedList
    Friend gcolAllfiltersPath As SortedList



    ''' <summary>
    ''' Indicator name to ProgID. The key comparison ignores case, so "RSI" and "rsi" count as the
    ''' same indicator when duplicates are checked.
    ''' </summary>
    Public gcolAllIndicators As SortedList
    Friend gcolAllIndicatorsPath As SortedList
    Public gcolAllIndicatorObjects As System.Collections.Generic.SortedList(Of String, CPlottableBase)

    ''' <summary>
    ''' System registry. Unlike the other kinds it is keyed by each object's ShortName, and
    ''' AddVBAScript and RemoveLoadedSystemsFromCollections use ShortName to match.
    ''' </summary>
    Public gcolAllSystems As SortedList
    Friend gcolAllSystemsPath As SortedList
    Public gcolAllSystemObjects As System.Collections.Generic.SortedList(Of String, CPlottableBase)

    ''' <summary>
    ''' Measurement name to ProgID; measurements keep no live objects after registration.
    ''' </summary>
    Public gcolAllMeasurements As SortedList
    Friend gcolAllMeasurementsPath As SortedList

    ''' <summary>
    ''' Strategy block name to ProgID. These generic lists use the default string comparer, so their
    ''' keys are case-sensitive, unlike the case-insensitive maps above.
    ''' </summary>
    Public gcolAllStrategyBlocks As System.Collections.Generic.SortedList(Of String, String)
    Friend gcolAllStrategyBlocksPath As System.Collections.Generic.SortedList(Of String, String)

    ''' <summary>
    ''' Library IDs whose authorization prompt has already been shown. It is never cleared, so each
    ''' ID is prompted at most once for as long as the module lives, across every indicator and
    ''' system scan.
    ''' </summary>
    Private mcolPromptedForKey As System.Collections.Generic.List(Of Integer) = New Generic.List(Of Integer)

    ''' <summary>
    ''' Log file name handed to each library's InitError in GetLibraryByPath; it stays Nothing until
    ''' SetLogFileName is called.
    ''' </summary>
    Private msLogFileName As String


    Public Sub SetLogFileName(ByVal sLogFileName As String)
        Dim sStack As String = String.Empty

        Try
            ' Set this before any Initialize call, because libraries created earlier get whatever
            ' value this holds at that moment.
            msLogFileName = sLogFileName

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sStack)
            ' Every Public routine follows this pattern: FilterNativeException decides in the When
            ' clause whether the exception is handled here, and a False result lets it propagate
            ' to the caller unchanged.
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sStack)
        End Try

    End Sub


    ''' <summary>
    ''' Checks that the COM type-library object can be created and treats its absence as a fatal
    ''' installation error.
    ''' </summary>
    Public Sub ValidateTLIIsInstalled()
        Dim sStack As String = String.Empty

        Try
            Dim oTypeLibInfo As Object

            ' The empty first argument means no file path is given, so the object is requested by
            ' ProgID alone; a Nothing result is the only failure signal checked.
            oTypeLibInfo = modTypeLibUtils.SafeGetObject("", "TLI.TLIApplication")
            If oTypeLibInfo Is Nothing Then
                Log(("TLI.TLIApplication not found! Can't use VB system libraries!"))
                CriticalError(("TLI.TLIApplication (tlbinfo32.dll) not found! Reinstall the product, or contact technical support!"))
            End If

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sStack)
        End Try
    End Sub


    ''' <summary>
    ''' Decides by file name alone, ignoring case: "C:\P\Foo.nsl.dll" gives True, "Foo.nsl" gives
    ''' False.
    ''' </summary>
    Private Function IsDotNetPlugIn(ByVal sPath As String) As Boolean
        Dim sFileName As String = System.IO.Path.GetFileName(sPath)

        Return sFileName.ToUpper.EndsWith(".NSL.DLL")
    End Function
    ''' <summary>
    ''' Joins parameter values with ", ", e.g. {1.5, 20} gives "1.5, 20"; numbers are turned into
    ''' text by string concatenation, so the current culture decides the decimal separator.
    ''' </summary>
    Public Function Parameters2String(ByVal afParams() As Single) As String
        Dim sStack As String = String.Empty

        Try
            Dim nParamIndex As Integer
            Dim sParams As String = ""

            ' An empty array skips the loop and the trim, giving "" rather than a negative Left
            ' length.
            If afParams.GetLength(0) > 0 Then
                For nParamIndex = 0 To afParams.GetLength(0) - 1
                    sParams = sParams & afParams(nParamIndex) & ", "
                Next
                ' Drops the trailing ", " added after the last value.
                sParams = Left(sParams, Len(sParams) - 2)
            End If

            Parameters2String = sParams

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sStack)
        End Try

    End Function
    ''' <summary>
    ''' Same joining as the array overload, but it reads values through NumParameters and
    ''' ParameterValue on the plottable.
    ''' </summary>
    Public Function Parameters2String(ByVal oPlottable As CPlottableBase) As String
        Dim sStack As String = String.Empty

        Try

            Dim nParamIndex As Integer
            Dim sParams As String = ""

            ' Zero parameters return "" without touching ParameterValue.
            If oPlottable.NumParameters > 0 Then
                For nParamIndex = 0 To oPlottable.NumParameters - 1
                    sParams = sParams & oPlottable.ParameterValue(nParamIndex) & ", "
                Next
                sParams = Left(sParams, Len(sParams) - 2)
            End If

            Parameters2String = sParams

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sStack)
        End Try


    End Function
    ''' <summary>
    ''' Registers every VBA script of one kind. The ProgID is the prefix plus the script file name
    ''' without its extension, e.g. "VBAStop." plus "Trail.bas" gives "VBAStop.Trail". The display
    ''' name, which is what gets registered, comes from an object built from that script.
    ''' </summary>
    Friend Sub AddVBAScript(ByVal nType As enumVBAScriptType, ByVal colVBAObjects As SortedList, ByVal colVBAPaths As SortedList, ByVal colObjects As System.Collections.Generic.SortedList(Of String, CPlottableBase), ByVal sVBAProgIDPrefix As String)
        ' GetScriptFiles returns full script paths; each one becomes one candidate entry.
        Dim asDirs() As String = VTVBA80.CIDE.GetScriptFiles(nType)
        Dim nIndex As Integer
        Dim oPlottable As CPlottableBase
        Dim sKey As String
        Dim sName As String

        For nIndex = 0 To asDirs.Length - 1
            sName = sVBAProgIDPrefix & System.IO.Path.GetFileNameWithoutExtension(asDirs(nIndex))

            ' The path entry is added even when the display name later proves to be a duplicate,
            ' so the path map can hold ProgIDs that no name points to.
            If Not colVBAPaths.Contains(sName) Then
                colVBAPaths.Add(sName, asDirs(nIndex))
            End If

            ' An instance is created only to read its name; whether it is kept depends on
            ' colObjects below.
            oPlottable = CVotingEngineLib.CreatePlottableObject(asDirs(nIndex), sName)

            ' System scripts are keyed by ShortName so they match the keys
            ' InitializeSystemsByDllPath uses; every other kind uses Name.
            If nType = enumVBAScriptType.ciVBASystemScript Then
                sKey = oPlottable.ShortName
            Else
                sKey = oPlottable.Name
            End If

            ' First registration wins: a later script with the same name (ignoring case) leaves
            ' the earlier ProgID in place.
            If Not colVBAObjects.ContainsKey((sKey)) Then colVBAObjects.Add(sKey, sName)



            ' Filters and measurements pass Nothing here, so their instances are disposed right
            ' away; a duplicate name also disposes the new instance and keeps the earlier one.
            If Not colObjects Is Nothing Then
                If Not colObjects.ContainsKey(sKey) Then
                    colObjects.Add(sKey, oPlottable)
                Else
                    oPlottable.Dispose()
                End If
            Else
                oPlottable.Dispose()
            End If

        Next nIndex
    End Sub
    ''' <summary>
    ''' Reverses AddVBAScript for one ProgID: finds its display name by value, then removes the
    ''' name, path and live-object entries.
    ''' </summary>
    Friend Sub DeleteVBAScript(ByVal sProgId As String, ByVal colVBAObjects As SortedList, ByVal colVBAPaths As SortedList, ByVal colActualObjects As System.Collections.Generic.SortedList(Of String, CPlottableBase))


        Dim sKey As String = ""
        Dim oPlotabble As CPlottableBase


        ' The lookup by value is a linear search, and when two names share a ProgID only the first
        ' in sorted order is removed.
        If colVBAObjects.ContainsValue(sProgId) Then
            sKey = colVBAObjects.GetKey(colVBAObjects.IndexOfValue(sProgId))
            colVBAObjects.Remove(sKey)
            ' The path map is keyed by ProgID, not display name, so it is removed with sProgId.
            colVBAPaths.Remove(sProgId)

            If Not colActualObjects Is Nothing Then
                ' Item throws if the name has no live object, so a non-Nothing colActualObjects
                ' must hold every name present in colVBAObjects.
                oPlotabble = colActualObjects.Item(sKey)
                oPlotabble.Dispose()
                colActualObjects.Remove(sKey)
            End If

        End If
    End Sub


    ''' <summary>
    ''' Rebuilds the indicator registry from scratch: built-in DLL first, then Plugins, then SDK,
    ''' then VBA scripts for PRO users. Load order decides which definition wins a name clash.
    ''' </summary>
    Public Sub InitializeIndicators(ByVal sAppPath As String, ByVal colPaths As SortedList)
        Dim sStack As String = String.Empty

        Try
            Dim oLibrary As CLibraryBase

            ' Fresh collections replace any earlier ones; live objects from a previous load are
            ' dropped here without Dispose, which only TerminateIndicators performs.
            gcolAllIndicators = New SortedList(New CaseInsensitiveComparer)
            gcolAllIndicatorsPath = New SortedList(New CaseInsensitiveComparer)
            gcolAllIndicatorObjects = New Generic.SortedList(Of String, CPlottableBase)(StringComparer.CurrentCultureIgnoreCase)


            Try
                ' The library object for a file is created once and attached to every indicator
                ' from that file.
                oLibrary = GetLibraryByPath(sAppPath, sAppPath & "\Dlls\VTIndicators80.dll")
                InitializeIndicatorsByDllPath(sAppPath & "\Dlls\VTIndicators80.dll", oLibrary, False, False)
                ' An empty registry after the built-in DLL means none of its indicator types could
                ' be loaded, which is treated as a broken install.
                If gcolAllIndicators.Count = 0 Then
                    CriticalError(TL("The installation is corrupt! %1 is missing or not properly registered. ", sAppPath & "\Dlls\VTIndicators80.dll") & "Reinstall the product, or contact technical support.")
                End If

                ' Both folders share colPaths, so a file name found in both adds both counts under
                ' one key.
                InitializeIndicatorsByPath(sAppPath, sAppPath & "\Plugins\", "*.nsl*", colPaths, False)
                ' Only SDK indicators get wrapper modules generated (bGenerateWrapper True), and
                ' only plug-in folders go through authorization (bAuthorize True).
                InitializeIndicatorsByPath(sAppPath, sAppPath & "\SDK\", "*.nsl*", colPaths, True)

                If goSecurity.AuthorizedPRO Then
                    AddVBAScript(enumVBAScriptType.ciVBAIndicatorScript, gcolAllIndicators, gcolAllIndicatorsPath, gcolAllIndicatorObjects, "VBAIndicator.")
                End If

            Catch ex As Exception
                ' Rethrowing a new exception keeps only the message; the original type and stack
                ' trace are lost before the outer filter sees it.
                Throw New Exception(ex.Message)
            End Try


        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sStack)
        End Try
    End Sub
    ''' <summary>
    ''' Loads every indicator DLL matching sFile in sDir and records its type count in colPaths.
    ''' Files whose type scan fails are renamed so later scans skip them.
    ''' </summary>
    Private Sub InitializeIndicatorsByPath(ByVal sAppPath As String, ByVal sDir As String, ByVal sFile As String, ByVal colPaths As SortedList, ByVal bGenerateWrapper As Boolean)

        ' A missing folder is not an error; the scan is simply skipped.
        If Not IO.Directory.Exists(sDir) Then Exit Sub

        Try
            Dim nCount As Integer
            Dim bExcludeMZ1 As Boolean
            Dim bMoneyZone As Boolean = True
            Dim oLibrary As CLibraryBase
            Dim sExt As String
            Dim sPath As String

            ' Dir with a pattern starts a file enumeration that Dir() with no arguments continues;
            ' the empty string marks its end.
            sPath = Dir(sDir & sFile, vbNormal)


            ' ExcludeMZ1 returns True only for the file name it checks, when authorization allows
            ' and colPaths lacks the other file's entry; for any other name it returns False.
            bExcludeMZ1 = ExcludeMZ1(sDir, sPath, colPaths, True, False)

            ' The flag is reset for each file so one excluded file cannot affect the next.
            Do While Len(sPath) > 0
                bMoneyZone = True

                ' Only the exact file name in this test (ignoring case) is subject to exclusion.
                If StrComp(sPath, "VTMoneyZone80.nsl.dll", CompareMethod.Text) = 0 Then
                    bMoneyZone = Not bExcludeMZ1
                End If

                If bMoneyZone Then
                    sExt = IO.Path.GetExtension(sPath)


                    ' GetExtension keeps only the last suffix, so "Foo.nsl.dll" passes as ".dll"
                    ' and "Foo.nsl" as ".nsl", while "Foo.nsl.dll.IncompatibleVersion" matches the
                    ' Dir pattern but is skipped here.
                    If (StrComp(sExt, ".DLL", CompareMethod.Text) = 0) Or (StrComp(sExt, ".nsl", CompareMethod.Text) = 0) Then
                        oLibrary = GetLibraryByPath(sAppPath, sDir & sPath)
                        ' Returns the number of indicator types found in the file, or -1 if the
                        ' type scan failed.
                        nCount = InitializeIndicatorsByDllPath(sDir & sPath, oLibrary, bGenerateWrapper, True)
                        ' Zero is a valid count and is still recorded, so colPaths lists every
                        ' file that scanned cleanly.
                        If nCount >= 0 Then
                            If colPaths.ContainsKey(sPath) Then
                                colPaths(sPath) = CInt(colPaths(sPath)) + nCount
                            Else
                                colPaths.Add(sPath, nCount)
                            End If
                        Else
                            ' The new suffix makes the extension ".IncompatibleVersion", which the
                            ' extension test above rejects on later runs.
                            IO.File.Move(sDir & sPath, sDir & sPath & ".IncompatibleVersion")
                        End If
                    End If
                End If

                ' Advances the enumeration started above.
                sPath = Dir()

                ' Recomputed for the name just fetched; at the end of the list sPath is "" and the
                ' result is False.
                bExcludeMZ1 = ExcludeMZ1(sDir, sPath, colPaths, True, False)
            Loop


        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try

    End Sub
    ''' <summary>
    ''' Instantiates each CIndicatorBase type in the file, authorizes it where asked, validates its
    ''' name and registers it in all three indicator maps. Returns the count of types found, or -1
    ''' when the type scan fails.
    ''' </summary>
    Private Function InitializeIndicatorsByDllPath(ByVal sPath As String, ByVal oLibrary As CLibraryBase, ByVal bGenerateWrapper As Boolean, ByVal bAuthorize As Boolean) As Integer
        Dim nIndex As Integer
        Dim nCount As Short
        Dim asNames() As String

        Dim oIndicator As CIndicatorBase
        Dim oBaseType As Type
        Dim sDirectory As String


        Dim bMZ2 As Boolean
        Dim nLibraryID As Integer
        Dim nNumIndicators As Integer

        Dim sFileName As String
        Dim sName As String
        Dim dDllModified As Date

        Try
            oBaseType = GetType(CIndicatorBase)
            ' Fills asNames with class names and nCount with how many there are; nCount is a
            ' Short, so it cannot hold more than 32767 types.
            If modTypeLibUtils.GetObjectsByBaseTypeNET(sPath, oBaseType, asNames, nCount) Then

                ' The DLL's write time is passed to the wrapper generator for every indicator in
                ' this file.
                dDllModified = System.IO.File.GetLastWriteTime(sPath)

                For nIndex = 0 To nCount - 1
                    oIndicator = CVotingEngineLib.CreatePlottableObject(sPath, asNames(nIndex))
                    oIndicator.Library = oLibrary

                    ' Built-in indicators skip this block; plug-ins whose library ID is not
                    ' authorized prompt once via SystemsAuthorization, but the indicator is still
                    ' registered afterwards.
                    If bAuthorize Then
                        nLibraryID = oIndicator.LibraryID
                        If (Not goSecurity.AuthorizedSystem(nLibraryID)) Then
                            ' mcolPromptedForKey stops a file with many indicators, or several
                            ' files sharing a library ID, from prompting more than once.
                            If Not mcolPromptedForKey.Contains(nLibraryID) Then
                                goSecurity.SystemsAuthorization(oLibrary, nLibraryID, sPath)
                                mcolPromptedForKey.Add(nLibraryID) 'We do not want to prompt over and over.
                            End If
                        End If
                    End If

                    ' Matching is on the bare file name, so the same file in Plugins or SDK is
                    ' treated alike.
                    sFileName = IO.Path.GetFileName(sPath)
                    If StrComp(sFileName, "VTMoneyZoneTwo80.nsl.dll", CompareMethod.Text) = 0 Then
                        If Not goSecurity.AuthorizedMoneyZone2 Then
                            Continue For
                        Else
                            ' bMZ2 limits the removal of the other file's indicators to the first
                            ' type in this file, not once per type.
                            If Not bMZ2 Then
                                sDirectory = IO.Path.GetDirectoryName(sPath)
                                ' Passing Nothing skips the colPaths branch in ExcludeMZ1, so only
                                ' its removal of already loaded indicators from the same folder
                                ' runs.
                                ExcludeMZ1(sDirectory, sFileName, Nothing, True, False)
                                bMZ2 = True
                            End If
                        End If
                    End If


                    ' VB's Trim strips leading and trailing spaces only, so " RSI" fails this
                    ' check while "R SI" passes.
                    sName = Trim(oIndicator.Name)

                    If sName <> oIndicator.Name Then
                        Log(TL("Indicator name cannot contain white space. Indicator '%1', defined in %2, is not valid!", oIndicator.Name, asNames(nIndex)))
                        MsgBox(TL("Indicator name cannot contain white space. Indicator '%1', defined in %2, is not valid!", oIndicator.Name, asNames(nIndex)), vbExclamation, "Invalid Indicator Name")

                    ElseIf (StrComp(oIndicator.Name, "Indicator", CompareMethod.Text) = 0) Or (StrComp(oIndicator.Name, "Float", CompareMethod.Text) = 0) Then
                        ' The reserved names are matched ignoring case, so "float" is rejected
                        ' too.
                        Log(TL("Indicator '%1', defined in %2, is not valid! 'Indicator', and 'Float' are reserved indicator names.", oIndicator.Name, asNames(nIndex)))
                        MsgBox(TL("Indicator '%1', defined in %2, is not valid! 'Indicator', and 'Float' are reserved indicator names.", oIndicator.Name, asNames(nIndex)), vbExclamation, "Invalid Indicator Name")

                    ElseIf gcolAllIndicators.Contains(oIndicator.Name) Then
                        Log(TL("Indicator name is not unique! Indicator '%1' is defined in: %2 and in %3", oIndicator.Name, gcolAllIndicators.Item(oIndicator.Name), asNames(nIndex)))
                        MsgBox(TL("Indicator name is not unique! Indicator '%1' is defined in:\n- %2 \n\tand in \n- %3", oIndicator.Name, gcolAllIndicators.Item(oIndicator.Name), asNames(nIndex)), vbExclamation, "Duplicate Indicator")
                    Else
                        ' Registered in three maps: name to ProgID, ProgID to file, and name to
                        ' the live instance, which becomes owned by gcolAllIndicatorObjects.
                        gcolAllIndicators.Add(oIndicator.Name, asNames(nIndex))
                        gcolAllIndicatorsPath.Add(asNames(nIndex), sPath)
                        gcolAllIndicatorObjects.Add(oIndicator.Name, oIndicator)

                        ' Proprietary indicators are registered but left out of the logged count.
                        If oIndicator.Proprietary = False Then nNumIndicators = nNumIndicators + 1


                        ' Runs only for accepted indicators, so rejected or duplicate names get no
                        ' wrapper.
                        If bGenerateWrapper Then AddSDKWrapper(oIndicator, asNames(nIndex), dDllModified)
                    End If

                Next nIndex
            Else
                ' Signals to the caller that the file should be renamed as incompatible.
                InitializeIndicatorsByDllPath = -1
                Exit Function
            End If

            ' Log line: path padded to 55 characters, the label to 25, then the non-proprietary
            ' count.
            If nNumIndicators > 0 Then Log(((sPath & ": ").PadRight(55) & "indicator-plugins: ".PadRight(25) & nNumIndicators))

            ' Returns every type found, including rejected, duplicate or skipped ones; e.g. 3
            ' types with one duplicate give 3 here while the log shows at most 2.
            InitializeIndicatorsByDllPath = nCount

        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Disposes every live indicator and leaves an empty live map; the name and path maps stay
    ''' filled.
    ''' </summary>
    Friend Sub TerminateIndicators()
        Dim oIndicator As CIndicatorBase
        If Not gcolAllIndicatorObjects Is Nothing Then
            For Each oIndicator In gcolAllIndicatorObjects.Values
                oIndicator.Dispose()
            Next
        End If

        ' Rebuilt with the same case-insensitive comparer so later adds match the Initialize
        ' behaviour.
        gcolAllIndicatorObjects = New Generic.SortedList(Of String, CPlottableBase)(StringComparer.CurrentCultureIgnoreCase)
    End Sub
    ''' <summary>
    ''' Generates a VBA wrapper module for one SDK indicator and adds it, with its ProgID and the
    ''' DLL's write time, to the SDK wrapper module.
    ''' </summary>
    Private Sub AddSDKWrapper(ByVal oIndicator As CIndicatorBase, ByVal sProgID As String, ByVal dDllModified As Date)
        Dim oWrapper As VTVBA80.CCreateWrapper

        ' GetInstance is used rather than New, and Init is called before GenerateWrapper each
        ' time; the wrapper must be generated before GetWrapper is read.
        oWrapper = VTVBA80.CCreateWrapper.GetInstance
        oWrapper.Init(oIndicator, sProgID)
        oWrapper.GenerateWrapper()
        VTVBA80.modSDKWrapper.AddToModule(oWrapper.GetWrapper, sProgID, dDllModified)
    End Sub


    ''' <summary>
    ''' Rebuilds the stop registry in the same order as indicators: built-in DLL, Plugins, SDK, then
    ''' VBA stop scripts for PRO users.
    ''' </summary>
    Public Sub InitializeStops(ByVal sAppPath As String, ByVal colPaths As SortedList)
        Dim sStack As String = String.Empty

        Try
            Dim oLibrary As CLibraryBase

            gcolAllStops = New SortedList(New CaseInsensitiveComparer)
            gcolAllStopsPath = New SortedList(New CaseInsensitiveComparer)
            gcolAllStopObjects = New Generic.SortedList(Of String, CPlottableBase)(StringComparer.CurrentCultureIgnoreCase)

            ' Stops have no authorization step and no name validation beyond the duplicate check.
            oLibrary = GetLibraryByPath(sAppPath, sAppPath & "\Dlls\VTStops80.dll")
            InitializeStopsByDllPath(sAppPath & "\Dlls\VTStops80.dll", oLibrary)

            ' Treated as a corrupt install when the built-in DLL yields no stops.
            If gcolAllStops.Count = 0 Then
                CriticalError(TL("The installation is corrupt! %1 is missing or not properly registered. ", sAppPath & "\Dlls\VTStops80.dll") & "Reinstall the product, or contact technical support.")
            End If


            ' The same colPaths map is shared with the other kinds, so one file's count is the sum
            ' over every kind scanned.
            InitializeStopsByPath(sAppPath, sAppPath & "\Plugins\", "*.nsl*", colPaths)
            InitializeStopsByPath(sAppPath, sAppPath & "\SDK\", "*.nsl*", colPaths)


            ' Script stops are keyed by Name and keep their live objects in gcolAllStopObjects.
            If goSecurity.AuthorizedPRO = True Then
                AddVBAScript(enumVBAScriptType.ciVBAStopScript, gcolAllStops, gcolAllStopsPath, gcolAllStopObjects, "VBAStop.")
            End If


        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sStack)
        End Try

    End Sub
    ''' <summary>
    ''' Walks the matching files in sDir, loads each DLL's stops, accumulates counts in colPaths,
    ''' and renames files the type scan rejects.
    ''' </summary>
    Private Sub InitializeStopsByPath(ByVal sAppPath As String, ByVal sDir As String, ByVal sFile As String, ByVal colPaths As SortedList)
        Dim nCount As Integer
        Dim oLibrary As CLibraryBase
        Dim sExt As String
        Dim sPath As String

        If Not IO.Directory.Exists(sDir) Then Exit Sub

        ' The enumeration is advanced by the Dir() call at the end of the loop.
        sPath = Dir(sDir & sFile, vbNormal)

        Do While Len(sPath) > 0
            sExt = IO.Path.GetExtension(sPath)

            ' Extension checked as in InitializeIndicatorsByPath: ".dll" or ".nsl", ignoring case.
            If (StrComp(sExt, ".DLL", CompareMethod.Text) = 0) Or (StrComp(sExt, ".nsl", CompareMethod.Text) = 0) Then
                oLibrary = GetLibraryByPath(sAppPath, sDir & sPath)

                nCount = InitializeStopsByDllPath(sDir & sPath, oLibrary)
                If nCount >= 0 Then
                    If colPaths.ContainsKey(sPath) Then
                        colPaths(sPath) = CInt(colPaths(sPath)) + nCount
                    Else
                        colPaths.Add(sPath, nCount)
                    End If
                Else
                    ' The renamed file keeps its full name plus the suffix, e.g. "Foo.nsl.dll"
                    ' becomes "Foo.nsl.dll.IncompatibleVersion".
                    IO.File.Move(sDir & sPath, sDir & sPath & ".IncompatibleVersion")
                End If
            End If

            sPath = Dir()

        Loop
    End Sub
    ''' <summary>
    ''' Creates and registers every CStopBase type in the file; returns the number of types found or
    ''' -1 when the type scan fails.
    ''' </summary>
    Private Function InitializeStopsByDllPath(ByVal sPath As String, ByVal oLibrary As CLibraryBase) As Integer
        Dim nIndex As Integer
        Dim nCount As Short
        Dim nNumStops As Integer
        Dim asNames() As String

        Dim oStop As CStopBase
        Dim oBaseType As Type


        oBaseType = GetType(CStopBase)
        If modTypeLibUtils.GetObjectsByBaseTypeNET(sPath, oBaseType, asNames, nCount) Then
            For nIndex = 0 To nCount - 1
                oStop = CVotingEngineLib.CreatePlottableObject(sPath, asNames(nIndex))
                oStop.Library = oLibrary

                ' First definition wins; a later duplicate is only reported, and its instance is
                ' not added to any map.
                If gcolAllStops.Contains(oStop.Name) Then
                    Log(TL("Stop name is not unique! Stop '%1' is defined in: %2 and in %3", oStop.Name, gcolAllStops.Item(oStop.Name), asNames(nIndex)))
                    MsgBox(TL("Stop name is not unique! Stop '%1' is defined in:\n- %2 \n\tand in \n- %3", oStop.Name, gcolAllStops.Item(oStop.Name), asNames(nIndex)), vbExclamation, "Duplicate Stop")
                Else
                    gcolAllStops.Add(oStop.Name, asNames(nIndex))
                    gcolAllStopsPath.Add(asNames(nIndex), sPath)
                    gcolAllStopObjects.Add(oStop.Name, oStop)

                    If oStop.Proprietary = False Then nNumStops = nNumStops + 1
                End If

            Next nIndex
        Else
            ' No per-type work is done when the scan fails, so nothing from this file is
            ' registered.
            Return -1
        End If

        If nNumStops > 0 Then Log(((sPath & ": ").PadRight(55) & "stop-plugins: ".PadRight(25) & nNumStops))

        ' Counts every type found, not just the ones registered.
        Return nCount
    End Function
    ''' <summary>
    ''' Disposes all live stops and installs an empty case-insensitive map; the name and path maps
    ''' are left as they are.
    ''' </summary>
    Friend Sub TerminateStops()
        Dim oStop As CStopBase
        If Not gcolAllStopObjects Is Nothing Then
            For Each oStop In gcolAllStopObjects.Values
                oStop.Dispose()
            Next
        End If

        gcolAllStopObjects = New Generic.SortedList(Of String, CPlottableBase)(StringComparer.CurrentCultureIgnoreCase)
    End Sub


    ''' <summary>
    ''' Filters are registered only from VBA scripts, and only for PRO users; no DLLs are scanned
    ''' and nothing is added to colPaths.
    ''' </summary>
    Public Sub InitializeFilters(ByVal sAppPath As String, ByVal colPaths As SortedList)
        Dim sStack As String = String.Empty

        Try


            gcolAllFilters = New SortedList(New CaseInsensitiveComparer)
            gcolAllfiltersPath = New SortedList(New CaseInsensitiveComparer)

            ' Without PRO authorization both filter maps stay empty.
            If goSecurity.AuthorizedPRO = True Then
                AddVBAScript(enumVBAScriptType.ciVBAFilterScript, gcolAllFilters, gcolAllfiltersPath, Nothing, "VBAFilter.")
            End If


        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sStack)
        End Try
    End Sub


    ''' <summary>
    ''' Rebuilds the system registry: built-in DLL without authorization, then Plugins and SDK with
    ''' authorization, then VBA system scripts for PRO users.
    ''' </summary>
    Public Sub InitializeSystems(ByVal sAppPath As String, ByVal colPaths As SortedList)
        Dim sStack As String = String.Empty

        Try
            Dim oLibrary As CLibraryBase

            gcolAllSystems = New SortedList(New CaseInsensitiveComparer)
            gcolAllSystemsPath = New SortedList(New CaseInsensitiveComparer)
            gcolAllSystemObjects = New Generic.SortedList(Of String, CPlottableBase)(StringComparer.CurrentCultureIgnoreCase)

            ' The built-in call passes bAuthorize False, so no key prompt is shown for it.
            oLibrary = GetLibraryByPath(sAppPath, sAppPath & "\Dlls\VTSystems80.dll")
            InitializeSystemsByDllPath(sAppPath & "\Dlls\VTSystems80.dll", oLibrary, False)

            If gcolAllSystems.Count = 0 Then
                CriticalError(TL("The installation is corrupt! %1 is missing or not properly registered. ", sAppPath & "\Dlls\VTSystems80.dll") & "Reinstall the product, or contact technical support.")
            End If


            ' Plug-in systems go through InitializeSystemsByPath, which handles its own exceptions
            ' because it is Public.
            InitializeSystemsByPath(sAppPath, sAppPath & "\Plugins\", "*.nsl*", colPaths)
            InitializeSystemsByPath(sAppPath, sAppPath & "\SDK\", "*.nsl*", colPaths)

            If goSecurity.AuthorizedPRO = True Then
                ' System scripts are registered by ShortName, matching DLL systems.
                AddVBAScript(enumVBAScriptType.ciVBASystemScript, gcolAllSystems, gcolAllSystemsPath, gcolAllSystemObjects, "VBASystem.")
            End If


        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sStack)
        End Try
    End Sub
    ''' <summary>
    ''' Scans sDir for system DLLs, adding each file's count to colPaths and renaming files whose
    ''' type scan fails.
    ''' </summary>
    Public Sub InitializeSystemsByPath(ByVal sAppPath As String, ByVal sDir As String, ByVal sFile As String, ByVal colPaths As SortedList)
        Dim sStack As String = String.Empty

        Try

            Dim nCount As Integer
            Dim oLibrary As CLibraryBase
            Dim sExt As String
            Dim sPath As String

            ' A missing folder returns at once with nothing recorded.
            If Not IO.Directory.Exists(sDir) Then Exit Sub

            sPath = Dir(sDir & sFile, vbNormal)

            Do While Len(sPath) > 0
                sExt = IO.Path.GetExtension(sPath)

                If (StrComp(sExt, ".DLL", CompareMethod.Text) = 0) Or (StrComp(sExt, ".nsl", CompareMethod.Text) = 0) Then
                    oLibrary = GetLibraryByPath(sAppPath, sDir & sPath)

                    ' bAuthorize True makes each unauthorized library ID prompt once.
                    nCount = InitializeSystemsByDllPath(sDir & sPath, oLibrary, True)
                    If nCount >= 0 Then
                        If colPaths.ContainsKey(sPath) Then
                            colPaths(sPath) = CInt(colPaths(sPath)) + nCount
                        Else
                            colPaths.Add(sPath, nCount)
                        End If

                    Else
                        ' A caught exception inside InitializeSystemsByDllPath returns 0, not -1,
                        ' so such a file is recorded with 0 and not renamed.
                        IO.File.Move(sDir & sPath, sDir & sPath & ".IncompatibleVersion")

                    End If
                End If

                sPath = Dir()

            Loop

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sStack)
        End Try
    End Sub

    ''' <summary>
    ''' Returns True only when sPath is the file it tests for, MoneyZone2 is authorized, a map is
    ''' given and that map does not yet hold the other file's entry. Otherwise it returns False,
    ''' possibly after unregistering the other file's loaded types.
    ''' </summary>
    Private Function ExcludeMZ1(ByVal sDir As String, ByVal sPath As String, ByRef colPaths As SortedList, ByVal bIndicator As Boolean, ByVal bSystem As Boolean) As Boolean

        ' Any other file name, including the "" Dir returns at the end, falls straight through to
        ' False.
        If StrComp(sPath, "VTMoneyZoneTwo80.nsl.dll", CompareMethod.Text) = 0 Then
            If goSecurity.AuthorizedMoneyZone2 Then
                ' With a map given, an existing entry for the other file is removed so its count
                ' no longer appears; a missing entry returns True at once, before any
                ' unregistering.
                If Not colPaths Is Nothing Then
                    If colPaths.Contains("VTMoneyZone80.nsl.dll") Then
                        colPaths.Remove("VTMoneyZone80.nsl.dll")
                    Else
                        Return True
                    End If
                End If


                ' Removes the other file's entries from the indicator or system maps; bIndicator
                ' is tested first, so passing both flags only touches indicators.
                If bIndicator Then
                    RemoveLoadedIndicatorFromCollections(sDir & "\VTMoneyZone80.nsl.dll")
                ElseIf bSystem Then
                    RemoveLoadedSystemsFromCollections(sDir & "\VTMoneyZone80.nsl.dll")
                End If

            End If
        End If
        ' Reached after the removal, or whenever the name or authorization test fails.
        Return False
    End Function
    ''' <summary>
    ''' Unregisters every indicator defined in the file at sPath by building a temporary instance of
    ''' each type to learn its name, then removing that name from all three maps.
    ''' </summary>
    Private Sub RemoveLoadedIndicatorFromCollections(ByVal sPath As String)
        Dim nIndex As Integer
        Dim nCount As Short
        Dim asNames() As String

        Dim oIndicator As CIndicatorBase
        Dim oBaseType As Type


        Try
            oBaseType = GetType(CIndicatorBase)
            ' If the file is missing or its type scan fails, nothing is removed and no error is
            ' raised here.
            If modTypeLibUtils.GetObjectsByBaseTypeNET(sPath, oBaseType, asNames, nCount) Then
                For nIndex = 0 To nCount - 1
                    ' This instance exists only to read Name and is disposed at the end of the
                    ' loop.
                    oIndicator = CVotingEngineLib.CreatePlottableObject(sPath, asNames(nIndex))

                    ' The non-generic Remove does nothing for an absent key, and the generic one
                    ' returns False without throwing, so names never registered are harmless.
                    gcolAllIndicators.Remove(oIndicator.Name)
                    gcolAllIndicatorsPath.Remove(asNames(nIndex))
                    ' The registered instance is disposed before removal because the map owns it.
                    If gcolAllIndicatorObjects.ContainsKey(oIndicator.Name) Then gcolAllIndicatorObjects.Item(oIndicator.Name).Dispose()
                    gcolAllIndicatorObjects.Remove(oIndicator.Name)
                    oIndicator.Dispose()

                Next nIndex
            End If

        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Same as RemoveLoadedIndicatorFromCollections but for CSystemBase types, using ShortName as
    ''' the key to match the system maps.
    ''' </summary>
    Private Sub RemoveLoadedSystemsFromCollections(ByVal sPath As String)
        Dim nIndex As Integer
        Dim nCount As Short
        Dim asNames() As String
        Dim oSystem As CSystemBase
        Dim oBaseType As Type

        Try
            oBaseType = GetType(CSystemBase)
            If modTypeLibUtils.GetObjectsByBaseTypeNET(sPath, oBaseType, asNames, nCount) Then
                For nIndex = 0 To nCount - 1


                    oSystem = CVotingEngineLib.CreatePlottableObject(sPath, asNames(nIndex))

                    ' The entry is removed by ShortName, the key system registration uses.
                    gcolAllSystems.Remove(oSystem.ShortName)
                    gcolAllSystemsPath.Remove(asNames(nIndex))
                    If gcolAllSystemObjects.ContainsKey(oSystem.ShortName) Then gcolAllSystemObjects.Item(oSystem.ShortName).Dispose()
                    gcolAllSystemObjects.Remove(oSystem.ShortName)
                    oSystem.Dispose()


                Next nIndex
            End If

        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Creates each CSystemBase type in the file, optionally authorizes its library ID, and
    ''' registers it by ShortName in all three system maps. Returns the type count, -1 when the type
    ''' scan fails, or 0 when the exception filter handles an error.
    ''' </summary>
    Public Function InitializeSystemsByDllPath(ByVal sPath As String, ByVal oLibrary As CLibraryBase, ByVal bAuthorize As Boolean) As Integer
        Dim sStack As String = String.Empty

        Try
            Dim nIndex As Integer
            Dim asNames() As String
            Dim nCount As Short

            Dim oPlottable As CPlottableBase
            Dim oBaseType As Type

            Dim nNumSystem As Integer
            Dim nLibraryID As Integer

            oBaseType = GetType(CSystemBase)
            If modTypeLibUtils.GetObjectsByBaseTypeNET(sPath, oBaseType, asNames, nCount) Then
                For nIndex = 0 To nCount - 1
                    oPlottable = CVotingEngineLib.CreatePlottableObject(sPath, asNames(nIndex))
                    oPlottable.Library = oLibrary

                    ' Authorization prompts once per library ID, but the system is registered
                    ' whether or not the prompt succeeds.
                    If bAuthorize Then
                        nLibraryID = oPlottable.LibraryID
                        If (Not goSecurity.AuthorizedSystem(nLibraryID)) Then
                            If Not mcolPromptedForKey.Contains(nLibraryID) Then
                                goSecurity.SystemsAuthorization(oLibrary, nLibraryID, sPath)
                                mcolPromptedForKey.Add(nLibraryID) 'We do not want to prompt over and over.
                            End If
                        End If
                    End If

                    If StrComp(sPath, "VTMoneyZoneTwo80.nsl.dll", CompareMethod.Text) = 0 Then
                        If Not goSecurity.AuthorizedMoneyZone2 Then
                            Continue For
                        End If
                    End If

                    ' First definition of a ShortName wins; later ones are only reported.
                    If gcolAllSystems.Contains(oPlottable.ShortName) Then
                        Log(TL("System name is not unique! System '%1' is defined in: %2 and in %3", oPlottable.ShortName, gcolAllSystems.Item(oPlottable.ShortName), asNames(nIndex)))
                        MsgBox(TL("System name is not unique! System '%1' is defined in: %2 and in %3", oPlottable.ShortName, gcolAllSystems.Item(oPlottable.ShortName), asNames(nIndex)), vbExclamation, TL("Duplicate System"))
                    Else
                        gcolAllSystems.Add(oPlottable.ShortName, asNames(nIndex))
                        gcolAllSystemsPath.Add(asNames(nIndex), sPath)
                        gcolAllSystemObjects.Add(oPlottable.ShortName, oPlottable)

                        If oPlottable.Proprietary = False Then nNumSystem = nNumSystem + 1
                    End If
                Next nIndex
            Else
                ' Lets InitializeSystemsByPath rename the file as incompatible.
                Return -1
            End If

            If nNumSystem > 0 Then Log(((sPath & ": ").PadRight(55) & "system-plugins: ".PadRight(25) & nNumSystem))

            ' Includes duplicate and proprietary types in the count.
            Return nCount
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sStack)
        End Try
    End Function
    ''' <summary>
    ''' Instantiates the first CLibraryBase type found in the file and prepares it with the
    ''' application path and the stored log file name; returns Nothing when the file defines none.
    ''' </summary>
    Private Function GetLibraryByPath(ByVal sAppPath As String, ByVal sPath As String) As CLibraryBase
        Dim arObjects() As String
        Dim oHandle As System.Runtime.Remoting.ObjectHandle
        Dim nCount As Short
        Dim oLibrary As CLibraryBase
        Dim oType As Type

        oType = GetType(CLibraryBase)
        ' The Boolean result is ignored; only nCount decides whether a library is created.
        modTypeLibUtils.GetObjectsByBaseTypeNET(sPath, oType, arObjects, nCount)

        ' Only the first library type is used, even if the file defines several.
        If nCount > 0 Then
            ' CreateInstanceFrom loads the assembly from this exact path and creates the type with
            ' its public parameterless constructor, returning a handle that Unwrap turns into the
            ' object.
            oHandle = Activator.CreateInstanceFrom(sPath, arObjects(0))
            oLibrary = CType(oHandle.Unwrap, CLibraryBase)
            oLibrary.AppPath = sAppPath
            ' Gets msLogFileName as it stands now, so the order of SetLogFileName and the
            ' Initialize calls matters.
            oLibrary.InitError(sAppPath, msLogFileName)
            Return oLibrary
        End If
        ' Callers attach this Nothing to every plottable from the file as its Library.
        Return Nothing
    End Function
    ''' <summary>
    ''' Disposes all live systems and resets the live map; the name and path maps keep their
    ''' entries.
    ''' </summary>
    Friend Sub TerminateSystems()
        Dim oSystem As CSystemBase
        If Not gcolAllSystemObjects Is Nothing Then
            For Each oSystem In gcolAllSystemObjects.Values
                oSystem.Dispose()
            Next
        End If


        gcolAllSystemObjects = New Generic.SortedList(Of String, CPlottableBase)(StringComparer.CurrentCultureIgnoreCase)
    End Sub


    ''' <summary>
    ''' Reverse lookup from ProgID to display name for indicators, systems and measurements; bFound
    ''' tells a real hit apart from Nothing.
    ''' </summary>
    Public Function GetNameFromProgId(ByVal sProgId As String, ByVal nType As enuPlotType, ByRef bFound As Boolean) As String
        Dim sStack As String = String.Empty

        Try

            Dim sName As String = Nothing
            bFound = False

            Select Case nType
                Case enuPlotType.ciPlotIndicators
                    ' ContainsValue and IndexOfValue both search linearly; when names share a
                    ' ProgID, the first in sorted key order is returned.
                    If gcolAllIndicators.ContainsValue(sProgId) Then
                        sName = gcolAllIndicators.GetKey(gcolAllIndicators.IndexOfValue(sProgId))
                        bFound = True
                    End If
                Case enuPlotType.ciPlotSystem
                    If gcolAllSystems.ContainsValue(sProgId) Then
                        sName = gcolAllSystems.GetKey(gcolAllSystems.IndexOfValue(sProgId))
                        bFound = True
                    End If

                Case enuPlotType.ciPlotMeasurement
                    If gcolAllMeasurements.ContainsValue(sProgId) Then
                        sName = gcolAllMeasurements.GetKey(gcolAllMeasurements.IndexOfValue(sProgId))
                        bFound = True
                    End If
                ' ciNone and ciStrategy fall through with Nothing and bFound False.
                Case enuPlotType.ciNone

                Case enuPlotType.ciStrategy

            End Select

            Return sName


        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sStack)
        End Try
    End Function

    ''' <summary>
    ''' Forward lookup from display name to ProgID, ignoring case; unknown names and the ciNone or
    ''' ciStrategy types return Nothing with bFound False.
    ''' </summary>
    Public Function GetProgIDFromName(ByVal sName As String, ByVal nType As enuPlotType, ByRef bFound As Boolean) As String
        Dim sStack As String = String.Empty

        Try

            Dim sProgId As String = Nothing
            bFound = False

            Select Case nType
                Case enuPlotType.ciPlotIndicators
                    ' The key check comes first because the non-generic Item returns Nothing for
                    ' an absent key, which bFound could not tell apart.
                    If gcolAllIndicators.ContainsKey(sName) Then
                        sProgId = gcolAllIndicators.Item(sName)
                        bFound = True
                    End If
                Case enuPlotType.ciPlotSystem
                    If gcolAllSystems.ContainsKey(sName) Then
                        sProgId = gcolAllSystems.Item(sName)
                        bFound = True
                    End If

                Case enuPlotType.ciPlotMeasurement
                    If gcolAllMeasurements.ContainsKey(sName) Then
                        sProgId = gcolAllMeasurements.Item(sName)
                        bFound = True
                    End If
                Case enuPlotType.ciNone

                Case enuPlotType.ciStrategy

            End Select

            Return sProgId


        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sStack)
        End Try
    End Function
    ''' <summary>
    ''' Rebuilds the measurement registry: built-in DLL, Plugins, SDK, then VBA measurement scripts,
    ''' which unlike other kinds do not require PRO authorization.
    ''' </summary>
    Public Sub InitializeMeasurements(ByVal sAppPath As String, ByVal colPaths As SortedList)
        Dim sStack As String = String.Empty

        Try

            gcolAllMeasurements = New SortedList(New CaseInsensitiveComparer)
            gcolAllMeasurementsPath = New SortedList(New CaseInsensitiveComparer)

            ' Measurements get no library object, so GetLibraryByPath is not called for them.
            InitializeMeasurementsByDllPath(sAppPath & "\Dlls\VTMeasure80.dll")

            If gcolAllMeasurements.Count = 0 Then
                CriticalError(TL("The installation is corrupt! %1 is missing or not properly registered. ", sAppPath & "\Dlls\VTMeasure80.dll") & "Reinstall the product, or contact technical support.")
            End If


            InitializeMeasurementsByPath(sAppPath & "\Plugins\", "*.nsl*", colPaths)
            InitializeMeasurementsByPath(sAppPath & "\SDK\", "*.nsl*", colPaths)

            ' Passing Nothing for the live-object map means each script instance is disposed right
            ' after its name is read.
            AddVBAScript(enumVBAScriptType.ciVBAMeasurementScript, gcolAllMeasurements, gcolAllMeasurementsPath, Nothing, "VBAMeasurement.")


        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sStack)
        End Try
    End Sub

    ''' <summary>
    ''' Scans sDir for measurement DLLs, recording counts in colPaths and renaming files whose type
    ''' scan fails.
    ''' </summary>
    Private Sub InitializeMeasurementsByPath(ByVal sDir As String, ByVal sFile As String, ByVal colPaths As SortedList)
        Dim nCount As Integer
        Dim sExt As String
        Dim sPath As String

        If Not IO.Directory.Exists(sDir) Then Exit Sub

        sPath = Dir(sDir & sFile, vbNormal)

        Do While Len(sPath) > 0
            sExt = IO.Path.GetExtension(sPath)

            If (StrComp(sExt, ".DLL", CompareMethod.Text) = 0) Or (StrComp(sExt, ".nsl", CompareMethod.Text) = 0) Then
                nCount = InitializeMeasurementsByDllPath(sDir & sPath)
                If nCount >= 0 Then
                    If colPaths.ContainsKey(sPath) Then
                        colPaths(sPath) = CInt(colPaths(sPath)) + nCount
                    Else
                        colPaths.Add(sPath, nCount)
                    End If
                Else
                    IO.File.Move(sDir & sPath, sDir & sPath & ".IncompatibleVersion")
                End If
            End If

            sPath = Dir()

        Loop
    End Sub
    ''' <summary>
    ''' Registers each CMeasurementBase type's name and file; the instances are not stored, and -1
    ''' means the type scan failed.
    ''' </summary>
    Private Function InitializeMeasurementsByDllPath(ByVal sPath As String) As Integer
        Dim nIndex As Integer
        Dim nCount As Short
        Dim nNumMeasurement As Integer
        Dim asNames() As String

        Dim oMeasurement As CMeasurementBase
        Dim oBaseType As Type

        oBaseType = GetType(CMeasurementBase)
        ' A failed scan returns before any instance is created.
        If Not modTypeLibUtils.GetObjectsByBaseTypeNET(sPath, oBaseType, asNames, nCount) Then
            Return -1
        End If

        For nIndex = 0 To nCount - 1


            ' The instance is used only to read Name and is not stored in any map.
            oMeasurement = CVotingEngineLib.CreatePlottableObject(sPath, asNames(nIndex))


            If gcolAllMeasurements.Contains(oMeasurement.Name) Then
                Log(TL("Measurement name is not unique! Measurement '%1' is defined in: %2 and in %3", oMeasurement.Name, gcolAllMeasurements.Item(oMeasurement.Name), asNames(nIndex)))
                MsgBox(TL("Measurement name is not unique! Measurement '%1' is defined in:\n- %2 \n\tand in \n- %3", oMeasurement.Name, gcolAllMeasurements.Item(oMeasurement.Name), asNames(nIndex)), vbExclamation, "Duplicate Measurement")
            Else
                gcolAllMeasurements.Add(oMeasurement.Name, asNames(nIndex))
                gcolAllMeasurementsPath.Add(asNames(nIndex), sPath)

                ' Unlike the other kinds, proprietary measurements are counted too.
                nNumMeasurement = nNumMeasurement + 1
            End If

        Next nIndex

        If nNumMeasurement > 0 Then Log(((sPath & ": ").PadRight(55) & "measurement-plugins: ".PadRight(25) & nNumMeasurement))

        ' Counts every type found, including duplicates.
        Return nCount
    End Function

    ''' <summary>
    ''' Rebuilds the strategy-block registry from this engine's own DLL, then Plugins and SDK; no
    ''' scripts and no authorization are involved.
    ''' </summary>
    Public Sub InitializeStrategyBlocks(ByVal sAppPath As String, ByVal colPaths As SortedList)
        Dim sStack As String = String.Empty

        Try
            ' No comparer is given, so names here differ when their case differs.
            gcolAllStrategyBlocks = New Generic.SortedList(Of String, String)
            gcolAllStrategyBlocksPath = New Generic.SortedList(Of String, String)

            ' The built-in blocks come from the engine's own DLL; an empty result is treated as a
            ' corrupt install.
            InitializeStrategyBlocksByDllPath(sAppPath & "\Dlls\VTVotingEngine80.dll")

            If gcolAllStrategyBlocks.Count = 0 Then
                CriticalError(TL("The installation is corrupt! %1 is missing or not properly registered. ", sAppPath & "\Dlls\VTVotingEngine80.dll") & "Reinstall the product, or contact technical support.")
            End If

            InitializeStrategyBlocksByPath(sAppPath & "\Plugins\", "*.nsl*", colPaths)
            InitializeStrategyBlocksByPath(sAppPath & "\SDK\", "*.nsl*", colPaths)


        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sStack)
        End Try
    End Sub
    ''' <summary>
    ''' Scans sDir for strategy-block DLLs the same way as the other kinds, sharing colPaths and the
    ''' rename on failure.
    ''' </summary>
    Private Sub InitializeStrategyBlocksByPath(ByVal sDir As String, ByVal sFile As String, ByVal colPaths As SortedList)
        Dim nCount As Integer
        Dim sExt As String
        Dim sPath As String

        If Not IO.Directory.Exists(sDir) Then Exit Sub

        sPath = Dir(sDir & sFile, vbNormal)

        Do While Len(sPath) > 0
            sExt = IO.Path.GetExtension(sPath)

            If (StrComp(sExt, ".DLL", CompareMethod.Text) = 0) Or (StrComp(sExt, ".nsl", CompareMethod.Text) = 0) Then
                nCount = InitializeStrategyBlocksByDllPath(sDir & sPath)
                If nCount >= 0 Then
                    If colPaths.ContainsKey(sPath) Then
                        colPaths(sPath) = CInt(colPaths(sPath)) + nCount
                    Else
                        colPaths.Add(sPath, nCount)
                    End If
                Else
                    IO.File.Move(sDir & sPath, sDir & sPath & ".IncompatibleVersion")
                End If
            End If

            sPath = Dir()

        Loop
    End Sub

    ''' <summary>
    ''' Registers each CStrategyBlockBase type by name and file, creating blocks through
    ''' CreateStrategyBlock, and returns the type count or -1 when the type scan fails.
    ''' </summary>
    Private Function InitializeStrategyBlocksByDllPath(ByVal sPath As String) As Integer
        Dim nIndex As Integer
        Dim nCount As Short
        Dim nNumStrategyBlocks As Integer

        Dim arCollection() As String
        Dim oBaseType As Type
        Dim oStrategyBlock As CStrategyBlockBase


        oBaseType = GetType(CStrategyBlockBase)
        If Not modTypeLibUtils.GetObjectsByBaseTypeNET(sPath, oBaseType, arCollection, nCount) Then
            Return -1
        End If

        For nIndex = 0 To nCount - 1

            ' The block is used only to read its name; it is not kept or disposed here.
            oStrategyBlock = CVotingEngineLib.CreateStrategyBlock(sPath, arCollection(nIndex))


            ' ContainsKey is case-sensitive here, so "Vote" and "vote" would both register.
            If gcolAllStrategyBlocks.ContainsKey(oStrategyBlock.Name) Then
                Log(TL("StrategyBlock name is not unique! StrategyBlock '%1' is defined in: %2 and in %3", oStrategyBlock.Name, gcolAllStrategyBlocks.Item(oStrategyBlock.Name), arCollection(nIndex)))
                MsgBox(TL("StrategyBlock name is not unique! StrategyBlock '%1' is defined in:\n- %2 \n\tand in \n- %3", oStrategyBlock.Name, gcolAllStrategyBlocks.Item(oStrategyBlock.Name), arCollection(nIndex)), vbExclamation, "Duplicate StrategyBlock")
            Else
                gcolAllStrategyBlocks.Add(oStrategyBlock.Name, arCollection(nIndex))
                gcolAllStrategyBlocksPath.Add(arCollection(nIndex), sPath)

                nNumStrategyBlocks = nNumStrategyBlocks + 1
            End If

        Next nIndex

        If nNumStrategyBlocks > 0 Then Log(((sPath & ": ").PadRight(55) & "stategyblock-plugins: ".PadRight(25) & nNumStrategyBlocks))

        ' Counts all types found, including duplicates.
        Return nCount
    End Function
    ''' <summary>
    ''' Moves the old Default/Version value into General/StrategyVersion the first time, then always
    ''' writes the fixed version string into Default/Version.
    ''' </summary>
    Public Sub UpdateVersion(ByRef oIni As VCheck.CIni)
        Dim sStack As String = String.Empty

        Try
            Dim sSystemVersion As String
            Dim sStrategyVersion As String


            sSystemVersion = oIni.LoadData("Default", "Version", "")
            sStrategyVersion = oIni.LoadData("General", "StrategyVersion", "")
            ' An empty StrategyVersion is taken to mean it was never set, so the current
            ' Default/Version is copied there before being overwritten; if Default/Version is also
            ' missing, "" is saved.
            If sStrategyVersion = "" Then
                oIni.SaveData("General", "StrategyVersion", sSystemVersion)
                oIni.SaveData("Default", "Version", "2005 R1")
            Else

                ' On later calls StrategyVersion is left as it is and only Default/Version is
                ' rewritten.
                oIni.SaveData("Default", "Version", "2005 R1")
            End If

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sStack)
        End Try
    End Sub
End Module
