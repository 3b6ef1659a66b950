' Tests the brokerage's stored and relayed state: TripleDES passwords, per-broker accounts and
' orders in a DAO database, order events routed through the notification manager, and positions
' moving into history. Each database test builds its own empty database through NewDatabase, so no
' test sees another's rows. The order-event test records what arrives through a small sink class
' that turns each handled callback into a text line. Broker and account names are passed in mixed
' case on purpose, so the tests show that matching ignores case.
Imports System.IO

''' What the brokerage stores and relays: credentials, accounts, orders in its database, positions and events.
Public Class BrokerageStoreTests

    Private Shared Function NewDatabase() As dao.Database
        ' A new folder named by a GUID for every call keeps each test's database file apart, even
        ' when tests run together.
        Dim sDir As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid.ToString("N"))
        Directory.CreateDirectory(sDir)
        Dim oDB As dao.Database = New dao.DBEngine().CreateDatabase(Path.Combine(sDir, "Brokerage.otd"), ";LANGID=0x0409;CP=1252;COUNTRY=0")
        ' The tests store accounts and open ORDERS_TABLE straight after this call, so they rely on
        ' UpdateDB having laid out the tables in the new file.
        UpdateDB(oDB, Nothing)
        Return oDB
    End Function

    ''' A password stored as Base64 of its TripleDES form reads back as written.
    <Fact>
    Public Sub StoredPasswordReadsBack()
        Dim sStored As String = Convert.ToBase64String(EncryptTripleDES("s3cret pässword"))
        Assert.NotEqual("s3cret pässword", sStored)
        Assert.Equal("s3cret pässword", DecryptTripleDES(Convert.FromBase64String(sStored)))
        ' An empty byte array decrypts to an empty string rather than failing.
        Assert.Equal("", DecryptTripleDES(New Byte() {}))
    End Sub

    ''' An account stored for a broker loads back with its balances and transactions; storing it again replaces it.
    <Fact>
    Public Sub AccountIsStoredAndLoaded()
        Dim oDB As dao.Database = NewDatabase()
        Dim oStore As New CAccountDatabase("Paper", oDB)
        Dim oAccount As IAccount = New CAccount
        Dim colLoaded As IAccountCollection = New CAccountCollection

        oAccount.AccountName = CAccountDatabase.GameModeAccountName
        oAccount.CurrentCash = 10000
        oAccount.AddTransaction(#1/2/2020#, IAccount.enuTransactionType.enuDeposit, 10000, "start")
        oStore.Update(oAccount)
        oAccount.CurrentCash = 12500
        ' The second Update with the same account name must replace the first row: a count of 1
        ' and a cash of 12500 after loading show no duplicate was added and the latest write won.
        oStore.Update(oAccount)
        ' An account stored under broker "Other" in the same database must not be loaded by the
        ' "Paper" store, which is why the count stays at 1.
        Call New CAccountDatabase("Other", oDB).Update(New CAccount)

        oStore.Load(colLoaded)
        Assert.Equal(1, colLoaded.NumAccounts)
        Assert.Equal(12500.0, colLoaded.Account(CAccountDatabase.GameModeAccountName).CurrentCash)
        ' The deposit memo surviving the round trip shows that transactions are stored along with
        ' the balances.
        Assert.Equal("start", colLoaded.Account(CAccountDatabase.GameModeAccountName).Transactions(0).sMemo)
        oDB.Close()
    End Sub

    ''' Removing an account's orders keeps other accounts' and other brokers' orders.
    <Fact>
    Public Sub OrdersOfAnAccountAreRemoved()
        Dim oDB As dao.Database = NewDatabase()
        Dim oRS As dao.Recordset = oDB.OpenRecordset(ORDERS_TABLE)
        ' Three rows: Paper/Game Mode/1, Paper/Acct/2 and MB/Game Mode/3. Only order 1 matches
        ' both the broker and the account removed below.
        For Each asRow As String() In New String()() {New String() {"Paper", "Game Mode", "1"}, New String() {"Paper", "Acct", "2"}, New String() {"MB", "Game Mode", "3"}}
            oRS.AddNew()
            oRS.Fields("Broker").Value = asRow(0)
            oRS.Fields("AccountName").Value = asRow(1)
            oRS.Fields("OrderNumber").Value = asRow(2)
            oRS.Fields("History").Value = False
            oRS.Update()
        Next
        oRS.Close()

        ' The lower-case "game mode" still matches "Game Mode", and the MB row with the same
        ' account name stays because the store is for "Paper".
        Call New COrderDatabase("Paper", oDB).RemoveAllByAccount("game mode")

        oRS = oDB.OpenRecordset(ORDERS_TABLE)
        Assert.Equal(2, oRS.RecordCount)
        Do While Not oRS.EOF
            Assert.NotEqual("1", CStr(oRS.Fields("OrderNumber").Value))
            oRS.MoveNext()
        Loop
        oRS.Close()
        oDB.Close()
    End Sub

    ''' <summary>
    ''' Records each event it handles as "&lt;event&gt; &lt;order number&gt;", or "Error
    ''' &lt;text&gt;" for a submission error. The replace and history callbacks record nothing, so
    ''' those events can never show up in the expected list.
    ''' </summary>
    Private Class COrderSink
        Implements IOrderEventsNotify
        Public colEvents As New List(Of String)
        Public ReadOnly Property Name As String Implements IOrderEventsNotify.Name
            Get
                Return "sink"
            End Get
        End Property
        Public Sub OrderSubmitted(o As IOrder) Implements IOrderEventsNotify.OrderSubmitted
            colEvents.Add("Submitted " & o.OrderNumber)
        End Sub
        Public Sub OrderAcknowledged(o As IOrder) Implements IOrderEventsNotify.OrderAcknowledged
            colEvents.Add("Acknowledged " & o.OrderNumber)
        End Sub
        Public Sub OrderExecuted(o As IOrder) Implements IOrderEventsNotify.OrderExecuted
            colEvents.Add("Executed " & o.OrderNumber)
        End Sub
        Public Sub OrderExecuting(o As IOrder) Implements IOrderEventsNotify.OrderExecuting
            colEvents.Add("Executing " & o.OrderNumber)
        End Sub
        Public Sub OrderReplacePlaced(o As IOrder) Implements IOrderEventsNotify.OrderReplacePlaced
        End Sub
        Public Sub OrderReplaceRejected(o As IOrder) Implements IOrderEventsNotify.OrderReplaceRejected
        End Sub
        Public Sub OrderRemoved(o As IOrder) Implements IOrderEventsNotify.OrderRemoved
            colEvents.Add("Removed " & o.OrderNumber)
        End Sub
        Public Sub OrderSubmissionError(o As IOrder, sError As String) Implements IOrderEventsNotify.OrderSubmissionError
            colEvents.Add("Error " & sError)
        End Sub
        Public Sub OrderHistoryAdded(o As IOrder) Implements IOrderEventsNotify.OrderHistoryAdded
        End Sub
        Public Sub OrderHistoryRemoved(o As IOrder) Implements IOrderEventsNotify.OrderHistoryRemoved
        End Sub
    End Class

    ''' A broker's order events reach the sinks advised for that broker, under either of the clients' names, until unadvised.
    <Fact>
    Public Sub OrderEventsReachTheBrokersSinks()
        Dim oManager As New CNotificationManager
        Dim oSink As New COrderSink
        Dim oOther As New COrderSink
        Dim sHandle As String = Nothing
        Dim sOtherHandle As String = Nothing
        Dim oOrder As IOrder = New COrder

        oOrder.OrderNumber = "7"
        oManager.AdviseOrderEvents("MB Trading", oSink, sHandle)
        oManager.AdviseOrderEvents("Paper", oOther, sOtherHandle)
        ' The broker name is in lower case and the event is OrderFilled. It still reaches the "MB
        ' Trading" sink, as its OrderExecuted callback ("Executed 7").
        oManager.NotifyOrderEvent("mb trading", CNotificationManager.enuOrderEvent.OrderFilled, oOrder)
        ' enuAdded arrives as OrderSubmitted, and the submission error below passes its extra text
        ' through as the error string.
        oManager.NotifyOrderEvent("MB Trading", CNotificationManager.enuOrderEvent.enuAdded, oOrder)
        oManager.NotifyOrderEvent("MB Trading", CNotificationManager.enuOrderEvent.enuSubmissionError, oOrder, "no buying power")
        oManager.UnadviseOrderEvents("MB Trading", sHandle)
        ' This event comes after unadvising, so it must not reach the sink. The expected list ends
        ' with the error line.
        oManager.NotifyOrderEvent("MB Trading", CNotificationManager.enuOrderEvent.OrderClosed, oOrder)

        Assert.Equal(New String() {"Executed 7", "Submitted 7", "Error no buying power"}, oSink.colEvents.ToArray())
        ' The Paper sink hears nothing, because every event was raised for MB Trading.
        Assert.Empty(oOther.colEvents)
    End Sub

    ''' A fill becomes a position transaction; once flat, the position moves to history under its own ID.
    <Fact>
    Public Sub ClosedPositionMovesToHistory()
        Dim oPosition As IPosition = New CPosition
        Dim oOrder As IOrder = New COrder
        Dim colHist As IPositionHistCollection = New CPositionHistCollection

        oPosition.AccountName = "Acct"
        oPosition.Symbol = "ABC"
        oPosition.AggregateQuantity = 100
        Dim oManager As IPositionManager = CBrokerUtils.CreatePosition(oPosition)
        oManager.AddPosition(oPosition)
        Assert.Equal("ABC", oManager.Symbol)
        ' The position holds 100 shares, so the manager counts as active.
        Assert.True(CBrokerUtils.IsPositionActive(oManager))

        oOrder.OrderNumber = "9"
        oOrder.OrderAction = IOrder.enuOrderAction.enuSell
        oOrder.QuantityFilledLast = 100
        oOrder.ExecutionPrice = 12.5
        oOrder.Commission = 5
        ' The sell fill becomes a transaction worth 100 × 12.5 = 1250 less the commission of 5,
        ' which gives the 1245 checked below.
        CBrokerUtils.AddPositionTransaction(oPosition, oOrder)
        ' The test itself sets the position flat before asking whether it is still active.
        oPosition.AggregateQuantity = 0
        Assert.Equal(1245.0, oPosition.Transactions(0).dAmount)
        Assert.False(CBrokerUtils.IsPositionActive(oManager))

        ' The manager is filed into the history collection under its own ID. The third argument is
        ' left as Nothing here.
        CBrokerUtils.AddHistPosition(oManager, colHist, Nothing)
        Assert.True(colHist.ContainsPosition(oManager.ID))
        ' The account is looked up as "acct" although it was stored as "Acct".
        Assert.Equal("ABC", colHist.SubPositionsByAccount("acct")(0).Symbol)
    End Sub

End Class
