Imports System.Runtime.InteropServices

''' <summary>
''' Base of every chart-pattern finder (VTPatterns80, VTPatternsThree80, VTPatternsFour80). A finder
''' scans a data pack for the pattern its name says and returns one TypePatternResult per pattern
''' found; the pattern manager (VTPatternEngine80) stores, ranks, filters and plots them.
''' A result's key is "sign_code_slope_time": the sign (+ bullish, - bearish), the sub-pattern code,
''' and the slope and time codes that classify it; the Classifications tables hold hits and average
''' profit per key.
''' </summary>
Public MustInherit Class CPatternBase
    Inherits CPlottableBase

#Region "Types"
    ''' <summary>Direction of a pattern: 1 bullish (long), -1 bearish (short).</summary>
    <Guid(enuSignalSign_GUID)> _
    Public Enum enuSignalSign
        Bearish = -1
        Bullish = 1
    End Enum

    ''' <summary>A complete pattern has finished at its end bar; a forming one is still open there.</summary>
    <Guid(enuPatternType_GUID)> _
    Public Enum enuPatternType
        COMPLETE = 0
        FORMING = 1
    End Enum

    ''' <summary>One pattern as the finder sees it: records, codes and classification.</summary>
    <Guid(TypePatternData_GUID)> _
    Public Structure TypePatternData
        Public nStartRec As Integer
        Public nEndRec As Integer
        Public dStartDate As Date
        Public dEndDate As Date
        Public nDirection As enuSignalSign
        Public nType As enuPatternType
        Public nTerm As enuTerm
        Public sPatternCode As String
        Public sSlopeCode As String
        Public sTimeCode As String
    End Structure

    ''' <summary>One pattern as the manager stores it; the profit fields come from a simulated trade.</summary>
    <Guid(TypePatternResult_GUID)> _
    Public Structure TypePatternResult
        Public sPatternName As String
        Public sDescription As String
        Public sPatternKey As String
        Public dStartDate As Date
        Public dEndDate As Date
        ''' <summary>The date the pattern became known: its end bar.</summary>
        Public dFormDate As Date
        Public nDirection As enuSignalSign
        Public nType As enuPatternType
        Public nTerm As enuTerm
        Public nStrength As enuPatternPower
        Public afMeasurements() As Single
        Public fProfit As Single
        Public fAPR As Single
        Public fWDD As Single
        Public nBarsInTrade As Integer

        ''' <summary>Orders by end date, start date, key, then strength; 0 when all are equal.</summary>
        Public Function CompareTo(ByVal tOther As TypePatternResult) As Integer
            Dim nComp As Integer = Date.Compare(dEndDate, tOther.dEndDate)
            If nComp = 0 Then nComp = Date.Compare(dStartDate, tOther.dStartDate)
            If nComp = 0 Then nComp = String.CompareOrdinal(sPatternKey, tOther.sPatternKey)
            If nComp = 0 Then nComp = nStrength.CompareTo(tOther.nStrength)
            Return Math.Sign(nComp)
        End Function
    End Structure
#End Region

