Public Class RouteTests

    ''' The Dalriza route takes market, limit, stop and stop-limit orders, for the day or until
    ''' cancelled, no options; its flags follow those lists and cannot be set.
    <Fact>
    Public Sub RouteAnswersWhatItAllows()
        Dim oRoute As IRoute = New CDalrizaRoute

        Assert.True(oRoute.IsAllowableOrderType(IOrder.enuOrderType.enuStopLimit))
        Assert.False(oRoute.IsAllowableOrderType(IOrder.enuOrderType.enuTrailingStop))
        Assert.True(oRoute.IsAllowableTIF(IOrder.enuTimeInForce.enuGTC))
        Assert.False(oRoute.IsAllowableTIF(IOrder.enuTimeInForce.enuIOC))
        Assert.Equal({True, True, False, False, False, False, True}, {oRoute.AllowMarket, oRoute.AllowStop, oRoute.AllowMOC, oRoute.AllowTrailingStop, oRoute.AllowOptions, oRoute.AllowDayPlus, oRoute.AllowFutures})
        Assert.Equal("Default", oRoute.Name)
        Assert.ThrowsAny(Of Exception)(Sub() oRoute.AllowDay = False)
        Assert.True(oRoute.AllowDay)
    End Sub

End Class
