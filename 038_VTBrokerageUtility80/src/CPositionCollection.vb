' Keeps a client's open positions as position managers in a list, in the order they were added.
' Managers are found by their ID or by the five keys: account, symbol, country, exchange and
' symbol type. Every lookup is a linear scan with a case-insensitive text compare, except the
' symbol type, which must match exactly. Add, remove and the Position setters change the list
' itself. The Positions and sub-position properties return new lists built from it, so callers can
' change those lists without touching the collection. Counting, symbol listing and sub-position
' flattening go through CBrokerUtils, or through the managers themselves.
Imports VTBase80

''' <summary>
''' A client's open positions: one position manager per account and underlying, kept in the
''' order they were added and found by ID or by account and instrument.
''' </summary>
Public Class CPositionCollection
    Implements IPositionCollection

    ''' <summary>
    ''' Order is kept: new managers go at the end, and a replacement through a Position setter keeps
    ''' the slot of the manager it replaces.
    ''' </summary>
    Private mcolPositions As New List(Of IPositionManager)

    Private Sub ClearPositions() Implements IPositionCollection.ClearPositions
        mcolPositions.Clear()
    End Sub

    ''' <summary>
    ''' List.Remove uses the managers' Equals, so only that object is taken out; a manager that
    ''' isn't held leaves the list unchanged.
    ''' </summary>
    Private Sub RemovePosition(ByVal oPosition As IPositionManager) Implements IPositionCollection.RemovePosition
        mcolPositions.Remove(oPosition)
    End Sub

    Private Function ContainsPosition(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As Boolean Implements IPositionCollection.ContainsPosition
        ' All four strings are compared without regard to case, so a symbol given as "abc" finds a
        ' manager stored as "ABC".
        Return FindPosition(sAccountName, sSymbol, sCountry, sExchange, nSymbolType) IsNot Nothing
    End Function

    Private Function ContainsPosition(ByVal sID As String) As Boolean Implements IPositionCollection.ContainsPosition
        Return FindPosition(sID) IsNot Nothing
    End Function

    Private Function PositionsByAccount(ByVal sAccountName As String) As List(Of IPositionManager) Implements IPositionCollection.PositionsByAccount
        ' Returns a new list, which is empty when no manager belongs to the account, so callers
        ' can loop over it without a null check.
        Return mcolPositions.FindAll(Function(oPosition) StrComp(oPosition.AccountName, sAccountName, CompareMethod.Text) = 0)
    End Function

    ''' <summary>
    ''' A manager whose ID is already held is not added again.
    ''' </summary>
    Private Sub AddPosition(ByVal oPosition As IPositionManager) Implements IPositionCollection.AddPosition
        ' The ID compare ignores case, so a manager with ID "a1" is refused when "A1" is already
        ' held.
        If FindPosition(oPosition.ID) Is Nothing Then mcolPositions.Add(oPosition)
    End Sub

    Private Function NumActive(ByVal sAccountName As String) As Integer Implements IPositionCollection.NumActive
        ' Counts sub-positions, not managers: if an account has two managers with 2 and 1 active
        ' sub-positions, the result is 3.
        Dim nCount As Integer
        For Each oPosition As IPositionManager In PositionsByAccount(sAccountName)
            nCount += oPosition.NumActive()
        Next
        Return nCount
    End Function

    Private Function NumPending(ByVal sAccountName As String) As Integer Implements IPositionCollection.NumPending
        Dim nCount As Integer
        ' Same sum as NumActive, over each manager's count of sub-positions with a buy or sell
        ' still working; 0 for an unknown account.
        For Each oPosition As IPositionManager In PositionsByAccount(sAccountName)
            nCount += oPosition.NumPending()
        Next
        Return nCount
    End Function

    ''' <summary>
    ''' The distinct instruments held, for one account or for all when the name is empty. The
    ''' arrays are replaced only when there is something to return.
    ''' </summary>
    Private Function GetSymbols(ByVal sAccountName As String, ByRef asSymbols() As String, ByRef asCountries() As String, ByRef asExchanges() As String, ByRef anSymbolTypes() As enuSymbolType) As Integer Implements IPositionCollection.GetSymbols
        ' Passes the whole list, so the helper does the account filtering itself.
        Return CBrokerUtils.GetSymbols(mcolPositions, sAccountName, asSymbols, asCountries, asExchanges, anSymbolTypes)
    End Function

    Private Property Position(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As IPositionManager Implements IPositionCollection.Position
        Get
            Return FindPosition(sAccountName, sSymbol, sCountry, sExchange, nSymbolType)
        End Get
        Set(ByVal oValue As IPositionManager)
            ' The lookup uses the keys given, not oValue's own keys. A match is overwritten at its
            ' index so the order holds; with no match, oValue is appended.
            Dim oOld As IPositionManager = FindPosition(sAccountName, sSymbol, sCountry, sExchange, nSymbolType)
            If oOld IsNot Nothing Then mcolPositions(mcolPositions.IndexOf(oOld)) = oValue Else mcolPositions.Add(oValue)
        End Set
    End Property

    Private Property Position(ByVal sID As String) As IPositionManager Implements IPositionCollection.Position
        Get
            Return FindPosition(sID)
        End Get
        Set(ByVal oValue As IPositionManager)
            ' Same replace-or-append as the five-key setter, but matched by ID without regard to
            ' case.
            Dim oOld As IPositionManager = FindPosition(sID)
            If oOld IsNot Nothing Then mcolPositions(mcolPositions.IndexOf(oOld)) = oValue Else mcolPositions.Add(oValue)
        End Set
    End Property

    Private ReadOnly Property Positions() As List(Of IPositionManager) Implements IPositionCollection.Positions
        Get
            ' Only the list is copied, so the managers in it are the same objects the collection
            ' holds.
            Return New List(Of IPositionManager)(mcolPositions)
        End Get
    End Property

    Private ReadOnly Property SubPositions() As List(Of IPosition) Implements IPositionCollection.SubPositions
        Get
            ' Flattens the sub-positions of every manager into one list.
            Return CBrokerUtils.SubPositions(mcolPositions)
        End Get
    End Property

    Private ReadOnly Property SubPositionsVB6() As IPosition() Implements IPositionCollection.SubPositionsVB6
        Get
            ' The same flattened sub-positions as SubPositions, handed back as an array.
            Return CBrokerUtils.SubPositions(mcolPositions).ToArray()
        End Get
    End Property

    Private ReadOnly Property SubPositionsByAccount(ByVal sAccountName As String) As List(Of IPosition) Implements IPositionCollection.SubPositionsByAccount
        Get
            ' The managers are filtered by account first, so only that account's sub-positions are
            ' flattened.
            Return CBrokerUtils.SubPositions(PositionsByAccount(sAccountName))
        End Get
    End Property

    Private ReadOnly Property SubPositionsByAccountVB6(ByVal sAccountName As String) As IPosition() Implements IPositionCollection.SubPositionsByAccountVB6
        Get
            Return CBrokerUtils.SubPositions(PositionsByAccount(sAccountName)).ToArray()
        End Get
    End Property

    Private ReadOnly Property NumPositions() As Integer Implements IPositionCollection.NumPositions
        Get
            ' Counts managers, one per account and underlying, not their sub-positions.
            Return mcolPositions.Count
        End Get
    End Property

    Private ReadOnly Property NumPositionsByAccount(ByVal sAccountName As String) As Integer Implements IPositionCollection.NumPositionsByAccount
        Get
            Return PositionsByAccount(sAccountName).Count
        End Get
    End Property

    Private Function FindPosition(ByVal sID As String) As IPositionManager
        ' List.Find returns the first match in list order, or Nothing when there is none.
        Return mcolPositions.Find(Function(oPosition) StrComp(oPosition.ID, sID, CompareMethod.Text) = 0)
    End Function

    Private Function FindPosition(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As IPositionManager
        Return mcolPositions.Find(Function(oPosition) StrComp(oPosition.AccountName, sAccountName, CompareMethod.Text) = 0 AndAlso _
                                                      StrComp(oPosition.Symbol, sSymbol, CompareMethod.Text) = 0 AndAlso _
                                                      StrComp(oPosition.Country, sCountry, CompareMethod.Text) = 0 AndAlso _
                                                      StrComp(oPosition.Exchange, sExchange, CompareMethod.Text) = 0 AndAlso _
                                                      oPosition.SymbolType = nSymbolType)
    End Function

End Class
