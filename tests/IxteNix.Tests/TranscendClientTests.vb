Imports System.IO
Imports IxteNix.Tests.CTranscendHarness

''' The GXTrader client against the FIX server stand-in. The tests share the program's folder
''' setting, so they are one class and run one after another.
Public Class TranscendClientTests

    <Fact>
    Public Sub ConnectsThroughTheGatewayLogsOnAndKeepsItsSequenceNumbers()
        Using oHarness As New CTranscendHarness
            Dim sError As String = ""
            Dim sDatabase As String = oHarness.Folder & "\Brokerage\Transcend\Database\NIRVMULTI.txt"

            ' The first gateway of the list doesn't answer: the client asks the next one.
            File.WriteAllText(oHarness.Folder & "\web.ini", String.Join(vbCrLf, "[FIXServer]", "ServerAddress=127.0.0.1", "Port=" & ClosedPort(), "GatewayAddress_0=127.0.0.1",
                                                                       "GatewayPort_0=" & ClosedPort(), "GatewayAddress_1=127.0.0.1", "GatewayPort_1=" & oHarness.Server.GatewayPort))
            Assert.True(oHarness.Connect("trader", "secret", sError, 10), sError)
            With oHarness.Client
                Assert.True(.Connected)
                Assert.Equal({"ACC1", "ACC2"}, .AccountCollection.Accounts.Select(Function(o) o.AccountName).OrderBy(Function(s) s))
                Assert.Equal("ACC1", .DefaultAccount.AccountName)
                Assert.Equal(0.25, .AccountCollection("ACC1").Margin)
                Assert.Equal(200.0F, .OpenPositionCollection.Position("ACC1", "MSFT", "US", "NASDAQ", enuSymbolType.enuStock).Positions(0).AggregateQuantity)
            End With
            Assert.Contains("RelayBrokerConnection(True)", oHarness.OTUtility.Calls)

            ' The session's message loop saves the numbers once more as it ends: the file is read
            ' once it has (a read while the program writes it empties it under Mono).
            Dim oLoop As Threading.Thread = oHarness.SessionLoop()
            Assert.True(oHarness.Client.Disconnect())
            Assert.False(oHarness.Client.Connected)
            Assert.True(oHarness.Pump(Function() Not oLoop.IsAlive), "session ended")
            ' Saved on the way out: the next number the client sends is the next the server expects.
            Assert.True(oHarness.Pump(Function() oHarness.Server.SequenceNumbers.ContainsKey("trader") AndAlso File.Exists(sDatabase) AndAlso
                                          File.ReadAllText(sDatabase).Split("|"c)(0) = oHarness.Server.SequenceNumbers("trader").Split("|"c)(1)), "numbers saved")
            Dim asSaved() As String = File.ReadAllText(sDatabase).Split("|"c)

            ' Restored by a session that loads them.
            Dim sPath As String = oHarness.Folder & "\Brokerage\Transcend\"
            Dim oSession As New CFixServer("NIRVMULTI", sPath, sPath, "", False, "127.0.0.1", ClosedPort(), "trader", "", False, True)
            Try
                Assert.True(oHarness.Pump(Function() oSession.Connection IsNot Nothing AndAlso oSession.Connection.SendSeqNumber > 1))
                Assert.Equal(CInt(asSaved(0)), oSession.Connection.SendSeqNumber)
                Assert.Equal(CInt(asSaved(1)), oSession.Connection.ReadSeqNumber)
            Finally
                oSession.Shutdown(False)
            End Try

            ' The first gateway's refusal is logged, an exception without an account, in the client's
            ' GENERAL log (Brokerage\Transcend\yyyy\MM\dd\ of the day it was written).
            Assert.True(oHarness.Pump(Function() Directory.GetFiles(oHarness.Folder & "\Brokerage\Transcend", "GENERAL.log", SearchOption.AllDirectories).Any(
                                          Function(s) File.ReadAllText(s).Contains("|EXCEPTION||||System.Net.Sockets.SocketException"))), "refusal logged")
        End Using
    End Sub

    <Fact>
    Public Sub PlacesReplacesAndCancelsOrdersAndClosesASubPosition()
        Using oHarness As New CTranscendHarness
            Dim sError As String = ""
            Dim sToken As String = ""
            Dim oOrder As IOrder
            Dim oPositions As IPositionCollection

            Assert.True(oHarness.Connect("trader", "secret", sError), sError)
            oPositions = oHarness.Client.OpenPositionCollection

            ' A buy limit under the quote (121.50) is acknowledged and stays open.
            Assert.True(oHarness.PlaceOrder("IBM", IOrder.enuOrderAction.enuBuy, IOrder.enuOrderType.enuLimit, 100, 100, sToken), sToken)
            Assert.True(oHarness.Pump(Function() oHarness.OpenOrder(sToken, IOrder.enuOrderEvent.enuAccepted) IsNot Nothing))
            Dim sPlaced As String = oHarness.OpenOrder(sToken, IOrder.enuOrderEvent.enuAccepted).OrderNumber

            ' Replaced with a limit over the quote, it fills at the quote under its new number, and the
            ' fill opens the IBM position and takes the cash.
            Dim tReplace As New IBrokerClient.TypePlaceOrderDetails
            tReplace.sOrderRoute = COrderUtils.DefaultRoute
            tReplace.dLimitPrice = 125
            Assert.True(oHarness.Client.ReplaceOrder(sPlaced, tReplace, sError), sError)
            Assert.True(oHarness.Pump(Function() oHarness.HistOrder(sToken) IsNot Nothing))
            oOrder = oHarness.HistOrder(sToken)
            Assert.NotEqual(sPlaced, oOrder.OrderNumber)
            Assert.Equal(IOrder.enuOrderEvent.enuFilled, oOrder.OrderEvent)
            Assert.Equal(100.0F, oOrder.QuantityFilled)
            Assert.Equal(0.0F, oOrder.QuantityRemaining)
            Assert.Equal(121.5, oOrder.ExecutionPrice)
            Assert.True(oHarness.Pump(Function() oPositions.ContainsPosition("ACC1", "IBM", "US", "NASDAQ", enuSymbolType.enuStock)))
            Dim oIBM As IPosition = oPositions.Position("ACC1", "IBM", "US", "NASDAQ", enuSymbolType.enuStock).Positions(0)
            Assert.Equal(100.0F, oIBM.AggregateQuantity)
            Assert.Equal(121.5, oIBM.EntryPrice)
            Assert.Equal(1, oIBM.NumTransactions)
            Assert.True(oHarness.Pump(Function() oHarness.Client.AccountCollection("ACC1").CurrentCash = 100000 - 200 * 300 - 100 * 121.5))

            ' A sell limit over the quote stays open until it is cancelled.
            Assert.True(oHarness.PlaceOrder("IBM", IOrder.enuOrderAction.enuSell, IOrder.enuOrderType.enuLimit, 50, 200, sToken), sToken)
            Assert.True(oHarness.Pump(Function() oHarness.OpenOrder(sToken, IOrder.enuOrderEvent.enuAccepted) IsNot Nothing))
            Assert.True(oHarness.Client.CancelOrder(oHarness.OpenOrder(sToken, IOrder.enuOrderEvent.enuAccepted).OrderNumber, sError), sError)
            Assert.Equal(IOrder.enuOrderEvent.enuCancelled, oHarness.HistOrder(sToken).OrderEvent)
            Assert.False(oHarness.Client.CancelOrder(oHarness.HistOrder(sToken).OrderNumber, sError))

            ' Closing the MSFT sub-position loaded at logon sells its 200 shares at the market; flat, it
            ' leaves the open positions for the history, with the gain realized.
            Dim oMSFT As IPosition = oPositions.Position("ACC1", "MSFT", "US", "NASDAQ", enuSymbolType.enuStock).Positions(0)
            Assert.True(oHarness.Client.CloseSubPosition(oMSFT, sError), sError)
            Assert.True(oHarness.Pump(Function() Not oPositions.ContainsPosition("ACC1", "MSFT", "US", "NASDAQ", enuSymbolType.enuStock)))
            Dim oClosed As IPosition = oHarness.Client.HistPositionCollection.PositionsByAccount("ACC1").Single(Function(o) o.Symbol = "MSFT").Positions(0)
            Assert.Equal(0.0F, oClosed.AggregateQuantity)
            Assert.Equal(2000.0, oClosed.RealizedPL)
        End Using
    End Sub

    <Fact>
    Public Sub RefusedLogonAndLostServerGiveTheClientsErrors()
        Using oHarness As New CTranscendHarness
            Dim sError As String = ""
            Dim sToken As String = ""

            Assert.False(oHarness.Connect("trader", "wrong", sError))
            Assert.Equal("Invalid user ID or password.", sError)
            Assert.False(oHarness.Client.Connected)

            ' The server goes down: the client sees it at its next heartbeat, ends the session, tries
            ' once more with the user's credentials and then refuses orders.
            Assert.True(oHarness.Connect("trader", "secret", sError, 3), sError)
            oHarness.Server.Dispose()
            Assert.True(oHarness.Pump(Function() oHarness.OTUtility.Calls.Contains("RelayBrokerConnection(False)")))
            Assert.True(oHarness.Pump(Function() oHarness.Client.UserID = ""))
            Assert.False(oHarness.Client.Connected)
            Assert.False(oHarness.PlaceOrder("IBM", IOrder.enuOrderAction.enuBuy, IOrder.enuOrderType.enuMarket, 10, 0, sToken))
            Assert.Equal("Broker 'GXTrader' is not connected.", sToken)
        End Using
    End Sub

End Class
