' Keeps a client's closed positions as position managers in a list, one manager per closed
' position, found by ID or by account. Adding skips a manager whose ID is already held, and the
' ID-keyed setter replaces a match in place or appends. Sub-position queries flatten the managers'
' sub-positions through CBrokerUtils. They can then narrow the result to one account, to one
' underlying by the sub-positions' own underlyer fields, and to an exit date. Each query returns a
' new list or array, so changing it leaves the collection as it is.
Imports VTBase80

''' <summary>
''' A client's closed positions, one position manager per closed position, found by ID.
''' </summary>
Public Class CPositionHistCollection
    Implements IPositionHistCollection

    ''' <summary>
    ''' Held in the order added; every lookup is a linear scan.
    ''' </summary>
    Private mcolPositions As New List(Of IPositionManager)

    Private Sub ClearPositions() Implements IPositionHistCollection.ClearPositions
        mcolPositions.Clear()
    End Sub

    Private Sub RemovePosition(ByVal oPosition As IPositionManager) Implements IPositionHistCollection.RemovePosition
        ' Matched by the managers' Equals; removing a manager that isn't held changes nothing.
        mcolPositions.Remove(oPosition)
    End Sub

    Private Function ContainsPosition(ByVal sID As String) As Boolean Implements IPositionHistCollection.ContainsPosition
        Return FindPosition(sID) IsNot Nothing
    End Function

    Private Function PositionsByAccount(ByVal sAccountName As String) As List(Of IPositionManager) Implements IPositionHistCollection.PositionsByAccount
        ' A new list each call, empty when the account has no closed positions; account names
        ' match without regard to case.
        Return mcolPositions.FindAll(Function(oPosition) StrComp(oPosition.AccountName, sAccountName, CompareMethod.Text) = 0)
    End Function

    ''' <summary>
    ''' A manager whose ID is already held is not added again.
    ''' </summary>
    Private Sub AddPosition(ByVal oPosition As IPositionManager) Implements IPositionHistCollection.AddPosition
        ' The ID compare ignores case, so "a1" and "A1" count as the same manager.
        If FindPosition(oPosition.ID) Is Nothing Then mcolPositions.Add(oPosition)
    End Sub

    Private Function GetSymbols(ByVal sAccountName As String, ByRef asSymbols() As String, ByRef asCountries() As String, ByRef asExchanges() As String, ByRef anSymbolTypes() As enuSymbolType) As Integer Implements IPositionHistCollection.GetSymbols
        ' Lists the distinct instruments from the whole list; the helper applies the account
        ' filter.
        Return CBrokerUtils.GetSymbols(mcolPositions, sAccountName, asSymbols, asCountries, asExchanges, anSymbolTypes)
    End Function

    Private Property Position(ByVal sID As String) As IPositionManager Implements IPositionHistCollection.Position
        Get
            Return FindPosition(sID)
        End Get
        Set(ByVal oValue As IPositionManager)
            ' A match keeps its index and is overwritten; with no match for the ID, oValue is
            ' appended at the end.
            Dim oOld As IPositionManager = FindPosition(sID)
            If oOld IsNot Nothing Then mcolPositions(mcolPositions.IndexOf(oOld)) = oValue Else mcolPositions.Add(oValue)
        End Set
    End Property

    Private ReadOnly Property Positions() As List(Of IPositionManager) Implements IPositionHistCollection.Positions
        Get
            ' Only the list is copied; the managers in it are the objects the collection holds.
            Return New List(Of IPositionManager)(mcolPositions)
        End Get
    End Property

    Private ReadOnly Property SubPositions() As List(Of IPosition) Implements IPositionHistCollection.SubPositions
        Get
            ' Every closed sub-position of every manager, in one flat list.
            Return CBrokerUtils.SubPositions(mcolPositions)
        End Get
    End Property

    Private ReadOnly Property SubPositionsVB6() As IPosition() Implements IPositionHistCollection.SubPositionsVB6
        Get
            Return CBrokerUtils.SubPositions(mcolPositions).ToArray()
        End Get
    End Property

    Private ReadOnly Property SubPositionsByAccount(ByVal sAccountName As String) As List(Of IPosition) Implements IPositionHistCollection.SubPositionsByAccount
        Get
            Return CBrokerUtils.SubPositions(PositionsByAccount(sAccountName))
        End Get
    End Property

    Private ReadOnly Property SubPositionsByAccountVB6(ByVal sAccountName As String) As IPosition() Implements IPositionHistCollection.SubPositionsByAccountVB6
        Get
            Return CBrokerUtils.SubPositions(PositionsByAccount(sAccountName)).ToArray()
        End Get
    End Property

    ''' <summary>
    ''' The account's closed sub-positions on the given underlying.
    ''' </summary>
    Private ReadOnly Property SubPositionsByUnderlyer(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As List(Of IPosition) Implements IPositionHistCollection.SubPositionsByUnderlyer
        Get
            ' Filters on each sub-position's underlyer fields rather than the manager's keys.
            ' Strings match without regard to case and the symbol type must be equal, so an option
            ' is found under its underlying stock.
            Return SubPositionsByAccount(sAccountName).FindAll(Function(oPosition) StrComp(oPosition.UnderlyerSymbol, sSymbol, CompareMethod.Text) = 0 AndAlso _
                                                                                   StrComp(oPosition.UnderlyerCountry, sCountry, CompareMethod.Text) = 0 AndAlso _
                                                                                   StrComp(oPosition.UnderlyerExchange, sExchange, CompareMethod.Text) = 0 AndAlso _
                                                                                   oPosition.UnderlyerSymbolType = nSymbolType)
        End Get
    End Property

    ''' <summary>
    ''' As above, limited to positions closed on or after dStartDate.
    ''' </summary>
    Private ReadOnly Property SubPositionsByUnderlyer(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal dStartDate As Date) As List(Of IPosition) Implements IPositionHistCollection.SubPositionsByUnderlyer
        Get
            ' The test is inclusive and compares the full date and time: a start of midnight on a
            ' day keeps a position that exited at 10:00 that same day, and drops one that exited
            ' at 23:00 the day before.
            Return SubPositionsByUnderlyer(sAccountName, sSymbol, sCountry, sExchange, nSymbolType).FindAll(Function(oPosition) oPosition.ExitDate >= dStartDate)
        End Get
    End Property

    Private ReadOnly Property NumPositions() As Integer Implements IPositionHistCollection.NumPositions
        Get
            ' The number of managers held, not of their sub-positions.
            Return mcolPositions.Count
        End Get
    End Property

    Private ReadOnly Property NumPositionsByAccount(ByVal sAccountName As String) As Integer Implements IPositionHistCollection.NumPositionsByAccount
        Get
            Return PositionsByAccount(sAccountName).Count
        End Get
    End Property

    Private Function FindPosition(ByVal sID As String) As IPositionManager
        ' First match in list order, or Nothing; ID case is ignored.
        Return mcolPositions.Find(Function(oPosition) StrComp(oPosition.ID, sID, CompareMethod.Text) = 0)
    End Function

End Class
