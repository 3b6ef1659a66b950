Public Structure TSTATS
    Dim nTrades As Integer
End Structure
