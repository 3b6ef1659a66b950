Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices
Imports VTBase80
Imports VTUtility80
Imports VTPatternEngine80
Imports VTVotingEngine80

Partial Public Class CAnalyze
    Implements IOTDataNotify
    Implements VTBase80.IAnalyze
    Implements IDisposable

#Region "    - Notification Management"

    ''' <summary>
    ''' Duplicates are not checked, so a listener added twice is notified twice and must be freed
    ''' twice.
    ''' </summary>
    Public Sub AddReference(ByVal oNotify As IOTAnalyzeNotify)
        ' The When filter decides which exceptions are caught and logged. If FilterNativeException
        ' returns False, the exception propagates to the caller. The filter fills sNativeStack for
        ' the log text.
        Dim sNativeStack As String = String.Empty
        'Validate
        Try
            'Add this to the list
            Call mcolNotify.Add(oNotify)
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeStack)

            Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)

        End Try
    End Sub

    Public Sub FreeReference(ByVal oNotify As IOTAnalyzeNotify)
        Dim nIndex As Integer
        Dim sNativeStack As String = String.Empty
        'Validate
        Try
            'Scan all of our Notify objects until the one is found, then remove it and get out
            For nIndex = 1 To mcolNotify.Count
                ' The collection is 1-based, and the loop bound is read only once, so the loop
                ' must stop after Remove. Otherwise later indexes would run past the shortened
                ' collection. Only the first matching entry is removed.
                If mcolNotify.Item(nIndex) Is oNotify Then
                    Call mcolNotify.Remove(nIndex)
                    Exit For
                End If
            Next
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeStack)

            Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)

        End Try
    End Sub

    Public ReadOnly Property ReferenceCount() As Integer
        Get
            Dim sNativeStack As String = String.Empty
            'Validate
            Try
                'Get the number of references
                ReferenceCount = mcolNotify.Count
            Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeStack)

                Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)

            End Try
        End Get
    End Property
#End Region

#Region "    Object Management"
    Public Function DataObjectExists() As Boolean
        Dim sNativeStack As String = String.Empty
        Try
            DataObjectExists = Not (moData Is Nothing)
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeStack)

            Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)

        End Try
    End Function

    Public Function ReleaseDataObject() As Boolean
        Dim sNativeStack As String = String.Empty
        'Validate caller
        Try
            'Now lets set return and make sure everything is freed up propperly
            ReleaseDataObject = False
            ' moData is cleared even when no data server is available. In that case the method
            ' returns False and the server reference is not freed.
            If (Not moData Is Nothing) And (Not goDataServer Is Nothing) Then
                Call goDataServer.FreeReference(moData, Nothing)
                ReleaseDataObject = True
            End If
            moData = Nothing
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeStack)

            Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)

        End Try
    End Function
#End Region

