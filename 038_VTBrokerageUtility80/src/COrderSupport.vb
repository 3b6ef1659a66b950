' Records what one broker accepts and answers yes/no queries about it. Order types sit in a
' dictionary keyed by symbol type, and each list keeps insertion order, so ByIndex getters count
' from 0 in the order types were first added; accounts use an insertion-ordered list the same way.
' Every add looks the item up first, so re-adding a name or order type overwrites it in place
' instead of duplicating it. Names, routes and symbols are compared with StrComp in text mode,
' ignoring case, while order types, actions and times in force are matched by enum value.
Imports VTBase80

''' <summary>
''' What a broker accepts: per symbol type, the order types it takes and for each the actions,
''' routes and times in force allowed and whether a time trigger may be set; the accounts it
''' trades with their margin and balances; and the symbols it has easy to borrow for shorting.
''' Order types are listed in the order they were added.
''' </summary>
Public Class COrderSupport
    Implements IOrderSupport

    ''' <summary>
    ''' Support for one order type under one symbol type. The three arrays are never Nothing once
    ''' AddOrderTypeSupport has set them, because Nothing inputs become empty arrays.
    ''' </summary>
    Private Class COrderTypeSupport
        Friend nOrderType As IOrder.enuOrderType
        Friend anOrderActions() As IOrder.enuOrderAction
        Friend asOrderRoutes() As String
        Friend anOrderTIFs() As IOrder.enuTimeInForce
        Friend bAllowTimeTrigger As Boolean
    End Class

    ''' <summary>
    ''' Values for one account, held exactly as last passed to AddAccountSupport; nothing here
    ''' computes or checks them.
    ''' </summary>
    Private Class CAccountSupport
        Friend sAccountName As String
        Friend dMargin As Double
        Friend dCurrentEquity As Double
        Friend dCurrentBuyingPower As Double
        Friend dStartingBalance As Double
        Friend dAllocated As Double
    End Class

    Private msBroker As String
    ''' <summary>
    ''' Starts as an empty string rather than Nothing, so DefaultRoute read before any set returns
    ''' an empty string.
    ''' </summary>
    Private msDefaultRoute As String = ""
    Private mbPaperBased As Boolean
    Private mbAllorNone As Boolean
    Private mfMaxLeverage As Single
    ''' <summary>
    ''' A symbol type gets a key on its first AddOrderTypeSupport and keeps it even after all its
    ''' order types are removed. That is why SymbolTypeSupported also checks the list count.
    ''' </summary>
    Private mcolOrderTypes As New Dictionary(Of enuSymbolType, List(Of COrderTypeSupport))
    Private mcolAccounts As New List(Of CAccountSupport)
    ''' <summary>
    ''' Keyed like mcolOrderTypes; each list holds a symbol at most once, ignoring case.
    ''' </summary>
    Private mcolEasyToBorrow As New Dictionary(Of enuSymbolType, List(Of String))

    Public Sub New(ByVal sBroker As String)
        msBroker = sBroker
    End Sub

#Region " Accounts "

    ''' <summary>
    ''' A name already held has its values replaced.
    ''' </summary>
    Private Sub AddAccountSupport(ByVal sAccountName As String, ByVal dMargin As Double, ByVal dCurrentEquity As Double, ByVal dCurrentBuyingPower As Double, ByVal dStartingBalance As Double, ByVal dAllocated As Double) Implements IOrderSupport.AddAccountSupport
        ' Looks the name up first and creates an entry only on a miss. Passing "acct1" after
        ' "ACCT1" updates the existing entry and keeps its stored spelling and its index.
        Dim oAccount As CAccountSupport = FindAccount(sAccountName)

        If oAccount Is Nothing Then
            oAccount = New CAccountSupport
            oAccount.sAccountName = sAccountName
            mcolAccounts.Add(oAccount)
        End If
        oAccount.dMargin = dMargin
        oAccount.dCurrentEquity = dCurrentEquity
        oAccount.dCurrentBuyingPower = dCurrentBuyingPower
        oAccount.dStartingBalance = dStartingBalance
        oAccount.dAllocated = dAllocated
    End Sub

    Private Sub RemoveAccountSupport(ByVal sAccountName As String) Implements IOrderSupport.RemoveAccountSupport
        Dim oAccount As CAccountSupport = FindAccount(sAccountName)
        ' Removing an account shifts the later accounts down one index, so indexes taken earlier
        ' for GetAccountName or GetAccountSupportByIndex no longer point at the same account.
        If oAccount IsNot Nothing Then mcolAccounts.Remove(oAccount)
    End Sub

    Private Function GetAccountName(ByVal nIndex As Integer) As String Implements IOrderSupport.GetAccountName
        ' The index is zero-based in insertion order. An index outside 0 to NumSupportedAccounts -
        ' 1 raises ArgumentOutOfRangeException from the list.
        Return mcolAccounts(nIndex).sAccountName
    End Function

    Private Function GetAccountNames(ByRef asAccountNames() As String) As Integer Implements IOrderSupport.GetAccountNames
        ' With no accounts the caller's array is left untouched, so the return value, not the
        ' array length, is the count to use.
        If mcolAccounts.Count = 0 Then Return 0
        ' ReDim without Preserve replaces whatever array the caller passed.
        ReDim asAccountNames(mcolAccounts.Count - 1)
        For nIndex As Integer = 0 To mcolAccounts.Count - 1
            asAccountNames(nIndex) = mcolAccounts(nIndex).sAccountName
        Next
        Return mcolAccounts.Count
    End Function

    ''' <summary>
    ''' The outputs keep the caller's values for an unknown account.
    ''' </summary>
    Private Sub GetAccountSupport(ByVal sAccountName As String, ByRef dMargin As Double, ByRef dCurrentEquity As Double, ByRef dCurrentBuyingPower As Double, ByRef dStartingBalance As Double, ByRef dAllocated As Double) Implements IOrderSupport.GetAccountSupport
        Dim oAccount As CAccountSupport = FindAccount(sAccountName)
        If oAccount Is Nothing Then Exit Sub
        ReadAccount(oAccount, dMargin, dCurrentEquity, dCurrentBuyingPower, dStartingBalance, dAllocated)
    End Sub

    Private Sub GetAccountSupportByIndex(ByVal nIndex As Integer, ByRef dMargin As Double, ByRef dCurrentEquity As Double, ByRef dCurrentBuyingPower As Double, ByRef dStartingBalance As Double, ByRef dAllocated As Double) Implements IOrderSupport.GetAccountSupportByIndex
        ' No lookup by name happens here; the index must be valid, as for GetAccountName.
        ReadAccount(mcolAccounts(nIndex), dMargin, dCurrentEquity, dCurrentBuyingPower, dStartingBalance, dAllocated)
    End Sub

    Private Function IsAccountSupported(ByVal sAccountName As String) As Boolean Implements IOrderSupport.IsAccountSupported
        Return FindAccount(sAccountName) IsNot Nothing
    End Function

    Private ReadOnly Property NumSupportedAccounts() As Integer Implements IOrderSupport.NumSupportedAccounts
        Get
            Return mcolAccounts.Count
        End Get
    End Property

    Private Shared Sub ReadAccount(ByVal oAccount As CAccountSupport, ByRef dMargin As Double, ByRef dCurrentEquity As Double, ByRef dCurrentBuyingPower As Double, ByRef dStartingBalance As Double, ByRef dAllocated As Double)
        dMargin = oAccount.dMargin
        dCurrentEquity = oAccount.dCurrentEquity
        dCurrentBuyingPower = oAccount.dCurrentBuyingPower
        dStartingBalance = oAccount.dStartingBalance
        dAllocated = oAccount.dAllocated
    End Sub

    Private Function FindAccount(ByVal sAccountName As String) As CAccountSupport
        ' List.Find returns the first match or Nothing. Adds never create a second entry for the
        ' same name ignoring case, so the first match is the only one.
        Return mcolAccounts.Find(Function(oAccount) StrComp(oAccount.sAccountName, sAccountName, CompareMethod.Text) = 0)
    End Function

#End Region

#Region " Easy to borrow "

    Private Sub AddToEasyToBorrowList(ByVal listSymbols As List(Of String), ByVal nSymbolType As enuSymbolType) Implements IOrderSupport.AddToEasyToBorrowList
        Dim colSymbols As List(Of String) = Nothing

        ' The list for a symbol type is created even when listSymbols is empty, so a type can have
        ' a key with no symbols.
        If Not mcolEasyToBorrow.TryGetValue(nSymbolType, colSymbols) Then
            colSymbols = New List(Of String)
            mcolEasyToBorrow.Add(nSymbolType, colSymbols)
        End If
        For Each sSymbol As String In listSymbols
            ' Each symbol is checked against the list as it grows, so duplicates inside
            ' listSymbols are dropped too: {"abc", "ABC", "xyz"} adds only "abc" and "xyz".
            If Not IsEasyToBorrow(sSymbol, nSymbolType) Then colSymbols.Add(sSymbol)
        Next
    End Sub

    Private Function IsEasyToBorrow(ByVal sSymbol As String, ByVal nSymbolType As enuSymbolType) As Boolean Implements IOrderSupport.IsEasyToBorrow
        Dim colSymbols As List(Of String) = Nothing

        ' Returns False when no list was ever added for the symbol type.
        If Not mcolEasyToBorrow.TryGetValue(nSymbolType, colSymbols) Then Return False
        Return colSymbols.Exists(Function(sHeld) StrComp(sHeld, sSymbol, CompareMethod.Text) = 0)
    End Function

#End Region

#Region " Order types "

    ''' <summary>
    ''' An order type already held for the symbol type has its support replaced.
    ''' </summary>
    Private Sub AddOrderTypeSupport(ByVal nSymbolType As enuSymbolType, ByVal nOrderType As IOrder.enuOrderType, ByVal anOrderActions() As IOrder.enuOrderAction, ByVal asOrderRoutes() As String, ByVal anOrderTIFs() As IOrder.enuTimeInForce, ByVal bAllowTimeTrigger As Boolean) Implements IOrderSupport.AddOrderTypeSupport
        Dim colTypes As List(Of COrderTypeSupport) = Nothing
        Dim oSupport As COrderTypeSupport

        ' The per-type list must exist before the lookup, so a new order type always has a list to
        ' join.
        If Not mcolOrderTypes.TryGetValue(nSymbolType, colTypes) Then
            colTypes = New List(Of COrderTypeSupport)
            mcolOrderTypes.Add(nSymbolType, colTypes)
        End If

        ' Re-adding an order type keeps its position. Adding types A, then B, then A again leaves
        ' A at index 0 with its new settings. Removing A and adding it back instead puts it at
        ' index 1.
        oSupport = FindOrderType(nSymbolType, nOrderType)
        If oSupport Is Nothing Then
            oSupport = New COrderTypeSupport
            oSupport.nOrderType = nOrderType
            colTypes.Add(oSupport)
        End If
        ' Nothing becomes an empty array, so Array.IndexOf, the route loop and Clone in
        ' ReadOrderType never meet a null. A non-null array is stored as passed, not copied.
        oSupport.anOrderActions = If(anOrderActions, New IOrder.enuOrderAction() {})
        oSupport.asOrderRoutes = If(asOrderRoutes, New String() {})
        oSupport.anOrderTIFs = If(anOrderTIFs, New IOrder.enuTimeInForce() {})
        oSupport.bAllowTimeTrigger = bAllowTimeTrigger
    End Sub

    Private Sub RemoveOrderTypeSupport(ByVal nSymbolType As enuSymbolType, ByVal nOrderType As IOrder.enuOrderType) Implements IOrderSupport.RemoveOrderTypeSupport
        Dim oSupport As COrderTypeSupport = FindOrderType(nSymbolType, nOrderType)
        ' Indexing the dictionary cannot miss here, because FindOrderType returns non-Nothing only
        ' when the key exists. An emptied list stays in the dictionary.
        If oSupport IsNot Nothing Then mcolOrderTypes(nSymbolType).Remove(oSupport)
    End Sub

    Private Function IsOrderTypeSupported(ByVal nSymbolType As enuSymbolType, ByVal nOrderType As IOrder.enuOrderType) As Boolean Implements IOrderSupport.IsOrderTypeSupported
        Return FindOrderType(nSymbolType, nOrderType) IsNot Nothing
    End Function

    Private Function IsOrderActionSupported(ByVal nSymbolType As enuSymbolType, ByVal nOrderType As IOrder.enuOrderType, ByVal nOrderAction As IOrder.enuOrderAction) As Boolean Implements IOrderSupport.IsOrderActionSupported
        Dim oSupport As COrderTypeSupport = FindOrderType(nSymbolType, nOrderType)
        ' An unsupported order type and an action absent from its list both give False;
        ' Array.IndexOf returns -1 on an empty array.
        Return oSupport IsNot Nothing AndAlso Array.IndexOf(oSupport.anOrderActions, nOrderAction) >= 0
    End Function

    Private Function IsOrderRouteSupported(ByVal nSymbolType As enuSymbolType, ByVal nOrderType As IOrder.enuOrderType, ByVal sOrderRoute As String) As Boolean Implements IOrderSupport.IsOrderRouteSupported
        Dim oSupport As COrderTypeSupport = FindOrderType(nSymbolType, nOrderType)

        If oSupport Is Nothing Then Return False
        ' Routes compare ignoring case, so "route1" matches a stored "ROUTE1". An empty route list
        ' gives False.
        For Each sRoute As String In oSupport.asOrderRoutes
            If StrComp(sRoute, sOrderRoute, CompareMethod.Text) = 0 Then Return True
        Next
        Return False
    End Function

    Private Function IsOrderTIFSupported(ByVal nSymbolType As enuSymbolType, ByVal nOrderType As IOrder.enuOrderType, ByVal nOrderTIF As IOrder.enuTimeInForce) As Boolean Implements IOrderSupport.IsOrderTIFSupported
        Dim oSupport As COrderTypeSupport = FindOrderType(nSymbolType, nOrderType)
        Return oSupport IsNot Nothing AndAlso Array.IndexOf(oSupport.anOrderTIFs, nOrderTIF) >= 0
    End Function

    Private Function IsTimeTriggerSupported(ByVal nSymbolType As enuSymbolType, ByVal nOrderType As IOrder.enuOrderType) As Boolean Implements IOrderSupport.IsTimeTriggerSupported
        Dim oSupport As COrderTypeSupport = FindOrderType(nSymbolType, nOrderType)
        Return oSupport IsNot Nothing AndAlso oSupport.bAllowTimeTrigger
    End Function

    ''' <summary>
    ''' True when the symbol type is traded and the condition holds an option order (a call or
    ''' a put).
    ''' </summary>
    Private Function IsOptionTypeCondition(ByVal nSymbolType As enuSymbolType, ByVal oCondition As ITradeCondition) As Boolean Implements IOrderSupport.IsOptionTypeCondition
        ' Returns False without looking at orders when the condition is Nothing or the symbol type
        ' has no order types left. The first call or put order found ends the loop with True.
        If oCondition Is Nothing OrElse Not SymbolTypeSupported(nSymbolType) Then Return False
        For Each oOrder As ITradePlanOrder In oCondition.Orders
            If oOrder.OrderClass = IOrder.enuOrderClass.enuCall OrElse oOrder.OrderClass = IOrder.enuOrderClass.enuPut Then Return True
        Next
        Return False
    End Function

    Private Function GetOrderType(ByVal nSymbolType As enuSymbolType, ByVal nIndex As Integer) As IOrder.enuOrderType Implements IOrderSupport.GetOrderType
        ' Unlike NumSupportedOrderTypes, this indexes the dictionary directly. A symbol type never
        ' added raises KeyNotFoundException, and a bad index raises ArgumentOutOfRangeException.
        Return mcolOrderTypes(nSymbolType)(nIndex).nOrderType
    End Function

    ''' <summary>
    ''' The array is replaced only when the symbol type has order types. Returns the count.
    ''' </summary>
    Private Function GetOrderTypes(ByVal nSymbolType As enuSymbolType, ByRef anOrderTypes() As IOrder.enuOrderType) As Integer Implements IOrderSupport.GetOrderTypes
        Dim colTypes As List(Of COrderTypeSupport) = Nothing

        ' An absent key and an empty list both return 0 and leave the caller's array as it was.
        If Not mcolOrderTypes.TryGetValue(nSymbolType, colTypes) OrElse colTypes.Count = 0 Then Return 0
        ReDim anOrderTypes(colTypes.Count - 1)
        For nIndex As Integer = 0 To colTypes.Count - 1
            anOrderTypes(nIndex) = colTypes(nIndex).nOrderType
        Next
        Return colTypes.Count
    End Function

    ''' <summary>
    ''' The outputs keep the caller's values for an order type not supported.
    ''' </summary>
    Private Sub GetOrderTypeSupport(ByVal nSymbolType As enuSymbolType, ByVal nOrderType As IOrder.enuOrderType, ByRef anOrderActions() As IOrder.enuOrderAction, ByRef asOrderRoutes() As String, ByRef anOrderTIFs() As IOrder.enuTimeInForce, ByRef bAllowTimeTrigger As Boolean) Implements IOrderSupport.GetOrderTypeSupport
        Dim oSupport As COrderTypeSupport = FindOrderType(nSymbolType, nOrderType)
        If oSupport Is Nothing Then Exit Sub
        ReadOrderType(oSupport, anOrderActions, asOrderRoutes, anOrderTIFs, bAllowTimeTrigger)
    End Sub

    Private Sub GetOrderTypeSupportByIndex(ByVal nSymbolType As enuSymbolType, ByVal nIndex As Integer, ByRef anOrderActions() As IOrder.enuOrderAction, ByRef asOrderRoutes() As String, ByRef anOrderTIFs() As IOrder.enuTimeInForce, ByRef bAllowTimeTrigger As Boolean) Implements IOrderSupport.GetOrderTypeSupportByIndex
        ' Same indexing rules as GetOrderType: the key must exist and the index must fall within
        ' its list.
        ReadOrderType(mcolOrderTypes(nSymbolType)(nIndex), anOrderActions, asOrderRoutes, anOrderTIFs, bAllowTimeTrigger)
    End Sub

    Private Function SymbolTypeSupported(ByVal nSymbolType As enuSymbolType) As Boolean Implements IOrderSupport.SymbolTypeSupported
        Dim colTypes As List(Of COrderTypeSupport) = Nothing
        ' True only while at least one order type remains; a key whose list was emptied by
        ' RemoveOrderTypeSupport gives False.
        Return mcolOrderTypes.TryGetValue(nSymbolType, colTypes) AndAlso colTypes.Count > 0
    End Function

    Private ReadOnly Property NumSupportedOrderTypes(ByVal nSymbolType As enuSymbolType) As Integer Implements IOrderSupport.NumSupportedOrderTypes
        Get
            Dim colTypes As List(Of COrderTypeSupport) = Nothing
            ' Returns 0 for a symbol type never added; an emptied list also gives 0.
            If Not mcolOrderTypes.TryGetValue(nSymbolType, colTypes) Then Return 0
            Return colTypes.Count
        End Get
    End Property

    ''' <summary>
    ''' The caller gets copies of the lists.
    ''' </summary>
    Private Shared Sub ReadOrderType(ByVal oSupport As COrderTypeSupport, ByRef anOrderActions() As IOrder.enuOrderAction, ByRef asOrderRoutes() As String, ByRef anOrderTIFs() As IOrder.enuTimeInForce, ByRef bAllowTimeTrigger As Boolean)
        ' Clone makes a new array of the same elements. Enums are values and strings cannot be
        ' changed, so editing the returned arrays never alters the stored support.
        anOrderActions = CType(oSupport.anOrderActions.Clone(), IOrder.enuOrderAction())
        asOrderRoutes = CType(oSupport.asOrderRoutes.Clone(), String())
        anOrderTIFs = CType(oSupport.anOrderTIFs.Clone(), IOrder.enuTimeInForce())
        bAllowTimeTrigger = oSupport.bAllowTimeTrigger
    End Sub

    Private Function FindOrderType(ByVal nSymbolType As enuSymbolType, ByVal nOrderType As IOrder.enuOrderType) As COrderTypeSupport
        Dim colTypes As List(Of COrderTypeSupport) = Nothing

        If Not mcolOrderTypes.TryGetValue(nSymbolType, colTypes) Then Return Nothing
        ' Returns Nothing when the symbol type has no list or its list has no entry for the order
        ' type. Each order type appears at most once per list, because adds go through this
        ' lookup.
        Return colTypes.Find(Function(oSupport) oSupport.nOrderType = nOrderType)
    End Function

#End Region

#Region " Properties "

    Private Property Broker() As String Implements IOrderSupport.Broker
        Get
            Return msBroker
        End Get
        Set(ByVal sValue As String)
            ' Only the stored name changes; nothing else in this class is keyed by the broker.
            msBroker = sValue
        End Set
    End Property

    Private Property DefaultRoute() As String Implements IOrderSupport.DefaultRoute
        Get
            Return msDefaultRoute
        End Get
        Set(ByVal sValue As String)
            msDefaultRoute = sValue
        End Set
    End Property

    Private Property PaperBased() As Boolean Implements IOrderSupport.PaperBased
        Get
            Return mbPaperBased
        End Get
        Set(ByVal bValue As Boolean)
            mbPaperBased = bValue
        End Set
    End Property

    Private Property AllorNone() As Boolean Implements IOrderSupport.AllorNone
        Get
            Return mbAllorNone
        End Get
        Set(ByVal bValue As Boolean)
            mbAllorNone = bValue
        End Set
    End Property

    Private Property MaxLeverage() As Single Implements IOrderSupport.MaxLeverage
        Get
            Return mfMaxLeverage
        End Get
        Set(ByVal fValue As Single)
            ' Stored as given; nothing in this class applies the value.
            mfMaxLeverage = fValue
        End Set
    End Property

#End Region

End Class
