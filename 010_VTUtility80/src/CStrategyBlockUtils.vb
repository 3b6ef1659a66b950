Imports VTBase80

''' <summary>
''' Helpers the strategy blocks share to carry records, signals and series from one data pack to
''' another (another symbol, periodicity or compression).
''' </summary>
Partial Public Class CStrategyBlockUtils

    ''' <summary>
    ''' The record of oDPTo that record nRec of oDPFrom falls on, by date; -1 when there is none.
    ''' bExactMatch: the record of oDPTo with the same date. Otherwise the last record of oDPTo
    ''' dated at or before it (the bar it falls in); with bPreventCheating, the last record of oDPTo
    ''' before the next bar of oDPFrom, so what is known at the close of the source bar lands no
    ''' earlier than that close.
    ''' </summary>
    Public Shared Function ConvertRecord(ByVal oDPFrom As COTDPBase, ByVal oDPTo As COTDPBase, ByVal nRec As Integer, ByVal bExactMatch As Boolean, ByVal bPreventCheating As Boolean) As Integer
        If nRec < 0 OrElse nRec >= oDPFrom.NumRec OrElse oDPTo.NumRec = 0 Then Return -1
        Dim adTo() As Date = oDPTo.ArrDate
        Dim nNumTo As Integer = oDPTo.NumRec
        Dim dDate As Date = oDPFrom.Date(nRec)

        If bExactMatch Then
            Dim nFound As Integer = Array.BinarySearch(adTo, 0, nNumTo, dDate)
            If nFound < 0 Then Return -1
            Return nFound
        End If

        If bPreventCheating AndAlso nRec < oDPFrom.NumRec - 1 Then
            Return LastBefore(adTo, nNumTo, oDPFrom.Date(nRec + 1), False)
        End If
        Return LastBefore(adTo, nNumTo, dDate, True)
    End Function

    ' The last of the first nNum dates before dDate (or at it when bInclusive); -1 when none is.
    Private Shared Function LastBefore(ByVal adDate() As Date, ByVal nNum As Integer, ByVal dDate As Date, ByVal bInclusive As Boolean) As Integer
        Dim nLow As Integer = 0, nHigh As Integer = nNum - 1, nFound As Integer = -1
        While nLow <= nHigh
            Dim nMid As Integer = (nLow + nHigh) \ 2
            If adDate(nMid) < dDate OrElse (bInclusive AndAlso adDate(nMid) = dDate) Then
                nFound = nMid
                nLow = nMid + 1
            Else
                nHigh = nMid - 1
            End If
        End While
        Return nFound
    End Function

End Class
