Imports VTBase80

Public Class MoneyZoneTwoTests

    Private Const TICKS As Single = enuMoneyZoneUnit.enuMoneyZoneUnitTicksPerIncrement

    ''' MZ_Upper2 / MZ_Lower2 with a weekly boundary: the week of 8 Jan gets the money zone of the
    ''' week before (the Friday session alone).
    <Fact>
    Public Sub WeeklyMoneyZone()
        Dim afLower() As Single = Nothing
        Dim afUpper() As Single = Compute("VTMoneyZoneTwo80.CMoneyZone", New Single() {1, TICKS, 20, 1, enuMoneyZoneBoundaries.enuWeekly, 1}, ThreeSessions(), afLower)
        Assert.Equal(New Single() {0, 0, 0, 12, 12, 12}, afUpper)
        Assert.Equal(New Single() {0, 0, 0, 11, 11, 11}, afLower)

        ' VL2: the Friday session's value line.
        Assert.Equal(New Single() {0, 0, 0, 11, 11, 11}, Compute("VTMoneyZoneTwo80.CValueLine", New Single() {1, TICKS, 20, 1, enuMoneyZoneBoundaries.enuWeekly, 1}, ThreeSessions(), afLower))

        ' DVL2 computes what the first library's developing value line does.
        Assert.Equal(New Single() {11, 11, 11, 13, 13, 15}, Compute("VTMoneyZoneTwo80.CDevelopingValueLine", New Single() {1, TICKS, 1, 1}, ThreeSessions(), afLower))
    End Sub

    ''' The levels for an entry record (as GetMZLevels asks): nothing before the start record.
    <Fact>
    Public Sub LevelsFromTheEntryRecord()
        Dim oZone As New VTMoneyZoneTwo80.CMoneyZone
        Dim afParams() As Single = {1, TICKS, 20, 1, enuMoneyZoneBoundaries.enuDefault, 2}
        For i As Integer = 0 To afParams.Length - 1
            oZone.ParameterValue(i) = afParams(i)
        Next
        Dim afHigh() As Single = Nothing, afLow() As Single = Nothing, bGapsExist As Boolean = True
        Assert.True(oZone.GetEntryFilterDataWithStartRec(ThreeSessions(), 4, Nothing, afHigh, afLow, bGapsExist))
        Assert.Equal(New Single() {0, 0, 0, 0, 12, 15}, afHigh)
        Assert.Equal(New Single() {0, 0, 0, 0, 11, 13}, afLow)
        Assert.False(bGapsExist)
    End Sub

End Class