#Region "    - Properties"
    Public ReadOnly Property BacktestOutOfDate() As Boolean
        Get
            Dim sNativeStack As String = String.Empty
            'Validate
            Try
                ' This is the cached value. Only NeedToTest refreshes it.
                BacktestOutOfDate = mbBacktestOutOfDate
            Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeStack)

                Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)

            End Try
        End Get
    End Property

    Public Function NeedToTest() As Boolean
        Dim tSettings As TypeAnalyzeSettings
        Dim bOutOfDate As Boolean, dStartDate As Date
        Dim sNativeStack As String = String.Empty
        Try
            'Validate Caller
            If (moData Is Nothing) Then Exit Function
            '=======================================================

            'Made it so it checks if the user changed the backtest.
            'Not sure if all of the stuff below works any more
            If (goProfile.ChangedBackTest > mdUpdatedBackTest) Then
                bOutOfDate = True
            Else
                ' This path runs only when the profile's backtest settings are not newer than the
                ' last backtest update. It compares the current backtest start date with the
                ' stored end date.
                Call goProfile.GetAnalyzeSettings(moData.TP(mnMinPeriodicity, mnMinCompression), mnMinPeriodicity, mnMinCompression, tSettings)
                'get the date for the profiles backtest end date
                dStartDate = goProfile.MakeBTDate(moData.TP(mnMinPeriodicity, mnMinCompression), mdBackTestDate)
                'Compare against the last start date for backtest
                bOutOfDate = bOutOfDate Or (dStartDate <> tSettings.dBTEndDate)
                'This all seems a bit excessive.. Why not just store off the backtest date in the symbol file and compare to the current backtest start date?
            End If

            ' With DontTestOpenPositions set, an open position on the symbol suppresses the retest
            ' even when the dates differ.
            If ((bOutOfDate) AndAlso (goProfileIni.LoadData("Time Periods", "DontTestOpenPositions", False))) Then
                '=======================================================
                '=======================================================
                'Check the BTAStart symbol record for the current symbol and make sure that we dont need to test again
                Call moSymbol.Initialize(msSymbol, msCountry, msExchange, mnSymbolType)
                If (moSymbol.GetLong("Pos") <> 0) Then
                    bOutOfDate = False
                End If
            End If

            ' Listeners are notified only when the out-of-date state flips. Repeated calls with
            ' the same result stay silent.
            If (mbBacktestOutOfDate <> bOutOfDate) Then
                mbBacktestOutOfDate = bOutOfDate
                NotifyChange()
            End If

            NeedToTest = bOutOfDate
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeStack)

            Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)

        End Try
    End Function

    Public Function NeedToRunSignals() As Boolean
        Dim sNativeStack As String = String.Empty
        Try
            'Lets see if we need to run analysis stuff or not (all we are checking for here is to see if new signals need to be calculated)
            '===============================================================
            If ((mnPCCount = 0) Or (goVote.SettingsDate >= mdUpdatedSignals)) Then
                '=======================================================
                'If there are no valid PCS's to analyze or the settings have been changed
                NeedToRunSignals = True
                Exit Function
            End If

            '===============make sure all PC objects are created
            Dim nIndex As Integer

            ' Any PC without a signals object means signals were cleared, so they must be
            ' recalculated.
            For nIndex = 0 To (mnPCCount - 1)
                If (matPCS(nIndex).oSignals Is Nothing) Then
                    '=======================================================
                    'If we do not have a PC object yet, create it
                    NeedToRunSignals = True
                    Exit Function
                End If
            Next nIndex
            NeedToRunSignals = False
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeStack)

            Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)

        End Try
    End Function

    Private Sub GetSymbolEnabledStrategies(ByRef tSettings As TypeAnalyzeSettings)
        Dim sSymStrategies As String, asSymStrategies() As String
        '=======================================================
        '=======================================================
        'Set the symbol strategies
        Call moSymbol.Initialize(msSymbol, msCountry, msExchange, mnSymbolType)
        ' A symbol without a record in the symbols database has no strategies of its own.
        If moSymbol.FieldExists("Strategies", enuFieldType.text) Then sSymStrategies = Trim(moSymbol.GetString("Strategies"))
        ' The comparisons ignore case. "(none)" disables the symbol, while "(all)" or an empty
        ' string enables every enabled strategy. In those two cases asStrategies keeps whatever
        ' value the caller's settings held.
        If (StrComp(sSymStrategies, "(none)", vbTextCompare) = 0) Then
            '=======================================================
            ' Case 1: No strategies are enabled (therefore do not process this symbol)
            tSettings.nAnalyzedStrategies = enuAnalyzedStrategies.AnalyzedStrategies_None
        ElseIf ((StrComp(sSymStrategies, "(all)", vbTextCompare) = 0) Or (Len(sSymStrategies) = 0)) Then
            '=======================================================
            ' Case 2: All strategies are enabled (therefore process this symbol with all enabled strategies)
            tSettings.nAnalyzedStrategies = enuAnalyzedStrategies.AnalyzedStrategies_AllEnabled
        Else
            '=======================================================
            ' Case 3: Some strategies are chosen (therefore process this symbol with the chosen enabled 
            '           strategies if they are in the enabled stratgies collection)
            tSettings.nAnalyzedStrategies = enuAnalyzedStrategies.AnalyzedStrategies_SomeEnabled
            ' The trailing backslash is dropped so Split yields no empty last entry. For example,
            ' "A\B\" gives {"A","B"}. A lone "\" is left as is and splits into two empty names.
            If (Len(sSymStrategies) > 1) Then
                If Right(sSymStrategies, 1) = "\" Then sSymStrategies = Left(sSymStrategies, Len(sSymStrategies) - 1)
            End If
            asSymStrategies = Split(sSymStrategies, "\", -1, vbTextCompare)
            tSettings.asStrategies = asSymStrategies
        End If
    End Sub

    Public Sub RunAnalysis(Optional ByVal bForce As Boolean = False, Optional ByVal bForceOptimize As Boolean = False, Optional ByVal nTrainingPass As enuNeuralNetworkPass = enuNeuralNetworkPass.enuAnalyze, Optional ByVal bCalcGroupStats As Boolean = False)
        Dim sNativeStack As String = String.Empty
        Try
            'Dont do anything if there is no data object
            If (moData Is Nothing) Then Exit Sub
            If (goGlobals.Mode <> enuMode.IndicatorDesigner) Then
                If (Not moSymbol.SymbolExistsInFL(msSymbol, False)) Then Exit Sub 'don't waste time running if the symbol isn't in the focus list
            End If

            'and has not changed
            If (goProfile.ChangedData <> mdUpdatedData) Then
                'clear this information and reload it becuase it the data file was reloaded
                Call Initialize()
                ' The new data stamp is recorded only after Initialize returns. If Initialize
                ' throws, reinitialisation is tried again on the next call.
                mdUpdatedData = goProfile.ChangedData
            End If

            '===============Force New Analysis
            If (moData.DataLoadDone Or goProfile.IsEODProfile Or goProfile.IsTestProfile Or (nTrainingPass = enuNeuralNetworkPass.enuPass_CreateData) Or (nTrainingPass = enuNeuralNetworkPass.enuPass_RecLearned) Or (nTrainingPass = enuNeuralNetworkPass.enuPass_FFSCreateData)) Or (bForce) Then
                '=======================================================
                'Update option data for just this symbol.
                '   NOTE: we only need to update this data if the real time processing is
                '   on (RT profile is loaded) and if this is the symbol we have highlighted
                '   in the focus list.  We should not update the data for all other
                '   symbols in the focus list.
                Call UpdateOptionsData()

                ' The offset must be reset before signals are recalculated.
                Call ResetOffset()

                '=======================================================
                'Test to see if we should run the signals, if we do run them and update the screen
                Call RunSignals(bForceOptimize, nTrainingPass, bCalcGroupStats)
            End If
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeStack)

            Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)

        End Try
    End Sub

    ''' <summary>
    ''' Unlike the other entry points, this one does not exempt the indicator designer from the
    ''' focus-list check.
    ''' </summary>
    Public Sub RunAnalysisAsNeeded(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short)
        Dim sNativeStack As String = String.Empty
        Dim oPeriod As CPeriod, tSettings As TypeAnalyzeSettings
        Try
            'Dont do anything if there is no data object
            If (moData Is Nothing) Then Exit Sub
            If (Not moSymbol.SymbolExistsInFL(msSymbol, False)) Then Exit Sub 'don't waste time running if the symbol isn't in the focus list

            ' The market date is set before options and signals run, so later steps can test it
            ' for a timeout.
            Me.MarketDate = moData.TP(mnMinPeriodicity, mnMinCompression).MakeTradeDate(goGlobals.OT_Now) 'This is so we can test to see if a timeout has occured and break

            'Update option data for just this symbol.
            '   NOTE: we only need to update this data if the real time processing is
            '   on (RT profile is loaded) and if this is the symbol we have highlighted
            '   in the focus list.  We should not update the data for all other
            '   symbols in the focus list.
            Call UpdateOptionsData()

            '===============Force New Analysis
            If (moData.DataLoadDone Or goProfile.ProfileMode = enuProfileMode.EOD_Profile) AndAlso NeedToTest() Then
                '=======================================================
                'Reset our Offset and run signals
                Call ResetOffset()
                ' The full rerun exits here and skips the per-period path and the notifications
                ' below. RunSignals notifies clients itself.
                Call RunSignals(True, enuNeuralNetworkPass.enuPass_INVALID, False)
                Exit Sub
            Else
                oPeriod = goVote.Period(nPeriodicity, nCompression)
                ' goVote's period list is expected to contain every period this method is called
                ' with.
                If (oPeriod Is Nothing) Then Throw New Exception("CAnalysis:NotifyBars: Specified periodicity is not in the list") 'This should never happen, if it does our list of processed pcs is bad
                If oPeriod.Analyze = True Then
                    'Get the analyze settings
                    Call goProfile.GetAnalyzeSettings(moData.TP(mnMinPeriodicity, mnMinCompression), mnMinPeriodicity, mnMinCompression, tSettings)
                    'Set the symbol's strategies
                    Call GetSymbolEnabledStrategies(tSettings)

                    '===============Set the symbol strategies
                    tSettings.dLastOptimized = mdUpdatedBackTest
                    tSettings.dBTRunDate = goGlobals.OT_Now
                    '===============Validate Symbol Strategies
                    Call moSymbol.Initialize(msSymbol, msCountry, msExchange, mnSymbolType) 'We need to let our symbol class know who ot work with before calling any GetMets

                    ' No force flags are passed, so RunSignalsPC only adds signals for this one
                    ' period.
                    Call RunSignalsPC(oPeriod, tSettings, False, False, False) 'Only calc signals if there are none on file or new data is available
                End If
            End If

            'Check for setup column values after the voting
            If goGlobals.SetupColumnPresent Then
                Dim nIndex As Integer
                '=================For each PC
                For nIndex = 0 To mnPCCount - 1
                    ' Setup columns are recalculated for every PC, not only the period that
                    ' received bars.
                    Call CalculateSetupColumn(moData, matPCS(nIndex).nPeriodicity, matPCS(nIndex).nCompression, True)
                Next
            End If

            ' oPeriod is always set here, because the early-exit branch is the only path that
            ' skips the Else.
            Call NotifyClientsPC(oPeriod.Periodicity, oPeriod.Compression)
            goOTProcessCallback.frmFocusListDataChanged()
            goOTProcessCallback.frmFocusListRefreshRow(msSymbol, msCountry, msExchange, mnSymbolType)
            goProcess.ProcessMajor = ""

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeStack)

            Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)

        End Try
    End Sub

    Public Sub RunIndicatorColumns(ByVal bForce As Boolean)
        Dim sNativeStack As String = String.Empty
        Try
            Dim nIndex As Integer   'Used for indexing for the lifespan of this entire pocedure
            Dim bRunIndicatorColumns As Boolean, tSettings As TypeAnalyzeSettings
            'Dont do anything if there is no data object
            If (moData Is Nothing) Then Exit Sub

            'Set the profile settings
            If (goGlobals.Mode <> enuMode.IndicatorDesigner) Then
                If (Not moSymbol.SymbolExistsInFL(msSymbol, False)) Then Exit Sub 'don't waste time running if the symbol isn't in the focus list
            End If

            'and has not changed
            If (goProfile.ChangedData <> mdUpdatedData) Then
                'clear this information and reload it becuase it the data file was reloaded
                Call Initialize()
                mdUpdatedData = goProfile.ChangedData
            End If

            '===============Force New Analysis
            bRunIndicatorColumns = moData.DataLoadDone Or goProfile.IsEODProfile Or goProfile.IsTestProfile
            ' Indicator columns are computed only after a data load, for EOD or test profiles, or
            ' when forced.
            If Not (bRunIndicatorColumns Or bForce) Then Exit Sub

            'Get our analyze settings
            Call goProfile.GetAnalyzeSettings(moData.TP(mnMinPeriodicity, mnMinCompression), mnMinPeriodicity, mnMinCompression, tSettings)
            '===============Calculate indicator columns
            For nIndex = 0 To (mnPCCount - 1)
                'Process it
                Call RunIndicatorColumnsPC(New CPeriod(matPCS(nIndex).nPeriodicity, matPCS(nIndex).nCompression), tSettings)
            Next
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeStack)

            Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)

        End Try
    End Sub

    Private Sub RunIndicatorColumnsPC(ByVal oPeriod As CPeriod, ByRef tSettings As TypeAnalyzeSettings)
        Dim nIndex As Integer   'Used for indexing for the lifespan of this entire pocedure
        Dim oTarget As COTDPBase, oDP As CDP
        Dim oTP As INSTradePeriodPC
        'Validate
        If (moData Is Nothing) Then Exit Sub

        oDP = moData.DPObject(oPeriod.Periodicity, oPeriod.Compression)
        If (oDP Is Nothing) Then Exit Sub 'If we get a nothing doesnt matter the error, just exit
        ' An empty data set has nothing to calculate.
        If (oDP.NumRec = 0) Then Exit Sub

        '===============get the period index
        nIndex = PCRecord(oPeriod.Periodicity, oPeriod.Compression, False)
        ' The period must be registered in the PC list. The index itself is not used further.
        If (nIndex < 0) Then Exit Sub 'shouldnt ever happen

        oTarget = oDP.Copy()

        oTP = moData.TP(oPeriod.Periodicity, oPeriod.Compression)


        goProcess.ProcessMajor = TL("%1: Calculating indicator stats.", msSymbol)
        '=====================================================================
        Call CalculateIndicatorColumns(oTarget, oPeriod, oTP, tSettings)

        goOTProcessCallback.frmFocusListDataChanged()
        goOTProcessCallback.frmFocusListRefreshRow(msSymbol, msCountry, msExchange, mnSymbolType)
        goProcess.ProcessMajor = TL("Done")
    End Sub

    Private Sub UpdateOptionsData()
        'The options module and options strategy module are two different licenses/modules.
        If (Not goSecurity.AuthorizedOptionsModule) Then
            If (Not goSecurity.AuthorizedOptionsModule2) Then Exit Sub
        End If
        ' Options data is refreshed only for real-time profiles, only for stocks and indexes, and
        ' only under the daily minimum update setting.
        If (Not goProfile.IsRTProfile) Then Exit Sub

        If mnSymbolType = enuSymbolType.Stock OrElse mnSymbolType = enuSymbolType.Index Then
            If goGlobals.ModelingDataUpdate = enuModelingDataUpdate.Daily_Minimum_Requirements Then
                'This method doesn't exist in the strategy manager in 7.9
                If CType(goVote, CStrategyManager).UsesOptions Then
                    Call goOptionsDataManager.UpdateOptionsData(0, False, False)
                End If
            End If
        End If
    End Sub

    Public Sub RunEasySetupColumns(ByVal bForce As Boolean)
        Dim sNativeStack As String = String.Empty
        Dim nIndex As Integer   'Used for indexing for the lifespan of this entire pocedure
        Try
            'Dont do anything if there is no data object
            If (moData Is Nothing) Then Exit Sub
            If (goGlobals.Mode <> enuMode.IndicatorDesigner) Then
                If (Not moSymbol.SymbolExistsInFL(msSymbol, False)) Then Exit Sub 'don't waste time running if the symbol isn't in the focus list
            End If
            'and has not changed
            If (goProfile.ChangedData <> mdUpdatedData) Then
                'clear this information and reload it becuase it the data file was reloaded
                Call Initialize()
                mdUpdatedData = goProfile.ChangedData

            End If

            'Dont do anything if we dont have to
            If Not ((moData.DataLoadDone Or goProfile.IsEODProfile Or goProfile.IsTestProfile) Or bForce) Then Exit Sub

            goProcess.ProcessMajor = TL("%1: Calculating Easy setup columns...", msSymbol)
            '=====================================================================
            '===============Runs setup columns (annul & seasonal columns)
            '=====================================================================
            '=============For each BarInt
            For nIndex = 0 To (goVote.NumPeriods - 1)
                'Process it
                Call CalculateSetupColumn(moData, goVote.Period(nIndex).Periodicity, goVote.Period(nIndex).Compression, True)
            Next
            goProcess.ProcessMajor = TL("Done")

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeStack)

            Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)

        End Try
    End Sub

    Private Sub RunSignals(ByVal bForceOptimize As Boolean, ByVal nTrainingPass As enuNeuralNetworkPass, ByVal bCalcGroupStats As Boolean)
        Dim nIndex As Integer   'This variable is used for the lifespan for the entire procedure
        Dim bNewSignals As Boolean, bForce As Boolean, bChanges As Boolean
        Dim tSettings As TypeAnalyzeSettings
        Dim oPeriod As CPeriod

        '===============setup the analysis settings
        Call goProfile.GetAnalyzeSettings(moData.TP(mnMinPeriodicity, mnMinCompression), mnMinPeriodicity, mnMinCompression, tSettings)
        Call GetSymbolEnabledStrategies(tSettings)
        tSettings.dBTRunDate = goGlobals.OT_Now
        tSettings.dLastOptimized = mdUpdatedBackTest
        tSettings.nPass = nTrainingPass
        bNewSignals = NeedToRunSignals() 'check to see if data have been cleared
        ' NeedToTest has a side effect. It updates mbBacktestOutOfDate and may call NotifyChange
        ' before any signals run.
        bForce = bForceOptimize Or NeedToTest() 'check to see if the desired backtest dates have changed

        ' The open-position shortcut never applies when optimisation is forced.
        If bForceOptimize = False Then
            If goProfileIni.LoadData("Time Periods", "DontTestOpenPositions", False) Then
                If moSymbol.GetLong("Pos") <> 0 Then 'check to see if the symbol currently has an open OTT position
                    tSettings.dSymBTEndDate = moSymbol.GetDate("BTEnd", True)
                    ' An end date earlier than this leaves the normal forced path in place. A
                    ' later date switches to optimize-as-needed: no reset, no forced retest, but
                    ' signals are still recalculated.
                    If tSettings.dSymBTEndDate >= #1/2/1970# Then
                        tSettings.bOptimizeAsNeeded = True
                        bForce = False
                        bNewSignals = True
                    End If
                End If
            End If
        End If

        '===============See if we need to reanalyze
        If (bForce) Then
            '=================If our DataServer belongs to the Profile and is in Dynamic mode 
            '                   then truncate the data
            '=======================================================
            If (goProfile.ProfileMode = enuProfileMode.RT_Profile) Then
                '<<<<<<  RT SIDE ONLY for now
                Call moData.ReduceBars()
                '>>>>>>
            End If
            '=================reset all the fields for a fresh start
            '=======================================================
            Call ResetFields()
        End If

        'Only run signals if we need to (new data or new settings that change the signals or the reanalyze flag was set)
        If (bNewSignals Or bForce) Then
            '=======================================================
            'Delete the symbol's signal orders out of the Order database
            Call moSymbol.Initialize(msSymbol, msCountry, msExchange, mnSymbolType)
            ' The symbol's previous signal orders for this profile are deleted before any period
            ' is rerun.
            goVote.DeleteSymbolOrders(goProfile.Name, msSymbol, msCountry, mnSymbolType)

            'For Neural Network training only run the minimum BT Periodicity
            If tSettings.nPass = enuNeuralNetworkPass.enuPass_CreateData Then
                ' The create-data pass runs once over all periodicities and then switches to
                ' RecLearned for the per-period loop.
                goVote.Analyze(Nothing, enuPeriodicity.AllPeriodicities, 1, 0, 0, False, tSettings, moSymbol, Nothing, Nothing)
                tSettings.nPass = enuNeuralNetworkPass.enuPass_RecLearned
            End If

            '===============Process each BarInt
            '=======================================================
            For nIndex = 0 To goVote.NumPeriods - 1
                '=================Make this BarInt more convenient to work with
                oPeriod = goVote.Period(nIndex)
                If (oPeriod.Analyze) Then
                    '=================Okay, so I admit this is an ugly hack 
                    '   done in the name of speed because pink floyd 
                    '   only comes to Dallas every often.
                    '=======================================================
                    If (goGlobals.Mode = enuMode.Scanning) Then
                        ' AndAlso binds tighter than OrElse, so this reads: periodicity below
                        ' main, or same periodicity with lower compression. For example, with main
                        ' 5-minute, 1-minute and 3-minute bars are skipped. The GoTo also skips
                        ' the setup column for that period.
                        If ((oPeriod.Periodicity < goGlobals.MainPeriodicity) OrElse (oPeriod.Periodicity = goGlobals.MainPeriodicity) AndAlso (oPeriod.Compression < goGlobals.MainCompression)) Then
                            '=================next so it isnt processed now
                            '=======================================================
                            GoTo NextBarInt
                        End If
                    End If
                    ' 5.50Cr.01 - Fix Cr.01b.2 often causes a crash on large SPX and Lg Cap Stock reanalyzes 3/17/04
                    If tSettings.bOptimizeAsNeeded AndAlso moSymbol.FieldExists("BTStart", enuFieldType.Date) Then tSettings.dSymBTStartDate = moSymbol.GetDate("BTStart", False)
                    Call RunSignalsPC(oPeriod, tSettings, bForce, bForceOptimize, bCalcGroupStats)
                    'Set the bChanges variable appropriately
                    bChanges = bChanges Or bForce Or tSettings.bOptimized
                    '=============save off all the semaphore flags
                    If goGlobals.ChartSpeed = enuChartSpeed.Live Then
                        Call SaveVoteLine(oPeriod.Periodicity, oPeriod.Compression)
                    End If
                End If
                If goGlobals.SetupColumnPresent Then
                    Call CalculateSetupColumn(moData, oPeriod.Periodicity, oPeriod.Compression, True)
                End If
