Option Strict On
Option Explicit On

Imports VTBase80

Partial Public Class CBlockTradePlans

    ''' <summary>
    ''' Adds one straight line, from (nStartRec, fStartValue) to (nEndRec, fEndValue), as line
    ''' number nLine: afRecords(nLine) holds its two records, afValues(nLine) its two values, with
    ''' black, one pixel wide until PlotPriceMultiLine is given the line's own colour and width.
    ''' nNumLines counts the lines added.
    ''' </summary>
    Private Shared Sub PlotLine(ByVal nStartRec As Integer, ByVal fStartValue As Single, ByVal nEndRec As Integer, ByVal fEndValue As Single, _
                                ByVal nLine As Short, ByRef afRecords()() As Single, ByRef afValues()() As Single, _
                                ByRef anColor() As Integer, ByRef anWidth() As Short, ByRef nNumLines As Integer)
        Dim nAllocated As Integer

        If Not afRecords Is Nothing Then nAllocated = afRecords.Length
        If nLine + 1 > nAllocated Then
            nAllocated = nLine + 16
            ReDim Preserve afRecords(nAllocated - 1)
            ReDim Preserve afValues(nAllocated - 1)
            ReDim Preserve anColor(nAllocated - 1)
            ReDim Preserve anWidth(nAllocated - 1)
        End If

        afRecords(nLine) = New Single() {nStartRec, nEndRec}
        afValues(nLine) = New Single() {fStartValue, fEndValue}
        anColor(nLine) = 0
        anWidth(nLine) = 1
        If nLine + 1 > nNumLines Then nNumLines = nLine + 1
    End Sub

    ''' <summary>
    ''' Draws on the price chart the nNumLines lines PlotLine added, the part of each between
    ''' records nStartRec and nEndRec, in the colour, style and width given for it (anLineColor,
    ''' atLineStyle, anLineWidth), else in anColor and anWidth as a solid line.
    ''' </summary>
    Private Shared Sub PlotPriceMultiLine(ByVal oPlot As CSystemPlotExBase, ByVal nStartRec As Integer, ByVal nEndRec As Integer, _
                                          ByVal afRecords()() As Single, ByVal afValues()() As Single, _
                                          ByVal anColor() As Integer, ByVal anWidth() As Short, ByVal nNumLines As Integer, _
                                          ByVal anLineColor() As Integer, ByVal atLineStyle() As VTBase80.enuLineStyle, ByVal anLineWidth() As Short)
        Dim nLine As Integer
        Dim nColor As Integer
        Dim nWidth As Short
        Dim nStyle As VTBase80.enuLineStyle
        Dim fRec1, fRec2, fVal1, fVal2 As Single

        If oPlot Is Nothing Or nNumLines = 0 Then Exit Sub

        For nLine = 0 To nNumLines - 1
            If Not afRecords(nLine) Is Nothing Then
                fRec1 = afRecords(nLine)(0) : fRec2 = afRecords(nLine)(1)
                fVal1 = afValues(nLine)(0) : fVal2 = afValues(nLine)(1)
                If fRec2 >= nStartRec And fRec1 <= nEndRec Then
                    ' The part outside the records drawn is cut off, the value taken on the line.
                    If fRec1 < nStartRec And fRec2 > fRec1 Then
                        fVal1 = fVal1 + (fVal2 - fVal1) * (nStartRec - fRec1) / (fRec2 - fRec1)
                        fRec1 = nStartRec
                    End If
                    If fRec2 > nEndRec And fRec2 > fRec1 Then
                        fVal2 = fVal1 + (fVal2 - fVal1) * (nEndRec - fRec1) / (fRec2 - fRec1)
                        fRec2 = nEndRec
                    End If

                    nColor = anColor(nLine) : nWidth = anWidth(nLine) : nStyle = VTBase80.enuLineStyle.clSolid
                    If Not anLineColor Is Nothing AndAlso nLine < anLineColor.Length Then
                        nColor = anLineColor(nLine)
                        nWidth = anLineWidth(nLine)
                        nStyle = atLineStyle(nLine)
                    End If
                    oPlot.PlotPriceLine(CInt(fRec1), fVal1, CInt(fRec2), fVal2, nColor, nStyle, nWidth)
                End If
            End If
        Next nLine
    End Sub

End Class
