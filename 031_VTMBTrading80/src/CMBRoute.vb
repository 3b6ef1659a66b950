''' <summary>
''' A route of the MB Trading desktop: its name, whether it is the default route, and the order
''' types and times in force it takes (as CMBUtils.SetRouteDetails read them from the desktop).
''' </summary>
Public Class CMBRoute
    Implements IRoute

    Private msName As String = ""
    Private mbDefaultRoute As Boolean
    Private mcolOrderTypes As New List(Of IOrder.enuOrderType)
    Private mcolTIFs As New List(Of IOrder.enuTimeInForce)
    Private mbOptions, mbFutures, mbPref, mbReplace, mbTimeTriggered As Boolean

    Private Function IsAllowableOrderType(ByVal nOrderType As IOrder.enuOrderType) As Boolean Implements IRoute.IsAllowableOrderType
        Return mcolOrderTypes.Contains(nOrderType)
    End Function

    Private Function IsAllowableTIF(ByVal nTimeInForce As IOrder.enuTimeInForce) As Boolean Implements IRoute.IsAllowableTIF
        Return mcolTIFs.Contains(nTimeInForce)
    End Function

    Private Sub Allow(Of T)(ByVal colAllowed As List(Of T), ByVal nValue As T, ByVal bAllow As Boolean)
        colAllowed.Remove(nValue)
        If bAllow Then colAllowed.Add(nValue)
    End Sub

    Private Property AllowMarket() As Boolean Implements IRoute.AllowMarket
        Get
            Return IsAllowableOrderType(IOrder.enuOrderType.Market)
        End Get
        Set(ByVal bValue As Boolean)
            Allow(mcolOrderTypes, IOrder.enuOrderType.Market, bValue)
        End Set
    End Property

    Private Property AllowStop() As Boolean Implements IRoute.AllowStop
        Get
            Return IsAllowableOrderType(IOrder.enuOrderType.Stop)
        End Get
        Set(ByVal bValue As Boolean)
            Allow(mcolOrderTypes, IOrder.enuOrderType.Stop, bValue)
        End Set
    End Property

    Private Property AllowStopLimit() As Boolean Implements IRoute.AllowStopLimit
        Get
            Return IsAllowableOrderType(IOrder.enuOrderType.StopLimit)
        End Get
        Set(ByVal bValue As Boolean)
            Allow(mcolOrderTypes, IOrder.enuOrderType.StopLimit, bValue)
        End Set
    End Property

    Private Property AllowMOC() As Boolean Implements IRoute.AllowMOC
        Get
            Return IsAllowableOrderType(IOrder.enuOrderType.MarketOnClose)
        End Get
        Set(ByVal bValue As Boolean)
            Allow(mcolOrderTypes, IOrder.enuOrderType.MarketOnClose, bValue)
        End Set
    End Property

    Private Property AllowMOO() As Boolean Implements IRoute.AllowMOO
        Get
            Return IsAllowableOrderType(IOrder.enuOrderType.MarketOnOpen)
        End Get
        Set(ByVal bValue As Boolean)
            Allow(mcolOrderTypes, IOrder.enuOrderType.MarketOnOpen, bValue)
        End Set
    End Property

    Private Property AllowTrailingStop() As Boolean Implements IRoute.AllowTrailingStop
        Get
            Return IsAllowableOrderType(IOrder.enuOrderType.TrailingStop)
        End Get
        Set(ByVal bValue As Boolean)
            Allow(mcolOrderTypes, IOrder.enuOrderType.TrailingStop, bValue)
        End Set
    End Property

    Private Property AllowDay() As Boolean Implements IRoute.AllowDay
        Get
            Return IsAllowableTIF(IOrder.enuTimeInForce.Day)
        End Get
        Set(ByVal bValue As Boolean)
            Allow(mcolTIFs, IOrder.enuTimeInForce.Day, bValue)
        End Set
    End Property

    Private Property AllowDayPlus() As Boolean Implements IRoute.AllowDayPlus
        Get
            Return IsAllowableTIF(IOrder.enuTimeInForce.Day_plus)
        End Get
        Set(ByVal bValue As Boolean)
            Allow(mcolTIFs, IOrder.enuTimeInForce.Day_plus, bValue)
        End Set
    End Property

    Private Property AllowGTC() As Boolean Implements IRoute.AllowGTC
        Get
            Return IsAllowableTIF(IOrder.enuTimeInForce.GTC)
        End Get
        Set(ByVal bValue As Boolean)
            Allow(mcolTIFs, IOrder.enuTimeInForce.GTC, bValue)
        End Set
    End Property

    Private Property AllowIOC() As Boolean Implements IRoute.AllowIOC
        Get
            Return IsAllowableTIF(IOrder.enuTimeInForce.IOC)
        End Get
        Set(ByVal bValue As Boolean)
            Allow(mcolTIFs, IOrder.enuTimeInForce.IOC, bValue)
        End Set
    End Property

    Private Property AllowOptions() As Boolean Implements IRoute.AllowOptions
        Get
            Return mbOptions
        End Get
        Set(ByVal bValue As Boolean)
            mbOptions = bValue
        End Set
    End Property

    Private Property AllowFutures() As Boolean Implements IRoute.AllowFutures
        Get
            Return mbFutures
        End Get
        Set(ByVal bValue As Boolean)
            mbFutures = bValue
        End Set
    End Property

    Private Property AllowPref() As Boolean Implements IRoute.AllowPref
        Get
            Return mbPref
        End Get
        Set(ByVal bValue As Boolean)
            mbPref = bValue
        End Set
    End Property

    Private Property AllowReplace() As Boolean Implements IRoute.AllowReplace
        Get
            Return mbReplace
        End Get
        Set(ByVal bValue As Boolean)
            mbReplace = bValue
        End Set
    End Property

    Private Property AllowTimeTriggered() As Boolean Implements IRoute.AllowTimeTriggered
        Get
            Return mbTimeTriggered
        End Get
        Set(ByVal bValue As Boolean)
            mbTimeTriggered = bValue
        End Set
    End Property

    Private Property DefaultRoute() As Boolean Implements IRoute.DefaultRoute
        Get
            Return mbDefaultRoute
        End Get
        Set(ByVal bValue As Boolean)
            mbDefaultRoute = bValue
        End Set
    End Property

    Private Property Name() As String Implements IRoute.Name
        Get
            Return msName
        End Get
        Set(ByVal sValue As String)
            msName = sValue
        End Set
    End Property

    ''' <summary>
    ''' The route takes (or no longer takes) orders of this type; for SetRouteDetails, which
    ''' reads every type the desktop knows.
    ''' </summary>
    Friend Sub AllowOrderType(ByVal nOrderType As IOrder.enuOrderType, ByVal bAllow As Boolean)
        Allow(mcolOrderTypes, nOrderType, bAllow)
    End Sub

    Friend Sub AllowTIF(ByVal nTIF As IOrder.enuTimeInForce, ByVal bAllow As Boolean)
        Allow(mcolTIFs, nTIF, bAllow)
    End Sub

End Class
