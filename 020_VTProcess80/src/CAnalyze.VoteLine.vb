' Keeps per-timeframe analysis state for one symbol in matPCS, an array of records keyed by
' periodicity and compression. PCRecord appends records to it, and FindPCIndex only searches it.
' Initialize attaches the symbol's data. QueVoting compares each timeframe's bar count with the
' count last seen and queues analysis commands. The vote line (bar count, last bar, signals) is
' written by SaveVoteLine and read back by LoadVoteLine only while the count and last bar still
' match the live data. Most public members catch exceptions that FilterNativeException accepts,
' log them with the native details it fills into sFNCS, and then return the type's default value.
Option Explicit On
Imports System.Runtime.InteropServices
Imports VTBase80
Imports VTUtility80
Partial Public Class CAnalyze
    Implements VTBase80.IOTDataNotify
    Implements VTBase80.IAnalyze
    Implements IDisposable

#Region " DESIGN GUIDS "
    ''' <summary>
    ''' Fixed GUID strings for the class and its interface; they are public constants, so their
    ''' values belong to the class's outward identity and should stay stable.
    ''' </summary>
    Public Const ClassId As String = "3F587535-CBBF-4453-93D6-D121679182A9"
    Public Const InterfaceId As String = "C827E7F9-DDC5-495E-BFEB-8C4BA5B09931"
#End Region
    Public Sub Initialize(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As VTBase80.enuSymbolType)
        Dim sFNCS As String = String.Empty
        Try
            moSymbol.Initialize(sSymbol, sCountry, sExchange, nSymbolType)
            ' The symbol's data, released again by ReleaseDataObject, with the profile's analysed
            ' time frames; it is loaded when it is new.
            If moData Is Nothing Then
                ' The reference is taken only when moData is still empty, so calling Initialize
                ' again for the same object reuses the existing data reference and does not
                ' register the periods a second time.
                moData = goDataServer.GetReference(sSymbol, sCountry, sExchange, nSymbolType, Nothing)
                For i As Integer = 0 To goVote.NumPeriods - 1
                    ' Every profile period marked Analyze is registered with the data object
                    ' before any load, so the load below covers those timeframes.
                    If goVote.Period(i).Analyze Then moData.AddPCToLoad(goVote.Period(i))
                Next
                ' LoadData runs only when the reference reports no initial data, so a reference
                ' that already holds data is not reloaded here.
                If Not moData.InitialDataLoaded Then moData.LoadData()
            End If
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sFNCS)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sFNCS, False)
        End Try
    End Sub

    Public Sub SaveOrders(ByVal nPeriodicity As VTBase80.enuPeriodicity, ByVal nCompression As Short, ByRef tSettings As VTBase80.TypeAnalyzeSettings)

        Dim sFNCS As String = String.Empty
        Try
            Dim oDP As VTBase80.COTDPBase
            Dim oSignal As VTBase80.CVotingSignalsBase
            Dim i As Integer
            Dim j As Integer

            ' The status text shows the symbol while orders are written; the empty string at the
            ' end clears it once the loop finishes without an exception.
            goProcess.ProcessMajor = TL("%1: Saving order's data...", msSymbol)
            For i = 0 To mnPCCount - 1
                ' eAllPeriodicities selects every record and ignores nCompression; any other value
                ' must match both periodicity and compression exactly.
                If nPeriodicity = VTBase80.enuPeriodicity.eAllPeriodicities Or (matPCS(i).nPeriodicity = nPeriodicity And matPCS(i).nCompression = nCompression) Then
                    If matPCS(i).oSignals IsNot Nothing Then
                        ' Orders are saved only for timeframes that already have signals and whose
                        ' data object exists; other records are skipped silently.
                        oDP = moData.DPObject(matPCS(i).nPeriodicity, matPCS(i).nCompression)
                        If oDP IsNot Nothing Then
                            ' The parent signal set saves first, then each child signal in index
                            ' order, all against the same data object and profile name.
                            matPCS(i).oSignals.SaveOrders(oDP, goProfile.Name, matPCS(i).nPeriodicity, matPCS(i).nCompression, tSettings)
                            For j = 0 To matPCS(i).oSignals.NumChildSignals - 1
                                oSignal = matPCS(i).oSignals.ChildSignals(j)
                                oSignal.SaveOrders(oDP, goProfile.Name, matPCS(i).nPeriodicity, matPCS(i).nCompression, tSettings)
                            Next j
                        End If
                    End If
                End If
            Next i
            goProcess.ProcessMajor = TL("")

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sFNCS)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sFNCS, False)
        End Try
    End Sub
    Private Function EqualStatsFL(ByRef tStats1 As VTBase80.TSTATS, ByRef tStats2 As VTBase80.TSTATS) As Boolean

        Dim bRetVal As Boolean = False

        Return bRetVal
    End Function
    Private Function EqualPatternsFL(ByVal oPatternInfo1 As VTPatternEngine80.CPatternInfo, ByVal oPatternInfo2 As VTPatternEngine80.CPatternInfo, ByVal nStrength As VTBase80.enuPatternPower) As Boolean
        Dim bRetVal As Boolean
        ' When either side is Nothing the result is True only if both are Nothing; one missing
        ' pattern never equals a present one.
        If oPatternInfo1 Is Nothing Or oPatternInfo2 Is Nothing Then
            bRetVal = oPatternInfo1 Is Nothing And oPatternInfo2 Is Nothing
            GoTo TrapExitResumeRet
        End If
        With oPatternInfo1
            ' Patterns are equal only when strength, pattern, short name and direction all match
            ' at the given power. Any difference leaves bRetVal at False.
            If .FinalStrength(nStrength) = oPatternInfo2.FinalStrength(nStrength) Then
                If .FinalPattern(nStrength) <> oPatternInfo2.FinalPattern(nStrength) Then GoTo TrapExitResumeRet
                If .FinalShortName(nStrength) <> oPatternInfo2.FinalShortName(nStrength) Then GoTo TrapExitResumeRet
                If .FinalDirection(nStrength) = oPatternInfo2.FinalDirection(nStrength) Then
                    bRetVal = True
                End If
            End If
        End With

