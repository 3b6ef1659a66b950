Imports System
Imports System.Runtime.InteropServices


'*********************************
'Base interface for PositionManagerBase
'*********************************
<Guid("234EA80C-FC45-45B0-A95C-232D23A18F1E")> Public Interface IPositionManager
    Inherits IComparable

    ''' <summary>
    ''' FromBinary must read the fields in exactly the order ToBinary writes them. A field added to
    ''' one method without the other misaligns every read after it.
    ''' </summary>
    Sub ToBinary(ByVal oWriter As System.IO.BinaryWriter)

    Sub FromBinary(ByVal oReader As System.IO.BinaryReader)

    ''' <summary>
    ''' Clone returns the manager type, not IPosition. Callers that need only the fields of an
    ''' existing instance use CopyProperties instead.
    ''' </summary>
    Function Clone() As IPositionManager

    Sub CopyProperties(ByVal oSource As IPositionManager)

    Sub ClearPositions()

    '--------------------------------------------------------------------
    '   RemovePosition
    '       Remove a Position from the list
    '
    '   oPosition   IPosition          Position to remove
    '--------------------------------------------------------------------
    Sub RemovePosition(ByVal oPosition As IPosition)

    ''' <summary>
    ''' This matches only on symbol and symbol type. Country and exchange are not part of the
    ''' lookup, so two positions that differ only by exchange cannot be told apart here.
    ''' </summary>
    Function ContainsPosition(ByVal sSymbol As String, ByVal nSymbolType As enuSymbolType) As Boolean

    '--------------------------------------------------------------------
    '   PositionsByType
    '       Returns the positions in 'Positions' that match a specific
    '       symbol type
    '
    '   Arguments:
    '       nSymbolType    enuSymbolType    Symbol type to match
    '
    '   Returns:
    '        ArrayList of matching positions
    '--------------------------------------------------------------------
    Function PositionsByType(ByVal nSymbolType As enuSymbolType) As System.Collections.Generic.List(Of IPosition)

    '--------------------------------------------------------------------
    '   AddPosition
    '       Add a Position to the list
    '
    '   oPosition   IPosition          Position to add
    '--------------------------------------------------------------------
    Sub AddPosition(ByVal oPosition As IPosition)

    Function NumActive() As Integer

    Function NumPending() As Integer

    ''' <summary>
    ''' The utility and data manager are passed in on every call rather than held by the manager, so
    ''' each caller must supply them.
    ''' </summary>
    Function AllPositionsValue(ByVal oOTUtility As IOTUtility, ByVal oDataManager As IDataManager) As Double

    Function LongPositionsValue(ByVal oOTUtility As IOTUtility, ByVal oDataManager As IDataManager) As Double

    Function ShortPositionsValue(ByVal oOTUtility As IOTUtility, ByVal oDataManager As IDataManager) As Double

    '--------------------------------------------------------------------
    '   GetSymbols
    '       Returns an array of symbols from open positions
    '
    '   Returns:
    '       Array of symbols (empty if no symbols)
    '--------------------------------------------------------------------
    Function GetSymbols(ByRef asSymbols() As String, ByRef anSymbolTypes() As enuSymbolType) As Integer

    Property ID() As String

    Property AccountName() As String

    Property Symbol() As String

    Property Country() As String

    Property Exchange() As String

    Property SymbolType() As enuSymbolType

    ''' <summary>
    ''' Position is keyed by symbol and symbol type only, like ContainsPosition.
    ''' </summary>
    Property Position(ByVal sSymbol As String, ByVal nSymbolType As enuSymbolType) As IPosition

    ReadOnly Property Positions() As System.Collections.Generic.List(Of IPosition)

    ReadOnly Property NumPositions() As Integer

    ReadOnly Property NumPositionsByType(ByVal nSymbolType As enuSymbolType) As Integer

End Interface
