' Holds one broker account's figures as plain stored values: balances, buying power, profit and
' loss, daily counters, permissions, a commissions object and a list of cash transactions. All
' access goes through privately implemented IAccount members, so callers must hold the object as
' IAccount. Clone builds a copy through CopyProperties. ToBinary and FromBinary write and read
' every field in one fixed order, so they must change together. No figure is derived from another
' here; each holds whatever was last set, copied or read.
Imports System.IO
Imports VTBase80

''' <summary>
''' A broker account: balances, buying power, permissions, commissions and the list of cash
''' transactions (deposits, withdrawals, fees). Its binary form is what the account database
''' stores.
''' </summary>
Public Class CAccount
    Implements IAccount

    ''' <summary>
    ''' Text fields start empty rather than Nothing, so a new account has empty strings until they
    ''' are set.
    ''' </summary>
    Private msAccountName As String = ""
    Private msAccountNumber As String = ""
    ''' <summary>
    ''' A new account is a cash account, and taxable (see mnTaxType), until it is set or read
    ''' otherwise.
    ''' </summary>
    Private mnAccountType As IAccount.enuAccountType = IAccount.enuAccountType.enuCash
    Private mbDefaultAccount As Boolean
    Private msBank As String = ""
    Private msBranch As String = ""
    ''' <summary>
    ''' The Current and Morning groups are stored separately; nothing in this class computes one
    ''' from the other.
    ''' </summary>
    Private mdCredit As Double
    Private mdCurrentBP As Double
    Private mdCurrentCash As Double
    Private mdCurrentEquity As Double
    Private mdLongPositionsValue As Double
    Private mdShortPositionsValue As Double
    ''' <summary>
    ''' This is a separately stored value, not a sum of the long and short values.
    ''' </summary>
    Private mdTotalPositionsValue As Double
    Private mdCurrentExcess As Double
    Private msCustomerInfo As String = ""
    ''' <summary>
    ''' This is only a flag. FromBinary reads it from the stream like any other field rather than
    ''' setting it to True.
    ''' </summary>
    Private mbLoaded As Boolean
    Private mdRealizedPL As Double
    Private mdUnrealizedPL As Double
    Private mbRequireNotificationConfirmation As Boolean
    Private mdMargin As Double
    Private mdMorningBP As Double
    Private mdMorningCash As Double
    Private mdMorningEquity As Double
    Private mdMorningExcess As Double
    Private mdMorningOvernightBP As Double
    Private mdOpeningBalance As Double
    ''' <summary>
    ''' This is a Single, unlike the other figures, so it takes 4 bytes in the binary form.
    ''' </summary>
    Private mfQuantityToday As Single
    Private mnTaxType As IAccount.enuTaxType = IAccount.enuTaxType.enuTaxable
    Private mnTradesToday As Integer
    Private mbPermedForEquities As Boolean
    Private mbPermedForFutures As Boolean
    Private mbPermedForForex As Boolean
    Private mbPermedForOptions As Boolean
    ''' <summary>
    ''' The constructor creates this object. CopyProperties and FromBinary write into it, so both
    ''' need it to be non-Nothing.
    ''' </summary>
    Private moCommissions As ICommissions
    ''' <summary>
    ''' Transactions are kept in the order they were added. That order is the 0-based numbering used
    ''' by Transaction, EditTransaction and DeleteTransaction.
    ''' </summary>
    Private matTransactions As New List(Of IAccount.TypeAccountTransaction)

    Public Sub New()
        ' Each account starts with its own commissions object, which CopyProperties and FromBinary
        ' fill in place rather than replace.
        moCommissions = New VTUtility80.CCommissions
    End Sub

    ''' <summary>
    ''' Builds a fresh account, which has its own commissions object, and fills it through
    ''' CopyProperties.
    ''' </summary>
    Private Function IAccount_Clone() As IAccount Implements IAccount.Clone
        Dim oClone As IAccount = New CAccount
        oClone.CopyProperties(Me)
        Return oClone
    End Function

    ''' <summary>
    ''' Copies every value, the commissions and the transactions (as a new list).
    ''' </summary>
    Private Sub IAccount_CopyProperties(ByVal oSource As IAccount) Implements IAccount.CopyProperties
        msAccountName = oSource.AccountName
        msAccountNumber = oSource.AccountNumber
        mnAccountType = oSource.AccountType
        mbDefaultAccount = oSource.DefaultAccount
        msBank = oSource.Bank
        msBranch = oSource.Branch
        mdCredit = oSource.Credit
        mdCurrentBP = oSource.CurrentBP
        mdCurrentCash = oSource.CurrentCash
        mdCurrentEquity = oSource.CurrentEquity
        mdLongPositionsValue = oSource.LongPositionsValue
        mdShortPositionsValue = oSource.ShortPositionsValue
        mdTotalPositionsValue = oSource.TotalPositionsValue
        mdCurrentExcess = oSource.CurrentExcess
        msCustomerInfo = oSource.CustomerInfo
        mbLoaded = oSource.Loaded
        mdRealizedPL = oSource.RealizedPL
        mdUnrealizedPL = oSource.UnrealizedPL
        mbRequireNotificationConfirmation = oSource.RequireNotificationConfirmation
        mdMargin = oSource.Margin
        mdMorningBP = oSource.MorningBP
        mdMorningCash = oSource.MorningCash
        mdMorningEquity = oSource.MorningEquity
        mdMorningExcess = oSource.MorningExcess
        mdMorningOvernightBP = oSource.MorningOvernightBP
        mdOpeningBalance = oSource.OpeningBalance
        mfQuantityToday = oSource.QuantityToday
        mnTaxType = oSource.TaxType
        mnTradesToday = oSource.TradesToday
        mbPermedForEquities = oSource.PermedForEquities
        mbPermedForFutures = oSource.PermedForFutures
        mbPermedForForex = oSource.PermedForForex
        mbPermedForOptions = oSource.PermedForOptions
        ' The source's commissions are handed to this account's own object instead of taking the
        ' source's reference, so the two accounts keep separate commissions objects.
        moCommissions.SetCommissions(oSource.Commissions)
        ' Transactions comes back as an array, and a new list is built from it, so adding or
        ' deleting a transaction in one account leaves the other's list as it was.
        matTransactions = New List(Of IAccount.TypeAccountTransaction)(oSource.Transactions)
    End Sub

    ''' <summary>
    ''' Writes the account's values, its commissions and its transactions, in the order
    ''' FromBinary reads them.
    ''' </summary>
    Private Sub IAccount_ToBinary(ByVal oWriter As BinaryWriter) Implements IAccount.ToBinary
        ' Strings are written through CBinaryUtils, enums as Int32, and Booleans, Doubles and the
        ' Single in BinaryWriter's fixed sizes. Moving or adding a field here without the same
        ' change in FromBinary shifts every later read, and records stored in the old order would
        ' no longer load.
        CBinaryUtils.StringToBinary(msAccountName, oWriter)
        CBinaryUtils.StringToBinary(msAccountNumber, oWriter)
        oWriter.Write(CInt(mnAccountType))
        oWriter.Write(mbDefaultAccount)
        CBinaryUtils.StringToBinary(msBank, oWriter)
        CBinaryUtils.StringToBinary(msBranch, oWriter)
        oWriter.Write(mdCredit)
        oWriter.Write(mdCurrentBP)
        oWriter.Write(mdCurrentCash)
        oWriter.Write(mdCurrentEquity)
        oWriter.Write(mdLongPositionsValue)
        oWriter.Write(mdShortPositionsValue)
        oWriter.Write(mdTotalPositionsValue)
        oWriter.Write(mdCurrentExcess)
        CBinaryUtils.StringToBinary(msCustomerInfo, oWriter)
        oWriter.Write(mbLoaded)
        oWriter.Write(mdRealizedPL)
        oWriter.Write(mdUnrealizedPL)
        oWriter.Write(mbRequireNotificationConfirmation)
        oWriter.Write(mdMargin)
        oWriter.Write(mdMorningBP)
        oWriter.Write(mdMorningCash)
        oWriter.Write(mdMorningEquity)
        oWriter.Write(mdMorningExcess)
        oWriter.Write(mdMorningOvernightBP)
        oWriter.Write(mdOpeningBalance)
        oWriter.Write(mfQuantityToday)
        oWriter.Write(CInt(mnTaxType))
        oWriter.Write(mnTradesToday)
        oWriter.Write(mbPermedForEquities)
        oWriter.Write(mbPermedForFutures)
        oWriter.Write(mbPermedForForex)
        oWriter.Write(mbPermedForOptions)
        ' The commissions write their own block between the account fields and the transactions.
        ' FromBinary must hand the reader to the commissions at the same point.
        moCommissions.ToBinary(oWriter)
        ' The count comes first so the reader knows how many records follow. With two
        ' transactions, the stream holds 2 and then two records of date, type, amount and memo.
        oWriter.Write(matTransactions.Count)
        For Each tTrans As IAccount.TypeAccountTransaction In matTransactions
            ' Dates are stored as OLE Automation doubles, so a date comes back only to that
            ' format's precision and with an unspecified DateTimeKind.
            oWriter.Write(tTrans.dTransDate.ToOADate())
            oWriter.Write(CInt(tTrans.nTransType))
            oWriter.Write(tTrans.dAmount)
            CBinaryUtils.StringToBinary(tTrans.sMemo, oWriter)
        Next
    End Sub

    ''' <summary>
    ''' Reads the fields ToBinary wrote, in the same order, and overwrites every value of this
    ''' account. The reader must be positioned at the start of an account record.
    ''' </summary>
    Private Sub IAccount_FromBinary(ByVal oReader As BinaryReader) Implements IAccount.FromBinary
        Dim nCount As Integer
        Dim tTrans As IAccount.TypeAccountTransaction

        msAccountName = CBinaryUtils.StringFromBinary(oReader)
        msAccountNumber = CBinaryUtils.StringFromBinary(oReader)
        ' The Int32 is cast with no range check, so an unknown number becomes an enum value with
        ' no named member.
        mnAccountType = CType(oReader.ReadInt32(), IAccount.enuAccountType)
        mbDefaultAccount = oReader.ReadBoolean()
        msBank = CBinaryUtils.StringFromBinary(oReader)
        msBranch = CBinaryUtils.StringFromBinary(oReader)
        mdCredit = oReader.ReadDouble()
        mdCurrentBP = oReader.ReadDouble()
        mdCurrentCash = oReader.ReadDouble()
        mdCurrentEquity = oReader.ReadDouble()
        mdLongPositionsValue = oReader.ReadDouble()
        mdShortPositionsValue = oReader.ReadDouble()
        mdTotalPositionsValue = oReader.ReadDouble()
        mdCurrentExcess = oReader.ReadDouble()
        msCustomerInfo = CBinaryUtils.StringFromBinary(oReader)
        mbLoaded = oReader.ReadBoolean()
        mdRealizedPL = oReader.ReadDouble()
        mdUnrealizedPL = oReader.ReadDouble()
        mbRequireNotificationConfirmation = oReader.ReadBoolean()
        mdMargin = oReader.ReadDouble()
        mdMorningBP = oReader.ReadDouble()
        mdMorningCash = oReader.ReadDouble()
        mdMorningEquity = oReader.ReadDouble()
        mdMorningExcess = oReader.ReadDouble()
        mdMorningOvernightBP = oReader.ReadDouble()
        mdOpeningBalance = oReader.ReadDouble()
        mfQuantityToday = oReader.ReadSingle()
        mnTaxType = CType(oReader.ReadInt32(), IAccount.enuTaxType)
        mnTradesToday = oReader.ReadInt32()
        mbPermedForEquities = oReader.ReadBoolean()
        mbPermedForFutures = oReader.ReadBoolean()
        mbPermedForForex = oReader.ReadBoolean()
        mbPermedForOptions = oReader.ReadBoolean()
        ' Reads into the existing commissions object, matching the point where ToBinary wrote
        ' them.
        moCommissions.FromBinary(oReader)
        ' The list is cleared first, so reading into an account that already has transactions
        ' replaces them rather than adding to them.
        matTransactions.Clear()
        nCount = oReader.ReadInt32()
        ' A count of 0 or less runs no passes and leaves the list empty.
        For nIndex As Integer = 1 To nCount
            tTrans = New IAccount.TypeAccountTransaction
            tTrans.dTransDate = Date.FromOADate(oReader.ReadDouble())
            tTrans.nTransType = CType(oReader.ReadInt32(), IAccount.enuTransactionType)
            tTrans.dAmount = oReader.ReadDouble()
            tTrans.sMemo = CBinaryUtils.StringFromBinary(oReader)
            matTransactions.Add(tTrans)
        Next
    End Sub

    ''' <summary>
    ''' Accounts are ordered by name, ignoring case.
    ''' </summary>
    Private Function CompareTo(ByVal oObject As Object) As Integer Implements IComparable.CompareTo
        ' Any object that is not an IAccount, including Nothing, gives -1.
        Dim oIn As IAccount = TryCast(oObject, IAccount)
        If oIn Is Nothing Then Return -1
        ' The other account's name is the first argument. So for this account "Alpha" compared
        ' with "Beta", the result is positive and Alpha sorts after Beta; sorting by this
        ' comparison runs from Z to A.
        Return String.Compare(oIn.AccountName, msAccountName, StringComparison.OrdinalIgnoreCase)
    End Function

    ''' <summary>
    ''' Appends at the end, so the new transaction's number equals the count before the call.
    ''' </summary>
    Private Sub AddTransaction(ByVal dTransDate As DateTime, ByVal nTransType As IAccount.enuTransactionType, ByVal dAmount As Double, ByVal sMemo As String) Implements IAccount.AddTransaction
        matTransactions.Add(NewTransaction(dTransDate, nTransType, dAmount, sMemo))
    End Sub

    ''' <summary>
    ''' Transactions are numbered from 0 in the order they were added.
    ''' </summary>
    Private Sub EditTransaction(ByVal nTransactionNumber As Integer, ByVal dTransDate As DateTime, ByVal nTransType As IAccount.enuTransactionType, ByVal dAmount As Double, ByVal sMemo As String) Implements IAccount.EditTransaction
        ' Replaces the whole record at that index. An index below 0, or at or past
        ' NumTransactions, makes the List throw ArgumentOutOfRangeException.
        matTransactions(nTransactionNumber) = NewTransaction(dTransDate, nTransType, dAmount, sMemo)
    End Sub

    Private Sub DeleteTransaction(ByVal nTransactionNumber As Integer) Implements IAccount.DeleteTransaction
        ' Later transactions move down by one. Deleting number 1 of 0, 1 and 2 makes the old 2
        ' become number 1, so any stored number may point elsewhere afterwards.
        matTransactions.RemoveAt(nTransactionNumber)
    End Sub

    Private Sub ClearTransactions() Implements IAccount.ClearTransactions
        matTransactions.Clear()
    End Sub

    ''' <summary>
    ''' Shared by AddTransaction and EditTransaction, so both build records the same way.
    ''' </summary>
    Private Shared Function NewTransaction(ByVal dTransDate As DateTime, ByVal nTransType As IAccount.enuTransactionType, ByVal dAmount As Double, ByVal sMemo As String) As IAccount.TypeAccountTransaction
        Dim tTrans As New IAccount.TypeAccountTransaction
        tTrans.dTransDate = dTransDate
        tTrans.nTransType = nTransType
        tTrans.dAmount = dAmount
        tTrans.sMemo = sMemo
        Return tTrans
    End Function

    Private ReadOnly Property NumTransactions() As Integer Implements IAccount.NumTransactions
        Get
            Return matTransactions.Count
        End Get
    End Property

    ''' <summary>
    ''' Uses the same 0-based numbering and range rule as EditTransaction.
    ''' </summary>
    Private ReadOnly Property Transaction(ByVal nIndex As Integer) As IAccount.TypeAccountTransaction Implements IAccount.Transaction
        Get
            Return matTransactions(nIndex)
        End Get
    End Property

    Private ReadOnly Property Transactions() As IAccount.TypeAccountTransaction() Implements IAccount.Transactions
        Get
            ' Returns a new array on every call. Replacing or resizing entries in it does not
            ' change the account's list; only the transaction methods do that.
            Return matTransactions.ToArray()
        End Get
    End Property

    ''' <summary>
    ''' The setter keeps the given object itself, so the caller and this account then share it.
    ''' CopyProperties and FromBinary later write into that shared object.
    ''' </summary>
    Private Property Commissions() As ICommissions Implements IAccount.Commissions
        Get
            Return moCommissions
        End Get
        Set(ByVal oValue As ICommissions)
            moCommissions = oValue
        End Set
    End Property

    ''' <summary>
    ''' This and the properties below only store and return their field; none checks or derives a
    ''' value. CopyProperties copies each field and ToBinary persists it.
    ''' </summary>
    Private Property IAccount_AccountName() As String Implements IAccount.AccountName
        Get
            Return msAccountName
        End Get
        Set(ByVal Value As String)
            msAccountName = Value
        End Set
    End Property

    Private Property IAccount_AccountNumber() As String Implements IAccount.AccountNumber
        Get
            Return msAccountNumber
        End Get
        Set(ByVal Value As String)
            msAccountNumber = Value
        End Set
    End Property

    Private Property IAccount_AccountType() As IAccount.enuAccountType Implements IAccount.AccountType
        Get
            Return mnAccountType
        End Get
        Set(ByVal Value As IAccount.enuAccountType)
            mnAccountType = Value
        End Set
    End Property

    Private Property IAccount_DefaultAccount() As Boolean Implements IAccount.DefaultAccount
        Get
            Return mbDefaultAccount
        End Get
        Set(ByVal Value As Boolean)
            mbDefaultAccount = Value
        End Set
    End Property

    Private Property IAccount_Bank() As String Implements IAccount.Bank
        Get
            Return msBank
        End Get
        Set(ByVal Value As String)
            msBank = Value
        End Set
    End Property

    Private Property IAccount_Branch() As String Implements IAccount.Branch
        Get
            Return msBranch
        End Get
        Set(ByVal Value As String)
            msBranch = Value
        End Set
    End Property

    Private Property IAccount_Credit() As Double Implements IAccount.Credit
        Get
            Return mdCredit
        End Get
        Set(ByVal Value As Double)
            mdCredit = Value
        End Set
    End Property

    Private Property IAccount_CurrentBP() As Double Implements IAccount.CurrentBP
        Get
            Return mdCurrentBP
        End Get
        Set(ByVal Value As Double)
            mdCurrentBP = Value
        End Set
    End Property

    Private Property IAccount_CurrentCash() As Double Implements IAccount.CurrentCash
        Get
            Return mdCurrentCash
        End Get
        Set(ByVal Value As Double)
            mdCurrentCash = Value
        End Set
    End Property

    Private Property IAccount_CurrentEquity() As Double Implements IAccount.CurrentEquity
        Get
            Return mdCurrentEquity
        End Get
        Set(ByVal Value As Double)
            mdCurrentEquity = Value
        End Set
    End Property

    Private Property IAccount_LongPositionsValue() As Double Implements IAccount.LongPositionsValue
        Get
            Return mdLongPositionsValue
        End Get
        Set(ByVal Value As Double)
            mdLongPositionsValue = Value
        End Set
    End Property

    Private Property IAccount_ShortPositionsValue() As Double Implements IAccount.ShortPositionsValue
        Get
            Return mdShortPositionsValue
        End Get
        Set(ByVal Value As Double)
            mdShortPositionsValue = Value
        End Set
    End Property

    Private Property IAccount_TotalPositionsValue() As Double Implements IAccount.TotalPositionsValue
        Get
            Return mdTotalPositionsValue
        End Get
        Set(ByVal Value As Double)
            mdTotalPositionsValue = Value
        End Set
    End Property

    Private Property IAccount_CurrentExcess() As Double Implements IAccount.CurrentExcess
        Get
            Return mdCurrentExcess
        End Get
        Set(ByVal Value As Double)
            mdCurrentExcess = Value
        End Set
    End Property

    Private Property IAccount_CustomerInfo() As String Implements IAccount.CustomerInfo
        Get
            Return msCustomerInfo
        End Get
        Set(ByVal Value As String)
            msCustomerInfo = Value
        End Set
    End Property

    ''' <summary>
    ''' Setting this flag loads nothing. It is saved and restored with the rest of the account.
    ''' </summary>
    Private Property IAccount_Loaded() As Boolean Implements IAccount.Loaded
        Get
            Return mbLoaded
        End Get
        Set(ByVal Value As Boolean)
            mbLoaded = Value
        End Set
    End Property

    Private Property IAccount_RealizedPL() As Double Implements IAccount.RealizedPL
        Get
            Return mdRealizedPL
        End Get
        Set(ByVal Value As Double)
            mdRealizedPL = Value
        End Set
    End Property

    Private Property IAccount_UnrealizedPL() As Double Implements IAccount.UnrealizedPL
        Get
            Return mdUnrealizedPL
        End Get
        Set(ByVal Value As Double)
            mdUnrealizedPL = Value
        End Set
    End Property

    Private Property IAccount_RequireNotificationConfirmation() As Boolean Implements IAccount.RequireNotificationConfirmation
        Get
            Return mbRequireNotificationConfirmation
        End Get
        Set(ByVal Value As Boolean)
            mbRequireNotificationConfirmation = Value
        End Set
    End Property

    Private Property IAccount_Margin() As Double Implements IAccount.Margin
        Get
            Return mdMargin
        End Get
        Set(ByVal Value As Double)
            mdMargin = Value
        End Set
    End Property

    Private Property IAccount_MorningBP() As Double Implements IAccount.MorningBP
        Get
            Return mdMorningBP
        End Get
        Set(ByVal Value As Double)
            mdMorningBP = Value
        End Set
    End Property

    Private Property IAccount_MorningCash() As Double Implements IAccount.MorningCash
        Get
            Return mdMorningCash
        End Get
        Set(ByVal Value As Double)
            mdMorningCash = Value
        End Set
    End Property

    Private Property IAccount_MorningEquity() As Double Implements IAccount.MorningEquity
        Get
            Return mdMorningEquity
        End Get
        Set(ByVal Value As Double)
            mdMorningEquity = Value
        End Set
    End Property

    Private Property IAccount_MorningExcess() As Double Implements IAccount.MorningExcess
        Get
            Return mdMorningExcess
        End Get
        Set(ByVal Value As Double)
            mdMorningExcess = Value
        End Set
    End Property

    Private Property IAccount_MorningOvernightBP() As Double Implements IAccount.MorningOvernightBP
        Get
            Return mdMorningOvernightBP
        End Get
        Set(ByVal Value As Double)
            mdMorningOvernightBP = Value
        End Set
    End Property

    Private Property IAccount_OpeningBalance() As Double Implements IAccount.OpeningBalance
        Get
            Return mdOpeningBalance
        End Get
        Set(ByVal Value As Double)
            mdOpeningBalance = Value
        End Set
    End Property

    ''' <summary>
    ''' This is a Single, so it keeps only about seven significant digits of whatever is set.
    ''' </summary>
    Private Property IAccount_QuantityToday() As Single Implements IAccount.QuantityToday
        Get
            Return mfQuantityToday
        End Get
        Set(ByVal Value As Single)
            mfQuantityToday = Value
        End Set
    End Property

    Private Property IAccount_TaxType() As IAccount.enuTaxType Implements IAccount.TaxType
        Get
            Return mnTaxType
        End Get
        Set(ByVal Value As IAccount.enuTaxType)
            mnTaxType = Value
        End Set
    End Property

    ''' <summary>
    ''' This class never counts or resets TradesToday or QuantityToday. A value set by a caller
    ''' stays until it is changed, copied over or read again from a stream.
    ''' </summary>
    Private Property IAccount_TradesToday() As Integer Implements IAccount.TradesToday
        Get
            Return mnTradesToday
        End Get
        Set(ByVal Value As Integer)
            mnTradesToday = Value
        End Set
    End Property

    ''' <summary>
    ''' Permissions are plain flags. No transaction method here checks them.
    ''' </summary>
    Private Property IAccount_PermedForEquities() As Boolean Implements IAccount.PermedForEquities
        Get
            Return mbPermedForEquities
        End Get
        Set(ByVal Value As Boolean)
            mbPermedForEquities = Value
        End Set
    End Property

    Private Property IAccount_PermedForFutures() As Boolean Implements IAccount.PermedForFutures
        Get
            Return mbPermedForFutures
        End Get
        Set(ByVal Value As Boolean)
            mbPermedForFutures = Value
        End Set
    End Property

    Private Property IAccount_PermedForForex() As Boolean Implements IAccount.PermedForForex
        Get
            Return mbPermedForForex
        End Get
        Set(ByVal Value As Boolean)
            mbPermedForForex = Value
        End Set
    End Property

    Private Property IAccount_PermedForOptions() As Boolean Implements IAccount.PermedForOptions
        Get
            Return mbPermedForOptions
        End Get
        Set(ByVal Value As Boolean)
            mbPermedForOptions = Value
        End Set
    End Property

End Class
