''' <summary>
''' Runs a game-mode trading session on a paper broker client against one fixed game account.
''' StartGameSession wipes that account's stored orders and positions, rewrites the account with the
''' starting capital and zero commissions, and reconnects the client. EndGameSession removes the
''' same orders, positions and trade plans and disconnects. The starting balance and the deposit
''' total are set by StartGameSession, raised by MakeDeposit and read by ShowEndResults, so results
''' only mean something after a session has been started. Dispose ends the session and closes any
''' results form.
''' </summary>
Friend Class CGameControl
    Implements VTBase80.IGameControl

#Region "Create/Destroy"
    ''' <summary>
    ''' Only stores the collaborators; no connection or database work happens until StartGameSession
    ''' runs.
    ''' </summary>
    Friend Sub New(ByVal oDataManager As VTBase80.IDataManager, ByVal oAnalyzeManager As VTBase80.IAnalyzeManager, ByVal oPaperClient As VTBase80.IBrokerClient, ByVal oOTUtility As VTBase80.IOTUtility, ByVal oNotifyManager As VTBrokerageUtility80.CNotificationManager, ByVal oBrokerageDB As dao.Database)
        moDataManager = oDataManager
        moAnalyzeManager = oAnalyzeManager
        moPaperClient = oPaperClient
        moOTUtility = oOTUtility
        moNotifyManager = oNotifyManager
        moBrokerageDB = oBrokerageDB
    End Sub

#End Region

    ''' <summary>
    ''' The session is ended first, while the client and database references are still set. Once
    ''' moPaperClient is Nothing, EndGameSession would return at once without clearing anything.
    ''' </summary>
    Private Sub Dispose() Implements System.IDisposable.Dispose
        EndGameSession()
        If Not moGameResults Is Nothing Then
            moGameResults.Close()
            moGameResults = Nothing
        End If
        moDataManager = Nothing
        moAnalyzeManager = Nothing
        moOTUtility = Nothing
        moNotifyManager = Nothing
        moPaperClient = Nothing
        moBrokerageDB = Nothing
        GC.SuppressFinalize(Me)
    End Sub

#Region "IGameControl Implementation"
    Private Sub StartGameSession(ByVal dGameDate As Date, ByVal dStartingCapital As Double, ByVal fQuantity As Single, ByVal bAutoTPExecution As Boolean) Implements VTBase80.IGameControl.StartGameSession
        ' Disconnect from paper account
        ' Delete all gametrades
        ' Start server
        ' Add the opening entry for Jan 1 of year and starting balance

        Dim oAccountCollection As VTBase80.IAccountCollection
        Dim oAccount As VTBase80.IAccount
        Dim oAccountDB As VTBrokerageUtility80.CAccountDatabase
        Dim oComm As VTBase80.ICommissions
        Dim oOrderDB As VTBrokerageUtility80.COrderDatabase
        Dim oPositionDB As VTBrokerageUtility80.CPositionDatabase

        ' Both totals are reset so that ShowEndResults measures gain for this session only;
        ' mdBorrowed then grows with each MakeDeposit.
        mdStartBalance = dStartingCapital
        mdBorrowed = 0

        mfDefaultQuantity = fQuantity
        mbAutoTPExecution = bAutoTPExecution

        ' The client stays disconnected while its stored game data is rewritten below, and
        ' reconnects only after the account has been saved.
        moPaperClient.Disconnect()

        ' Delete all trades for the Gamemode account
        oOrderDB = New VTBrokerageUtility80.COrderDatabase(moPaperClient.Name, moBrokerageDB)
        oPositionDB = New VTBrokerageUtility80.CPositionDatabase(moPaperClient.Name, moBrokerageDB)
        oAccountDB = New VTBrokerageUtility80.CAccountDatabase(moPaperClient.Name, moBrokerageDB)
        oAccountCollection = New VTBrokerageUtility80.CAccountCollection()

        ' Orders and positions are removed by account name, so records of other accounts stay in
        ' place.
        oOrderDB.RemoveAllByAccount(VTBrokerageUtility80.CAccountDatabase.GameModeAccountName)
        oPositionDB.RemoveAllByAccount(VTBrokerageUtility80.CAccountDatabase.GameModeAccountName)
        oAccountDB.Load(oAccountCollection)
        ' The game account is taken from the collection just loaded from the database and
        ' overwritten field by field, replacing any earlier cash, equity and commission settings.
        oAccount = oAccountCollection.Account(VTBrokerageUtility80.CAccountDatabase.GameModeAccountName)
        oAccount.AccountNumber = VTBrokerageUtility80.CAccountDatabase.GameModeAccountName
        oAccount.AccountName = VTBrokerageUtility80.CAccountDatabase.GameModeAccountName
        ' Cash, buying power and equity all start equal to the capital; a start of 10000 gives
        ' 10000 in each.
        oAccount.CurrentCash = mdStartBalance
        oAccount.CurrentBP = oAccount.CurrentCash
        oAccount.CurrentEquity = oAccount.CurrentCash
        oAccount.Margin = 0.01
        ' Every commission rate set here is zero, so the cash figures reflect trading results
        ' alone.
        oComm = New VTUtility80.CCommissions
        oComm.CommissionStocks = 0
        oComm.CommissionTypeStocks = VTBase80.enuCalculationMethod.cmCalcFlatAmount
        oComm.CommissionReferenceStocks = VTBase80.enuCommissionReference.cmRefTrade

        oComm.CommissionFunds = 0
        oComm.CommissionTypeFunds = VTBase80.enuCalculationMethod.cmCalcFlatAmount
        oComm.CommissionFutures = 0
        oComm.CommissionTypeFutures = VTBase80.enuCalculationMethod.cmCalcFlatAmount
        oComm.CommissionReferenceFutures = VTBase80.enuCommissionReference.cmRefTrade

        oComm.CommissionOptionsPerContract = 0
        oComm.CommissionOptionsPerTrade = 0
        oAccount.Commissions.SetCommissions(oComm)

        oAccount.ClearTransactions() 'Not that the 1 should be any since the collection is new
        ' The one capital transaction, dated at the game date, is the account's opening entry.
        oAccount.AddTransaction(dGameDate, VTBase80.IAccount.enuTransactionType.acCapital, dStartingCapital, "")

        ' Saved before the database helpers are disposed and before the client reconnects.
        oAccountDB.Update(oAccount)

        oOrderDB.Dispose()
        oPositionDB.Dispose()
        oAccountDB.Dispose()

        moPaperClient.Connect("", "", "", "", 0, 0, 0, 0.0!, "", "", "")

        If Not moPaperClient Is Nothing Then
            ' Fulcrums are cleared for every account, but trade plans are removed only for the
            ' game account.
            moPaperClient.TradePlanManager.FulcrumManager.ClearFulcrums()
            moPaperClient.TradePlanManager.RemovePlansByAccount(VTBrokerageUtility80.CAccountDatabase.GameModeAccountName)
        End If
    End Sub

    ''' <summary>
    ''' Returns at once unless the client exists and is connected, so a second call, such as from
    ''' Dispose after an explicit end, does nothing.
    ''' </summary>
    Private Sub EndGameSession() Implements VTBase80.IGameControl.EndGameSession
        ' Disconnect from paper account
        ' Delete all gametrades

        Dim oOrderDB As VTBrokerageUtility80.COrderDatabase
        Dim oPositionDB As VTBrokerageUtility80.CPositionDatabase

        If moPaperClient Is Nothing Then Exit Sub
        If Not moPaperClient.Connected Then Exit Sub

        ' Delete all trades for the Gamemode account
        oOrderDB = New VTBrokerageUtility80.COrderDatabase(moPaperClient.Name, moBrokerageDB)
        oPositionDB = New VTBrokerageUtility80.CPositionDatabase(moPaperClient.Name, moBrokerageDB)

        oOrderDB.RemoveAllByAccount(VTBrokerageUtility80.CAccountDatabase.GameModeAccountName)
        oPositionDB.RemoveAllByAccount(VTBrokerageUtility80.CAccountDatabase.GameModeAccountName)

        ' Unlike StartGameSession, fulcrums are left as they are here.
        moPaperClient.TradePlanManager.RemovePlansByAccount(VTBrokerageUtility80.CAccountDatabase.GameModeAccountName)

        oOrderDB.Dispose()
        oPositionDB.Dispose()

        ' Disconnect comes last so the client is still connected while its plans are removed.
        moPaperClient.Disconnect()

    End Sub

    ''' <summary>
    ''' Raises the game account's cash only in memory, with no database write here, and adds the
    ''' same amount to mdBorrowed so that ShowEndResults does not count it as gain. A negative
    ''' amount lowers both.
    ''' </summary>
    Private Sub MakeDeposit(ByVal dDeposit As Double) Implements VTBase80.IGameControl.MakeDeposit
        Dim oAccount As VTBase80.IAccount

        oAccount = moPaperClient.AccountCollection.Account(VTBrokerageUtility80.CAccountDatabase.GameModeAccountName)
        oAccount.CurrentCash += dDeposit

        mdBorrowed += dDeposit

    End Sub

    ''' <summary>
    ''' Reports the game account's cash and equity, plus totals for open long value, short value and
    ''' futures margin. When the client is missing or disconnected, it returns before assigning
    ''' anything, so the ByRef arguments keep whatever the caller passed in.
    ''' </summary>
    Private Sub GetAccountValues(ByRef dCash As Double, ByRef dLongs As Double, ByRef dShorts As Double, ByRef dMargin As Double, ByRef dEquity As Double) Implements VTBase80.IGameControl.GetAccountValues
        Dim oAccount As VTBase80.IAccount
        Dim oPosition As VTBase80.IPosition
        Dim oPositionManager As VTBase80.IPositionManager

        If moPaperClient Is Nothing Then Exit Sub
        If Not moPaperClient.Connected Then Exit Sub

        oAccount = moPaperClient.AccountCollection.Account(VTBrokerageUtility80.CAccountDatabase.GameModeAccountName)
        dCash = oAccount.CurrentCash
        dEquity = oAccount.CurrentEquity

        dLongs = 0
        dShorts = 0
        dMargin = 0
        ' Positions count as long or short by the sign of CloseableQuantity; one with zero adds to
        ' neither, yet still adds margin if it is futures.
        For Each oPositionManager In moPaperClient.OpenPositionCollection.Positions
            For Each oPosition In oPositionManager.Positions
                If oPosition.CloseableQuantity > 0 Then
                    If oPosition.SymbolType = VTBase80.enuSymbolType.enFutures Then
                        ' Futures contribute only their RealizedPL, not price times quantity.
                        dLongs += oPosition.RealizedPL
                    Else
                        ' Example: 100 shares entered at 20 with 50 realized add 2000 + 50 = 2050.
                        dLongs += (oPosition.EntryPrice * oPosition.CloseableQuantity) + oPosition.RealizedPL
                    End If
                End If
                If oPosition.CloseableQuantity < 0 Then
                    If oPosition.SymbolType = VTBase80.enuSymbolType.enFutures Then
                        dShorts += oPosition.RealizedPL
                    Else
                        ' The quantity is negative here, so the product is negative and the
                        ' realized amount is subtracted: 100 shares short at 20 with 50 realized
                        ' add -2000 - 50 = -2050.
                        dShorts += (oPosition.EntryPrice * oPosition.CloseableQuantity) - oPosition.RealizedPL
                    End If
                End If
                If oPosition.SymbolType = VTBase80.enuSymbolType.enFutures Then
                    dMargin += oPosition.Margin
                End If
            Next
            ' Refreshes the chart of each symbol with open positions while the values are
            ' gathered.
            moOTUtility.RefreshChart(oPositionManager.Symbol, oPositionManager.Country, oPositionManager.Exchange, oPositionManager.SymbolType)
        Next oPositionManager

    End Sub

    ''' <summary>
    ''' Closes the game account's position in the given symbol, then scores every historical
    ''' position and shows the results form. Does nothing if the client is missing or disconnected.
    ''' </summary>
    Private Sub ShowEndResults(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As VTBase80.enuSymbolType) Implements VTBase80.IGameControl.ShowEndResults
        Dim dCashAtEnd As Double
        Dim dCashGain As Double
        Dim sError As String = ""
        Dim oAccount As VTBase80.IAccount
        Dim oPosition As VTBase80.IPosition
        Dim oPositionManager As VTBase80.IPositionManager
        Dim oSymbolInfo As VTBase80.INSSymbol
        Dim nTotal As Integer
        Dim nWinners As Integer
        Dim nWinPercent As Single

        If moPaperClient Is Nothing Then Exit Sub
        If Not moPaperClient.Connected Then Exit Sub

        moOTUtility.GetSymbolInfo(sSymbol, "", oSymbolInfo)

        ' close all open positions
        With oSymbolInfo
            ' Country, exchange and symbol type come from the looked-up oSymbolInfo. Any error
            ' text from the close lands in sError, and the scoring below runs either way.
            moPaperClient.CloseEntirePosition(VTBrokerageUtility80.CAccountDatabase.GameModeAccountName, .Symbol, .Country, .Exchange, .SymbolType, False, sError)
        End With

        For Each oPositionManager In moPaperClient.HistPositionCollection.Positions
            For Each oPosition In oPositionManager.Positions
                nTotal += 1
                ' Each historical position counts as one trade. It counts as a winner when
                ' CompareDoubles against zero, with tolerance 0.00001, returns zero or more.
                If VTUtility80.modMathUtils.CompareDoubles(oPosition.RealizedPL, 0, 0.00001) >= 0 Then
                    nWinners += 1
                End If
            Next oPosition
        Next oPositionManager

        If nTotal > 0 Then
            ' With 3 winners out of 4 trades this gives 75; with no trades, nWinPercent stays 0.
            nWinPercent = (nWinners / nTotal) * 100
        End If

        oAccount = moPaperClient.AccountCollection.Account(VTBrokerageUtility80.CAccountDatabase.GameModeAccountName)
        dCashAtEnd = oAccount.CurrentCash
        ' The gain is measured against starting capital plus deposits made through MakeDeposit,
        ' so deposits do not count as gain. Example: 10000 start, 2000 deposited, 12500 at end gives 500.
        dCashGain = dCashAtEnd - mdStartBalance - mdBorrowed

        ' Any earlier results form is closed first, so moGameResults holds at most one form.
        If Not moGameResults Is Nothing Then
            moGameResults.Close()
            moGameResults = Nothing
        End If
        moGameResults = New frmGameEnd
        moGameResults.ShowResults(sSymbol, mdStartBalance, dCashAtEnd, dCashGain, nWinPercent)

    End Sub

    Private Sub ShowAccountInfo() Implements VTBase80.IGameControl.ShowAccountInfo
        If moPaperClient Is Nothing Then Exit Sub
        If Not moPaperClient.Connected Then Exit Sub
        moPaperClient.ShowAccountInfo()
    End Sub

    Private Sub ShowPositionInfo() Implements VTBase80.IGameControl.ShowPositionInfo
        If moPaperClient Is Nothing Then Exit Sub
        If Not moPaperClient.Connected Then Exit Sub
        moPaperClient.ShowPositionInfo()
    End Sub

    Private Sub ShowOrderInfo() Implements VTBase80.IGameControl.ShowOrderInfo
        If moPaperClient Is Nothing Then Exit Sub
        If Not moPaperClient.Connected Then Exit Sub
        moPaperClient.ShowOrderInfo()
    End Sub

    Private Sub ShowNotifications() Implements VTBase80.IGameControl.ShowNotifications
        If moPaperClient Is Nothing Then Exit Sub
        If Not moPaperClient.Connected Then Exit Sub
        moPaperClient.ShowNotifications()
    End Sub

#End Region

#Region "IGameControl Properties"
    ''' <summary>
    ''' Set by StartGameSession and by this setter; within this class only the getter reads it.
    ''' </summary>
    Private Property AutoTPExecution() As Boolean Implements VTBase80.IGameControl.AutoTPExecution
        Get
            Return mbAutoTPExecution
        End Get
        Set(ByVal bState As Boolean)
            mbAutoTPExecution = bState
        End Set
    End Property

    ''' <summary>
    ''' Like AutoTPExecution, it is stored for callers and not used by this class.
    ''' </summary>
    Private Property DefaultQuantity() As Single Implements VTBase80.IGameControl.DefaultQuantity
        Get
            Return mfDefaultQuantity
        End Get
        Set(ByVal fQuantity As Single)
            mfDefaultQuantity = fQuantity
        End Set
    End Property

    ''' <summary>
    ''' Exposes the same shared account name that every database and client call in this class uses.
    ''' </summary>
    Private ReadOnly Property GameModeAccountName() As String Implements VTBase80.IGameControl.GameModeAccountName
        Get
            Return VTBrokerageUtility80.CAccountDatabase.GameModeAccountName
        End Get
    End Property
    ''' <summary>
    ''' The paper client given to the constructor, or Nothing after Dispose.
    ''' </summary>
    Private ReadOnly Property Client() As VTBase80.IBrokerClient Implements VTBase80.IGameControl.Client
        Get
            Return moPaperClient
        End Get
    End Property
#End Region

#Region "Variables"
    Private moPaperClient As VTBase80.IBrokerClient
    Private moDataManager As VTBase80.IDataManager
    Private moAnalyzeManager As VTBase80.IAnalyzeManager
    Private moOTUtility As VTBase80.IOTUtility
    Private moNotifyManager As VTBrokerageUtility80.CNotificationManager
    Private moBrokerageDB As dao.Database
    ''' <summary>
    ''' Starting capital of the current session and the baseline for the gain in ShowEndResults.
    ''' </summary>
    Private mdStartBalance As Double
    ''' <summary>
    ''' Sum of MakeDeposit amounts since StartGameSession; it is subtracted from the end cash so
    ''' that deposits are not counted as gain.
    ''' </summary>
    Private mdBorrowed As Double
    Private mfDefaultQuantity As Single
    Private mbAutoTPExecution As Boolean

    ''' <summary>
    ''' The last results form shown; ShowEndResults replaces it and Dispose closes it.
    ''' </summary>
    Private moGameResults As frmGameEnd
#End Region

End Class
