' Builds and sends data requests for one symbol's periodicity/compression records, which are held
' in maryPCS and counted by mnPCCount. PCRecord finds a record or appends a new one, and sets up
' its data container and trade-period object. The request methods then work out a start date, an
' end date and a bar count. They flag the record as pending, register a timeout with goDataServer
' and send a kRequestIntradayData command through goOTProcessCallback.
' RequestIntradayDataPCSpecific requests the base periodicity first, then loads and requests the
' given one, then repeats this for child CRTData objects. UpdateSymbolPriceData copies the current
' daily bar into a symbol object.
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices
Imports VTBase80
Imports VTUtility80
Imports VTVotingEngine80

Partial Public Class CRTData
	Implements IOTRTData, IOTDataNotify
       ''' <summary>
       ''' Requests data for one record from a start date the caller chooses up to the present. The
       ''' requested period, start, end and bar count are stored on the record itself. Unlike
       ''' RequestIntradayDataByIndex, the command uses the record's own periodicity and
       ''' compression, not its base ones.
       ''' </summary>
       Public Sub RequestMissingDataEx(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal dStartDate As Date)

           Const sPROC As String = "CRTData:RequestMissingDataEx"

           Dim nCompBase As Short
           Dim nPerBase As enuPeriodicity
           Dim nPCIndex As Integer

           Dim oTPC As INSTradePeriodPC
           Dim nPriority As enuSymbolTestPriority
           Dim nPCItem As Integer
           Dim sNativeError As String = String.Empty

           Try
               ' A bad symbol exits before PCRecord runs, so no record is created for it.
               If mbBadSymbol Then Exit Sub

               If AllowRequestData(nPeriodicity) = False Then
                   Exit Sub
               End If

               'get default compression if specified one is 0
               nPCIndex = PCRecord(nPeriodicity, nCompression)
               With maryPCS(nPCIndex)
                   .bDataSavedUpToDate = True

                   ' A period without a base periodicity is treated as built from ticks with
                   ' compression 1. RequestIntradayDataByIndex and PCRecord use the same
                   ' convention.
                   If .oPeriod.BasePeriodicity = enuPeriodicity.None Then
                       nPerBase = enuPeriodicity.Tick
                       nCompBase = 1
                   Else
                       nPerBase = .oPeriod.BasePeriodicity
                       nCompBase = .oPeriod.BaseCompression
                   End If

                   .dStartDate = dStartDate
                   If .oPeriod.TimeBased Then
                       ' Tick periods end at the raw DataNow. Other periods are snapped to a trade
                       ' date with the record's own trade-period object.
                       .dEndDate = IIf(.oPeriod.Periodicity = enuPeriodicity.Tick, _
                                           DataNow, _
                                           .oTradePeriodPC.MakeTradeDate(DataNow))
                       ' The +1 counts both end bars, so a start and end on the same bar request 1
                       ' record.
                       .lNumRecsRequested = .oTradePeriodPC.NumTradeBarsBetween(.dStartDate, .dEndDate) + 1
                   Else
                       ' Periods that are not time based count their bars with a trade-period
                       ' object for the base periodicity and compression. That object is fetched
                       ' just for this call.
                       oTPC = goTradePeriodMgr.GetReference(msSymbol, msCountry, msExchange, _
                                                            nPerBase, nCompBase, enuNSTimeZone.CurrentTimeZone, Nothing)
                       .dEndDate = IIf(nPerBase = enuPeriodicity.Tick, _
                                           DataNow, _
                                           oTPC.MakeTradeDate(DataNow))
                       .lNumRecsRequested = oTPC.NumTradeBarsBetween(.dStartDate, .dEndDate) + 1
                   End If
                   ' The record is flagged pending and outdated, and stamped with
                   ' goGlobals.OT_Now, before the timeout and the command are issued.
                   .DataLoadIsPending = True
                   .DataOutdated = True
                   .dRequested = goGlobals.OT_Now
               End With

               If mbBadSymbol = False Then
                   goDataServer.AddTimeOut(Me)
                   If goTraceSwitch.TraceInfo Or goTraceSwitch.TraceVerbose Then
                       With maryPCS(nPCIndex)
                           TraceInfo("RequestMissingDataEx: " & _
                               msSymbol & " " & _
                               CInt(.oPeriod.Periodicity) & "/" & _
                               CInt(.oPeriod.Compression) & ", " & _
                               Format(.dStartDate) & "-" & Format(.dEndDate) & _
                               ", Call Stack:" & vbCrLf & New System.Diagnostics.StackTrace().ToString())
                       End With
                   End If

                   ' Symbols with UI references get user-data priority; all others get the
                   ' real-time data priority.
                   nPriority = CType(IIf(HasUIReferences, enuSymbolTestPriority.enuStPrUserData, enuSymbolTestPriority.enuStPrRTDataB), enuSymbolTestPriority)
                   goOTProcessCallback.CmdRequestAddDataItem(enuCommandId.kRequestIntradayData, Me, maryPCS(nPCIndex).oPeriod.Periodicity, maryPCS(nPCIndex).oPeriod.Compression, maryPCS(nPCIndex).dStartDate, maryPCS(nPCIndex).dEndDate, maryPCS(nPCIndex).lNumRecsRequested, nPriority, enuProcessRequire.kRequired, False, False)
               End If
               ' The record is marked as requested even when the bad-symbol branch skipped the
               ' command.
               maryPCS(nPCIndex).bDataRequested = True

           Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeError)
               LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & _
                   sNativeError, False)
           End Try
       End Sub

       ''' <summary>
       ''' Ensures the base periodicity is requested first, then loads and requests the given
       ''' period. Only periodicities are compared, so a period that differs from its base only in
       ''' compression does not recurse.
       ''' </summary>
       Public Sub RequestIntradayDataPCSpecific(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short)
           Const sPROC As String = "CRTData:RequestIntradayDataPCSpecific"

           Dim nBasePeriodicity As enuPeriodicity
           Dim nBaseCompression As Short
           Dim sProfileLabel As String
           Dim nPCIndex As Integer
           Dim sNativeError As String = String.Empty

           Try
               'if perdictity/compression is not base for the symbol
               'then request data for other pc first
               CProfile.GetBasePeriodicity(nPeriodicity, nCompression, nBasePeriodicity, nBaseCompression, sProfileLabel)
               If nPeriodicity <> nBasePeriodicity Then
                   RequestIntradayDataPCSpecific(nBasePeriodicity, nBaseCompression)
               End If

               ' Loading comes before requesting, so RequestIntradayDataByIndex sees whether the
               ' container already holds records and picks its start date from that.
               nPCIndex = PCRecord(nPeriodicity, nCompression)

               LoadDataByIndex(nPCIndex)

               RequestIntradayDataByIndex(nPCIndex)

               ' Strategy and pair-trader symbols own child CRTData objects in mcolRTData. Each
               ' child is enabled first because RequestIntradayDataByIndex exits for disabled
               ' objects. Each child then gets the same period requested, along with its own
               ' base-first recursion.
               If mnSymbolType = enuSymbolType.Strategy OrElse mbPairTrader Then
                   Dim tRTData As CRTData
                   For Each tRTData In mcolRTData.Values
                       tRTData.Enabled = True
                       tRTData.RequestIntradayDataPCSpecific(nPeriodicity, nCompression)
                   Next
               End If

           Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeError)
               LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & _
                   sNativeError, False)
           End Try
       End Sub
       ''' <summary>
       ''' Linear search for an existing record by periodicity and compression. It returns -1 when
       ''' none matches and never creates a record, unlike PCRecord.
       ''' </summary>
       Public Function GetPCIndex(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Integer
           Dim i As Integer
           Const sPROC As String = "CRTData:GetPCIndex"
           Dim sNativeError As String = String.Empty

           Try
               For i = 0 To maryPCS.Length - 1
                   With maryPCS(i)
                       If .oPeriod.Periodicity = nPeriodicity AndAlso .oPeriod.Compression = nCompression Then
                           GetPCIndex = i
                           Exit Function
                       End If
                   End With
               Next i
               GetPCIndex = -1

           Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeError)
               LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & _
                   sNativeError, False)
           End Try
       End Function
       ''' <summary>
       ''' Requests data only for a record that already exists. An unknown periodicity/compression
       ''' pair does nothing.
       ''' </summary>
       Public Sub RequestIntradayDataByPC(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short)
           Const sPROC As String = "CRTData:RequestIntradayDataByPC"
           Dim i As Integer
           Dim sNativeError As String = String.Empty

           Try
               i = GetPCIndex(nPeriodicity, nCompression)
               If i >= 0 Then RequestIntradayDataByIndex(i)

           Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeError)
               LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & _
                   sNativeError, False)
           End Try
       End Sub
       ''' <summary>
       ''' Decides whether a record's data range is already covered, then either sends a request for
       ''' its base periodicity or marks the record complete. The code just below explains how the
       ''' start date is derived.
       ''' </summary>
       Private Sub RequestIntradayDataByIndex(ByVal nIndex As Integer)
           Dim nCount As Short
           Dim nCompBase As Short
           Dim nPerBase As enuPeriodicity
           Dim bDataLoadIsPending As Boolean
           Dim dStartDate, dEndDate As Date
           Dim lNumRecsNeeded As Integer
           Dim nLastBar As Integer
           Dim dMyND As Date
           Dim nPriority As enuSymbolTestPriority

           Dim dFullStartDate As Date
           Dim dFirstSavedDate As Date

           'We can not make and kind of RT or historical requests
           'or modify historical data until Symbol Definision is loaded.

           'requesting data makes no sense no disabled internals
           If AllowRequestData(maryPCS(nIndex).oPeriod.Periodicity) = False Then
               maryPCS(nIndex).bDataRequested = True
               maryPCS(nIndex).DataOutdated = False
               maryPCS(nIndex).DataLoadIsPending = False
               Exit Sub
           End If

           ' These guards exit without touching any record flags, unlike the branch above.
           If mbBadSymbol Or Not mbEnabled Or mnHandle = 0 Or Not mbNativeDataSource Then
               Exit Sub
           End If

           With maryPCS(nIndex)
               If .oPeriod.BasePeriodicity = enuPeriodicity.None Then
                   nPerBase = enuPeriodicity.Tick
                   nCompBase = 1
               Else
                   nPerBase = .oPeriod.BasePeriodicity
                   nCompBase = .oPeriod.BaseCompression
               End If

               .bDataSavedUpToDate = True

               '******************************************************
               '* Set an end date for the new data
               '******************************************************
               dMyND = DataNow()
               ' Tick data ends 15 minutes past now; for example, now at 10:00 gives an end of
               ' 10:15. Other base periods end at now snapped to a trade date.
               dEndDate = IIf(nPerBase = enuPeriodicity.Tick, dMyND.AddMinutes(15), .oTradePeriodPC.MakeTradeDate(dMyND))


               '******************************************************
               '* If no data then request "MinRecs" mbar, else
               '* figure if need new data
               '******************************************************
               If .oDP.NumRec <= 0 Then
                   dStartDate = .oTradePeriodPC.DateBarsAfter(dMyND, -.MinRecs)
                   bDataLoadIsPending = True
               Else
                   ' With data present, the start begins MinRecs-1 bars back. Once a save has been
                   ' recorded, meaning dLastSaved differs from the initial value set in PCRecord,
                   ' AdjustStartDate derives the start from the last record's date and the last
                   ' save. The load stays pending only if that start is not after the end.
                   If maryPCS(nIndex).DataLoadIsPending Then
                       dStartDate = .oTradePeriodPC.DateBarsAfter(dMyND, -.MinRecs + 1)
                       dFullStartDate = dStartDate
                       dFirstSavedDate = .oDP.Date(0)
                       If .dLastSaved <> #12/30/1899# Then dStartDate = AdjustStartDate(.oDP.Date(.oDP.NumRec - 1), .dLastSaved, .oTradePeriodPC)
                       bDataLoadIsPending = (dStartDate <= dEndDate)
                       maryPCS(nIndex).DataLoadIsPending = bDataLoadIsPending
                   Else
                       TraceInfo("{0}:{1} {2}/{3}: RequestIntradayDataByIndex - DataLoadIsPending=False !!!", _
                           msExchange, msSymbol, CInt(.oPeriod.Periodicity), .oPeriod.Compression)
                   End If
               End If

               '******************************************************
               '* If bDataLoadIsPending is True
               '* then the requested data range is not cached, so request it.
               '******************************************************
               If bDataLoadIsPending Then
                   ' For non-tick bases the start moves back one trade date, which widens the
                   ' requested range by a bar.
                   If nPerBase <> enuPeriodicity.Tick Then
                       dStartDate = .oTradePeriodPC.PrevTradeDate(dStartDate)
                   End If

                   .dStartDate = dStartDate
                   .dEndDate = dEndDate
                   .DataLoadIsPending = True
                   .dRequested = Now

                   goDataServer.AddTimeOut(Me)

                   ' The bar count uses the start after it was moved back, and +1 makes both ends
                   ' inclusive.
                   lNumRecsNeeded = .oTradePeriodPC.NumTradeBarsBetween(.dStartDate, .dEndDate) + 1
                   If goTraceSwitch.TraceInfo Or goTraceSwitch.TraceVerbose Then
                       TraceInfo("RequestIntradayDataByIndex: " & _
                           msSymbol & " " & _
                           CInt(.oPeriod.Periodicity) & "/" & _
                           CInt(.oPeriod.Compression) & ", " & _
                           Format(.dStartDate) & "-" & Format(.dEndDate) & _
                           ", Call Stack:" & vbCrLf & New System.Diagnostics.StackTrace().ToString())
                   End If

                   nPriority = CType(IIf(HasUIReferences, enuSymbolTestPriority.enuStPrUserData, enuSymbolTestPriority.enuStPrRTDataB), enuSymbolTestPriority)
                   ' The command asks for the base periodicity and compression, since derived
                   ' periods are built from base data.
                   goOTProcessCallback.CmdRequestAddDataItem(enuCommandId.kRequestIntradayData, Me, nPerBase, nCompBase, .dStartDate, .dEndDate, lNumRecsNeeded, nPriority, enuProcessRequire.kRequired, False, False)
                   .bDataRequested = True
               Else
                   ' When no request is needed, NotifyForHistoricalUpdates runs while the record
                   ' is flagged pending and not outdated. Both flags are cleared afterwards, so
                   ' listeners see a finished historical load.
                   TraceInfo("{0}:{1} {2}/{3}: RequestIntradayDataByIndex - Data not requested. Now={4}, StartDate={5}, StartDateAdjusted={6}, FirstSavedDate={7}, LastSaved={8}", _
                       msExchange, msSymbol, CInt(.oPeriod.Periodicity), .oPeriod.Compression, dMyND, _
                       dFullStartDate, dStartDate, dFirstSavedDate, .dLastSaved)
                   .bDataRequested = True
                   .DataOutdated = False
                   .DataLoadIsPending = True
                   NotifyForHistoricalUpdates(nIndex, True)
                   .DataOutdated = False
                   .DataLoadIsPending = False
               End If
           End With
       End Sub

       ''' <summary>
       ''' Interface entry point that forwards to IOTRTData_LoadData under the same filtered
       ''' exception handling.
       ''' </summary>
       Public Sub LoadData(ByVal sPath As String, ByVal nSourceIndex As Short) _
           Implements IOTRTData.LoadData
           Const sPROC As String = "CRTData:LoadData"
           Dim sNativeError As String = String.Empty

           Try

               Me.IOTRTData_LoadData(sPath, nSourceIndex)

           Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeError)
               LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & _
                   sNativeError, False)
           End Try
       End Sub

       ''' <summary>
       ''' Creates data only for a record whose container exists and is still empty. A container
       ''' that already holds records is left unchanged.
       ''' </summary>
       Private Sub LoadDataByIndex(ByVal nIndex As Integer)
           Dim l As Integer

           Try
               With maryPCS(nIndex)
                   ' l records how far the method got, and is logged if an exception occurs.
                   l = 1
                   If Not .oDP Is Nothing Then
                       If .oDP.NumRec = 0 Then
                           l = 2
                           ' Invalid period settings or a missing trade-period object raise an
                           ' error instead of loading. The catch below logs it and rethrows it.
                           If .oPeriod.Compression <= 0 Or CInt(.oPeriod.Periodicity) = -100 Or .MinRecs <= 0 Or .oTradePeriodPC Is Nothing Then
                               Err.Raise(-3, "CRTData:LoadDataByIndex", "Invalid Periodicity, Compression, MinRecs or TP.")
                           Else
                               l = 3
                               ' The progress text is updated in every mode except playback.
                               If goGlobals.Mode <> enuMode.Playback Then
                                   goProcess.ProcessMajor = TL("%1: Loading data for %2...", msSymbol, .oPeriod.DescriptionTL)
                               End If
                               l = 4

                               ' End-of-day profiles and real-time profiles build their data with
                               ' different routines.
                               If goWorld.IsEODProfile Then
                                   CreateDP_EOD(nIndex)
                               Else
                                   CreateDP_RT(nIndex)
                               End If
                           End If
                       End If
                   End If
               End With

           Catch ex As Exception
               ' Unlike the other methods, every exception here is logged with the progress label
               ' and rethrown wrapped in CException.
               Log("LoadDataByIndex Label: " & l)
               Throw New CException(ex.Message, ex)
           End Try
       End Sub

	''' <summary>
	''' Copies the current day's bar from the daily, compression 1 container into oSymbol. This runs
	''' only in real-time profile mode.
	''' </summary>
	Public Sub UpdateSymbolPriceData(ByVal oSymbol As INSSymbol)
		Const sPROC As String = "CRTData:UpdateSymbolPriceData"
		
		Dim oDP As IOTDP
		Dim nIndex As Integer
		Dim dDate As Date
           Dim sNativeError As String = String.Empty

		Try
			If goWorld.ProfileMode <> enuProfileMode.kRealTime Then Exit Sub
			
			oDP = DPObject(enuPeriodicity.Day, 1)
			If oDP Is Nothing Then Exit Sub
               ' The current time is snapped to a trade date, so the lookup matches the daily
               ' bar's date.
               dDate = TP(enuPeriodicity.Day, 1).MakeTradeDate(goGlobals.OT_Now())
			
               nIndex = oDP.FindRecordByDate(dDate)
               ' A negative index means today has no daily bar yet, and the symbol is left
               ' untouched.
               If nIndex >= 0 Then
                   oSymbol.Initialize(msSymbol, msCountry, msExchange, mnSymbolType)
                   ' BeginUpdate and EndUpdate bracket all the field writes.
                   oSymbol.BeginUpdate()
                   oSymbol.SetDouble("OPEN", oDP.Open(nIndex))
                   oSymbol.SetDouble("HIGH", oDP.High(nIndex))
                   oSymbol.SetDouble("LOW", oDP.Low(nIndex))
                   oSymbol.SetDouble("CLOSE", oDP.Close(nIndex))
                   oSymbol.SetDouble("VOLUME", oDP.Volume(nIndex))
                   ' The previous close needs an earlier bar. For example, today at index 5 takes
                   ' its previous close from index 4; at index 0 no previous close is set.
                   If nIndex > 0 Then
                       If oSymbol.FieldExists("RT_PREVCLOSE", enuFieldType.kDouble) Then
                           oSymbol.SetDouble("RT_PREVCLOSE", oDP.Close(nIndex - 1))
                       End If
                       If oSymbol.FieldExists("PREVCLOSE", enuFieldType.kDouble) Then
                           oSymbol.SetDouble("PREVCLOSE", oDP.Close(nIndex - 1))
                       End If
                   End If
                   oSymbol.EndUpdate()
               End If

           Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeError)
               LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & _
                   sNativeError, False)
           End Try
	End Sub

	''' <summary>
	''' Resolves the period definition from CProfile. When none exists, it builds a CPeriod with
	''' base Day, compression 1, so a record can still be created.
	''' </summary>
	Private Function PCRecord(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Integer
           Dim oP As CPeriod
           oP = CProfile.GetPeriod(nPeriodicity, nCompression)
           If oP Is Nothing Then
               'if period was not loaded from definision than store a dummy
               oP = New CPeriod(nPeriodicity, nCompression, enuPeriodicity.Day, 1, "1")
           End If
           PCRecord = PCRecord(oP)
	End Function

       ''' <summary>
       ''' Returns the index of the matching record. On a match, it updates MinRecs only when the
       ''' given period has a positive value. Otherwise it appends and initializes a new record.
       ''' </summary>
       Private Function PCRecord(ByVal oPeriod As CPeriod) As Integer
           Dim i As Integer

           For i = 0 To mnPCCount - 1
               With maryPCS(i)
                   If oPeriod.Periodicity = .oPeriod.Periodicity And oPeriod.Compression = .oPeriod.Compression Then
                       PCRecord = i
                       If oPeriod.MinRecs > 0 Then
                           .MinRecs = oPeriod.MinRecs
                       End If
                       Exit Function
                   End If
               End With
           Next i

           ' The array grows one slot at a time. For example, with count 3 and upper bound 2,
           ' ReDim Preserve to 3 makes room for the new record at index 3.
           If mnPCCount > UBound(maryPCS) Then
               ReDim Preserve maryPCS(mnPCCount)
           End If

           i = mnPCCount
           mnPCCount = mnPCCount + 1
           With maryPCS(i)
               ' The record gets its own CPeriod built from the argument, rather than holding the
               ' caller's instance.
               .oPeriod = New CPeriod(oPeriod)
               ' When the period supplies no positive MinRecs, 350 bars is the default.
               .MinRecs = IIf(oPeriod.MinRecs > 0, oPeriod.MinRecs, 350)
               Debug.Assert(.MinRecs >= 0)
               ' Periodicities with history start pending and outdated, waiting for their first
               ' load. Others start as already loaded and current.
               If HaveHistory(maryPCS(i).oPeriod.Periodicity) Then
                   .DataLoadIsPending = True
                   .InitialDataLoaded = False
                   .DataOutdated = True
               Else
                   .DataLoadIsPending = False
                   .InitialDataLoaded = True
                   .DataOutdated = False
               End If
               ' This initial value is what RequestIntradayDataByIndex compares against to tell
               ' whether a save has happened.
               .dLastSaved = #12/30/1899#
               .dLastTickNotified = Date.MinValue
               .oDP = New VTVotingEngine80.CDP
               ' InitializeDP may refresh msExchangeAll, so it must run before the trade-period
               ' lookup below, which reads that field.
               InitializeDP(.oDP, .oPeriod)
               ' All-sessions symbols use msExchangeAll for intraday periods (below Day) and
               ' msExchange otherwise. Periods without a base use ticks with compression 1.
               .oTradePeriodPC = If(.oPeriod.BasePeriodicity = enuPeriodicity.None, _
                   goTradePeriodMgr.GetReferenceEx(msSymbol, msCountry, TIIf(mbAllSessions AndAlso maryPCS(i).oPeriod.Periodicity < enuPeriodicity.Day, msExchangeAll, msExchange), oPeriod.Periodicity, oPeriod.Compression, enuPeriodicity.Tick, 1, enuNSTimeZone.CurrentTimeZone, 0, CType(-100, enuPeriodicity), False, Nothing), _
                   goTradePeriodMgr.GetReferenceEx(msSymbol, msCountry, TIIf(mbAllSessions AndAlso maryPCS(i).oPeriod.Periodicity < enuPeriodicity.Day, msExchangeAll, msExchange), oPeriod.Periodicity, oPeriod.Compression, oPeriod.BasePeriodicity, oPeriod.BaseCompression, enuNSTimeZone.CurrentTimeZone, 0, CType(-100, enuPeriodicity), False, Nothing))
           End With
           PCRecord = i
       End Function


	
	''' <summary>
	''' Same search as GetPCIndex, but bounded by mnPCCount and without exception handling. It
	''' returns -1 when no record matches.
	''' </summary>
	Private Function PCRecordIndex(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Integer
		Dim i As Integer
		
		For i = 0 To mnPCCount - 1
			With maryPCS(i)
				If nPeriodicity = .oPeriod.Periodicity And nCompression = .oPeriod.Compression Then
					PCRecordIndex = i
					Exit Function
				End If
			End With
		Next i
		PCRecordIndex = -1
	End Function


       ''' <summary>
       ''' Fills a new data container with symbol metadata, a trade-period object, COT and
       ''' seasonality data, profit data and option data. The temporary CSymbol is disposed in
       ''' Finally even if a step fails.
       ''' </summary>
       Private Sub InitializeDP(ByVal oDP As CDP, ByVal oPeriod As CPeriod)
           Dim dSymbolTickSize As Double
           Dim oSymbol As INSSymbol
           Dim oCOTData As CCOTCommodityData
           Dim tDPMgr As IOTDPMgr
           Dim oSeason As CSeasonalityData

           oSymbol = New CSymbol
           Try
               oSymbol.Initialize(msSymbol, msCountry, msExchange, mnSymbolType)

               ' Tick size is read only for futures, continuous futures, currencies and swaps; for
               ' other types it stays 0.
               If mnSymbolType = enuSymbolType.FutCont Or mnSymbolType = enuSymbolType.Future Or mnSymbolType = enuSymbolType.Currency Or mnSymbolType = enuSymbolType.IRSwap Then
                   dSymbolTickSize = oSymbol.TickSize
               End If

               ' msExchangeAll is refreshed from the symbol. It falls back to msExchange when
               ' empty, so trade-period lookups always get an exchange.
               If StrComp(msExchangeAll, oSymbol.ExchangeAll, CompareMethod.Text) <> 0 Then
                   msExchangeAll = oSymbol.ExchangeAll
               End If
               If msExchangeAll Is Nothing OrElse msExchangeAll.Length = 0 Then
                   msExchangeAll = msExchange
               End If

               ' COT and seasonality data are keyed by commodity and are attached only for futures
               ' types.
               If mnSymbolType = enuSymbolType.FutCont Or mnSymbolType = enuSymbolType.Future Then
                   oCOTData = goCOTData.Item(oSymbol.Commodity, True)
                   oSeason = goSeasonality.Item(oSymbol.Commodity, True)
               Else
                   oCOTData = Nothing
                   oSeason = Nothing
               End If

               tDPMgr = New CDPMgr
               oDP.Initialize(msSymbol, _
                   msCountry, msExchange, mnSymbolType, _
                   dSymbolTickSize, _
                   oPeriod, _
                   If(oPeriod.BasePeriodicity = enuPeriodicity.None, _
                   goTradePeriodMgr.GetReferenceEx(msSymbol, msCountry, TIIf(mbAllSessions AndAlso oPeriod.Periodicity < enuPeriodicity.Day, msExchangeAll, msExchange), oPeriod.Periodicity, oPeriod.Compression, enuPeriodicity.Tick, 1, enuNSTimeZone.CurrentTimeZone, 0, CType(-100, enuPeriodicity), False, Nothing), _
                   goTradePeriodMgr.GetReferenceEx(msSymbol, msCountry, TIIf(mbAllSessions AndAlso oPeriod.Periodicity < enuPeriodicity.Day, msExchangeAll, msExchange), oPeriod.Periodicity, oPeriod.Compression, oPeriod.BasePeriodicity, oPeriod.BaseCompression, enuNSTimeZone.CurrentTimeZone, 0, CType(-100, enuPeriodicity), False, Nothing)), _
                   tDPMgr, _
                   oCOTData, oSeason, True)

               SetProfitData(oDP, oSymbol)

               ' Continuous futures get no option data.
               If mnSymbolType <> enuSymbolType.FutCont Then
                   oDP.OptionData = goGlobals.goOptionsDataManager.LoadOptionable(msSymbol, msCountry, msExchange, mnSymbolType)
               End If
           Finally
               oSymbol.Dispose()
           End Try

           ' Group and name are set after the symbol is disposed, because they come from fields
           ' rather than the symbol.
           oDP.Group = msGroup
           oDP.Name = msName
       End Sub

	''' <summary>
	''' Builds a CProfitData from the symbol and the container and attaches it to the container. A
	''' symbol passed in by the caller stays the caller's to dispose. Only a symbol fetched here is
	''' disposed.
	''' </summary>
	Private Sub SetProfitData(ByVal oDP As CDP, ByVal oSymbol As INSSymbol)
		Dim oProfitData As CProfitData
           Dim bDelete As Boolean
           Dim tDPMgr As IOTDPMgr

           If oSymbol Is Nothing Then
               oSymbol = tDPMgr.GetSymbolObject(oDP)
               bDelete = True
           End If
           Try

               oProfitData = New VTUtility80.CProfitData()
               oProfitData.SetProfitData(oSymbol, oDP)
               oDP.ProfitData = oProfitData
           Finally
               If bDelete Then
                   oSymbol.Dispose()
               End If
           End Try
	End Sub
   End Class
