' Describes one trading position: its instrument (symbol, country, exchange, type, underlyer and
' option contract), its entry and exit state, running quantities and profit figures, and the
' entry/exit transactions that build it. Transactions are added, edited or deleted by number, and
' read back singly, as a count or as a whole array. Positions sort through IComparable, copy
' through Clone or CopyProperties, and round-trip through binary form.
Imports System
Imports System.Runtime.InteropServices


'************************************
'Base interface for PositionCollectionBase and PositionManagerBase
'************************************
<Guid("9942F6EB-251C-4E9C-83A3-9F3BBEF19610")> Public Interface IPosition
    Inherits IComparable

    ''' <summary>
    ''' ToBinary and FromBinary form a pair. FromBinary has to read fields in the same order and
    ''' types that ToBinary wrote them, or every later field is read from the wrong place in the
    ''' stream.
    ''' </summary>
    Sub ToBinary(ByVal oWriter As System.IO.BinaryWriter)

    Sub FromBinary(ByVal oReader As System.IO.BinaryReader)

    Function Clone() As IPosition

    Sub CopyProperties(ByVal oPositionSource As IPosition)

    '--------------------------------------------------------------------
    '   AddTransaction
    '       Add an entry/exit transaction
    '--------------------------------------------------------------------
    Sub AddTransaction(ByVal sOrderNumber As String, ByVal dTransDate As Date, ByVal nOrderAction As IOrder.enuOrderAction, ByVal nOrderType As IOrder.enuOrderType, ByVal fQuantity As Single, ByVal dPrice As Double, ByVal dCommission As Double, ByVal dFees As Double, ByVal dAmount As Double)

    ''' <summary>
    ''' Replaces the transaction numbered nTransNumber with the same fields AddTransaction takes,
    ''' except that this signature has no fees argument.
    ''' </summary>
    Sub EditTransaction(ByVal nTransNumber As Integer, ByVal sOrderNumber As String, ByVal dTransDate As Date, ByVal nOrderAction As IOrder.enuOrderAction, ByVal nOrderType As IOrder.enuOrderType, ByVal fQuantity As Single, ByVal dPrice As Double, ByVal dCommission As Double, ByVal dAmount As Double)

    '--------------------------------------------------------------------
    '   DeleteTransaction
    '       Delete an entry/exit transaction
    '
    '   nTransNumber    Integer     Number of transaction
    '--------------------------------------------------------------------
    Sub DeleteTransaction(ByVal nTransNumber As Integer)

    Property AccountName() As String

    Property Symbol() As String

    Property Country() As String

    Property Exchange() As String

    Property SymbolType() As enuSymbolType

    Property UnderlyerSymbol() As String

    Property UnderlyerCountry() As String

    Property UnderlyerExchange() As String

    Property UnderlyerSymbolType() As enuSymbolType

    Property ManagerID() As String

    Property OptionContract() As IOption 'Valid for Call/Put only

    Property PriceFactor() As Double

    Property Margin() As Double

    Property Advisor() As Integer

    Property Memo() As String

    Property Periodicity() As enuPeriodicity

    Property Compression() As Short

    Property EntryDate() As Date

    Property ExitDate() As Date

    Property EntryPrice() As Double

    Property ExitPrice() As Double

    Property BarEntryDate() As Date

    Property BarExitDate() As Date

    Property LastPrice() As Double

    Property AggregateQuantity() As Single

    Property CloseableQuantity() As Single

    Property PendingBuyQuantity() As Single

    Property PendingSellQuantity() As Single

    Property BarsInTrade() As Integer

    Property CurrentPL() As Double

    Property RealizedPL() As Double

    Property CurrentCommission() As Double

    ReadOnly Property NumTransactions() As Integer

    ''' <summary>
    ''' Returns the structure by value. Changing fields of the returned copy leaves the position
    ''' untouched, so edits go through EditTransaction.
    ''' </summary>
    ReadOnly Property Transaction(ByVal nIndex As Integer) As TypePositionTransaction

    ReadOnly Property Transactions() As TypePositionTransaction()

    ''' <summary>
    ''' Its fields match AddTransaction's parameters one for one. The BStr attribute makes
    ''' sOrderNumber marshal as a COM BSTR when the structure crosses into COM code.
    ''' </summary>
    <Guid("CFEFCAFF-D086-41DF-9647-B09A718D7424")> Structure TypePositionTransaction
        <MarshalAs(UnmanagedType.BStr)> Public sOrderNumber As String
        Public dTransDate As Date
        Public nOrderAction As IOrder.enuOrderAction
        Public nOrderType As IOrder.enuOrderType
        Public fQuantity As Single
        Public dPrice As Double
        Public dCommission As Double
        Public dFees As Double
        Public dAmount As Double
    End Structure ' TypePositionTransaction
End Interface
