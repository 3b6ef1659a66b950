''' <summary>
''' The statistics of a strategy's signal on one symbol and time frame, as the voting signals
''' report them and the scan results store them: the current signal, its advisor score, and the
''' trade counts and returns of the back test (bt) and forward test (ft).
''' </summary>
Public Structure TSTATS
    Dim sStrategy As String
    ' The signal at the bar asked for, its order-placement form and the signal before masking.
    Dim sig As Integer
    Dim sigOP As Integer
    Dim sigUnMasked As Integer
    Dim SigType As Short
    ' Bars since the signal.
    Dim DaysInSig As Integer
    ' The group's signal and how many of the group signal.
    Dim lGSig As Integer
    Dim fGSigCount As Single
    Dim adv As Integer
    Dim nAdvCutoff As Integer
    Dim Fulcrum As Short
    Dim BarsPerYear As Integer
    Dim fATR As Single
    Dim dBTBeginDate As Date
    Dim dBTEndDate As Date

    ' Back test: longs, shorts and trades, and how many of each were profitable; hit rate, APR,
    ' net profit %, significance rating, z-score, days in trades and average gain per trade.
    Dim btnl As Short
    Dim btns As Short
    Dim btnt As Short
    Dim btpl As Short
    Dim btps As Short
    Dim btpt As Short
    Dim bthr As Integer
    Dim btapr As Single
    Dim btnp As Single
    Dim btsr As Single
    Dim btzs As Single
    Dim bttdays As Short
    Dim fBTAvgPerTrade As Single

    ' Forward test, the same figures.
    Dim ftnl As Short
    Dim ftns As Short
    Dim ftnt As Short
    Dim ftpl As Short
    Dim ftps As Short
    Dim ftpt As Short
    Dim fthr As Integer
    Dim ftapr As Single
    Dim ftnp As Single
    Dim ftsr As Single
    Dim ftzs As Single
    Dim fttdays As Short
    Dim fFTAvgPerTrade As Single
End Structure
