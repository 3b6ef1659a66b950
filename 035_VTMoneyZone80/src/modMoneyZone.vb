''' <summary>
''' The computations of the Money Zone plug-ins (this library's and Money Zone Two's). A profile
''' spreads the volume of each bar of a window evenly over the price levels (increments) between
''' its low and high; its value line is the level with the most volume (of equal ones, the nearest
''' the middle), and its money zone the levels around the value line that hold 70% of the volume.
''' The window is a number of periods (sessions for intraday data, bars for end-of-day data, or
''' weeks, months, quarters with a boundary), counted by the lookback.
''' </summary>
Public Module modMoneyZone

    Public Enum enuZoneOutput
        MoneyZone
        ValueLine
        VolumeAtPrice
    End Enum

    Private Const VALUE_AREA_PERCENT As Double = 70
    Private Const EPSILON As Double = 0.000001

    ''' <summary>
    ''' Computes the output for each record from nStartRec on (earlier records stay 0). A developing
    ''' output is the profile of the record's own period up to the record, with the complete periods
    ''' before it when the lookback is more than 1; otherwise the profile of the lookback's complete
    ''' periods before the record's period, given only in the last nPeriodsShown periods. The money
    ''' zone comes back as upper and lower, the other outputs in both. bGapsExist tells whether a
    ''' money zone holds a level with no volume. False when no price increment follows from the
    ''' size and unit (or an error occurred).
    ''' </summary>
    Public Function ComputeZones(ByVal oDP As CNSDPBase, ByVal nOutput As enuZoneOutput, ByVal bDeveloping As Boolean, _
                                 ByVal fSize As Single, ByVal nUnit As enuMoneyZoneUnit, _
                                 ByVal nLookbackEOD As Integer, ByVal nLookbackRT As Integer, _
                                 ByVal nBoundary As enuMoneyZoneBoundaries, ByVal nPeriodsShown As Integer, _
                                 ByVal nStartRec As Integer, _
                                 ByRef afUpper() As Single, ByRef afLower() As Single, ByRef bGapsExist As Boolean) As Boolean
        Dim sNativeExceptionInfo As String = String.Empty

        Try
            Dim nNumRec As Integer = oDP.NumRec
            Dim afHigh() As Single = oDP.ArrHigh()
            Dim afLow() As Single = oDP.ArrLow()
            Dim afClose() As Single = oDP.ArrClose()
            Dim afVolume() As Single = oDP.ArrVolume()
            Dim adDate() As Date = oDP.ArrDate()
            Dim bIntraday As Boolean = oDP.Periodicity < enuPeriodicity.enuPeriodDaily
            Dim nLookback As Integer = If(bIntraday, nLookbackRT, nLookbackEOD)
            Dim anPeriod(nNumRec - 1) As Integer
            Dim anFirstRec As New List(Of Integer)
            Dim nKey As Long
            Dim nLastKey As Long
            Dim i As Integer

            ' The period of each record, and the first record of each period
            For i = 0 To nNumRec - 1
                nKey = PeriodKey(adDate(i), i, bIntraday, nBoundary)
                If i = 0 OrElse nKey <> nLastKey Then anFirstRec.Add(i)
                anPeriod(i) = anFirstRec.Count - 1
                nLastKey = nKey
            Next i
            Dim nNumPeriods As Integer = anFirstRec.Count

            ReDim afUpper(nNumRec - 1)
            ReDim afLower(nNumRec - 1)
            bGapsExist = False

            Dim nFrom As Integer
            Dim nTo As Integer
            Dim nLastFrom As Integer = -1
            Dim nLastTo As Integer = -1
            Dim dLow As Double
            Dim dIncrement As Double
            Dim adVolume() As Double = Nothing
            Dim nValueLine As Integer
            Dim nZoneLow As Integer
            Dim nZoneHigh As Integer
            Dim nLevel As Integer

            For i = nStartRec To nNumRec - 1
                If bDeveloping Then
                    If anPeriod(i) - nLookback + 1 < 0 Then Continue For
                    nFrom = anFirstRec(anPeriod(i) - nLookback + 1)
                    nTo = i
                Else
                    If anPeriod(i) - nLookback < 0 OrElse anPeriod(i) < nNumPeriods - nPeriodsShown Then Continue For
                    nFrom = anFirstRec(anPeriod(i) - nLookback)
                    nTo = anFirstRec(anPeriod(i)) - 1
                End If

                If nFrom <> nLastFrom OrElse nTo <> nLastTo Then
                    If Not BuildProfile(afHigh, afLow, afVolume, nFrom, nTo, fSize, nUnit, oDP.TickSize, dLow, dIncrement, adVolume) Then Return False
                    FindZone(adVolume, nValueLine, nZoneLow, nZoneHigh)
                    For nLevel = nZoneLow To nZoneHigh
                        If adVolume(nLevel) = 0 Then bGapsExist = True
                    Next nLevel
                    nLastFrom = nFrom
                    nLastTo = nTo
                End If

                Select Case nOutput
                    Case enuZoneOutput.MoneyZone
                        afUpper(i) = CSng(dLow + nZoneHigh * dIncrement)
                        afLower(i) = CSng(dLow + nZoneLow * dIncrement)
                    Case enuZoneOutput.ValueLine
                        afUpper(i) = CSng(dLow + nValueLine * dIncrement)
                        afLower(i) = afUpper(i)
                    Case enuZoneOutput.VolumeAtPrice
                        ' The profile's volume at the level of the record's close (0 outside it)
                        nLevel = CInt(Math.Floor((afClose(i) - dLow) / dIncrement + EPSILON))
                        If nLevel >= 0 AndAlso nLevel < adVolume.Length Then afUpper(i) = CSng(adVolume(nLevel))
                        afLower(i) = afUpper(i)
                End Select
            Next i

            Return True

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeExceptionInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeExceptionInfo, False)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Records of one period share a key: the record itself for end-of-day data (each bar is a
    ''' session), the day for intraday data, or the week (from Monday), month or quarter.
    ''' </summary>
    Private Function PeriodKey(ByVal dDate As Date, ByVal nRec As Integer, ByVal bIntraday As Boolean, ByVal nBoundary As enuMoneyZoneBoundaries) As Long
        Select Case nBoundary
            Case enuMoneyZoneBoundaries.enuWeekly
                Return dDate.Date.AddDays(-((CInt(dDate.DayOfWeek) + 6) Mod 7)).Ticks
            Case enuMoneyZoneBoundaries.enuMonthly
                Return dDate.Year * 12 + dDate.Month
            Case enuMoneyZoneBoundaries.enuQuartly
                Return dDate.Year * 4 + (dDate.Month - 1) \ 3
            Case Else
                Return If(bIntraday, dDate.Date.Ticks, nRec)
        End Select
    End Function

    ''' <summary>
    ''' The volume at each price level from the window's low (dLow) up by dIncrement: ticks or points
    ''' per increment times the size, or the window's range cut into size increments (one tick when
    ''' no unit is given).
    ''' </summary>
    Private Function BuildProfile(ByVal afHigh() As Single, ByVal afLow() As Single, ByVal afVolume() As Single, _
                                  ByVal nFrom As Integer, ByVal nTo As Integer, _
                                  ByVal fSize As Single, ByVal nUnit As enuMoneyZoneUnit, ByVal dTickSize As Double, _
                                  ByRef dLow As Double, ByRef dIncrement As Double, ByRef adVolume() As Double) As Boolean
        Dim dHigh As Double = afHigh(nFrom)
        Dim nRec As Integer
        Dim nLevel As Integer
        Dim nLevelLow As Integer
        Dim nLevelHigh As Integer

        dLow = afLow(nFrom)
        For nRec = nFrom To nTo
            dHigh = Math.Max(dHigh, afHigh(nRec))
            dLow = Math.Min(dLow, afLow(nRec))
        Next nRec

        Select Case nUnit
            Case enuMoneyZoneUnit.enuMoneyZoneUnitTicksPerIncrement
                dIncrement = fSize * dTickSize
            Case enuMoneyZoneUnit.enuMoneyZoneUnitPointsPerIncrement
                dIncrement = fSize
            Case enuMoneyZoneUnit.enuMoneyZoneUnitIncrements
                dIncrement = If(dHigh > dLow, (dHigh - dLow) / fSize, 1)
            Case Else
                dIncrement = dTickSize
        End Select
        If Not (dIncrement > 0) Then Return False

        ReDim adVolume(CInt(Math.Floor((dHigh - dLow) / dIncrement + EPSILON)))
        For nRec = nFrom To nTo
            nLevelLow = CInt(Math.Floor((afLow(nRec) - dLow) / dIncrement + EPSILON))
            nLevelHigh = Math.Min(CInt(Math.Floor((afHigh(nRec) - dLow) / dIncrement + EPSILON)), adVolume.Length - 1)
            For nLevel = nLevelLow To nLevelHigh
                adVolume(nLevel) += afVolume(nRec) / (nLevelHigh - nLevelLow + 1)
            Next nLevel
        Next nRec
        Return True
    End Function

    ''' <summary>
    ''' The value line's level, and the money zone grown from it a level at a time towards the side
    ''' with more volume (up on a tie) until it holds 70% of the volume.
    ''' </summary>
    Private Sub FindZone(ByVal adVolume() As Double, ByRef nValueLine As Integer, ByRef nZoneLow As Integer, ByRef nZoneHigh As Integer)
        Dim dMiddle As Double = (adVolume.Length - 1) / 2
        Dim dTotal As Double
        Dim dInZone As Double
        Dim dAbove As Double
        Dim dBelow As Double
        Dim nLevel As Integer

        nValueLine = 0
        For nLevel = 0 To adVolume.Length - 1
            dTotal += adVolume(nLevel)
            If adVolume(nLevel) > adVolume(nValueLine) OrElse _
               (adVolume(nLevel) = adVolume(nValueLine) AndAlso Math.Abs(nLevel - dMiddle) < Math.Abs(nValueLine - dMiddle)) Then
                nValueLine = nLevel
            End If
        Next nLevel

        nZoneLow = nValueLine
        nZoneHigh = nValueLine
        dInZone = adVolume(nValueLine)
        Do While dInZone < dTotal * VALUE_AREA_PERCENT / 100
            dAbove = If(nZoneHigh + 1 < adVolume.Length, adVolume(nZoneHigh + 1), -1)
            dBelow = If(nZoneLow > 0, adVolume(nZoneLow - 1), -1)
            If dAbove >= dBelow Then
                nZoneHigh += 1
                dInZone += dAbove
            Else
                nZoneLow -= 1
                dInZone += dBelow
            End If
        Loop
    End Sub

End Module
