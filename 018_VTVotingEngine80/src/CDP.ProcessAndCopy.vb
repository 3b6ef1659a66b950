' Keeps a price series of parallel bar arrays consistent and hands out independent copies of it.
' ProcessDP revalidates bar dates and TBO values through moTradePeriodPC, then CalculateOHLC, then
' strips empty and out-of-order bars, then FilterData and ResizeArrays, and finally
' UpdateCalculations. Mutators take the writer side of moDataLock and readers take the reader
' side. Most members route exceptions through a FilterNativeException filter and log those it
' accepts. The Copy methods snapshot the arrays under a reader lock and load them into a new CDP,
' calling SetPriceArr before SetArrTBO because SetPriceArr clears the TBO array.
Option Strict Off
Option Explicit On

Imports VTBase80
Imports VTBase80.modOTError

Imports VTUtility80.CPeriod

Partial Public Class CDP
    Inherits COTDPBase

#Region " Members "

    ' Right Edge (TBC) Data

    ' Pair Trading Fields

#End Region

#Region " Properties "

    ''' <summary>
    ''' Reads the periodicity from the shared period object; if an exception is caught, the getter
    ''' returns the enum's default value.
    ''' </summary>
    Public Overrides ReadOnly Property Periodicity() As enuPeriodicity
        Get
            Dim sMsg As String = String.Empty

            Try
                Periodicity = moPeriod.Periodicity
            Catch ex As Exception When FilterNativeException(IntPtr.Zero, sMsg)
                LogError(ex, Err.Number, Err.Description, _
                    ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sMsg, False)
            End Try

        End Get
    End Property

    ''' <summary>
    ''' Hands back the period object itself, so callers see the same instance this series uses. If
    ''' an exception is caught, the result is Nothing.
    ''' </summary>
    Public Overrides ReadOnly Property Period() As IPeriod
        Get
            Dim sMsg As String = String.Empty

            Try
                Period = moPeriod
            Catch ex As Exception When FilterNativeException(IntPtr.Zero, sMsg)
                LogError(ex, Err.Number, Err.Description, _
                    ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sMsg, False)
            End Try

        End Get
    End Property

#End Region

