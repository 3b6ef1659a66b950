' Loads, prices and trims the bar data held in a symbol's periodicity slots (maryPCS), and decides
' whether the feed must still supply more. CreateDP_RT chooses a base periodicity and trade
' period, then calls LoadRTData. LoadRTData takes bars from an existing DP or from moLoadSave and
' scales their prices through the cached price modifiers. It then drops bars outside the wanted
' window and hands the rest to the DP, which is processed and reduced. Afterwards CreateDP_RT sets
' DataLoadIsPending and notifies listeners, UpdateDPWithBars appends later bars, and SaveDP writes
' bars back through the same loader. The weekly helpers feed daily bars into weekly DPs, building
' pair spreads from each leg's own DPs.
Imports VTBase80
Imports VTUtility80
Imports VTVotingEngine80
Imports VTPatternEngine80
Imports VTRTManager80
Imports VTIndicators80
Imports VTGraphs80
Imports VTVBA80
Imports VTWeb80
Imports System.Runtime.InteropServices

Partial Public Class CRTData
   Implements IOTRTData, IOTDataNotify

   ''' <summary>
   ''' Fills oDP with the bars for one periodicity and compression and processes it. Outside a test
   ''' profile the bars are trimmed to start at dStartDate; in a test profile they are trimmed to
   ''' end at the profile's current time. The DP is then cut down to nNumRecsToLoad. bDirty comes
   ''' back True whenever bars were dropped. dLastUpdated is reset to the sentinel that CreateDP_RT
   ''' tests for before it is passed to the loader.
   ''' </summary>
   Private Sub LoadRTData(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal dStartDate As Date, ByVal nNumRecsToLoad As Integer, ByVal oDP As CDP, ByVal sExchange As String, ByRef bDirty As Boolean, ByRef dLastUpdated As Date)
      Dim adDate() As Date
      Dim afOpen() As Single, afHigh() As Single
      Dim afLow() As Single, afClose() As Single
      Dim afVolume() As Single, afOpenInt() As Single
      Dim lStartTime As Date
      Dim lNumRec As Integer
      Dim bLoadData As Boolean

      lStartTime = Now()
      bDirty = False
      dLastUpdated = #1/1/1900#

      ' Spread symbols are never loaded here, and the caller still receives bDirty as False.
      If mnSymbolType = enuSymbolType.CmdtSpread Then Exit Sub

      Dim CheckNumRec As Integer
      Dim StartPos As Integer

      With moLoadSave
         ' For the "OmniData" source (compared without case) and periodicity values above Daily,
         ' the requested count is replaced by the number of daily trade bars between dStartDate
         ' and the current time. That count is what ReduceData uses below.
         If (String.Compare(msDataSource, "OmniData", True) = 0) AndAlso nPeriodicity > enuPeriodicity.Daily Then
            Dim tradePeriodPC = goTradePeriodMgr.GetReference(msSymbol, msCountry, msExchange, enuPeriodicity.Daily, 1, 0, Nothing)
            nNumRecsToLoad = tradePeriodPC.NumTradeBarsBetween(dStartDate, goGlobals.OT_Now)
         End If

         If moLoadSave IsNot Nothing Then
            ' Only the "Dalriza" source skips the progress message; the load below runs either
            ' way.
            bLoadData = StrComp(msDataSource, "Dalriza", vbTextCompare) <> 0
            If bLoadData Then goProcess.ProcessMajor = TL("%1: Loading Data...", msSymbol)

            Dim nProfileMode As enuProfileMode = enuProfileMode.TradeDay

            ' For periods that are not time based, bars already held in this object's DP for the
            ' same periodicity and compression are reused. The loader is asked only when that
            ' yields no records.
            If oDP.Period.TimeBased = False Then
               CheckNumRec = LoadCachedData(nPeriodicity, nCompression, adDate, afOpen, afHigh, afLow, afClose, afVolume, afOpenInt)
            End If

            If CheckNumRec = 0 Then
               CheckNumRec = .LoadData(msSymbol, msCountry, sExchange, mnSymbolType, msDataPath, nProfileMode, nNumRecsToLoad, lStartTime, nPeriodicity, nCompression, adDate, afOpen, afHigh, afLow, afClose, afVolume, afOpenInt, dLastUpdated)
            End If

            If CheckNumRec > 0 Then
               ' Prices are scaled by the saved-data modifier before any trimming, so every loaded
               ' bar gets the same factor.
               AdjustDPDataWithPriceModifier(True, 0, CheckNumRec, afOpen, afHigh, afLow, afClose)

               If goWorld.IsTestProfile Then
                  ' In a test profile, bars later than the profile's current time are cut off.
                  ' When BinarySearchDate returns a position above 0, bars 0 through that position
                  ' stay; for example, 10 bars with position 6 keep 7.
                  If adDate(CheckNumRec - 1) > goGlobals.OT_Now Then
                     StartPos = BinarySearchDate(adDate, CheckNumRec, goGlobals.OT_Now, True)

                     If StartPos >= 0 Then
                        bDirty = True
                        ' Position 0 leaves nothing to add; an upper bound of -1 makes every array
                        ' empty.
                        If StartPos = 0 Then
                           CheckNumRec = 0
                           lNumRec = -1
                        Else
                           CheckNumRec = StartPos + 1
                           lNumRec = IIf(CheckNumRec > 0, CheckNumRec - 1, 0)
                        End If
                        ReDim Preserve adDate(lNumRec)
                        ReDim Preserve afOpen(lNumRec)
                        ReDim Preserve afHigh(lNumRec)
                        ReDim Preserve afLow(lNumRec)
                        ReDim Preserve afClose(lNumRec)
                        ReDim Preserve afVolume(lNumRec)
                        ReDim Preserve afOpenInt(lNumRec)
                     End If
                  End If
               Else
                  ' Make sure we have no stale data
                  If adDate(CheckNumRec - 1) < dStartDate Then
                     ' When even the newest bar is older than dStartDate, every bar counts as
                     ' stale and none is added.
                     StartPos = CheckNumRec
                  Else
                     StartPos = BinarySearchDate(adDate, CheckNumRec, dStartDate, True)
                  End If

                  ' Bars before StartPos are dropped by shifting the rest to the front and
                  ' shrinking the arrays. For example, 10 bars with StartPos 3 keep 7, moved to
                  ' indexes 0 to 6. When all bars are stale, CheckNumRec becomes 0 and the arrays
                  ' shrink to one element that is never added.
                  If StartPos > 0 Then
                     Dim lLoop As Integer

                     bDirty = True
                     CheckNumRec = CheckNumRec - StartPos
                     For lLoop = 0 To CheckNumRec - 1
                        adDate(lLoop) = adDate(lLoop + StartPos)
                        afOpen(lLoop) = afOpen(lLoop + StartPos)
                        afHigh(lLoop) = afHigh(lLoop + StartPos)
                        afLow(lLoop) = afLow(lLoop + StartPos)
                        afClose(lLoop) = afClose(lLoop + StartPos)
                        afVolume(lLoop) = afVolume(lLoop + StartPos)
                        afOpenInt(lLoop) = afOpenInt(lLoop + StartPos)
                     Next

                     lNumRec = IIf(CheckNumRec > 0, CheckNumRec - 1, 0)
                     ReDim Preserve adDate(lNumRec)
                     ReDim Preserve afOpen(lNumRec)
                     ReDim Preserve afHigh(lNumRec)
                     ReDim Preserve afLow(lNumRec)
                     ReDim Preserve afClose(lNumRec)
                     ReDim Preserve afVolume(lNumRec)
                     ReDim Preserve afOpenInt(lNumRec)
                  End If
               End If

               If CheckNumRec > 0 Then
                  oDP.AddBarsToDP(CheckNumRec, afOpen, afHigh, afLow, afClose, afVolume, adDate, afOpenInt)
               End If
            End If

            ' The DP is processed even when nothing was loaded. When ReduceData trims it to
            ' nNumRecsToLoad, it is processed again with a different first argument.
            oDP.ProcessDP(True, False, 0, gbTraceData)

            'Reduce the data points if necessary
            If oDP.ReduceData(nNumRecsToLoad) Then
               oDP.ProcessDP(False, False, 0, gbTraceData)
            End If
         End If
      End With
   End Sub
   ''' <summary>
   ''' Copies the arrays of this object's DP for the given periodicity and compression into the
   ''' ByRef arrays and returns its record count. It returns 0 and leaves the arrays untouched when
   ''' no such slot exists, the DP is missing or the DP is empty.
   ''' </summary>
   Private Function LoadCachedData(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef adDate() As Date, ByRef afOpen() As Single, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByRef afVolume() As Single, ByRef afOpenInt() As Single) As Integer
      Dim oDP As IOTDP

      If PCRecordIndex(nPeriodicity, nCompression) < 0 Then Exit Function
      oDP = DPObject(nPeriodicity, nCompression)
      If oDP Is Nothing OrElse oDP.NumRec = 0 Then Exit Function

      adDate = oDP.ArrDate
      afOpen = oDP.ArrOpen
      afHigh = oDP.ArrHigh
      afLow = oDP.ArrLow
      afClose = oDP.ArrClose
      afVolume = oDP.ArrVolume
      afOpenInt = oDP.ArrOpenInt

      Return oDP.NumRec
   End Function
   ''' <summary>
   ''' Multiplies open, high, low and close of records nStartRec through nNumRec-1 by a factor
   ''' derived from the close of record nNumRec-1. Volume and open interest are left as they are.
   ''' bSaved selects the saved-data factor instead of the feed factor. A factor of 0 or 1 changes
   ''' nothing; a factor of 0.01 turns a close of 12500 into 125.
   ''' </summary>
   Private Sub AdjustDPDataWithPriceModifier(ByVal bSaved As Boolean, _
                                             ByVal nStartRec As Integer, _
                                             ByVal nNumRec As Integer, _
                                             ByRef afOpen() As Single, _
                                             ByRef afHigh() As Single, _
                                             ByRef afLow() As Single, _
                                             ByRef afClose() As Single)
      Dim lLoop As Integer
      Dim fChangePrice As Single

      If nNumRec <= 0 Then Exit Sub

      If bSaved Then
         fChangePrice = CheckPriceAdjustment_Saved(afClose(nNumRec - 1))
      Else
         fChangePrice = CheckPriceAdjustment_DataFeed(afClose(nNumRec - 1))
      End If
      If fChangePrice = 0 Or fChangePrice = 1 Then Exit Sub

      For lLoop = nStartRec To nNumRec - 1
         afOpen(lLoop) *= fChangePrice
         afHigh(lLoop) *= fChangePrice
         afLow(lLoop) *= fChangePrice
         afClose(lLoop) *= fChangePrice
      Next lLoop
   End Sub
   ''' <summary>
   ''' Scales a single price by the feed modifier. When bCalculateFactor is set and no modifier is
   ''' cached yet, the modifier is first derived from this price. For example, a modifier of 0.5
   ''' turns 80 into 40, while 0 or 1 returns the price unchanged.
   ''' </summary>
   Private Function AdjustPrice(ByVal fPrice As Double, ByVal bCalculateFactor As Boolean) As Double
      If bCalculateFactor Then
         CheckPriceAdjustment_DataFeed(fPrice)
      End If
      If mfPriceModifier = 0 OrElse mfPriceModifier = 1 Then
         Return fPrice
      Else
         Return fPrice * mfPriceModifier
      End If
   End Function
   ''' <summary>
   ''' The saved-data modifier is computed once and cached in mfSavedPriceModifier, where 0 means
   ''' not yet computed. Only commodities get a computed factor; every other symbol type is fixed at
   ''' 1. A computed factor of 0 is worked out again on the next call.
   ''' </summary>
   Private Function CheckPriceAdjustment_Saved(ByVal fClose As Double) As Single
      If mfSavedPriceModifier = 0 Then
         If mnSymbolType = enuSymbolType.Cmdty Then
            mfSavedPriceModifier = CheckPriceAdjustment(fClose)
         Else
            mfSavedPriceModifier = 1
         End If
      End If
      Return mfSavedPriceModifier
   End Function
   ''' <summary>
   ''' The feed modifier is cached in mfPriceModifier on the same terms. Unlike the saved one, it is
   ''' computed for every symbol type, so once it is nonzero, a later close passed in has no effect.
   ''' </summary>
   Private Function CheckPriceAdjustment_DataFeed(ByVal fClose As Double) As Single
      If mfPriceModifier = 0 Then
         mfPriceModifier = CheckPriceAdjustment(fClose)
      End If
      Return mfPriceModifier
   End Function
   Private Function CheckPriceAdjustment(ByVal fClose As Double) As Single
      'return price adjustment factor for the cmdty.
      Dim oSym As INSSymbol
      Dim fPrice As Single

      ' For a commodity, the factor comes from comparing the symbol's typical price with the given
      ' close, and the temporary symbol object is disposed afterwards. For any other type, fClose
      ' is ignored and the daily trade period's PriceModifier is used.
      If mnSymbolType = enuSymbolType.Cmdty Then
         oSym = New CSymbol
         oSym.Initialize(msSymbol, msCountry, msExchange, mnSymbolType)
         Dim oPD As New CProfitData
         fPrice = oPD.CalculatePriceAdjustment(oSym.TypicalPrice, fClose)
         oSym.Dispose()
      Else
         Dim tradePeriodPC = goTradePeriodMgr.GetReference(msSymbol, msCountry, msExchange, enuPeriodicity.Daily, 1, 0, Nothing)
         fPrice = tradePeriodPC.PriceModifier
      End If

      Return fPrice
   End Function
   ''' <summary>
   ''' Makes sure every periodicity slot has a DP, creating and initializing missing ones through
   ''' ValidateDP; the start record that ValidateDP returns is not used here. Exceptions accepted by
   ''' the FilterNativeException filter are logged with the native details the filter fills in; any
   ''' other exception propagates.
   ''' </summary>
   Public Sub CreateEmptyDPs()
      Dim lLoop As Integer
      Dim sNativeInfo As String = String.Empty

      Try
         'Create DP's
         For lLoop = 0 To mnPCCount - 1
            ValidateDP(lLoop, 0, DataNow)
         Next lLoop
      Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeInfo)
         LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
      End Try
   End Sub
   ''' <summary>
   ''' Creates the slot's DP when missing and returns the index of the first record to update from
   ''' dStartDate. The result is 0 for a new or empty DP, or when FindRecordByDate finds nothing.
   ''' Otherwise it is the found index, moved on by one when that record is earlier than dStartDate;
   ''' for example, found index 4 dated before dStartDate gives 5.
   ''' </summary>
   Private Function ValidateDP(ByVal nIndex As Integer, ByVal nNumRecs As Integer, ByVal dStartDate As Date) As Integer
      Dim lLoop As Integer
      Dim lStartRec As Integer
      Dim adDate() As Date

      With maryPCS(nIndex)
         If .oDP Is Nothing Then
            .oDP = New CDP
            InitializeDP(.oDP, .oPeriod)
            lStartRec = 0
         Else
            If .oDP.NumRec <= 0 Then
               lStartRec = 0
            Else
               lStartRec = .oDP.FindRecordByDate(dStartDate)
               If lStartRec >= 0 Then
                  adDate = .oDP.ArrDate()
                  If dStartDate > adDate(lStartRec) Then
                     lStartRec += 1
                  End If
               Else
                  lStartRec = 0
               End If
            End If
         End If
      End With

      Return lStartRec
   End Function
   ''' <summary>
   ''' Appends incoming bars to a slot's DP and returns what AddBarsToDP returns.
   ''' </summary>
   Private Function UpdateDPWithBars(ByVal nIndex As Integer, ByVal nNumRecs As Integer, ByVal nStartRec As Integer, ByRef adDateTime() As Date, ByRef afOpen() As Single, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByRef afVolume() As Single, ByRef afOpenInt() As Single) As Integer
      Dim dTradeTimeActual As Date

      With maryPCS(nIndex)
         ' Mark the last requested time as now for the client to request the updates from server
         .dRequested = Now()

         ' if this is not the first data point being added to this dp
         ' and this is a daily for which close of data has come in before the eod rollup has been triggered.. This situation could happen during
         '1)Partial historical data load in dtoc timeframe 2)history load happening after connection reset during rt 3)history load timer triggers
         If (nNumRecs > 0) And (.oDP.NumRec > 0) Then
            If VTUtility80.CPeriod.IsIntradayPeriodicity(.oPeriod.BasePeriodicity) = False Then
               'For dialy data, check the trade date
               'PM trade day = next day to trade date
               'Digital close trade day =  trade date
               .oTradePeriodPC.AdjustDailyDate(adDateTime(0), False, dTradeTimeActual)
            Else
               dTradeTimeActual = adDateTime(0)
            End If

            ' When the first incoming bar has the same trade date (daily, after AdjustDailyDate)
            ' or the same time (intraday) as the DP's last bar, that last bar is deleted. The
            ' incoming bar then replaces it instead of duplicating it.
            If dTradeTimeActual = .oDP.Date(.oDP.NumRec - 1) Then
               .oDP.DeleteData(.oDP.NumRec - 1)
            End If
         ElseIf (.oDP.NumRec = 0) AndAlso (.InitialDataLoaded = False) Then
            'No data was reported by data server. So set the initial load flag to true to avoid any more loading
            .InitialDataLoaded = True
         End If

         UpdateDPWithBars = .oDP.AddBarsToDP(nNumRecs, afOpen, afHigh, afLow, afClose, afVolume, adDateTime, afOpenInt)
      End With
   End Function
   ''' <summary>
   ''' Writes a DP's bars through the loader, passing a total of at least goDataServer.MaxBarsSaved.
   ''' For example, 300 bars with a maximum of 2000 pass 2000, while 2500 bars pass 2500. Nothing is
   ''' written for spreads, for an empty DP, without a loader, or when the loader is read-only.
   ''' </summary>
   Private Sub SaveDP(ByVal oDP As IOTDP, ByVal nPeriodicity As VTBase80.enuPeriodicity, ByVal nCompression As Short, ByVal nNumBars As Integer)
      Dim lTotalNumRec As Integer

      If mnSymbolType = enuSymbolType.CmdtSpread Then Exit Sub

      lTotalNumRec = nNumBars
      If lTotalNumRec < goDataServer.MaxBarsSaved Then
         lTotalNumRec = goDataServer.MaxBarsSaved
      End If

      With moLoadSave
         If moLoadSave IsNot Nothing And oDP.NumRec > 0 AndAlso Not .ReadOnly Then
            .SaveData(msSymbol, msCountry, oDP.TradePeriodPC.Exchange, mnSymbolType, msSymbol, msDataPath, enuProfileMode.NullType, nPeriodicity, nCompression, False, oDP.NumRec, oDP.ArrDate, oDP.ArrOpen, oDP.ArrHigh, oDP.ArrLow, oDP.ArrClose, oDP.ArrVolume, oDP.ArrOpenInt, lTotalNumRec)
         End If
      End With
   End Sub
   ''' <summary>
   ''' Builds a slot's DP from stored bars and decides whether the feed must still supply data
   ''' (DataLoadIsPending). It marks the slot loaded and notifies each registered listener only at
   ''' the end, once the DP and flags are in place.
   ''' </summary>
   Private Sub CreateDP_RT(ByVal nIndex As Integer)
      Dim bDirty As Boolean
      Dim oRTData As IOTDataNotify
      Dim dStartDate As Date
      Dim dStartDateAdjusted As Date
      Dim dNow As Date
      Dim dExpected As Date
      Dim nNewPeriodicity As enuPeriodicity
      Dim nBaseCompression As Short
      Dim tradePeriodPC As INSTradePeriodPC
      Dim nMinRecs As Integer
      Dim nRecorIndex As Integer

      With maryPCS(nIndex)

         ' Tick slots are planned from one-minute bars with compression 1, but no stored bars are
         ' loaded for them below.
         If .oPeriod.BasePeriodicity = enuPeriodicity.Tick Then
            nNewPeriodicity = enuPeriodicity.OneMinute
            nBaseCompression = 1
         Else
            nNewPeriodicity = .oPeriod.BasePeriodicity
            nBaseCompression = .oPeriod.BaseCompression
         End If

         ' The trade period and minimum record count come from the base slot for calculated
         ' periods, and the method leaves when that slot does not exist. Time-based periods use
         ' this slot, and all others use the trade period manager.
         If .oPeriod.Calculated = True AndAlso .oPeriod.BasePeriodicity <> enuPeriodicity.Tick Then
            nRecorIndex = Me.PCRecordIndex(nNewPeriodicity, nBaseCompression)
            If nRecorIndex < 0 Then Exit Sub

            tradePeriodPC = maryPCS(nRecorIndex).oTradePeriodPC
            nMinRecs = maryPCS(nRecorIndex).MinRecs
         ElseIf .oPeriod.TimeBased = True Then
            tradePeriodPC = maryPCS(nIndex).oTradePeriodPC
            nMinRecs = maryPCS(nIndex).MinRecs
         Else
            tradePeriodPC = goTradePeriodMgr.GetReference(msSymbol, msCountry, msExchange, nNewPeriodicity, nBaseCompression, 0, Nothing)
            nMinRecs = maryPCS(nIndex).MinRecs
         End If

         dNow = DataNow()
         ' The window starts nMinRecs trade bars before the current data time, and LoadRTData
         ' drops bars older than that.
         dStartDate = tradePeriodPC.DateBarsAfter(dNow, -nMinRecs)
         If .oPeriod.BasePeriodicity <> enuPeriodicity.Tick Then
            LoadRTData(nNewPeriodicity, nBaseCompression, dStartDate, .MinRecs, .oDP, .oTradePeriodPC.Exchange, bDirty, .dLastSaved)
         End If
         ' bDataSavedUpToDate is True only when LoadRTData dropped no bars; for tick slots bDirty
         ' keeps its default of False.
         .bDataSavedUpToDate = bDirty = False

         ' Outside a test profile, a DP whose newest bar is older than the window start is
         ' replaced by an empty one. Any empty DP is replaced as well.
         If .oDP.NumRec > 0 Then
            If goWorld.IsTestProfile = False Then
               If .oDP.Date(.oDP.NumRec - 1) < dStartDate Then
                  .oDP = New CDP
                  InitializeDP(.oDP, .oPeriod)
               End If
            End If
         Else
            .oDP = New CDP
            InitializeDP(.oDP, .oPeriod)
         End If

         If .oDP Is Nothing Then
            .oDP = New CDP
            InitializeDP(.oDP, .oPeriod)
         End If

         ' The pending rules apply in order: no history for the periodicity means no load, and an
         ' empty DP always needs one. For a user without real-time authorization, the flag is
         ' cleared once the last bar reaches the current trade date, and otherwise keeps its
         ' earlier value.
         If HaveHistory(.oPeriod.Periodicity) = False Then
            .DataLoadIsPending = False
         ElseIf .oDP.NumRec <= 0 Then
            .DataLoadIsPending = True
         ElseIf goWorld.IsEODProfile Then
            ' An end-of-day profile's bars are the store's, which the batch download keeps up to
            ' date: the feed is asked only for a symbol the store holds none of.
            .DataLoadIsPending = False
         ElseIf goSecurity.AuthorizedRT() = False Then
            If .oDP.Date(.oDP.NumRec - 1) >= tradePeriodPC.MakeTradeDate(dNow) Then
               .DataLoadIsPending = False
            End If
         Else
            ' With real-time access, the load is pending while the start of the needed data is no
            ' later than the expected edge. That edge is 15 minutes past now for one-minute bars,
            ' and the current trade date otherwise. When a last-saved time is known,
            ' AdjustStartDate derives the start from the last bar and that time instead.
            dStartDate = tradePeriodPC.DateBarsAfter(dNow, -.MinRecs + 1)
            dStartDateAdjusted = dStartDate
            dExpected = TIIf(nNewPeriodicity = enuPeriodicity.OneMinute, dNow.AddMinutes(15), tradePeriodPC.MakeTradeDate(dNow))

            If .dLastSaved <> #1/1/1900# Then dStartDate = AdjustStartDate(.oDP.Date(.oDP.NumRec - 1), .dLastSaved, tradePeriodPC)

            .DataLoadIsPending = dStartDate <= dExpected

            If .DataLoadIsPending = False Then
               TraceInfo("{0}:{1} {2}/{3}: CreateDP_RT - Saved data up-to-date. Now={4}, StartDate={5}, StartDateAdjusted={6}, LastSaved={7}", msExchange, msSymbol, CInt(.oPeriod.Periodicity), .oPeriod.Compression, dNow, dStartDateAdjusted, dStartDate, .dLastSaved)
            End If
         End If

         .oDP.OptionData = goGlobals.goOptionsDataManager.LoadOptionable(msSymbol, msCountry, msExchange, mnSymbolType)
         AttachTrendLineToDP(.oDP)

         ' The loaded flag is set only after the DP and the pending flag are in place, just before
         ' listeners are told.
         .InitialDataLoaded = True

         For Each oRTData In mcolNotify
            If oRTData IsNot Nothing Then
               oRTData.NotifyChange(Me, enuDataChangedType.ctData, .oPeriod.Periodicity, .oPeriod.Compression)
            End If
         Next
      End With
   End Sub
   ''' <summary>
   ''' An end-of-day profile's bars load from the store as a real-time profile's do, without being
   ''' brought up to the minute from the feed (see the pending load in CreateDP_RT).
   ''' </summary>
   Private Sub CreateDP_EOD(ByVal nIndex As Integer)
      CreateDP_RT(nIndex)
   End Sub
   ''' <summary>
   ''' Writes the first and last bar dates of a DP, with the time of day dropped, into the symbol's
   ''' Start and End fields. It then sets profit data on the DP and, when asked, trims the DP to
   ''' dStartDate. Nothing happens for an empty DP, or when the symbol names differ (compared
   ''' without case), which is logged.
   ''' </summary>
   Private Sub SetWeeklyDPFields(ByRef oDp As CDP, ByVal oDPMgr As IOTDPMgr, ByVal oSymbol As CSymbol, ByVal bAdjustNumRec As Boolean, ByVal dStartDate As Date)
      Dim nNumRecs As Integer
      Dim dStartDate2 As Date
      Dim dEndDate As Date

      With oDp
         nNumRecs = .NumRec
         If nNumRecs = 0 Then Exit Sub
         If StrComp(oSymbol.Symbol, .Symbol, vbTextCompare) <> 0 Then
            modOTError.Log("Symbols don't match for DP and Symbol object")
            Exit Sub
         End If

         If nNumRecs > 0 Then
            dStartDate2 = oDp.Date(0)
            dStartDate2 = DateSerial(Year(dStartDate2), Month(dStartDate2), Day(dStartDate2))
            dEndDate = oDp.Date(nNumRecs - 1)
            dEndDate = DateSerial(Year(dEndDate), Month(dEndDate), Day(dEndDate))

         End If

         oSymbol.SetField("Start", IIf(nNumRecs > 0, dStartDate2, CType(Nothing, Object)))
         oSymbol.SetField("End", IIf(nNumRecs > 0, dEndDate, CType(Nothing, Object)))

         If nNumRecs > 0 Then
            Me.SetDPWithProfitDataNET(False, oDp, oSymbol.SymType, oDp.TradePeriodPC, oDPMgr)
            If bAdjustNumRec = True Then
               AdjustDPStartDate(oDp, dStartDate)
            End If
         End If
      End With

   End Sub
   ''' <summary>
   ''' The DP is reprocessed only when trimming to dStartDate removed bars.
   ''' </summary>
   Private Sub AdjustDPStartDate(ByRef oDP As CDP, ByVal dStartDate As Date)
      If oDP.ReduceDataByStartDate(dStartDate) Then
         oDP.ProcessDP(True, True, 0, False)
      End If
   End Sub
   ''' <summary>
   ''' Adds all bars of the daily DP to the weekly DP in one call and carries over its seasonality
   ''' and COT data. An empty daily DP leaves the weekly one untouched.
   ''' </summary>
   Private Sub SetWeeklyDPFromLoadOTData(ByVal oDPD As CDP, ByRef oDPW As CDP)
      Dim nNumRec As Integer

      nNumRec = oDPD.NumRec
      If nNumRec <= 0 Then Exit Sub

      oDPW.AddBarsToDP(nNumRec, oDPD.ArrOpen, oDPD.ArrHigh, oDPD.ArrLow, oDPD.ArrClose, oDPD.ArrVolume, oDPD.ArrDate(), oDPD.ArrOpenInt)
      oDPW.SetSeasonalityData(oDPD.SeasonalityData())
      oDPW.SetCOTCmdtyData(oDPD.COTCmdtyData())
   End Sub
   ''' <summary>
   ''' For currency and equity pair DPs, fetches each leg's DP at the weekly periodicity and
   ''' compression from the data server, releasing each reference straight away. It feeds each leg's
   ''' daily bars into those DPs and replaces oDPW with a new spread DP built from them, using the
   ''' daily DP's operation and right-edge weights. Other symbol types, missing legs or empty legs
   ''' leave oDPW as it was.
   ''' </summary>
   Private Sub SetWeeklySpreadDp(ByVal oDpD As CDP, ByRef oDPW As CDP)
      Dim oDP1D, oDP2D As Global.VTVotingEngine80.CDP
      Dim oDP1W, oDP2W As Global.VTVotingEngine80.CDP
      Dim oDataSvr As VTProcess80.CRTData

      If oDpD.SymbolType = enuSymbolType.Currency OrElse oDpD.SymbolType = enuSymbolType.Equity Then

         oDP1D = oDpD.PairDP1
         oDP2D = oDpD.PairDP2
         If (oDP1D Is Nothing) OrElse (oDP2D Is Nothing) Then Exit Sub
         oDataSvr = goDataServer.GetReference(oDP1D.Symbol, oDP1D.Country, oDP1D.Exchange, oDP1D.SymbolType, Nothing)
         oDP1W = oDataSvr.DPObject(oDPW.Periodicity, oDPW.Compression)
         goDataServer.FreeReference(oDataSvr, Nothing)

         oDataSvr = goDataServer.GetReference(oDP2D.Symbol, oDP2D.Country, oDP2D.Exchange, oDP2D.SymbolType, Nothing)
         oDP2W = oDataSvr.DPObject(oDPW.Periodicity, oDPW.Compression)
         goDataServer.FreeReference(oDataSvr, Nothing)

         If (oDP1D Is Nothing) OrElse (oDP2D Is Nothing) Then Exit Sub
         If (oDP1D.NumRec = 0) OrElse (oDP2D.NumRec = 0) Then Exit Sub

         SetWeeklyDPFromLoadOTData(oDP1D, oDP1W)
         SetWeeklyDPFromLoadOTData(oDP2D, oDP2W)
         oDPW = Global.VTVotingEngine80.CDP.CreateSpreadDP(oDP1W, oDP2W, oDpD.Symbol, oDpD.SymbolType, oDPW.Periodicity, oDpD.SpreadOperation, oDpD.RightEdgePairWeight1, oDpD.RightEdgePairWeight2, oDpD.GetDPMgr)
         oDPW.SetSeasonalityData(oDpD.SeasonalityData())
         oDPW.SetCOTCmdtyData(oDpD.COTCmdtyData())
         oDPW.ProfitData = oDpD.ProfitData
      End If
   End Sub
   ''' <summary>
   ''' Fills the given weekly DP from this object's daily slot with compression 1, taking the spread
   ''' path for currency and equity symbols.
   ''' </summary>
   Private Sub SetWeeklyDPByDPW(ByRef oDPW As CDP)
      Dim nRecordIndex As Integer
      Dim oDPD As CDP

      nRecordIndex = PCRecord(enuPeriodicity.Daily, 1)
      oDPD = maryPCS(nRecordIndex).oDP

      If oDPD.SymbolType = enuSymbolType.Currency OrElse oDPD.SymbolType = enuSymbolType.Equity Then
         SetWeeklySpreadDp(oDPD, oDPW)
      Else
         SetWeeklyDPFromLoadOTData(oDPD, oDPW)
      End If
   End Sub
   ''' <summary>
   ''' Works in the other direction: feeds a given daily DP into this object's weekly slot with
   ''' compression 1, never through the spread path.
   ''' </summary>
   Private Sub SetWeeklyDPByDPD(ByVal oDPD As CDP)
      Dim nRecordIndex As Integer
      Dim oDPW As CDP

      nRecordIndex = PCRecord(enuPeriodicity.Weekly, 1)
      oDPW = maryPCS(nRecordIndex).oDP
      SetWeeklyDPFromLoadOTData(oDPD, oDPW)
   End Sub
   ''' <summary>
   ''' Returns the close of the latest session that has closed by dStartDate. That is the close of
   ''' dStartDate's own trade day when it is not later than dStartDate, and otherwise the previous
   ''' trade day's close. If the input or any derived date falls before 1970, the default Date value
   ''' is returned.
   ''' </summary>
   Private Function GetPreviousCloseDate(ByVal dStartDate As Date, ByVal oTradePeriodPC As INSTradePeriodPC) As Date
      Dim dCloseDate As Date
      Dim dTradeDate As Date
      Dim dPrevTradeDate As Date

      If dStartDate < #1/1/1970# Then Return Nothing

      'First make sure the start date is not a holiday
      dTradeDate = oTradePeriodPC.MakeOpenDate(dStartDate) 'Make the date at the trade open of the start date
      If dTradeDate < #1/1/1970# Then Return Nothing

      dCloseDate = oTradePeriodPC.MakeCloseDate(dTradeDate)
      If dCloseDate < #1/1/1970# Then Return Nothing
      If dCloseDate > dStartDate Then
         dPrevTradeDate = oTradePeriodPC.PrevTradeDate(dTradeDate)
         If dPrevTradeDate < #1/1/1970# Then Return Nothing
         dCloseDate = oTradePeriodPC.MakeCloseDate(dPrevTradeDate)
         If dCloseDate < #1/1/1970# Then Return Nothing
      End If
      Return dCloseDate
   End Function

End Class
