' Keeps a thread-safe map from order number to order and answers lookups over it. Each member that
' touches mcolOrders takes moOrdersLock: the write lock to add, clear, remove or replace, and the
' read lock for lookups. Each query copies its matches into a new list before releasing the lock,
' so callers iterate without holding it. Text matches on account, symbol, country and exchange use
' StrComp with CompareMethod.Text, so they ignore case. OrdersVB6 and GetSymbols build on
' OrdersBySymbol and OrdersByAccount and call them outside any lock, as the lock's default
' no-recursion policy requires.
Imports System.Threading
Imports VTBase80
Imports enuOrderEvent = VTBase80.IOrder.enuOrderEvent

''' <summary>
''' Inherits MarshalByRefObject so that, under .NET remoting, callers in another application domain
''' reach this instance by reference rather than through a serialized copy. All IOrderCollection
''' members are private explicit implementations, so they are reached only through the interface.
''' </summary>
Public Class COrderCollection
    Inherits MarshalByRefObject
    Implements IOrderCollection

#Region " Module Data "

    ''' <summary>
    ''' Keyed by order number with the dictionary's default string comparer, so key lookups are
    ''' case-sensitive, unlike the StrComp filters in the queries below.
    ''' </summary>
    Private mcolOrders As Dictionary(Of String, IOrder)

    ' Lock for mcolOrders
    Private moOrdersLock As ReaderWriterLockSlim

#End Region

    Public Sub New()
        ' Starts empty. The lock is created with default settings, so a thread that already holds
        ' it cannot enter it again.
        mcolOrders = New Dictionary(Of String, IOrder)
        moOrdersLock = New ReaderWriterLockSlim
    End Sub

#Region " IOrderCollection Implementation "

    ' Description: Add order to collection.
    Private Sub AddOrder(ByVal sOrderNumber As String, ByVal oOrder As IOrder) Implements IOrderCollection.AddOrder

        moOrdersLock.EnterWriteLock()

        Try
            ' If sOrderNumber is already present, the call is silently ignored and the earlier
            ' order stays. Use the Order property setter to replace an existing entry.
            If Not mcolOrders.ContainsKey(sOrderNumber) Then mcolOrders.Add(sOrderNumber, oOrder)
        Finally
            moOrdersLock.ExitWriteLock()
        End Try
    End Sub

    ' Description: Clear all orders in the collection.
    Private Sub ClearOrders() Implements IOrderCollection.ClearOrders

        ' The write lock waits for any reads in progress to finish before the dictionary is
        ' emptied.
        moOrdersLock.EnterWriteLock()

        Try
            mcolOrders.Clear()
        Finally
            moOrdersLock.ExitWriteLock()
        End Try
    End Sub

    ' Description: Returns true if the collection contains the supplied order.
    Private Function ContainsOrder(ByVal sOrderNumber As String) As Boolean Implements IOrderCollection.ContainsOrder

        moOrdersLock.EnterReadLock()

        Try
            Return mcolOrders.ContainsKey(sOrderNumber)
        Finally
            moOrdersLock.ExitReadLock()
        End Try
    End Function

    ' Description: Returns true if the collection contains orders having the supplied symbol.
    Private Function ContainsOrders(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As Boolean Implements IOrderCollection.ContainsOrders

        Dim loOrders As IEnumerable(Of IOrder)


        moOrdersLock.EnterReadLock()

        Try
            ' ToList forces the query to run now, while the read lock is held. A lazy query would
            ' enumerate the dictionary after the lock is released, when a writer could change it
            ' mid-enumeration.
            loOrders = (From IOrder In mcolOrders.Values
                       Where _
                            StrComp(IOrder.AccountName, sAccountName, CompareMethod.Text) = 0 AndAlso _
                            StrComp(IOrder.Symbol, sSymbol, CompareMethod.Text) = 0 AndAlso _
                            StrComp(IOrder.Country, sCountry, CompareMethod.Text) = 0 AndAlso _
                            StrComp(IOrder.Exchange, sExchange, CompareMethod.Text) = 0 AndAlso _
                            IOrder.SymbolType = nSymbolType _
                       Select IOrder).ToList
        Finally
            moOrdersLock.ExitReadLock()
        End Try

        ' True once at least one order matches all five fields. The symbol type must be equal,
        ' while the four text fields only need to match ignoring case.
        If loOrders Is Nothing OrElse loOrders.Count <= 0 Then Return False

        Return True
    End Function

    ' Description: Returns true if the collection contains orders for the underlyer symbol provided.
    Private Function ContainsOrdersByUnderlyer(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As Boolean Implements IOrderCollection.ContainsOrdersByUnderlyer

        Dim loOrders As IEnumerable(Of IOrder)


        moOrdersLock.EnterReadLock()

        Try
            ' Same test as ContainsOrders, but it compares each order's underlyer fields instead
            ' of its own symbol fields.
            loOrders = (From IOrder In mcolOrders.Values
                       Where _
                            StrComp(IOrder.AccountName, sAccountName, CompareMethod.Text) = 0 AndAlso _
                            StrComp(IOrder.UnderlyerSymbol, sSymbol, CompareMethod.Text) = 0 AndAlso _
                            StrComp(IOrder.UnderlyerCountry, sCountry, CompareMethod.Text) = 0 AndAlso _
                            StrComp(IOrder.UnderlyerExchange, sExchange, CompareMethod.Text) = 0 AndAlso _
                            IOrder.UnderlyerSymbolType = nSymbolType _
                       Select IOrder).ToList
        Finally
            moOrdersLock.ExitReadLock()
        End Try

        If loOrders Is Nothing OrElse loOrders.Count <= 0 Then Return False

        Return True
    End Function

    ' Description: Returns orders for the account.
    Private Function OrdersByAccount(ByVal sAccountName As String) As List(Of IOrder) Implements IOrderCollection.OrdersByAccount

        ' GetSymbols also uses this list as its source.
        Dim loRet As New List(Of IOrder)
        Dim loOrders As IEnumerable(Of IOrder)


        moOrdersLock.EnterReadLock()

        Try
            loOrders = (From IOrder In mcolOrders.Values
                       Where _
                           StrComp(IOrder.AccountName, sAccountName, CompareMethod.Text) = 0 _
                            Select IOrder).ToList
        Finally
            moOrdersLock.ExitReadLock()
        End Try

        ' With no matches an empty list is returned, not Nothing, so callers can iterate without a
        ' null check.
        If loOrders Is Nothing OrElse loOrders.Count <= 0 Then Return loRet

        loRet.AddRange(loOrders)

        Return loRet
    End Function

    ' Description: Returns the order with the supplied token or nothing if not found.
    Private Function OrderByToken(ByVal sOrderToken As String) As IOrder Implements IOrderCollection.OrderByToken

        Dim loRet As IEnumerable(Of IOrder)


        moOrdersLock.EnterReadLock()

        Try
            ' Tokens are not the dictionary key, so this scans every order. If several orders
            ' share a token, the one returned depends on the dictionary's enumeration order.
            loRet = (From IOrder In mcolOrders.Values
                     Where StrComp(IOrder.Token, sOrderToken, CompareMethod.Text) = 0
                     Select IOrder).ToList
        Finally
            moOrdersLock.ExitReadLock()
        End Try

        If loRet IsNot Nothing AndAlso loRet.Count > 0 Then Return loRet.ElementAtOrDefault(0)

        Return Nothing
    End Function

    ' Description: Remove order from collection.
    Private Sub RemoveOrder(ByVal sOrderNumber As String) Implements IOrderCollection.RemoveOrder

        moOrdersLock.EnterWriteLock()

        Try
            ' Removing an unknown number does nothing.
            If mcolOrders.ContainsKey(sOrderNumber) Then mcolOrders.Remove(sOrderNumber)
        Finally
            moOrdersLock.ExitWriteLock()
        End Try
    End Sub

    ' Description: Returns orders for a particular symbol.
    Private Function OrdersBySymbol(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As List(Of IOrder) Implements IOrderCollection.OrdersBySymbol

        Dim loRet As New List(Of IOrder)
        Dim loOrders As IEnumerable(Of IOrder)


        moOrdersLock.EnterReadLock()

        Try
            ' Applies the same five conditions as ContainsOrders but returns the matches instead
            ' of a yes/no answer.
            loOrders = (From IOrder In mcolOrders.Values
                        Where _
                            StrComp(IOrder.AccountName, sAccountName, CompareMethod.Text) = 0 AndAlso _
                            StrComp(IOrder.Symbol, sSymbol, CompareMethod.Text) = 0 AndAlso _
                            StrComp(IOrder.Country, sCountry, CompareMethod.Text) = 0 AndAlso _
                            StrComp(IOrder.Exchange, sExchange, CompareMethod.Text) = 0 AndAlso _
                            IOrder.SymbolType = nSymbolType _
                            Select IOrder).ToList
        Finally
            moOrdersLock.ExitReadLock()
        End Try

        If loOrders IsNot Nothing AndAlso loOrders.Count > 0 Then loRet.AddRange(loOrders)

        Return loRet
    End Function

    ' Description: Returns orders for a particular symbol.
    Private Function OrdersBySymbol(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String) As List(Of IOrder) Implements IOrderCollection.OrdersBySymbol

        Dim loRet As New List(Of IOrder)
        Dim loOrders As IEnumerable(Of IOrder)


        moOrdersLock.EnterReadLock()

        Try
            ' This filter is narrower than in the five-argument overload. Exchange and symbol type
            ' are not compared, so orders for the same symbol and country on any exchange are all
            ' returned.
            loOrders = (From IOrder In mcolOrders.Values
                        Where _
                            StrComp(IOrder.AccountName, sAccountName, CompareMethod.Text) = 0 AndAlso _
                            StrComp(IOrder.Symbol, sSymbol, CompareMethod.Text) = 0 AndAlso _
                            StrComp(IOrder.Country, sCountry, CompareMethod.Text) = 0 _
                            Select IOrder).ToList
        Finally
            moOrdersLock.ExitReadLock()
        End Try

        If loOrders IsNot Nothing AndAlso loOrders.Count > 0 Then loRet.AddRange(loOrders)

        Return loRet
    End Function

    ' Description: Returns orders for the underlyer symbol provided.
    Private Function OrdersByUnderlyer(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As List(Of IOrder) Implements IOrderCollection.OrdersByUnderlyer

        Dim loRet As New List(Of IOrder)
        Dim loOrders As IEnumerable(Of IOrder)

        moOrdersLock.EnterReadLock()

        Try
            ' Applies the same five underlyer conditions as ContainsOrdersByUnderlyer.
            loOrders = (From IOrder In mcolOrders.Values
                        Where _
                            StrComp(IOrder.AccountName, sAccountName, CompareMethod.Text) = 0 AndAlso _
                            StrComp(IOrder.UnderlyerSymbol, sSymbol, CompareMethod.Text) = 0 AndAlso _
                            StrComp(IOrder.UnderlyerCountry, sCountry, CompareMethod.Text) = 0 AndAlso _
                            StrComp(IOrder.UnderlyerExchange, sExchange, CompareMethod.Text) = 0 AndAlso _
                            IOrder.UnderlyerSymbolType = nSymbolType _
                            Select IOrder).ToList
        Finally
            moOrdersLock.ExitReadLock()
        End Try

        If loOrders IsNot Nothing AndAlso loOrders.Count > 0 Then loRet.AddRange(loOrders)

        Return loRet
    End Function

    ' Description: Returns Executed orders for the underlyer symbol provided after dStartDate.
    Private Function ExecutedOrdersByUnderlyer(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal dStartDate As Date) As List(Of IOrder) Implements IOrderCollection.ExecutedOrdersByUnderlyer

        Dim loRet As New List(Of IOrder)
        Dim loOrders As IEnumerable(Of IOrder)

        moOrdersLock.EnterReadLock()

        Try
            ' ExecutionDate is compared inclusively, so an order executed exactly at dStartDate is
            ' included. Only orders whose current OrderEvent is enuOrderExecuted count.
            loOrders = (From IOrder In mcolOrders.Values
                        Where _
                            StrComp(IOrder.AccountName, sAccountName, CompareMethod.Text) = 0 AndAlso _
                            StrComp(IOrder.UnderlyerSymbol, sSymbol, CompareMethod.Text) = 0 AndAlso _
                            StrComp(IOrder.UnderlyerCountry, sCountry, CompareMethod.Text) = 0 AndAlso _
                            StrComp(IOrder.UnderlyerExchange, sExchange, CompareMethod.Text) = 0 AndAlso _
                            IOrder.UnderlyerSymbolType = nSymbolType AndAlso _
                            IOrder.ExecutionDate >= dStartDate AndAlso _
                            IOrder.OrderEvent = enuOrderEvent.enuOrderExecuted _
                            Select IOrder).ToList
        Finally
            moOrdersLock.ExitReadLock()
        End Try

        If loOrders IsNot Nothing AndAlso loOrders.Count > 0 Then loRet.AddRange(loOrders)

        Return loRet
    End Function

    ' Description: Returns orders for a particular symbol.
    Private Function OrdersVB6(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByRef aoOrders() As IOrder) As Integer Implements IOrderCollection.OrdersVB6

        Dim loOrders As List(Of IOrder)


        ' Reuses OrdersBySymbol, so the lock is taken only there. Example: three matches resize
        ' aoOrders to indexes 0 to 2 and return 3. With no matches, aoOrders is left as the caller
        ' passed it and the function falls through, returning Integer's default of 0.
        loOrders = OrdersBySymbol(sAccountName, sSymbol, sCountry, sExchange, nSymbolType)
        If loOrders.Count > 0 Then
            ReDim aoOrders(0 To loOrders.Count - 1)

            loOrders.CopyTo(aoOrders)

            Return aoOrders.Length
        End If
    End Function

    ' Description: Retrieves all symbols for which orders are traded.
    Private Function GetSymbols(ByVal sAccountName As String, ByRef asSymbols() As String, ByRef asCountries() As String, ByRef asExchanges() As String, ByRef anSymbolTypes() As enuSymbolType) As Integer Implements IOrderCollection.GetSymbols

        Dim loStored As New Specialized.StringCollection
        Dim lnIndex As Integer
        Dim loOrders As List(Of IOrder)


        ' Works on a snapshot from OrdersByAccount, so no lock is held while the arrays grow.
        loOrders = OrdersByAccount(sAccountName)

        For Each oOrder As IOrder In loOrders
            ' Duplicates are detected by Symbol text alone. The first order seen for a symbol
            ' supplies the country, exchange and type, and later orders with that symbol on
            ' another exchange are skipped. Example: orders for A, B, A fill indexes 0 and 1 and
            ' return 2.
            If loStored.Contains(oOrder.Symbol) = False Then
                ' ReDim Preserve grows all four arrays by one element per new symbol, keeping them
                ' the same length. With no orders they are not touched and 0 is returned.
                ReDim Preserve asSymbols(0 To lnIndex), asCountries(0 To lnIndex), asExchanges(0 To lnIndex), _
                    anSymbolTypes(0 To lnIndex)

                asSymbols(lnIndex) = oOrder.Symbol
                asCountries(lnIndex) = oOrder.Country
                asExchanges(lnIndex) = oOrder.Exchange
                anSymbolTypes(lnIndex) = oOrder.SymbolType

                lnIndex += 1
                loStored.Add(oOrder.Symbol)
            End If
        Next oOrder

        Return lnIndex
    End Function

#Region " IOrderCollection Properties "

    ''' <summary>
    ''' An unknown number reads as Nothing instead of throwing.
    ''' </summary>
    Private Property IOrderCollection_Item(ByVal sOrderNumber As String) As IOrder Implements IOrderCollection.Order
        Get
            moOrdersLock.EnterReadLock()

            Try
                If mcolOrders.ContainsKey(sOrderNumber) Then
                    Return mcolOrders.Item(sOrderNumber)
                Else
                    Return Nothing
                End If
            Finally
                moOrdersLock.ExitReadLock()
            End Try
        End Get
        Set(ByVal value As IOrder)
            moOrdersLock.EnterWriteLock()

            Try
                ' The setter only replaces an existing entry. Assigning to an unknown number adds
                ' nothing, so new orders must go through AddOrder.
                If mcolOrders.ContainsKey(sOrderNumber) Then mcolOrders.Item(sOrderNumber) = value
            Finally
                moOrdersLock.ExitWriteLock()
            End Try
        End Set
    End Property

    Private ReadOnly Property IOrderCollection_Orders() As System.Collections.Generic.List(Of IOrder) Implements IOrderCollection.Orders
        Get
            Dim loRet As New List(Of IOrder)

            moOrdersLock.EnterReadLock()

            Try

            ' A new list is built on each call, so adding to or removing from it does not change
            ' the collection.
            If mcolOrders.Count > 0 Then loRet.AddRange(mcolOrders.Values)
            Finally
                moOrdersLock.ExitReadLock()
            End Try

            Return loRet
        End Get
    End Property

    Private ReadOnly Property IOrderCollection_NumOrders() As Integer Implements IOrderCollection.NumOrders
        Get
            moOrdersLock.EnterReadLock()

            Try
                ' The count is read under the lock but can be out of date as soon as the lock is
                ' released.
                Return mcolOrders.Count
            Finally
                moOrdersLock.ExitReadLock()
            End Try
        End Get
    End Property

#End Region

#End Region

End Class
