' Handles the strategy manager's results and validation work. It keeps the settings date and
' best-strategy name in ini data. Deletion and results-database calls go first to every loaded
' strategy in mcolStrategies and then, when present, to the results manager moResultsMgr. Orders
' are cleaned through one COrders object whose table is switched to each strategy's UniqueID in
' turn. GetStrategiesInfo walks every strategy file, upgrading any whose ini lacks strategy info
' by loading and re-saving it, and then reads its flags. ValidateStrategySystems loads a file's
' voting tree, opens one connection, validates every strategy in it and leaves the collected names
' in msBadSystemNames for GetBadSystemNames.
Imports System.IO
Imports System.Runtime.InteropServices
Imports VTDataStoreAPI80
Imports VTBase80
Imports VTUtility80
Imports VTVBA80
Imports VTStops80
Imports VTReportingEngine80
Imports VTLanguage80
Imports VTEditor80
Imports VTIndicators80
Imports System.Data.OleDb
Imports VTSystems80
Imports VTGraphs80
Imports dao
Imports C1.Win.C1TrueDBGrid

Partial Public Class CStrategyManager
    Inherits VTBase80.CStrategyBlockBase
    Implements IStrategyManager

    ''' <summary>
    ''' The getter returns the cached mdSettingsDate without reading disk. The setter updates that
    ''' field and writes it to the "General/ConfigDate" entry of the profile ini opened for
    ''' msUniqueID. ValidateStrategySystems sets this to Now whenever any strategy fails validation.
    ''' </summary>
    Public Property StrategyManagerSettingsDate() As DateTime
        Get
            Dim sCatchDetails As String = String.Empty

            Try

                StrategyManagerSettingsDate = mdSettingsDate

                Exit Property

            Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sCatchDetails)
                Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sCatchDetails, False)
            End Try
        End Get
        Set(ByVal dSettingsDate As Date)
            ' The setter has no Try block. If SaveData throws, the exception reaches the caller
            ' and Dispose below is skipped, while mdSettingsDate already holds the new value.
            Dim oIni As New VCheck.CIni(msProfilePath, msUniqueID)

            'save date variable
            mdSettingsDate = dSettingsDate

            'save to disk
            Call oIni.SaveData("General", "ConfigDate", mdSettingsDate)
            Call oIni.Dispose()
        End Set
    End Property

    ''' <summary>
    ''' Rebuilds the strategy's timeframe set. It clears the old set, stores bAll, then enables the
    ''' first nNumPCs periodicity/compression pairs, matched by index. Both arrays must hold at
    ''' least nNumPCs entries. For example, nNumPCs = 2 enables (anPeriodicity(0), anCompression(0))
    ''' and (anPeriodicity(1), anCompression(1)), while 0 enables no pair and only sets
    ''' AllTimeframes.
    ''' </summary>
    Private Sub EnableStrategyTimeframes(ByVal oStrategy As CStrategyMain, ByVal bAll As Boolean, ByVal nNumPCs As Integer, ByRef anPeriodicity() As VTBase80.enuPeriodicity, ByRef anCompression() As Short)
        Dim i As Integer

        ' Clearing first keeps timeframes from an earlier call from staying enabled alongside the
        ' new ones.
        Call oStrategy.ClearEnabledTimeframes()
        oStrategy.AllTimeframes = bAll
        For i = 0 To nNumPCs - 1
            Call oStrategy.EnableTimeframe(anPeriodicity(i), anCompression(i))
        Next i
    End Sub

    ''' <summary>
    ''' Removes one symbol's results, first from every loaded strategy and then from the results
    ''' manager's database. If one strategy throws, the loop stops, later strategies and the results
    ''' manager are not reached, and the exception is logged only when the native-exception filter
    ''' accepts it.
    ''' </summary>
    Public Overrides Sub DeleteSymbolResults(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As VTBase80.enuSymbolType)
        Dim oStrategy As CStrategyMain
        Dim sCatchDetails As String = String.Empty

        Try

            'delete symbol results from each strategy
            For Each oStrategy In mcolStrategies.Values
                ' The symbol is identified by the four values symbol, country, exchange and symbol
                ' type, and every level receives the same four.
                Call oStrategy.DeleteSymbolResults(sSymbol, sCountry, sExchange, nSymbolType)
            Next oStrategy

            'without a results manager there are no stored results to delete
            If moResultsMgr Is Nothing Then Exit Sub

            'call results manager to kill symbol from database
            Call moResultsMgr.DeleteSymbolResults(sSymbol, sCountry, sExchange, nSymbolType)

            Exit Sub

        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sCatchDetails)
            Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sCatchDetails, False)
        End Try
    End Sub

    ''' <summary>
    ''' Looks up the stored result for this manager's msUniqueID and the given symbol identity. It
    ''' returns Nothing when there is no results manager, and also when an exception is caught and
    ''' logged, because the function then ends without a value.
    ''' </summary>
    Public Function GetResult(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As VTBase80.enuSymbolType) As VTBase80.CVotingResultBase Implements IStrategyManager.GetResult
        Dim sCatchDetails As String = String.Empty

        Try

            'call results manager to load result from database
            If moResultsMgr Is Nothing Then Return Nothing
            Return moResultsMgr.GetResult(msUniqueID, sSymbol, sCountry, sExchange, nSymbolType)

        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sCatchDetails)
            Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sCatchDetails, False)
        End Try
    End Function

    ''' <summary>
    ''' Builds a CVotingSignals object from the supplied reader. The reader is neither opened nor
    ''' closed here, and a caught exception yields Nothing.
    ''' </summary>
    Public Function GetSignals(ByVal oBinReader As System.IO.BinaryReader) As VTBase80.CVotingSignalsBase Implements IStrategyManager.GetSignals
        Dim sCatchDetails As String = String.Empty

        Try

            'load signals from file
            Return New CVotingSignals(oBinReader)

        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sCatchDetails)
            Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sCatchDetails, False)
        End Try
    End Function

    ''' <summary>
    ''' Fills atStrategyInfo with one entry per strategy file and returns the file count. Zero files
    ''' give ReDim(-1), an empty array, and a result of 0. Each file's failure is logged, flagged
    ''' through SetErrorOccurred and skipped, so that entry keeps its name but default flags. When
    ''' goDBEngine is Nothing, only the names are filled.
    ''' </summary>
    Public Function GetStrategiesInfo(ByRef atStrategyInfo() As VTBase80.TypeStrategyRecord) As Integer
        Dim i As Integer
        Dim oProgressForm As frmProgress
        Dim sStrategies() As String
        Dim nNumStrategies As Integer
        Dim sStrategy As String
        Dim oDB As Database
        Dim oADOConn As OleDbConnection
        Dim oOldStrategy As CStrategyBlockBase
        Dim oStrategyIni As VCheck.CIni
        Dim sCatchDetails As String = String.Empty

        Try

            ' The progress form is created hidden and shown only when some file actually needs an
            ' upgrade. The outer Finally closes it on every exit path, including the Return.
            oProgressForm = New frmProgress
            Try
                With oProgressForm
                    .Initialize(0, 100, New System.IntPtr(goMainWindow.Handle), TL("Strategy Upgrade Progress"), False)
                    .Message = TL("Please wait while strategies are being upgraded.")
                End With

                ' GetAllStrategyFilePaths fills sStrategies ByRef and returns how many paths it
                ' holds, which sets the array size below.
                nNumStrategies = GetAllStrategyFilePaths(sStrategies)
                ReDim atStrategyInfo(nNumStrategies - 1)
                For i = 0 To nNumStrategies - 1
                    Try

                        sStrategy = sStrategies(i)
                        ' The name is set before any database work, so even an entry whose upgrade
                        ' fails carries its name.
                        atStrategyInfo(i).sName = Path.GetFileNameWithoutExtension(sStrategy)

                        'if no database just attempt to read info
                        If goDBEngine Is Nothing Then Continue For
                        oStrategyIni = New VCheck.CIni(sStrategy, "Ini")
                        'test whether strategy needs to be upgraded
                        If Not CStrategyMain.HasStrategyInfo(oStrategyIni) Then
                            'show upgrade progress
                            oProgressForm.Show()
                            ' Refresh paints the form at once, before the long load and save
                            ' below.
                            oProgressForm.Refresh()
                            'open database
                            oDB = goDBEngine.OpenDatabase(sStrategy, False, False, Nothing)
                            ' OLE DB (Jet) can't be had here; the blocks open the file through CADOConnection.
                            oADOConn = Nothing
                            'load strategy
                            oOldStrategy = New CStrategyMain
                            ' The UniqueID is the bare file name, the same value stored in sName
                            ' above.
                            oOldStrategy.UniqueID = Path.GetFileNameWithoutExtension(sStrategy)
                            ' Loaded with the DAO database of the file (oDB.Name). It is released,
                            ' with garbage collection and a DAO cache refresh in between, before
                            ' SaveSettings writes the file.
                            oOldStrategy.LoadSettings(sStrategy, msProfilePath, AppPath & "\Results\" & msProfileName & ".otr", "", oDB, oADOConn)
                            'force garbage collection
                            CVotingEngineLib.ForceGCShared()
                            'let Access recover resources too
                            goDBEngine.Idle(dao.IdleEnum.dbRefreshCache)
                            'save strategy
                            oOldStrategy.SaveSettings(sStrategy, False)
                            ' The strategy is held as CStrategyBlockBase, so it is cast to reach
                            ' CStrategyMain.Dispose. It is released before the database is closed
                            ' and before the ini is reopened.
                            CType(oOldStrategy, CStrategyMain).Dispose()
                            oOldStrategy = Nothing
                            'release database
                            oDB.Close()
                            oDB = Nothing
                            'flush ini
                            oStrategyIni.Dispose()
                            oStrategyIni = Nothing
                            ' A new ini object is created after the save, so GetStrategyInfo reads
                            ' the file as SaveSettings left it and not through the object opened
                            ' before the upgrade.
                            oStrategyIni = New VCheck.CIni(sStrategy, "Ini")
                        End If
                        'load info from strategy
                        CStrategyMain.GetStrategyInfo(oStrategyIni, atStrategyInfo(i).bMechanicalExits, atStrategyInfo(i).bNonOptimized, atStrategyInfo(i).bDynOptimized, atStrategyInfo(i).bUsesOptions)
                        ' The four flags are written ByRef straight into the array element.
                        ' Progress is then set to CInt((i + 1) / n * 100). With 3 files, the
                        ' second gives 66.67, shown as 67, and the last gives 100. Files skipped
                        ' by Continue For or by a failure do not move the bar.
                        oStrategyIni.Dispose()
                        oStrategyIni = Nothing
                        'update progress
                        oProgressForm.UpdateProgress(CInt((i + 1) / nNumStrategies * 100))
                    Catch ex As Exception
                        ' Everything below releases only what this file left open. Each object is
                        ' checked for Nothing and reset to Nothing, so the next iteration neither
                        ' reuses it nor releases it a second time.
                        Call modOTError.Log("GetStrategiesInfo failure - Strategy: " & Path.GetFileNameWithoutExtension(sStrategy) & ", Error: " & ex.Message)
                        Call modOTError.SetErrorOccurred(True)
                        'release whatever this strategy left open
                        If Not oADOConn Is Nothing Then
                            oADOConn.Dispose()
                            oADOConn = Nothing
                        End If
                        If Not oOldStrategy Is Nothing Then
                            CType(oOldStrategy, CStrategyMain).Dispose()
                            oOldStrategy = Nothing
                        End If
                        If Not oDB Is Nothing Then
                            oDB.Close()
                            oDB = Nothing
                        End If
                        If Not oStrategyIni Is Nothing Then
                            oStrategyIni.Dispose()
                            oStrategyIni = Nothing
                        End If
                    End Try
                Next i

                ' Returning inside the Try still runs the Finally, so the progress form is closed
                ' before the caller resumes.
                Return nNumStrategies

            Finally
                If Not oProgressForm Is Nothing Then
                    oProgressForm.Close()
                    oProgressForm = Nothing
                End If
            End Try

        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sCatchDetails)
            ' A caught exception here makes the function return 0, even though atStrategyInfo may
            ' already have been resized and partly filled.
            Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sCatchDetails, False)
        End Try
    End Function

    ''' <summary>
    ''' Delegates to the shared CResultsMgr.DeleteAllResults with the given path and strategy name.
    ''' Neither the loaded strategies nor moResultsMgr are touched.
    ''' </summary>
    Public Sub DeleteStrategyResults(ByVal sResultsPath As String, ByVal sStrategy As String)
        Dim sCatchDetails As String = String.Empty

        Try


            'delete results
            Call CResultsMgr.DeleteAllResults(sResultsPath, sStrategy)

            Exit Sub

        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sCatchDetails)
            Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sCatchDetails, False)
        End Try
    End Sub

    ''' <summary>
    ''' sKeepFilter chooses the deletion rule at every level. An empty filter deletes what is not in
    ''' the profile database's list. A non-empty filter deletes by that filter, using the data
    ''' database path and bStaticList. The filter's Length is read, so it must not be Nothing.
    ''' </summary>
    Public Sub CleanupResultsDatabase(ByVal sProfileName As String, ByVal sProfileDBPath As String, ByVal sOmniDataDBPath As String, ByVal sKeepFilter As String, ByVal bStaticList As Boolean)
        Dim oOrders As COrders
        Dim oStrategy As CStrategyMain
        Dim sCatchDetails As String = String.Empty

        Try


            ' Without a results database nothing is cleaned, and the method returns quietly.
            If goDBResults Is Nothing Then Exit Sub

            oOrders = New COrders
            ' One COrders object serves the whole cleanup. It starts on the table chosen by this
            ' initialization, and the loop later switches it to each strategy's table.
            Call oOrders.Initialize("", Nothing)

            Try

                If sKeepFilter.Length = 0 Then
                    Call oOrders.DeleteSymbolsNotInFL(sProfileDBPath)
                Else
                    Call oOrders.DeleteSymbolsByFilter(sProfileDBPath, sOmniDataDBPath, sKeepFilter, bStaticList)
                End If
                ' Cleanup runs after the deletion, so it works on what the deletion left.
                Call oOrders.CleanupTable("")
                For Each oStrategy In mcolStrategies.Values
                    ' The table must be switched before each cleanup and deletion. Otherwise they
                    ' would act on the previous strategy's table again.
                    Call oOrders.ChangeOrdersTable(oStrategy.UniqueID)
                    Call oOrders.CleanupTable("")
                    If sKeepFilter.Length = 0 Then
                        Call oStrategy.DeleteResultsNotInFL(sProfileDBPath)
                    Else
                        Call oStrategy.DeleteResultsByFilter(sProfileDBPath, sOmniDataDBPath, sKeepFilter, bStaticList)
                    End If
                Next oStrategy
                ' The results manager is optional, so its results are cleaned only when it exists.
                If Not moResultsMgr Is Nothing Then
                    If sKeepFilter.Length = 0 Then
                        Call moResultsMgr.DeleteResultsNotInFL(sProfileDBPath, "")
                    Else
                        Call moResultsMgr.DeleteResultsByFilter(sProfileDBPath, sOmniDataDBPath, "", sKeepFilter, bStaticList)
                    End If
                End If
                'delete empty records (these appear to be left over from cleanup - no results)
                Call oOrders.CleanupTable("PatternAnalysis")
                ' The two pattern tables are cleaned last, after every other deletion has run.
                Call oOrders.CleanupTable("PatternResults")
            Finally
                ' Disposed in Finally, so the orders object is released even when a deletion step
                ' throws.
                Call oOrders.Dispose()
            End Try

            Exit Sub

        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sCatchDetails)
            Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sCatchDetails, False)
        End Try
    End Sub

    ''' <summary>
    ''' Each strategy releases its results database first, then moResultsMgr is disposed. The field
    ''' is not set to Nothing, and AcquireResultsDatabase later calls Initialize on that same
    ''' object.
    ''' </summary>
    Public Overrides Sub ReleaseResultsDatabase()
        Dim oStrategy As CStrategyMain
        Dim sCatchDetails As String = String.Empty

        Try


            For Each oStrategy In mcolStrategies.Values
                Call oStrategy.ReleaseResultsDatabase()
            Next oStrategy
            If Not moResultsMgr Is Nothing Then
                Call moResultsMgr.Dispose()
            End If

            Exit Sub

        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sCatchDetails)
            Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sCatchDetails, False)
        End Try
    End Sub

    ''' <summary>
    ''' Attaches every strategy and then moResultsMgr to sResultsDB. The manager is initialized with
    ''' this manager's msUniqueID.
    ''' </summary>
    Public Overrides Sub AcquireResultsDatabase(ByVal sResultsDB As String)
        Dim oStrategy As CStrategyMain
        Dim sCatchDetails As String = String.Empty

        Try

            For Each oStrategy In mcolStrategies.Values
                Call oStrategy.AcquireResultsDatabase(sResultsDB)
            Next oStrategy
            If Not moResultsMgr Is Nothing Then
                Call moResultsMgr.Initialize(sResultsDB, msUniqueID)
            End If

            Exit Sub

        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sCatchDetails)
            Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sCatchDetails, False)
        End Try
    End Sub

    ''' <summary>
    ''' Deletes a symbol's orders from the table COrders starts on and then from each strategy's
    ''' table, switching tables before each delete. Unlike the results methods, no exchange is
    ''' passed. Dispose sits in Finally, so it runs even when a delete throws.
    ''' </summary>
    Public Sub DeleteSymbolOrders(ByVal sProfileName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal nSymbolType As VTBase80.enuSymbolType) Implements IStrategyManager.DeleteSymbolOrders
        Dim oOrders As COrders
        Dim oStrategy As CStrategyMain
        Dim sCatchDetails As String = String.Empty

        Try

            oOrders = New COrders
            Call oOrders.Initialize("", Nothing)
            Try
                Call oOrders.DeleteSymbolOrders(sSymbol, sCountry, nSymbolType)
                For Each oStrategy In mcolStrategies.Values
                    Call oOrders.ChangeOrdersTable(oStrategy.UniqueID)
                    Call oOrders.DeleteSymbolOrders(sSymbol, sCountry, nSymbolType)
                Next oStrategy
            Finally
                Call oOrders.Dispose()
            End Try

            Exit Sub

        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sCatchDetails)
            Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sCatchDetails, False)
        End Try
    End Sub

    ''' <summary>
    ''' The strategy's own orders table is chosen by name at Initialize, and all of its orders are
    ''' removed.
    ''' </summary>
    Public Sub DeleteStrategyOrders(ByVal sProfileName As String, ByVal sStrategyName As String)
        Dim oOrders As COrders
        Dim sCatchDetails As String = String.Empty

        Try

            oOrders = New COrders
            Call oOrders.Initialize(sStrategyName, Nothing)
            Call oOrders.DeleteAllOrders()
            Call oOrders.Dispose()

            Exit Sub

        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sCatchDetails)
            Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sCatchDetails, False)
        End Try
    End Sub

    ''' <summary>
    ''' The counter i starts at 0 by default. The array is sized from Count, so an empty collection
    ''' gives an empty array and a result of 0. Names appear in the collection's enumeration order.
    ''' </summary>
    Public Function GetStrategyNames(ByRef asStrategyNames() As String) As Integer Implements IStrategyManager.GetStrategyNames
        Dim nNumStrategies As Integer
        Dim i As Integer
        Dim oStrategy As CStrategyMain
        Dim sCatchDetails As String = String.Empty


        Try

            ReDim asStrategyNames(mcolStrategies.Count - 1)
            For Each oStrategy In mcolStrategies.Values
                asStrategyNames(i) = oStrategy.UniqueID
                i += 1
            Next oStrategy
            GetStrategyNames = i

            Exit Function

        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sCatchDetails)
            Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sCatchDetails, False)
        End Try
    End Function

    ''' <summary>
    ''' The getter reads the profile ini on every call and returns an empty string when the entry is
    ''' missing. The setter saves and raises BestStrategyChanged only when the value differs. If the
    ''' current value is "A", setting "A" does nothing, while setting "B" saves it and raises the
    ''' event once.
    ''' </summary>
    Public Property BestStrategy() As String Implements IStrategyManager.BestStrategy
        Get
            Dim sCatchDetails As String = String.Empty

            Try


                BestStrategy = goProfileIni.LoadData("General", "BestStrategy", "")

                Exit Property

            Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sCatchDetails)
                Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sCatchDetails, False)
            End Try
        End Get
        Set(ByVal sValue As String)
            Dim sCurrentStrat As String

            'raise best strategy changed event if needed
            sCurrentStrat = BestStrategy
            If sCurrentStrat <> sValue Then
                Call goProfileIni.SaveData("General", "BestStrategy", sValue)
                RaiseEvent BestStrategyChanged()
            End If
        End Set
    End Property

    ''' <summary>
    ''' The shortest overload. It validates with messages allowed and with no open database or
    ''' connection, so the file at sStrategyPath is opened.
    ''' </summary>
    Public Function ValidateStrategySystems(ByVal sStrategyPath As String, ByVal sStrategyPassWord As String) As Boolean
        'the strategy's password is passed on to open its database
        Dim sCatchDetails As String = String.Empty

        Try

            Return ValidateStrategySystems(sStrategyPath, sStrategyPassWord, False, Nothing, Nothing)

        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sCatchDetails)
            Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sCatchDetails, False)
        End Try
    End Function

    ''' <summary>
    ''' Same as the shortest overload, but passes bSilent through to each strategy's validation.
    ''' </summary>
    Public Function ValidateStrategySystems(ByVal sStrategyPath As String, ByVal sStrategyPassWord As String, ByVal bSilent As Boolean) As Boolean
        Dim sCatchDetails As String = String.Empty

        Try

            Return ValidateStrategySystems(sStrategyPath, sStrategyPassWord, bSilent, Nothing, Nothing)

        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sCatchDetails)
            Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sCatchDetails, False)
        End Try
    End Function

    ''' <summary>
    ''' Validates every strategy in a file's voting tree over one connection and returns True only
    ''' if all pass. A caught exception makes it return False.
    ''' </summary>
    Public Function ValidateStrategySystems(ByVal sStrategyPath As String, ByVal sStrategyPassWord As String, ByVal bSilent As Boolean, ByVal oDB As Database, ByVal oADOConn As System.Data.OleDb.OleDbConnection) As Boolean
        Dim bOk As Boolean
        Dim bSystemOk As Boolean
        Dim sList As SortedList
        Dim oStrategy As CStrategyBlockBase
        Dim oDBConn As VTUtility80.CADOConnection
        Dim oVotingTree As CVotingTree
        Dim sBadSystemNames As String
        Dim sCatchDetails As String = String.Empty
        Dim sStrategy As String
        Dim sDBPath As String

        Try

            oVotingTree = New CVotingTree
            sList = New SortedList
            bSystemOk = True
            bOk = True
            ' The flag is set first, so GetBadSystemNames returns msBadSystemNames after any call
            ' here, even one that throws.
            mbValidateStrategySystemsCalled = True

            If oDB Is Nothing Then
                ' When a DAO database is supplied, its Name is the path the tree is loaded from.
                ' Otherwise sStrategyPath is used.
                sDBPath = sStrategyPath
            Else
                sDBPath = oDB.Name
            End If

            'load strategy tree file
            oVotingTree = New CVotingTree
            Call oVotingTree.Load(sDBPath, "_VotingTree", sStrategyPassWord, oDB)
            'get strategies from file
            sList = oVotingTree.GetStrategies


            ' Without a supplied OLE DB connection, a new one is built from the path and password.
            ' Otherwise the supplied connection is wrapped.
            If oADOConn Is Nothing Then
                oDBConn = New VTUtility80.CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & sStrategyPath, sStrategyPassWord)
            Else
                oDBConn = New VTUtility80.CADOConnection(oADOConn)
            End If

            ' A supplied connection may already be open, so Open is called only when the
            ' connection is closed.
            If oDBConn.State = ConnectionState.Closed Then
                'open connection
                oDBConn.Open()
            End If

            Try
                'verify systems - verifying each individually will
                'report all bad systems and save where the error occured
                For Each oStrategy In sList.Values
                    ' ValidateStrategy leaves the failing names in msBadSystemNames, which is
                    ' copied right after each failed call. If A passes, B fails with "X" and C
                    ' fails with "Y", the result is "XY", with no separator added here, and bOk is
                    ' False.
                    sStrategy = oStrategy.UniqueID
                    bSystemOk = ValidateStrategy(sStrategy, oDBConn, bSilent)
                    'every strategy is validated, also after one fails
                    bOk = bOk And bSystemOk
                    If Not bSystemOk Then sBadSystemNames = sBadSystemNames & msBadSystemNames
                Next oStrategy

                'if any bad
                If Not bOk Then
                    'force check of all info
                    StrategyManagerSettingsDate = Now
                End If
                ' The accumulated list replaces the value from the last single call. When every
                ' strategy passes, it is left Nothing.
                msBadSystemNames = sBadSystemNames

            Finally
                'close connection
                oDBConn.Close()
                ' The wrapper is closed and disposed in Finally, so it is released even if a
                ' validation throws.
                oDBConn.Dispose()
                oDBConn = Nothing
            End Try
            'release resources
            sList.Clear()
            sList = Nothing
            oVotingTree = Nothing

            ' bOk is False if any strategy failed; the list of failed names stays readable through
            ' GetBadSystemNames.
            Return bOk

        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sCatchDetails)
            Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sCatchDetails, False)
        End Try
    End Function

    ''' <summary>
    ''' Returns an empty string until ValidateStrategySystems has been called. After that, it
    ''' returns the names collected by the most recent run.
    ''' </summary>
    Public Function GetBadSystemNames() As String
        Dim sCatchDetails As String = String.Empty

        Try

            If mbValidateStrategySystemsCalled Then
                GetBadSystemNames = msBadSystemNames
                Exit Function
            End If
            GetBadSystemNames = ""

            Exit Function

        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sCatchDetails)
            Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sCatchDetails, False)
        End Try
    End Function

End Class
