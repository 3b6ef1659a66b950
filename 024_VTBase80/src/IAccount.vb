' Defines the account contract that broker clients expose through COM interop. It covers identity
' and bank details, current and morning balances, position values, profit and loss, trading
' permissions, a commission set, and a ledger of dated, typed transactions with memos.
' AddTransaction fills the ledger, entries are changed or removed by transaction number, and
' ClearTransactions empties it. Entries are read back one at a time through the default indexed
' property or as a whole array. ToBinary and FromBinary form the persistence pair, and IComparable
' lets lists of accounts be sorted.
Imports System.IO
Imports System.Runtime.InteropServices

''' <summary>
''' The Guid fixes the COM identity of the interface, and COM clients bound to it rely on this value
''' staying the same.
''' </summary>
<Guid("5C492809-F395-4861-BE36-E44D347D9A80")> _
Public Interface IAccount
    Inherits IComparable

#Region " General Methods "
    Function Clone() As IAccount

    Sub CopyProperties(ByVal oAccountSource As IAccount)

    ''' <summary>
    ''' FromBinary has to read back exactly the fields, in the same order, that ToBinary writes,
    ''' because a BinaryReader has no field names to realign on.
    ''' </summary>
    Sub ToBinary(ByVal oWriter As BinaryWriter)
    Sub FromBinary(ByVal oReader As BinaryReader)
#End Region

    ' used for transactions
    <Guid("92C6FA17-860A-4542-904F-AB0E180167D6")> _
    Enum enuTransactionType
        ''' <summary>
        ''' Numbering starts at 1, so a fresh TypeAccountTransaction, whose nTransType defaults to
        ''' 0, holds no named member until one is assigned.
        ''' </summary>
        enuDeposit = 1
        enuWithdrawal = 2
        enuFee = 3
        ' The same members under the names the brokerage engine uses.
        acCapital = enuDeposit
        ' The names of the paper client: cash added, and cash taken (assets bought, interest paid).
        ttAdditiveTransaction = enuDeposit
        ''' <summary>
        ''' Aliases share values, so ttAssetTransaction and enuWithdrawal are both stored as 2. Code
        ''' that compares or persists them sees no difference, and ToString gives one name for both.
        ''' </summary>
        ttAssetTransaction = enuWithdrawal
        ttTradeInterest = enuFee
    End Enum

    <Guid("5FD7C5C0-91E3-4490-B520-CE4DAD71830C")> _
    Enum enuAccountType
        enuCash = 1
        enuMargin = 2
        enuGame = 3
    End Enum

    <Guid("CB84D79A-A9D9-4725-8B9B-C167625505EA")> _
    Enum enuTaxType
        enuTaxable = 1
        enuTaxDeferred = 2
        enuPaper = 3
    End Enum

#Region " Transaction Methods "
    Sub AddTransaction(ByVal dTransDate As DateTime, ByVal nTransType As enuTransactionType, ByVal dAmount As Double, ByVal sMemo As String)
    Sub EditTransaction(ByVal nTransactionNumber As Integer, ByVal dTransDate As DateTime, ByVal nTransType As enuTransactionType, ByVal dAmount As Double, ByVal sMemo As String)
    Sub DeleteTransaction(ByVal nTransactionNumber As Integer)
    Sub ClearTransactions()
#End Region

#Region " General Properties "
    ReadOnly Property NumTransactions() As Integer
    Property AccountName() As String
    Property AccountNumber() As String
    Property AccountType() As enuAccountType
    Property DefaultAccount() As Boolean
    Property Bank() As String
    Property Branch() As String
    Property Credit() As Double
    Property CurrentBP() As Double
    Property CurrentCash() As Double
    Property CurrentEquity() As Double

    Property LongPositionsValue() As Double
    Property ShortPositionsValue() As Double
    Property TotalPositionsValue() As Double

    Property CurrentExcess() As Double
    Property CustomerInfo() As String
    Property Loaded() As Boolean
    Property RealizedPL() As Double
    Property UnrealizedPL() As Double
    Property RequireNotificationConfirmation() As Boolean
    Property Margin() As Double
    Property MorningBP() As Double
    Property MorningCash() As Double
    Property MorningEquity() As Double
    Property MorningExcess() As Double
    Property MorningOvernightBP() As Double
    Property OpeningBalance() As Double
    Property QuantityToday() As Single
    Property TaxType() As enuTaxType
    Property TradesToday() As Integer
    ''' <summary>
    ''' Because this is the default property, callers can write oAccount(i) to get a single ledger
    ''' entry.
    ''' </summary>
    Default ReadOnly Property Transaction(ByVal nIndex As Integer) As TypeAccountTransaction
    ReadOnly Property Transactions() As TypeAccountTransaction()

#End Region

#Region " Trading Properties "
    Property PermedForEquities() As Boolean
    Property PermedForFutures() As Boolean
    Property PermedForForex() As Boolean
    Property PermedForOptions() As Boolean

#End Region

#Region " Commission Properties "
    Property Commissions() As ICommissions

#End Region

#Region " Account Transaction Structure "
    ''' <summary>
    ''' page 6 of instructions
    ''' </summary>
    ''' <remarks>used in IAccount.Transactions</remarks>
    <Guid("FE2D205C-936F-4148-BBCE-B0EAAF392A22")> _
    Structure TypeAccountTransaction
        ''' <summary>
        ''' sets or gets the transaction date
        ''' </summary>
        Dim dTransDate As DateTime

        ''' <summary>
        ''' fee or payment enterd into the account
        ''' </summary>
        Dim nTransType As enuTransactionType

        ''' <summary>
        ''' Fee amount 
        ''' </summary>
        Dim dAmount As Double

        ''' <summary>
        ''' Marshals the memo as a COM BSTR when the structure crosses into unmanaged code.
        ''' </summary>
        <MarshalAs(UnmanagedType.BStr)> _
        Dim sMemo As String

    End Structure
#End Region
End Interface
