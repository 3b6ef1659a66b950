Option Explicit On 
Option Strict On

Imports VTBase80
Imports VTUtility80

''' <summary>
'''  The CRTData class holds the real-time data for a symbol.
''' </summary>
Partial Public Class CRTData
    Implements IOTRTData
    Implements IOTDataNotify


    ''' <summary>
    ''' This sub receives a notification from the data server that there
    ''' was an error processing the symbol
    ''' </summary>
    ''' <param name="nErrCode">If the error was that the symbol was invalid, </param>
    ''' <remarks></remarks>
    Public Sub OnSymbolError(ByVal nErrCode As enuErrorCode)
        Const ksPROC_NAME As String = gksFILE_NAME & "CRTData.OnSymbolError"
        Dim sStackInfo As String = String.Empty

        Try
           
            Dim nPCIndex As Integer
            Dim oNotify As IOTDataNotify

            If nErrCode = enuErrorCode.otdserrInvalidSymbol Or _
               nErrCode = enuErrorCode.otdserrUnknownSymbol Then
                ' Once set, OnDataChange drops every later bar message, so no series for this
                ' symbol grows after an invalid or unknown symbol error.
                mbBadSymbol = True
                For nPCIndex = 0 To mnPCCount - 1
                    ' Marking every entry as requested while clearing its pending flag means
                    ' CheckTimeOut, which re-requests only entries that are both requested and
                    ' pending, never asks the server again for this bad symbol.
                    maryPCS(nPCIndex).bDataRequested = True
                    'Only if the data was in fact requested, then we 
                    'need to set it to false and notify the clients about it.
                    If maryPCS(nPCIndex).DataLoadIsPending Then
                        maryPCS(nPCIndex).DataLoadIsPending = False
                        'At least one of the Periodicity-Compression
                        'associations was in the process of loading
                        'so let all clients know that it has stopped.
                        For Each oNotify In mcolNotify
                            If Not oNotify Is Nothing Then
                                ' Clients waiting on this load receive a data received notice so
                                ' they stop waiting, even though no bars arrived.
                                oNotify.NotifyChange(Me, enuDataChangedType.otdctDataRecd, maryPCS(nPCIndex).oPeriod.Periodicity, maryPCS(nPCIndex).oPeriod.Compression)
                            End If
                        Next oNotify
                    Else
                        'The symbol class does not need to know about
                        'a request for real-time data, so clear that flag.
                        maryPCS(nPCIndex).DataLoadIsPending = False
                    End If
                Next nPCIndex

            End If

        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sStackInfo)
            ' The filter runs before the stack unwinds, so the native exception info is gathered
            ' while still available; exceptions it rejects propagate to the caller, and the ones
            ' it accepts are logged and not rethrown.
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.CrLf & ControlChars.CrLf & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.CrLf & sStackInfo, False)
        End Try

    End Sub


    ''' <summary>
    ''' This sub is called by the data server to notify the symbol of one or more
    ''' changes to the Open, High, Low, Last, Volume OpenInt. If there are both open and
    ''' high fields, and at least one other field, then they are considered to constitute
    ''' a bar correction. This is not certain to be true, but it is true enough so that
    ''' we don't expect any side effects. Basically, this is to handle the case where the
    ''' high and low fields change within the same potential tick. In such a case we need to
    ''' update the data manager and repaint the windows twice - once for the new OHLC bar, and
    ''' once on the bar, for the new formed bar after having applied ticks on it.
    ''' </summary>
    ''' <param name="lNumFieldChanges">Specifies how many field changes are passed in</param>
    ''' <param name="pArrFieldChanges">Array of changes (one item per change) containing
    ''' all the changes for each field. Each element of the array contains an array of
    ''' the field code and an array of the field data (all of which should be the same size).</param>
    <System.CLSCompliant(False)> _
    Public Sub OnMultiFieldChange(ByVal lNumFieldChanges As Integer, ByRef pArrFieldChanges() As t_RTFieldChange)
        Const ksPROC_NAME As String = gksFILE_NAME & "CRTData.OnMulitiFieldChange"
        Dim sStackInfo As String = String.Empty

        Try
           
            Dim fTrades() As Single
            Dim dTimes() As Date
            Dim oNotify As IOTDataNotifyTicks
            Dim lCtr As Integer
            Dim lCol As Integer
            Dim lNumTrades As Integer


            ' Each field change yields at most one trade, so one slot per change is enough. With
            ' zero changes the arrays are empty and the loop does not run.
            ReDim fTrades(lNumFieldChanges - 1)
            ReDim dTimes(lNumFieldChanges - 1)
            For lCol = 0 To lNumFieldChanges - 1
                lCtr = lCol
                ProcessTicks(pArrFieldChanges(lCtr).nNumFields, _
                           pArrFieldChanges(lCtr).anFields, _
                           pArrFieldChanges(lCtr).aoValues, _
                           pArrFieldChanges(lCtr).bCorrection, _
                           lCol = lNumFieldChanges - 1, lNumTrades, _
                           fTrades, dTimes)
            Next lCol

            If lNumTrades > 0 Then
                ' Trimming gives tick subscribers arrays of exactly the trade count, e.g. 4
                ' changes with 2 trades yield 2 entries.
                ReDim Preserve fTrades(lNumTrades - 1)
                ReDim Preserve dTimes(lNumTrades - 1)
                'Notify for any tick series
                For Each oNotify In mcolNotifyTicks
                    If Not oNotify Is Nothing Then
                        oNotify.NotifyTrades(Me, fTrades, dTimes)
                    End If
                Next oNotify
            End If

        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sStackInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.CrLf & ControlChars.CrLf & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.CrLf & sStackInfo, False)
        End Try

    End Sub

    ''' <summary>
    ''' This sub is called by the data server to notify the symbol of one or more changes 
    ''' to the OHLCVOI data. Numeric fields should contain values in machine format.
    ''' </summary>
    ''' <param name="nNumFields">Specifies how many fields to process</param>
    ''' <param name="narrFields">This array carries the list of fields that are represented
    ''' in the varrValue parameter. The first element contains field one, the second
    ''' contains field two and so on.</param>
    ''' <param name="varrValues">The variant array whose first element corresponds to field
    ''' one in the narrFields parameter, and so on.</param>
    ''' <remarks></remarks>
    Public Sub OnFieldChange(ByVal nNumFields As Integer, ByRef narrFields() As enuField, ByRef varrValues() As Object, ByVal bCorrection As Boolean)
        Const ksPROC_NAME As String = gksFILE_NAME & "CRTData.OnFieldChange"
        Dim sStackInfo As String = String.Empty


        Try
           
            ' One element is enough because ProcessTicks adds at most one trade per call.
            Dim fTrades(0) As Single
            Dim dTimes(0) As Date
            Dim lNumTrades As Integer
            Dim oNotify As IOTDataNotifyTicks

            ProcessTicks(nNumFields, narrFields, varrValues, bCorrection, True, lNumTrades, fTrades, dTimes)

            If lNumTrades > 0 Then
                'Notify for any tick series
                For Each oNotify In mcolNotifyTicks
                    If Not oNotify Is Nothing Then
                        oNotify.NotifyTrades(Me, fTrades, dTimes)
                    End If
                Next oNotify
            End If
            
        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sStackInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.CrLf & ControlChars.CrLf & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.CrLf & sStackInfo, False)
        End Try

    End Sub

    ''' <summary>
    ''' This sub is called by the data server to notify the symbol of one or more changes 
    ''' to the OHLCVOI, Bid and Ask data. Numeric fields should contain values in machine format.
    ''' </summary>
    ''' <param name="nPeriodicity">The periodicity of the data delivered</param>
    ''' <param name="nCompression">The compression of the data delivered</param>
    ''' <param name="nNumRecs">Number of bars in the array</param>
    ''' <param name="adDateTime">Array of bar date/times</param>
    ''' <param name="afOpen">Array of opens</param>
    ''' <param name="afHigh">Array of highs</param>
    ''' <param name="afLow">Array of lows</param>
    ''' <param name="afClose">Array of closing prices (as diff to open, new in
    ''' Feb 2007)</param>
    ''' <param name="afVolume">Array of volumes</param>
    ''' <param name="afOpenInt">Array of open interest</param>
    ''' <param name="bEndOfData">If True, the server does not expect any more bars,
    ''' if False, then there's more data to come</param>
    ''' <param name="bCorrection">If True, the bars delivered are corrections for the bar
    ''' just before the first bar in the array</param>
    ''' <remarks></remarks>
    Public Sub OnDataChange(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nNumRecs As Integer, ByRef adDateTime As Date(), ByRef afOpen As Single(), ByRef afHigh As Single(), ByRef afLow As Single(), ByRef afClose As Single(), ByRef afVolume As Single(), ByRef afOpenInt As Single(), ByVal bEndOfData As Boolean, ByVal bCorrection As Boolean)
        Const ksPROC_NAME As String = gksFILE_NAME & "CRTData.OnDataChange"
        Dim sStackInfo As String = String.Empty

        Try
           
            Dim nPeriodicity2 As enuPeriodicity
            Dim nCompression2 As Short
            Dim lIndex As Integer
            Dim lDPIndex As Integer
            Dim lSaveIndex As Integer

            ' Bad symbols, foreign periodicities and corrections exit before any series is
            ' touched.
            If mbBadSymbol Then
                Exit Sub
            End If


            'Filter out those requests that do not belong to this class.
            If Not AllowRequestData(nPeriodicity) Then
                Exit Sub
            End If

            'Corrections are not processed here.
            If bCorrection Then
                Exit Sub
            End If

            'Now get the processing information according to the periodicity
            'and compression. This will effectively ignore the first item in the
            'data message which contains information about the base bars.
            For lIndex = 0 To mnPCCount - 1
                ' Entries without a base periodicity are the DataServer default request and never
                ' take bars here.
                If maryPCS(lIndex).oPeriod.BasePeriodicity = enuPeriodicity.otdperNone Then
                    'This is the default request for the DataServer object
                    'which does not require processing.
                    Continue For
                End If
                nPeriodicity2 = maryPCS(lIndex).oPeriod.BasePeriodicity
                nCompression2 = maryPCS(lIndex).oPeriod.BaseCompression

                ' An entry takes the message if it matches either the entry's own periodicity and
                ' compression or its base ones; anything else is skipped.
                If nPeriodicity <> maryPCS(lIndex).oPeriod.Periodicity OrElse nCompression <> maryPCS(lIndex).oPeriod.Compression Then
                    If nPeriodicity <> nPeriodicity2 OrElse nCompression <> nCompression2 Then
                        Continue For
                    End If
                End If


            
                If nNumRecs > 0 Then
                    ' The series is validated against the first bar time before prices are
                    ' adjusted and merged, so the insert position is known before the bars change.
                    lSaveIndex = ValidateDP(lIndex, nNumRecs, adDateTime(0))
                    AdjustDPDataWithPriceModifier(False, 0, nNumRecs, afOpen, afHigh, afLow, afClose)
                    lDPIndex = UpdateDPWithBars(lIndex, nNumRecs, lSaveIndex, adDateTime, afOpen, afHigh, afLow, afClose, afVolume, afOpenInt)
                    With maryPCS(lIndex)
                        ' Only time-based series are saved, and only when the update index is
                        ' above 1; the saved-up-to-date flag tracks that index for every series.
                        If lDPIndex > 1 Then
                            If .oPeriod.TimeBased Then
                                SaveDP(.oDP, .oPeriod.Periodicity, .oPeriod.Compression, .MinRecs)
                            End If
                            .bDataSavedUpToDate = True
                        Else
                            .bDataSavedUpToDate = False
                        End If
                    End With
                End If

                
                ' Net change is recomputed only when a daily, compression 1 association exists,
                ' and this runs for every matching entry.
                If PCRecordIndex(enuPeriodicity.otdperDays, 1) >= 0 Then
                    Call VTUtility80.CUtility.CalculateNetChange(GetNetChangeDP(), -1, mfFieldNet, mfFieldNetPct)
                End If


                ' End of data notifies even with no bars, so clients learn that loading stopped.
                If (nNumRecs > 0 And lDPIndex >= 0) Or bEndOfData Then
                    NotifyForHistoricalUpdates(lIndex, bEndOfData)
                End If
               
            Next lIndex

           
        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sStackInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.CrLf & ControlChars.CrLf & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.CrLf & sStackInfo, False)
        End Try

    End Sub

    ''' <summary>
    ''' Checks whether a streamed value differs by more than 10% from the original value
    ''' while the last trade is less than five minutes old.
    ''' </summary>
    ''' <param name="dTimestamp">Timestamp of the streamed value</param>
    ''' <param name="fOrigValue">The value before the tick</param>
    ''' <param name="fNewValue">The streamed value</param>
    ''' <param name="nField">The field the value belongs to</param>
    ''' <returns>True if the tick is considered bad</returns>
    Private Function IsBadTick(ByVal dTimestamp As Date, ByVal fOrigValue As Double, ByVal fNewValue As Double, ByVal nField As enuField) As Boolean
        Dim sMsg As String = ""

        ' A zero original value would make the 10% threshold zero, so it is never treated as bad.
        If fOrigValue = 0 Then
            Return False
        End If

        ' With no trade time yet recorded the age check is skipped; once the last trade is 5
        ' minutes or more old any jump is accepted.
        If mdFieldTradeTime <> Nothing Then
            If dTimestamp.Subtract(mdFieldTradeTime).TotalMinutes >= 5 Then
                Return False
            End If
        End If

        ' Example: original 50, new 56 differ by 6, more than 5, so the tick is bad; 54 would
        ' pass.
        If Math.Abs(fOrigValue - fNewValue) > fOrigValue * 0.1 Then
            sMsg = Now.ToString & " - Bad tick received for "
            Select Case nField
                Case enuField.otdfldOpen
                    sMsg &= "Open - "
                Case enuField.otdfldHigh
                    sMsg &= "High - "
                Case enuField.otdfldLow
                    sMsg &= "Low - "
                Case enuField.otdfldLast
                    sMsg &= "Last Price - "
                Case enuField.otdfldClose
                    sMsg &= "Close Price - "
                Case Else
                    sMsg = sMsg & "Unknown {" & nField.ToString & "} - "
            End Select
            sMsg = sMsg & "Original Timestamp - " & mdFieldTradeTime.ToString
            sMsg = sMsg & ", Original Value - " & fOrigValue.ToString
            sMsg = sMsg & ", Streamed Timestamp - " & dTimestamp.ToString
            sMsg = sMsg & ", Streamed Value - " & fNewValue.ToString
            modOTError.Log(sMsg)
            Return True
        End If

        Return False

    End Function

    ''' <summary>
    ''' Applies the field changes of one tick to the symbol, records a trade if one
    ''' was received and notifies the clients.
    ''' </summary>
    ''' <param name="nNumFields">Specifies how many fields to process</param>
    ''' <param name="narrFields">The list of fields that are represented in varrValues</param>
    ''' <param name="varrValues">The values of the fields</param>
    ''' <param name="bCorrection">True if the tick is a correction</param>
    ''' <param name="bLastTick">True if this is the last tick of the message</param>
    ''' <param name="nNumTrades">Number of trades collected so far</param>
    ''' <param name="afLast">Array receiving the trade prices</param>
    ''' <param name="adTimes">Array receiving the trade times</param>
    Private Sub ProcessTicks(ByVal nNumFields As Integer, ByRef narrFields() As enuField, ByRef varrValues() As Object, ByVal bCorrection As Boolean, ByVal bLastTick As Boolean, ByRef nNumTrades As Integer, ByRef afLast() As Single, ByRef adTimes() As Date)
        Dim bLastChanged As Boolean
        Dim bTimeChanged As Boolean
        Dim bSizeValid As Boolean
        Dim fPrevLast As Double
        Dim dPrevTradeTime As Date
        Dim dNewTradeTime As Date
        Dim fStart As Single
        Dim nMask As Integer
        Dim bNewTrade As Boolean
        Dim bBarChange As Boolean
        Dim nIndex As Integer
        Dim oNotify As IOTDataNotify

        ' Under a fixed market date or a test profile every live tick is ignored, so no trades are
        ' recorded and no client is notified.
        If Not modUtilityMain.goProfile Is Nothing Then
            If modUtilityMain.goProfile.FixedMarketDate Then
                Exit Sub
            End If
            If modUtilityMain.goProfile.IsTestProfile Then
                Exit Sub
            End If
        End If

        For nIndex = 0 To nNumFields - 1
            Select Case narrFields(nIndex)
                Case enuField.otdfldOpen
                    mfFieldOpen = AdjustPrice(CDbl(varrValues(nIndex)), True)
                    nMask = nMask Or enuField.otdfldOpen
                Case enuField.otdfldHigh
                    mfFieldHigh = AdjustPrice(CDbl(varrValues(nIndex)), True)
                    nMask = nMask Or enuField.otdfldHigh
                Case enuField.otdfldLow
                    mfFieldLow = AdjustPrice(CDbl(varrValues(nIndex)), True)
                    nMask = nMask Or enuField.otdfldLow
                Case enuField.otdfldClose
                    ' Close, NetPct, volumes and sizes are stored as received, without
                    ' AdjustPrice.
                    mfFieldClose = CDbl(varrValues(nIndex))
                    nMask = nMask Or enuField.otdfldClose
                Case enuField.otdfldLast
                    fPrevLast = mfFieldLast
                    mfFieldLast = AdjustPrice(CDbl(varrValues(nIndex)), True)
                    bLastChanged = True
                Case enuField.otdfldPrevClose
                    mfFieldPrevClose = AdjustPrice(CDbl(varrValues(nIndex)), True)
                Case enuField.otdfldBid
                    mfFieldBid = AdjustPrice(CDbl(varrValues(nIndex)), True)
                Case enuField.otdfldAsk
                    mfFieldAsk = AdjustPrice(CDbl(varrValues(nIndex)), True)
                Case enuField.otdfld52WeekHigh
                    mfField52WeekHigh = AdjustPrice(CDbl(varrValues(nIndex)), False)
                Case enuField.otdfld52WeekLow
                    mfField52WeekLow = AdjustPrice(CDbl(varrValues(nIndex)), False)
                Case enuField.otdfldNet
                    mfFieldNet = AdjustPrice(CDbl(varrValues(nIndex)), False)
                Case enuField.otdfldNetPct
                    mfFieldNetPct = CDbl(varrValues(nIndex))
                Case enuField.otdfldVolume
                    mfFieldVolume = CDbl(varrValues(nIndex))
                    nMask = nMask Or enuField.otdfldVolume
                Case enuField.otdfldOpenInt
                    mfFieldOpenInt = CDbl(varrValues(nIndex))
                Case enuField.otdfldTradeSize
                    mfFieldTradeSize = CDbl(varrValues(nIndex))
                    ' For stocks a trade needs a positive size; other symbol types accept any
                    ' size. Without a TradeSize field in this tick the flag stays False and no
                    ' trade is recorded.
                    bSizeValid = Not (mnSymbolType = enuSymbolType.otdsymStock) Or mfFieldTradeSize > 0
                Case enuField.otdfldBidSize
                    mfFieldBidSize = CDbl(varrValues(nIndex))
                Case enuField.otdfldAskSize
                    mfFieldAskSize = CDbl(varrValues(nIndex))
                Case enuField.otdfldBidExchange
                    msFieldBidExchange = CStr(varrValues(nIndex))
                Case enuField.otdfldAskExchange
                    msFieldAskExchange = CStr(varrValues(nIndex))
                Case enuField.otdfldTradeTime
                    dPrevTradeTime = mdFieldTradeTime
                    mdFieldTradeTime = CDate(varrValues(nIndex))
                    bTimeChanged = True
                Case enuField.otdfldBidIndicator
                    msFieldBidIndicator = CStr(varrValues(nIndex))
                Case enuField.otdfldAll
            End Select
        Next nIndex

        'A trade needs a new time, a new price and a valid size.
        bNewTrade = bTimeChanged And bLastChanged And bSizeValid
        If bNewTrade Then
            ' At most one trade is stored per call, so the caller's arrays need only one slot per
            ' field change.
            afLast(nNumTrades) = CSng(mfFieldLast)
            adTimes(nNumTrades) = mdFieldTradeTime
            nNumTrades += 1
            If modMain.gtsDebugRealTime.TraceInfo AndAlso fPrevLast <> 0 Then
                ' This check runs only with real-time tracing on and a nonzero previous price; its
                ' result does not affect how the trade is stored.
                dNewTradeTime = mdFieldTradeTime
                mdFieldTradeTime = dPrevTradeTime
                IsBadTick(dNewTradeTime, fPrevLast, mfFieldLast, enuField.otdfldLast)
                mdFieldTradeTime = dNewTradeTime
            End If
            AddTrades()
        End If

        ' The mask must equal one of these combinations exactly; a tick carrying, say, only High
        ' and Low is not treated as a bar change and waits for the last tick of the message.
        bBarChange = (nMask = BAR_MASK OrElse nMask = OHLC_MASK OrElse nMask = enuField.otdfldVolume)

        ' Earlier ticks of a multi-change message update clients only on a bar change, while the
        ' last tick always does, so clients see the message's final state once.
        If bLastTick Or bBarChange Then
            If Not UpdateDPAndNotifyClients(bLastTick, nMask, bBarChange) Then
                ' When UpdateDPAndNotifyClients returns False, net change is recomputed here from
                ' the net-change series.
                VTUtility80.CUtility.CalculateNetChange(GetNetChangeDP(), -1, mfFieldNet, mfFieldNetPct)
            End If
            For Each oNotify In mcolNotify
                If Not oNotify Is Nothing Then
                    If modUtilityMain.goGlobals.DebugStats Then
                        ' Timer returns seconds, so the difference times 1000 is logged in
                        ' milliseconds.
                        fStart = CSng(Timer)
                    End If
                    oNotify.NotifyTick(Me, bNewTrade, bLastTick)
                    If modUtilityMain.goGlobals.DebugStats Then
                        modOTError.Log(oNotify.Name & " - " & msSymbol & " tick: " & Format((Timer - fStart) * 1000, "0.0"))
                    End If
                End If
            Next oNotify
        End If

    End Sub

    ''' <summary>
    ''' Updates the loading state of a Periodicity-Compression association and
    ''' notifies the clients about the historical bars.
    ''' </summary>
    ''' <param name="nIndex">Index of the Periodicity-Compression association</param>
    ''' <param name="bEndOfData">True if the server does not expect any more bars</param>
    Private Sub NotifyForHistoricalUpdates(ByVal nIndex As Integer, ByVal bEndOfData As Boolean)
        NotifyForHistoricalUpdates(nIndex, bEndOfData, False)
    End Sub

    ''' <summary>
    ''' Updates the loading state of a Periodicity-Compression association and
    ''' notifies the clients about the historical bars.
    ''' </summary>
    ''' <param name="nIndex">Index of the Periodicity-Compression association</param>
    ''' <param name="bEndOfData">True if the server does not expect any more bars</param>
    ''' <param name="bDPChange">True if the clients must be told that the data changed</param>
    Private Sub NotifyForHistoricalUpdates(ByVal nIndex As Integer, ByVal bEndOfData As Boolean, ByVal bDPChange As Boolean)
        ' DataLoadDone is read before this entry's pending flag changes, so the comparison below
        ' catches the single moment the whole symbol finishes loading.
        Dim bWasDataLoadDone As Boolean = DataLoadDone
        Dim bWasLoaded As Boolean
        Dim oNotify As IOTDataNotify

        With maryPCS(nIndex)
            bWasLoaded = Not .DataLoadIsPending
            ' Pending is only ever cleared here, never set, and only at end of data; partial
            ' deliveries keep the entry pending and marked outdated.
            .DataLoadIsPending = .DataLoadIsPending And Not bEndOfData
            .DataOutdated = Not bEndOfData

            If bWasDataLoadDone <> DataLoadDone Then
                If DataLoadDone Then
                    ' The timeout is dropped only when loading is fully done, not when it becomes
                    ' pending again.
                    modMain.goDataServer.RemoveTimeout(Me)
                End If
                For Each oNotify In mcolNotify
                    If Not oNotify Is Nothing Then
                        oNotify.NotifyChange(Me, enuDataChangedType.otdctDataLoadDone, enuPeriodicity.otdperNone, 0)
                    End If
                Next oNotify
            End If

            ' The PC load done notice goes out only when this entry moves from pending to loaded,
            ' because the flag above can only be cleared.
            If bWasLoaded <> (Not .DataLoadIsPending) Then
                For Each oNotify In mcolNotify
                    If Not oNotify Is Nothing Then
                        oNotify.NotifyChange(Me, enuDataChangedType.otdctPCLoadDone, .oPeriod.Periodicity, .oPeriod.Compression)
                    End If
                Next oNotify
            End If

            If bDPChange Then
                For Each oNotify In mcolNotify
                    If Not oNotify Is Nothing Then
                        oNotify.NotifyChange(Me, enuDataChangedType.otdctDataRecd, .oPeriod.Periodicity, .oPeriod.Compression)
                    End If
                Next oNotify
            End If

            ' Bar counts are always sent, even when no load state changed.
            For Each oNotify In mcolNotify
                If Not oNotify Is Nothing Then
                    oNotify.NotifyBars(Me, .oPeriod.Periodicity, .oPeriod.Compression, .oDP.NumRec)
                End If
            Next oNotify

            ' Timer counts seconds since midnight, so this value resets each day.
            .fLastUpdated = Timer
        End With

    End Sub

    ''' <summary>
    ''' Adds the current trade to the tick buffers of all Periodicity-Compression
    ''' associations, growing the buffers when they are full.
    ''' </summary>
    Private Sub AddTrades()
        Dim nIndex As Integer

        For nIndex = 0 To mnPCCount - 1
            With maryPCS(nIndex)
                ' Growth is old size times two plus one, e.g. 0, 1, 3, 7, 15; ReDim uses the count
                ' as upper bound, so each array holds one more slot than nMaxTicks and the write
                ' below stays in range.
                If .nTicks >= .nMaxTicks Then
                    .nMaxTicks = .nMaxTicks * 2 + 1
                    ReDim Preserve .adTimes(.nMaxTicks)
                    ReDim Preserve .afPrices(.nMaxTicks)
                    ReDim Preserve .afVolume(.nMaxTicks)
                End If
                .adTimes(.nTicks) = mdFieldTradeTime
                .afPrices(.nTicks) = CSng(mfFieldLast)
                .afVolume(.nTicks) = CSng(mfFieldTradeSize)
                ' For forex, only minute series keep volume, and a zero size there counts as 1 so
                ' each tick adds volume; every other periodicity gets zero volume.
                If mnSymbolType = enuSymbolType.otdsymForex Then
                    If .oPeriod.Periodicity <> enuPeriodicity.otdperMinutes Then
                        .afVolume(.nTicks) = 0
                    ElseIf .afVolume(.nTicks) = 0 Then
                        .afVolume(.nTicks) = 1
                    End If
                End If
                .nTicks += 1
            End With
        Next nIndex

    End Sub

    ''' <summary>
    ''' Sets the data status to real-time or delayed depending on the age of the last trade.
    ''' </summary>
    Private Sub SetDataStatus()
        ' Real-time status is never downgraded here, and end-of-day mode leaves the status
        ' unchanged.
        If mnDataStatus = enuDataStatus.enuRealTime Then
            Exit Sub
        End If

        If modMain.goDataServer.EOD Then
            Exit Sub
        End If

        If mdFieldTradeTime > modUtilityMain.goTradePeriodMgr.MakeTradeDate(msCountry, msExchange, modUtilityMain.goGlobals.OT_Now(), enuPeriodicity.otdperMinutes, 1) Then
            ' Real-time only if now is within 10 minutes after the trade, e.g. trade 10:00 and now
            ' 10:09 gives real-time, 10:11 gives delayed.
            mnDataStatus = CType(IIf(modUtilityMain.goGlobals.OT_Now() < mdFieldTradeTime.AddMinutes(10), enuDataStatus.enuRealTime, enuDataStatus.enuDelayed), enuDataStatus)
        End If

    End Sub

    ''' <summary>
    ''' Requests the intraday data again for every pending request that timed out.
    ''' </summary>
    ''' <returns>True if at least one request is still pending</returns>
    Public Function CheckTimeOut() As Boolean
        Dim sStackInfo As String = String.Empty
        Dim bPending As Boolean

        Try
            Dim nIndex As Integer

            For nIndex = 0 To mnPCCount - 1
                With maryPCS(nIndex)
                    ' The result reflects pending requests before any re-request in this pass.
                    bPending = bPending Or (.bDataRequested And .DataLoadIsPending)
                    ' Each entry uses its own timeout in seconds from the time it was requested.
                    If .bDataRequested And .DataLoadIsPending And modUtilityMain.goGlobals.OT_Now() >= .dRequested.AddSeconds(GetRequestTimeout(nIndex)) Then
                        RequestIntradayDataByIndex(nIndex)
                    End If
                End With
            Next nIndex

            Return bPending

        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sStackInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.CrLf & ControlChars.CrLf & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.CrLf & sStackInfo, False)
        End Try

    End Function

    ''' <summary>
    ''' Releases the real-time data of the symbol.
    ''' </summary>
    Public Sub Destroy()
        Dim sStackInfo As String = String.Empty

        Try
            ' Errors during release are logged and not passed to the caller.
            IOTRTData_Dispose()
        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sStackInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.CrLf & ControlChars.CrLf & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.CrLf & sStackInfo, False)
        End Try

    End Sub
   
End Class
