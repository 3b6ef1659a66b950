''' <summary>
''' A loss stop a fixed distance from the entry value: a long exits when price falls to entry
''' minus the distance, a short when it rises to entry plus it.
''' </summary>
Public Class CStops_FixedLoss
    Inherits CStopBaseEx

    Public Sub New()
        msName = "Fixed Loss"
        msShortName = "FL"
        AddParameter("Distance", enuParamType.enuParamTypeFloat, 2)
        Unit = enuPriceUnit.enuPriceUnitPercent
    End Sub

    Public Overrides ReadOnly Property StopLossType() As Boolean
        Get
            Return True
        End Get
    End Property

    Protected Overrides Function Level(ByVal bLong As Boolean, ByVal oDP As CNSDPBase, ByVal nEntryRec As Integer, ByVal fEntryValue As Single) As Single
        Dim fDistance As Single = Distance(oDP, nEntryRec, fEntryValue, ParameterValue(0))
        Return CSng(IIf(bLong, fEntryValue - fDistance, fEntryValue + fDistance))
    End Function

    Public Overrides Sub CalculateExit(ByVal bLong As Boolean, ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal nEntryRec As Integer, ByVal fEntryValue As Single, ByVal bCloseThruStop As Boolean, ByRef anLongAdvisor() As Short, ByRef anShortAdvisor() As Short, ByRef tExitInfo As INSStops.TypeExitInfo)
        Dim fLevel As Single = Level(bLong, oDP, nEntryRec, fEntryValue)
        tExitInfo.fNextLossLevel = fLevel
        tExitInfo.bActive = True
        For nRec As Integer = nEntryRec + 1 To Math.Min(tExitInfo.nExitBar, oDP.NumRec - 1)
            If (bLong AndAlso TestPrice(oDP, nRec, True) <= fLevel) OrElse (Not bLong AndAlso TestPrice(oDP, nRec, False) >= fLevel) Then
                tExitInfo.nExitBar = nRec
                tExitInfo.nSigExit = enuStops.enuStopFixedLoss
                tExitInfo.fCurrentLossLevel = fLevel
                Exit Sub
            End If
        Next nRec
    End Sub

End Class

''' <summary>
''' A profit target a fixed distance from the entry value: a long exits when price rises to entry
''' plus the distance, a short when it falls to entry minus it.
''' </summary>
Public Class CStops_FixedProfit
    Inherits CStopBaseEx

    Public Sub New()
        msName = "Fixed Profit"
        msShortName = "FP"
        AddParameter("Distance", enuParamType.enuParamTypeFloat, 5)
        Unit = enuPriceUnit.enuPriceUnitPercent
    End Sub

    Public Overrides ReadOnly Property StopLossType() As Boolean
        Get
            Return False
        End Get
    End Property

    Protected Overrides Function Level(ByVal bLong As Boolean, ByVal oDP As CNSDPBase, ByVal nEntryRec As Integer, ByVal fEntryValue As Single) As Single
        Dim fDistance As Single = Distance(oDP, nEntryRec, fEntryValue, ParameterValue(0))
        Return CSng(IIf(bLong, fEntryValue + fDistance, fEntryValue - fDistance))
    End Function

    Public Overrides Sub CalculateExit(ByVal bLong As Boolean, ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal nEntryRec As Integer, ByVal fEntryValue As Single, ByVal bCloseThruStop As Boolean, ByRef anLongAdvisor() As Short, ByRef anShortAdvisor() As Short, ByRef tExitInfo As INSStops.TypeExitInfo)
        Dim fLevel As Single = Level(bLong, oDP, nEntryRec, fEntryValue)
        tExitInfo.fNextProfitLevel = fLevel
        tExitInfo.bActive = True
        For nRec As Integer = nEntryRec + 1 To Math.Min(tExitInfo.nExitBar, oDP.NumRec - 1)
            If (bLong AndAlso TestPrice(oDP, nRec, False) >= fLevel) OrElse (Not bLong AndAlso TestPrice(oDP, nRec, True) <= fLevel) Then
                tExitInfo.nExitBar = nRec
                tExitInfo.nSigExit = enuStops.enuStopFixedProfit
                tExitInfo.fCurrentProfitLevel = fLevel
                Exit Sub
            End If
        Next nRec
    End Sub

End Class

