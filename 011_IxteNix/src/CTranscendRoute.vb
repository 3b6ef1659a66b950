' Holds one route's permissions and name behind the IRoute interface and answers whether an order
' type or a time in force may go to it. Each check maps an enumeration value to one flag field.
' The flags change only through the property setters, so a check always reflects whatever was last
' set.
Option Explicit On

''' <summary>
''' A route of the GXTrader server, as the Routes message lists it. What the route allows is set by
''' the client; limit orders are always allowed.
''' </summary>
Public Class CTranscendRoute
    Implements VTBase80.IRoute
    ''' <summary>
    ''' All flags start False, so until a setter runs the route accepts limit orders and nothing
    ''' else.
    ''' </summary>
    Private mbAllowDay As Boolean
    Private mbAllowDayPlus As Boolean
    Private mbAllowGTC As Boolean
    Private mbAllowIOC As Boolean
    Private mbAllowMarket As Boolean
    Private mbAllowMOC As Boolean
    Private mbAllowMOO As Boolean
    Private mbAllowOptions As Boolean
    Private mbAllowFutures As Boolean
    Private mbAllowPref As Boolean
    Private mbAllowReplace As Boolean
    Private mbAllowStop As Boolean
    Private mbAllowStopLimit As Boolean
    Private mbAllowTimeTriggered As Boolean
    Private mbAllowTrailingStop As Boolean
    Private mbDefaultRoute As Boolean
    ''' <summary>
    ''' Starts as an empty string rather than Nothing, so Name can be read before it is set.
    ''' </summary>
    Private msName As String = ""

    ''' <summary>
    ''' Limit-on-close, limit-on-open and any type not listed fall to Else and are refused. For
    ''' example, with AllowStop True and AllowStopLimit False, a stop-market order passes and a
    ''' stop-limit order does not.
    ''' </summary>
    Public Function IsAllowableOrderType(ByVal nOrderType As IOrder.enuOrderType) As Boolean Implements IRoute.IsAllowableOrderType
        Select Case nOrderType
            Case IOrder.enuOrderType.enuLimit : Return True
            ' The market flag covers only plain market orders; market-on-close and market-on-open
            ' are checked against AllowMOC and AllowMOO.
            Case IOrder.enuOrderType.enuMarket : Return mbAllowMarket
            Case IOrder.enuOrderType.enuStopMarket : Return mbAllowStop
            Case IOrder.enuOrderType.enuStopLimit : Return mbAllowStopLimit
            Case IOrder.enuOrderType.enuMarketClose : Return mbAllowMOC
            Case IOrder.enuOrderType.enuMarketOpen : Return mbAllowMOO
            Case IOrder.enuOrderType.enuTrailingStop : Return mbAllowTrailingStop
            Case Else : Return False
        End Select
    End Function

    ''' <summary>
    ''' Only Day, DayPlus, GTC and IOC map to flags. OPG, fill or kill, on close and none all return
    ''' False whatever is set.
    ''' </summary>
    Public Function IsAllowableTIF(ByVal nTimeInForce As IOrder.enuTimeInForce) As Boolean Implements IRoute.IsAllowableTIF
        Select Case nTimeInForce
            ' Day and DayPlus are separate flags, so a route may allow one without the other.
            Case IOrder.enuTimeInForce.enuDay : Return mbAllowDay
            Case IOrder.enuTimeInForce.enuDayPlus : Return mbAllowDayPlus
            Case IOrder.enuTimeInForce.enuGTC : Return mbAllowGTC
            Case IOrder.enuTimeInForce.enuIOC : Return mbAllowIOC
            Case Else : Return False
        End Select
    End Function

    ''' <summary>
    ''' Each Allow property reads and writes its field with no checks, so setting one changes the
    ''' next IsAllowableOrderType or IsAllowableTIF answer at once.
    ''' </summary>
    Public Property AllowDay() As Boolean Implements IRoute.AllowDay
        Get
            Return mbAllowDay
        End Get
        Set(ByVal value As Boolean)
            mbAllowDay = value
        End Set
    End Property

    Public Property AllowDayPlus() As Boolean Implements IRoute.AllowDayPlus
        Get
            Return mbAllowDayPlus
        End Get
        Set(ByVal value As Boolean)
            mbAllowDayPlus = value
        End Set
    End Property

    Public Property AllowGTC() As Boolean Implements IRoute.AllowGTC
        Get
            Return mbAllowGTC
        End Get
        Set(ByVal value As Boolean)
            mbAllowGTC = value
        End Set
    End Property

    Public Property AllowIOC() As Boolean Implements IRoute.AllowIOC
        Get
            Return mbAllowIOC
        End Get
        Set(ByVal value As Boolean)
            mbAllowIOC = value
        End Set
    End Property

    Public Property AllowMarket() As Boolean Implements IRoute.AllowMarket
        Get
            Return mbAllowMarket
        End Get
        Set(ByVal value As Boolean)
            mbAllowMarket = value
        End Set
    End Property

    Public Property AllowMOC() As Boolean Implements IRoute.AllowMOC
        Get
            Return mbAllowMOC
        End Get
        Set(ByVal value As Boolean)
            mbAllowMOC = value
        End Set
    End Property

    Public Property AllowMOO() As Boolean Implements IRoute.AllowMOO
        Get
            Return mbAllowMOO
        End Get
        Set(ByVal value As Boolean)
            mbAllowMOO = value
        End Set
    End Property

    Public Property AllowOptions() As Boolean Implements IRoute.AllowOptions
        Get
            Return mbAllowOptions
        End Get
        Set(ByVal value As Boolean)
            mbAllowOptions = value
        End Set
    End Property

    Public Property AllowFutures() As Boolean Implements IRoute.AllowFutures
        Get
            Return mbAllowFutures
        End Get
        Set(ByVal value As Boolean)
            mbAllowFutures = value
        End Set
    End Property

    Public Property AllowPref() As Boolean Implements IRoute.AllowPref
        Get
            Return mbAllowPref
        End Get
        Set(ByVal value As Boolean)
            mbAllowPref = value
        End Set
    End Property

    Public Property AllowReplace() As Boolean Implements IRoute.AllowReplace
        Get
            Return mbAllowReplace
        End Get
        Set(ByVal value As Boolean)
            mbAllowReplace = value
        End Set
    End Property

    Public Property AllowStop() As Boolean Implements IRoute.AllowStop
        Get
            Return mbAllowStop
        End Get
        Set(ByVal value As Boolean)
            mbAllowStop = value
        End Set
    End Property

    Public Property AllowStopLimit() As Boolean Implements IRoute.AllowStopLimit
        Get
            Return mbAllowStopLimit
        End Get
        Set(ByVal value As Boolean)
            mbAllowStopLimit = value
        End Set
    End Property

    Public Property AllowTimeTriggered() As Boolean Implements IRoute.AllowTimeTriggered
        Get
            Return mbAllowTimeTriggered
        End Get
        Set(ByVal value As Boolean)
            mbAllowTimeTriggered = value
        End Set
    End Property

    Public Property AllowTrailingStop() As Boolean Implements IRoute.AllowTrailingStop
        Get
            Return mbAllowTrailingStop
        End Get
        Set(ByVal value As Boolean)
            mbAllowTrailingStop = value
        End Set
    End Property

    Public Property DefaultRoute() As Boolean Implements IRoute.DefaultRoute
        Get
            Return mbDefaultRoute
        End Get
        Set(ByVal value As Boolean)
            mbDefaultRoute = value
        End Set
    End Property

    ''' <summary>
    ''' The setter takes any string, Nothing included, so Name can return Nothing even though it
    ''' starts as an empty string.
    ''' </summary>
    Public Property Name() As String Implements IRoute.Name
        Get
            Return msName
        End Get
        Set(ByVal value As String)
            msName = value
        End Set
    End Property

End Class
