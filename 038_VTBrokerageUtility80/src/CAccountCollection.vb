Imports VTBase80

''' <summary>
''' A client's accounts, kept in the order they were added and found by name (ignoring case).
''' One of them may be the default account.
''' </summary>
Public Class CAccountCollection
    Implements IAccountCollection

    Private mcolAccounts As New List(Of IAccount)

    ''' <summary>
    ''' Get returns Nothing for an unknown name; Set replaces a known account or adds it.
    ''' </summary>
    Private Property Account(ByVal sAccountName As String) As IAccount Implements IAccountCollection.Account
        Get
            Return FindAccount(sAccountName)
        End Get
        Set(ByVal oValue As IAccount)
            Dim oOld As IAccount = FindAccount(sAccountName)
            If oOld IsNot Nothing Then mcolAccounts(mcolAccounts.IndexOf(oOld)) = oValue Else mcolAccounts.Add(oValue)
        End Set
    End Property

    Private Sub ClearAccounts() Implements IAccountCollection.ClearAccounts
        mcolAccounts.Clear()
    End Sub

    Private Sub RemoveAccount(ByVal sAccountName As String) Implements IAccountCollection.RemoveAccount
        Dim oOld As IAccount = FindAccount(sAccountName)
        If oOld IsNot Nothing Then mcolAccounts.Remove(oOld)
    End Sub

    Private Function ContainsAccount(ByVal sAccountName As String) As Boolean Implements IAccountCollection.ContainsAccount
        Return FindAccount(sAccountName) IsNot Nothing
    End Function

    ''' <summary>
    ''' An account whose name is already held replaces the one held.
    ''' </summary>
    Private Sub AddAccount(ByVal sAccountName As String, ByVal oAccount As IAccount) Implements IAccountCollection.AddAccount
        Account(sAccountName) = oAccount
    End Sub

    ''' <summary>
    ''' The account marked default, else the first account, else Nothing.
    ''' </summary>
    Private ReadOnly Property DefaultAccount() As IAccount Implements IAccountCollection.DefaultAccount
        Get
            For Each oAccount As IAccount In mcolAccounts
                If oAccount.DefaultAccount Then Return oAccount
            Next
            If mcolAccounts.Count > 0 Then Return mcolAccounts(0)
            Return Nothing
        End Get
    End Property

    Private ReadOnly Property Accounts() As List(Of IAccount) Implements IAccountCollection.Accounts
        Get
            Return New List(Of IAccount)(mcolAccounts)
        End Get
    End Property

    Private ReadOnly Property NumAccounts() As Integer Implements IAccountCollection.NumAccounts
        Get
            Return mcolAccounts.Count
        End Get
    End Property

    ''' <summary>
    ''' The names in order; the array is replaced only when there are accounts. Returns the
    ''' count.
    ''' </summary>
    Private Function GetAccountNames(ByRef asAccountNames() As String) As Integer Implements IAccountCollection.GetAccountNames
        If mcolAccounts.Count = 0 Then Return 0
        ReDim asAccountNames(mcolAccounts.Count - 1)
        For nIndex As Integer = 0 To mcolAccounts.Count - 1
            asAccountNames(nIndex) = mcolAccounts(nIndex).AccountName
        Next
        Return mcolAccounts.Count
    End Function

    ''' <summary>
    ''' Marks the named account default and every other one not. False, with nothing changed,
    ''' for an unknown name.
    ''' </summary>
    Private Function SetDefaultAccount(ByVal sAccountName As String) As Boolean Implements IAccountCollection.SetDefaultAccount
        Dim oDefault As IAccount = FindAccount(sAccountName)

        If oDefault Is Nothing Then Return False
        For Each oAccount As IAccount In mcolAccounts
            oAccount.DefaultAccount = (oAccount Is oDefault)
        Next
        Return True
    End Function

    Private Function FindAccount(ByVal sAccountName As String) As IAccount
        Return mcolAccounts.Find(Function(oAccount) StrComp(oAccount.AccountName, sAccountName, CompareMethod.Text) = 0)
    End Function

End Class
