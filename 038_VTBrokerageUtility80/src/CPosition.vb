' Holds one position's instrument, entry and exit data, quantities, profit and loss, and its
' transactions, and turns all of it into a binary record and back. ToBinary and FromBinary mirror
' each other field for field: nine strings and 134 bytes of fixed-width values, then an Int32
' count with that many transactions, then an option contract only when the symbol type is Option.
' Clone builds a new CPosition and fills it through CopyProperties, which copies the option
' contract and the transaction list. Transactions are addressed by zero-based index in insertion
' order.
Imports System.IO
Imports VTBase80

''' <summary>
''' One position (a sub-position of its manager): the instrument, entry and exit, quantities,
''' profit and the transactions (fills) that built it. Its binary form is what the position
''' database stores.
''' </summary>
Public Class CPosition
    Implements IPosition

    ''' <summary>
    ''' Strings start as empty strings, not Nothing, so every string getter returns a string on a
    ''' new position.
    ''' </summary>
    Private msAccountName As String = ""
    Private msSymbol As String = ""
    Private msCountry As String = ""
    Private msExchange As String = ""
    Private mnSymbolType As enuSymbolType
    Private msUnderlyerSymbol As String = ""
    Private msUnderlyerCountry As String = ""
    Private msUnderlyerExchange As String = ""
    Private mnUnderlyerSymbolType As enuSymbolType
    Private msManagerID As String = ""
    Private mdPriceFactor As Double
    Private mdMargin As Double
    Private mnAdvisor As Integer
    Private msMemo As String = ""
    Private mnPeriodicity As enuPeriodicity
    Private mnCompression As Short
    ''' <summary>
    ''' All four dates start from the same value that CDBUtils.CleanDate returns for Date.MinValue.
    ''' </summary>
    Private mdEntryDate As Date = CDBUtils.CleanDate(Date.MinValue)
    Private mdExitDate As Date = CDBUtils.CleanDate(Date.MinValue)
    Private mdEntryPrice As Double
    Private mdExitPrice As Double
    Private mdBarEntryDate As Date = CDBUtils.CleanDate(Date.MinValue)
    Private mdBarExitDate As Date = CDBUtils.CleanDate(Date.MinValue)
    Private mdLastPrice As Double
    Private mfAggregateQuantity As Single
    Private mfCloseableQuantity As Single
    Private mfPendingBuyQuantity As Single
    Private mfPendingSellQuantity As Single
    Private mnBarsInTrade As Integer
    Private mdCurrentPL As Double
    Private mdRealizedPL As Double
    Private mdCurrentCommission As Double
    ''' <summary>
    ''' Read and written only for option positions; for other symbol types it can stay Nothing.
    ''' </summary>
    Private moOptionContract As IOption
    ''' <summary>
    ''' Transactions in insertion order. The list index is the transaction number used by
    ''' Transaction, EditTransaction and DeleteTransaction.
    ''' </summary>
    Private matTransactions As New List(Of IPosition.TypePositionTransaction)

    Private Function IPosition_Clone() As IPosition Implements IPosition.Clone
        ' Built as a fresh CPosition, so its transaction list and option contract come from
        ' CopyProperties, not from references shared with this one.
        Dim oClone As IPosition = New CPosition
        oClone.CopyProperties(Me)
        Return oClone
    End Function

    ''' <summary>
    ''' Copies every value and the transactions; an option contract is copied, not shared.
    ''' </summary>
    Private Sub IPosition_CopyProperties(ByVal oSource As IPosition) Implements IPosition.CopyProperties
        ' Each value is read through the IPosition properties of oSource, so the source can be any
        ' IPosition implementation, not only a CPosition.
        msAccountName = oSource.AccountName
        msSymbol = oSource.Symbol
        msCountry = oSource.Country
        msExchange = oSource.Exchange
        mnSymbolType = oSource.SymbolType
        msUnderlyerSymbol = oSource.UnderlyerSymbol
        msUnderlyerCountry = oSource.UnderlyerCountry
        msUnderlyerExchange = oSource.UnderlyerExchange
        mnUnderlyerSymbolType = oSource.UnderlyerSymbolType
        msManagerID = oSource.ManagerID
        mdPriceFactor = oSource.PriceFactor
        mdMargin = oSource.Margin
        mnAdvisor = oSource.Advisor
        msMemo = oSource.Memo
        mnPeriodicity = oSource.Periodicity
        mnCompression = oSource.Compression
        mdEntryDate = oSource.EntryDate
        mdExitDate = oSource.ExitDate
        mdEntryPrice = oSource.EntryPrice
        mdExitPrice = oSource.ExitPrice
        mdBarEntryDate = oSource.BarEntryDate
        mdBarExitDate = oSource.BarExitDate
        mdLastPrice = oSource.LastPrice
        mfAggregateQuantity = oSource.AggregateQuantity
        mfCloseableQuantity = oSource.CloseableQuantity
        mfPendingBuyQuantity = oSource.PendingBuyQuantity
        mfPendingSellQuantity = oSource.PendingSellQuantity
        mnBarsInTrade = oSource.BarsInTrade
        mdCurrentPL = oSource.CurrentPL
        mdRealizedPL = oSource.RealizedPL
        mdCurrentCommission = oSource.CurrentCommission
        ' The contract is cloned so either position can change its contract without touching the
        ' other. A source with no contract leaves this position with none, even if it had one
        ' before.
        If oSource.OptionContract Is Nothing Then
            moOptionContract = Nothing
        Else
            moOptionContract = oSource.OptionContract.Clone()
        End If
        ' Transactions comes back as an array and a new list is built from it, so adding or
        ' deleting transactions on either position leaves the other's list alone.
        matTransactions = New List(Of IPosition.TypePositionTransaction)(oSource.Transactions)
    End Sub

    ''' <summary>
    ''' Writes the values, the transactions and, for an option, its contract, in the order
    ''' FromBinary reads them.
    ''' </summary>
    Private Sub IPosition_ToBinary(ByVal oWriter As BinaryWriter) Implements IPosition.ToBinary
        ' Strings go through CBinaryUtils in the same order FromBinary reads them. Swapping two
        ' string fields in one method but not the other would put each value into the wrong field
        ' on read, with no error.
        CBinaryUtils.StringToBinary(msAccountName, oWriter)
        CBinaryUtils.StringToBinary(msSymbol, oWriter)
        CBinaryUtils.StringToBinary(msCountry, oWriter)
        CBinaryUtils.StringToBinary(msExchange, oWriter)
        ' Enums are written here as four-byte Int32, unlike the Int16 used for orders, and
        ' FromBinary reads them back with ReadInt32.
        oWriter.Write(CInt(mnSymbolType))
        CBinaryUtils.StringToBinary(msUnderlyerSymbol, oWriter)
        CBinaryUtils.StringToBinary(msUnderlyerCountry, oWriter)
        CBinaryUtils.StringToBinary(msUnderlyerExchange, oWriter)
        oWriter.Write(CInt(mnUnderlyerSymbolType))
        CBinaryUtils.StringToBinary(msManagerID, oWriter)
        oWriter.Write(mdPriceFactor)
        oWriter.Write(mdMargin)
        oWriter.Write(mnAdvisor)
        CBinaryUtils.StringToBinary(msMemo, oWriter)
        oWriter.Write(CInt(mnPeriodicity))
        ' Compression is a Short, so it takes two bytes, the only two-byte value in the fixed
        ' part.
        oWriter.Write(mnCompression)
        ' Dates are stored as OLE Automation doubles and rebuilt with Date.FromOADate.
        oWriter.Write(mdEntryDate.ToOADate())
        oWriter.Write(mdExitDate.ToOADate())
        oWriter.Write(mdEntryPrice)
        oWriter.Write(mdExitPrice)
        oWriter.Write(mdBarEntryDate.ToOADate())
        oWriter.Write(mdBarExitDate.ToOADate())
        oWriter.Write(mdLastPrice)
        oWriter.Write(mfAggregateQuantity)
        oWriter.Write(mfCloseableQuantity)
        oWriter.Write(mfPendingBuyQuantity)
        oWriter.Write(mfPendingSellQuantity)
        oWriter.Write(mnBarsInTrade)
        oWriter.Write(mdCurrentPL)
        oWriter.Write(mdRealizedPL)
        oWriter.Write(mdCurrentCommission)
        ' The count comes before the transactions so FromBinary knows how many to read. With three
        ' transactions this writes 3, then three records of one string plus 52 bytes each.
        oWriter.Write(matTransactions.Count)
        For Each tTrans As IPosition.TypePositionTransaction In matTransactions
            CBinaryUtils.StringToBinary(tTrans.sOrderNumber, oWriter)
            oWriter.Write(tTrans.dTransDate.ToOADate())
            ' Order action and order type are widened to Int32 for storage.
            oWriter.Write(CInt(tTrans.nOrderAction))
            oWriter.Write(CInt(tTrans.nOrderType))
            oWriter.Write(tTrans.fQuantity)
            oWriter.Write(tTrans.dPrice)
            oWriter.Write(tTrans.dCommission)
            oWriter.Write(tTrans.dFees)
            oWriter.Write(tTrans.dAmount)
        Next
        ' The contract's bytes follow the last transaction, so FromBinary has to read it last as
        ' well.
        If mnSymbolType = enuSymbolType.Option Then moOptionContract.ToBinary(oWriter)
    End Sub

    Private Sub IPosition_FromBinary(ByVal oReader As BinaryReader) Implements IPosition.FromBinary
        Dim nCount As Integer
        Dim tTrans As IPosition.TypePositionTransaction

        ' Every read must match the type and order written in ToBinary; one read of the wrong
        ' width shifts every later field.
        msAccountName = CBinaryUtils.StringFromBinary(oReader)
        msSymbol = CBinaryUtils.StringFromBinary(oReader)
        msCountry = CBinaryUtils.StringFromBinary(oReader)
        msExchange = CBinaryUtils.StringFromBinary(oReader)
        ' CType accepts any Int32, so a stored number that is not a defined enuSymbolType still
        ' loads.
        mnSymbolType = CType(oReader.ReadInt32(), enuSymbolType)
        msUnderlyerSymbol = CBinaryUtils.StringFromBinary(oReader)
        msUnderlyerCountry = CBinaryUtils.StringFromBinary(oReader)
        msUnderlyerExchange = CBinaryUtils.StringFromBinary(oReader)
        mnUnderlyerSymbolType = CType(oReader.ReadInt32(), enuSymbolType)
        msManagerID = CBinaryUtils.StringFromBinary(oReader)
        mdPriceFactor = oReader.ReadDouble()
        mdMargin = oReader.ReadDouble()
        mnAdvisor = oReader.ReadInt32()
        msMemo = CBinaryUtils.StringFromBinary(oReader)
        mnPeriodicity = CType(oReader.ReadInt32(), enuPeriodicity)
        ' ReadInt16 matches the two-byte Short written for Compression.
        mnCompression = oReader.ReadInt16()
        ' Date.FromOADate raises ArgumentException when the stored double is outside the range it
        ' accepts.
        mdEntryDate = Date.FromOADate(oReader.ReadDouble())
        mdExitDate = Date.FromOADate(oReader.ReadDouble())
        mdEntryPrice = oReader.ReadDouble()
        mdExitPrice = oReader.ReadDouble()
        mdBarEntryDate = Date.FromOADate(oReader.ReadDouble())
        mdBarExitDate = Date.FromOADate(oReader.ReadDouble())
        mdLastPrice = oReader.ReadDouble()
        ' The four quantities are four-byte Singles, read as aggregate, closeable, pending buy,
        ' then pending sell.
        mfAggregateQuantity = oReader.ReadSingle()
        mfCloseableQuantity = oReader.ReadSingle()
        mfPendingBuyQuantity = oReader.ReadSingle()
        mfPendingSellQuantity = oReader.ReadSingle()
        mnBarsInTrade = oReader.ReadInt32()
        mdCurrentPL = oReader.ReadDouble()
        mdRealizedPL = oReader.ReadDouble()
        mdCurrentCommission = oReader.ReadDouble()
        ' Clearing first makes FromBinary replace the transactions rather than add to those
        ' already held.
        matTransactions.Clear()
        nCount = oReader.ReadInt32()
        ' A count of 0 or less reads no transactions.
        For nIndex As Integer = 1 To nCount
            ' Each record starts from a new value, so no field carries over from the previous
            ' record.
            tTrans = New IPosition.TypePositionTransaction
            tTrans.sOrderNumber = CBinaryUtils.StringFromBinary(oReader)
            tTrans.dTransDate = Date.FromOADate(oReader.ReadDouble())
            tTrans.nOrderAction = CType(oReader.ReadInt32(), IOrder.enuOrderAction)
            tTrans.nOrderType = CType(oReader.ReadInt32(), IOrder.enuOrderType)
            tTrans.fQuantity = oReader.ReadSingle()
            tTrans.dPrice = oReader.ReadDouble()
            tTrans.dCommission = oReader.ReadDouble()
            tTrans.dFees = oReader.ReadDouble()
            tTrans.dAmount = oReader.ReadDouble()
            matTransactions.Add(tTrans)
        Next
        ' Only option positions read a contract, into a new COption. For any other symbol type the
        ' field keeps whatever it held before the read.
        If mnSymbolType = enuSymbolType.Option Then
            moOptionContract = New COption
            moOptionContract.FromBinary(oReader)
        End If
    End Sub

    ''' <summary>
    ''' Positions are ordered by account, then symbol (both ignoring case), then entry date.
    ''' </summary>
    Private Function CompareTo(ByVal oObject As Object) As Integer Implements IComparable.CompareTo
        Dim oIn As IPosition = TryCast(oObject, IPosition)
        Dim nResult As Integer

        ' Anything that is not an IPosition, Nothing included, gives -1.
        If oIn Is Nothing Then Return -1
        ' Each key is compared as String.Compare(other, this), ordinal and ignoring case, and the
        ' first nonzero result decides. Accounts "acct" and "ACCT" compare equal, so the symbols
        ' are compared next.
        nResult = String.Compare(oIn.AccountName, msAccountName, StringComparison.OrdinalIgnoreCase)
        If nResult <> 0 Then Return nResult
        nResult = String.Compare(oIn.Symbol, msSymbol, StringComparison.OrdinalIgnoreCase)
        If nResult <> 0 Then Return nResult
        ' Entry dates decide only when account and symbol both match ignoring case; equal dates
        ' give 0.
        Return oIn.EntryDate.CompareTo(mdEntryDate)
    End Function

    Private Sub AddTransaction(ByVal sOrderNumber As String, ByVal dTransDate As Date, ByVal nOrderAction As IOrder.enuOrderAction, ByVal nOrderType As IOrder.enuOrderType, ByVal fQuantity As Single, ByVal dPrice As Double, ByVal dCommission As Double, ByVal dFees As Double, ByVal dAmount As Double) Implements IPosition.AddTransaction
        ' Appends at the end, so the new transaction's number equals NumTransactions before the
        ' call.
        matTransactions.Add(NewTransaction(sOrderNumber, dTransDate, nOrderAction, nOrderType, fQuantity, dPrice, dCommission, dFees, dAmount))
    End Sub

    ''' <summary>
    ''' Transactions are numbered from 0 in the order they were added. The fees of the edited
    ''' transaction are kept.
    ''' </summary>
    Private Sub EditTransaction(ByVal nTransNumber As Integer, ByVal sOrderNumber As String, ByVal dTransDate As Date, ByVal nOrderAction As IOrder.enuOrderAction, ByVal nOrderType As IOrder.enuOrderType, ByVal fQuantity As Single, ByVal dPrice As Double, ByVal dCommission As Double, ByVal dAmount As Double) Implements IPosition.EditTransaction
        ' The whole record is replaced at the index. An index outside 0 to NumTransactions - 1
        ' raises ArgumentOutOfRangeException while the old fees are read, before anything changes.
        matTransactions(nTransNumber) = NewTransaction(sOrderNumber, dTransDate, nOrderAction, nOrderType, fQuantity, dPrice, dCommission, matTransactions(nTransNumber).dFees, dAmount)
    End Sub

    Private Sub DeleteTransaction(ByVal nTransNumber As Integer) Implements IPosition.DeleteTransaction
        ' Later transactions move down one number: deleting 1 from transactions 0, 1, 2 makes the
        ' old 2 become 1.
        matTransactions.RemoveAt(nTransNumber)
    End Sub

    Private Shared Function NewTransaction(ByVal sOrderNumber As String, ByVal dTransDate As Date, ByVal nOrderAction As IOrder.enuOrderAction, ByVal nOrderType As IOrder.enuOrderType, ByVal fQuantity As Single, ByVal dPrice As Double, ByVal dCommission As Double, ByVal dFees As Double, ByVal dAmount As Double) As IPosition.TypePositionTransaction
        ' Used by both AddTransaction and EditTransaction, so both fill every field the same way.
        Dim tTrans As New IPosition.TypePositionTransaction
        tTrans.sOrderNumber = sOrderNumber
        tTrans.dTransDate = dTransDate
        tTrans.nOrderAction = nOrderAction
        tTrans.nOrderType = nOrderType
        tTrans.fQuantity = fQuantity
        tTrans.dPrice = dPrice
        tTrans.dCommission = dCommission
        tTrans.dFees = dFees
        tTrans.dAmount = dAmount
        Return tTrans
    End Function

    Private ReadOnly Property NumTransactions() As Integer Implements IPosition.NumTransactions
        Get
            ' Counts the entries in the list; it is not derived from the quantity fields.
            Return matTransactions.Count
        End Get
    End Property

    Private ReadOnly Property Transaction(ByVal nIndex As Integer) As IPosition.TypePositionTransaction Implements IPosition.Transaction
        Get
            ' Indexed by transaction number; an index out of range raises
            ' ArgumentOutOfRangeException.
            Return matTransactions(nIndex)
        End Get
    End Property

    Private ReadOnly Property Transactions() As IPosition.TypePositionTransaction() Implements IPosition.Transactions
        Get
            ' ToArray returns a new array on each call, so replacing or removing entries in the
            ' returned array leaves the position's list unchanged.
            Return matTransactions.ToArray()
        End Get
    End Property

    Private Property OptionContract() As IOption Implements IPosition.OptionContract
        Get
            Return moOptionContract
        End Get
        Set(ByVal oValue As IOption)
            ' The setter stores the given contract itself; only CopyProperties makes a copy.
            moOptionContract = oValue
        End Set
    End Property

    Private Property IPosition_AccountName() As String Implements IPosition.AccountName
        Get
            Return msAccountName
        End Get
        Set(ByVal Value As String)
            ' AccountName is the first key CompareTo uses.
            msAccountName = Value
        End Set
    End Property

    Private Property IPosition_Symbol() As String Implements IPosition.Symbol
        Get
            Return msSymbol
        End Get
        Set(ByVal Value As String)
            ' Symbol is the second CompareTo key, after account.
            msSymbol = Value
        End Set
    End Property

    Private Property IPosition_Country() As String Implements IPosition.Country
        Get
            Return msCountry
        End Get
        Set(ByVal Value As String)
            msCountry = Value
        End Set
    End Property

    Private Property IPosition_Exchange() As String Implements IPosition.Exchange
        Get
            Return msExchange
        End Get
        Set(ByVal Value As String)
            msExchange = Value
        End Set
    End Property

    Private Property IPosition_SymbolType() As enuSymbolType Implements IPosition.SymbolType
        Get
            Return mnSymbolType
        End Get
        Set(ByVal Value As enuSymbolType)
            ' When this is Option, ToBinary writes the contract held in OptionContract, and
            ' FromBinary reads one back after the transactions.
            mnSymbolType = Value
        End Set
    End Property

    Private Property IPosition_UnderlyerSymbol() As String Implements IPosition.UnderlyerSymbol
        Get
            Return msUnderlyerSymbol
        End Get
        Set(ByVal Value As String)
            msUnderlyerSymbol = Value
        End Set
    End Property

    Private Property IPosition_UnderlyerCountry() As String Implements IPosition.UnderlyerCountry
        Get
            Return msUnderlyerCountry
        End Get
        Set(ByVal Value As String)
            msUnderlyerCountry = Value
        End Set
    End Property

    Private Property IPosition_UnderlyerExchange() As String Implements IPosition.UnderlyerExchange
        Get
            Return msUnderlyerExchange
        End Get
        Set(ByVal Value As String)
            msUnderlyerExchange = Value
        End Set
    End Property

    Private Property IPosition_UnderlyerSymbolType() As enuSymbolType Implements IPosition.UnderlyerSymbolType
        Get
            Return mnUnderlyerSymbolType
        End Get
        Set(ByVal Value As enuSymbolType)
            mnUnderlyerSymbolType = Value
        End Set
    End Property

    Private Property IPosition_ManagerID() As String Implements IPosition.ManagerID
        Get
            Return msManagerID
        End Get
        Set(ByVal Value As String)
            msManagerID = Value
        End Set
    End Property

    Private Property IPosition_PriceFactor() As Double Implements IPosition.PriceFactor
        Get
            Return mdPriceFactor
        End Get
        Set(ByVal Value As Double)
            mdPriceFactor = Value
        End Set
    End Property

    Private Property IPosition_Margin() As Double Implements IPosition.Margin
        Get
            Return mdMargin
        End Get
        Set(ByVal Value As Double)
            mdMargin = Value
        End Set
    End Property

    Private Property IPosition_Advisor() As Integer Implements IPosition.Advisor
        Get
            Return mnAdvisor
        End Get
        Set(ByVal Value As Integer)
            mnAdvisor = Value
        End Set
    End Property

    Private Property IPosition_Memo() As String Implements IPosition.Memo
        Get
            Return msMemo
        End Get
        Set(ByVal Value As String)
            msMemo = Value
        End Set
    End Property

    Private Property IPosition_Periodicity() As enuPeriodicity Implements IPosition.Periodicity
        Get
            Return mnPeriodicity
        End Get
        Set(ByVal Value As enuPeriodicity)
            mnPeriodicity = Value
        End Set
    End Property

    Private Property IPosition_Compression() As Short Implements IPosition.Compression
        Get
            Return mnCompression
        End Get
        Set(ByVal Value As Short)
            mnCompression = Value
        End Set
    End Property

    Private Property IPosition_EntryDate() As Date Implements IPosition.EntryDate
        Get
            Return mdEntryDate
        End Get
        Set(ByVal Value As Date)
            ' EntryDate is the last CompareTo key, used only when account and symbol match.
            mdEntryDate = Value
        End Set
    End Property

    Private Property IPosition_ExitDate() As Date Implements IPosition.ExitDate
        Get
            Return mdExitDate
        End Get
        Set(ByVal Value As Date)
            mdExitDate = Value
        End Set
    End Property

    Private Property IPosition_EntryPrice() As Double Implements IPosition.EntryPrice
        Get
            Return mdEntryPrice
        End Get
        Set(ByVal Value As Double)
            mdEntryPrice = Value
        End Set
    End Property

    Private Property IPosition_ExitPrice() As Double Implements IPosition.ExitPrice
        Get
            Return mdExitPrice
        End Get
        Set(ByVal Value As Double)
            mdExitPrice = Value
        End Set
    End Property

    Private Property IPosition_BarEntryDate() As Date Implements IPosition.BarEntryDate
        Get
            Return mdBarEntryDate
        End Get
        Set(ByVal Value As Date)
            mdBarEntryDate = Value
        End Set
    End Property

    Private Property IPosition_BarExitDate() As Date Implements IPosition.BarExitDate
        Get
            Return mdBarExitDate
        End Get
        Set(ByVal Value As Date)
            mdBarExitDate = Value
        End Set
    End Property

    Private Property IPosition_LastPrice() As Double Implements IPosition.LastPrice
        Get
            Return mdLastPrice
        End Get
        Set(ByVal Value As Double)
            mdLastPrice = Value
        End Set
    End Property

    Private Property IPosition_AggregateQuantity() As Single Implements IPosition.AggregateQuantity
        Get
            Return mfAggregateQuantity
        End Get
        Set(ByVal Value As Single)
            mfAggregateQuantity = Value
        End Set
    End Property

    Private Property IPosition_CloseableQuantity() As Single Implements IPosition.CloseableQuantity
        Get
            Return mfCloseableQuantity
        End Get
        Set(ByVal Value As Single)
            mfCloseableQuantity = Value
        End Set
    End Property

    Private Property IPosition_PendingBuyQuantity() As Single Implements IPosition.PendingBuyQuantity
        Get
            Return mfPendingBuyQuantity
        End Get
        Set(ByVal Value As Single)
            mfPendingBuyQuantity = Value
        End Set
    End Property

    Private Property IPosition_PendingSellQuantity() As Single Implements IPosition.PendingSellQuantity
        Get
            Return mfPendingSellQuantity
        End Get
        Set(ByVal Value As Single)
            mfPendingSellQuantity = Value
        End Set
    End Property

    Private Property IPosition_BarsInTrade() As Integer Implements IPosition.BarsInTrade
        Get
            Return mnBarsInTrade
        End Get
        Set(ByVal Value As Integer)
            mnBarsInTrade = Value
        End Set
    End Property

    Private Property IPosition_CurrentPL() As Double Implements IPosition.CurrentPL
        Get
            Return mdCurrentPL
        End Get
        Set(ByVal Value As Double)
            mdCurrentPL = Value
        End Set
    End Property

    Private Property IPosition_RealizedPL() As Double Implements IPosition.RealizedPL
        Get
            Return mdRealizedPL
        End Get
        Set(ByVal Value As Double)
            mdRealizedPL = Value
        End Set
    End Property

    Private Property IPosition_CurrentCommission() As Double Implements IPosition.CurrentCommission
        Get
            Return mdCurrentCommission
        End Get
        Set(ByVal Value As Double)
            mdCurrentCommission = Value
        End Set
    End Property

End Class
