' Builds two kinds of derived price series as new CDP objects and exposes the pair data that one
' of them keeps. CreateSpreadDP aligns two series on their shared dates and combines each matched
' pair of bars with a weighted operator. CreateCCDP stitches a list of contract series into one
' continuous series, optionally shifting history by the price gap at each roll. Both factories
' reject periodicities other than daily or weekly, size the result with SetNumRec, write dates and
' prices by index, and finish with ProcessDP. A spread stores its source series, weights, operator
' and a ratio array, which the Pair* and PriceRatio properties read back; an exception passed by
' FilterNativeException is logged and the factory returns Nothing.
Imports System.Runtime.InteropServices
Imports VTBase80
Imports VTUtility80

Partial Public Class CDP
    Inherits COTDPBase
    Implements IDisposable



    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    'Class members

    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ' All the private  members for Pair Trading
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    'Both members are either NOTHING or Initialized

#Region "Class Methods"


    ''' <summary>
    ''' Works in three passes: a forward scan finds the first common date, a backward scan finds the
    ''' last common date, and a lockstep walk writes one spread bar per matched date pair. It
    ''' returns Nothing on an unsupported or mismatched periodicity, an empty input, or when the two
    ''' series share no date.
    ''' </summary>
    Shared Function CreateSpreadDP( _
        ByVal oDP1 As IOTDP, _
        ByVal oDP2 As IOTDP, _
        ByVal sSymbol As String, _
        ByVal nSymbolType As enuSymbolType, _
        ByVal nPeriod As enuPeriodicity, _
        ByVal nOperator As Integer, _
        ByVal fWeight1 As Single, _
        ByVal fWeight2 As Single, _
        ByVal oDPMgr As IOTDPMgr) As IOTDP

        ' FilterNativeException fills this with native stack text so the log in the Catch can
        ' include it.
        Dim sNativeCallStack As String = String.Empty

        Try

            Dim oSpread As CDP
            Dim nRecA As Integer = 0
            Dim nStartRecB As Integer = 0
            Dim nRecB As Integer = 0
            Dim nEndRecB As Integer = 0
            Dim nEndSPrec As Integer = 0
            Dim nStartSPrec As Integer = 0
            Dim dStartDate As Date
            Dim dEndDate As Date
            Dim afRatios() As Single
            Dim anPostfix() As Integer
            Dim fNewOpen As Single
            Dim fNEwClose As Single
            Dim fNewHigh As Single
            Dim fNewLow As Single
            Dim nCurrectCountSPrec As Integer = 0 ' CurrectCount of records added to the spread.
            Dim sLog As String = ""
            Dim fw As IO.StreamWriter = Nothing
            Dim bOK As Boolean
            Dim dTickSize As Double = 0.0#

            anPostfix = Nothing

            'Abort if unsupported or mismatched periodicity.
            If ((nPeriod <> enuPeriodicity.nptDAILY) AndAlso _
                (nPeriod <> enuPeriodicity.nptWEEKLY)) Then
                Return Nothing
            End If

            'At least one datapoint is required.
            If oDP1.NumRec < 1 OrElse _
                oDP2.NumRec < 1 Then
                Return Nothing
            End If

            ' Both inputs must already be at the requested periodicity, since bars are matched by
            ' exact date and never resampled here.
            If oDP1.Periodicity <> nPeriod OrElse _
                oDP2.Periodicity <> nPeriod Then
                Return Nothing
            End If

            ' The first input's tick size is carried over only for price-level symbols; any other
            ' type leaves the spread's tick size at 0.
            If oDP1.SymbolType = enuSymbolType.nsyPRICELEVEL Then
                dTickSize = oDP1.TickSize
            End If


            ' The overlap window runs from the later of the two first dates to the earlier of the
            ' two last dates. For example, if one series covers day 1 to day 30 and the other
            ' covers day 5 to day 25, the window is day 5 to day 25.
            dStartDate = TIIf(oDP1.Date(0) > oDP2.Date(0), oDP1.Date(0), oDP2.Date(0))
            dEndDate = TIIf(oDP1.Date(oDP1.NumRec - 1) < oDP2.Date(oDP2.NumRec - 1), oDP1.Date(oDP1.NumRec - 1), oDP2.Date(oDP2.NumRec - 1))
            oSpread = New CDP

            ' Country, exchange, compression and trade period all come from the first input; the
            ' second input contributes only prices and volume.
            oSpread.Initialize(sSymbol, oDP1.Country, oDP1.Exchange, nSymbolType, dTickSize, New CPeriod(nPeriod, oDP1.Compression), oDP1.TradePeriodPC, oDPMgr, Nothing, Nothing, True)

            ' With this flag off, PairWeight1 and PairWeight2 return the stored weights rather
            ' than values taken from the ratio array.
            oSpread.IsPairTrader = False 'Being painstakingly explicit.


            'Get the start/end date offsets.
            While nRecA < oDP1.NumRec AndAlso _
                nRecB < oDP2.NumRec AndAlso _
                oDP1.Date(nRecA) <> oDP2.Date(nRecB)

                ' Advances whichever index sits on the earlier date until both dates match. If
                ' series 1 has days 1, 2, 3 and series 2 has days 2, 3, nRecA moves to 1 while
                ' nRecB stays at 0.
                If oDP1.Date(nRecA) < oDP2.Date(nRecB) Then
                    nRecA += 1
                Else
                    nRecB += 1
                End If

            End While

            ' The first matched pair becomes the start offsets; every later index in both series
            ' is measured from these.
            If oDP1.Date(nRecA) = oDP2.Date(nRecB) Then
                nStartSPrec = nRecA
                nStartRecB = nRecB
            Else
                Return Nothing
            End If

            ' The backward scan starts at each series' last record and may not step below the
            ' start offsets found above.
            nRecA = oDP1.NumRec - 1
            nRecB = oDP2.NumRec - 1

            While nRecA >= 0 AndAlso _
                nRecA >= nStartSPrec AndAlso _
                nRecB >= 0 AndAlso _
                nRecB >= nStartRecB AndAlso _
                oDP1.Date(nRecA) <> oDP2.Date(nRecB)

                ' Steps back whichever index sits on the later date, mirroring the forward scan.
                If oDP1.Date(nRecA) > oDP2.Date(nRecB) Then
                    nRecA -= 1
                Else
                    nRecB -= 1
                End If

            End While


            ' An end pair counts only if the dates match and both indexes are still at or after
            ' their start offsets; otherwise the series have no usable common range.
            If (oDP1.Date(nRecA) = oDP2.Date(nRecB)) AndAlso _
                nRecA >= nStartSPrec AndAlso _
                nRecB >= nStartRecB Then
                nEndSPrec = nRecA
                nEndRecB = nRecB
            Else
                Return Nothing
            End If

            ' The record count is the smaller index span plus one, because a series with extra
            ' unmatched bars between the ends has the longer span. For example, spans 5..14 and
            ' 0..11 give Min(9, 11) + 1 = 10 records.
            oSpread.SetNumRec(Math.Min(nEndRecB - nStartRecB, nEndSPrec - nStartSPrec) + 1)

            ' Guards against an empty spread before any record is written.
            If oSpread.NumRec <= 0 Then
                Return Nothing
            End If

            ' Records how the spread was formed, so later readers of SpreadOperation know which
            ' operator produced the prices.
            oSpread.SpreadOperation = CType(nOperator, enuSpreadOperation)

            'Set up the spread.
            nRecA = nStartSPrec ' start counter for origin datapoint 1
            ' Each pass writes the bar at nCurrectCountSPrec and then advances both source indexes
            ' by one; the loop stops at the end offsets or once NumRec bars are written.
            nRecB = nStartRecB ' start counter for origin datapoint 2
            While (nRecA >= 0 AndAlso _
                nRecB >= 0) AndAlso _
                nRecA <= nEndSPrec AndAlso _
                nRecB <= nEndRecB AndAlso _
                (nCurrectCountSPrec < oSpread.NumRec)


                ' When the dates diverge, the index on the earlier date moves forward until it
                ' reaches or passes the other date, so a bar that exists in only one series is
                ' skipped. If series 1 is on day 5 and series 2 has jumped to day 6, nRecA moves
                ' to day 6.
                If (oDP1.Date(nRecA) <> oDP2.Date(nRecB)) Then
                    'Downsample the datapoint with the higher periodicity.
                    'Note that equality should not get this far.
                    If (oDP1.Date(nRecA) < oDP2.Date(nRecB)) Then
                        'Find datapoint 1's residence.

                        While (oDP1.Date(nRecA) < oDP2.Date(nRecB))
                            ' Stops the catch-up once series 1 passes its end offset.
                            If (nRecA > nEndSPrec) Then
                                Exit While
                            End If
                            nRecA = nRecA + 1
                        End While
                    Else
                        'Find datapoint 2's residence.
                        While oDP1.Date(nRecA) > oDP2.Date(nRecB) AndAlso nRecB <= nEndRecB
                            ' Catch-up for series 2 is likewise bounded by its end offset.
                            nRecB = nRecB + 1
                        End While
                    End If

                End If


                ' The operator chooses both the formula and whose date labels the bar: add,
                ' subtract, multiply and divide put series 1 first and use its date, while the
                ' inverse variants put series 2 first and use its date. For example, subtracting a
                ' close of 20 with weight 2 from a close of 50 with weight 1 gives 50 - 40 = 10.
                Select Case nOperator

                    Case enuSpreadOperation.nsoAdd

                        ' This guard stops a write past the allocated record count, even if the
                        ' catch-up above has moved the indexes.
                        If (nCurrectCountSPrec < oSpread.NumRec) Then
                            oSpread.SetDate(nCurrectCountSPrec, oDP1.ArrDate(nRecA))
                            fNewOpen = oDP1.Open(nRecA) * fWeight1 + oDP2.Open(nRecB) * fWeight2
                            fNEwClose = oDP1.Close(nRecA) * fWeight1 + oDP2.Close(nRecB) * fWeight2
                        End If

                    Case enuSpreadOperation.nsoSubtract

                        If (nCurrectCountSPrec < oSpread.NumRec) Then
                            oSpread.SetDate(nCurrectCountSPrec, oDP1.Date(nRecA))
                            fNewOpen = oDP1.Open(nRecA) * fWeight1 - oDP2.Open(nRecB) * fWeight2
                            fNEwClose = oDP1.Close(nRecA) * fWeight1 - oDP2.Close(nRecB) * fWeight2
                        End If

                    ' Reverses the operands of a subtraction: with the same numbers as above, the
                    ' result is 40 - 50 = -10.
                    Case enuSpreadOperation.nsoInverseSubtract

                        If (nCurrectCountSPrec < oSpread.NumRec) Then
                            oSpread.SetDate(nCurrectCountSPrec, oDP2.ArrDate(nRecB))
                            fNewOpen = oDP2.Open(nRecB) * fWeight2 - oDP1.Open(nRecA) * fWeight1
                            fNEwClose = oDP2.Close(nRecB) * fWeight2 - oDP1.Close(nRecA) * fWeight1
                        End If

                    Case enuSpreadOperation.nsoMultiply

                        If (nCurrectCountSPrec < oSpread.NumRec) Then
                            oSpread.SetDate(nCurrectCountSPrec, oDP1.ArrDate(nRecA))
                            fNewOpen = oDP1.Open(nRecA) * fWeight1 * oDP2.Open(nRecB) * fWeight2
                            fNEwClose = oDP1.Close(nRecA) * fWeight1 * oDP2.Close(nRecB) * fWeight2
                        End If

                    Case enuSpreadOperation.nsoDivide

                        If (nCurrectCountSPrec < oSpread.NumRec) Then
                            oSpread.SetDate(nCurrectCountSPrec, oDP1.ArrDate(nRecA))
                            fNewOpen = oDP1.Open(nRecA) * fWeight1 / oDP2.Open(nRecB) * fWeight2
                            fNEwClose = oDP1.Close(nRecA) * fWeight1 / oDP2.Close(nRecB) * fWeight2
                        End If

                    Case enuSpreadOperation.nsoInverseDivide

                        If (nCurrectCountSPrec < oSpread.NumRec) Then
                            oSpread.SetDate(nCurrectCountSPrec, oDP2.ArrDate(nRecB))
                            fNewOpen = oDP2.Open(nRecB) * fWeight2 / oDP1.Open(nRecA) * fWeight1
                            fNEwClose = oDP2.Close(nRecB) * fWeight2 / oDP1.Close(nRecA) * fWeight1
                        End If

                End Select

                ' The spread's volume is the mean of the two volumes; for example, 100 and 300
                ' give 200.
                Dim fNewVolume As Single = (oDP1.Volume(nRecA) + oDP2.Volume(nRecB)) / 2

                ' Only open and close are combined from the inputs, so high and low are simply the
                ' larger and smaller of those two. An open of 10 and a close of 12 give a high of
                ' 12 and a low of 10, and open interest is written as 0.
                fNewHigh = Math.Max(fNewOpen, fNEwClose)
                fNewLow = Math.Min(fNewOpen, fNEwClose)
                oSpread.SetPrice(nCurrectCountSPrec, _
                    fNewOpen, _
                    fNewHigh, _
                    fNewLow, _
                    fNEwClose, _
                    fNewVolume, _
                    0.0F)

                ' All three counters move together, so the next pass compares the next bar of each
                ' series.
                nCurrectCountSPrec += 1
                nRecA += 1
                nRecB += 1

            End While

            bOK = True

            ' These are the weights PairWeight1 and PairWeight2 return while IsPairTrader is
            ' False.
            oSpread.RightEdgePairWeight1 = fWeight1 'RIGHT EDGE PAIR WEIGHT
            oSpread.RightEdgePairWeight2 = fWeight2 'RIGHT EDGE PAIR WEIGHT

            ' These become the sources that PairPrice1 and PairPrice2 search by date.
            oSpread.PairDP1 = oDP1.Copy
            oSpread.PairDP2 = oDP2.Copy

            ' The ratio array gets one slot per spread record, all 0, so PriceRatio and the
            ' pair-trader weights can index it by record number.
            ReDim afRatios(oSpread.NumRec - 1)
            oSpread.SetArrPairRatio(afRatios)

            'Ensure correct spread calculation.
            oSpread.ProcessDP(True, True, 0, False)

            Return oSpread

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeCallStack) 'For catching stack overflows

            ' After logging, control falls out of the function, so the caller receives Nothing.
            LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sNativeCallStack, False)

        End Try

    End Function

    'VB 6 Compatible creation function.
    'Not designed to be used by C#
    Public Function CreateCCDPVB60( _
            ByVal sSymbol As String, _
            ByVal nSymbolType As enuSymbolType, _
            ByVal oTP As VTBase80.INSTradePeriodPC, _
            ByVal nPeriod As enuPeriodicity, _
            ByRef atContracts() As TypeCCSymbol, _
            ByVal nMethod As Integer, _
            ByVal oDPMgr As IOTDPMgr _
            ) As IOTDP

        ' Forwards every argument unchanged to the shared CreateCCDP and returns its result, or
        ' Nothing after a logged exception. CreateCCDP takes the array ByVal, so it cannot replace
        ' the caller's array reference.
        Dim sNativeCallStack As String = String.Empty

        Try

            Return CreateCCDP( _
                sSymbol, _
                nSymbolType, _
                oTP, _
                nPeriod, _
                atContracts, _
                nMethod, _
                oDPMgr)

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeCallStack)

            LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sNativeCallStack, False)

        End Try


    End Function

    ''' <summary>
    ''' Walks the contracts in array order. Each contract contributes its records dated up to its
    ''' fnDate and strictly later than the last date already written. A nonzero nMethod computes the
    ''' price gap to the next contract at each roll, and nMethod 1 adds that gap to all history
    ''' written so far.
    ''' </summary>
    Public Shared Function CreateCCDP( _
            ByVal sSymbol As String, _
            ByVal nSymbolType As enuSymbolType, _
            ByVal oTP As VTBase80.INSTradePeriodPC, _
            ByVal nPeriod As enuPeriodicity, _
            ByVal atContracts() As TypeCCSymbol, _
            ByVal nMethod As Integer, _
            ByVal oDPMgr As IOTDPMgr _
            ) As IOTDP

        ' PURPOSE: Return a continuious DP containing
        '  data from contracts, ordered by decreasing
        '  expiration date.

        Dim sNativeCallStack As String = String.Empty

        Try

            Dim oDP As CDP
            Dim nNumContracts As Integer
            Dim ix As Integer
            Dim nNumDPRec As Integer
            Dim iy As Integer
            Dim dLowDate As Date
            Dim fRoll As Single

            ' This default is the result if the function falls through after a logged exception.
            CreateCCDP = Nothing

            Dim nContractCounter As Integer = 0
            oDP = New CDP

            'Abort if unsupported periodicity.
            If ((nPeriod <> enuPeriodicity.nptDAILY) AndAlso _
                (nPeriod <> enuPeriodicity.nptWEEKLY)) Then
                Return Nothing
            End If

            ' Date.MinValue marks that no record has yet set the overlap watermark.
            dLowDate = Date.MinValue
            nNumContracts = atContracts.Length

            For ix = 0 To nNumContracts - 1

                ' Every contract must match the requested periodicity; a single mismatch rejects
                ' the whole request.
                If atContracts(ix).dp.Periodicity <> nPeriod Then
                    Return Nothing
                End If

            Next

            ' Country and exchange come from the first contract, while the tick size is 0 and the
            ' compression is fixed at 1.
            oDP.Initialize(sSymbol, atContracts(0).dp.Country, atContracts(0).dp.Exchange, nSymbolType, 0.0#, New CPeriod(nPeriod, CType(1, Short)), oTP, oDPMgr, Nothing, Nothing, True)
            ' The series starts at a default capacity, doubles whenever it fills up, and is
            ' trimmed to the written count at the end.
            oDP.SetNumRec(DEF_CC_DP_SIZE)

            For ix = 0 To nNumContracts - 1

                With atContracts(ix)
                    nNumDPRec = .dp.NumRec

                    ' Contracts with no records contribute nothing and are skipped before any roll
                    ' logic runs.
                    If (nNumDPRec <= 0) Then
                        Continue For
                    End If

                    iy = 0

                    ' Reads the contract only up to its fnDate; its records after that date are
                    ' left for the next contract.
                    While iy < nNumDPRec AndAlso _
                        .dp.Date(iy) <= .fnDate

                        ' Capacity doubles on demand: with capacity N, writing record N first
                        ' grows the series to 2N.
                        If nContractCounter >= oDP.NumRec Then
                            oDP.SetNumRec(oDP.NumRec * 2)
                        End If

                        'Do not allow overlap.
                        If dLowDate = Date.MinValue AndAlso .dp.NumRec > 0 Then
                            dLowDate = .dp.Date(0)
                        End If

                        ' The strict comparison prevents overlap. If earlier contracts wrote up to
                        ' day 10 and the next contract starts at day 8, that contract's records
                        ' begin at day 11.
                        If (.dp.Date(iy) > dLowDate) Then

                            oDP.SetDate(nContractCounter, .dp.Date(iy))

                            'Copy O/H/L/C from the DP directly since no math needs to
                            'be performed.
                            oDP.SetPrice(nContractCounter, _
                                .dp.Open(iy), _
                                .dp.High(iy), _
                                .dp.Low(iy), _
                                .dp.Close(iy), _
                                .dp.Volume(iy), _
                                .dp.OpenInt(iy))

                            ' The watermark moves to each written date, so later contracts can
                            ' only extend the series forward.
                            dLowDate = .dp.Date(iy)

                            'Add offset for the last bar in this contract if the next contract exists

                            If (iy < .dp.NumRec - 1) AndAlso _
                                (.dp.Date(iy + 1) > .fnDate) AndAlso _
                                (nMethod <> 0) AndAlso _
                                (ix < nNumContracts - 1) Then

                                ' A roll happens at the contract's last record on or before
                                ' fnDate, provided a next contract exists and nMethod is nonzero.
                                ' fRoll is the next contract's close on its own last bar on or
                                ' before that fnDate, minus this close: 103 against 100 gives 3.
                                ' It stays 0 when no such bar exists.
                                fRoll = 0
                                For iz As Integer = 0 To atContracts(ix + 1).dp.NumRec - 1

                                    If (atContracts(ix + 1).dp.Date(iz) <= .fnDate) AndAlso _
                                        (iz < (atContracts(ix + 1).dp.NumRec - 1)) AndAlso _
                                        (atContracts(ix + 1).dp.Date(iz + 1) > .fnDate) Then

                                        fRoll = atContracts(ix + 1).dp.Close(iz) - .dp.Close(iy)
                                        ' Moving iz past the upper bound ends the For loop after
                                        ' the first matching bar.
                                        iz = atContracts(ix + 1).dp.NumRec + 1

                                    End If
                                Next iz

                                ' Method 1 adds fRoll to open, high, low and close of every record
                                ' written so far, including the current one, leaving volume and
                                ' open interest alone. With fRoll 3, earlier closes of 95 and 100
                                ' become 98 and 103. Other nonzero methods compute fRoll but do
                                ' not apply it here.
                                If (nMethod = 1) AndAlso (fRoll <> 0!) Then
                                    Dim iz As Integer
                                    For iz = 0 To nContractCounter
                                        oDP.SetPrice(iz, _
                                            oDP.Open(iz) + fRoll, _
                                            oDP.High(iz) + fRoll, _
                                            oDP.Low(iz) + fRoll, _
                                            oDP.Close(iz) + fRoll, _
                                            oDP.Volume(iz), _
                                            oDP.OpenInt(iz))
                                    Next
                                End If
                            End If

                            ' Only written records advance the output index; records dropped by
                            ' the overlap check do not.
                            nContractCounter += 1

                        End If

                        iy += 1
                    End While
                End With
            Next ix

            'Resize the datapoint to reflect the actual number of entries.
            oDP.SetNumRec(nContractCounter)

            ' ProcessDP runs on the trimmed series, after every roll adjustment has been applied.
            oDP.ProcessDP(True, True, 0, False)

            Return oDP

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeCallStack)

            LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sNativeCallStack, False)

        End Try

    End Function
