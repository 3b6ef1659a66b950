Option Strict Off
Option Explicit On

Imports VTBase80
Imports VTUtility80
Imports VTRTManager80
Imports VTIndicators80
Imports VTPatternEngine80
Imports VTVotingEngine80
Imports VTGraphs80
Imports VTVBA80.modVBAUserFunctions
Imports System.Collections.Generic


Partial Public Class CAnalyze
    Implements VTBase80.IOTDataNotify
    Implements VTBase80.IAnalyze
    Implements IDisposable

    '===================================
    'Constants
    '===================================


    '===================================
    'Events
    '===================================

    '=========================================================================================================================
    '=========================================================================================================================
    '==                              Privates, Publics, Enums, UDTs, etc
    '=========================================================================================================================
    '=========================================================================================================================

    'local variable(s) to hold property value(s)

    'local variables to hold property value(s)  (TM Persistance info)
    Private mnPCCount As Integer

    ''' <summary>
    ''' Holds IOTAnalyzeNotify listeners. Each one is told to clear and re-initialize when storage
    ''' is freed.
    ''' </summary>
    Private mcolNotify As Collection


    ''' <summary>
    ''' Each period holds one record, found by PCRecord through its periodicity and compression.
    ''' </summary>
    Private Structure TypePCRecord
        Public nPeriodicity As enuPeriodicity
        Public nCompression As Short
        Public nCurrentSignal As Integer            '0 = nothing, 1 = Buy, 2 = Sell, 4 = Hold.
        Public nPreviousSignal As Integer           '(previous signal ID. This goes back to the last ACTIVE signal.
        Public dLastVote As Date
        Public dLastUpdate As Date
        Public stats As TSTATS
        ''' <summary>
        ''' Per-strategy statistics, keyed by strategy name.
        ''' </summary>
        Public colStats As SortedList(Of String, TSTATS)
        Public colSetupData As SortedList(Of String, CSetupData)
        ' The signals of the last analysis, the bar count they were computed on (lOffset) and the
        ' last bar voted (lLastRec), the back- and forward-test span, the patterns found and the
        ' bar count last queued for analysis.
        Public oSignals As CVotingSignalsBase
        Public lOffset As Integer
        Public lLastRec As Integer
        Public dDataBTStart As Date
        Public dDateBTEnd As Date
        Public dForwardTestStart As Date
        Public dForwardTestEnd As Date
        Public oPatternInfo As VTPatternEngine80.CPatternInfo
        Public aoPatternsInfo() As VTPatternEngine80.CPatternInfo
        Public bPatternsInfoValid As Boolean
        Public nLastDPCount As Integer
        Public bForceAnalyze As Boolean
    End Structure

    Private mbInitialized As Boolean
    Private mdBackTestDate As Date
    ''' <summary>
    ''' This is compared against the back-test date loaded in Initialize.
    ''' </summary>
    Private mdUpdatedBackTest As Date ' this flag will be used to force a back test, when the back test date in analyzer server is updated.
    ' and this feature is only used for FL attached to a chart.
    ''' <summary>
    ''' These flags are used as re-entrancy guards.
    ''' </summary>
    Private mbRunningBackTest As Boolean
    Private mbRunningAnalysis As Boolean


#Region " Perf Summary Methods "
#End Region '==========================================================================================================

#Region " Set Fields for Signals "

