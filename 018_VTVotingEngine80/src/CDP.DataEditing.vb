' Edits the bar store of a data provider. The store is a set of parallel arrays (open, high, low,
' close, volume, date, close date, open interest and bar number), and only the first mlNumRec
' entries of each are live. Bulk bars pass through AdjustData, which aligns and merges them in
' place against a trade period. AddBarsToDP then either takes the incoming arrays over whole or
' appends them after the last stored date, and ProcessTicks feeds ticks one at a time to
' ProcessTick. ReduceData, AddBarsToDP, DeleteData, RemoveCalculations and Dispose hold moDataLock
' as writer; AddBarsToDP and DeleteData then call ProcessDP from the affected index.
Imports System
Imports System.Threading
Imports System.Runtime.InteropServices
Imports VB = Microsoft.VisualBasic
Imports VTBase80
Imports VTUtility80.modUtilityMain
Imports VTUtility80.Logger
Imports VTUtility80.CustomFunctionCollection

Partial Public Class CDP
    Inherits VTBase80.COTDPBase
    Implements System.IDisposable
#Region "Declarations"

    Private d As Integer
    Private f As Integer

#End Region

    ''' <summary>
    ''' Appends one bar after the last live entry and adds one to the caller's nNumBarsAdded
    ''' counter, so repeated calls can share a single tally.
    ''' </summary>
    Private Sub CreateNewBar(ByVal fOpen As Single, ByVal fHigh As Single, ByVal fLow As Single, ByVal fClose As Single, ByVal fVolume As Single, ByVal dTime As Date, ByVal bProcessDP As Boolean, ByRef nNumBarsAdded As Integer)

        If mlNumRec > 0 Then
            ' Validate new bar and existing bar times for uniqueness
            If madDate(mlNumRec - 1) = dTime Then
                ' Two bars may not share a timestamp, so a new bar whose time equals the last
                ' bar's time is moved 1 ms later. For example, a second bar at 10:00:00.000 is
                ' stored at 10:00:00.001.
                dTime = dTime.AddMilliseconds(1)
            End If
        End If

        ' Grows the arrays in steps of 1000 spare slots once the next write would reach the end,
        ' so single-bar appends do not resize on every call. An empty store is always resized.
        If mlNumRec <= 0 OrElse mlNumRec + 1 >= mafOpen.Length Then
            Me.ResizeArrays(True, mlNumRec + 1000)
        End If

        mlNumRec += 1
        nNumBarsAdded += 1
        mafOpen(mlNumRec - 1) = fOpen
        mafHigh(mlNumRec - 1) = fHigh
        mafLow(mlNumRec - 1) = fLow
        mafClose(mlNumRec - 1) = fClose
        mafVolume(mlNumRec - 1) = fVolume
        madDate(mlNumRec - 1) = dTime
        ' Time-based periods fill madCloseDate elsewhere; for other periods a bar closes at the
        ' time it was created.
        If Not moPeriod.TimeBased Then
            madCloseDate(mlNumRec - 1) = dTime
        End If
        mafOpenInt(mlNumRec - 1) = 0

        If bProcessDP Then
            ' Reprocessing starts one bar before the new one, so the previous bar is finished as
            ' well. For example, when mlNumRec becomes 5, processing starts at index 3; for the
            ' first bar, Math.Max keeps the start at 0.
            Me.ProcessDP(True, True, Math.Max(0, mlNumRec - 2), False)
        End If

    End Sub

    ''' <summary>
    ''' Folds one tick into the last live bar, so at least one bar must exist. High and low only
    ''' widen, close takes the tick price and volume accumulates.
    ''' </summary>
    Private Sub UpdateExistingBar(ByVal dTime As DateTime, ByVal fPrice As Single, ByVal fVolume As Single)

        If mbFilterBadTicks AndAlso Not moPeriod.Calculated Then
            ' FilterTick may replace fPrice through its ByRef parameter, so every step below uses
            ' the filtered price.
            FilterTick(fPrice)
        End If

        If fPrice > mafHigh(mlNumRec - 1) Then
            mafHigh(mlNumRec - 1) = fPrice
        End If

        If fPrice < mafLow(mlNumRec - 1) Then
            mafLow(mlNumRec - 1) = fPrice
        End If

        mafClose(mlNumRec - 1) = fPrice
        mafVolume(mlNumRec - 1) += fVolume
        If Not moPeriod.TimeBased Then
            madCloseDate(mlNumRec - 1) = dTime
        End If
    End Sub

    ''' <summary>
    ''' Replaces fPrice with the last bar's close when the price falls outside the band. For
    ''' example, with high 10 and low 8 the band is 4 to 15, so 16 becomes the close. With high -2
    ''' and low -4 the band is -6 to -1.
    ''' </summary>
    Private Sub FilterTick(ByRef fPrice As Single)

        ' A bad tick is one above one and a half times the bar's high
        ' or below half the bar's low (inverted for negative prices)
        Me.moDataLock.AcquireReaderLock(CDP.TIMEOUT)
        Try

            Dim fTickHighMax As Single
            Dim fTickLowMin As Single

            ' Multiplying a negative high by 0.5 moves it up toward zero, so the band still widens
            ' upward.
            If mafHigh(mlNumRec - 1) < 0 Then
                fTickHighMax = mafHigh(mlNumRec - 1) * 0.5F
            Else
                fTickHighMax = mafHigh(mlNumRec - 1) * 1.5F
            End If

            If mafLow(mlNumRec - 1) < 0 Then
                fTickLowMin = mafLow(mlNumRec - 1) * 1.5F
            Else
                fTickLowMin = mafLow(mlNumRec - 1) * 0.5F
            End If

            ' Is this a bad tick?
            If (fPrice > fTickHighMax) Or (fPrice < fTickLowMin) Then
                ' Yes, replace the bad price with the close price of the bar
                fPrice = mafClose(mlNumRec - 1)
            End If
        Finally
            Me.moDataLock.ReleaseReaderLock()
        End Try
    End Sub

#Region "Properties"
    ''' <summary>
    ''' Only exceptions that FilterNativeException accepts are caught and logged here, and the
    ''' getter then returns Nothing. Any other exception reaches the caller. Group follows the same
    ''' pattern.
    ''' </summary>
    Public Property Name() As String
        Get
            Dim sName As String
            Dim sAddInfo As String = String.Empty

            Try
                sName = Me.msName

            Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sAddInfo)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sAddInfo, False)
            End Try

            Return sName
        End Get
        Set(ByVal Value As String)
            Me.msName = Value
        End Set
    End Property

    Public Property Group() As String
        Get
            Dim sGroup As String
            Dim sAddInfo As String = String.Empty

            Try
                sGroup = Me.msGroup

            Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sAddInfo)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sAddInfo, False)
            End Try

            Return sGroup
        End Get
        Set(ByVal Value As String)
            Me.msGroup = Value
        End Set
    End Property
