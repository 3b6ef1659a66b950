' Implements the block-level members of a strategy manager that combines a set of strategies with
' a ranking block (moRanking) and a voting block (moVote). Summary queries fold over every
' CStrategyMain in mcolStrategies, while settings are loaded, saved and edited by passing through
' to moRanking and moVote and storing two signal flags in the profile's General section. Calls
' that carry a strategy path or unique ID go to the matching strategy; an empty ID stands for the
' whole combined system. Each member logs any exception that FilterNativeException accepts, along
' with the native stack it fills in, and then returns its type's default value.
Option Strict Off
Option Explicit On

Imports System.ComponentModel
Imports System.Data.OleDb
Imports System.Runtime.InteropServices

Imports VTBase80
Imports VTBase80.modMain
Imports VTBase80.modOTError
Imports VTDataStoreAPI80
Imports VTReportingEngine80.COrders
Imports VTUtility80
Imports VTUtility80.modUtility

Partial Public Class CStrategyManager
    Inherits CStrategyBlockBase

    Public Overrides ReadOnly Property Trainable() As enuAITrain
        Get
            Dim sNativeStack As String = String.Empty
            Try
                Dim enu As enuAITrain
                Dim nTrained As enuAITrain = enuAITrain.enuAITrainNone
                ' Any GA_NN strategy decides the result at once. Otherwise LGDS_Dynamic wins
                ' if any strategy reports it. With no such strategy, or an empty collection,
                ' the result is enuAITrainNone.
                For Each oStrategy As CStrategyMain In mcolStrategies.Values
                    ' Trainable may be read twice per strategy: once for the GA_NN test and again
                    ' for the LGDS_Dynamic test when the first does not match.
                    If oStrategy.Trainable = enuAITrain.GA_NN Then
                        Return enuAITrain.GA_NN
                    ElseIf oStrategy.Trainable = enuAITrain.LGDS_Dynamic Then
                        nTrained = enuAITrain.LGDS_Dynamic

                    End If
                Next
                enu = nTrained
                Return enu
            Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeStack)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
            End Try
        End Get
    End Property
    ''' <summary>
    ''' Or evaluates both blocks' Dirty flags. The result is True when either the voting or the
    ''' ranking settings have changed since they were loaded or saved.
    ''' </summary>
    Public Overrides ReadOnly Property Dirty() As Boolean
        Get
            Dim sNativeStack As String = String.Empty
            Try
                Return moVote.Dirty Or moRanking.Dirty
            Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeStack)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Returns the latest date among the manager's own settings date and each strategy's date. For
    ''' example, if the manager's date is T and two strategies report T minus two days and T plus
    ''' four days, the loop ends with T plus four days. With no strategies, the result is
    ''' mdSettingsDate.
    ''' </summary>
    Public Overrides ReadOnly Property SettingsDate() As Date Implements IStrategyManager.SettingsDate
        Get
            Dim sNativeStack As String = String.Empty
            Try
                Dim dt As Date

                dt = mdSettingsDate
                For Each oStrategy As CStrategyMain In mcolStrategies.Values
                    If oStrategy.SettingsDate > dt Then
                        dt = oStrategy.SettingsDate
                    End If
                Next
                Return dt

            Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeStack)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' The system counts as mechanical only if every strategy reports mechanical exits. The loop
    ''' stops at the first strategy that does not. An empty collection leaves bMechanical True.
    ''' </summary>
    Public Overrides Function MechanicalExits() As Boolean
        Dim sNativeStack As String = String.Empty
        Try
            Dim bMechanical As Boolean = True

            For Each oStrategy As CStrategyMain In mcolStrategies.Values
                If oStrategy.MechanicalExits() = False Then
                    bMechanical = False
                    Exit For
                End If
            Next

            Return bMechanical
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
        End Try
        Return False
    End Function
    ''' <summary>
    ''' Returns True as soon as any strategy uses options. With no strategies, or none that use
    ''' options, the function ends without a Return and yields False.
    ''' </summary>
    Public Overrides Function UsesOptions() As Boolean
        Dim sNativeStack As String = String.Empty
        Try
            For Each oStrategy As CStrategyMain In mcolStrategies.Values
                If oStrategy.UsesOptions() Then
                    Return True
                End If
            Next

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
        End Try
    End Function

    ''' <summary>
    ''' Passes Nothing for both database handles, so the full overload opens the profile database
    ''' itself and closes it again before returning.
    ''' </summary>
    Public Overrides Sub LoadSettings(ByVal sStrategyPath As String, ByVal sProfilePath As String, ByVal sResultsPath As String, ByVal sStrategyPassWord As String)
        Dim sNativeStack As String = String.Empty
        Try
            ' Voting Engine does not look in StrategyPath
            LoadSettings(sStrategyPath, sProfilePath, sResultsPath, sStrategyPassWord, Nothing, Nothing)
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
        End Try
    End Sub

    Public Overrides Sub LoadSettings(ByVal sStrategyPath As String, ByVal sProfilePath As String, ByVal sResultsPath As String, ByVal sStrategyPassWord As String, _
        ByVal oDB As DAO.Database, ByVal oADOConn As OleDbConnection)
        Dim sNativeStack As String = String.Empty
        Try
            Dim oIni As CIni
            Dim oDBMe As DAO.Database

            ' Any earlier results manager is disposed before a new one is built, so loading twice
            ' does not leave the old one alive.
            If Not moResultsMgr Is Nothing Then
                moResultsMgr.Dispose()
                moResultsMgr = Nothing
            End If
            moResultsMgr = New CResultsMgr(sResultsPath, msUniqueID)

            ' Always use BaseFolder
            If oDB Is Nothing Or oADOConn Is Nothing Then
                ' The database is opened here when either handle is missing. It is closed
                ' again below whenever it was opened here.
                oDBMe = goDBEngine.OpenDatabase(msProfilePath)
                oIni = New CIni(sProfilePath, msUniqueID, , oDBMe)
            Else
                oDBMe = oDB
                oIni = New CIni(msProfilePath, msUniqueID, , oDBMe)
            End If

            CheckVersion(oIni)

            ' A stored ConfigDate equal to the 1970 default means no date has been saved yet. In
            ' that case the current time is stamped and written back, so later loads read a fixed
            ' date.
            mdSettingsDate = oIni.LoadData("General", "ConfigDate", #1/1/1970#)
            If mdSettingsDate = #1/1/1970# Then
                mdSettingsDate = Now
                oIni.SaveData("General", "ConfigDate", mdSettingsDate)

            End If

            ' Both blocks load through the same open database handle, so these calls must come
            ' before oDBMe is closed below.
            moRanking.LoadSettings(msProfilePath, sProfilePath, sResultsPath, sStrategyPassWord, oDBMe, oADOConn)
            moVote.LoadSettings(msProfilePath, msProfilePath, sResultsPath, sStrategyPassWord, oDBMe, oADOConn)

            ' Both flags default to True when the profile has no stored value for them.
            mbExitOnReversingSignals = oIni.LoadData("General", "UseReversing", True)
            mbUseReinforcingSignals = oIni.LoadData("General", "UseReinforcing", True)

            ' The ini object was built on oDBMe, so it is disposed before that database is closed.
            oIni.Dispose()
            oIni = Nothing

            If Not oDBMe Is oDB Then
                oDBMe.Close()
                oDBMe = Nothing

            End If

            goProcess.ProcessMajor = ""

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
        End Try
    End Sub

    ''' <summary>
    ''' sPath is not used; everything is written under msProfilePath. The ranking and voting blocks
    ''' save first, then the two General flags. The CIni here is built without a database handle.
    ''' </summary>
    Public Overrides Sub SaveSettings(ByVal sPath As String, ByVal bReSave As Boolean)
        Dim sNativeStack As String = String.Empty
        Try
            Dim oIni As CIni


            moRanking.SaveSettings(msProfilePath, bReSave)
            moVote.SaveSettings(msProfilePath, bReSave)

            oIni = New CIni(msProfilePath, msUniqueID)
            oIni.SaveData("General", "UseReversing", mbExitOnReversingSignals)
            oIni.SaveData("General", "UseReinforcing", mbUseReinforcingSignals)
            oIni.Dispose()

            goProcess.ProcessMajor = ""
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
        End Try
    End Sub

    ''' <summary>
    ''' Forwards to EditSettingsEx with Nothing for both delegates, so delAddBlock is not passed on.
    ''' </summary>
    Public Overrides Function EditSettings(ByVal sProfileName As String, ByVal sStrategyPath As String, ByVal delAddBlock As DelegateAddStrategyMakerBlock) As Boolean
        Dim sNativeStack As String = String.Empty
        Try
            EditSettings = EditSettingsEx(sProfileName, sStrategyPath, Nothing, Nothing)
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
        End Try
    End Function
    ''' <summary>
    ''' A non-empty sStrategyPath edits only that strategy, and an unknown path raises an exception
    ''' that goes through the usual filter. An empty path opens the manager dialog for the ranking
    ''' and voting blocks and the two signal flags. The function returns True only when the dialog
    ''' is confirmed and something actually changed.
    ''' </summary>
    Public Overrides Function EditSettingsEx(ByVal sProfileName As String, ByVal sStrategyPath As String, ByVal delAddParam As DelegateAddStrategyFinderParameter, ByVal delAddBlock As DelegateAddStrategyMakerBlock) As Boolean
        Dim bChanged As Boolean
        Dim bOK As Boolean
        Dim sNativeStack As String = String.Empty

        Try
            If Len(sStrategyPath) > 0 Then
                If mcolStrategies.Contains(sStrategyPath) = False Then
                    Throw New Exception("EditSettings called with invalid strategy: " & sStrategyPath)
                End If
                With CType(mcolStrategies(sStrategyPath), CStrategyMain)
                    Return .EditSettingsEx(sProfileName, sStrategyPath, delAddParam, delAddBlock)
                End With
            Else
                Dim f As New frmStrategyManager
                Dim bExitOnReversingSignals As Boolean
                Dim bUseReinforcingSignals As Boolean

                bChanged = False
                'Edit Ranking
                With moRanking
                    ' Both blocks fill their controls before the dialog is shown, so the user
                    ' starts from the current settings.
                    .InitUI(f.ctlBlockSystemRanking1, True, delAddParam)
                End With
                'Edit Voting
                With moVote
                    .InitUI(f.ctlBlockVoting1, True, True, False)
                End With

                With f
                    .SetValues(mbExitOnReversingSignals, mbUseReinforcingSignals)
                    bOK = CBool(.ShowDialog() = DialogResult.OK)

                    ' Values are copied back from the UI only on OK. A cancelled dialog leaves the
                    ' blocks, the flags and the saved settings untouched.
                    If bOK Then
                        moRanking.GetValuesFromUI(f.ctlBlockSystemRanking1)
                        moVote.GetValuesFromUI(f.ctlBlockVoting1)

                        .GetValues(bExitOnReversingSignals, bUseReinforcingSignals)
                        If bExitOnReversingSignals <> mbExitOnReversingSignals Then
                            mbExitOnReversingSignals = bExitOnReversingSignals
                            bChanged = True
                        End If

                        If bUseReinforcingSignals <> mbUseReinforcingSignals Then
                            mbUseReinforcingSignals = bUseReinforcingSignals
                            bChanged = True
                        End If
                        ' Dirty is read after GetValuesFromUI, so edits made in the ranking or
                        ' voting controls count as changes alongside the two flag comparisons.
                        bChanged = bChanged OrElse Dirty
                        If bChanged Then
                            ' When anything changed, every stored order for the profile is
                            ' deleted, so orders produced under the old settings are not kept.
                            VTReportingEngine80.COrders.DeleteAllOrders(sProfileName, "")
                        End If
                        ' Settings are saved on every OK, even when nothing changed. The return
                        ' value still reports no change in that case.
                        SaveSettings("", False)
                    End If

                End With
                f.Dispose()
                Return bOK And bChanged
            End If
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
        End Try

    End Function

    ''' <summary>
    ''' Only a path that is a key in mcolStrategies is accepted. Any other path raises an exception,
    ''' and the matching strategy then deletes its own settings.
    ''' </summary>
    Public Overrides Sub DeleteSettings(ByVal sPath As String)
        Dim sNativeStack As String = String.Empty
        Try
            If mcolStrategies.Contains(sPath) = False Then
                Throw New Exception("DeleteSettings called with invalid strategy: " & sPath)
            End If
            With CType(mcolStrategies(sPath), CStrategyMain)
                .DeleteSettings(sPath)
            End With
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
        End Try
    End Sub

    ''' <summary>
    ''' For each strategy, the passed time frames are applied first. The strategy's previously
    ''' stored time frames are then loaded and enabled alongside them, and the merged set is saved.
    ''' Skipping the load-and-enable step would leave only the passed frames enabled.
    ''' </summary>
    Public Overrides Sub SetTimeFrames(ByVal nNumPCs As Short, ByRef anPeriodicity() As enuPeriodicity, ByRef anCompression() As Short)
        Dim sNativeStack As String = String.Empty
        Try
            Dim anCompressionBase() As Short
            Dim anPeriodicityBase() As enuPeriodicity
            Dim bTF As Boolean
            Dim nNumPeriods As Integer

            For Each oStrategy As CStrategyMain In mcolStrategies.Values
                With oStrategy
                    .SetTimeFrames(nNumPCs, anPeriodicity, anCompression)
                    'Get existing time frames for strategy
                    nNumPeriods = LoadStrategyTimeFrames(.UniqueID, bTF, anPeriodicityBase, anCompressionBase)
                    'Enable time frames passed in and the ones currently enabled for strategy
                    EnableStrategyTimeframes(oStrategy, bTF, nNumPeriods, anPeriodicityBase, anCompressionBase)
                    SaveStrategyTimeFrames(oStrategy)
                End With
            Next

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds colList as one SortedList of parameters per strategy, keyed by UniqueID. Because
    ''' SortedList.Add rejects a key that is already present, two strategies with the same UniqueID
    ''' would raise an exception, which reaches the catch below.
    ''' </summary>
    Public Overrides Sub GetParameterList(ByVal colList As SortedList)
        Dim sNativeStack As String = String.Empty
        Try
            Dim colStrategy As SortedList

            colList.Clear()
            For Each oStrategy As CStrategyMain In mcolStrategies.Values
                colStrategy = New SortedList
                oStrategy.GetParameterList(colStrategy)
                colList.Add(oStrategy.UniqueID, colStrategy)
            Next

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
        End Try
    End Sub

    ''' <summary>
    ''' This is the reverse of GetParameterList. Each strategy whose UniqueID is a key in colList
    ''' receives its own sub-list. Strategies with no entry keep their current parameters.
    ''' </summary>
    Public Overrides Sub SetParameters(ByVal colList As SortedList)
        Dim sNativeStack As String = String.Empty
        Try
            Dim colStrategy As SortedList

            For Each oStrategy As CStrategyMain In mcolStrategies.Values
                With oStrategy
                    If colList.Contains(.UniqueID) = True Then
                        colStrategy = CType(colList(.UniqueID), SortedList)
                        .SetParameters(colStrategy)
                    End If
                End With
            Next
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
        End Try
    End Sub

    ''' <summary>
    ''' Only strategies whose UniqueID equals sBaseStrategy are updated, and the loop does not stop
    ''' after the first match. The nIndex argument is not forwarded; each call passes 0 instead.
    ''' </summary>
    Public Overrides Sub SetBlocks(ByVal sBaseStrategy As String, ByVal asBaseUniqueID() As String, ByVal asStrategy() As String, ByVal asUniqueID() As String, ByVal nIndex As Integer, _
        ByVal bSaveSettings As Boolean)
        Dim sNativeStack As String = String.Empty
        Try
            For Each oStrategy As CStrategyMain In mcolStrategies.Values
                With oStrategy
                    If .UniqueID = sBaseStrategy Then
                        .SetBlocks(sBaseStrategy, asBaseUniqueID, asStrategy, asUniqueID, 0, bSaveSettings)
                    End If
                End With
            Next
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
        End Try
    End Sub

    ''' <summary>
    ''' Nothing is drawn unless the plot is a trade-system plot. tSettings is filled from the global
    ''' analyze settings before either branch runs, and it is passed on ByRef.
    ''' </summary>
    Public Overrides Sub Plot(ByVal sUniqueID As String, ByVal sName As String, ByVal oDP As CNSDPBase, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, _
        ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByVal oSymbol As INSSymbol, ByVal oResult As CVotingResultBase, ByVal oSignals As CVotingSignalsBase, _
        ByVal oPlot As CSystemPlotExBase, ByVal oDisplaySettings As INSDisplaySettings, ByRef tSettings As TypeAnalyzeSettings)
        Dim oStrategy As CStrategyBlockBase
        Dim sNativeStack As String = String.Empty

        Try
            If oPlot.PlotType = enuPlotType.TradeSystemPlot Then
                goWorld.GetAnalyzeSettings(Nothing, enuPeriodicity.enuPeriodInvalid, 0, tSettings)
                If Len(sUniqueID) = 0 Then
                    'User has selected to plot whole system (all strategies) - plot resulting orders
                    PlotOrders(sUniqueID, sName, oDP, nPeriodicity, nCompression, nStartRec, nNumRec, oSymbol, oResult, oSignals, oPlot, oDisplaySettings, tSettings)
                Else
                    'User has selected a DrillDown strategy
                    oStrategy = GetStrategyByUniqueId(sUniqueID)
                    ' An ID that matches no strategy draws nothing. A found strategy is given an
                    ' empty ID, so it plots its own orders as a whole system.
                    If Not oStrategy Is Nothing Then
                        'Plot unweighted orders for selected strategy
                        oStrategy.Plot("", sName, oDP, nPeriodicity, nCompression, nStartRec, nNumRec, oSymbol, oResult, oSignals, oPlot, oDisplaySettings, tSettings)
                    End If
                End If
            End If
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
        End Try
    End Sub

    Public Overrides Sub GetCurrentStops(ByVal sUniqueId As String, ByVal oDP As CNSDPBase, ByVal oSignals As CVotingSignalsBase, ByVal oResult As CVotingResultBase, ByRef tSettings As TypeAnalyzeSettings, ByVal oStopInfo As CStopInfoBase)
        Dim oStrategy As CStrategyBlockBase
        Dim sNativeStack As String = String.Empty

        Try
            ' Returns early when there are no signals or when no orders exist at the data's
            ' periodicity and compression. When oSignals is set, oDP is dereferenced here.
            If oSignals Is Nothing OrElse oSignals.NumOrders(oDP.Periodicity, oDP.Compression) = 0 Then Exit Sub

            ' An empty ID shows the combined active stops. Otherwise the matching strategy reports
            ' its own stops with an empty ID, and an unknown ID reports nothing.
            If Len(sUniqueId) = 0 Then
                'Display active stops - generated thru voting, later weighted in system ranking
                GetActiveStops(sUniqueId, oDP, oSignals, oResult, tSettings, oStopInfo)
            Else
                oStrategy = GetStrategyByUniqueId(sUniqueId)
                If Not oStrategy Is Nothing Then
                    oStrategy.GetCurrentStops("", oDP, oSignals, oResult, tSettings, oStopInfo)
                End If
            End If
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
        End Try
    End Sub

End Class