#Region " Public Functions "

    ''' <summary>
    ''' bCalcTBO re-derives every date and TBO from lStartRec onward, and bValidate compacts the
    ''' arrays. An invalid date forces bValidate on, so a TBO pass can trigger compaction even when
    ''' the caller asked for none. UpdateCalculations always runs last, starting from lStartRec.
    ''' </summary>
    Public Overrides Sub ProcessDP(ByVal bCalcTBO As Boolean, ByVal bValidate As Boolean, ByVal lStartRec As Integer, ByVal bTraceData As Boolean)

        Dim sMsg As String = String.Empty

        Try
            ' The lock is taken outside the inner Try, so the Finally releases only a lock that
            ' was actually obtained.
            moDataLock.AcquireWriterLock(TIMEOUT)

            Try
                Dim dTemp As Date
                Dim lTemp As Integer
                Dim i As Integer
                Dim j As Integer

                ' The series is marked dirty up front, so it stays flagged even if a later step
                ' throws.
                mbDirty = True

                ' A negative start is clamped, so every loop below begins at a valid index.
                If lStartRec < 0 Then lStartRec = 0

                ' TBO storage is allocated lazily. SetPriceArr sets it to Nothing, so the first
                ' ProcessDP after new prices rebuilds it at the current record count.
                If malTBO Is Nothing Then ReDim malTBO(0 To mlNumRec - 1)

                If bCalcTBO Then

                    For i = lStartRec To mlNumRec - 1

                        ' The previous record's TBO seeds lTemp, which is passed to ValidateDate.
                        ' When i is 0, lTemp keeps its initial 0.
                        If i > 0 Then lTemp = malTBO(i - 1)

                        ' On success the code stores dTemp and lTemp as the record's corrected
                        ' date and TBO, so ValidateDate is expected to fill both.
                        If moTradePeriodPC.ValidateDate(madDate(i), i, dTemp, lTemp) Then
                            madDate(i) = dTemp

                            ' Close dates are kept only for non-time-based periods, and there they
                            ' follow the validated date.
                            If Not moPeriod.TimeBased Then
                                madCloseDate(i) = dTemp
                            End If

                            malTBO(i) = lTemp
                        Else

                            If bTraceData Then
                                Log("ProcessDP: " & _
                                    msSymbol & Format(moPeriod.Periodicity) & "/" & Format(moPeriod.Compression) & _
                                    ", Received out of session/invalid date (" & Format(madDate(i)) & ")")
                            End If

                            ' Forces the compaction block to run for this call, even if the caller
                            ' passed False.
                            bValidate = True

                            ' TESTING/DEBUGGING
                            madDate(i) = Nothing

                            ' Clearing the date sets it to Date.MinValue. Such a bar is removed
                            ' later if it sits at lStartRec, or, for time-based periodicities,
                            ' because MinValue is never after its predecessor.
                            If Not moPeriod.TimeBased Then
                                madCloseDate(i) = Nothing
                            End If
                        End If
                    Next i

                    ' Runs over all records after dates are fixed but before compaction, so
                    ' removed bars still count toward the flat-bar ratio.
                    CalculateOHLC()
                End If

                If bValidate Then
                    'Remove Duplicates at Start/Top
                    'vtrade creates empty bars of data??
                    While mlNumRec > lStartRec

                        ' Removes empty bars only while they sit at lStartRec. For example, if
                        ' records 5 and 6 are empty with lStartRec 5, two passes shift everything
                        ' left and cut mlNumRec by 2. The loop stops when the old record 7 reaches
                        ' index 5.
                        If madDate(lStartRec) = Nothing Then
                            ' Each array is shifted left by one from lStartRec. Any array added to
                            ' the bar set must be shifted here and in the out-of-order loop, or
                            ' its records will drift out of line with the dates.
                            For j = lStartRec To mlNumRec - 2
                                madDate(j) = madDate(j + 1)

                                ' TESTING/DEBUGGING
                                If Not moPeriod.TimeBased Then
                                    ' madCloseDate exists only for non-time-based periods, which
                                    ' is why its shift is guarded.
                                    madCloseDate(j) = madCloseDate(j + 1)
                                End If

                                mafOpen(j) = mafOpen(j + 1)
                                mafHigh(j) = mafHigh(j + 1)
                                mafLow(j) = mafLow(j + 1)
                                mafClose(j) = mafClose(j + 1)
                                mafVolume(j) = mafVolume(j + 1)
                                malTBO(j) = malTBO(j + 1)
                                mafOpenInt(j) = mafOpenInt(j + 1)
                            Next j

                            ' After the shift the last slot holds a duplicate of its neighbour;
                            ' lowering the count takes it out of the live range.
                            mlNumRec = mlNumRec - 1
                        Else
                            Exit While
                        End If

                    End While


                    'Now searching for records with date out of order (not just lower)
                    i = IIf(lStartRec > 0, lStartRec, 1)

                    ' The out-of-order sweep runs only for time-based periodicities. It starts at
                    ' index 1 or later because each bar is compared with the bar before it.
                    If IsTimeBased(moPeriod.Periodicity) Then
                        While i < mlNumRec

                            ' A bar whose date is not strictly after its predecessor is dropped.
                            ' For example, with dates 10:00, 10:05, 10:05, 10:03, 10:10, the bars
                            ' at 10:05 (second) and 10:03 are both removed, leaving three bars.
                            If madDate(i) <= madDate(i - 1) Then
                                For j = i To mlNumRec - 2
                                    madDate(j) = madDate(j + 1)

                                    ' TESTING/DEBUGGING
                                    If Not moPeriod.TimeBased Then
                                        madCloseDate(j) = madCloseDate(j + 1)
                                    End If

                                    mafOpen(j) = mafOpen(j + 1)
                                    mafHigh(j) = mafHigh(j + 1)
                                    mafLow(j) = mafLow(j + 1)
                                    mafClose(j) = mafClose(j + 1)
                                    mafVolume(j) = mafVolume(j + 1)
                                    malTBO(j) = malTBO(j + 1)
                                    mafOpenInt(j) = mafOpenInt(j + 1)
                                Next j
                                mlNumRec = mlNumRec - 1
                                ' Stepping back cancels the increment below, so the same index is
                                ' tested again now that it holds the next bar.
                                i = i - 1
                            End If

                            i = i + 1
                        End While
                    End If

                    ' Calculated periods skip FilterData; only raw periods are filtered here.
                    If Not moPeriod.Calculated Then
                        FilterData(lStartRec)
                    End If

                    ' Trims the array storage to the compacted count.
                    Call ResizeArrays(True, mlNumRec)
                End If

                ' Recalculates from lStartRec whether or not any compaction happened.
                Call UpdateCalculations(lStartRec)

            Finally
                ' Releasing in Finally keeps the writer lock from leaking when a step throws.
                moDataLock.ReleaseWriterLock()
            End Try

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sMsg)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sMsg, False)
        End Try

    End Sub

    ''' <summary>
    ''' Counts bars whose open, high, low and close are all equal. mbOHLC becomes True when fewer
    ''' than 95% of bars are flat. For example, 90 flat bars out of 100 gives 0.9, which is True,
    ''' while 96 gives 0.96, which is False. With zero records, 0/0 is NaN, the comparison fails and
    ''' mbOHLC is False.
    ''' </summary>
    Private Sub CalculateOHLC()
        Dim lCount As Integer

        moDataLock.AcquireWriterLock(TIMEOUT)

        Try

            For lRec As Integer = 0 To mlNumRec - 1

                If (mafOpen(lRec) = mafHigh(lRec)) AndAlso _
                    (mafOpen(lRec) = mafLow(lRec)) AndAlso _
                    (mafOpen(lRec) = mafClose(lRec)) Then
                    lCount += 1
                End If
            Next lRec

            ' The / operator yields a Double, so the ratio is not truncated to an integer.
            mbOHLC = (lCount / mlNumRec) < 0.95
            mbOHLCCalculated = True

        Finally
            moDataLock.ReleaseWriterLock()
        End Try
    End Sub

    ''' <summary>
    ''' Holds the reader lock while reading mlNumRec and delegating, so the count passed to
    ''' Copy(mlNumRec) matches the data being copied. If an exception is caught, the result is
    ''' Nothing.
    ''' </summary>
    Public Overrides Function Copy() As IOTDP
        Dim sMsg As String = String.Empty

        'Grab Read lock on DP?
        Try
            moDataLock.AcquireReaderLock(TIMEOUT)

            Try
                Return Copy(mlNumRec)
            Finally
                moDataLock.ReleaseReaderLock()
            End Try

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sMsg)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sMsg, False)
        End Try
    End Function

    ''' <summary>
    ''' Copies the first nNumRec records into a new CDP. Counts above mlNumRec are clamped to it.
    ''' The new arrays start zero-filled, so if any source price array is Nothing, the copy has
    ''' nNumRec default bars.
    ''' </summary>
    Public Overrides Function Copy(ByVal nNumRec As Integer) As IOTDP
        Dim sMsg As String = String.Empty

        Try
            Dim dDates() As Date
            Dim dCloseDates() As Date
            Dim fOpens() As Single
            Dim fHighs() As Single
            Dim fLows() As Single
            Dim fCloses() As Single
            Dim fVolumes() As Single
            Dim fOpenInts() As Single
            Dim anTBO() As Integer
            Dim fRatios() As Single
            Dim oDP As New CDP

            moDataLock.AcquireReaderLock(TIMEOUT)

            Try

                ' The new series is initialised with this series' identity, period, trade period,
                ' manager, COT and seasonality objects before any bar data is loaded.
                oDP.Initialize(msSymbol, msCountry, msExchange, mnSymbolType, mdTickSize, moPeriod, moTradePeriodPC, moDPMgr, moCOTCmdtyData, moSeasonalityData, False)

                oDP.InitialSize = mnInitialSize
                oDP.ProfitData = moProfitData
                oDP.OptionData = moOptionData

                ' Clamping ensures Array.Copy never reads past the live range.
                If nNumRec > mlNumRec Then nNumRec = mlNumRec

                ReDim dDates(0 To nNumRec - 1)

                ' The close-date buffer is created only for non-time-based periods, matching where
                ' ProcessDP maintains it.
                If Not moPeriod.TimeBased Then
                    ReDim dCloseDates(0 To nNumRec - 1)
                End If

                ReDim anTBO(0 To nNumRec - 1)
                ReDim fOpens(0 To nNumRec - 1)
                ReDim fHighs(0 To nNumRec - 1)
                ReDim fLows(0 To nNumRec - 1)
                ReDim fCloses(0 To nNumRec - 1)
                ReDim fVolumes(0 To nNumRec - 1)
                ReDim fOpenInts(0 To nNumRec - 1)
                ReDim fRatios(0 To nNumRec - 1)

                ' All core arrays must exist before copying. madCloseDate is not part of this
                ' check.
                If Not madDate Is Nothing AndAlso _
                    Not malTBO Is Nothing AndAlso _
                    Not mafOpen Is Nothing AndAlso _
                    Not mafHigh Is Nothing AndAlso _
                    Not mafLow Is Nothing AndAlso _
                    Not mafClose Is Nothing AndAlso _
                    Not mafVolume Is Nothing AndAlso _
                    Not mafOpenInt Is Nothing Then

                    Array.Copy(madDate, dDates, nNumRec)

                    If Not moPeriod.TimeBased Then
                        Array.Copy(madCloseDate, dCloseDates, nNumRec)
                    End If

                    Array.Copy(malTBO, anTBO, nNumRec)
                    Array.Copy(mafOpen, fOpens, nNumRec)
                    Array.Copy(mafHigh, fHighs, nNumRec)
                    Array.Copy(mafLow, fLows, nNumRec)
                    Array.Copy(mafClose, fCloses, nNumRec)
                    Array.Copy(mafVolume, fVolumes, nNumRec)
                    Array.Copy(mafOpenInt, fOpenInts, nNumRec)
                End If

                ' Pair-trading links, weights and the spread operator carry over only for Spread
                ' and Relationship symbols.
                If mnSymbolType = enuSymbolType.Spread OrElse _
                    mnSymbolType = enuSymbolType.Relationship Then

                    oDP.PairDP1 = moDp1
                    oDP.PairDP2 = moDP2
                    oDP.RightEdgePairWeight1 = mfPairWt1
                    oDP.RightEdgePairWeight2 = mfPairWt2
                    oDP.IsPairTrader = mbPairTrader
                    oDP.SpreadOperation = mnSpreadoperator

                    ' Ratios are copied only when this series has them. Otherwise the copy keeps
                    ' its own ratio state and the zero-filled fRatios is never used.
                    If Not mafRatios Is Nothing Then

                        Array.Copy(mafRatios, fRatios, nNumRec)
                        oDP.SetArrPairRatio(fRatios)
                    End If
                End If

            Finally
                ' The source lock is released before the copy is loaded, so this lock is not held
                ' while oDP takes its own writer lock.
                moDataLock.ReleaseReaderLock()
            End Try

            ' SetPriceArr resets the copy's TBO to Nothing, which is why SetArrTBO must come after
            ' it.
            oDP.SetPriceArr(nNumRec, fOpens, fHighs, fLows, fCloses, fVolumes, dDates, fOpenInts)

            If Not moPeriod.TimeBased Then
                ' Close dates are assigned straight to the copy's field, after SetPriceArr has set
                ' its record count.
                oDP.madCloseDate = dCloseDates
            End If

            oDP.SetArrTBO(anTBO)
            ' Rebuilds the copy's calculations from record 0 over the new data.
            oDP.UpdateCalculations(0)

            Return oDP

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sMsg)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sMsg, False)
        End Try
    End Function

    ''' <summary>
    ''' Copies the last nNumRec records instead of the first. For example, with 500 records and
    ''' nNumRec 100, source indices 400 to 499 land at 0 to 99. OptionData and pair-trading fields
    ''' are not carried over.
    ''' </summary>
    Public Function CopyLastNumRec(ByVal nNumRec As Integer) As IOTDP
        Dim sMsg As String = String.Empty

        Try
            Dim dDates() As Date
            Dim dCloseDates() As Date
            Dim fOpens() As Single
            Dim fHighs() As Single
            Dim fLows() As Single
            Dim fCloses() As Single
            Dim fVolumes() As Single
            Dim fOpenInts() As Single
            Dim anTBO() As Integer
            Dim oDP As New CDP

            moDataLock.AcquireReaderLock(TIMEOUT)

            Try
                oDP.Initialize(msSymbol, msCountry, msExchange, mnSymbolType, mdTickSize, moPeriod, moTradePeriodPC, moDPMgr, moCOTCmdtyData, moSeasonalityData, True)

                oDP.InitialSize = mnInitialSize
                oDP.ProfitData = moProfitData

                ' Clamping keeps the source offset mlNumRec - nNumRec at zero or above.
                If nNumRec > mlNumRec Then nNumRec = mlNumRec

                ReDim dDates(0 To nNumRec - 1)

                If Not moPeriod.TimeBased Then
                    ReDim dCloseDates(0 To nNumRec - 1)
                End If

                ReDim anTBO(0 To nNumRec - 1)
                ReDim fOpens(0 To nNumRec - 1)
                ReDim fHighs(0 To nNumRec - 1)
                ReDim fLows(0 To nNumRec - 1)
                ReDim fCloses(0 To nNumRec - 1)
                ReDim fVolumes(0 To nNumRec - 1)
                ReDim fOpenInts(0 To nNumRec - 1)

                If Not madDate Is Nothing AndAlso _
                    Not malTBO Is Nothing AndAlso _
                    Not mafOpen Is Nothing AndAlso _
                    Not mafHigh Is Nothing AndAlso _
                    Not mafLow Is Nothing AndAlso _
                    Not mafClose Is Nothing AndAlso _
                    Not mafVolume Is Nothing AndAlso _
                    Not mafOpenInt Is Nothing Then

                    ' The source offset makes the copied window end at the last live record.
                    Array.Copy(madDate, mlNumRec - nNumRec, dDates, 0, nNumRec)
                    If Not moPeriod.TimeBased Then
                        Array.Copy(madCloseDate, mlNumRec - nNumRec, dCloseDates, 0, nNumRec)
                    End If
                    Array.Copy(malTBO, mlNumRec - nNumRec, anTBO, 0, nNumRec)
                    Array.Copy(mafOpen, mlNumRec - nNumRec, fOpens, 0, nNumRec)
                    Array.Copy(mafHigh, mlNumRec - nNumRec, fHighs, 0, nNumRec)
                    Array.Copy(mafLow, mlNumRec - nNumRec, fLows, 0, nNumRec)
                    Array.Copy(mafClose, mlNumRec - nNumRec, fCloses, 0, nNumRec)
                    Array.Copy(mafVolume, mlNumRec - nNumRec, fVolumes, 0, nNumRec)
                    Array.Copy(mafOpenInt, mlNumRec - nNumRec, fOpenInts, 0, nNumRec)
                End If

            Finally
                moDataLock.ReleaseReaderLock()
            End Try

            ' SetPriceArr runs before SetArrTBO for the same reason as in Copy: it clears the
            ' copy's TBO array.
            oDP.SetPriceArr(nNumRec, fOpens, fHighs, fLows, fCloses, fVolumes, dDates, fOpenInts)

            If Not moPeriod.TimeBased Then
                oDP.madCloseDate = dCloseDates
            End If

            oDP.SetArrTBO(anTBO)
            oDP.UpdateCalculations(0)

            Return oDP

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sMsg)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sMsg, False)
        End Try
    End Function

    ''' <summary>
    ''' Returns the stored COT commodity object; if an exception is caught, the result is Nothing.
    ''' </summary>
    Public Overrides Function COTCmdtyData() As CCOTCommodityDataBase
        Dim sMsg As String = String.Empty

        Try
            COTCmdtyData = moCOTCmdtyData
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sMsg)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sMsg, False)
        End Try
    End Function

    ''' <summary>
    ''' Replaces the COT object without taking the data lock.
    ''' </summary>
    Public Sub SetCOTCmdtyData(ByVal oData As CCOTCommodityDataBase)
        Dim sMsg As String = String.Empty

        Try
            moCOTCmdtyData = oData
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sMsg)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sMsg, False)
        End Try

    End Sub

    ''' <summary>
    ''' Removes the calculation keyed by its UniqueID under the writer lock, so no reader sees the
    ''' collection mid-change.
    ''' </summary>
    Public Overrides Sub RemoveCalculation(ByVal oCalculation As CCalculationsBase)
        Dim sMsg As String = String.Empty

        Try
            moDataLock.AcquireWriterLock(TIMEOUT)

            Try
                mcolCalculations.Remove(oCalculation.UniqueID)
            Finally
                moDataLock.ReleaseWriterLock()
            End Try
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sMsg)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sMsg, False)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the stored seasonality object; if an exception is caught, the result is Nothing.
    ''' </summary>
    Public Overrides Function SeasonalityData() As CSeasonalityBase
        Dim sMsg As String = String.Empty

        Try
            SeasonalityData = moSeasonalityData
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sMsg)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sMsg, False)
        End Try
    End Function

    ''' <summary>
    ''' The argument is cast to CSeasonalityBase. An object of another type raises
    ''' InvalidCastException, which is then subject to the exception filter.
    ''' </summary>
    Public Sub SetSeasonalityData(ByVal oData As IOTSeasonalityData)
        Dim sMsg As String = String.Empty

        Try
            moSeasonalityData = CType(oData, CSeasonalityBase)
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sMsg)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sMsg, False)
        End Try
    End Sub

    ''' <summary>
    ''' Stores the caller's array reference rather than a copy, so later writes through either
    ''' reference are shared. Marks the series dirty.
    ''' </summary>
    Public Overrides Sub SetArrTBO(ByRef alTBO() As Integer)
        Dim sMsg As String = String.Empty

        Try
            moDataLock.AcquireWriterLock(TIMEOUT)

            Try
                malTBO = alTBO
                mbDirty = True
            Finally
                moDataLock.ReleaseWriterLock()
            End Try

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sMsg)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sMsg, False)
        End Try
    End Sub

    ''' <summary>
    ''' Overwrites one record's date with no bounds check; an index outside the arrays raises
    ''' IndexOutOfRangeException.
    ''' </summary>
    Public Overrides Sub SetDate(ByVal nRec As Integer, ByRef dDate As Date)
        Dim sMsg As String = String.Empty

        Try
            moDataLock.AcquireWriterLock(TIMEOUT)

            Try
                madDate(nRec) = dDate
                mbDirty = True
            Finally
                moDataLock.ReleaseWriterLock()
            End Try

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sMsg)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sMsg, False)
        End Try
    End Sub

    ''' <summary>
    ''' When shrinking, the count drops before ResizeArrays runs, so during the resize mlNumRec
    ''' never exceeds lNumRec. When growing, the count rises only after the arrays have been
    ''' resized.
    ''' </summary>
    Public Overrides Sub SetNumRec(ByVal lNumRec As Integer)
        Dim sMsg As String = String.Empty

        Try
            moDataLock.AcquireWriterLock(TIMEOUT)

            Try
                If lNumRec < mlNumRec Then
                    mlNumRec = lNumRec
                End If

                Call ResizeArrays(True, lNumRec)

                mlNumRec = lNumRec
            Finally
                moDataLock.ReleaseWriterLock()
            End Try

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sMsg)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sMsg, False)
        End Try
    End Sub

    ''' <summary>
    ''' Overwrites one record's prices; the TBO and date for that record are left unchanged.
    ''' </summary>
    Public Overrides Sub SetPrice(ByVal nRec As Integer, ByVal fOpen As Single, ByVal fHigh As Single, ByVal fLow As Single, ByVal fClose As Single, ByVal fVolume As Single, ByVal fOpenInt As Single)
        Dim sMsg As String = String.Empty

        Try
            moDataLock.AcquireWriterLock(TIMEOUT)

            Try
                mafOpenInt(nRec) = fOpenInt
                mafHigh(nRec) = fHigh
                mafOpen(nRec) = fOpen
                mafLow(nRec) = fLow
                mafClose(nRec) = fClose
                mafVolume(nRec) = fVolume
                mbDirty = True
            Finally
                moDataLock.ReleaseWriterLock()
            End Try

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sMsg)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sMsg, False)
        End Try
    End Sub

    ''' <summary>
    ''' Replaces every price and date array by reference and sets the record count. It clears TBO,
    ''' so callers must supply a new TBO array via SetArrTBO or rely on ProcessDP to rebuild it.
    ''' Close dates are not touched.
    ''' </summary>
    Public Overrides Sub SetPriceArr(ByVal lNumRec As Integer, ByRef afOpen() As Single, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByRef afVolume() As Single, ByRef adDate() As Date, ByRef afOpenInt() As Single)
        Dim sMsg As String = String.Empty

        Try
            ' When lNumRec is above zero, every array must be supplied. The check runs before the
            ' lock is taken, so a rejected call never holds the lock.
            If (lNumRec > 0) AndAlso ((afOpen Is Nothing) Or (afHigh Is Nothing) Or (afLow Is Nothing) Or (afClose Is Nothing) Or (afVolume Is Nothing) Or (adDate Is Nothing) Or (afOpenInt Is Nothing)) Then Throw New ArgumentException("SetPriceArr: arrays cannot be Nothing!")
            moDataLock.AcquireWriterLock(TIMEOUT)

            Try

                ' Lowering the count before swapping arrays keeps mlNumRec from exceeding the
                ' incoming length while the fields change.
                If lNumRec < mlNumRec Then
                    mlNumRec = lNumRec
                End If

                mafClose = afClose
                mafOpen = afOpen
                mafHigh = afHigh
                mafLow = afLow
                mafVolume = afVolume
                madDate = adDate
                mafOpenInt = afOpenInt
                malTBO = Nothing
                mlNumRec = lNumRec
                mbDirty = True
            Finally
                moDataLock.ReleaseWriterLock()
            End Try
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sMsg)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sMsg, False)
        End Try

    End Sub