TrapExitResumeRet:
        Return bRetVal
    End Function
    ''' <summary>
    ''' Clamps a Single to the Int32 range instead of letting CInt overflow. For example, 1E10 gives
    ''' Int32.MaxValue and -1E10 gives Int32.MinValue. Values inside the range go through CInt,
    ''' which rounds halves to even, so 2.5 gives 2 and -5.5 gives -6.
    ''' </summary>
    Private Function ConvertSingleToInteger(ByVal fValue As Single) As Integer
        Const fI_MAX As Single = 2147483647.0!
        Const fI_MIN As Single = -fI_MAX

        If fValue >= fI_MIN And fValue <= fI_MAX Then
            Return CInt(fValue)
        ElseIf fValue > fI_MAX Then
            Return Int32.MaxValue
        Else
            Return Int32.MinValue
        End If

    End Function
    ''' <summary>
    ''' Writes one Single per trading date from afLong into a named column of LabSignalsEx. afLong
    ''' is indexed by the data object's record index, so it must be at least as long as the record
    ''' count of oDP.
    ''' </summary>
    Private Sub DumpLabIndicatorColumns(ByVal sColName As String, ByVal sSymbol As String, ByVal oDP As VTBase80.COTDPBase, ByVal afLong() As Single, ByVal tSettings As VTBase80.TypeAnalyzeSettings, ByVal oTP As VTBase80.INSTradePeriodPC)
        Dim tDef As DAO.TableDef
        Dim dDate As Date
        Dim dStart As Date
        Dim dEnd As Date
        Dim nDPIndex As Integer
        Dim nSec As Integer
        Dim sSQL As String
        Dim fValue As Single

        tDef = goGlobals.gdbProfile.TableDefs("LabSignalsEx")
        ' The column is created on first use as a Single field, so any name passed in becomes a
        ' new column of the profile table.
        If DAOFieldExists(tDef, sColName) = False Then
            DAOCreateField(goGlobals.gdbProfile, "LabSignalsEx", sColName, DAO.DataTypeEnum.dbSingle, False, Nothing)
        End If

        ' A floating backtest dumps the span after the backtest end up to the lab data end.
        ' Otherwise the dump covers lab start up to the backtest end. In both cases the end date
        ' itself is excluded by the loop test.
        If tSettings.bFloatingBacktest = True Then
            dStart = tSettings.dBTEndDate
            dEnd = goGlobals.LabModeEndDataDate
        Else
            dStart = goGlobals.LabModeStartDate
            dEnd = tSettings.dBTEndDate
        End If

        Do While dStart < dEnd
            nDPIndex = oDP.FindRecordByDate(dStart)
            If nDPIndex >= 0 Then
                ' dDate is the previously visited date; before the first pass it holds the Date
                ' default, whose Second is 0. Time-based periodicities always write. Other
                ' periodicities write only when the current date's seconds exceed the previous
                ' date's.
                If CPeriod.IsTimeBased(oDP.Periodicity) = True OrElse dStart.Second > dDate.Second Then
                    nSec = nDPIndex
                    fValue = afLong(nDPIndex)
                    ' Numbers and dates go through the US formatting helpers so the Jet SQL
                    ' literals do not depend on the machine locale. The date sits inside #
                    ' delimiters, and the text values go through SQLFixup.
                    sSQL = "UPDATE [LabSignalsEx] SET " & sColName & " = " & NumericToUS(fValue) & " WHERE " & _
                           "Symbol = '" & SQLFixup(sSymbol) & "' AND " & _
                           "Country = '" & SQLFixup(oDP.Country) & "' AND " & _
                           "ExchangeName ='" & SQLFixup(oDP.Exchange) & "' AND " & _
                           "Type = " & CStr(oDP.SymbolType) & " AND " & _
                           "[Date] = #" & DateFormatToUS(dStart) & "# AND " & _
                           "Periodicity = " & CStr(oDP.Periodicity) & " AND " & _
                           "Compression =" & CStr(oDP.Compression)
                    ' dbFailOnError makes a failing UPDATE raise an error. An UPDATE that matches
                    ' no row still succeeds and writes nothing.
                    goGlobals.gdbProfile.Execute(sSQL, DAO.RecordsetOptionEnum.dbFailOnError)
                End If
            End If
            dDate = dStart
            ' Dates advance by the trade calendar in oTP, not by a fixed step, so non-trading days
            ' are never visited.
            dStart = oTP.NextTradeDate(dStart)

            'THERES A CONDITION THAT DOESN'T GET STUCK IN AN INFINITE LOOP
            If CPeriod.IsTimeBased(oDP.Periodicity) = False AndAlso dStart = dDate Then Exit Do
        Loop

    End Sub
    ''' <summary>
    ''' Returns the stored data backtest start for an existing record, or the Date default when the
    ''' pair has no record. This lookup never creates a record, unlike PCRecord.
    ''' </summary>
    Public Function BTStartDate(ByVal nPeriodicity As VTBase80.enuPeriodicity, ByVal nCompression As Short) As Date
        Dim sFNCS As String = String.Empty
        Try
            Dim nPCIndex As Integer

            nPCIndex = FindPCIndex(nPeriodicity, nCompression)

            If nPCIndex >= 0 Then
                Return matPCS(nPCIndex).dDataBTStart
            End If

            Return New Date

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sFNCS)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sFNCS, False)
        End Try
    End Function

    ''' <summary>
    ''' Same lookup as BTStartDate, returning the stored backtest end, or the Date default for an
    ''' unknown pair or after a logged exception.
    ''' </summary>
    Public Function BTEndDate(ByVal nPeriodicity As VTBase80.enuPeriodicity, ByVal nCompression As Short) As Date
        Dim sFNCS As String = String.Empty
        Try
            Dim nPCIndex As Integer

            nPCIndex = FindPCIndex(nPeriodicity, nCompression)

            If nPCIndex >= 0 Then
                Return matPCS(nPCIndex).dDateBTEnd
            End If

            Return New Date

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sFNCS)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sFNCS, False)
        End Try
    End Function

    Public Property ShowReinforcedSignals() As Boolean
        Get
            Dim sFNCS As String = String.Empty
            Try
                Return mbShowReinforcedSignals

            Catch ex As Exception When FilterNativeException(IntPtr.Zero, sFNCS)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sFNCS, False)
            End Try

        End Get
        Set(ByVal bShowReinforcedSignals As Boolean)
            mbShowReinforcedSignals = bShowReinforcedSignals
        End Set
    End Property

    ''' <summary>
    ''' Returns the last vote date of a known pair. An unknown pair gives the Date default, which is
    ''' also the value new records start with, so callers cannot tell the two apart.
    ''' </summary>
    Public Function LastVote(ByVal nPeriodicity As VTBase80.enuPeriodicity, ByVal nCompression As Short) As Date
        Dim sFNCS As String = String.Empty
        Try
            Dim nPCIndex As Integer

            nPCIndex = FindPCIndex(nPeriodicity, nCompression)

            If nPCIndex >= 0 Then
                Return matPCS(nPCIndex).dLastVote
            End If

            Return New Date

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sFNCS)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sFNCS, False)
        End Try
    End Function
    ''' <summary>
    ''' Find-or-create: returns the index of the matching record or appends a new one. For example,
    ''' with mnPCCount = 2 and no match, ReDim makes matPCS(2), fills it and returns 2, and
    ''' mnPCCount becomes 3.
    ''' </summary>
    Private Function PCRecord(ByVal nPeriodicity As VTBase80.enuPeriodicity, ByVal nCompression As Short) As Integer
        Dim i As Integer

        For i = 0 To mnPCCount - 1
            If matPCS(i).nPeriodicity = nPeriodicity And _
               matPCS(i).nCompression = nCompression Then Return i
        Next i

        ReDim Preserve matPCS(mnPCCount)
        matPCS(mnPCCount).nCompression = nCompression
        matPCS(mnPCCount).nPeriodicity = nPeriodicity
        ' A new record's last vote is the minimum date, so PCVoteNeeded reports a vote as needed
        ' for it as soon as the data has any bar.
        matPCS(mnPCCount).dLastVote = CDate(Nothing)
        matPCS(mnPCCount).dLastUpdate = Now()
        ' The setup collection is created with an initial capacity of 3; it is keyed by string and
        ' starts empty.
        matPCS(mnPCCount).colSetupData = New System.Collections.Generic.SortedList(Of String, VTProcess80.CAnalyze.CSetupData)(3)
        PCRecord = mnPCCount

        mnPCCount = mnPCCount + 1

    End Function
    Friend Sub RefreshSignals(ByVal oVote As VTVotingEngine80.CStrategyManager, _
                              ByVal oRTData As CRTData, _
                              ByVal oGeometry As CGeometry, _
                              ByVal nPeriodicity As VTBase80.enuPeriodicity, _
                              ByVal nCompression As Short, _
                              ByVal nPatternPower As VTBase80.enuPatternPower, _
                              ByVal bUseOffset As Boolean, _
                              ByVal dOffset As Date, _
                              ByVal bRunPattern As Boolean, _
                              ByVal bRunStrategy As Boolean)
        If goAnalyzeServer Is Nothing Then Exit Sub
        If goDataServer Is Nothing Then Exit Sub
        Try
            ' Busy is set for the whole update and cleared in Finally, so it is reset even when
            ' UpdateGeometrySignal throws; the check for Nothing there allows for the server being
            ' released meanwhile.
            goAnalyzeServer.Busy = True
            Dim oDP As VTBase80.COTDPBase
            ' The geometry update receives the object returned by Copy, not the data object held
            ' by oRTData.
            oDP = CType(oRTData.DPObject(nPeriodicity, nCompression).Copy(), VTBase80.COTDPBase)
            UpdateGeometrySignal(oVote, oDP, oGeometry, nPeriodicity, nCompression, _
                                 nPatternPower, bUseOffset, dOffset, True, bRunStrategy, bRunPattern)
        Finally
            If goAnalyzeServer IsNot Nothing Then goAnalyzeServer.Busy = False
        End Try
    End Sub
    Public Sub QueVoting(ByRef oRTData As CRTData, ByRef oGeometry As VTProcess80.CGeometry, ByVal bSetupOnly As Boolean)
        Dim sFNCS As String = String.Empty
        Try
            Dim i As Integer
            Dim nPeriodicity As VTBase80.enuPeriodicity
            Dim nCompression As Short
            Dim bForceSetup As Boolean
            Dim bForceCN As Boolean
            Dim bAdd As Boolean
            Dim nPCIndex As Integer
            Dim nCmd As VTBase80.enuSymbolCommand
            Dim nPriority As VTBase80.enuSymbolTestPriority

            If goGlobals IsNot Nothing Then
                ' Nothing is queued once the global exit flag is set or when there is no real-time
                ' data.
                If goGlobals.gbExit = True Then Exit Sub
                If oRTData Is Nothing Then Exit Sub
            Else
                Exit Sub
            End If

            For i = 0 To goWorld.NumPCS - 1
                Call goWorld.PCByIndex(i, nPeriodicity, nCompression, bForceCN, bForceSetup)
                ' In setup-only mode the geometry and indicator-recalculation flags from the world
                ' settings are dropped, so only analysis (plus setup updates, when that column is
                ' present) is requested.
                If bSetupOnly = True Then bForceSetup = False : bForceCN = False
                ' Each world timeframe gets a record here if it had none, so after this loop
                ' matPCS holds every world timeframe.
                nPCIndex = PCRecord(nPeriodicity, nCompression)
                Dim dp As VTBase80.CNSDPBase = oRTData.DPObject(nPeriodicity, nCompression)
                ' A changed bar count always queues and clears the force flag. For example, 501
                ' bars against a stored 500 queues the timeframe. With an unchanged count,
                ' ForceAnalysis (or setup-only mode) can queue it once, and bForceAnalyze then
                ' blocks further queuing until the count changes.
                If dp.NumRec <> matPCS(nPCIndex).nLastDPCount Then
                    bAdd = True
                    matPCS(nPCIndex).bForceAnalyze = False
                ElseIf matPCS(nPCIndex).bForceAnalyze = False Then
                    bAdd = (ForceAnalysis(nPeriodicity, nCompression, matPCS(nPCIndex).dLastUpdate) = True Or bSetupOnly = True)
                    matPCS(nPCIndex).bForceAnalyze = bAdd
                Else
                    bAdd = False
                End If

                If bAdd = True Then
                    ' The stored count is updated only when a command is queued, so a skipped
                    ' timeframe is compared against the same old count next time.
                    matPCS(nPCIndex).nLastDPCount = dp.NumRec
                    ' Symbols that have UI references are queued at normal priority; all others
                    ' are queued at low priority.
                    nPriority = CType(IIf(oRTData.HasUIReferences = True, enuSymbolTestPriority.eSTPNormal, enuSymbolTestPriority.eSTPLow), enuSymbolTestPriority)
                    nCmd = enuSymbolCommand.eCmdAnalyze
                    ' Command flags are OR-ed onto eCmdAnalyze, so a single request can also ask
                    ' for a geometry update, setup update and indicator recalculation.
                    If bForceCN = True Then nCmd = nCmd Or enuSymbolCommand.eCmdUpdateGeometry
                    If goGlobals.SetupColumnPresent = True Then nCmd = nCmd Or enuSymbolCommand.eCmdUpdateSetups
                    If bForceSetup = True Then nCmd = nCmd Or enuSymbolCommand.eCmdRecalculateIndicatorData
                    goOTProcessCallback.CmdRequestAddSymbolToAnalyzeEx("", oRTData.Group, _
                                                                  oRTData.Symbol, oRTData.Country, oRTData.Exchange, oRTData.SymbolType, _
                                                                  nPeriodicity, nCompression, nCmd, nPriority, _
                                                                  enuProcessRequire.eRequest, enuNeuralNetworkPass.eNoNN)
                End If

            Next i

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sFNCS)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sFNCS, False)
        End Try
    End Sub
    ''' <summary>
    ''' Returns True only when every period the profile analyses has a record and loaded signals.
    ''' With no analysed periods it returns True; after a logged exception it returns False.
    ''' </summary>
    Public Function SignalsExists() As Boolean
        Dim sFNCS As String = String.Empty
        Try
            Dim i As Integer
            Dim oPer As VTUtility80.CPeriod
            Dim nPCIndex As Integer

            For i = 0 To goVote.NumPeriods - 1
                oPer = goVote.Period(i)
                If oPer.Analyze = True Then
                    ' A negative index is treated as no signals, and the loop stops at the first
                    ' such period.
                    nPCIndex = PCRecord(oPer.Periodicity, oPer.Compression, False)
                    If nPCIndex < 0 Then
                        SignalsExists = False
                        Exit Function
                    End If
                    If matPCS(nPCIndex).oSignals Is Nothing Then
                        SignalsExists = False
                        Exit Function
                    End If
                End If
            Next i

            SignalsExists = True

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sFNCS)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sFNCS, False)
        End Try

    End Function

    Public Function LoadSignals(ByVal oData As CRTData) As Boolean
        Dim sFNCS As String = String.Empty
        Try
            Dim i As Integer
            Dim oPer As VTUtility80.CPeriod
            Dim nPCIndex As Integer
            ' The voting result is fetched once and shared by every LoadVoteLine call below.
            Dim oResult As VTBase80.CVotingResultBase = goVote.GetResult(msSymbol, msCountry, msExchange, mnSymbolType)

            For i = 0 To goVote.NumPeriods - 1
                oPer = goVote.Period(i)
                If oPer.Analyze = True Then
                    nPCIndex = PCRecord(oPer.Periodicity, oPer.Compression, False)
                    If nPCIndex < 0 Then
                        LoadSignals = False
                        Exit Function
                    End If
                    ' Only periods without signals are loaded, so calling this again leaves
                    ' signals that are already present untouched. The first failed load returns
                    ' False, and later periods are then not attempted.
                    If matPCS(nPCIndex).oSignals Is Nothing Then
                        'CREATE THE VOTER LINE
                        If LoadVoteLine(nPCIndex, oData, oResult) = False Then
                            LoadSignals = False
                            Exit Function
                        End If
                    End If
                End If
            Next i
            LoadSignals = True
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sFNCS)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sFNCS, False)
        End Try

    End Function
    ''' <summary>
    ''' Restores the saved signals of one timeframe, but only while the stored bar count and last
    ''' bar still equal the current data; any mismatch returns False and leaves oSignals as it was.
    ''' </summary>
    Private Function LoadVoteLine(ByVal nPCIndex As Integer, ByVal oData As CRTData, ByVal oResult As VTBase80.CVotingResultBase) As Boolean
        Dim abBuffer() As Byte
        Dim oMemStream As IO.MemoryStream
        Dim oReader As IO.BinaryReader

        If oData Is Nothing Then
            Return False
        End If

        Dim oDP As VTBase80.CNSDPBase = oData.DPObject(matPCS(nPCIndex).nPeriodicity, matPCS(nPCIndex).nCompression)

        If oDP Is Nothing Then
            Return False
        End If
        If oDP.NumRec = 0 Then
            Return False
        End If

        ' The vote line is kept under the fixed key date 1/1/1900 and the name "_VoteLine".
        ' SaveVoteLine writes it with the same pair, and the two must stay in step.
        abBuffer = oResult.LoadBinary(matPCS(nPCIndex).nPeriodicity, matPCS(nPCIndex).nCompression, #1/1/1900#, "_VoteLine")
        If abBuffer Is Nothing Then
            Return False
        End If
        oMemStream = New IO.MemoryStream(abBuffer)
        oReader = New IO.BinaryReader(oMemStream)
        With oReader
            Try
                ' The layout is an Int32 bar count, then the last bar's info, then the signals.
                ' These reads must follow the order in which SaveVoteLine writes.
                Dim nProbe As Integer = .ReadInt32
                If nProbe <> oDP.NumRec Then
                    LoadVoteLine = False
                    GoTo TrapExitResumeRet
                End If
                Dim tBarInfoA As VTBase80.TypeBarInfo
                Dim tBarInfoB As VTBase80.TypeBarInfo

                tBarInfoA.dDate = oDP.Date(oDP.NumRec - 1)
                tBarInfoA.tQuote.fOpen = oDP.Open(oDP.NumRec - 1)
                tBarInfoA.tQuote.fHigh = oDP.High(oDP.NumRec - 1)
                tBarInfoA.tQuote.fLow = oDP.Low(oDP.NumRec - 1)
                tBarInfoA.tQuote.fClose = oDP.Close(oDP.NumRec - 1)
                tBarInfoA.tQuote.fVolume = oDP.Volume(oDP.NumRec - 1)
                tBarInfoA.tQuote.fOpenInt = oDP.OpenInt(oDP.NumRec - 1)

                tBarInfoB.FromBinary(oReader)
                ' The data's last bar is compared with the stored bar, so a bar that was revised
                ' since the save rejects the stored line even when the count is unchanged.
                If tBarInfoA.CompareTo(tBarInfoB, True) <> 0 Then
                    LoadVoteLine = False
                    GoTo TrapExitResumeRet
                End If

                matPCS(nPCIndex).oSignals = goVote.GetSignals(oReader)
                LoadVoteLine = True
            Finally
                ' Leaving through the GoTo still runs this Finally, so the reader is closed on
                ' every path out of the Try block.
                .Close()
            End Try
        End With
TrapExitResumeRet:

    End Function
    '-------------------------------------------------------------------
    '****** PROGRAMMERS NOTE:
    '****** CALL LAST VOTE *ONLY* AFTER VOTING IS COMPLETE
    Private Sub SaveVoteLine(ByVal nPeriodicity As VTBase80.enuPeriodicity, ByVal nCompression As Short)
        Dim nPCIndex As Integer
        Dim oDP As VTBase80.CNSDPBase
        Dim oMemStream As IO.MemoryStream
        Dim oWriter As IO.BinaryWriter
        Dim abBuffer() As Byte
        Dim oResult As VTBase80.CVotingResultBase

        ' The index comes from the three-argument PCRecord; a negative value, like missing signals
        ' or missing data, ends the save without writing anything.
        nPCIndex = PCRecord(nPeriodicity, nCompression, False) 'matsetting record index
        If nPCIndex < 0 Then Exit Sub
        If matPCS(nPCIndex).oSignals Is Nothing Then Exit Sub

        If moData Is Nothing Then Exit Sub
        oDP = moData.DPObject(nPeriodicity, nCompression)
        If oDP Is Nothing Then Exit Sub
        If oDP.NumRec = 0 Then Exit Sub

        oMemStream = New IO.MemoryStream()
        oWriter = New IO.BinaryWriter(oMemStream)
        With oWriter
            ' The header written here (bar count and last bar) is what LoadVoteLine checks before
            ' it accepts the stored signals.
            .Write(oDP.NumRec)
            Dim tBarInfo As VTBase80.TypeBarInfo
            If oDP.NumRec > 0 Then
                tBarInfo.dDate = oDP.Date(oDP.NumRec - 1)
                tBarInfo.tQuote.fOpen = oDP.Open(oDP.NumRec - 1)
                tBarInfo.tQuote.fHigh = oDP.High(oDP.NumRec - 1)
                tBarInfo.tQuote.fLow = oDP.Low(oDP.NumRec - 1)
                tBarInfo.tQuote.fClose = oDP.Close(oDP.NumRec - 1)
                tBarInfo.tQuote.fVolume = oDP.Volume(oDP.NumRec - 1)
                tBarInfo.tQuote.fOpenInt = oDP.OpenInt(oDP.NumRec - 1)
            End If
            tBarInfo.ToBinary(oWriter)
            ' The signals are written through late binding on the object returned by CObj, with
            ' the flag values shown.
            CObj(matPCS(nPCIndex).oSignals).ToBinary(oWriter, True, False, False, False, False, 1)
            oResult = goVote.GetResult(msSymbol, msCountry, msExchange, mnSymbolType)
            ' The stream's buffer is stored under the same date and name key that LoadVoteLine
            ' reads.
            oResult.SaveBinary(nPeriodicity, nCompression, #1/1/1900#, "_VoteLine", oMemStream.GetBuffer)
            .Close()
        End With
    End Sub

    ''' <summary>
    ''' Search only: returns the first record matching both periodicity and compression, or -1, and
    ''' never appends.
    ''' </summary>
    Private Function FindPCIndex(ByVal nPeriodicity As VTBase80.enuPeriodicity, ByVal nCompression As Short) As Integer
        Dim i As Integer
        Dim nPCIndex As Integer = -1

        For i = 0 To mnPCCount - 1
            If matPCS(i).nPeriodicity = nPeriodicity And matPCS(i).nCompression = nCompression Then
                nPCIndex = i
                Exit For
            End If
        Next i

        FindPCIndex = nPCIndex
    End Function

    Public Sub ResetPatternStats(ByVal nPeriodicity As VTBase80.enuPeriodicity, ByVal nCompression As Short)
        Dim sFNCS As String = String.Empty
        Try
            Dim i As Integer

            ' Without a data object nothing is cleared. Otherwise oPatternInfo is set to Nothing
            ' for every selected record, using the same eAllPeriodicities rule as SaveOrders.
            If moData Is Nothing Then Exit Sub

            For i = 0 To mnPCCount - 1
                If nPeriodicity = VTBase80.enuPeriodicity.eAllPeriodicities Or _
                   (matPCS(i).nPeriodicity = nPeriodicity And matPCS(i).nCompression = nCompression) Then
                    matPCS(i).oPatternInfo = Nothing
                End If
            Next i

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sFNCS)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sFNCS, False)
        End Try
    End Sub


#Region " CHECK ANALYZE STATUS "
    Public Sub CheckAnalyzeStatus(ByVal nPeriodicity As VTBase80.enuPeriodicity, ByVal nCompression As Short)
        Dim sFNCS As String = String.Empty
        Try
            Dim i As Integer

            If moData Is Nothing Then Exit Sub

            For i = 0 To mnPCCount - 1
                If nPeriodicity = VTBase80.enuPeriodicity.eAllPeriodicities Or _
                   (matPCS(i).nPeriodicity = nPeriodicity And matPCS(i).nCompression = nCompression) Then
                    If matPCS(i).oSignals IsNot Nothing Then
                        ' A timeframe is queued only when it has signals and the data object asks
                        ' for notification of a prior bar's completion. The completion stats are
                        ' set right after queuing, before the next call checks again.
                        If moData.MustNotifyPriorBarCompletion(-1, matPCS(i).nPeriodicity, matPCS(i).nCompression) = True Then
                            goOTProcessCallback.QueueAnalysis(CType(Me, VTBase80.IAnalyze), matPCS(i).nPeriodicity, matPCS(i).nCompression)
                            moData.SetPriorBarCompletionStats(-1, matPCS(i).nPeriodicity, matPCS(i).nCompression)
                        End If
                    End If
                End If
            Next i

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sFNCS)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sFNCS, False)
        End Try
    End Sub
#End Region

    Public Function PCVoteNeeded(ByVal nPeriodicity As VTBase80.enuPeriodicity, _
                                 ByVal nCompression As Short, _
                                 ByRef oRTData As CRTData) As Boolean

        Dim sFNCS As String = String.Empty
        Try
            Dim oDP As VTBase80.IOTDP
            Dim nPCIndex As Integer

            oDP = oRTData.DPObject(nPeriodicity, nCompression)
            ' A timeframe without bars always reports that a vote is needed.
            If oDP.NumRec = 0 Then
                Return True
            End If

            ' PCRecord may create the record here, and a new record's minimum last vote makes any
            ' bar date count as newer.
            nPCIndex = PCRecord(nPeriodicity, nCompression)
            ' A vote is needed when the last vote is earlier than the date of the newest bar.
            ' Equal dates mean no vote; an exception logs and returns False.
            Return (matPCS(nPCIndex).dLastVote < oDP.Date(oDP.NumRec - 1))

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sFNCS)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sFNCS, False)
        End Try
    End Function
End Class