''' <summary>
''' An exit a number of bars after the entry, at that bar's close (as a loss level when the close
''' is at or below the open of a long's bar, else as a target, so that it fills at the close).
''' </summary>
Public Class CStops_NBar
    Inherits CStopBaseEx

    Public Sub New()
        msName = "N-Bar"
        msShortName = "NB"
        AddParameter("Bars", enuParamType.enuParamTypeInteger, 5)
    End Sub

    Public Overrides ReadOnly Property StopLossType() As Boolean
        Get
            Return True
        End Get
    End Property

    Protected Overrides Function Level(ByVal bLong As Boolean, ByVal oDP As CNSDPBase, ByVal nEntryRec As Integer, ByVal fEntryValue As Single) As Single
        Return 0
    End Function

    Public Overrides Sub CalculateExit(ByVal bLong As Boolean, ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal nEntryRec As Integer, ByVal fEntryValue As Single, ByVal bCloseThruStop As Boolean, ByRef anLongAdvisor() As Short, ByRef anShortAdvisor() As Short, ByRef tExitInfo As INSStops.TypeExitInfo)
        Dim nRec As Integer = nEntryRec + Math.Max(1, CInt(ParameterValue(0)))
        tExitInfo.bActive = True
        If nRec > tExitInfo.nExitBar OrElse nRec >= oDP.NumRec Then Exit Sub
        tExitInfo.nExitBar = nRec
        tExitInfo.nSigExit = enuStops.enuStopNBar
        If (oDP.Close(nRec) <= oDP.Open(nRec)) = bLong Then
            tExitInfo.fCurrentLossLevel = oDP.Close(nRec)
        Else
            tExitInfo.fCurrentProfitLevel = oDP.Close(nRec)
        End If
    End Sub

End Class

''' <summary>
''' An exit at the next pivot of the trade's direction after the entry: for a long the next bar
''' whose high is the highest of the bars around it (Term: 2, 5 or 10 bars each side for the
''' short, medium and long term), for a short the next such low. The pivot is known only when its
''' bars after it have passed, so the trade exits then, at that bar's close.
''' </summary>
Public Class CStops_NextPivotPoint
    Inherits CStopBaseEx

    Public Sub New()
        msName = "Next Pivot Point"
        msShortName = "NPP"
        Term = enuTerm.enuTermShort
    End Sub

    Public Overrides ReadOnly Property StopLossType() As Boolean
        Get
            Return False
        End Get
    End Property

    Private Function Span() As Integer
        Select Case Term
            Case enuTerm.enuTermMedium : Return 5
            Case enuTerm.enuTermLong : Return 10
        End Select
        Return 2
    End Function

    Protected Overrides Function Level(ByVal bLong As Boolean, ByVal oDP As CNSDPBase, ByVal nEntryRec As Integer, ByVal fEntryValue As Single) As Single
        Return 0
    End Function

    Private Shared Function IsPivot(ByVal oDP As CNSDPBase, ByVal nRec As Integer, ByVal nSpan As Integer, ByVal bHigh As Boolean) As Boolean
        For n As Integer = nRec - nSpan To nRec + nSpan
            If n = nRec OrElse n < 0 OrElse n >= oDP.NumRec Then Continue For
            If bHigh AndAlso oDP.High(n) > oDP.High(nRec) Then Return False
            If Not bHigh AndAlso oDP.Low(n) < oDP.Low(nRec) Then Return False
        Next n
        Return True
    End Function

    Public Overrides Sub CalculateExit(ByVal bLong As Boolean, ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal nEntryRec As Integer, ByVal fEntryValue As Single, ByVal bCloseThruStop As Boolean, ByRef anLongAdvisor() As Short, ByRef anShortAdvisor() As Short, ByRef tExitInfo As INSStops.TypeExitInfo)
        Dim nSpan As Integer = Span()
        tExitInfo.bActive = True
        For nPivot As Integer = nEntryRec + 1 To oDP.NumRec - 1 - nSpan
            If nPivot + nSpan > tExitInfo.nExitBar Then Exit Sub
            If IsPivot(oDP, nPivot, nSpan, bLong) Then
                Dim nRec As Integer = nPivot + nSpan
                tExitInfo.nExitBar = nRec
                tExitInfo.nSigExit = enuStops.enuStopNextPivot
                If (oDP.Close(nRec) <= oDP.Open(nRec)) = bLong Then
                    tExitInfo.fCurrentLossLevel = oDP.Close(nRec)
                Else
                    tExitInfo.fCurrentProfitLevel = oDP.Close(nRec)
                End If
                Exit Sub
            End If
        Next nPivot
    End Sub

End Class