#Region " Set Fields for Signals "
    Private Sub SetFieldsForSignals(ByVal sStrategy As String, _
                                    ByVal nPeriodicity As enuPeriodicity, _
                                    ByVal nCompression As Short, _
                                    ByVal bReset As Boolean, _
                                    ByVal bGroupStats As Boolean, _
                                    ByRef stats As TSTATS, _
                                    ByVal qdMasterSignals As dao.QueryDef)

        'Inputs: bReset ==> If true, no need to populate the Master Signals recordset. Just set the fields to their null values.

        Dim bForceAll_Strategy As Boolean
        Dim dRunDate As Date
        Dim i As Integer
        Dim lVal As Integer
        Dim qdStats As dao.QueryDef = Nothing
        Dim n As Integer
        Dim sSQL As String

        Try
            If moData Is Nothing Then
                Exit Sub
            End If

            ' An empty strategy name marks the whole-record pass. Only this pass refreshes D1
            ' price data in focus list mode and moves the current and previous signals in matPCS.
            ' Every other name adds the symbol to that strategy's focus list table instead.
            bForceAll_Strategy = (Len(sStrategy) = 0)
            If bForceAll_Strategy Then
                'update the price info (assumes that it is the focus list, in the tag field.)
                If goProfile.ProfileMode = enuProfileMode.enuFocusList And nPeriodicity = enuPeriodicity.D1 Then moData.UpdateSymbolPriceData(moSymbol)
            Else
                ' The UPDATE sets Tag to itself, so it changes nothing and only tests whether the
                ' symbol row exists. When RecordsAffected is 0, the INSERT below adds the row, so
                ' each table holds at most one row per symbol, country, exchange and type.
                sSQL = "UPDATE [FocusList_" & sStrategy & "_" & CInt(nPeriodicity) & "_" & CInt(nCompression) & "] SET Tag=Tag WHERE Symbol='" & SQLFixup(msSymbol) & "' AND Country='" & SQLFixup(msCountry) & "' AND ExchangeName='" & SQLFixup(msExchange) & "' AND Type=" & CInt(mnSymbolType)
                goGlobals.gdbProfile.Execute(sSQL)
                If goGlobals.gdbProfile.RecordsAffected = 0 Then
                    sSQL = "INSERT INTO [FocusList_" & sStrategy & "_" & CInt(nPeriodicity) & "_" & CInt(nCompression) & "] (Symbol, Country, ExchangeName, Type) VALUES (" & _
                            "'" & SQLFixup(msSymbol) & "', " & _
                            "'" & SQLFixup(msCountry) & "', " & _
                            "'" & SQLFixup(msExchange) & "', " & _
                            CInt(mnSymbolType) & ")"

                    goGlobals.gdbProfile.Execute(sSQL)
                End If
            End If

            ' lVal is the masked signal that is written to both queries. When it equals -10, the
            ' strategy, adviser and bar-count parameters are written empty or null, whatever the
            ' stats hold.
            lVal = MaskSignal(stats.sig, stats.DaysInSig)

            If Not qdMasterSignals Is Nothing Then qdMasterSignals.Parameters("par" & sStrategy).Value = IIf(bReset, System.DBNull.Value, lVal)


            'Instead of trying to figure out what fields make it into the qdStats query (which may be different from the qdMasterUpdate query) let's simply run the SQL specifics to the SignalStats table.
            qdStats = goProfile.Get_SignalStatQuery(sStrategy, nPeriodicity, nCompression)
            If qdStats Is Nothing Then Exit Sub

            ' n records how far the method got, for the catch block. It stays 0 until qdStats
            ' exists, so the query SQL and its parameters are logged only when there is a query to
            ' log.
            n = 1
            If stats.sig <> 0 Then
                If lVal <> -10 Then
                    qdStats.Parameters("parSTRATEGY").Value = stats.sStrategy
                Else
                    qdStats.Parameters("parSTRATEGY").Value = ""
                End If
            Else
                qdStats.Parameters("parSTRATEGY").Value = ""
            End If
            n = 2
            qdStats.Parameters("parSIGTYPE").Value = IIf(bReset, System.DBNull.Value, stats.SigType)

            'PROGRAMMER NOTES: For Advisorscore, StudentCount, etc. these are based on the current market environment,
            'not what happened (or anything else) in this particular historical sample.  However, the advisor scores
            'and other elements are unique to each BarID-Sig pair and hence that is why they are passed and saved as part of the signal.
            'Same thing with the fulcrum and ATR-both of these are part of the sig, not the sig,strategy pair.
            'So the advisor scores are from the advisors that recommended this sig. Likewise with ATR.
            If lVal <> -10 Then
                qdStats.Parameters("parADV").Value = IIf(bReset, System.DBNull.Value, stats.adv)
                qdStats.Parameters("parBARS").Value = IIf(bReset, System.DBNull.Value, stats.DaysInSig)
            Else
                qdStats.Parameters("parADV").Value = System.DBNull.Value
                qdStats.Parameters("parBARS").Value = System.DBNull.Value
            End If

            qdStats.Parameters("parSIG").Value = IIf(bReset, System.DBNull.Value, lVal)
            If bGroupStats Then
                qdStats.Parameters("parGSIG").Value = IIf(bReset, System.DBNull.Value, MaskSignal(stats.lGSig, stats.DaysInSig))
            Else
                qdStats.Parameters("parGSIG").Value = IIf(bReset, System.DBNull.Value, lVal)
            End If
            qdStats.Parameters("parGSigCount").Value = IIf(bReset, System.DBNull.Value, stats.fGSigCount)

            n = 3
            qdStats.Parameters("parBTHR").Value = IIf(bReset, System.DBNull.Value, stats.bthr)
            qdStats.Parameters("parBTAPR").Value = IIf(bReset, System.DBNull.Value, ConvertSingleToInteger(stats.btapr))
            qdStats.Parameters("parBTPROFPCT").Value = IIf(bReset, System.DBNull.Value, ConvertSingleToInteger(stats.btnp))
            qdStats.Parameters("parBTNL").Value = IIf(bReset, System.DBNull.Value, stats.btnl)
            qdStats.Parameters("parBTNS").Value = IIf(bReset, System.DBNull.Value, stats.btns)
            qdStats.Parameters("parBTNT").Value = IIf(bReset, System.DBNull.Value, stats.btnt)
            qdStats.Parameters("parBTPL").Value = IIf(bReset, System.DBNull.Value, stats.btpl)
            qdStats.Parameters("parBTPS").Value = IIf(bReset, System.DBNull.Value, stats.btps)
            qdStats.Parameters("parBTPT").Value = IIf(bReset, System.DBNull.Value, stats.btpt)
            qdStats.Parameters("parBTZS").Value = IIf(bReset, System.DBNull.Value, stats.btzs)
            qdStats.Parameters("parBTTDAYS").Value = IIf(bReset, System.DBNull.Value, stats.bttdays)

            n = 4
            qdStats.Parameters("parFTHR").Value = IIf(bReset, System.DBNull.Value, stats.fthr)
            qdStats.Parameters("parFTAPR").Value = IIf(bReset, System.DBNull.Value, ConvertSingleToInteger(stats.ftapr))
            qdStats.Parameters("parFTPROFPCT").Value = IIf(bReset, System.DBNull.Value, ConvertSingleToInteger(stats.ftnp))
            qdStats.Parameters("parFTNL").Value = IIf(bReset, System.DBNull.Value, stats.ftnl)
            qdStats.Parameters("parFTNS").Value = IIf(bReset, System.DBNull.Value, stats.ftns)
            qdStats.Parameters("parFTNT").Value = IIf(bReset, System.DBNull.Value, stats.ftnt)
            qdStats.Parameters("parFTPL").Value = IIf(bReset, System.DBNull.Value, stats.ftpl)
            qdStats.Parameters("parFTPS").Value = IIf(bReset, System.DBNull.Value, stats.ftps)
            qdStats.Parameters("parFTPT").Value = IIf(bReset, System.DBNull.Value, stats.ftpt)
            qdStats.Parameters("parFTZS").Value = IIf(bReset, System.DBNull.Value, stats.ftzs)
            qdStats.Parameters("parFTTDAYS").Value = IIf(bReset, System.DBNull.Value, stats.fttdays)

            n = 5
            qdStats.Parameters("parADVISORCUTOFF").Value = IIf(bReset, System.DBNull.Value, stats.nAdvCutoff)
            qdStats.Parameters("parATR").Value = IIf(bReset, System.DBNull.Value, stats.fATR)
            qdStats.Parameters("parBPY").Value = IIf(bReset, System.DBNull.Value, stats.BarsPerYear)
            qdStats.Parameters("parFULCRUM").Value = IIf(bReset, System.DBNull.Value, stats.Fulcrum)

            n = 6
            'Note that we just leave the pattern null for existing sigs until the next round of
            'sigs are defined. This is so (a) that we don't pick up old patterns that no longer exist
            'and (b) it keeps the code simpler as we already processed all the sigs and they don't change.

            qdStats.Parameters("parPAT").Value = ""
            qdStats.Parameters("parPNAME").Value = ""
            qdStats.Parameters("parSTR").Value = enuPatternPower.Null
            qdStats.Parameters("parPD").Value = enuPatternDirection.Null
            n = 7
            ' Now is read once so that the stored SIGRUNDATE and the date sent to the focus list
            ' form are the same value.
            dRunDate = Now
            qdStats.Parameters("parSIGRUNDATE").Value = dRunDate
            qdStats.Parameters("parSYMBOL").Value = msSymbol
            qdStats.Parameters("parCOUNTRY").Value = msCountry
            qdStats.Parameters("parEXCHANGE").Value = msExchange
            qdStats.Parameters("parSYMBOLTYPE").Value = mnSymbolType
            n = 8
            ' With dbFailOnError, DAO raises an error and rolls back the update if it fails, so
            ' the catch block below sees the failure.
            qdStats.Execute(dao.RecordsetOptionEnum.dbFailOnError)

            'We set the previous signal to the current signal, then change the current signal to the one jsut returned from BackTest.
            If bForceAll_Strategy Then
                n = 9
                ' The previous signal must be copied before the current one is overwritten.
                ' Reversing these two lines would leave both holding lVal.
                i = PCRecord(nPeriodicity, nCompression, False)
                If i >= 0 Then
                    matPCS(i).nPreviousSignal = matPCS(i).nCurrentSignal
                    matPCS(i).nCurrentSignal = lVal
                End If

                goOTProcessCallback.frmFocusListUpdateSymbolFilter(msSymbol, msCountry, msExchange, mnSymbolType)
                ' TFS 1748
                goOTProcessCallback.frmFocusListDateOfSignals(dRunDate)
                ' End of TFS 1748
            End If
            ' This refresh runs for every strategy, not only on the whole-record pass.
            goOTProcessCallback.frmFocusListUpdateTimeframeSignals()

        Catch ex As Exception
            Log("SetFieldsForSignals Label: " & n)
            If n > 0 Then
                Log(qdStats.SQL)
                Log("NumParam: " & qdStats.Parameters.Count)
                For i = 0 To qdStats.Parameters.Count - 1
                    Log("Param " & i & ": " & qdStats.Parameters(i).Name & "; " & qdStats.Parameters(i).Type & "; " & IIf(qdStats.Parameters(i).Value Is Nothing, "[NOTHING]", IIf(qdStats.Parameters(i).Value Is System.DBNull.Value, "[NULL]", qdStats.Parameters(i).Value)).ToString & "; " & qdStats.Parameters(i).Direction.ToString)
                Next i
            End If
            ' The original exception is kept as the inner exception after the parameter dump has
            ' been logged.
            Throw New CException(ex.Message, ex)
        End Try
    End Sub

    Private Sub ResetFields()
        Dim asStrategies() As String = Nothing
        Dim i As Integer
        Dim nCount As Integer = goVote.GetStrategyNames(asStrategies)
        Dim oPeriod As CPeriod
        Dim stats As TSTATS
        Dim nPeriodCounter As Integer

        'Set the signal fields to their null values for every period and strategy.
        For nPeriodCounter = 0 To goVote.NumPeriods - 1
            oPeriod = goVote.Period(nPeriodCounter)
            ' The empty-name pass comes first so the price refresh and the signal shift happen
            ' once per period. The stats passed here are the default value of TSTATS, and every
            ' field is written as null because bReset is True.
            SetFieldsForSignals("", oPeriod.Periodicity, oPeriod.Compression, True, False, stats, Nothing)
            SetFieldsForSignals("All Strategies", oPeriod.Periodicity, oPeriod.Compression, True, False, stats, Nothing)
            For i = 0 To nCount - 1
                SetFieldsForSignals(asStrategies(i), oPeriod.Periodicity, oPeriod.Compression, True, False, stats, Nothing)
            Next i
        Next nPeriodCounter

        ' After the database reset, each in-memory record gets the default stats and new empty
        ' collections. Current and previous signals keep whatever the empty-name pass set.
        For i = 0 To mnPCCount - 1
            With matPCS(i)
                .stats = stats
                .colStats = New SortedList(Of String, TSTATS)
                .colSetupData = New SortedList(Of String, CSetupData)(3)
            End With
        Next i
    End Sub
