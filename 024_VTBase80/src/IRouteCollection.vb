Imports System
Imports System.Runtime.InteropServices


''' <summary>
''' Routes are keyed by name. Member order fixes the COM vtable, so append new members at the end.
''' </summary>
<Guid("56E10CF1-E16C-4D71-8480-0689203EC6CD")> Public Interface IRouteCollection

    '--------------------------------------------------------------------
    '   ClearRoutes
    '       Clear the list of routes
    '--------------------------------------------------------------------
    Sub ClearRoutes()

    '--------------------------------------------------------------------
    '   RemoveRoutes
    '       Remove a route to the list
    '
    '   sRouteName  String             Name of route to remove
    '--------------------------------------------------------------------
    Sub RemoveRoute(ByVal sRouteName As String)

    ''' <summary>
    ''' Check ContainsRoute before reading the Route property, which is indexed by that same name.
    ''' </summary>
    Function ContainsRoute(ByVal sRouteName As String) As Boolean

    '--------------------------------------------------------------------
    '   AddRoute
    '       Add a route to the list
    '
    '   sRouteName  String              Name of route
    '   oRoute      IRoute          Route definition (workflow, allowable
    '                                   orders, account... etc. to add
    '--------------------------------------------------------------------
    Sub AddRoute(ByVal sRouteName As String, ByVal oRoute As IRoute)

    '--------------------------------------------------------------------
    '   Route
    '       Returns a Route definition
    '
    '   Returns:
    '        IRoute object
    '--------------------------------------------------------------------
    Property Route(ByVal sRouteName As String) As IRoute

    '--------------------------------------------------------------------
    '   DefaultRoute
    '       Returns the default route definition
    '
    '   Returns:
    '        IRoute object
    '--------------------------------------------------------------------
    ReadOnly Property DefaultRoute() As IRoute

    '--------------------------------------------------------------------
    '   Routes
    '       Returns the list of Routes
    '
    '   Returns:
    '        Array of IRoute objects
    '--------------------------------------------------------------------
    ReadOnly Property Routes() As IRoute()

    ''' <summary>
    ''' This is the count for the Routes array. Routes returns a plain array so COM and VB6 clients
    ''' can read it.
    ''' </summary>
    ReadOnly Property NumRoutes() As Integer

End Interface 'IRouteCollection
