' Keeps a client's routes in a list in the order they were added. Every lookup, replacement and
' removal finds its route by name through FindRoute. Storing under a name already held overwrites
' that route in place, so the order stays as it was.
Imports VTBase80

''' <summary>
''' A client's order routes, kept in the order they were added and found by name (ignoring
''' case).
''' </summary>
Public Class CRouteCollection
    Implements IRouteCollection

    Private mcolRoutes As New List(Of IRoute)

    Private Sub ClearRoutes() Implements IRouteCollection.ClearRoutes
        mcolRoutes.Clear()
    End Sub

    Private Sub RemoveRoute(ByVal sRouteName As String) Implements IRouteCollection.RemoveRoute
        Dim oOld As IRoute = FindRoute(sRouteName)
        ' A name that is not held leaves the list unchanged.
        If oOld IsNot Nothing Then mcolRoutes.Remove(oOld)
    End Sub

    Private Function ContainsRoute(ByVal sRouteName As String) As Boolean Implements IRouteCollection.ContainsRoute
        Return FindRoute(sRouteName) IsNot Nothing
    End Function

    ''' <summary>
    ''' A route whose name is already held replaces the one held.
    ''' </summary>
    Private Sub AddRoute(ByVal sRouteName As String, ByVal oRoute As IRoute) Implements IRouteCollection.AddRoute
        Route(sRouteName) = oRoute
    End Sub

    Private Property Route(ByVal sRouteName As String) As IRoute Implements IRouteCollection.Route
        Get
            Return FindRoute(sRouteName)
        End Get
        Set(ByVal oValue As IRoute)
            Dim oOld As IRoute = FindRoute(sRouteName)
            ' The match uses sRouteName, not the new route's own Name. Replacing at the found
            ' index keeps the position: with routes A, B, C, setting "b" puts the new route in
            ' slot 1.
            If oOld IsNot Nothing Then mcolRoutes(mcolRoutes.IndexOf(oOld)) = oValue Else mcolRoutes.Add(oValue)
        End Set
    End Property

    ''' <summary>
    ''' The route marked default, else the first route, else Nothing.
    ''' </summary>
    Private ReadOnly Property DefaultRoute() As IRoute Implements IRouteCollection.DefaultRoute
        Get
            For Each oRoute As IRoute In mcolRoutes
                ' If several routes are marked default, the earliest one in the list wins.
                If oRoute.DefaultRoute Then Return oRoute
            Next
            If mcolRoutes.Count > 0 Then Return mcolRoutes(0)
            Return Nothing
        End Get
    End Property

    Private ReadOnly Property Routes() As IRoute() Implements IRouteCollection.Routes
        Get
            ' The array is new, so resizing or reordering it leaves the list untouched.
            Return mcolRoutes.ToArray()
        End Get
    End Property

    Private ReadOnly Property NumRoutes() As Integer Implements IRouteCollection.NumRoutes
        Get
            Return mcolRoutes.Count
        End Get
    End Property

    Private Function FindRoute(ByVal sRouteName As String) As IRoute
        ' Find returns the first route whose name matches ignoring case, or Nothing when none
        ' does.
        Return mcolRoutes.Find(Function(oRoute) StrComp(oRoute.Name, sRouteName, CompareMethod.Text) = 0)
    End Function

End Class