#End Region

#End Region '==========================================================================================================

#Region " TypeCharts Interface (IAnalyze) Implementation "
#Region " PreviousSignal "
    Public Function PreviousSignal(ByVal nPeriodicity As VTBase80.enuPeriodicity, ByVal nCompression As Short) As Integer
        Dim sNativeStack As String = String.Empty

        Try
            Dim nPCR As Integer

            nPCR = PCRecord(nPeriodicity, nCompression, False)
            If nPCR >= 0 Then PreviousSignal = matPCS(nPCR).nPreviousSignal
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeStack)
            LogError(ex, Err.Number, Err.Description, _
                     ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
        End Try

    End Function
#End Region

#Region " CurrentSignal "
    Public Function CurrentSignal(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Integer
        Dim sNativeStack As String = String.Empty

        Try
            Dim nPCR As Integer

            nPCR = PCRecord(nPeriodicity, nCompression, False)
            If nPCR >= 0 Then CurrentSignal = matPCS(nPCR).nCurrentSignal
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeStack)
            LogError(ex, Err.Number, Err.Description, _
                     ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
        End Try
    End Function
#End Region

#End Region '===========================================================

#Region " IOTDataNotify Interface Implementation "
    Private Sub OnNotifyChange(ByVal oData As CRTData, ByVal nMessage As VTBase80.enuDataChangedType, ByVal nPeriodicity As VTBase80.enuPeriodicity, ByVal nCompression As Short)

        Select Case nMessage
            Case enuDataChangedType.enuDCAddPeriod
                ' Adding a period needs no work here.
                Exit Sub
            Case enuDataChangedType.enuDCDeletePeriod
                'Remeber to do a complete refresh (unenliken with an add, where we just do something small, the delete means
                'things such as PD would possibly be different--that is, product of moving bars .
            Case enuDataChangedType.enuDCNewBasePeriodData
                ' This guard stops a second base-period notification from starting analysis while
                ' one is running. Finally clears the flag even when RunAnalysis throws.
                If mbRunningAnalysis Then Exit Sub
                mbRunningAnalysis = True
                Try
                    RunAnalysis(False, False, enuNeuralNetworkPass.enuNNNone, True)
                Finally
                    mbRunningAnalysis = False
                End Try

            Case enuDataChangedType.enuNewData
                RunAnalysis(False, False, enuNeuralNetworkPass.enuNNNone, True)

            Case enuDataChangedType.enuNewSymbol
                Initialize()

                If goProfile.ProfileMode = enuProfileMode.enuChart Then
                    ' This must follow Initialize, which sets mdUpdatedBackTest from the stored
                    ' back-test date. Setting it after that call makes it differ from the date
                    ' that was just loaded.
                    mdUpdatedBackTest = #1/1/1998# ' Force a back test
                    NeedToTest() ' Run a back test
                End If

        End Select

    End Sub

    Private Sub FreeStorage()

        ' All work runs on the thread that owns gfrmThreadSynch. A call from another thread is
        ' marshalled there and returns without doing the work itself.
        If gfrmThreadSynch.InvokeRequired Then
            gfrmThreadSynch.Invoke(New DelegateThreadSynchSub(AddressOf FreeStorage))
            Exit Sub
        End If

        'We need to destroy the Current and PreviousSignals.
        'Then we need to send the notification that all objects need to clear and re-init.
        For Each n As IOTAnalyzeNotify In mcolNotify
            If Not n Is Nothing Then n.NotifyChange(Me, IOTAnalyzeNotify.enuAnalysisChangedType.enuColObjChange, 0, 0)
        Next n
        ' One empty element remains in the array, but mnPCCount = 0 is what the lookups use, so it
        ' is never read.
        ReDim matPCS(0)
        mnPCCount = 0
    End Sub

#End Region

#Region " Properties "
#End Region ' ==========================================

#Region " Routines "
    Public Sub Destroy()
        Dim sNativeStack As String = String.Empty

        Try
            FreeStorage()
            ReleaseDataObject()

            Erase moIndicatorColObjects

            ' FreeStorage has already notified the old listeners. Replacing the collection
            ' afterwards drops them all.
            mcolNotify = New Collection
            mbInitialized = False
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeStack)
            LogError(ex, Err.Number, Err.Description, _
                     ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
        End Try
    End Sub


    Friend Sub InitForSymbol()
        If Initialize() Then Exit Sub


    End Sub

    Private mbInitializing As Boolean
    Private Function Initialize() As Boolean
        Dim nPeriodicity As enuPeriodicity
        Dim nCompression As Short
        Dim nCount As Integer
        Dim oPeriod As CPeriod
        Dim nPeriodCounter As Integer


        ' Returns True only when a call is already in progress. A completed call returns False.
        If mbInitializing Then Return True
        Try
            mbInitializing = True
            ' On a repeat call, listeners are notified and the old records are dropped before the
            ' new ones are built.
            If mbInitialized Then
                FreeStorage()
            End If
            mbInitialized = True

            'Get the back test date (This could be in the futuer. Set it to max date.)
            mdBackTestDate = goAnalyzeServer.GetDateField("BTRunDate", msSymbol, #1/1/1998#)
            ' A back-test date in the future is replaced by the same 1/1/1998 default used when no
            ' date is stored.
            If mdBackTestDate > Now Then mdBackTestDate = #1/1/1998#

            ' Update it so, if/when we find a new value for BT date later
            ' Analyze will "know" that back test was done on the symbol with a specifc date 
            ' previously. If the value is changed later, analyze will force a full back test
            mdUpdatedBackTest = mdBackTestDate

            'Also get the back test end date (This could be in the futuer. Set it to max date.)
            mdDateBTEnd = goAnalyzeServer.GetDateField("BTEnd", msSymbol, #1/1/1998#)
            If mdDateBTEnd > Now Then mdDateBTEnd = #1/1/1998#

            ' These large starting values ensure the first analyzed period replaces them.
            mnMinPeriodicity = CType(99, enuPeriodicity) 'set it to an arbitrary large number
            mnMinCompression = 999

            'get each pc and push it on to the stack
            ReDim matPCS(goVote.NumPeriods - 1)

            mnPCCount = 0
            For nPeriodCounter = 0 To goVote.NumPeriods - 1
                oPeriod = goVote.Period(nPeriodCounter)
                If oPeriod.Analyze Then
                    If oPeriod.TimeBased Then
                        nPeriodicity = oPeriod.Periodicity
                        nCompression = oPeriod.Compression
                    Else
                        nPeriodicity = oPeriod.BasePeriodicity
                        nCompression = oPeriod.BaseCompression
                        ' A period that is not time-based and has no defined base periodicity is
                        ' treated as EOS with compression 1.
                        If nPeriodicity = enuPeriodicity.Undefined Then
                            nPeriodicity = enuPeriodicity.EOS
                            nCompression = 1
                        End If
                    End If
                    ' This check also covers time-based periods whose periodicity is undefined.
                    If nPeriodicity = enuPeriodicity.Undefined Then
                        nPeriodicity = enuPeriodicity.EOS
                        nCompression = 1
                    End If
                    ' The minimum is the smallest periodicity, with ties broken by the smaller
                    ' compression. For example, D1 compression 5 followed by D1 compression 1
                    ' leaves D1 compression 1.
                    If nPeriodicity < mnMinPeriodicity Or (nPeriodicity = mnMinPeriodicity And nCompression <= mnMinCompression) Then
                        mnMinPeriodicity = nPeriodicity
                        mnMinCompression = nCompression

                    End If
                End If

                'Add this record...
                nCount = mnPCCount
                With matPCS(nCount)
                    .nPeriodicity = oPeriod.Periodicity
                    .nCompression = oPeriod.Compression
                    .colStats = New SortedList(Of String, TSTATS)
                    .colSetupData = New SortedList(Of String, CSetupData)(3)
                    ' -1 is the starting adviser value for a new record.
                    .stats.adv = -1
                End With
                mnPCCount += 1
            Next nPeriodCounter
        Finally
            mbInitializing = False
        End Try
    End Function

    Private Function PCRecord(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal bForceCreate As Boolean) As Integer
        Dim i As Integer
        Dim oP As CPeriod = Nothing

        'Return the PC record index if found
        For i = 0 To mnPCCount - 1
            ' This is a linear search. The first record that matches both periodicity and
            ' compression is returned.
            If matPCS(i).nPeriodicity = nPeriodicity And matPCS(i).nCompression = nCompression Then
                PCRecord = i
                Exit Function
            End If
        Next i

        'Need to create a new record
        ReDim Preserve matPCS(mnPCCount)

        With matPCS(mnPCCount)
            .nCompression = nCompression
            .nPeriodicity = nPeriodicity
            ' dLastVote is left at the Date default.
            .dLastVote = Nothing
            .dLastUpdate = Now

            .colStats = New SortedList(Of String, TSTATS)
            .colSetupData = New SortedList(Of String, CSetupData)(3)
        End With

        PCRecord = mnPCCount
        mnPCCount += 1

    End Function

#End Region '  ======================================================================================================

End Class
