Imports System.Collections.Generic
Imports System.Runtime.InteropServices

''' <summary>
''' The Guid fixes the COM identity of this collection interface. Accounts are keyed by name
''' throughout.
''' </summary>
<Guid("DFAF2D72-7833-4C16-9017-CF84C8F2D132")> _
Public Interface IAccountCollection
    ''' <summary>
    ''' <param name="sAccountName">The name of the account</param>
    ''' </summary>
    Default Property Account(ByVal sAccountName As String) As IAccount
    Sub ClearAccounts()

    ''' <summary>
    ''' RemoveAccount, ContainsAccount, AddAccount and the default Account property all take the
    ''' same name key.
    ''' </summary>
    Sub RemoveAccount(ByVal sAccountName As String)

    ''' <summary>
    ''' Check for existance of account in collection
    ''' <param name="sAccountName">The name of the account</param>
    ''' </summary>
    Function ContainsAccount(ByVal sAccountName As String) As Boolean

    ''' <summary>
    ''' Add the account to the collection of accounts
    ''' <param name="sAccountName">The name of the account.</param>
    ''' <param name="oAccount">The account interface.</param>
    ''' </summary>
    Sub AddAccount(ByVal sAccountName As String, ByVal oAccount As IAccount)


    ReadOnly Property DefaultAccount() As IAccount

    ReadOnly Property Accounts() As List(Of IAccount)
    ReadOnly Property NumAccounts() As Integer

    ''' <summary>
    ''' The array is ByRef so the implementation can allocate or resize it to fit the names.
    ''' </summary>
    Function GetAccountNames(ByRef asAccountNames() As String) As Integer
    ''' <summary>
    ''' Selects by name, the same key used by Account and RemoveAccount.
    ''' </summary>
    Function SetDefaultAccount(ByVal sAccountName As String) As Boolean

End Interface
