' Builds a CTranscendClient for tests, talking to an in-process GXTraderServerStandIn. The
' constructor makes a temp program folder and points gsAppPath and the error log at it. It
' installs fake process status and OTUtility objects and writes the server's GXTrader.ini and the
' client's web.ini and FIXServer.ini, all before creating the client. Connect answers the login
' dialog from Application.Idle, and Pump runs this thread's messages until a condition holds.
' PlaceOrder, OpenOrder and HistOrder wrap the order calls, while Dispose disconnects, stops the
' server and deletes the folder. Because it sets process-wide globals, only one harness can be in
' use at a time.
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports GXTraderServer

''' A GXTrader client made as the brokerage engine makes it, in a program folder of its own (a
''' temp folder) whose web.ini lists the gateway of the FIX server stand-in, which runs in-process.
''' The session's heartbeat is one second ([NIRVMULTI] in Brokerage\Transcend\FIXServer.ini).
Public NotInheritable Class CTranscendHarness
    Implements IDisposable

    Public ReadOnly Folder As String
    Public ReadOnly Server As GXTraderServerStandIn
    ''' <summary>
    ''' Public so tests can read the Calls the client made on it, such as RelayBrokerConnection.
    ''' </summary>
    Public ReadOnly OTUtility As New CFake(Of IOTUtility)
    Public ReadOnly Client As IBrokerClient
    Private ReadOnly moThreadSynch As VTUtility80.frmThreadSynch
    ''' <summary>
    ''' Held only for FillLogin, which types them into the login dialog.
    ''' </summary>
    Private msUserID As String
    Private msPassword As String

    Public Sub New()
        ' A new GUID per harness keeps each folder, and its ini, log and sequence files, apart.
        Folder = Path.Combine(Path.GetTempPath(), "IxteNix." & Guid.NewGuid.ToString("N"))
        Directory.CreateDirectory(Folder & "\Brokerage\Transcend")
        VCheck.modGlobals.gsAppPath = Folder
        modOTError.InitError(Folder & "\", "IxteNix.log")
        VTUtility80.modUtilityMain.goGlobals = New VTUtility80.CGlobals
        Dim oProcess As New CFake(Of IOTProcessStatus)
        ' Routes the client's DoEvents requests to the real message loop, so its waits keep
        ' processing messages.
        oProcess.Handlers("DoEvents") = Function(aoArgs)
                                            Application.DoEvents()
                                            Return Nothing
                                        End Function
        modMain.goProcess = oProcess.Instance

        ' The test numbers come from this file. Holding MSFT 200 at 300 leaves 100000 − 60000 =
        ' 40000 cash after logon. The 310 quote gives a 200 × 10 = 2000 gain when the position is
        ' closed. A day trade multiplier of 4 shows up as a margin of 0.25.
        File.WriteAllText(Folder & "\GXTrader.ini", String.Join(vbCrLf,
            "[Users]", "trader=secret",
            "[Accounts]", "trader=ACC1,ACC2",
            "[ACC1]", "Cash=100000", "DayTradeMultiplier=4",
            "[ACC2]", "Cash=50000", "DayTradeMultiplier=2",
            "[Positions]", "ACC1=MSFT:200:300",
            "[Quotes]", "IBM=121.5", "MSFT=310",
            "[Routes]", "Option=AMEXOPT,SMART", "Stock=SMART,ARCA",
            "[EasyToBorrow]", "Symbols=IBM,MSFT"))
        Server = New GXTraderServerStandIn(Folder & "\GXTrader.ini")
        ' The default server of web.ini is a closed port: only the gateway's answer leads to the server.
        File.WriteAllText(Folder & "\web.ini", String.Join(vbCrLf, "[FIXServer]", "ServerAddress=127.0.0.1", "Port=" & ClosedPort(),
                                                           "GatewayAddress_0=127.0.0.1", "GatewayPort_0=" & Server.GatewayPort))
        ' The session name NIRVMULTI also names the sequence file under
        ' Brokerage\Transcend\Database.
        File.WriteAllText(Folder & "\Brokerage\Transcend\FIXServer.ini", "[NIRVMULTI]" & vbCrLf & "HeartbeatInterval=1" & vbCrLf)

        OTUtility.Handlers("GetSymbolInfo") = AddressOf GetSymbolInfo
        ' Fills the first by-reference argument with a fake window info and returns nothing.
        OTUtility.Handlers("MainWindowDetails") = Function(aoArgs)
                                                      aoArgs(0) = New CFake(Of IWindowInfo)().Instance
                                                      Return Nothing
                                                  End Function
        ' Created on the constructing thread, the same thread whose messages Pump and Connect run.
        moThreadSynch = New VTUtility80.frmThreadSynch
        Client = New CTranscendClient(Nothing, Nothing, OTUtility.Instance, Nothing, New CNotificationManager, Nothing, moThreadSynch)
    End Sub

    ''' A port nothing listens on.
    Public Shared Function ClosedPort() As Integer
        ' Port 0 lets the system pick a free port; once the listener stops, nothing listens on it.
        Dim oListener As New TcpListener(IPAddress.Loopback, 0)
        oListener.Start()
        ClosedPort = CType(oListener.LocalEndpoint, IPEndPoint).Port
        oListener.Stop()
    End Function

    ''' The symbols the stand-in quotes are US stocks on NASDAQ.
    Private Function GetSymbolInfo(ByVal aoArgs() As Object) As Object
        Dim sSymbol As String = CStr(aoArgs(0))
        ' Only IBM and MSFT are known, so any other symbol gets False and no symbol object.
        If sSymbol <> "IBM" AndAlso sSymbol <> "MSFT" Then Return False
        Dim oSymbol As New CFake(Of INSSymbol)
        oSymbol.Handlers("get_Symbol") = Function(a) sSymbol
        oSymbol.Handlers("get_Country") = Function(a) "US"
        oSymbol.Handlers("get_Exchange") = Function(a) "NASDAQ"
        oSymbol.Handlers("get_SymbolType") = Function(a) enuSymbolType.enuStock
        oSymbol.Handlers("get_PriceFactor") = Function(a) 1.0
        ' The third argument is filled by reference with a fake symbol, as NASDAQ US stock with
        ' price factor 1.
        aoArgs(2) = oSymbol.Instance
        Return True
    End Function

    ''' Connects as a user would: the client asks for the user ID and password in its login dialog.
    Public Function Connect(ByVal sUserID As String, ByVal sPassword As String, ByRef sError As String, Optional ByVal nTimeout As Integer = 20) As Boolean
        msUserID = sUserID
        msPassword = sPassword
        ' Idle fires once the login dialog's loop has nothing to do, which is when it can be
        ' filled. The handler is removed in Finally so later dialogs are left alone.
        AddHandler Application.Idle, AddressOf FillLogin
        Try
            Return Client.Connect("", "", "GXTrader", "", 0, 0, nTimeout, 4, "", "", sError)
        Finally
            RemoveHandler Application.Idle, AddressOf FillLogin
        End Try
    End Function

    Private Sub FillLogin(ByVal sender As Object, ByVal e As EventArgs)
        For Each oForm As Form In Application.OpenForms
            If TypeOf oForm Is frmGXTLogin AndAlso oForm.Visible Then
                ' Depends on the dialog's text box order: the first box takes the user ID, the
                ' second the password.
                Dim aoBoxes = oForm.Controls.OfType(Of TextBox)().ToArray()
                aoBoxes(0).Text = msUserID
                aoBoxes(1).Text = msPassword
                CType(oForm.AcceptButton, Button).PerformClick()
                Exit Sub
            End If
        Next
    End Sub

    ''' The message loop thread of the client's FIX session.
    Public Function SessionLoop() As Threading.Thread
        Const nPrivate As Reflection.BindingFlags = Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance
        ' Reads the private fields moFixServer and moThread by reflection, so renaming either
        ' field makes this fail.
        Dim oSession As Object = Client.GetType().GetField("moFixServer", nPrivate).GetValue(Client)
        Return CType(GetType(CFixServer).GetField("moThread", nPrivate).GetValue(oSession), Threading.Thread)
    End Function

    ''' Lets the client's messages run on this (its UI) thread until bDone, at most nSeconds.
    Public Function Pump(ByVal fnDone As Func(Of Boolean), Optional ByVal nSeconds As Integer = 15) As Boolean
        ' Returns False once the deadline passes. Sleeping 10 ms between DoEvents passes keeps the
        ' loop from spinning.
        Dim dEnd As Date = Now.AddSeconds(nSeconds)
        Do Until fnDone()
            If Now > dEnd Then Return False
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        Loop
        Return True
    End Function

    Public Function PlaceOrder(ByVal sSymbol As String, ByVal nAction As IOrder.enuOrderAction, ByVal nType As IOrder.enuOrderType, ByVal fQuantity As Single, ByVal dLimitPrice As Double, ByRef sToken As String) As Boolean
        Dim tOrder As New IBrokerClient.TypePlaceOrderDetails
        ' Every order goes to ACC1 as a day order on the default route.
        tOrder.sAccountName = "ACC1"
        tOrder.sSymbol = sSymbol
        tOrder.nOrderAction = nAction
        tOrder.nOrderType = nType
        tOrder.nOrderTIF = IOrder.enuTimeInForce.enuDay
        tOrder.sOrderRoute = COrderUtils.DefaultRoute
        tOrder.fQuantity = fQuantity
        tOrder.dLimitPrice = dLimitPrice
        ' sToken is filled by reference; when the client refuses the order, it holds the error
        ' text instead.
        Return Client.PlaceOrder(tOrder, sToken)
    End Function

    ''' The open order placed under the token, once the server has it in state nEvent.
    Public Function OpenOrder(ByVal sToken As String, ByVal nEvent As IOrder.enuOrderEvent) As IOrder
        Dim oOrder As IOrder = Client.OpenOrderCollection.OrderByToken(sToken)
        ' Nothing until the order exists and is in the wanted state, which fits Pump's polling.
        If oOrder IsNot Nothing AndAlso oOrder.OrderEvent = nEvent Then Return oOrder
        Return Nothing
    End Function

    Public Function HistOrder(ByVal sToken As String) As IOrder
        For Each oOrder As IOrder In Client.HistOrderCollection.Orders
            If oOrder.Token = sToken Then Return oOrder
        Next
        Return Nothing
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        ' A non-empty UserID also counts, since the client may still be trying to reconnect after
        ' losing the server.
        If Client.Connected OrElse Client.UserID <> "" Then Client.Disconnect()
        Server.Dispose()
        moThreadSynch.Dispose()
        VCheck.modGlobals.gsAppPath = ""
        Try
            ' An IOException while deleting is ignored, and the folder is left in place.
            Directory.Delete(Folder, True)
        Catch ex As IOException
        End Try
    End Sub

End Class
