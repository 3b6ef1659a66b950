Imports VTBase80

''' <summary>
''' Position helpers shared by the broker clients: building position managers and
''' sub-positions, telling whether they are still open, recording fills and moving closed
''' positions to history.
''' </summary>
Public Class CBrokerUtils

    Private Sub New()
    End Sub

    ''' <summary>
    ''' A new manager (with a new ID) for the account and underlying of the sub-position. The
    ''' sub-position itself is not added.
    ''' </summary>
    Public Shared Function CreatePosition(ByVal oPosition As IPosition) As IPositionManager
        Dim oManager As IPositionManager = New CPositionManager

        oManager.AccountName = oPosition.AccountName
        oManager.Symbol = oPosition.UnderlyerSymbol
        oManager.Country = oPosition.UnderlyerCountry
        oManager.Exchange = oPosition.UnderlyerExchange
        oManager.SymbolType = oPosition.UnderlyerSymbolType
        ' A sub-position without an underlyer is its own underlying.
        If String.IsNullOrEmpty(oManager.Symbol) Then
            oManager.Symbol = oPosition.Symbol
            oManager.Country = oPosition.Country
            oManager.Exchange = oPosition.Exchange
            oManager.SymbolType = oPosition.SymbolType
        End If

        Return oManager
    End Function

    ''' <summary>
    ''' As above, with the manager taking the given ID (a closed position keeps its ID in
    ''' history).
    ''' </summary>
    Public Shared Function CreatePosition(ByVal oPosition As IPosition, ByVal sID As String) As IPositionManager
        Dim oManager As IPositionManager = CreatePosition(oPosition)
        If Not String.IsNullOrEmpty(sID) Then oManager.ID = sID
        Return oManager
    End Function

    ''' <summary>
    ''' A new, empty manager for the account and instrument.
    ''' </summary>
    Public Shared Function CreatePosition(ByVal sAccountName As String, ByVal oSymbol As INSSymbol) As IPositionManager
        Dim oManager As IPositionManager = New CPositionManager

        oManager.AccountName = sAccountName
        oManager.Symbol = oSymbol.Symbol
        oManager.Country = oSymbol.Country
        oManager.Exchange = oSymbol.Exchange
        oManager.SymbolType = oSymbol.SymbolType

        Return oManager
    End Function

    ''' <summary>
    ''' A new, flat sub-position on the instrument under the manager's account and underlying.
    ''' It is not added to the manager.
    ''' </summary>
    Public Shared Function CreateSubPosition(ByVal oManager As IPositionManager, ByVal oSymbol As INSSymbol) As IPosition
        Dim oPosition As IPosition = New CPosition

        oPosition.AccountName = oManager.AccountName
        oPosition.ManagerID = oManager.ID
        oPosition.Symbol = oSymbol.Symbol
        oPosition.Country = oSymbol.Country
        oPosition.Exchange = oSymbol.Exchange
        oPosition.SymbolType = oSymbol.SymbolType
        oPosition.UnderlyerSymbol = oManager.Symbol
        oPosition.UnderlyerCountry = oManager.Country
        oPosition.UnderlyerExchange = oManager.Exchange
        oPosition.UnderlyerSymbolType = oManager.SymbolType
        oPosition.PriceFactor = oSymbol.PriceFactor
        oPosition.Margin = oSymbol.Margin
        oPosition.Periodicity = enuPeriodicity.enuPeriodDaily
        oPosition.Compression = 1

        Return oPosition
    End Function

    ''' <summary>
    ''' Open while shares or contracts are held.
    ''' </summary>
    Public Shared Function IsSubPositionActive(ByVal oPosition As IPosition) As Boolean
        If oPosition Is Nothing Then Return False
        Return oPosition.AggregateQuantity <> 0
    End Function

    ''' <summary>
    ''' What the position holds (short &lt; 0); a closed one, which holds nothing, what it held:
    ''' the quantity of its entries.
    ''' </summary>
    Public Shared Function HeldQuantity(ByVal oPosition As IPosition) As Single
        If oPosition.AggregateQuantity <> 0 OrElse oPosition.Transactions Is Nothing Then Return oPosition.AggregateQuantity
        Return oPosition.Transactions.Sum(Function(t) If(t.nOrderAction = IOrder.enuOrderAction.enuBuy, t.fQuantity, If(t.nOrderAction = IOrder.enuOrderAction.enuSellShort, -t.fQuantity, 0)))
    End Function

    ''' <summary>
    ''' Open while any of its sub-positions is.
    ''' </summary>
    Public Shared Function IsPositionActive(ByVal oManager As IPositionManager) As Boolean
        If oManager Is Nothing Then Return False
        For Each oPosition As IPosition In oManager.Positions
            If IsSubPositionActive(oPosition) Then Return True
        Next
        Return False
    End Function

    ''' <summary>
    ''' Records the order's last fill in the sub-position's transactions. The amount is the
    ''' cash the fill moves: negative for buys and covers, positive for sells and shorts, after
    ''' commission.
    ''' </summary>
    Public Shared Sub AddPositionTransaction(ByVal oPosition As IPosition, ByVal oOrder As IOrder)
        Dim fQuantity As Single = oOrder.QuantityFilledLast
        Dim dFactor As Double = oPosition.PriceFactor
        Dim dAmount As Double

        If fQuantity = 0 Then fQuantity = oOrder.QuantityFilled
        If dFactor = 0 Then dFactor = 1

        dAmount = fQuantity * oOrder.ExecutionPrice * dFactor
        Select Case oOrder.OrderAction
            Case IOrder.enuOrderAction.enuBuy, IOrder.enuOrderAction.enuCover
                dAmount = -dAmount
        End Select
        dAmount -= oOrder.Commission

        oPosition.AddTransaction(oOrder.OrderNumber, oOrder.ExecutionDate, oOrder.OrderAction, oOrder.OrderType, fQuantity, oOrder.ExecutionPrice, oOrder.Commission, 0, dAmount)
    End Sub

    ''' <summary>
    ''' Puts a copy of the closed position into the history collection, under sID when one is
    ''' given and under the position's own ID otherwise.
    ''' </summary>
    Public Shared Sub AddHistPosition(ByVal oManager As IPositionManager, ByVal colHistPositions As IPositionHistCollection, ByVal sID As String)
        Dim oHist As IPositionManager = oManager.Clone()

        If Not String.IsNullOrEmpty(sID) Then oHist.ID = sID
        colHistPositions.AddPosition(oHist)
    End Sub

    ''' <summary>
    ''' Every sub-position of the managers, in order.
    ''' </summary>
    Friend Shared Function SubPositions(ByVal colManagers As List(Of IPositionManager)) As List(Of IPosition)
        Dim colRet As New List(Of IPosition)
        For Each oManager As IPositionManager In colManagers
            colRet.AddRange(oManager.Positions)
        Next
        Return colRet
    End Function

    ''' <summary>
    ''' The distinct instruments of the managers of one account (all accounts when the name is
    ''' empty). The arrays are replaced only when something is found.
    ''' </summary>
    Friend Shared Function GetSymbols(ByVal colManagers As List(Of IPositionManager), ByVal sAccountName As String, ByRef asSymbols() As String, ByRef asCountries() As String, ByRef asExchanges() As String, ByRef anSymbolTypes() As enuSymbolType) As Integer
        Dim colKeys As New List(Of String)
        Dim colFound As New List(Of IPositionManager)
        Dim sKey As String

        For Each oManager As IPositionManager In colManagers
            If String.IsNullOrEmpty(sAccountName) OrElse StrComp(oManager.AccountName, sAccountName, CompareMethod.Text) = 0 Then
                sKey = (oManager.Symbol & ";" & oManager.Country & ";" & oManager.Exchange & ";" & CInt(oManager.SymbolType)).ToUpperInvariant()
                If Not colKeys.Contains(sKey) Then
                    colKeys.Add(sKey)
                    colFound.Add(oManager)
                End If
            End If
        Next

        If colFound.Count = 0 Then Return 0

        ReDim asSymbols(colFound.Count - 1)
        ReDim asCountries(colFound.Count - 1)
        ReDim asExchanges(colFound.Count - 1)
        ReDim anSymbolTypes(colFound.Count - 1)
        For nIndex As Integer = 0 To colFound.Count - 1
            asSymbols(nIndex) = colFound(nIndex).Symbol
            asCountries(nIndex) = colFound(nIndex).Country
            asExchanges(nIndex) = colFound(nIndex).Exchange
            anSymbolTypes(nIndex) = colFound(nIndex).SymbolType
        Next
        Return colFound.Count
    End Function

End Class
