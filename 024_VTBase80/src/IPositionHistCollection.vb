Imports System
Imports System.Runtime.InteropServices


'**********************************
'Base interface for PositionHistCollectionBase
'**********************************
<Guid("35E55216-D604-44BE-8D42-4142017774DA")> Public Interface IPositionHistCollection


    ''' <summary>
    ''' This clears every entry. There is no per-account clear, so to drop one account's entries,
    ''' call RemovePosition for each result of PositionsByAccount.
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
    ''' Unlike IPositionCollection, lookup here is only by ID. There is no account, symbol, country,
    ''' exchange and type overload, so callers must keep each entry's ID.
    ''' </summary>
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
    ''' The Position property is keyed by ID alone, the same key ContainsPosition checks. Check
    ''' ContainsPosition before reading.
    ''' </summary>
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
    ''' Generic List types are not visible to COM, so this List form serves .NET callers only.
    ''' </summary>
    ReadOnly Property SubPositions() As System.Collections.Generic.List(Of IPosition)
    ''' <summary>
    ''' This is the plain-array version of SubPositions, for COM and VB6 callers that cannot take a
    ''' generic List.
    ''' </summary>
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
    ''' This is the plain-array version of SubPositionsByAccount. The SubPositionsByUnderlyer
    ''' overloads below have no array form, so COM callers cannot use them directly.
    ''' </summary>
    ReadOnly Property SubPositionsByAccountVB6(ByVal sAccountName As String) As IPosition()

    '--------------------------------------------------------------------
    '   SubPositions
    '       Returns the list of Positions for a given Underlyer Symbol
    '
    '   Arguments:
    '               Underlyer Symbol
    '
    '   Returns:
    '        ArrayList of SubPositions
    '--------------------------------------------------------------------
    ReadOnly Property SubPositionsByUnderlyer(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As System.Collections.Generic.List(Of IPosition)

    '--------------------------------------------------------------------
    '   SubPositions
    '       Returns the list of Positions for a given Underlyer Symbol and StartDate
    '
    '   Arguments:
    '               Underlyer Symbol
    '
    '   Returns:
    '        ArrayList of SubPositions
    '--------------------------------------------------------------------
    ReadOnly Property SubPositionsByUnderlyer(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal dStartDate As Date) As System.Collections.Generic.List(Of IPosition)

    ''' <summary>
    ''' NumPositions takes no account. NumPositionsByAccount below narrows the count to one account.
    ''' </summary>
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
