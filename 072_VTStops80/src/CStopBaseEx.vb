''' <summary>
''' What the program's stops share: the distance of a parameter in the stop's unit (points, percent
''' of the entry value, or ATRs at the entry bar), and drawing each trade's exit level from the
''' entry to the bar the stop exits on.
''' </summary>
Public MustInherit Class CStopBaseEx
    Inherits CStopBase

    Protected Const ATR_PERIODS As Integer = 14

    Protected Function Distance(ByVal oDP As CNSDPBase, ByVal nEntryRec As Integer, ByVal fEntryValue As Single, ByVal fValue As Single) As Single
        Select Case Unit
            Case enuPriceUnit.enuPriceUnitPercent
                Return fEntryValue * fValue / 100.0!
            Case enuPriceUnit.enuPriceUnitATR
                Return oDP.ATREx(nEntryRec, ATR_PERIODS) * fValue
        End Select
        Return fValue
    End Function

    ' The price a bar is tested with: the close when UseClosePrice, else its low (long) or high.
    Protected Function TestPrice(ByVal oDP As CNSDPBase, ByVal nRec As Integer, ByVal bLow As Boolean) As Single
        If UseClosePrice Then Return oDP.Close(nRec)
        Return CSng(IIf(bLow, oDP.Low(nRec), oDP.High(nRec)))
    End Function

    ''' <summary>The level the stop gives a trade entered at nEntryRec, or 0 when it has none.</summary>
    Protected MustOverride Function Level(ByVal bLong As Boolean, ByVal oDP As CNSDPBase, ByVal nEntryRec As Integer, ByVal fEntryValue As Single) As Single

    Public Overrides Sub Plot(ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase, ByRef anLongAdvisor() As Short, ByRef anShortAdvisor() As Short)
        Dim sNativeStack As String = String.Empty
        Try
            Dim nEntryRec, nExitRec, nNextEntryRec, nLastExitRec As Integer
            Dim fEntryValue As Single, bLong As Boolean
            Dim nStart As Integer = 0
            Dim aoPositions() As CPositionInfo = Nothing

            Do While oSignals.GetNextTrade(nStart, nEntryRec, nExitRec, nNextEntryRec, nLastExitRec, fEntryValue, bLong, aoPositions)
                If fEntryValue = 0 Then fEntryValue = oDP.Close(nEntryRec)
                Dim fLevel As Single = Level(bLong, oDP, nEntryRec, fEntryValue)
                Dim nEnd As Integer = CInt(IIf(nExitRec < 0, oDP.NumRec - 1, nExitRec))
                If fLevel > 0 Then oPlot.PlotPriceLine(nEntryRec, fLevel, nEnd, fLevel, LineColor(0).ToArgb, LineStyle(0), LineWidth(0))
                If nExitRec < 0 OrElse nExitRec <= nStart Then Exit Do
                nStart = nExitRec
            Loop
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
        End Try
    End Sub

End Class
