' Manages the per-timeframe records in maryPCS for one real-time symbol. It invalidates cached
' history so it reloads, trims bars, removes timeframes, starts the real-time feed and requests
' missing data. Callers register field masks in malFieldInterest through handle-based add, update
' and remove calls. Each of these calls goes through SetFieldInterest, which merges the masks with
' a base set, sends the result to goDataServer and resets cached values for unwatched fields.
' Changes are broadcast to the listeners in mcolNotify. Any exception for which
' FilterNativeException returns True is logged with the native stack and swallowed, so functions
' then return their default value.
Option Strict On
Option Explicit On

Imports System.Runtime.InteropServices
Imports VTBase80
Imports GalteRix
Imports VTUtility80
Imports VTPatternEngine80
Imports VTIndicators80
Imports VTRTManager80
Imports VTVotingEngine80

Partial Public Class CRTData
	Implements VTBase80.IOTRTData, VTBase80.IOTDataNotify

	''' <summary>
	''' Forces the symbol's history to be reloaded. Nothing happens in performance profile mode,
	''' while the data server is disconnected, or for a meta symbol. Otherwise, for each timeframe
	''' record, the symbol is deleted from the load/save cache unless that cache is read-only. The
	''' record's load flags are then reset, and finally every listener is told that data is pending.
	''' </summary>
	Private Sub CompactData(ByVal bRefresh As Boolean)
		Dim i As Integer
		Dim oLoadSave As INSLoadSave

		'If we are in recording (profile) mode, don't reload data...
		If (goWorld.ProfileMode = enuProfileMode.rtdm_Performance) Then Exit Sub

		'If the data server is detached, don't reload data...
		If Not (goDataServer.RTConnected(enuService.rt_All)) Then Exit Sub

		'If this is a meta symbol, don't reload data...
		If mnSymbolType = enuSymbolType.sym_MetaSymbol Then Exit Sub

		'Make sure that the current symbol data is not cached...
		oLoadSave = moLoadSave
		' Works on a local copy of moLoadSave. When it is Nothing, the records keep their flags,
		' but listeners are still notified below.
		If (Not oLoadSave Is Nothing) Then
			'Make sure we are loading from the data cache...
			For i = 0 To mnPCCount - 1
				If (Not oLoadSave.ReadOnly) Then
					oLoadSave.DeleteSymbol(msSymbol, msCountry, maryPCS(i).oTradePeriodPC.Exchange, mnSymbolType, msDataPath, goWorld.ProfileMode, maryPCS(i).oPeriod.Periodicity, maryPCS(i).oPeriod.Compression, bRefresh)
				End If

				'Make sure that we are pending data load in PCRecord() after we
				'resume the Market Monitor/market
				If HaveHistory(maryPCS(i).oPeriod.Periodicity) Then
					' Timeframes with history are marked as pending and outdated, so PCRecord
					' reloads them on resume. Timeframes without history are marked as loaded and
					' current, so nothing waits on a load that will never come.
					maryPCS(i).DataLoadIsPending = True
					maryPCS(i).InitialDataLoaded = False
					maryPCS(i).DataOutdated = True
				Else
					maryPCS(i).DataLoadIsPending = False
					maryPCS(i).InitialDataLoaded = True
					maryPCS(i).DataOutdated = False
				End If
			Next i
		End If

		' Periodicity None with compression 0 marks the Pending notice as applying to the whole
		' symbol rather than to one timeframe; Nothing entries in the list are skipped.
		Dim oDP As IOTDataNotify
		For Each oDP In mcolNotify
			If Not oDP Is Nothing Then
				oDP.NotifyChange(Me, enuDataChangedType.Pending, enuPeriodicity.None, 0)
			End If
		Next
	End Sub

	''' <summary>
	''' Asks each timeframe's data processor to trim itself to that record's MinRecs. When trimming
	''' happened, the data is reprocessed and ReducedData is sent for that timeframe. CAnalyze
	''' listeners are notified in a first pass, and every other listener in a second pass, so
	''' analyzers always see the change first.
	''' </summary>
	Public Sub ReduceBars()
		Dim sNativeStack As String = String.Empty

		Try
			Dim i As Integer, j As Integer
			Dim bUpdate As Boolean
			Dim oDP As IOTDataNotify

			oDP = Nothing
			For i = 0 To mnPCCount - 1
				bUpdate = False

				j = i
				' ReduceData returns True only when it actually removed bars, so untouched
				' timeframes are neither reprocessed nor announced.
				If maryPCS(j).oDP.ReduceData(maryPCS(j).MinRecs) Then
					maryPCS(j).oDP.ProcessDP(False, False, 0, gbTraceData)
					bUpdate = True
				End If

				If (bUpdate) Then
					For Each oDP In mcolNotify
						If Not oDP Is Nothing Then
							If TypeOf oDP Is CAnalyze Then
								oDP.NotifyChange(Me, enuDataChangedType.ReducedData, maryPCS(j).oPeriod.Periodicity, maryPCS(j).oPeriod.Compression)
							End If
						End If
					Next

					For Each oDP In mcolNotify
						If Not oDP Is Nothing Then
							If Not TypeOf oDP Is CAnalyze Then
								oDP.NotifyChange(Me, enuDataChangedType.ReducedData, maryPCS(j).oPeriod.Periodicity, maryPCS(j).oPeriod.Compression)
							End If
						End If
					Next
				End If
			Next i

		Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeStack) = True
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)

		End Try
	End Sub

	''' <summary>
	''' Releases every component symbol held in mcolRTData from the data server, passing Me as the
	''' referencing owner. The collection is then replaced with an empty list, so later StartRT
	''' calls on a meta symbol find no components.
	''' </summary>
	Public Sub TerminateGroup()
		Dim sNativeStack As String = String.Empty

		Try
			Dim oData As CRTData
			For Each oData In mcolRTData.Values
				'Remove each symbol from the option group...
				goDataServer.FreeReference(oData, Me)
			Next
			mcolRTData = New SortedList(Of String, CRTData)()

		Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeStack) = True
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)

		End Try
	End Sub

	''' <summary>
	''' Convenience overload that never forces a reload.
	''' </summary>
	Public Sub AddPCToLoad(ByVal oPeriod As VTUtility80.CPeriod)
		Dim sNativeStack As String = String.Empty

		Try
			AddPCToLoad(oPeriod, False)

		Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeStack) = True
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)

		End Try
	End Sub

	Public Sub AddPCToLoad(ByVal oPeriod As VTUtility80.CPeriod, ByVal bForceReload As Boolean)
		Dim sNativeStack As String = String.Empty

		Try
			' With bForceReload set, the period is not passed to PCRecord at all.
			If (bForceReload) Then Exit Sub

			PCRecord(oPeriod)

		Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeStack) = True
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)

		End Try
	End Sub

	''' <summary>
	''' Thin wrapper over the IOTRTData implementation; returns the default Date when a filtered
	''' exception is logged.
	''' </summary>
	Public Function GetRTFieldDate(ByVal nFieldID As VTBase80.enuField) As Date
		Dim sNativeStack As String = String.Empty
		Dim dDate As Date = Nothing

		Try
			dDate = IOTRTData_GetRTFieldDate(nFieldID)

		Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeStack) = True
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)

		End Try

		Return dDate
	End Function

	''' <summary>
	''' Returns Nothing when a filtered exception is logged.
	''' </summary>
	Public Function GetRTFieldString(ByVal nFieldID As VTBase80.enuField) As String
		Dim sNativeStack As String = String.Empty
		Dim sValue As String = Nothing

		Try
			sValue = IOTRTData_GetRTFieldString(nFieldID)

		Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeStack) = True
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)

		End Try

		Return sValue
	End Function

	''' <summary>
	''' Returns 0 when a filtered exception is logged.
	''' </summary>
	Public Function GetRTFieldDouble(ByVal nFieldID As VTBase80.enuField) As Double
		Dim sNativeStack As String = String.Empty
		Dim dValue As Double

		Try
			dValue = IOTRTData_GetRTFieldDouble(nFieldID)

		Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeStack) = True
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)

		End Try

		Return dValue
	End Function

	''' <summary>
	''' Returns Nothing when a filtered exception is logged.
	''' </summary>
	Public Function GetRTStat(ByVal nFieldID As VTBase80.enuField) As String
		Dim sNativeStack As String = String.Empty
		Dim sValue As String = Nothing

		Try
			sValue = IOTRTData_GetRTStatistic(nFieldID)

		Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeStack) = True
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)

		End Try

		Return sValue
	End Function

	''' <summary>
	''' Removes only the first record whose periodicity and compression both match, closing the gap
	''' by shifting later records down. For example, with three records and a match at index 1,
	''' record 2 moves to index 1, the count becomes 2, and the array is resized to indexes 0 to 1.
	''' If nothing matches, the array is left unchanged.
	''' </summary>
	Public Sub RemoveTimeframe(ByVal nPeriodicity As VTBase80.enuPeriodicity, ByVal nCompression As Short)
		Dim sNativeStack As String = String.Empty

		Try
			Dim i As Integer, j As Integer

			For i = 0 To mnPCCount - 1
				If (nPeriodicity = maryPCS(i).oPeriod.Periodicity) And (nCompression = maryPCS(i).oPeriod.Compression) Then
					For j = i To mnPCCount - 2
						maryPCS(j) = maryPCS(j + 1)
					Next j
					mnPCCount -= 1
					' When the last record is removed, the count is 0 and ReDim to upper bound -1
					' leaves an empty array.
					ReDim Preserve maryPCS(mnPCCount - 1)
					Exit For
				End If
			Next i

		Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeStack) = True
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)

		End Try
	End Sub

	''' <summary>
	''' The handle is mlFIELDINTERESTHANDLEOFFSET plus the new slot index, so the third registration
	''' gets offset + 2. Slots are never reused or removed, so the array only grows and each handle
	''' stays valid. If a filtered exception is logged, the function returns 0, which
	''' RemoveFieldInterest and UpdateFieldInterest ignore.
	''' </summary>
	Public Function AddFieldInterest(ByVal lFieldInterest As VTBase80.enuField) As Integer Implements IOTRTData.AddFieldInterest
		Dim sNativeStack As String = String.Empty
		Dim lHandle As Integer

		Try
			lHandle = mlFIELDINTERESTHANDLEOFFSET + mnNumFieldInterest
			ReDim Preserve malFieldInterest(mnNumFieldInterest)
			malFieldInterest(mnNumFieldInterest) = lFieldInterest
			mnNumFieldInterest += 1

			SetFieldInterest()

			AddFieldInterest = lHandle

		Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeStack) = True
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)

		End Try
	End Function

	''' <summary>
	''' Handle 0 is ignored, and handles that map outside the slot range are ignored too. A valid
	''' slot is zeroed rather than deleted, so it adds nothing to the merged mask, while the count
	''' and every other handle stay unchanged.
	''' </summary>
	Public Sub RemoveFieldInterest(ByVal lHandle As Integer)
		Dim sNativeStack As String = String.Empty

		Try
			If (lHandle = 0) Then Exit Sub
			lHandle -= mlFIELDINTERESTHANDLEOFFSET
			If (lHandle >= 0) And (lHandle < mnNumFieldInterest) Then
				malFieldInterest(lHandle) = CType(0, enuField)
				SetFieldInterest()
			End If

		Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeStack) = True
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)

		End Try
	End Sub

	''' <summary>
	''' Maps the handle to its slot in the same way as RemoveFieldInterest and replaces that slot's
	''' mask, then re-merges. Handle 0 and out-of-range handles are ignored.
	''' </summary>
	Public Sub UpdateFieldInterest(ByVal lHandle As Integer, ByVal lFieldInterest As VTBase80.enuField)
		Dim sNativeStack As String = String.Empty

		Try
			If (lHandle = 0) Then Exit Sub
			lHandle -= mlFIELDINTERESTHANDLEOFFSET
			If (lHandle >= 0) And (lHandle < mnNumFieldInterest) Then
				malFieldInterest(lHandle) = lFieldInterest
				SetFieldInterest()
			End If

		Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeStack) = True
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)

		End Try
	End Sub

	''' <summary>
	''' Builds the combined field mask, starting from a base of Last, TradeSize and TradeDate. If
	''' any timeframe is Minute or Tick, the bar fields, Volume, NetPct and PrevClose are added.
	''' Every registered slot is then ORed in. Does nothing while mnHandle is 0, because there is no
	''' server data item to configure yet.
	''' </summary>
	Public Sub SetFieldInterest()
		Dim sNativeStack As String = String.Empty
		Dim bIntraday As Boolean
		Dim lFieldInterest As enuField
		Dim i As Integer

		'To this point, we need to maniuplate the processcontrol dataitems so that
		'we ma be notified of fields updated by the callback

		Try
			If (mnHandle = 0) Then Exit Sub

			' A single Minute or Tick timeframe is enough to switch on the intraday fields.
			For i = 0 To mnPCCount - 1
				If (maryPCS(i).oPeriod.Periodicity = enuPeriodicity.Minute) Or (maryPCS(i).oPeriod.Periodicity = enuPeriodicity.Tick) Then
					bIntraday = True
				End If
			Next i

			lFieldInterest = enuField.Last Or enuField.TradeSize Or enuField.TradeDate
			If (bIntraday) Then
				lFieldInterest = lFieldInterest Or enuField.Open Or enuField.High Or enuField.Low Or enuField.Last Or enuField.Volume
				lFieldInterest = lFieldInterest Or enuField.NetPct Or enuField.PrevClose
			End If
			For i = 0 To mnNumFieldInterest - 1
				lFieldInterest = lFieldInterest Or malFieldInterest(i)
			Next i
			' The server is updated before the local values are reset. A field dropped from the
			' mask therefore reads 0, an empty string or the default date, instead of its last
			' value.
			goDataServer.FieldInterest(mnHandle) = lFieldInterest

			'==========================================
			'Clear out any fields not being watched
			'==========================================

			If ((lFieldInterest And enuField.Open) = 0) Then mfFieldOpen = 0.0#
			If ((lFieldInterest And enuField.High) = 0) Then mfFieldHigh = 0.0#
			If ((lFieldInterest And enuField.Low) = 0) Then mfFieldLow = 0.0#
			If ((lFieldInterest And enuField.Last) = 0) Then mfFieldLast = 0.0#

			If ((lFieldInterest And enuField.PrevClose) = 0) Then mfFieldPrevClose = 0.0#
			If ((lFieldInterest And enuField.BidPrice) = 0) Then mfFieldBid = 0.0#
			If ((lFieldInterest And enuField.AskPrice) = 0) Then mfFieldAsk = 0.0#
			If ((lFieldInterest And enuField.Volume) = 0) Then mfFieldVolume = 0.0#
			If ((lFieldInterest And enuField.OpenInt) = 0) Then mfFieldOpenInt = 0.0#
			If ((lFieldInterest And enuField.TradeSize) = 0) Then mfFieldTradeSize = 0.0#
			If ((lFieldInterest And enuField.BidSize) = 0) Then mfFieldBidSize = 0.0#
			If ((lFieldInterest And enuField.AskSize) = 0) Then mfFieldAskSize = 0.0#
			If ((lFieldInterest And enuField.BidExchange) = 0) Then msFieldBidExchange = ""
			If ((lFieldInterest And enuField.AskExchange) = 0) Then msFieldAskExchange = ""
			If ((lFieldInterest And enuField.TradeDate) = 0) Then mdFieldTradeTime = Nothing
			If ((lFieldInterest And enuField.High52Week) = 0) Then mfField52WeekHigh = 0.0#
			If ((lFieldInterest And enuField.Low52Week) = 0) Then mfField52WeekLow = 0.0#
			If ((lFieldInterest And enuField.Net) = 0) Then mfFieldNet = 0.0#
			If ((lFieldInterest And enuField.NetPct) = 0) Then mfFieldNetPct = 0.0#
			If ((lFieldInterest And enuField.BidIndicator) = 0) Then msFieldBidIndicator = ""

		Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeStack) = True
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)

		End Try
	End Sub

	''' <summary>
	''' For a meta symbol, each component in mcolRTData is enabled and started with the same
	''' bRequestData, and nothing else is done. Symbols that are not from the native data source
	''' return without action. Otherwise an AddRTData command is queued if no server handle exists
	''' yet.
	''' </summary>
	Public Sub StartRT(ByVal bRequestData As Boolean)
		Dim sNativeStack As String = String.Empty

		Try
			If (mnSymbolType = enuSymbolType.sym_MetaSymbol) Then
				'Need to start/stop each compontent symbol in the meta symbol...
				Dim oData As CRTData
				For Each oData In mcolRTData.Values
					oData.Enabled = True
					oData.StartRT(bRequestData)
				Next

				Exit Sub
			ElseIf Not (mbNativeDataSource) Then
				'We must return if this is not based on native data service...
				Exit Sub
			End If

			Dim ePriority As enuSymbolTestPriority
			If (mnHandle = 0) Then
				' Symbols with UI references get HighValue priority; all others get NoResponse.
				ePriority = CType(IIf(HasUIReferences(), enuSymbolTestPriority.HighValue, enuSymbolTestPriority.NoResponse), enuSymbolTestPriority)
				goOTProcessCallback.CmdRequestAddDataItem(enuCommandId.AddRTData, Me, enuPeriodicity.Undefined, -1, Nothing, Nothing, -1, ePriority, enuProcessRequire.ProcessFast, False, False)
			End If
			' Only timeframes whose data has not been requested yet are asked for here.
			If (bRequestData) Then RequestMissingData(False)

		Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeStack) = True
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)

		End Try
	End Sub

	''' <summary>
	''' Skipped entirely for a symbol flagged as bad. Without bForce, timeframes already marked
	''' bDataRequested are left alone, so repeated calls do not re-request them.
	''' </summary>
	Public Sub RequestMissingData(ByVal bForce As Boolean)
		Dim sNativeStack As String = String.Empty

		Try
			If (mbBadSymbol) Then Exit Sub

			Dim i As Integer
			For i = 0 To mnPCCount - 1
				If (bForce) Or (Not maryPCS(i).bDataRequested) Then
					RequestIntradayDataByIndex(i)
				End If
			Next i

		Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeStack) = True
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)

		End Try
	End Sub

	''' <summary>
	''' Loads cached data and requests intraday data for every timeframe, without checking the
	''' requested flag. When bWaitComplete is set, the call then blocks while pumping events.
	''' </summary>
	Public Sub RequestAllMissingData(ByVal bWaitComplete As Boolean, ByVal nTimeout As Integer)
		Dim sNativeStack As String = String.Empty

		Try
			Dim i As Integer

			For i = 0 To mnPCCount - 1
				LoadDataByIndex(i)
				RequestIntradayDataByIndex(i)
			Next i

			If (bWaitComplete = True) Then
				' A timeout of 0 or less becomes the larger of 180 and twice the server timeout,
				' counted in seconds. A server timeout of 60 gives 180, and a server timeout of
				' 120 gives 240.
				If (nTimeout <= 0) Then nTimeout = Math.Max(180, 2 * goDataServer.Timeout)

				goProcess.ProcessMajor = TL("%1: downloading data...", msSymbol)

				Dim dStart As Date = Date.Now
				' The wait runs only while data is outdated. It ends when the load completes, the
				' application exits or the user cancels. Once the timeout passes, it throws, and
				' that exception is logged only if the filter accepts it.
				If (DataOutdated) Then
					Do While (DataLoadDone = False) And (goGlobals.gbExit = False) And (goProcess.ProcessIsCanceled = False)
						If (Date.Now.Subtract(dStart).TotalSeconds > nTimeout) Then
							Throw New ApplicationException("Data download timeout.")
						End If
						goProcess.DoEvents(True)
					Loop
				End If
				' The elapsed time is logged even when no wait was needed.
				Log(String.Format("{0}: Downloading RT data took {1}", msSymbol, Now.Subtract(dStart).ToString()))
			End If

		Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeStack) = True
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)

		End Try
	End Sub

End Class
