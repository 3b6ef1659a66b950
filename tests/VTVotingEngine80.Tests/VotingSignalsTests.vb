Imports System.IO

''' <summary>The signals the strategies vote with, combined and carried between analyses.</summary>
Public Class VotingSignalsTests

    Private Shared Function VoteLine(ByVal sUniqueID As String, ByVal anSig() As Integer, ByVal anRec() As Integer) As CVotingSignals
        Dim oSignals As New CVotingSignals(sUniqueID, True, False, False, 0)
        Dim anScore(39) As Short
        oSignals.SetVoteLine(enuPeriodicity.enuPeriodDaily, 1, 40, anSig.Length, anSig, anRec, anScore, anScore)
        Return oSignals
    End Function

    Private Shared Function Records(ByVal oSignals As CVotingSignalsBase) As Integer()
        Dim anSig() As Integer = Nothing, anRec() As Integer = Nothing, anL() As Short = Nothing, anS() As Short = Nothing
        Dim nNum As Integer = oSignals.VotedSignals(enuPeriodicity.enuPeriodDaily, 1, anSig, anRec, anL, anS)
        Return anRec.Take(nNum).ToArray
    End Function

    ''' A newer vote line merged in from a record keeps the votes before it and takes the newer
    ''' votes from there on; the manager's signals, written and read back as the analysis engine
    ''' stores them, give each strategy's votes again.
    <Fact>
    Public Sub VoteLinesMergeAndComeBackFromTheirStore()
        Dim oTrend As CVotingSignals = VoteLine("Trend", {1, 2, 1, 2}, {2, 8, 15, 30})
        oTrend.Merge(VoteLine("Trend", {2, 1, 2}, {3, 12, 25}), 10, 39, False)
        Assert.Equal({2, 8, 12, 25}, Records(oTrend))

        Dim oManager As CVotingSignals = VoteLine("", {1}, {12})
        oManager.NumChildSignals = 1
        oManager.ChildSignals(0) = oTrend
        Using oStore As New MemoryStream
            oManager.ToBinary(New BinaryWriter(oStore), True, True, True, True, True, 1)
            oStore.Position = 0
            Dim oRead As CVotingSignalsBase = New CStrategyManager().GetSignals(New BinaryReader(oStore))
            Assert.Equal({12}, Records(oRead))
            Assert.Equal({2, 8, 12, 25}, Records(oRead.GetSignals("Trend")))
        End Using
    End Sub

    ''' A vote line carried to another symbol's shorter data keeps one signal a bar there and
    ''' counts just the signals it kept.
    <Fact>
    Public Sub ConvertedVoteLineCountsTheSignalsItKept()
        Dim anSig(39) As Integer, anRec(39) As Integer
        For i As Integer = 0 To 39
            anSig(i) = If(i Mod 2 = 0, 1, 2)
            anRec(i) = i
        Next
        Dim oSignals As CVotingSignals = VoteLine("Trend", anSig, anRec)
        Dim tCommissions As New TypeTradeCommissions
        oSignals.ConvertVoteLine(enuPeriodicity.enuPeriodDaily, 1, CEngineFolder.NewDP("ABC", 40, AddressOf AnalysisTests.Wave),
                                 CEngineFolder.NewDP("XYZ", 10, AddressOf AnalysisTests.Wave), Nothing, tCommissions, False, False, 0, 0)
        Dim anS() As Integer = Nothing, anR() As Integer = Nothing, anL() As Short = Nothing, anSh() As Short = Nothing
        Assert.Equal(10, oSignals.VotedSignals(enuPeriodicity.enuPeriodDaily, 1, anS, anR, anL, anSh))
        Assert.Equal(Enumerable.Range(0, 10).ToArray, anR)
    End Sub

    ''' A filter moved to the next bar of another symbol's shorter data is on from the bar after
    ''' the source turned it on, up to the last bar.
    <Fact>
    Public Sub FilterMovedToTheNextBarEndsOnTheLastBar()
        Dim abLongs(11) As Boolean, abShorts(11) As Boolean
        For i As Integer = 5 To 11
            abLongs(i) = True
        Next
        Dim abLongDst() As Boolean = Nothing, abShortDst() As Boolean = Nothing
        CVotingSignals.TypeFilter.Convert(CEngineFolder.NewDP("ABC", 12, AddressOf AnalysisTests.Wave), CEngineFolder.NewDP("XYZ", 10, AddressOf AnalysisTests.Wave),
                                          12, abLongs, abShorts, abLongDst, abShortDst, False, True)
        Assert.Equal(Enumerable.Range(0, 10).Select(Function(i) i >= 6).ToArray, abLongDst)
    End Sub

End Class