NextBarInt:
            Next nIndex

            '===============save off the new optimization data 
            '=======================================================
            If (bChanges = True) Then
                ' Fields are saved only when something changed. They use the settings as left by
                ' the last period processed.
                Call SaveAnalysisFields(tSettings)
            End If

            '==========================================================
            If (tSettings.nPass = enuNeuralNetworkPass.enuPass_RecLearned) Then
                tSettings.nPass = enuNeuralNetworkPass.enuPass_NotTesting
                '===============Run the symbol primary strategy (used for NN training) on the last Periodicity in the list
                Call goVote.Analyze(Nothing, enuPeriodicity.AllPeriodicities, 1, 0, 0, False, tSettings, moSymbol, Nothing, Nothing)
            End If
        End If

        ' moData is read below, so exit if it is no longer set.
        If moData Is Nothing Then Exit Sub

        '===============notify any forms of the change
        '=======================================================
        Call NotifyClients() 'This calls frmRefreshRow
        goOTProcessCallback.frmFocusListDataChanged()
        ' The refresh uses the data object's identifiers, not the msSymbol fields used elsewhere.
        goOTProcessCallback.frmFocusListRefreshRow(moData.Symbol, moData.Country, moData.Exchange, moData.SymbolType)
        goProcess.ProcessMajor = ""


    End Sub
#End Region
End Class
