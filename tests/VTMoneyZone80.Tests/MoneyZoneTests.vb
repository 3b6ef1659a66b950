Imports VTBase80

Public Class MoneyZoneTests

    Private Const TICKS As Single = enuMoneyZoneUnit.enuMoneyZoneUnitTicksPerIncrement

    ''' MZ_Upper / MZ_Lower: size 1 tick, lookbacks 20 bars / 1 session, and the trailing 1 (the
    ''' current period only): the last session gets the money zone of the session before it.
    <Fact>
    Public Sub MoneyZoneOfTheSessionBefore()
        Dim afLower() As Single = Nothing
        Dim afUpper() As Single = Compute("VTMoneyZone80.CMoneyZone", New Single() {1, TICKS, 20, 1, 1}, ThreeSessions(), afLower)
        Assert.Equal(New Single() {0, 0, 0, 0, 0, 15}, afUpper)
        Assert.Equal(New Single() {0, 0, 0, 0, 0, 13}, afLower)

        ' Two periods shown: the second session gets the first one's zone.
        afUpper = Compute("VTMoneyZone80.CMoneyZone", New Single() {1, TICKS, 20, 1, 2}, ThreeSessions(), afLower)
        Assert.Equal(New Single() {0, 0, 0, 12, 12, 15}, afUpper)
        Assert.Equal(New Single() {0, 0, 0, 11, 11, 13}, afLower)
    End Sub

    <Fact>
    Public Sub ValueLinesAndVolumeAtPrice()
        Dim afShort() As Single = Nothing
        ' Developing: the session so far.
        Assert.Equal(New Single() {11, 11, 11, 13, 13, 15}, Compute("VTMoneyZone80.CDevelopingValueLine", New Single() {1, TICKS, 1, 1}, ThreeSessions(), afShort))
        Assert.Equal(New Single() {12, 12, 12, 13, 15, 16}, Compute("VTMoneyZone80.CDevelopingMoneyZone", New Single() {1, TICKS, 1, 1}, ThreeSessions(), afShort))
        Assert.Equal(New Single() {10, 11, 11, 13, 13, 14}, afShort)
        ' The volume the session so far traded at the close's tick: 100 of bar 0's 300 at 11, then 300.
        Assert.Equal(New Single() {100, 300, 20, 100, 100, 10}, Compute("VTMoneyZone80.CDevelopingVolumeAtPrice", New Single() {1, TICKS, 1, 1}, ThreeSessions(), afShort))
        ' The volume the session before traded at the close's tick.
        Assert.Equal(New Single() {0, 0, 0, 20, 20, 100}, Compute("VTMoneyZone80.CVolumeAtPrice", New Single() {1, TICKS, 20, 1, 2}, ThreeSessions(), afShort))
        ' End-of-day data: each bar is a period, and the lookback counts bars.
        Assert.Equal(New Single() {0, 0, 11, 11, 13, 13}, Compute("VTMoneyZone80.CValueLine", New Single() {1, TICKS, 2, 1, 10}, ThreeSessions(enuPeriodicity.enuPeriodDaily), afShort))
    End Sub

    ''' Ticks per increment with no tick size gives no increment: nothing is computed.
    <Fact>
    Public Sub NoIncrementNoZone()
        Dim afShort() As Single = Nothing
        Assert.Null(Compute("VTMoneyZone80.CMoneyZone", New Single() {1, TICKS, 20, 1, 1}, ThreeSessions(dTickSize:=0), afShort))
    End Sub

End Class