#Region "Attributes"
    Protected msUniqueID As String = ""
    Protected mbCPRM3 As Boolean
    Protected mbUsesPriorResults As Boolean
    Protected mnNumBarsToRun As Integer = 250
    Protected mnNumMeasurements As Integer
    Protected manMinHitsDefault() As Integer = New Integer() {5, 5, 5, 5, 5}
    Protected mafMinProfitDefault() As Single = New Single() {0.0F, 2.0F, 4.0F, 6.0F, 8.0F}

    ''' <summary>Line 0 draws bearish patterns, line 1 bullish ones.</summary>
    Protected Sub New()
        manLineColor = New Integer() {Drawing.ColorTranslator.ToWin32(Drawing.Color.Red), Drawing.ColorTranslator.ToWin32(Drawing.Color.Green)}
        manLineStyle = New enuLineStyle() {enuLineStyle.enuLineStyleSolid, enuLineStyle.enuLineStyleSolid}
        manLineWidth = New Short() {1, 1}
    End Sub
#End Region

#Region "Properties"
    ''' <summary>The pattern's name in results, statistics and settings sections.</summary>
    Public ReadOnly Property UniqueID() As String
        Get
            Return msUniqueID
        End Get
    End Property

    ''' <summary>True for the version-3 (CPRM3) finders, whose results carry sub-pattern codes.</summary>
    Public ReadOnly Property CPRM3() As Boolean
        Get
            Return mbCPRM3
        End Get
    End Property

    ''' <summary>True when FindPatterns continues from the results of the previous analysis.</summary>
    Public ReadOnly Property UsesPriorResults() As Boolean
        Get
            Return mbUsesPriorResults
        End Get
    End Property

    Public Property NumBarsToRun() As Integer
        Get
            Return mnNumBarsToRun
        End Get
        Set(ByVal nValue As Integer)
            mnNumBarsToRun = nValue
        End Set
    End Property

    Public ReadOnly Property NumMeasurements() As Integer
        Get
            Return mnNumMeasurements
        End Get
    End Property

    ''' <summary>Hits a key needs for strength level nIndex + 1.</summary>
    Public ReadOnly Property MinHitsDefault(ByVal nIndex As Integer) As Integer
        Get
            Return manMinHitsDefault(nIndex)
        End Get
    End Property

    ''' <summary>Average profit (percent) a key needs for strength level nIndex + 1.</summary>
    Public ReadOnly Property MinProfitDefault(ByVal nIndex As Integer) As Single
        Get
            Return mafMinProfitDefault(nIndex)
        End Get
    End Property

    ''' <summary>True when the finder's sub-patterns are kept apart by term (short, medium, long).</summary>
    Public Overridable ReadOnly Property UsesTerm() As Boolean
        Get
            Return False
        End Get
    End Property
#End Region

#Region "Finding"
    ''' <summary>
    ''' Returns the patterns that end on nStartRec to nEndRec, oldest first; an empty array when there
    ''' are none.
    ''' </summary>
    Public MustOverride Function FindPatterns(ByVal oDP As CNSDPBase, ByVal oIndicatorLib As CIndicatorLibBase, _
                                              ByVal atPrevResults() As TypePatternResult, _
                                              ByVal nStartRec As Integer, ByVal nEndRec As Integer) As TypePatternResult()

    Public MustOverride Function PatternDescriptionFromCode(ByVal sCode As String) As String

    Public MustOverride Function GetAllPatternCodes() As String()

    ''' <summary>True when the sub-pattern of the code is listed in the pattern settings; a finder hides codes it keeps for itself.</summary>
    Public Overridable Function SubPatternVisible(ByVal sCode As String) As Boolean
        Return True
    End Function

    Public Overridable Function GetPatternCodeFromKey(ByVal sKey As String) As String
        Dim sSign As String = "", sCode As String = "", sSlope As String = "", sTime As String = ""

        ParseThePatternKey(sKey, sSign, sCode, sSlope, sTime)
        Return sCode
    End Function

    ''' <summary>The patterns of the last NumBarsToRun bars, as records.</summary>
    Public Overridable Function FindAllPatterns(ByVal oDP As CNSDPBase, ByVal oIndicatorLib As CIndicatorLibBase) As TypePatternData()
        Dim atResults() As TypePatternResult
        Dim atData() As TypePatternData
        Dim nIndex As Integer
        Dim sSign As String = ""

        If oDP Is Nothing OrElse oDP.NumRec = 0 Then Return Nothing
        atResults = FindPatterns(oDP, oIndicatorLib, Nothing, Math.Max(0, oDP.NumRec - 1 - mnNumBarsToRun), oDP.NumRec - 1)
        If atResults Is Nothing Then Return Nothing

        ReDim atData(atResults.Length - 1)
        For nIndex = 0 To atResults.Length - 1
            With atData(nIndex)
                .nStartRec = oDP.FindRecordByDate(atResults(nIndex).dStartDate)
                .nEndRec = oDP.FindRecordByDate(atResults(nIndex).dEndDate)
                .dStartDate = atResults(nIndex).dStartDate
                .dEndDate = atResults(nIndex).dEndDate
                .nDirection = atResults(nIndex).nDirection
                .nType = atResults(nIndex).nType
                .nTerm = atResults(nIndex).nTerm
                ParseThePatternKey(atResults(nIndex).sPatternKey, sSign, .sPatternCode, .sSlopeCode, .sTimeCode)
            End With
        Next
        Return atData
    End Function

    ''' <summary>Per-bar values a pattern system optimises on; Nothing when the finder gives none.</summary>
    Public Overridable Function CalculateSystemMeasurements(ByVal lStartRec As Integer, ByVal lEndRec As Integer, _
                    ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, _
                    ByVal oIndicators As CIndicatorLibBase, ByVal nIndex As Integer) As Single()
        Return Nothing
    End Function
