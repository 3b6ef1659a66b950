' Loads the strategy files of the current profile, checks and compiles them, and keeps each
' strategy's enabled timeframes in step between the profile INI and the strategy file.
' LoadStrategies drives the load: it records the strategies already loaded, resets the manager,
' runs LoadVerifyCompileStrategies over the .ots files in the Strategies folder, initializes the
' manager itself, restores the saved best strategy and can confirm each strategy's symbol.
' Timeframe flags live in a section named "TimeFrameEnabled_" plus the strategy name, keyed by
' period description, both in goProfileIni and in the strategy file's INI store.
' GetTimeFrameEnabled reads only the profile copy. mbLoadingStrategies is True during a load, and
' while it is set SaveStrategyTimeFrames writes only to the profile.
Imports System.Runtime.InteropServices
Imports dao
Imports VTBase80
Imports VTUtility80
Imports VTVBA80

Partial Public Class CStrategyManager
    Inherits CStrategyBlockBase
    Implements IStrategyManager


#Region " Public Methods "

    ''' <summary>
    ''' Enumerates PROFILES\*.vtp under the application path and returns full paths through asPaths,
    ''' growing the array by one slot per match; the return value is the count. With no match the
    ''' array is left as passed in and 0 is returned.
    ''' </summary>
    Private Function GetAllProfileFilePaths(ByRef asPaths() As String) As Integer

        Dim sFile As String
        Dim nPos As Integer

        sFile = Dir(modAppUtils.AppPath & "\PROFILES\" & "*.vtp", FileAttribute.Normal)

        nPos = 0
        Do While Len(sFile) > 0
            ReDim Preserve asPaths(nPos)
            asPaths(nPos) = (modAppUtils.AppPath & "\PROFILES\" & sFile)
            nPos = nPos + 1
            ' Dir() with no argument continues the enumeration started above and returns an empty
            ' string when it is exhausted, which ends the loop.
            sFile = Dir()
        Loop

        GetAllProfileFilePaths = nPos

    End Function

    ''' <summary>
    ''' Returns False when the block's systems table lists an enabled system that is not a key of
    ''' gcolAllSystems. Missing systems whose row is disabled are ignored. The offending names are
    ''' left in msBadSystemNames for the caller to report.
    ''' </summary>
    Private Function ValidateStrategy(ByVal sUniqueID As String, ByVal oConnection As CADOConnection, Optional ByVal bSilent As Boolean = False) As Boolean
        Try
            Dim oSystemsReader As System.Data.Common.DbDataReader
            Dim sSystemName As String
            Dim strStrategy As String, strSQL As String
            Dim bAllHere As Boolean, bEnabled As Boolean
            Dim sSystem As String

            ' Cleared first so a passing block leaves no names from an earlier call.
            msBadSystemNames = ""
            bAllHere = True

            ' A block without a systems table has nothing to check and counts as valid.
            If Not oConnection.TableExists(sUniqueID & "_Systems") Then Return True

            strSQL = "SELECT [Name], System, Enabled FROM [" & sUniqueID & "_Systems] ORDER BY Name ASC"
            oSystemsReader = oConnection.GetDataReaderEx(strSQL)

            Do While oSystemsReader.Read()

                sSystemName = oSystemsReader.GetString(0)
                sSystem = oSystemsReader.GetString(1)
                ' Only the System column is matched against the loaded systems; the Name column is
                ' used just for the log and the message.
                If gcolAllSystems.ContainsKey(sSystem) = False Then
                    bEnabled = oSystemsReader.GetBoolean(2)
                    If bEnabled = True Then
                        bAllHere = False
                        ' The Data Source of the connection names the strategy file in the log
                        ' line.
                        strStrategy = oConnection.Connection("Data Source").ToString
                        msBadSystemNames = msBadSystemNames & sSystemName & ", "
                        Log("[Info] System Missing: " & sSystemName & " is enabled in block(" & sUniqueID & ") of Strategy(" & strStrategy & ") can not be located.")
                    End If
                End If
            Loop

            If bAllHere = False Then
                ' Drops the trailing ", " left by the last append; this runs only when at least
                ' one name was added, so the string is never shorter than 2. Example: missing A
                ' and B in block X give "X: A, B" followed by CRLF.
                msBadSystemNames = Left(msBadSystemNames, msBadSystemNames.Length - 2)
                msBadSystemNames = sUniqueID & ": " & msBadSystemNames & vbCrLf
            End If

            oSystemsReader.Close()
            oSystemsReader = Nothing

            Return bAllHere

        Catch e As Exception
            Log("ValidateStrategy failure: sUniqueID = " & sUniqueID & "  Message: " & e.Message)
            ' The failure is logged with the block ID and then rethrown, so the caller still sees
            ' it.
            Throw (e)
        End Try
    End Function

    ''' <summary>
    ''' Same enumeration as GetAllProfileFilePaths but for Strategies\*.ots, and it skips names the
    ''' engine will not accept. Accepted paths are packed from index 0 and the return value counts
    ''' only those.
    ''' </summary>
    Private Function GetAllStrategyFilePaths(ByRef asPaths() As String) As Integer
        Dim sFile As String
        Dim nPos As Integer
        Dim sStrategy As String

        sFile = Dir(modAppUtils.AppPath & "\Strategies\" & "*.ots", FileAttribute.Normal)
        nPos = 0
        Do While Len(sFile) > 0

            ' Keeps only files whose extension is exactly .ots, compared without regard to case,
            ' whatever else the wildcard matched.
            If StrComp(IO.Path.GetExtension(sFile), ".ots", CompareMethod.Text) = 0 Then

                ' The slot is added before the name checks; after a rejected name it is reused by
                ' the next accepted file or stays empty past the returned count.
                ReDim Preserve asPaths(nPos)
                sStrategy = IO.Path.GetFileNameWithoutExtension(sFile)
                ' Names longer than 34 characters are skipped with a log entry; a 35-character
                ' name is ignored.
                If Len(sStrategy) > 34 Then
                    Call Log(TL("Strategy name is too long. Limit to %1 characters. Ignoring strategy %2", New Object() {34, sStrategy}))
                ElseIf Len(sStrategy) <> Len(Trim(sStrategy)) Then
                    Call Log(TL("Strategy name contains superseding or trailing spaces. Ignoring strategy %1", sStrategy))
                Else
                    asPaths(nPos) = (modAppUtils.AppPath & "\Strategies\" & sFile)
                    nPos = nPos + 1
                End If
            End If
            sFile = Dir()

        Loop

        GetAllStrategyFilePaths = nPos
    End Function

    ''' <summary>
    ''' Copies the strategy file's timeframe flags into the profile: for each key in the strategy's
    ''' TimeFrameEnabled section, the profile value is overwritten where the two differ. The
    ''' strategy file wins, and keys only in the profile are left alone.
    ''' </summary>
    Private Sub UpdateTimeFrameEnabledData(ByVal sStrategy As String, ByVal oDB As Database)
        Dim bStrategy As Boolean
        Dim bProfile As Boolean
        Dim colItems As SortedList
        Dim i As Integer
        Dim nNumItems As Integer
        Dim bStrategyExist As Boolean

        ' The INI data is read through the already open database rather than by path.
        Dim oIni As CIni = New CIni(oDB.Name, "INI", "", oDB)

        bStrategyExist = IsExistTimeFrameSectionStrategy(oIni, sStrategy)
        If bStrategyExist = True Then
            ' Fills colItems with the keys of the section; its keys, in sorted order, drive the
            ' loop.
            Call oIni.GetItemListInSection("TimeFrameEnabled_" & sStrategy, colItems)
            nNumItems = colItems.Count

            For i = 0 To nNumItems - 1
                bStrategy = oIni.LoadData("TimeFrameEnabled_" & sStrategy, colItems.GetKey(i), False)
                bProfile = goProfileIni.LoadData("TimeFrameEnabled_" & sStrategy, colItems.GetKey(i), False)
                If bStrategy <> bProfile Then
                    Call goProfileIni.SaveData("TimeFrameEnabled_" & sStrategy, colItems.GetKey(i), bStrategy)
                End If
            Next i
        End If

        oIni.Dispose()
        oIni = Nothing

    End Sub

    ''' <summary>
    ''' Renames a file by appending ".ContainSystemNotFound". If that name is taken, the occupying
    ''' file is first renamed the same way, recursively, so nothing is overwritten. Example: a.ots
    ''' moves to a.ots.ContainSystemNotFound, and an older file of that name moves to
    ''' a.ots.ContainSystemNotFound.ContainSystemNotFound.
    ''' </summary>
    Private Sub FileAddExtension_ContainSystemNotFound(ByVal sOrigFile As String)
        Dim sNewFile As String = sOrigFile & ".ContainSystemNotFound"
        Dim sFile As String
        ' Dir with a full path returns the file name only if the file exists, which also ends the
        ' recursion.
        sFile = Dir(sOrigFile, FileAttribute.Normal)
        If Len(sFile) > 0 Then
            Call FileAddExtension_ContainSystemNotFound(sNewFile)
            System.IO.File.Move(sOrigFile, sNewFile)
        End If
    End Sub

    ''' <summary>
    ''' For each accepted strategy file: enabled strategies are opened, validated, synced, added to
    ''' colStrategies under their name and compiled; invalid ones have their scripts cleaned and are
    ''' disabled; disabled strategies only have their scripts cleaned. nStep records progress for
    ''' the failure log.
    ''' </summary>
    Private Sub LoadVerifyCompileStrategies(ByVal sBestStrategy As String, ByRef colValidStrategies As ArrayList, ByRef colStrategies As SortedList)

        Dim arrStrategyPaths() As String
        Dim nNumStrategies As Integer
        Dim i As Integer
        Dim sStrategyPath As String
        Dim sStrategy As String = ""
        Dim bValid As Boolean

        Dim oDB As Database
        Dim oADOConnection As OleDb.OleDbConnection
        Dim oStrategy As CStrategyMain
        Dim strNewBestStrategy As String = ""
        Dim nStep As Integer

        Try

            nStep = 1
            nNumStrategies = GetAllStrategyFilePaths(arrStrategyPaths)
            For i = 0 To nNumStrategies - 1

                sStrategyPath = arrStrategyPaths(i)
                nStep = 2
                sStrategy = IO.Path.GetFileNameWithoutExtension(sStrategyPath)
                ' With no database engine the whole load stops here, including the strategies not
                ' yet visited.
                If goDBEngine Is Nothing Then Exit Sub
                nStep = 3

                If IsStrategyEnabled(sStrategy) Then

                    nStep = 4

                    oDB = goDBEngine.OpenDatabase(sStrategyPath)

                    ' OLE DB (Jet) can't be had here; the blocks open the file through CADOConnection.
                    oADOConnection = Nothing

                    ' colValidStrategies holds the keys of strategies that were loaded before this
                    ' call; a path found there skips system validation.
                    If colValidStrategies.Contains(sStrategyPath) = False Then
                        nStep = 5
                        ' Validation happens before AddStrategy, so a strategy with unresolved
                        ' systems never enters colStrategies.
                        bValid = ValidateStrategySystems(sStrategyPath, "", False, oDB, oADOConnection)
                    Else
                        bValid = True
                    End If

                    If bValid = True Then
                        nStep = 6
                        ' The profile is updated from the strategy file before AddStrategy and
                        ' CompileStrategy run.
                        Call UpdateTimeFrameEnabledData(sStrategy, oDB)

                        nStep = 7
                        oStrategy = AddStrategy(sStrategyPath, oDB, oADOConnection)
                        ' SortedList.Add throws on a duplicate key, which would reach the Catch
                        ' below.
                        colStrategies.Add(sStrategy, oStrategy)

                        If StrComp(sStrategy, sBestStrategy, CompareMethod.Text) = 0 Then strNewBestStrategy = sBestStrategy

                        nStep = 8
                        Call oStrategy.CompileStrategy(sStrategy)

                    End If

                    ' The strategy file is closed before its scripts are cleaned and the
                    ' strategy is disabled.


                    oDB.Close()
                    ' The database is closed for both valid and invalid strategies before any
                    ' cleanup below runs.
                    oDB = Nothing

                    If bValid = False Then
                        nStep = 9
                        ' An invalid strategy loses its compiled scripts and is then disabled so
                        ' it is not offered for loading again.
                        Call CleanStrategyScripts(sStrategy)
                        nStep = 10
                        DisableStrategy(sStrategy)
                        Log("[Info] Disabled strategy: " & sStrategy)
                    End If

                Else
                    nStep = 11
                    ' Disabled strategies also have their scripts removed so no stale compiled
                    ' code remains.
                    Call CleanStrategyScripts(sStrategy)
                End If

            Next i
        Catch e As Exception
            Log("LoadVerifyCompileStrategies failure. Step=" & nStep & vbCrLf & _
                  vbTab & "Strategy=" & sStrategy & ", " & _
                        "BestStrategy Saved=" & sBestStrategy & ", " & _
                        "BestStrategy Current=" & BestStrategy & vbCrLf & _
                  vbTab & "oDB-" & oDB.Name)

            ' Rethrown after logging the step and both best-strategy values so LoadStrategies can
            ' log its own context.
            Throw (e)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the accumulated symbol warnings, or Nothing when there are none or validation is
    ''' off. While loading, mbLoadingStrategies is True so timeframe saves reach only the profile.
    ''' Exceptions accepted by FilterNativeException are logged and the function then returns
    ''' Nothing.
    ''' </summary>
    Public Function LoadStrategies(ByVal sProfilePath As String, ByVal nProfileMode As enuProfileMode, ByVal oSymbol As INSSymbol, ByVal bValidateStrategySymbols As Boolean) As String Implements IStrategyManager.LoadStrategies
        Dim sNativeStack As String = String.Empty
        Dim nStep As Integer
        Dim oNewSymbol As tSymbol

        Try
            Dim sMsg As String = Nothing
            Dim colStrategies As New SortedList
            Dim colValidStrategies As ArrayList
            Dim sCurrentStrategy As String
            Dim cBlockBase As CStrategyBlockBase
            Dim sSymbol As String
            Dim sBestStrategy As String = Nothing
            Dim tSym As INSSymbol

            sCurrentStrategy = vbNullString

            Try
                gbCacheExits = False

                nStep = 1
                mbLoadingStrategies = True

                colValidStrategies = New ArrayList
                ' Records the keys of the strategies loaded so far before Reset runs, so
                ' LoadVerifyCompileStrategies can skip revalidating them.
                For i As Integer = 0 To mcolStrategies.Count - 1
                    colValidStrategies.Add(mcolStrategies.GetKey(i))
                Next

                Reset()

                nStep = 2
                ' msProfilePath and msProfileName must be set before InitStrategy, which builds
                ' the results path from the profile name.
                msProfilePath = sProfilePath
                msProfileName = IO.Path.GetFileNameWithoutExtension(sProfilePath)

                nStep = 3
                ' The best strategy is read from the profile and kept only if a strategy of that
                ' name is loaded again below.
                sBestStrategy = goProfileIni.LoadData("General", "BestStrategy", "")
                Dim sNewBestStrategy As String = ""
                mdChangedBackTest = DateTestPeriod

                nStep = 4
                For i As Integer = 0 To colValidStrategies.Count - 1
                    Dim strXml As String = Dir(CStr(colValidStrategies(i)), FileAttribute.Normal)
                    If strXml.Length = 0 Then colValidStrategies.Remove(strXml)
                Next

                nStep = 5
                Dim arrTeStrategy() As TypeStrategyRecord
                Call GetStrategiesInfo(arrTeStrategy)

                Call LoadVerifyCompileStrategies(sBestStrategy, colValidStrategies, colStrategies)
                ' The best strategy stays when it was loaded again.
                For Each sLoaded As String In colStrategies.Keys
                    ' The match ignores case, and the loaded key's spelling is kept; if nothing
                    ' matches, BestStrategy becomes an empty string.
                    If StrComp(sLoaded, sBestStrategy, CompareMethod.Text) = 0 Then sNewBestStrategy = sLoaded
                Next

                colValidStrategies.Clear()

                nStep = 6
                ' Initializes the manager itself as a block with no path, so it gets all profile
                ' periods but no per-strategy selection is loaded.
                Call InitStrategy(Me, "")

                ' Loading ends before BestStrategy is set and symbols are checked.
                mbLoadingStrategies = False

                nStep = 7
                BestStrategy = sNewBestStrategy

                If bValidateStrategySymbols = True Then
                    nStep = 8
                    For i As Integer = 0 To colStrategies.Count - 1

                        nStep = 9
                        cBlockBase = CType(colStrategies.GetByIndex(i), CStrategyBlockBase)
                        nStep = 10
                        sCurrentStrategy = DirectCast(colStrategies.GetKey(i), String)
                        sSymbol = cBlockBase.Symbol

                        nStep = 11
                        If Len(sSymbol) > 0 Then
                            ' Pseudo-symbols that appear in this list, such as $SECTOR, are not
                            ' looked up in the profile.
                            If InStr("|$INDEX|$SECTOR|$GROUP|$SUBGROUP|", sSymbol, CompareMethod.Text) <= 0 Then
                                nStep = 12
                                ' matSymbols grows by one entry per symbol checked; mnNumSymbols
                                ' is both the new index and the count afterwards.
                                ReDim Preserve matSymbols(mnNumSymbols)
                                With oNewSymbol
                                    .sSymbol = ""
                                    .nSymbolType = -1
                                End With
                                ' oNewSymbol is reset beforehand so the lookup starts from an
                                ' empty symbol with type -1.
                                tSym = oSymbol.GetConfirmSymbol(sSymbol, "", "", -1, oNewSymbol, True)
                                If tSym Is Nothing Then
                                    sMsg = sMsg & TL("The strategy '%1' uses symbol '%2' which is not in your profile!\n", New Object() {sCurrentStrategy, sSymbol})
                                    ' An unknown symbol is still recorded, with empty country and
                                    ' exchange and type -1.
                                    matSymbols(mnNumSymbols).sSymbol = sSymbol
                                    matSymbols(mnNumSymbols).sCountry = ""
                                    matSymbols(mnNumSymbols).sExchange = ""
                                    matSymbols(mnNumSymbols).nSymbolType = -1
                                Else
                                    matSymbols(mnNumSymbols).sSymbol = tSym.Symbol
                                    matSymbols(mnNumSymbols).sCountry = tSym.Country
                                    matSymbols(mnNumSymbols).sExchange = tSym.Exchange
                                    matSymbols(mnNumSymbols).nSymbolType = tSym.SymbolType
                                End If
                                mnNumSymbols = mnNumSymbols + 1
                            End If
                        End If
                        nStep = 13
                    Next i
                    nStep = 14
                    If Len(sMsg) > 0 Then
                        ' The closing advice is appended once, after all per-strategy lines.
                        sMsg = sMsg & TL("Add this symbol to your profile. Make also sure this (index) symbol is supported by your data vendor. \nIf you use a different index symbol, you will need to modify the symbol inside the strategy.")
                    End If
                End If
                LoadStrategies = sMsg

            Catch e As Exception
                Log("LoadStrategies failure. Step=" & nStep & vbCrLf & _
                      vbTab & "Strategy=" & sCurrentStrategy & ", " & _
                            "BestStrategy Saved=" & sBestStrategy & ", " & _
                            "BestStrategy Current=" & BestStrategy & "Error: " & e.Message)

                ' Rethrown so the outer filtered handler can decide whether to log it with native
                ' stack details.
                Throw (e)
            End Try

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
        End Try
    End Function

    ''' <summary>
    ''' Deletes the compiled strategy-project scripts for the named strategy; returns True on
    ''' success and False when a filtered exception was logged.
    ''' </summary>
    Public Function CleanStrategyScripts(sStrategy As String) As Boolean
        Dim sNativeStack As String = String.Empty
        Try
            CIDE.DeleteProjectScripts(enuVBACompileProject.enuVBACPStrategy, sStrategy)
            Return True
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
        End Try
    End Function

    ''' <summary>
    ''' Shorthand for the full overload without an open database or connection.
    ''' </summary>
    Public Sub InitStrategy(ByVal oStrategy As CStrategyBlockBase, ByVal sStrategyPath As String)
        Dim sNativeStack As String = String.Empty
        Try
            Call InitStrategy(oStrategy, sStrategyPath, Nothing, Nothing)
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
        End Try
    End Sub

    ''' <summary>
    ''' Sets the block's UniqueID from the database name, or from sStrategyPath when no database is
    ''' given, and loads its settings. It then hands the block every profile period and, for a real
    ''' strategy path, the subset enabled in the profile.
    ''' </summary>
    Public Sub InitStrategy(ByVal oStrategy As CStrategyBlockBase, ByVal sStrategyPath As String, ByVal oDB As Database, ByVal oADOConn As OleDb.OleDbConnection)
        Dim sNativeStack As String = String.Empty
        Try
            Dim anPeriodicity() As enuPeriodicity
            Dim anCompression() As Short

            Dim nPos As Integer
            Dim oPeriod As CPeriod
            Dim bAll As Boolean
            Dim anPeriodicitySelected() As enuPeriodicity
            Dim anCompressionSelected() As Short
            Dim nNumTFsSelected As Integer
            Dim strPathFile As String

            If oDB Is Nothing Then
                strPathFile = sStrategyPath
            Else
                strPathFile = oDB.Name
            End If
            ' With an empty path and no database, UniqueID is left unchanged.
            If strPathFile.Length > 0 Then
                oStrategy.UniqueID = IO.Path.GetFileNameWithoutExtension(strPathFile)
            End If
            ' Results go to Results\<profile name>.otr under the application path.
            Call oStrategy.LoadSettings(sStrategyPath, msProfilePath, modAppUtils.AppPath & "\Results\" & msProfileName & ".otr", "", oDB, oADOConn)
            CVotingEngineLib.ForceGCShared()
            'Assign the timeframes in ALL period (bAll = True) to the strategy

            If mcolPeriods.Count > 0 Then
                ' Arrays are sized to the period count and filled in the order of
                ' mcolPeriods.Values; with no periods they stay Nothing and a count of 0 is
                ' passed.
                ReDim anPeriodicity(mcolPeriods.Count - 1)
                ReDim anCompression(mcolPeriods.Count - 1)

                For Each oPeriod In mcolPeriods.Values
                    With oPeriod
                        anPeriodicity(nPos) = .Periodicity
                        anCompression(nPos) = .Compression
                        nPos = nPos + 1
                    End With
                Next
            End If

            Call oStrategy.SetTimeFrames(mcolPeriods.Count, anPeriodicity, anCompression)
            ' The manager itself is initialized with an empty path, so only real strategies read
            ' their timeframe selection.
            If sStrategyPath <> "" Then
                nNumTFsSelected = LoadStrategyTimeFrames(oStrategy.UniqueID, bAll, anPeriodicitySelected, anCompressionSelected)
                Call EnableStrategyTimeframes(oStrategy, bAll, nNumTFsSelected, anPeriodicitySelected, anCompressionSelected)
            End If

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
        End Try
    End Sub

    ''' <summary>
    ''' Sizes the output arrays to the number of profile periods so GetAllTimeFrames can store every
    ''' enabled one, then returns how many were filled.
    ''' </summary>
    Public Function LoadStrategyTimeFrames(ByVal sStrategy As String, ByRef bAll As Boolean, ByRef anPeriodicity() As enuPeriodicity, ByRef anCompression() As Short) As Integer
        Dim sNativeStack As String = String.Empty
        Try
            Dim oPeriod As CPeriod
            Dim nNumTFsSelected As Integer


            If mcolPeriods.Count > 0 Then
                oPeriod = New CPeriod
                ReDim anPeriodicity(mcolPeriods.Count - 1)
                ReDim anCompression(mcolPeriods.Count - 1)
            End If

            nNumTFsSelected = GetAllTimeFrames(sStrategy, bAll, anPeriodicity, anCompression)
            Return nNumTFsSelected

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
        End Try
    End Function

    ''' <summary>
    ''' Reads the "ALL" flag (default True) and collects the periods enabled in the profile, packed
    ''' from index 0. The arrays must already hold mcolPeriods.Count entries.
    ''' </summary>
    Private Function GetAllTimeFrames(ByVal sStrategy As String, ByRef bALL As Boolean,
    ByRef anPeriodicity() As enuPeriodicity, ByRef anCompression() As Short) As Integer

        Dim nNumTFs As Integer
        Dim oPeriod As CPeriod
        Dim bAnnual As Boolean
        Dim bEnabled As Boolean

        bALL = GetTimeFrameEnabled(sStrategy, "ALL", True)

        For Each oPeriod In mcolPeriods.Values
            With oPeriod
                ' Only the periodicity enuPeriodicityfromActive defaults to enabled. With no
                ' profile section, ALL is True and only that period is selected, so the result is
                ' 1 if such a period exists.
                bAnnual = (oPeriod.Periodicity = enuPeriodicity.enuPeriodicityfromActive)
                bEnabled = GetTimeFrameEnabled(sStrategy, oPeriod.Description, bAnnual)
                If bEnabled = True Then
                    anPeriodicity(nNumTFs) = .Periodicity
                    anCompression(nNumTFs) = .Compression
                    nNumTFs = nNumTFs + 1
                End If
            End With
        Next

        GetAllTimeFrames = nNumTFs

    End Function

    ''' <summary>
    ''' Writes the strategy object's current timeframe state back as flags. The profile is compared
    ''' and changed only where it differs, and the strategy file gets the same change unless a load
    ''' is in progress.
    ''' </summary>
    Public Sub SaveStrategyTimeFrames(ByVal oStrategy As CStrategyMain)
        Dim sNativeStack As String = String.Empty
        Try
            Dim i As Integer
            Dim bEnabledStrategy As Boolean
            Dim bEnabledProfile As Boolean
            Dim oPeriod As CPeriod
            Dim oEnabledPeriod As CPeriod
            Dim sStrategy As String
            Dim sStrategyPath As String
            Dim oIni As CIni = Nothing
            Dim bFoundProfileTFE As Boolean


            sStrategy = oStrategy.UniqueID
            sStrategyPath = (modAppUtils.AppPath & "\Strategies\" & sStrategy & ".ots")
            ' The strategy file's INI is opened only outside loading; each later write to it is
            ' guarded by the same flag.
            If mbLoadingStrategies = False Then
                oIni = New CIni(sStrategyPath, "INI")
            End If

            ' Default False here, unlike the True default used when reading; a missing "ALL" key
            ' with AllTimeframes True is therefore written.
            bEnabledStrategy = GetTimeFrameEnabled(sStrategy, "ALL", False)
            If oStrategy.AllTimeframes <> bEnabledStrategy Then
                Call SetTimeFrameEnabledProfile(sStrategy, "ALL", oStrategy.AllTimeframes)
                If mbLoadingStrategies = False Then Call SetTimeFrameEnabledStrategy(oIni, sStrategy, "ALL", oStrategy.AllTimeframes)
            End If


            For Each oPeriod In mcolPeriods.Values
                bFoundProfileTFE = False
                For i = 0 To oStrategy.NumEnabledTimeframes - 1
                    oEnabledPeriod = oStrategy.GetEnabledTimeframe(i)
                    ' A profile period counts as enabled when both periodicity and compression
                    ' match one of the strategy's enabled timeframes.
                    If oPeriod.Periodicity = oEnabledPeriod.Periodicity And oPeriod.Compression = oEnabledPeriod.Compression Then
                        bEnabledProfile = GetTimeFrameEnabled(sStrategy, oPeriod.Description, False)
                        If bEnabledProfile = False Then
                            Call SetTimeFrameEnabledProfile(sStrategy, oPeriod.Description, True)
                            If mbLoadingStrategies = False Then Call SetTimeFrameEnabledStrategy(oIni, sStrategy, oPeriod.Description, True)
                        End If
                        bFoundProfileTFE = True
                        Exit For
                    End If
                Next i


                'Remove the timeframes of the profile that are not enabled in the strategy
                If Not bFoundProfileTFE Then
                    bEnabledProfile = GetTimeFrameEnabled(sStrategy, oPeriod.Description, False)
                    If bEnabledProfile = True Then
                        Call SetTimeFrameEnabledProfile(sStrategy, oPeriod.Description, False)
                        If mbLoadingStrategies = False Then Call SetTimeFrameEnabledStrategy(oIni, sStrategy, oPeriod.Description, False)
                    End If
                End If
            Next

            ' oIni exists only in this case, so disposal uses the same test.
            If mbLoadingStrategies = False Then
                oIni.Dispose()
                oIni = Nothing
            End If

            Exit Sub
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
        End Try
    End Sub

    ''' <summary>
    ''' Saves one flag to the profile under the strategy's TimeFrameEnabled section, keyed by period
    ''' description.
    ''' </summary>
    Public Sub SetTimeFrameEnabledProfile(ByVal sStrategy As String, ByVal sDescription As String, ByVal bEnable As Boolean)
        Dim sNativeStack As String = String.Empty
        Try
            Call goProfileIni.SaveData("TimeFrameEnabled_" & sStrategy, sDescription, bEnable)

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
        End Try
    End Sub

    ''' <summary>
    ''' Same key layout as the profile, written into the given strategy INI;
    ''' UpdateTimeFrameEnabledData relies on this shared layout to copy keys one by one.
    ''' </summary>
    Public Sub SetTimeFrameEnabledStrategy(ByVal oIni As CIni, ByVal sStrategy As String, ByVal sDescription As String, ByVal bEnable As Boolean)
        Dim sNativeStack As String = String.Empty
        Try
            Call oIni.SaveData("TimeFrameEnabled_" & sStrategy, sDescription, bEnable)

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
        End Try
    End Sub

    ''' <summary>
    ''' Opens the strategy file's INI by path, checks for the key in the strategy's section and
    ''' disposes it before returning.
    ''' </summary>
    Private Function IsExistTimeFrameItem(ByVal sStrategy As String, ByVal sItem As String) As Boolean
        Dim sStrategyPath As String
        Dim oIni As CIni
        Dim bExist As Boolean

        sStrategyPath = (modAppUtils.AppPath & "\Strategies\" & sStrategy & ".ots")
        oIni = New CIni(sStrategyPath, "INI")

        bExist = oIni.IsExistData("TimeFrameEnabled_" & sStrategy, sItem)

        oIni.Dispose()

        IsExistTimeFrameItem = bExist

    End Function

    Private Function IsExistTimeFrameSectionStrategy(ByVal oIni As CIni, ByVal sStrategy As String) As Boolean
        IsExistTimeFrameSectionStrategy = oIni.IsExistSection("TimeFrameEnabled_" & sStrategy)
    End Function

    Private Function IsExistTimeFrameSectionProfile(ByVal sStrategy As String) As Boolean
        IsExistTimeFrameSectionProfile = goProfileIni.IsExistSection("TimeFrameEnabled_" & sStrategy)
    End Function

    ''' <summary>
    ''' Reads one flag from the profile and returns bDefault when the key is missing; returns False
    ''' when a filtered exception was logged.
    ''' </summary>
    Public Function GetTimeFrameEnabled(ByVal sStrategy As String, ByVal sDescription As String, ByVal bDefault As Boolean) As Boolean
        Dim sNativeStack As String = String.Empty
        Try
            Return goProfileIni.LoadData("TimeFrameEnabled_" & sStrategy, sDescription, bDefault)

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
        End Try
    End Function

#End Region

#Region " Private Methods "

#End Region

End Class
