Imports System
Imports System.Runtime.InteropServices


'***********************************
'Base interface for the PositionCollectionBase class
'***********************************
<Guid("CFDD65F0-ABB3-440A-95DA-FF9A5C060AF0")> Public Interface IPositionCollection


    ''' <summary>
    ''' This clears the whole collection; the interface has no per-account clear. To drop one
    ''' account's positions, call RemovePosition for each entry in PositionsByAccount.
    ''' </summary>
    Sub ClearPositions()

    '--------------------------------------------------------------------
    '   RemovePosition
    '       Remove a Position from the list
    '
    '   oPosition   IPositionManager          Position to remove
    '--------------------------------------------------------------------
    Sub RemovePosition(ByVal oPosition As IPositionManager)

    ''' <summary>
    ''' This overload finds a position by account, symbol, country, exchange and symbol type. The
    ''' next one finds it by ID. COM type export gives overloads numbered names, so COM callers see
    ''' the second one under a suffixed name.
    ''' </summary>
    Function ContainsPosition(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As Boolean

    Function ContainsPosition(ByVal sID As String) As Boolean

    '--------------------------------------------------------------------
    '   PositionsByAccount
    '       Returns the positions in 'Positions' that match a specific
    '       account
    '
    '   Arguments:
    '       sAccountName    String          Account to match
    '
    '   Returns:
    '        ArrayList of maching positions
    '--------------------------------------------------------------------
    Function PositionsByAccount(ByVal sAccountName As String) As System.Collections.Generic.List(Of IPositionManager)

    '--------------------------------------------------------------------
    '   AddPosition
    '       Add a Position to the list
    '
    '   oPosition   IPositionManager          Position to add
    '--------------------------------------------------------------------
    Sub AddPosition(ByVal oPosition As IPositionManager)

    ''' <summary>
    ''' NumActive and NumPending count a single account, while NumPositions counts every position.
    ''' </summary>
    Function NumActive(ByVal sAccountName As String) As Integer

    Function NumPending(ByVal sAccountName As String) As Integer

    '--------------------------------------------------------------------
    '   Symbols
    '       Returns an array of symbols from open positions for an
    '       account (entire database if account is empty)
    '
    '   Arguments:
    '       sAccountName        String      Account for which to return 
    '                                       symbols. Entire database if
    '                                       empty.
    '   Returns:
    '       Array of symbols (empty if no symbols)
    '--------------------------------------------------------------------
    Function GetSymbols(ByVal sAccountName As String, ByRef asSymbols() As String, ByRef asCountries() As String, ByRef asExchanges() As String, ByRef anSymbolTypes() As enuSymbolType) As Integer

    ''' <summary>
    ''' This overload is keyed by account, symbol, country, exchange and symbol type, and the next
    ''' by ID. They are exported to COM under distinct names.
    ''' </summary>
    Property Position(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As IPositionManager

    Property Position(ByVal sID As String) As IPositionManager

    '--------------------------------------------------------------------
    '   Position
    '       Returns the list of Positions. 
    '
    '   Returns:
    '        ArrayList ofPositions
    '--------------------------------------------------------------------
    ReadOnly Property Positions() As System.Collections.Generic.List(Of IPositionManager)

    ''' <summary>
    ''' Generic types are not visible to COM. The List form serves .NET callers, and the VB6 form
    ''' below returns a plain array for COM and VB6 callers.
    ''' </summary>
    ReadOnly Property SubPositions() As System.Collections.Generic.List(Of IPosition)

    ReadOnly Property SubPositionsVB6() As IPosition()

    '--------------------------------------------------------------------
    '   SubPositions
    '       Returns the list of Positions for an Account. 
    '
    '   Arguments:
    '        sAccountName        String             Account to match
    '
    '   Returns:
    '        ArrayList ofPositions
    '--------------------------------------------------------------------
    ReadOnly Property SubPositionsByAccount(ByVal sAccountName As String) As System.Collections.Generic.List(Of IPosition)

    ''' <summary>
    ''' This is the plain-array form of SubPositionsByAccount, for callers that cannot use a generic
    ''' List.
    ''' </summary>
    ReadOnly Property SubPositionsByAccountVB6(ByVal sAccountName As String) As IPosition()

    ReadOnly Property NumPositions() As Integer

    '--------------------------------------------------------------------
    '   NumPositions
    '       Returns the Number of Open Positions for an Account
    '
    '   Arguments:
    '        sAccountName        String             Account to match
    '--------------------------------------------------------------------
    ReadOnly Property NumPositionsByAccount(ByVal sAccountName As String) As Integer
End Interface