#End Region

#Region " Public Properties "

    ''' <summary>
    ''' Returns the stored symbol; if an exception is caught, the result is Nothing.
    ''' </summary>
    Public Overrides ReadOnly Property Symbol() As String
        Get
            Dim sMsg As String = String.Empty

            Try
                Symbol = msSymbol
            Catch ex As Exception When FilterNativeException(IntPtr.Zero, sMsg)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sMsg, False)
            End Try

        End Get
    End Property

    ''' <summary>
    ''' Returns the stored symbol type; if an exception is caught, the result is the enum's default
    ''' value.
    ''' </summary>
    Public Overrides ReadOnly Property SymbolType() As enuSymbolType
        Get
            Dim sMsg As String = String.Empty

            Try
                SymbolType = mnSymbolType
            Catch ex As Exception When FilterNativeException(IntPtr.Zero, sMsg)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sMsg, False)
            End Try

        End Get
    End Property

    ''' <summary>
    ''' The getter reads under the reader lock and logs caught exceptions. The setter has no
    ''' Try/Catch, so a lock timeout or bad index propagates to the caller.
    ''' </summary>
    Public Overrides Property TBO(ByVal nRec As Integer) As Integer
        Get
            Dim sMsg As String = String.Empty

            Try
                moDataLock.AcquireReaderLock(TIMEOUT)

                Try
                    TBO = malTBO(nRec)
                Finally
                    moDataLock.ReleaseReaderLock()
                End Try

            Catch ex As Exception When FilterNativeException(IntPtr.Zero, sMsg)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sMsg, False)
            End Try

        End Get
        Set(ByVal Value As Integer)
            ' Writing a TBO marks the series dirty, like the other mutators.
            moDataLock.AcquireWriterLock(TIMEOUT)
            Try
                'Set this record's TBO
                malTBO(nRec) = Value
                'Set the Dirty flag
                mbDirty = True
            Finally
                moDataLock.ReleaseWriterLock()
            End Try
        End Set
    End Property

#End Region

End Class