#End Region

#Region "Public Functions"
    ''' <summary>
    ''' Keeps only the newest lNumRec bars by moving them to the front of each array. It returns
    ''' False, changing nothing, when lNumRec is not smaller than the live count.
    ''' </summary>
    Public Function ReduceData(ByVal lNumRec As Integer) As Boolean
        Dim nArrayPos As Integer
        Dim nOffset As Integer
        Dim sAddInfo As String = String.Empty

        Try

            'Aquire the data lock 
            Me.moDataLock.AcquireWriterLock(CDP.TIMEOUT)
            Try
                ' The early Return still passes through the Finally block, so the writer lock is
                ' released.
                If lNumRec >= mlNumRec Then
                    Return False
                End If

                nOffset = mlNumRec - lNumRec

                ' The source index is always ahead of the destination, so copying forward never
                ' overwrites a bar before it is read. For example, with 10 bars and lNumRec 4 the
                ' offset is 6, and indices 6 to 9 move to 0 to 3.
                For nArrayPos = 0 To lNumRec - 1
                    mafOpen(nArrayPos) = mafOpen(nArrayPos + nOffset)
                    mafHigh(nArrayPos) = mafHigh(nArrayPos + nOffset)
                    mafLow(nArrayPos) = mafLow(nArrayPos + nOffset)
                    mafClose(nArrayPos) = mafClose(nArrayPos + nOffset)
                    mafVolume(nArrayPos) = mafVolume(nArrayPos + nOffset)
                    madDate(nArrayPos) = madDate(nArrayPos + nOffset)

                    ' For periods that are not time-based, the bar number is simply the new
                    ' position. Time-based periods keep the bar numbers the trade period assigned.
                    If Not moPeriod.TimeBased Then
                        malTBO(nArrayPos) = nArrayPos
                        madCloseDate(nArrayPos) = madCloseDate(nArrayPos + nOffset)
                    Else
                        malTBO(nArrayPos) = malTBO(nArrayPos + nOffset)
                    End If

                    mafOpenInt(nArrayPos) = mafOpenInt(nArrayPos + nOffset)
                Next nArrayPos

                mlNumRec = lNumRec
                ' Trims the arrays to the kept count only after mlNumRec has been lowered, so no
                ' live bar is cut.
                Me.ResizeArrays(True, lNumRec)

                Return True

            Finally
                'ALWAYS release the data lock
                Me.moDataLock.ReleaseWriterLock()
            End Try

        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sAddInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sAddInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' Adds caller-supplied bars and returns the change in the live count. It returns 0 for an
    ''' empty input or an unusable period, and also when a filtered exception is logged. The
    ''' caller's arrays are rewritten in place by AdjustData.
    ''' </summary>
    Public Overrides Function AddBarsToDP(ByVal nNumBars As Integer, ByRef afOpen() As Single, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByRef afVolume() As Single, ByRef adDate() As DateTime, ByRef afOpenInt() As Single) As Integer
        Dim adCloseDate() As DateTime
        Dim nArrayPos As Integer
        Dim nNumAdded As Integer
        Dim alTBO() As Integer
        Dim nOldNumRec As Integer
        Dim bRewriteArrays As Boolean
        Dim sAddInfo As String = String.Empty

        Try
            'Aquire the data lock 
            Me.moDataLock.AcquireWriterLock(CDP.TIMEOUT)
            Try
                ' A null or nothing periodicity, or a compression of zero or less, means there is
                ' no period to align bars to.
                If nNumBars <= 0 Or _
                moPeriod.Periodicity = enuPeriodicity.Per_Null Or _
                moPeriod.Periodicity = enuPeriodicity.Per_Nothing Or _
                moPeriod.Compression <= 0 Then
                    Return 0
                End If

                nOldNumRec = mlNumRec

                'Adjust the bar times based on the trade period
                ReDim alTBO(nNumBars - 1)
                ' AdjustData compacts the input in place and lowers nNumBars to the bars it kept,
                ' so it may be 0 afterwards.
                Me.AdjustData(nNumBars, afOpen, afHigh, afLow, afClose, afVolume, adDate, alTBO, afOpenInt)
                If nNumBars <= 0 Then Return 0
                ' The close dates are taken from the dates after adjustment, so they match the
                ' aligned bar times.
                adCloseDate = CType(adDate.Clone(), DateTime())

                ' The existing bars are replaced whenever the store is empty or the input starts
                ' before the first stored bar; merging is only done for data that begins at or
                ' after it.
                If mlNumRec <= 0 Then
                    bRewriteArrays = True
                Else
                    If adDate(0) < madDate(0) Then bRewriteArrays = True
                End If

                If bRewriteArrays Then
                    nNumAdded = nNumBars
                    If nNumBars < mlNumRec Then mlNumRec = nNumBars
                    ' The stored arrays become references to the caller's arrays, which can be
                    ' longer than nNumBars after compaction. mlNumRec limits them to the kept
                    ' bars. The return value can be negative here: 100 old bars replaced by 50
                    ' gives -50.
                    mafOpen = afOpen
                    mafHigh = afHigh
                    mafLow = afLow
                    mafClose = afClose
                    mafVolume = afVolume
                    madDate = adDate
                    madCloseDate = adCloseDate
                    malTBO = alTBO
                    mafOpenInt = afOpenInt
                    mlNumRec = nNumBars
                Else
                    'Resize the working arrays if falling outside of their bounds
                    Me.ResizeArrays(True, mlNumRec + nNumBars)

                    'Loop through the new data positioning as necessary and adding the bars
                    For nArrayPos = 0 To nNumBars - 1
                        ' Each input bar is compared with the current last stored bar. An equal
                        ' date overwrites that bar's values in place, a later date appends, and an
                        ' earlier date is ignored. For example, with a last bar of 10:00 and
                        ' inputs of 9:59, 10:00 and 10:01, the first is skipped, the second
                        ' overwrites and the third is added, so nNumAdded is 1.
                        If adDate(nArrayPos) = madDate(mlNumRec + nNumAdded - 1) Then
                            mafOpen(mlNumRec + nNumAdded - 1) = afOpen(nArrayPos)
                            mafHigh(mlNumRec + nNumAdded - 1) = afHigh(nArrayPos)
                            mafLow(mlNumRec + nNumAdded - 1) = afLow(nArrayPos)
                            mafClose(mlNumRec + nNumAdded - 1) = afClose(nArrayPos)
                            mafVolume(mlNumRec + nNumAdded - 1) = afVolume(nArrayPos)
                            mafOpenInt(mlNumRec + nNumAdded - 1) = afOpenInt(nArrayPos)
                            malTBO(mlNumRec + nNumAdded - 1) = alTBO(nArrayPos)
                        ElseIf adDate(nArrayPos) > madDate(mlNumRec + nNumAdded - 1) Then
                            mafOpen(mlNumRec + nNumAdded) = afOpen(nArrayPos)
                            mafHigh(mlNumRec + nNumAdded) = afHigh(nArrayPos)
                            mafLow(mlNumRec + nNumAdded) = afLow(nArrayPos)
                            mafClose(mlNumRec + nNumAdded) = afClose(nArrayPos)
                            mafVolume(mlNumRec + nNumAdded) = afVolume(nArrayPos)
                            madDate(mlNumRec + nNumAdded) = adDate(nArrayPos)
                            If Not moPeriod.TimeBased Then
                                madCloseDate(mlNumRec + nNumAdded) = adCloseDate(nArrayPos)
                            End If
                            mafOpenInt(mlNumRec + nNumAdded) = afOpenInt(nArrayPos)
                            malTBO(mlNumRec + nNumAdded) = alTBO(nArrayPos)
                            nNumAdded += 1
                        End If
                    Next nArrayPos

                    ' Only appended bars raise the count; overwritten bars leave it unchanged.
                    mlNumRec = mlNumRec + nNumAdded
                End If


                ' Reprocessing starts at the first appended bar. When bars were only overwritten,
                ' ProcessDP is not called.
                If nNumAdded > 0 Then
                    Me.ProcessDP(False, True, mlNumRec - nNumAdded, False)
                End If

                Return mlNumRec - nOldNumRec

            Finally
                'ALWAYS release the data lock
                Me.moDataLock.ReleaseWriterLock()
            End Try

        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sAddInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sAddInfo, False)
        End Try

    End Function

    ''' <summary>
    ''' Filters and merges raw bars in place so that each kept bar has a trade-period date and a
    ''' rising bar number in alTBO. On return, nNumBars holds the number kept at the front of the
    ''' arrays.
    ''' </summary>
    Public Sub AdjustData(ByRef nNumBars As Integer, ByRef afOpen() As Single, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByRef afVolume() As Single, ByRef adDate() As DateTime, ByRef alTBO() As Integer, ByRef afOpenInt() As Single)
        Dim oInsTradePeriod As VTBase80.INSTradePeriodPC
        Dim dNewDate As DateTime, dSavedDate As DateTime
        Dim nBarNum As Integer, nNewBarNum As Integer
        Dim nArrayPos As Integer
        Dim bValid As Boolean
        Dim sAddInfo As String = String.Empty

        Try

            ' Change the method to operate upon the existing array rather than directly adding the
            ' adjusted values, otherwise the array might not reach the memory bound in this method
            ' thus being added to with the addition exceeding the array bounds

            If moPeriod.Periodicity = moPeriod.BasePeriodicity AndAlso moPeriod.Compression = moPeriod.BaseCompression Then
                ' When the period equals its base period, the provider's own trade period is used.
                ' Otherwise a reference is fetched for the base period, or for 1 day when there is
                ' no base periodicity.
                oInsTradePeriod = moTradePeriodPC
            ElseIf moPeriod.BasePeriodicity = enuPeriodicity.Per_None Then
                oInsTradePeriod = goTradePeriodMgr.GetReference("", Me.msCountry, Me.msExchange, enuPeriodicity.Per_Day, 1, enuNSTimeZone.TZ_Default, Nothing)
            Else
                oInsTradePeriod = goTradePeriodMgr.GetReference("", Me.msCountry, Me.msExchange, moPeriod.BasePeriodicity, moPeriod.BaseCompression, enuNSTimeZone.TZ_Default, Nothing)
            End If

            ' nNewBarNum never passes nArrayPos, so writing kept bars to the front cannot
            ' overwrite input that has not been read yet.
            For nArrayPos = 0 To nNumBars - 1

                bValid = True

                ' For daily and higher periodicities, adjust the date through the trade period if no time was given

                If Not VTUtility80.CPeriod.IsIntradayPeriodicity(moPeriod.BasePeriodicity) AndAlso _
                adDate(nArrayPos).TimeOfDay.Ticks = 0 Then
                    ' A bar with no time of day in a non-intraday base period is moved to the date
                    ' the trade period reports. If the trade period rejects the date, the bar is
                    ' dropped.
                    If oInsTradePeriod.AdjustDailyDate(adDate(nArrayPos), False, dSavedDate) Then
                        adDate(nArrayPos) = dSavedDate
                    Else
                        bValid = False
                    End If
                End If

                If bValid Then

                    ' Put the inputted date through the period control.
                    If Not oInsTradePeriod.ValidateDate(adDate(nArrayPos), -1, dNewDate, nBarNum) Then
                        bValid = False
                    Else
                        ' Bar numbers must rise. For example, inputs numbered 5, 5, 6, 4 become
                        ' two bars: the second 5 merges into the first, 6 is added and 4 is
                        ' dropped.
                        If nNewBarNum > 0 Then
                            ' The same bar number as the last kept bar merges into it. Open is
                            ' kept, high and low widen, volume adds up and close and open interest
                            ' take the later value.
                            If nBarNum = alTBO(nNewBarNum - 1) Then
                                ' We want to accumulate the ticks. The tick date is the
                                ' same as the last date of the earlier group of ticks.
                                adDate(nNewBarNum - 1) = dNewDate
                                ' Update the appropriate bar with the new info
                                If afHigh(nArrayPos) > afHigh(nNewBarNum - 1) Then
                                    afHigh(nNewBarNum - 1) = afHigh(nArrayPos)
                                End If
                                If afLow(nArrayPos) < afLow(nNewBarNum - 1) Then
                                    afLow(nNewBarNum - 1) = afLow(nArrayPos)
                                End If
                                afVolume(nNewBarNum - 1) += afVolume(nArrayPos)
                                afClose(nNewBarNum - 1) = afClose(nArrayPos)
                                afOpenInt(nNewBarNum - 1) = afOpenInt(nArrayPos)
                                ' The merged input is used up, so the append step below is skipped
                                ' for it.
                                bValid = False
                            ElseIf nBarNum <= alTBO(nNewBarNum - 1) Then
                                ' The date is already being represented in the new data.
                                bValid = False
                            End If
                        End If

                        If bValid Then

                            ' We want to continue accumulating the data. 
                            adDate(nNewBarNum) = dNewDate
                            ' Records the bar number so the next input can be compared against
                            ' this bar.
                            alTBO(nNewBarNum) = nBarNum
                            afOpen(nNewBarNum) = afOpen(nArrayPos)
                            afHigh(nNewBarNum) = afHigh(nArrayPos)
                            afLow(nNewBarNum) = afLow(nArrayPos)
                            afClose(nNewBarNum) = afClose(nArrayPos)
                            afVolume(nNewBarNum) = afVolume(nArrayPos)
                            afOpenInt(nNewBarNum) = afOpenInt(nArrayPos)

                            nNewBarNum += 1
                        End If
                    End If
                End If
            Next nArrayPos

            ' Kept bars are counted only once the whole loop finishes, so an exception inside the
            ' loop leaves nNumBars unchanged.
            nNumBars = nNewBarNum

        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sAddInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sAddInfo, False)
        End Try

    End Sub

    ''' <summary>
    ''' Truncates the store so that bars from lStartRec onward are removed. A start outside 0 to
    ''' mlNumRec - 1 does nothing.
    ''' </summary>
    Public Sub DeleteData(ByVal lStartRec As Integer)
        Dim lNumRec As Integer
        Dim sAddInfo As String = String.Empty

        Try

            'Aquire the data lock 
            Me.moDataLock.AcquireWriterLock(CDP.TIMEOUT)
            Try

                If lStartRec >= mlNumRec Or lStartRec < 0 Then Exit Sub
                lNumRec = mlNumRec - lStartRec

                If lNumRec <= 0 Then Exit Sub

                ' For example, 10 bars with lStartRec 7 leave indices 0 to 6.
                mlNumRec = mlNumRec - lNumRec
                Me.ResizeArrays(True, mlNumRec)

                ' Processing restarts at the new last bar, which is index 6 in that example.
                ProcessDP(False, False, mlNumRec - 1, False)

            Finally
                'ALWAYS release the data lock
                Me.moDataLock.ReleaseWriterLock()
            End Try

        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sAddInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sAddInfo, False)
        End Try
    End Sub

    ''' <summary>
    ''' Passes each tick to ProcessTick. bAdded is handed to it as its last argument, and its final
    ''' value is returned. The same period checks as in AddBarsToDP return 0 before any tick is
    ''' handled.
    ''' </summary>
    Public Function ProcessTicks(ByRef adTimes() As System.DateTime, ByRef afPrices() As Single, ByRef afVolume() As Single, ByVal nTicks As Integer) As Integer
        Dim lCount As Integer
        Dim bAdded As Integer
        Dim sAddInfo As String = String.Empty

        Try
            If nTicks <= 0 Or _
                moPeriod.Periodicity = enuPeriodicity.Per_Null Or _
                moPeriod.Periodicity = enuPeriodicity.Per_Nothing Or _
                moPeriod.Compression <= 0 Then
                Return 0
            End If

            For lCount = 0 To nTicks - 1
                ProcessTick(adTimes(lCount), afPrices(lCount), afVolume(lCount), True, False, bAdded)
            Next lCount

            Return bAdded

        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sAddInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sAddInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' Replaces the trade period that AdjustData uses when the period matches its base period.
    ''' </summary>
    Public Sub UpdateTradePeriodPC(ByVal oTradePeriodPC As VTBase80.INSTradePeriodPC)
        Dim sAddInfo As String = String.Empty

        Try
            Me.moTradePeriodPC = oTradePeriodPC

        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sAddInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sAddInfo, False)
        End Try
    End Sub

    ''' <summary>
    ''' Disposes and removes calculations. When bIncludeNative is False, zig-zag and trend-line
    ''' calculations are kept.
    ''' </summary>
    Public Overrides Sub RemoveCalculations(ByVal bIncludeNative As Boolean)
        Dim colCalcs As Specialized.StringCollection
        Dim oCalc As VTBase80.CCalculationsBase
        Dim sCalc As String
        Dim sAddInfo As String = String.Empty

        Try

            'Add the calculations to the removal collection
            colCalcs = New Specialized.StringCollection
            Me.moDataLock.AcquireWriterLock(CDP.TIMEOUT)
            Try
                For Each oCalc In mcolCalculations.Values
                    ' AndAlso binds tighter than OrElse, so a calculation is taken either when
                    ' bIncludeNative is set or when it is neither of the two kept types.
                    If bIncludeNative OrElse Not TypeOf oCalc Is VTIndi80.CCalc_DPZigZags AndAlso Not TypeOf oCalc Is VTIndi80.CCalc_DPTrendLines Then
                        colCalcs.Add(oCalc.UniqueID)
                        ' Calculations are disposed while still in the collection. Their IDs are
                        ' removed only after the loop, so the collection is not changed while its
                        ' Values are enumerated.
                        If TypeOf oCalc Is IDisposable Then
                            CType(oCalc, IDisposable).Dispose()
                        End If
                    End If
                Next oCalc

                'Remove all calculations if bIncludeNative otherwise just remove the calculations in the collection
                If bIncludeNative Then
                    ' Clearing removes the same set the loop collected, because with
                    ' bIncludeNative every calculation was taken.
                    mcolCalculations.Clear()
                Else
                    For Each sCalc In colCalcs
                        mcolCalculations.Remove(sCalc)
                    Next sCalc
                End If

            Finally
                'ALWAYS release the data lock
                Me.moDataLock.ReleaseWriterLock()
            End Try

        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sAddInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sAddInfo, False)
        End Try
    End Sub

    ''' <summary>
    ''' Empties the store and its calculations under the writer lock and returns the OHLC flags to
    ''' their starting state. Afterwards, AddBarsToDP treats the provider as empty and rewrites its
    ''' arrays.
    ''' </summary>
    Public Overloads Sub Dispose() Implements System.IDisposable.Dispose
        Dim sAddInfo As String = String.Empty

        Try
            ' RemoveCalculations, called below, takes this same writer lock again on this thread,
            ' so the lock must allow a writer to reenter.
            Me.moDataLock.AcquireWriterLock(CDP.TIMEOUT)
            Try
                'Set all working variables to 0 sized arrays
                mlNumRec = 0
                mafOpen = Nothing
                ' ReDim to -1 gives an empty array rather than Nothing, so later reads of Length
                ' still work.
                ReDim mafOpen(-1)
                mafHigh = Nothing
                ReDim mafHigh(-1)
                mafLow = Nothing
                ReDim mafLow(-1)
                mafClose = Nothing
                ReDim mafClose(-1)
                mafVolume = Nothing
                ReDim mafVolume(-1)
                madDate = Nothing
                ReDim madDate(-1)
                ' madCloseDate is emptied only for periods that are not time-based.
                If Not moPeriod.TimeBased Then
                    madCloseDate = Nothing
                    ReDim madCloseDate(-1)
                End If
                mafOpenInt = Nothing
                ReDim mafOpenInt(-1)
                malTBO = Nothing
                ReDim malTBO(-1)

                'Remove all calculations
                Me.RemoveCalculations(True)

                'Reset the ohlc variable to default state
                mbOHLC = True
                mbOHLCCalculated = False

            Finally
                'ALWAYS release the data lock
                Me.moDataLock.ReleaseWriterLock()
            End Try
        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sAddInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sAddInfo, False)
        End Try
    End Sub

    ''' <summary>
    ''' Passes all arguments to CreateSpreadDP and returns its result, or Nothing when a filtered
    ''' exception is logged.
    ''' </summary>
    Public Function CreateSpreadDpVB60(ByVal oDP1 As VTBase80.IOTDP, ByVal oDP2 As VTBase80.IOTDP, ByVal sSymbol As String, ByVal nSymbolType As VTBase80.enuSymbolType, ByVal nPeriod As VTBase80.enuPeriodicity, ByVal nOperator As Integer, ByVal fWeight1 As Single, ByVal fWeight2 As Single, ByVal oDPMgr As VTBase80.IOTDPMgr) As VTBase80.IOTDP
        Dim sAddInfo As String = String.Empty

        Try
            CreateSpreadDpVB60 = CreateSpreadDP(oDP1, oDP2, sSymbol, nSymbolType, nPeriod, nOperator, fWeight1, fWeight2, oDPMgr)
        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sAddInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sAddInfo, False)
        End Try
    End Function

#End Region

End Class
