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

End Class