#End Region

#Region "Class Property Procedures"
    ''' <summary>
    ''' This flag selects the mode of PairWeight1 and PairWeight2: ratio-based when True, stored
    ''' weights when False.
    ''' </summary>
    Public Overrides Property IsPairTrader() As Boolean
        Get
            Dim sNativeCallStack As String = String.Empty
            Try
                Return mbPairTrader
            Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeCallStack)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sNativeCallStack, False)
            End Try
        End Get
        Set(ByVal Value As Boolean)
            mbPairTrader = Value
        End Set
    End Property

    ''' <summary>
    ''' Holds the operator that CreateSpreadDP used to build the spread.
    ''' </summary>
    Public Overrides Property SpreadOperation() As enuSpreadOperation
        Get
            Dim sNativeCallStack As String = String.Empty
            Try
                Return mnSpreadoperator
            Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeCallStack)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sNativeCallStack, False)
            End Try
        End Get
        Set(ByVal Value As enuSpreadOperation)
            mnSpreadoperator = Value
        End Set
    End Property

    ''' <summary>
    ''' Finds the record for the exact date through FindRecordByDate, where a negative index means
    ''' not found, and returns the requested field. A missing source, a missing date or an unlisted
    ''' price type all return Nothing, which converts to 0 for a Single.
    ''' </summary>
    Private Function GetSpreadSymbolPriceDate(ByVal oDp As IOTDP, ByVal nPriceType As enuPrice, ByVal dDate As Date) As Single
        If oDp Is Nothing Then Return Nothing
        Dim nRec As Integer
        nRec = oDp.FindRecordByDate(dDate)

        If nRec < 0 Then
            Return Nothing
        End If

        Select Case nPriceType
            Case enuPrice.PR_CLOSE : Return oDp.Close(nRec)
            Case enuPrice.PR_HIGH : Return oDp.High(nRec)
            Case enuPrice.PR_LOW : Return oDp.Low(nRec)
            Case enuPrice.PR_OPEN : Return oDp.Open(nRec)
            Case enuPrice.PR_VOLUME : Return oDp.Volume(nRec)
            Case enuPrice.PR_OPENINT : Return oDp.OpenInt(nRec)
        End Select
    End Function

    ''' <summary>
    ''' Looks up a price of the first source series stored by CreateSpreadDP, by date rather than by
    ''' spread index.
    ''' </summary>
    Public Overrides ReadOnly Property PairPrice1(ByVal nPriceType As enuPrice, ByVal dDate As Date) As Single
        Get
            Dim sNativeCallStack As String = String.Empty
            Try
                Return GetSpreadSymbolPriceDate(moDp1, nPriceType, dDate)
            Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeCallStack)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sNativeCallStack, False)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Same lookup as PairPrice1, but on the second source series.
    ''' </summary>
    Public Overrides ReadOnly Property PairPrice2(ByVal nPriceType As enuPrice, ByVal dDate As Date) As Single
        Get
            Dim sNativeCallStack As String = String.Empty
            Try
                Return GetSpreadSymbolPriceDate(moDP2, nPriceType, dDate)
            Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeCallStack)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sNativeCallStack, False)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Set by CreateSpreadDP; while it is Nothing, PairPrice1 returns 0.
    ''' </summary>
    Public Overrides Property PairDP1() As IOTDP
        Get
            Dim sNativeCallStack As String = String.Empty
            Try
                Return moDp1
            Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeCallStack)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sNativeCallStack, False)
            End Try
        End Get
        Set(ByVal Value As IOTDP)
            moDp1 = Value

        End Set
    End Property

    ''' <summary>
    ''' Set by CreateSpreadDP; while it is Nothing, PairPrice2 returns 0.
    ''' </summary>
    Public Overrides Property PairDP2() As IOTDP
        Get
            Dim sNativeCallStack As String = String.Empty
            Try
                Return moDP2
            Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeCallStack)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sNativeCallStack, False)
            End Try
        End Get
        Set(ByVal Value As IOTDP)
            moDP2 = Value
        End Set
    End Property

    ''' <summary>
    ''' Returns the value at nRec, or 0 when the array is Nothing or nRec is not below its length.
    ''' </summary>
    Private Function GetSpreadSymbolPrice(ByVal afValues() As Single, ByVal nRec As Integer) As Single
        Dim zValue As Single = 0.0F
        If (Not (afValues Is Nothing)) AndAlso (afValues.Length > nRec) Then
            zValue = (afValues(nRec))
        End If
        Return zValue
    End Function

    ''' <summary>
    ''' Holds the spread's first input weight; PairWeight1 returns it for every record while
    ''' IsPairTrader is False.
    ''' </summary>
    Public Property RightEdgePairWeight1() As Single
        Get
            Dim sNativeCallStack As String = String.Empty
            Try
                Return mfPairWt1
            Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeCallStack)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sNativeCallStack, False)
            End Try
        End Get
        Set(ByVal Value As Single)
            mfPairWt1 = Value
        End Set
    End Property

    ''' <summary>
    ''' Holds the spread's second input weight; PairWeight2 returns it for every record while
    ''' IsPairTrader is False.
    ''' </summary>
    Public Property RightEdgePairWeight2() As Single
        Get
            Dim sNativeCallStack As String = String.Empty
            Try
                Return mfPairWt2
            Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeCallStack)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sNativeCallStack, False)
            End Try
        End Get
        Set(ByVal Value As Single)
            mfPairWt2 = Value
        End Set
    End Property

    ''' <summary>
    ''' In pair-trader mode a stored weight of exactly 1 stays 1. Otherwise the result is the
    ''' negated ratio of that record, so a ratio of 0.8 gives -0.8, or 0 when no ratio exists at
    ''' that index. Outside pair-trader mode nRec is ignored.
    ''' </summary>
    Public Overrides ReadOnly Property PairWeight1(ByVal nRec As Integer) As Single
        Get
            Dim sNativeCallStack As String = String.Empty
            Try
                If mbPairTrader Then
                    If (mfPairWt1 = 1) Then
                        Return 1
                    ElseIf mafRatios Is Nothing OrElse mafRatios.Length <= nRec Then
                        Return 0
                    Else
                        Return -mafRatios(nRec)
                    End If
                Else
                    Return mfPairWt1
                End If
            Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeCallStack)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sNativeCallStack, False)
            End Try
        End Get

    End Property


    ''' <summary>
    ''' Mirrors PairWeight1 using the second stored weight and the same ratio array.
    ''' </summary>
    Public Overrides ReadOnly Property PairWeight2(ByVal nRec As Integer) As Single
        Get
            Dim sNativeCallStack As String = String.Empty
            Try
                If mbPairTrader Then
                    If mfPairWt2 = 1 Then
                        Return 1
                    Else
                        If mafRatios Is Nothing OrElse mafRatios.Length <= nRec Then
                            Return -0
                        Else
                            Return -mafRatios(nRec)
                        End If
                    End If
                Else
                    Return mfPairWt2
                End If
            Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeCallStack)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sNativeCallStack, False)
            End Try
        End Get
    End Property


    ''' <summary>
    ''' Stores the array reference itself, so the caller's later changes to its elements show
    ''' through. It also marks the data dirty, under the writer lock. A timeout in AcquireWriterLock
    ''' raises before the inner Try, so the Finally release runs only once the lock is held.
    ''' </summary>
    Public Sub SetArrPairRatio(ByRef afRatio() As Single)
        Dim sNativeCallStack As String = String.Empty
        Try

            moDataLock.AcquireWriterLock(TIMEOUT)
            Try
                mafRatios = afRatio
                mbDirty = True
            Finally
                moDataLock.ReleaseWriterLock()
            End Try

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeCallStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sNativeCallStack, False)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the stored ratio for a record, or 0 when no array is set or nRec is beyond its end;
    ''' for an array of 5 ratios, nRec 5 returns 0.
    ''' </summary>
    Public ReadOnly Property PriceRatio(ByVal nRec As Integer) As Single
        Get
            Dim sNativeCallStack As String = String.Empty
            Try
                If mafRatios Is Nothing OrElse mafRatios.Length < nRec + 1 Then
                    Return 0
                Else
                    Return mafRatios(nRec)
                End If
            Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeCallStack)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sNativeCallStack, False)
            End Try
        End Get
    End Property
#End Region

End Class
