' Describes one order route to the trading engine through the IRoute interface, with a fixed set
' of capabilities. Two whitelist functions, IsAllowableOrderType and IsAllowableTIF, are the
' single source for most Allow* getters, so editing their Select Case changes every getter that
' defers to them. The remaining flags return literal constants. Nearly all setters raise COM error
' &H80004001, the standard "not implemented" HRESULT; the AllowOptions, AllowFutures and
' DefaultRoute setters instead discard the assigned value.
Option Strict On
Option Explicit On


Imports VTBase80
Imports VTBrokerageUtility80
Imports VTBrokerageUI80
Imports VTTradePlanEngine80

''' <summary>
''' Members are Private, so callers can reach them only through an IRoute reference, not through
''' CDalrizaRoute itself.
''' </summary>
Public Class CDalrizaRoute
    Implements VTBase80.IRoute
    ''' <summary>
    ''' Accepts exactly Market, Limit, Stop and StopLimit; any other enum value, including ones
    ''' added later, falls to Case Else and is rejected.
    ''' </summary>
    Private Function IsAllowableOrderType(ByVal nOrderType As IOrder.enuOrderType) As Boolean Implements IRoute.IsAllowableOrderType
        Select Case nOrderType
            Case IOrder.enuOrderType.Market, IOrder.enuOrderType.Limit, _
            IOrder.enuOrderType.Stop, IOrder.enuOrderType.StopLimit
                Return True
            Case Else
                Return False
        End Select
    End Function

    ''' <summary>
    ''' Accepts only Day and GoodTillCanceled. Day_Plus and ImmediateOrCancel fall to Case Else and
    ''' are refused.
    ''' </summary>
    Private Function IsAllowableTIF(ByVal nTimeInForce As IOrder.enuTimeInForce) As Boolean Implements IRoute.IsAllowableTIF
        Select Case nTimeInForce
            Case IOrder.enuTimeInForce.Day, IOrder.enuTimeInForce.GoodTillCanceled
                Return True
            Case Else
                Return False
        End Select
    End Function

    ''' <summary>
    ''' Assigning to this property has no effect, and the getter keeps returning False.
    ''' </summary>
    Private Property AllowOptions() As Boolean Implements IRoute.AllowOptions
        Get
            Return False
        End Get
        Set(ByVal Value As Boolean)

        End Set
    End Property

    Private Property AllowFutures() As Boolean Implements IRoute.AllowFutures
        Get
            Return True
        End Get
        Set(ByVal Value As Boolean)

        End Set
    End Property

    ''' <summary>
    ''' Tracks the whitelist rather than a constant, so this returns True only while IsAllowableTIF
    ''' lists Day.
    ''' </summary>
    Private Property AllowDay() As Boolean Implements IRoute.AllowDay
        Get
            Return IsAllowableTIF(IOrder.enuTimeInForce.Day)
        End Get
        Set(ByVal Value As Boolean)
            Err.Raise(&H80004001, "CDalrizaRoute", "Set should not be used.")
        End Set
    End Property

    ''' <summary>
    ''' Passes Day_Plus, which is not in the TIF whitelist, so this getter yields False.
    ''' </summary>
    Private Property AllowDayPlus() As Boolean Implements IRoute.AllowDayPlus
        Get
            Return IsAllowableTIF(IOrder.enuTimeInForce.Day_Plus)
        End Get
        Set(ByVal Value As Boolean)
            Err.Raise(&H80004001, "CDalrizaRoute", "Set should not be used.")
        End Set
    End Property

    Private Property AllowGTC() As Boolean Implements IRoute.AllowGTC
        Get
            Return IsAllowableTIF(IOrder.enuTimeInForce.GoodTillCanceled)
        End Get
        Set(ByVal Value As Boolean)
            Err.Raise(&H80004001, "CDalrizaRoute", "Set should not be used.")
        End Set
    End Property

    Private Property AllowIOC() As Boolean Implements IRoute.AllowIOC
        Get
            Return IsAllowableTIF(IOrder.enuTimeInForce.ImmediateOrCancel)
        End Get
        Set(ByVal Value As Boolean)
            Err.Raise(&H80004001, "CDalrizaRoute", "Set should not be used.")
        End Set
    End Property

    Private Property AllowMarket() As Boolean Implements IRoute.AllowMarket
        Get
            Return IsAllowableOrderType(IOrder.enuOrderType.Market)
        End Get
        Set(ByVal Value As Boolean)
            Err.Raise(&H80004001, "CDalrizaRoute", "Set should not be used.")
        End Set
    End Property

    ''' <summary>
    ''' MarketOnClose is not in the order-type whitelist, so this returns False, and so does
    ''' AllowMOO below.
    ''' </summary>
    Private Property AllowMOC() As Boolean Implements IRoute.AllowMOC
        Get
            Return IsAllowableOrderType(IOrder.enuOrderType.MarketOnClose)
        End Get
        Set(ByVal Value As Boolean)
            Err.Raise(&H80004001, "CDalrizaRoute", "Set should not be used.")
        End Set
    End Property

    Private Property AllowMOO() As Boolean Implements IRoute.AllowMOO
        Get
            Return IsAllowableOrderType(IOrder.enuOrderType.MarketOnOpen)
        End Get
        Set(ByVal Value As Boolean)
            Err.Raise(&H80004001, "CDalrizaRoute", "Set should not be used.")
        End Set
    End Property

    ''' <summary>
    ''' Hard-coded False, not derived from either whitelist, so editing the Select Case blocks will
    ''' not change it.
    ''' </summary>
    Private Property AllowPref() As Boolean Implements IRoute.AllowPref
        Get
            Return False
        End Get
        Set(ByVal Value As Boolean)
            Err.Raise(&H80004001, "CDalrizaRoute", "Set should not be used.")
        End Set
    End Property

    ''' <summary>
    ''' Constant True regardless of order type or TIF; writes raise rather than toggle it.
    ''' </summary>
    Private Property AllowReplace() As Boolean Implements IRoute.AllowReplace
        Get
            Return True
        End Get
        Set(ByVal Value As Boolean)
            Err.Raise(&H80004001, "CDalrizaRoute", "Set should not be used.")
        End Set
    End Property

    Private Property AllowStop() As Boolean Implements IRoute.AllowStop
        Get
            Return IsAllowableOrderType(IOrder.enuOrderType.Stop)
        End Get
        Set(ByVal Value As Boolean)
            Err.Raise(&H80004001, "CDalrizaRoute", "Set should not be used.")
        End Set
    End Property

    Private Property AllowStopLimit() As Boolean Implements IRoute.AllowStopLimit
        Get
            Return IsAllowableOrderType(IOrder.enuOrderType.StopLimit)
        End Get
        Set(ByVal Value As Boolean)
            Err.Raise(&H80004001, "CDalrizaRoute", "Set should not be used.")
        End Set
    End Property

    Private Property AllowTimeTriggered() As Boolean Implements IRoute.AllowTimeTriggered
        Get
            Return False
        End Get
        Set(ByVal Value As Boolean)
            Err.Raise(&H80004001, "CDalrizaRoute", "Set should not be used.")
        End Set
    End Property

    ''' <summary>
    ''' TrailingStop hits Case Else in IsAllowableOrderType, so this returns False, while AllowStop
    ''' and AllowStopLimit return True.
    ''' </summary>
    Private Property AllowTrailingStop() As Boolean Implements IRoute.AllowTrailingStop
        Get
            Return IsAllowableOrderType(IOrder.enuOrderType.TrailingStop)
        End Get
        Set(ByVal Value As Boolean)
            Err.Raise(&H80004001, "CDalrizaRoute", "Set should not be used.")
        End Set
    End Property

    ''' <summary>
    ''' Always reports this route as the default, and assignments are silently dropped rather than
    ''' raising.
    ''' </summary>
    Private Property DefaultRoute() As Boolean Implements IRoute.DefaultRoute
        Get
            Return True
        End Get
        Set(ByVal Value As Boolean)

        End Set
    End Property

    ''' <summary>
    ''' The route's name is the fixed literal "Default"; attempts to rename it raise the
    ''' not-implemented error.
    ''' </summary>
    Private Property Name() As String Implements IRoute.Name
        Get
            Return "Default"
        End Get
        Set(ByVal Value As String)
            Err.Raise(&H80004001, "CDalrizaRoute", "Set should not be used.")
        End Set
    End Property

End Class
