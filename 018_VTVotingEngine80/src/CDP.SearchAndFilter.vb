' Keeps the parallel bar arrays (open, high, low, close, volume, date, optional close date, TBO,
' open interest) under moDataLock. It sizes them, finds bars by TBO or date, cleans bad prices and
' routes incoming ticks into bars. ProcessTick takes the writer lock and maps a tick to a trade
' date. It then updates the bar FindDate locates, creates a new bar, or hands off to the volume,
' range, three-line-break, Renko or point-and-figure processors. FilterData picks a cleaning pass
' from the global bad-ticks setting, and that pass may delete records with NukeDay, which only
' shifts entries and lowers mlNumRec. FilterData then trims the arrays with ResizeArrays, and all
' index math assumes entries 0 to mlNumRec-1 are valid with ascending dates and TBO values.
Option Strict Off
Option Explicit On

Imports System.Threading

Partial Public Class CDP
	Inherits VTBase80.COTDPBase


    ''' <summary>
    ''' Tolerance in days, the unit of Date.ToOADate, used by FindDateBinarySearch:
    ''' 5.787037037037037E-06 days times 86400 seconds is 0.5 s, so dates closer than half a second
    ''' match.
    ''' </summary>
    Private Const DATE_EPSILON As Double = 5.787037037037037E-06


  ''' <summary>
  ''' Sets every parallel array to nSize entries (0 to nSize-1) under the writer lock. With
  ''' bPreserve and a positive size, existing values are kept and the arrays are truncated or padded
  ''' with default values. Otherwise the arrays are recreated, and nSize 0 gives zero-length arrays.
  ''' madCloseDate is only sized for periods that are not time based, so NukeDay applies the same
  ''' test.
  ''' </summary>
  Private Sub ResizeArrays(ByVal bPreserve As Boolean, ByVal nSize As Integer)
    moDataLock.AcquireWriterLock(TIMEOUT)
    Try
      If bPreserve And nSize > 0 Then
        ReDim Preserve mafOpen(nSize - 1)
        ReDim Preserve mafHigh(nSize - 1)
        ReDim Preserve mafLow(nSize - 1)
        ReDim Preserve mafClose(nSize - 1)
        ReDim Preserve mafVolume(nSize - 1)
        ReDim Preserve madDate(nSize - 1)
        If Not moPeriod.TimeBased Then
          ReDim Preserve madCloseDate(nSize - 1)
        End If
        ReDim Preserve malTBO(nSize - 1)
        ReDim Preserve mafOpenInt(nSize - 1)
      Else
        ReDim mafOpen(nSize - 1)
        ReDim mafHigh(nSize - 1)
        ReDim mafLow(nSize - 1)
        ReDim mafClose(nSize - 1)
        ReDim mafVolume(nSize - 1)
        ReDim madDate(nSize - 1)
        If Not moPeriod.TimeBased Then
          ReDim madCloseDate(nSize - 1)
        End If
        ReDim malTBO(nSize - 1)
        ReDim mafOpenInt(nSize - 1)
      End If
    Finally
      moDataLock.ReleaseWriterLock()
    End Try
  End Sub
  ''' <summary>
  ''' Returns the index of the bar whose TBO equals lTBO, or else the last bar with a smaller TBO
  ''' (-1 if lTBO precedes all). The Static mlINDEX keeps the last answer for this instance, so
  ''' repeated lookups of the same or next TBO skip the search. The writer lock is taken because
  ''' that static is updated.
  ''' </summary>
  Private Function FindTBO(ByVal lTBO As Integer) As Integer
    Static mlINDEX As Integer

    moDataLock.AcquireWriterLock(TIMEOUT)
    Try
      ' The remembered index is only used after re-reading malTBO, since records can be removed
      ' between calls; index 0 is never taken from the hint and goes through the search.
      If (mlINDEX > 0 And mlINDEX <= mlNumRec - 1) Then
        If malTBO(mlINDEX) = lTBO Then
          Return mlINDEX
        End If
      End If
      If (mlINDEX > 0 And mlINDEX + 1 <= mlNumRec - 1) Then
        If malTBO(mlINDEX + 1) = lTBO Then
          mlINDEX += 1
          Return mlINDEX
        End If
      End If

      ' With mlNumRec 0 the search range is 0 to -1, which returns -1.
      mlINDEX = FindTBOBinarySearch(lTBO, 0, mlNumRec - 1, False)
      Return mlINDEX
    Finally
      moDataLock.ReleaseWriterLock()
    End Try
  End Function
  ''' <summary>
  ''' Recursive binary search over malTBO(nStart..nEnd), which must ascend. On a miss it returns -1
  ''' when bExactMatch is set, else nStart-1, the slot just before where lTBO would go. Example:
  ''' TBOs 10, 20, 30 and lTBO 25 narrow to start 2, end 1, giving 1.
  ''' </summary>
  Private Function FindTBOBinarySearch(ByVal lTBO As Integer, ByVal nStart As Integer, ByVal nEnd As Integer, ByVal bExactMatch As Boolean) As Integer
    Dim nMid As Integer

    ' Each recursion level takes and releases the reader lock again; ReaderWriterLock lets a
    ' thread already holding the writer lock, as FindTBO does, make these nested acquisitions.
    moDataLock.AcquireReaderLock(TIMEOUT)
    Try
      If nEnd < nStart Then
        Return IIf(bExactMatch, -1, nStart - 1)
      End If
      ' The sum is divided as a Double and rounded to Integer on assignment, so halves go to the
      ' even value: 0 and 3 give 1.5, rounded to 2.
      nMid = (nEnd + nStart) / 2

      If lTBO < malTBO(nMid) Then
        Return FindTBOBinarySearch(lTBO, nStart, nMid - 1, bExactMatch)
      ElseIf lTBO > malTBO(nMid) Then
        Return FindTBOBinarySearch(lTBO, nMid + 1, nEnd, bExactMatch)
      Else
        Return nMid
      End If
    Finally
      moDataLock.ReleaseReaderLock()
    End Try
  End Function
  ''' <summary>
  ''' Same search over a caller-supplied ascending date array, except a date within DATE_EPSILON of
  ''' the middle entry counts as a match. Misses return -1 or lStart-1 exactly as in the TBO search.
  ''' </summary>
  Private Function FindDateBinarySearch(ByVal adDate() As Date, ByVal dDate As Date, ByVal lStart As Integer, ByVal lEnd As Integer, ByVal bExactMatch As Boolean) As Integer
    Dim lMid As Integer

    moDataLock.AcquireReaderLock(TIMEOUT)
    Try
      If lEnd < lStart Then
        Return IIf(bExactMatch, -1, lStart - 1)
      End If

      lMid = (lEnd + lStart) / 2

      If Math.Abs((dDate.ToOADate() - adDate(lMid).ToOADate())) < DATE_EPSILON Then
        Return lMid
      ElseIf dDate < adDate(lMid) Then
        Return FindDateBinarySearch(adDate, dDate, lStart, lMid - 1, bExactMatch)
      ElseIf dDate > adDate(lMid) Then
        Return FindDateBinarySearch(adDate, dDate, lMid + 1, lEnd, bExactMatch)
      End If
    Finally
      moDataLock.ReleaseReaderLock()
    End Try
  End Function
  ''' <summary>
  ''' Cached lookup like FindTBO, but its one Static mlINDEX is shared by calls with any array, so
  ''' it is only a hint checked against adDate. The cache test needs exact equality, and any miss
  ''' falls through to the tolerant non-exact search over 0 to mlNumRec-1.
  ''' </summary>
  Private Function FindDate(ByVal adDate() As Date, ByVal dDate As Date) As Integer
    Static mlINDEX As Integer

    moDataLock.AcquireWriterLock(TIMEOUT)
    Try
      If (mlINDEX > 0 And mlINDEX <= mlNumRec - 1) Then
        If (adDate(mlINDEX) = dDate) Then
          Return mlINDEX
        End If
      End If
      If (mlINDEX > 0 And mlINDEX + 1 <= mlNumRec - 1) Then
        If (adDate(mlINDEX + 1) = dDate) Then
          mlINDEX += 1
          Return mlINDEX
        End If
      End If

      mlINDEX = FindDateBinarySearch(adDate, dDate, 0, mlNumRec - 1, False)
    Return mlINDEX
    Finally
      moDataLock.ReleaseWriterLock()
    End Try
  End Function

  ''' <summary>
  ''' Cleans records from lStartRec onward with the filter chosen by the global BadTicksFilter
  ''' setting; any other setting leaves records untouched apart from the first-bar check. A start of
  ''' 0 or less means the whole series. Bar 0 has no previous bar to compare with, so it only gets
  ''' the self-contained ValidateBar repair and filtering resumes at 1.
  ''' </summary>
  Private Sub FilterData(ByVal lStartRec As Integer)
    moDataLock.AcquireWriterLock(TIMEOUT)
    Try
      Dim lOriginalNumRec As Integer
      Dim nFilter As VTBase80.enuBadTicksFilter

      lOriginalNumRec = mlNumRec
      If lStartRec <= 0 Then
        lStartRec = 1
        If mlNumRec > 0 Then
          ValidateBar(mafOpen(0), mafHigh(0), mafLow(0), mafClose(0))
        End If
      End If

      nFilter = VTUtility80.modUtilityMain.goGlobals.BadTicksFilter
      Select Case nFilter
        Case VTBase80.enuBadTicksFilter.btfVT
          FilterDataDefault(lStartRec, True)
        Case VTBase80.enuBadTicksFilter.btfDefault
          FilterDataDefault(lStartRec, False)
        Case VTBase80.enuBadTicksFilter.btfOT2008
          FilterDataOT2008(lStartRec)
      End Select

      ' Deletions shift records down and lower mlNumRec without shrinking storage, so the arrays
      ' are trimmed here to the new count and the stale tail past the last valid bar is dropped.
      If mlNumRec <> lOriginalNumRec Then
        ResizeArrays(True, mlNumRec)
      End If
    Finally
      moDataLock.ReleaseWriterLock()
    End Try
  End Sub

  ''' <summary>
  ''' Repairs one bar in place from its own prices. Any price outside 5% to 20 times the bar's
  ''' average becomes the average, then low is pushed down to open, close and high, and high up to
  ''' open, close and low. Example: O 10, H 11, L 9, C 0 gives average 7.5 and band 0.375 to 150, so
  ''' close becomes 7.5, low drops to 7.5 and high stays 11.
  ''' </summary>
  Private Sub ValidateBar(ByRef fOpen As Single, ByRef fHigh As Single, ByRef fLow As Single, ByRef fClose As Single)
    Dim fAvg As Single
    Dim fMin As Single
    Dim fMax As Single

    fAvg = (fOpen + fHigh + fLow + fClose) / 4
    ' An all-zero or self-cancelling bar gives no usable band, so it is left as is.
    If fAvg = 0 Then
      Return
    End If
    ' Taking Min and Max of the two products keeps the band ordered when the average is negative.
    fMin = System.Math.Min(fAvg * 0.05!, fAvg * 20)
    fMax = System.Math.Max(fAvg * 0.05!, fAvg * 20)

    If fOpen < fMin Or fOpen > fMax Then fOpen = fAvg
    If fHigh < fMin Or fHigh > fMax Then fHigh = fAvg
    If fLow < fMin Or fLow > fMax Then fLow = fAvg
    If fClose < fMin Or fClose > fMax Then fClose = fAvg

    If fOpen < fLow Then fLow = fOpen
    If fClose < fLow Then fLow = fClose
    If fHigh < fLow Then fLow = fHigh

    If fOpen > fHigh Then fHigh = fOpen
    If fClose > fHigh Then fHigh = fClose
    If fLow > fHigh Then fHigh = fLow
  End Sub

  ''' <summary>
  ''' Checks each bar against the previous one, which the loop has already corrected. A suspect
  ''' price is only replaced when the next bar's same price lies inside the band, meaning the spike
  ''' is isolated, hence the stop at mlNumRec-2. The band runs from previous low times fMinChange to
  ''' previous high times fMaxChange: 0.5 and 1.5 by default, or 1/50 and 50 for the VT filter on
  ''' non-daily data.
  ''' </summary>
  Private Sub FilterDataDefault(ByVal lStartRec As Integer, ByVal bVT As Boolean)
    Dim bNuke As Boolean
    Dim lIndex As Integer
    Dim fHigh As Single
    Dim fLow As Single
    Dim fMaxChange As Single
    Dim fMinChange As Single
    Dim fOriginalOpen As Single
    Dim fOriginalHigh As Single
    Dim fOriginalLow As Single
    Dim fOriginalClose As Single

    If lStartRec <= 0 Then
      lStartRec = 1
    End If
    ' Example: previous high 100 and low 90 give a default band of 45 to 150; an open of 200
    ' followed by an open of 105 is replaced by the previous close.
    fMaxChange = 1.5
    fMinChange = 1 / 2
    If bVT Then
      If Not (Me.Periodicity = VTBase80.enuPeriodicity.pdDAILY) Then
        fMinChange = 1 / 50
        fMaxChange = 50
      End If
    End If
    For lIndex = lStartRec To (mlNumRec - 2)
      fOriginalOpen = mafOpen(lIndex)
      fOriginalHigh = mafHigh(lIndex)
      fOriginalLow = mafLow(lIndex)
      fOriginalClose = mafClose(lIndex)
      bNuke = False
      fHigh = mafHigh(lIndex - 1) * fMaxChange
      fLow = mafLow(lIndex - 1) * fMinChange
      ' Before the band test, nonzero open and close are clamped into the bar's own high-low
      ' range, and a zero close takes the open.
      If (mafOpen(lIndex) <> 0) And (mafOpen(lIndex) > mafHigh(lIndex)) Then mafOpen(lIndex) = mafHigh(lIndex)
      If (mafOpen(lIndex) <> 0) And (mafOpen(lIndex) < mafLow(lIndex)) Then mafOpen(lIndex) = mafLow(lIndex)
      If (mafClose(lIndex) <> 0) And (mafClose(lIndex) > mafHigh(lIndex)) Then mafClose(lIndex) = mafHigh(lIndex)
      If (mafClose(lIndex) <> 0) Then
        If (mafClose(lIndex) < mafLow(lIndex)) Then
          mafClose(lIndex) = mafLow(lIndex)
        End If
      Else
        mafClose(lIndex) = mafOpen(lIndex)
      End If
      ' The band test only runs when mbFilterBadTicks is set; otherwise the pass just clamps and
      ' rebuilds high and low.
      If mbFilterBadTicks Then
        If (mafOpen(lIndex) > fHigh) Or (mafOpen(lIndex) < fLow) Then
          If (mafOpen(lIndex + 1) < fHigh) And (mafOpen(lIndex + 1) > fLow) Then
            mafOpen(lIndex) = mafClose(lIndex - 1)
            bNuke = True
          End If
        End If
        If (mafHigh(lIndex) > fHigh) Or (mafHigh(lIndex) < fLow) Then
          If (mafHigh(lIndex + 1) < fHigh) And (mafHigh(lIndex + 1) > fLow) Then
            mafHigh(lIndex) = mafHigh(lIndex - 1)
            bNuke = True
          End If
        End If
        If (mafLow(lIndex) > fHigh) Or (mafLow(lIndex) < fLow) Then
          If (mafLow(lIndex + 1) < fHigh) And (mafLow(lIndex + 1) > fLow) Then
            mafLow(lIndex) = mafLow(lIndex - 1)
            bNuke = True
          End If
        End If
        If (mafClose(lIndex) > fHigh) Or (mafClose(lIndex) < fLow) Then
          If (mafClose(lIndex + 1) < fHigh) And (mafClose(lIndex + 1) > fLow) Then
            mafClose(lIndex) = mafOpen(lIndex)
            bNuke = True
          End If
        End If
      End If
      ' High and low are rebuilt as the extremes of all four prices so the bar stays consistent
      ' after any replacement.
      mafHigh(lIndex) = fMax(mafLow(lIndex), fMax(mafClose(lIndex), fMax(mafHigh(lIndex), mafOpen(lIndex))))
      mafLow(lIndex) = fMin(mafLow(lIndex), fMin(mafClose(lIndex), fMin(mafHigh(lIndex), mafOpen(lIndex))))
      ' Only bars with a replaced price or a changed high or low are traced; a clamp that touches
      ' only open or close is not logged.
      If Not (bNuke) Then
        If (mafHigh(lIndex) = fOriginalHigh) Then
          If (mafLow(lIndex) = fOriginalLow) Then
            Continue For
          End If
        End If
      End If
      VTBase80.modOTError.TraceVerbose("{0} {1}/{2}, Possible bad tick on {3}, Original=O:{4} H:{5} L:{6} C:{7}, " _
                                                         & "Corrected=O:{8} H:{9} L:{10} C:{11}", _
                    msSymbol, moPeriod.Periodicity, moPeriod.Compression, madDate(lIndex), fOriginalOpen, fOriginalHigh, fOriginalLow, fOriginalClose, _
                    mafOpen(lIndex), mafHigh(lIndex), mafLow(lIndex), mafClose(lIndex))
    Next lIndex
    ' The last bar doesn't have a previous bar to compare to so just make certain
    ' that the high is the higher of open, high, low, close and that the low is the
    ' lower of open, high, low, close
    If mlNumRec > 0 Then
      ' Same self-repair as in the loop without the band test; bNuke stays False, so a trace only
      ' follows a changed high or low.
      lIndex = mlNumRec - 1
      bNuke = False

      fOriginalOpen = mafOpen(lIndex)
      fOriginalHigh = mafHigh(lIndex)
      fOriginalLow = mafLow(lIndex)
      fOriginalClose = mafClose(lIndex)
      mafHigh(lIndex) = fMax(mafLow(lIndex), fMax(mafClose(lIndex), fMax(mafHigh(lIndex), mafOpen(lIndex))))
      mafLow(lIndex) = fMin(mafLow(lIndex), fMin(mafClose(lIndex), fMin(mafHigh(lIndex), mafOpen(lIndex))))

      If Not (bNuke) Then
        If (mafHigh(lIndex) = fOriginalHigh) Then
          If (mafLow(lIndex) = fOriginalLow) Then
            Exit Sub
          End If
        End If
      End If
      VTBase80.modOTError.TraceVerbose("{0} {1}/{2}, Possible bad tick on {3}, Original=O:{4} H:{5} L:{6} C:{7}, " _
                                                         & "Corrected=O:{8} H:{9} L:{10} C:{11}", _
              msSymbol, moPeriod.Periodicity, moPeriod.Compression, madDate(lIndex), fOriginalOpen, fOriginalHigh, fOriginalLow, fOriginalClose, _
              mafOpen(lIndex), mafHigh(lIndex), mafLow(lIndex), mafClose(lIndex))
    End If
  End Sub
  ''' <summary>
  ''' Works on local copies of the prices, deletes bad records with NukeDay and writes back the
  ''' corrected copies. After a deletion the index is lowered, so the next iteration examines the
  ''' record that slid into the same slot.
  ''' </summary>
  Private Sub FilterDataOT2008(ByVal nStartRec As Integer)
    Dim nIndex As Integer
    Dim fHigh As Single
    Dim fLow As Single
    Dim fOpen As Single
    Dim fClose As Single
    Dim fMaxClose As Single
    Dim fMinClose As Single
    Dim bCheckPeriod As Boolean
    Dim dPrevDate As Date
    Dim nBadPriceCount As Integer

    bCheckPeriod = False
    fMaxClose = 0
    fMinClose = 0

    For nIndex = nStartRec To mlNumRec - 1
      ' The For limit is evaluated once at loop entry, so this test ends the loop once deletions
      ' have lowered mlNumRec.
      If nIndex >= mlNumRec Then Exit For
      ' The basic data cleaning process follows the following steps. Any step may result
      ' in a record being deleted. In this case the process starts again at the same index
      ' (line up in the lines below)

      ' Don't check previous date for the first bar
      fOpen = mafOpen(nIndex)
      fHigh = mafHigh(nIndex)
      fLow = mafLow(nIndex)
      fClose = mafClose(nIndex)
      ' Date.MinValue makes the first record examined pass the date-order test against its
      ' predecessor.
      If nIndex > nStartRec Then
        dPrevDate = madDate(nIndex - 1)
      Else
        dPrevDate = Date.MinValue
      End If

      ' Ignore huge values
      Normalize(fOpen)
      Normalize(fHigh)
      Normalize(fLow)
      Normalize(fClose)

      ' Correct minor problems before the nuking stage
      nBadPriceCount = 0
      If fOpen = 0 Then nBadPriceCount += 1
      If fHigh = 0 Then nBadPriceCount += 1
      If fLow = 0 Then nBadPriceCount += 1
      If fClose = 0 Then nBadPriceCount += 1
      ' Four zero prices remove the record. Two or three keep it only if the close is nonzero,
      ' flattening the bar to the close. A single zero is rebuilt from the other prices.
      If nBadPriceCount = 4 Then
        VTBase80.modOTError.Log("{0} {1}/{2}, Bad data (zero prices) on {3}, record removed. O:{4} H:{5} L:{6} C:{7}", _
              msSymbol, moPeriod.Periodicity, moPeriod.Compression, madDate(nIndex), mafOpen(nIndex), mafHigh(nIndex), mafLow(nIndex), mafClose(nIndex))
        bCheckPeriod = True
        NukeDay(nIndex)
        nIndex -= 1
        Continue For
      Else
        If nBadPriceCount > 1 Then
          If fClose <> 0 Then
            fOpen = fClose
            fHigh = fClose
            fLow = fClose
          Else
            VTBase80.modOTError.Log("{0} {1}/{2}, Bad data (zome zero prices) on {3}, record removed. O:{4} H:{5} L:{6} C:{7}", _
                  msSymbol, moPeriod.Periodicity, moPeriod.Compression, madDate(nIndex), mafOpen(nIndex), mafHigh(nIndex), mafLow(nIndex), mafClose(nIndex))
            bCheckPeriod = True
            NukeDay(nIndex)
            nIndex -= 1
            Continue For
          End If
        ElseIf nBadPriceCount <> 0 Then
          If fOpen = 0 Then
            ' Record 0 has no previous close, so its own close is used.
            If nIndex <> 0 Then
              fOpen = mafClose(nIndex - 1)
            Else
              fOpen = fClose
            End If
            If fOpen > fHigh Then fOpen = fHigh
            If fOpen < fLow Then fOpen = fLow
          ElseIf fHigh = 0 Then
            fHigh = System.Math.Max(System.Math.Max(fOpen, fClose), fLow)
          ElseIf fLow = 0 Then
            fLow = System.Math.Min(System.Math.Min(fOpen, fClose), fHigh)
          ElseIf fClose = 0 Then
            fClose = fOpen
          End If
        End If
        If fOpen <> 0 Then
          If fOpen > fHigh Then fOpen = fHigh
          If fOpen < fLow Then fOpen = fLow
        End If
        If fClose <> 0 Then
          If fClose > fHigh Then fClose = fHigh
          If fClose < fLow Then fClose = fLow
        End If
        ' Log and ignore bad data, such as high does not equal...
        If (fLow > fHigh) OrElse (fHigh < fLow) Then
          VTBase80.modOTError.Log("{0} {1}/{2}, Bad data (bad high-low) on {3}, record removed. O:{4} H:{5} L:{6} C:{7}", _
                msSymbol, moPeriod.Periodicity, moPeriod.Compression, madDate(nIndex), mafOpen(nIndex), mafHigh(nIndex), mafLow(nIndex), mafClose(nIndex))
          bCheckPeriod = True
          NukeDay(nIndex)
          nIndex -= 1
          Continue For
        End If
      End If

      ' Volume and open interest are not in the local copies, so negatives are floored at zero
      ' directly in the arrays.
      If mafVolume(nIndex) < 0 Then mafVolume(nIndex) = 0
      If mafOpenInt(nIndex) < 0 Then mafOpenInt(nIndex) = 0

      ' Check for proper date order
      If (madDate(nIndex) < dPrevDate) OrElse (madDate(nIndex) < #1/1/1900#) Then
        VTBase80.modOTError.Log("{0} {1}/{2}, Bad data (wrong date order) on {3} (Previous bar = {4})", _
              msSymbol, moPeriod.Periodicity, moPeriod.Compression, madDate(nIndex), dPrevDate)
        NukeDay(nIndex)
        nIndex -= 1
        Continue For
      End If

      ' Determine when to redefine the past 50 day high/low. This occurs on the 10th day,
      ' the first day of data, and following any date gap of more than 10 days
      If Not bCheckPeriod AndAlso nIndex > nStartRec Then
        bCheckPeriod = (madDate(nIndex).Subtract(madDate(nIndex - 1)).TotalDays >= 10)
      End If
      ' The band is reset at every index divisible by 10, at the first record and when
      ' bCheckPeriod is set, and kept in between. For a positive close the ceiling is 51 times and
      ' the floor -49 times the close: 20 gives 1020 and -980. For a negative close the formulas
      ' swap so the ceiling stays above the floor: -20 gives 980 and -1020.
      If nIndex Mod 10 = 0 OrElse nIndex = nStartRec OrElse bCheckPeriod Then
        ' We use the close to compare
        ' set max and min 50 trading days away
        If fClose >= 0 Then
          fMaxClose = fClose + (fClose * 50)
          fMinClose = fClose - (fClose * 50)
        Else
          fMinClose = fClose + (fClose * 50)
          fMaxClose = fClose - (fClose * 50)
        End If
        bCheckPeriod = False
      End If
      ' The close price is bounded by fMaxHigh and fMinLow
      If mnSymbolType <> VTBase80.enuSymbolType.stFuture AndAlso mnSymbolType <> VTBase80.enuSymbolType.stFutureOption _
      AndAlso mnSymbolType <> VTBase80.enuSymbolType.stForex Then
        ' Futures, futures options and forex skip this test. For other symbols, a close at or
        ' beyond either bound removes the record, and this removal does not reset the band.
        If fClose >= fMaxClose OrElse fClose <= fMinClose Then
          VTBase80.modOTError.Log("{0} {1}/{2}, Bad data (high percentage change) on {3}, record removed. O:{4} H:{5} L:{6} C:{7}, Ceiling={8}, Floor={9}", _
                msSymbol, moPeriod.Periodicity, moPeriod.Compression, madDate(nIndex), mafOpen(nIndex), mafHigh(nIndex), mafLow(nIndex), mafClose(nIndex), fMaxClose, fMinClose)
          NukeDay(nIndex)
          nIndex -= 1
          Continue For
        End If
      End If

      ' The stored originals are compared with the corrected open, high and low; a change only in
      ' the close is written back without a trace.
      If mafOpen(nIndex) <> fOpen OrElse _
          mafHigh(nIndex) <> fHigh OrElse _
          mafLow(nIndex) <> fLow Then
        VTBase80.modOTError.TraceVerbose("{0} {1}/{2}, Possible bad tick on {3}, Original=O:{4} H:{5} L:{6} C:{7}, " _
                                                           & "Corrected=O:{8} H:{9} L:{10} C:{11}", _
                          msSymbol, moPeriod.Periodicity, moPeriod.Compression, madDate(nIndex), _
                          mafOpen(nIndex), mafHigh(nIndex), mafLow(nIndex), mafClose(nIndex), _
                          fOpen, fHigh, fLow, fClose)
      End If
      ' This write-back is the only place corrected prices reach the arrays.
      mafOpen(nIndex) = fOpen
      mafHigh(nIndex) = fHigh
      mafLow(nIndex) = fLow
      mafClose(nIndex) = fClose
    Next
  End Sub
  ''' <summary>
  ''' Shifts every parallel array down by one from nRec and lowers mlNumRec; the vacated last slot
  ''' keeps stale values until the arrays are resized. It takes no lock of its own, and the calls
  ''' shown here run under FilterData's writer lock.
  ''' </summary>
  Private Sub NukeDay(ByVal nRec As Integer)
    ' Remove the indexed record
    Dim lTemp As Integer

    For lTemp = nRec To mlNumRec - 2
      mafOpen(lTemp) = mafOpen(lTemp + 1)
      mafHigh(lTemp) = mafHigh(lTemp + 1)
      mafLow(lTemp) = mafLow(lTemp + 1)
      mafClose(lTemp) = mafClose(lTemp + 1)
      mafVolume(lTemp) = mafVolume(lTemp + 1)
      madDate(lTemp) = madDate(lTemp + 1)
      If Not moPeriod.TimeBased Then
        madCloseDate(lTemp) = madCloseDate(lTemp + 1)
      End If
      mafOpenInt(lTemp) = mafOpenInt(lTemp + 1)
      malTBO(lTemp) = malTBO(lTemp + 1)
    Next lTemp
    mlNumRec -= 1
  End Sub
  ''' <summary>
  ''' Example: 5E+09 divided by 1E+07 becomes 500, while 1E+20 is still above 1E+07 after the divide
  ''' and becomes 0. Values below -1E+07 are zeroed without dividing.
  ''' </summary>
  Private Sub Normalize(ByRef fPrice As Single)
    If Single.IsNaN(fPrice) OrElse Single.IsInfinity(fPrice) Then
      fPrice = 0
    ElseIf fPrice > 10000000.0! Then
      ' We didn't take the log, just did a simple divide by 10mil until we
      ' hit the mark, then zero'ed off the garbage integer part.
      ' Yahoo was giving us some weird data (1.79E308) for a stock.
      ' Even so, there's no way a market data would be this large 
      fPrice /= 10000000.0!
      If fPrice > 10000000.0! Then
        fPrice = 0
      End If
    ElseIf fPrice < -10000000.0! Then
      fPrice = 0
    End If
  End Sub
  ''' <summary>
  ''' IIf returns Object, which Option Strict Off converts back to Single; on a tie the second
  ''' argument, the same value, is returned.
  ''' </summary>
  Private Function fMax(ByVal fArg1 As Single, ByVal fArg2 As Single) As Single
    fMax = IIf(fArg1 > fArg2, fArg1, fArg2)
  End Function
  Private Function fMin(ByVal fArg1 As Single, ByVal fArg2 As Single) As Single
    fMin = IIf(fArg1 < fArg2, fArg1, fArg2)
  End Function

  ''' <summary>
  ''' Routes one trade into the bar series. Ticks outside the trading session are dropped before the
  ''' lock is taken, unless all sessions are allowed. Time-based periods update the bar matching the
  ''' tick's trade date or start a new one, and tick periods count ticks. Volume, range,
  ''' three-line-break, Renko and point-and-figure periods go to their own processors and return
  ''' before the update-or-create step.
  ''' </summary>
  Private Sub ProcessTick(ByVal dTickTime As Date, ByVal fLast As Single, ByVal fVolume As Single, _
                          ByVal bProcessDP As Boolean, ByVal bHistorical As Boolean, _
                          ByRef nNumBarsAdded As Integer)
    Static mlNewBarTickCounter As Integer
    Dim bUpdateExistingBar As Boolean
    Dim dTradeDate As Date
    Dim fLastHigh As Single     ' High of last (completed) bar
    Dim fLastLow As Single      ' Low of last (completed) bar
    Dim fLastClose As Single    ' Last close in the last (completed) bar

    If moTradePeriodPC.AllSessions = False Then
      If moTradePeriodPC.InSession(dTickTime) = False Then
        Exit Sub
      End If
    End If


    moDataLock.AcquireWriterLock(TIMEOUT)
    Try

      ' The series is marked changed before the out-of-order check, so even a tick dropped below
      ' sets mbDirty.
      mbDirty = True
      ' Get the current trade date based on the trade time and the trade period
      If VTUtility80.CPeriod.IsTimeBased(moPeriod.Periodicity) Then
        dTradeDate = moTradePeriodPC.MakeTradeDate(dTickTime)
      Else
        dTradeDate = dTickTime
      End If
      If mlNumRec > 0 Then
        If Not bHistorical Then
          ' Ignore out of order ticks since real time collector is generally non-monotonic - TimeNStat will never get out of order ticks
          If dTradeDate < madDate(mlNumRec - 1) Then Exit Sub
        End If
      End If

      ' Figure out if this tick falls in an existing bar or a new bar
      If VTUtility80.CPeriod.IsTimeBased(moPeriod.Periodicity) Then
        Dim nIndex As Integer

        ' The non-exact search returns the matching bar, the last earlier bar, or -1. Only a match
        ' passes the test below, and a match found through the half-second tolerance passes only
        ' if the tick is not later than the stored date. Any other trade date starts a new bar.
        nIndex = FindDate(madDate, dTradeDate)
        If nIndex >= 0 Then
          If dTradeDate <= madDate(nIndex) Then
            bUpdateExistingBar = True
          End If
        End If
      Else
        ' For calculated periods on a non-tick base, real-time ticks first go to a base-period
        ' compressor, and processing continues only when it reports a new base bar. fLastClose,
        ' fLastHigh and fLastLow are only given values through this call and are zero otherwise.
        If moPeriod.Calculated AndAlso Not bHistorical AndAlso moPeriod.BasePeriodicity <> VTBase80.enuPeriodicity.pdTICK Then
          If Not NewBarInBasePC(dTradeDate, fLastClose, fLastHigh, fLastLow, fLast, fVolume) Then
            Exit Sub    ' A base period compressor didn't detect a new bar so neither do we
          End If
        End If
        Select Case moPeriod.Periodicity
          Case VTBase80.enuPeriodicity.pdTICK
            ' This allows compression factors that aren't an even multiple
            ' to work correctly without any special processing.
            bUpdateExistingBar = (mlNewBarTickCounter > 0)
            mlNewBarTickCounter = (mlNewBarTickCounter + 1) Mod moPeriod.Compression
          Case VTBase80.enuPeriodicity.pdVOLUME
            ProcessTickVolume(dTradeDate, fLast, fVolume, bProcessDP, nNumBarsAdded)
            Exit Sub
          Case VTBase80.enuPeriodicity.pdRANGE
            ' On a completed base bar in real time with mbUseOHLCForNTB, its close is replayed as
            ' a tick, then low before high if the new price rose above that close, or high before
            ' low otherwise, and finally the new price. Each later call is stamped nNumBarsAdded+1
            ' milliseconds after the trade date, so the stamp moves later as bars are added.
            If Not bHistorical AndAlso moPeriod.BasePeriodicity <> VTBase80.enuPeriodicity.pdTICK Then
              If (fLast > fLastClose) Then
                If (mbUseOHLCForNTB) Then
                  ProcessTickRange(dTradeDate, fLastClose, fVolume, bProcessDP, nNumBarsAdded)
                  ProcessTickRange(dTradeDate.AddMilliseconds(nNumBarsAdded + 1), fLastLow, fVolume, bProcessDP, nNumBarsAdded)
                  ProcessTickRange(dTradeDate.AddMilliseconds(nNumBarsAdded + 1), fLastHigh, fVolume, bProcessDP, nNumBarsAdded)
                End If
              Else
                If (mbUseOHLCForNTB) Then
                  ProcessTickRange(dTradeDate, fLastClose, fVolume, bProcessDP, nNumBarsAdded)
                  ProcessTickRange(dTradeDate.AddMilliseconds(nNumBarsAdded + 1), fLastHigh, fVolume, bProcessDP, nNumBarsAdded)
                  ProcessTickRange(dTradeDate.AddMilliseconds(nNumBarsAdded + 1), fLastLow, fVolume, bProcessDP, nNumBarsAdded)
                End If
              End If
              ProcessTickRange(dTradeDate.AddMilliseconds(nNumBarsAdded + 1), fLast, fVolume, bProcessDP, nNumBarsAdded)
            Else
              ProcessTickRange(dTradeDate, fLast, fVolume, bProcessDP, nNumBarsAdded)
            End If
            Exit Sub
          Case VTBase80.enuPeriodicity.pdTHREELINEBREAK
            ProcessTickThreeLineBreak(dTradeDate, fLast, fVolume, bProcessDP, nNumBarsAdded)
            Exit Sub
          Case VTBase80.enuPeriodicity.pdRENKO
            ' Renko bars use the same replay order as range bars.
            If Not bHistorical AndAlso moPeriod.BasePeriodicity <> VTBase80.enuPeriodicity.pdTICK Then
              If (fLast > fLastClose) Then
                If (mbUseOHLCForNTB) Then
                  ProcessTickRenko(dTradeDate, fLastClose, fVolume, bProcessDP, nNumBarsAdded)
                  ProcessTickRenko(dTradeDate.AddMilliseconds(nNumBarsAdded + 1), fLastLow, fVolume, bProcessDP, nNumBarsAdded)
                  ProcessTickRenko(dTradeDate.AddMilliseconds(nNumBarsAdded + 1), fLastHigh, fVolume, bProcessDP, nNumBarsAdded)
                End If
              Else
                If (mbUseOHLCForNTB) Then
                  ProcessTickRenko(dTradeDate, fLastClose, fVolume, bProcessDP, nNumBarsAdded)
                  ProcessTickRenko(dTradeDate.AddMilliseconds(nNumBarsAdded + 1), fLastHigh, fVolume, bProcessDP, nNumBarsAdded)
                  ProcessTickRenko(dTradeDate.AddMilliseconds(nNumBarsAdded + 1), fLastLow, fVolume, bProcessDP, nNumBarsAdded)
                End If
              End If
              ProcessTickRenko(dTradeDate.AddMilliseconds(nNumBarsAdded + 1), fLast, fVolume, bProcessDP, nNumBarsAdded)
            Else
              ProcessTickRenko(dTradeDate, fLast, fVolume, bProcessDP, nNumBarsAdded)
            End If
            Exit Sub
          Case VTBase80.enuPeriodicity.pdPOINTANDFIGURE
            ' Point-and-figure uses the same replay order as range bars.
            If Not bHistorical AndAlso moPeriod.BasePeriodicity <> VTBase80.enuPeriodicity.pdTICK Then
              If (fLast > fLastClose) Then
                If (mbUseOHLCForNTB) Then
                  ProcessTickPointAndFigure(dTradeDate, fLastClose, fVolume, bProcessDP, nNumBarsAdded)
                  ProcessTickPointAndFigure(dTradeDate.AddMilliseconds(nNumBarsAdded + 1), fLastLow, fVolume, bProcessDP, nNumBarsAdded)
                  ProcessTickPointAndFigure(dTradeDate.AddMilliseconds(nNumBarsAdded + 1), fLastHigh, fVolume, bProcessDP, nNumBarsAdded)
                End If
              Else
                If (mbUseOHLCForNTB) Then
                  ProcessTickPointAndFigure(dTradeDate, fLastClose, fVolume, bProcessDP, nNumBarsAdded)
                  ProcessTickPointAndFigure(dTradeDate.AddMilliseconds(nNumBarsAdded + 1), fLastHigh, fVolume, bProcessDP, nNumBarsAdded)
                  ProcessTickPointAndFigure(dTradeDate.AddMilliseconds(nNumBarsAdded + 1), fLastLow, fVolume, bProcessDP, nNumBarsAdded)
                End If
              End If
              ProcessTickPointAndFigure(dTradeDate.AddMilliseconds(nNumBarsAdded + 1), fLast, fVolume, bProcessDP, nNumBarsAdded)
            Else
              ProcessTickPointAndFigure(dTradeDate, fLast, fVolume, bProcessDP, nNumBarsAdded)
            End If
            Exit Sub
        End Select
      End If

      ' Reached by time-based and tick periods, and by any periodicity the Select above does not
      ' handle, which always creates a new bar.
      If bUpdateExistingBar Then
        UpdateExistingBar(dTradeDate, fLast, fVolume)
      Else
        CreateNewBar(fLast, fVolume, dTradeDate, bProcessDP, nNumBarsAdded)
      End If
    Finally
      moDataLock.ReleaseWriterLock()
    End Try
  End Sub

End Class
