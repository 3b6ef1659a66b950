Imports System
Imports System.Runtime.InteropServices


''' <summary>
''' Member order fixes the COM vtable. The overloads of PositionsByAccount and Positions are
''' exported to COM under suffixed names, so reordering them changes which name maps to which form.
''' </summary>
<Guid("E538143D-BE7F-4AEE-984B-5000711FD392")> Public Interface IPositionHistoryList
    Sub ClearPositions()

    '--------------------------------------------------------------------
    '   AddPosition
    '       Add a Position to the list
    '
    '   oHistPosition   IPosition          Position to add
    '--------------------------------------------------------------------
    Function AddPosition(ByVal oHistPosition As IPosition) As Integer

    '--------------------------------------------------------------------
    '   RemovePosition
    '       Removes a position from the list
    '
    '   oHistPosition   IPosition          Position to remove
    '--------------------------------------------------------------------
    Sub RemovePosition(ByVal oHistPosition As IPosition)

    '--------------------------------------------------------------------
    '   RemovePosition
    '       Removes a position from the list
    '
    '   nIndex  Integer                         Index of the position to remove
    '--------------------------------------------------------------------
    Sub RemovePositionAt(ByVal nIndex As Integer)

    ''' <summary>
    ''' IndexOfPosition returns the index that RemovePositionAt and the Position property take.
    ''' Removing an entry by index can shift the indexes of the entries after it.
    ''' </summary>
    Function IndexOfPosition(ByVal oHistPosition As IPosition) As Integer

    '--------------------------------------------------------------------
    '   PositionsByAccount
    '       Returns the list of Positions for an account
    '
    '   Returns:
    '        Array of IPosition objects
    '--------------------------------------------------------------------
    Function PositionsByAccount(ByVal sAccountName As String) As IPosition()

    ''' <summary>
    ''' This overload adds a Date argument, and the one-argument form returns the account's entries
    ''' without it. In COM it is exported under a suffixed name.
    ''' </summary>
    Function PositionsByAccount(ByVal sAccountName As String, ByVal dClosedDate As Date) As IPosition()

    '--------------------------------------------------------------------
    '   Position
    '       Returns a Position at the specified index
    '
    '   nIndex  Integer                         Index of the position to return
    '--------------------------------------------------------------------
    Property Position(ByVal nIndex As Integer) As IPosition

    ReadOnly Property Positions(ByVal dClosedDate As Date) As IPosition()

    ReadOnly Property Positions() As IPosition()

    ReadOnly Property NumPositions() As Integer


End Interface
