' Describes one named order route: Boolean Allow flags for the order types, times in force and
' instrument kinds it accepts, plus two test functions for a given order type or time in force.
Imports System
Imports System.Runtime.InteropServices


<Guid("8C486B34-424F-42A3-8D11-B07D442A15A5")> Public Interface IRoute
    Function IsAllowableOrderType(ByVal nOrderType As IOrder.enuOrderType) As Boolean

    Function IsAllowableTIF(ByVal nTimeInForce As IOrder.enuTimeInForce) As Boolean

    Property AllowDay() As Boolean
    Property AllowDayPlus() As Boolean
    Property AllowGTC() As Boolean
    Property AllowIOC() As Boolean

    Property AllowMarket() As Boolean

    Property AllowMOC() As Boolean
    Property AllowMOO() As Boolean
    Property AllowOptions() As Boolean

    Property AllowFutures() As Boolean
    Property AllowPref() As Boolean
    Property AllowReplace() As Boolean
    Property AllowStop() As Boolean
    Property AllowStopLimit() As Boolean
    Property AllowTimeTriggered() As Boolean
    Property AllowTrailingStop() As Boolean

    ''' <summary>
    ''' Here DefaultRoute is only a Boolean flag on the route, whereas IRouteCollection.DefaultRoute
    ''' returns the route object itself.
    ''' </summary>
    Property DefaultRoute() As Boolean
    Property Name() As String

End Interface 'IRoute