#End Region

#Region "Plotting"
    Public Overridable Sub PlotAllPatterns(ByVal oDP As CNSDPBase, ByVal oIndicatorLib As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase)
        Dim atData() As TypePatternData = FindAllPatterns(oDP, oIndicatorLib)
        Dim tResult As TypePatternResult

        If atData Is Nothing Then Exit Sub
        For Each tData As TypePatternData In atData
            tResult.nDirection = tData.nDirection
            PlotSpecificPattern(oDP, oIndicatorLib, oPlot, tResult, tData.nStartRec, tData.nEndRec)
        Next
    End Sub

    ''' <summary>A box from the lowest low to the highest high of the pattern's bars, in the line of its direction.</summary>
    Public Overridable Sub PlotSpecificPattern(ByVal oDP As CNSDPBase, ByVal oIndicatorLib As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase, _
                                               ByVal tResult As TypePatternResult, ByVal nStartRec As Integer, ByVal nEndRec As Integer)
        Dim fLow As Single, fHigh As Single, nLowRec As Integer, nHighRec As Integer
        Dim nDir As Integer = If(tResult.nDirection = enuSignalSign.Bullish, 1, 0)

        If oDP Is Nothing OrElse oDP.NumRec = 0 Then Exit Sub
        GetExtremes(oDP, nStartRec, nEndRec, fLow, fHigh, nLowRec, nHighRec)
        oPlot.PlotPriceEngulfRect(nStartRec, nEndRec, fHigh, fLow, manLineColor(nDir), manLineStyle(nDir), manLineWidth(nDir))
    End Sub
#End Region

#Region "Helpers for the finders"
    ''' <summary>The key of a pattern: sign, code, slope code and time code joined by "_".</summary>
    Protected Shared Function MakePatternKey(ByVal tData As TypePatternData) As String
        Return If(tData.nDirection = enuSignalSign.Bullish, "+", "-") & "_" & tData.sPatternCode & "_" & tData.sSlopeCode & "_" & tData.sTimeCode
    End Function

    ''' <summary>Splits a key made by MakePatternKey; parts it lacks come back empty.</summary>
    Protected Shared Sub ParseThePatternKey(ByVal sKey As String, ByRef sSignType As String, ByRef sCode As String, ByRef sSlopeCode As String, ByRef sTimeCode As String)
        Dim asPart() As String = If(sKey, "").Split("_"c)

        sSignType = asPart(0)
        sCode = If(asPart.Length > 1, asPart(1), "")
        sSlopeCode = If(asPart.Length > 2, asPart(2), "")
        sTimeCode = If(asPart.Length > 3, asPart(3), "")
    End Sub

    ''' <summary>
    ''' Fills result nIndex (when atResults holds it) from pattern data nIndex: dates, direction,
    ''' term, type and key. Returns the key.
    ''' </summary>
    Protected Shared Function AddResult(ByRef atPatternData() As TypePatternData, ByVal nIndex As Integer, ByRef atResults() As TypePatternResult, ByVal bComplete As Boolean) As String
        Dim sKey As String = MakePatternKey(atPatternData(nIndex))

        If atResults IsNot Nothing AndAlso nIndex < atResults.Length Then
            With atResults(nIndex)
                .dStartDate = atPatternData(nIndex).dStartDate
                .dEndDate = atPatternData(nIndex).dEndDate
                .dFormDate = atPatternData(nIndex).dEndDate
                .nDirection = atPatternData(nIndex).nDirection
                .nTerm = atPatternData(nIndex).nTerm
                .nType = If(bComplete, enuPatternType.COMPLETE, enuPatternType.FORMING)
                .sPatternKey = sKey
            End With
        End If
        Return sKey
    End Function

    ''' <summary>
    ''' Appends a found pattern to atResults: dates and term from its records, key, description and
    ''' name.
    ''' </summary>
    Protected Sub AppendPattern(ByRef atResults() As TypePatternResult, ByVal oDP As CNSDPBase, ByVal tData As TypePatternData, ByVal afMeasurements() As Single, ByVal bComplete As Boolean)
        Dim nIndex As Integer = If(atResults Is Nothing, 0, atResults.Length)
        Dim atData(0) As TypePatternData
        Dim atOne(0) As TypePatternResult

        tData.dStartDate = oDP.Date(tData.nStartRec)
        tData.dEndDate = oDP.Date(tData.nEndRec)
        tData.nTerm = TermFromLength(tData.nEndRec - tData.nStartRec + 1)
        atData(0) = tData
        AddResult(atData, 0, atOne, bComplete)
        atOne(0).afMeasurements = afMeasurements
        atOne(0).sDescription = PatternDescriptionFromCode(tData.sPatternCode)
        atOne(0).sPatternName = msName

        ReDim Preserve atResults(nIndex)
        atResults(nIndex) = atOne(0)
    End Sub

    ''' <summary>A pattern's records, code, direction and classification codes, for AppendPattern.</summary>
    Protected Shared Function PatternData(ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByVal sCode As String, ByVal nDirection As enuSignalSign, _
                                          Optional ByVal sSlopeCode As String = "0", Optional ByVal sTimeCode As String = "0") As TypePatternData
        Dim tData As TypePatternData

        tData.nStartRec = nStartRec
        tData.nEndRec = nEndRec
        tData.sPatternCode = sCode
        tData.nDirection = nDirection
        tData.sSlopeCode = sSlopeCode
        tData.sTimeCode = sTimeCode
        Return tData
    End Function

    ''' <summary>A classification digit: the value rounded and held to 0 to 9.</summary>
    Protected Shared Function CodeDigit(ByVal fValue As Single) As String
        Return CStr(Math.Min(Math.Max(CInt(Math.Round(fValue)), 0), 9))
    End Function

    ''' <summary>Short up to 16 bars, medium up to 32, long beyond (the bands the manager filters by).</summary>
    Protected Shared Function TermFromLength(ByVal nBars As Integer) As enuTerm
        If nBars <= 16 Then Return enuTerm.enuTermShort
        If nBars <= 32 Then Return enuTerm.enuTermMedium
        Return enuTerm.enuTermLong
    End Function

    ''' <summary>Lowest low and highest high of nStartRec to nEndRec, with their records.</summary>
    Protected Shared Sub GetExtremes(ByVal oDP As CNSDPBase, ByVal nStartRec As Integer, ByVal nEndRec As Integer, _
                                     ByRef fLow As Single, ByRef fHigh As Single, ByRef nLowRec As Integer, ByRef nHighRec As Integer)
        Dim nRec As Integer

        fLow = Single.MaxValue
        fHigh = Single.MinValue
        For nRec = Math.Max(nStartRec, 0) To Math.Min(nEndRec, oDP.NumRec - 1)
            If oDP.Low(nRec) < fLow Then
                fLow = oDP.Low(nRec)
                nLowRec = nRec
            End If
            If oDP.High(nRec) > fHigh Then
                fHigh = oDP.High(nRec)
                nHighRec = nRec
            End If
        Next
    End Sub

    ''' <summary>
    ''' True when afValue(nRec) is above (bPeak) or below every value nStrength bars to its left and
    ''' not exceeded by any nStrength bars to its right. The caller keeps those bars in the array.
    ''' </summary>
    Public Shared Function IsPivot(ByVal afValue() As Single, ByVal nRec As Integer, ByVal nStrength As Integer, ByVal bPeak As Boolean) As Boolean
        Dim nOther As Integer, fDiff As Single

        If nRec - nStrength < 0 OrElse nRec + nStrength > afValue.Length - 1 Then Return False
        For nOther = nRec - nStrength To nRec + nStrength
            If nOther = nRec Then Continue For
            fDiff = If(bPeak, afValue(nRec) - afValue(nOther), afValue(nOther) - afValue(nRec))
            If fDiff < 0 OrElse (fDiff = 0 AndAlso nOther < nRec) Then Return False
        Next
        Return True
    End Function

    ''' <summary>
    ''' Least-squares line through afValue(nStartRec..nEndRec) against the bar offset from nStartRec.
    ''' Returns R squared (1 for a flat or perfect line).
    ''' </summary>
    Protected Shared Function FitLine(ByVal afValue() As Single, ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByRef fSlope As Single, ByRef fIntercept As Single) As Single
        Dim nRec As Integer, dN As Double = nEndRec - nStartRec + 1
        Dim dSumX As Double, dSumY As Double, dSumXY As Double, dSumXX As Double, dSumYY As Double
        Dim dX As Double, dDen As Double, dVar As Double, dRes As Double

        For nRec = nStartRec To nEndRec
            dX = nRec - nStartRec
            dSumX += dX
            dSumY += afValue(nRec)
            dSumXY += dX * afValue(nRec)
            dSumXX += dX * dX
            dSumYY += CDbl(afValue(nRec)) * afValue(nRec)
        Next
        dDen = dN * dSumXX - dSumX * dSumX
        fSlope = CSng(If(dDen = 0, 0, (dN * dSumXY - dSumX * dSumY) / dDen))
        fIntercept = CSng((dSumY - fSlope * dSumX) / dN)
        dVar = dSumYY - dSumY * dSumY / dN
        If dVar <= 0 Then Return 1.0F
        For nRec = nStartRec To nEndRec
            dX = afValue(nRec) - (fIntercept + fSlope * (nRec - nStartRec))
            dRes += dX * dX
        Next
        Return CSng(Math.Max(0, 1 - dRes / dVar))
    End Function

    ''' <summary>
    ''' Least-squares parabola y = fA + fB*x + fC*x^2 through afValue(nStartRec..nEndRec), x the bar
    ''' offset from nStartRec. Returns R squared.
    ''' </summary>
    Protected Shared Function FitParabola(ByVal afValue() As Single, ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByRef fA As Single, ByRef fB As Single, ByRef fC As Single) As Single
        Dim adS(4) As Double, adT(2) As Double
        Dim nRec As Integer, nPow As Integer, dX As Double, dY As Double, dMean As Double, dVar As Double, dRes As Double
        Dim adM(,) As Double, dDet As Double

        For nRec = nStartRec To nEndRec
            dX = nRec - nStartRec
            dY = afValue(nRec)
            For nPow = 0 To 4
                adS(nPow) += Math.Pow(dX, nPow)
            Next
            For nPow = 0 To 2
                adT(nPow) += dY * Math.Pow(dX, nPow)
            Next
            dMean += dY
        Next
        ' Normal equations solved by Cramer's rule.
        adM = New Double(,) {{adS(0), adS(1), adS(2)}, {adS(1), adS(2), adS(3)}, {adS(2), adS(3), adS(4)}}
        dDet = Det3(adM, Nothing, -1)
        If dDet = 0 Then Return 0.0F
        fA = CSng(Det3(adM, adT, 0) / dDet)
        fB = CSng(Det3(adM, adT, 1) / dDet)
        fC = CSng(Det3(adM, adT, 2) / dDet)

        dMean /= (nEndRec - nStartRec + 1)
        For nRec = nStartRec To nEndRec
            dX = nRec - nStartRec
            dVar += (afValue(nRec) - dMean) ^ 2
            dRes += (afValue(nRec) - (fA + fB * dX + fC * dX * dX)) ^ 2
        Next
        If dVar <= 0 Then Return 0.0F
        Return CSng(Math.Max(0, 1 - dRes / dVar))
    End Function

    ''' <summary>Determinant of adM with column nColumn replaced by adT (none when nColumn is -1).</summary>
    Private Shared Function Det3(ByVal adM(,) As Double, ByVal adT() As Double, ByVal nColumn As Integer) As Double
        Dim a(2, 2) As Double, nRow As Integer, nCol As Integer

        For nRow = 0 To 2
            For nCol = 0 To 2
                a(nRow, nCol) = If(nCol = nColumn, adT(nRow), adM(nRow, nCol))
            Next
        Next
        Return a(0, 0) * (a(1, 1) * a(2, 2) - a(1, 2) * a(2, 1)) - a(0, 1) * (a(1, 0) * a(2, 2) - a(1, 2) * a(2, 0)) + a(0, 2) * (a(1, 0) * a(2, 1) - a(1, 1) * a(2, 0))
    End Function
#End Region
End Class
