' Builds one test's client environment and the helpers the tests use to drive it. The constructor
' writes a logon, accounts, routes and quotes settings file under a fresh temp folder and points
' the config-home variable and gsAppPath at that folder. It then installs a process status whose
' DoEvents pumps window messages, and a utility that resolves only ABC. All of that is set up
' before the client is built and COrderEvents is subscribed to it. Tests call Pump to let queued
' events arrive, then read COrderEvents.Lines and the client's collections.
Imports System.IO

''' An MB Trading client as the brokerage engine makes it, for one test, with the broker's
''' desktop (its stand-in) set up for a user in a temp folder: the program folder, the desktop's
''' settings (user trader / pa55, accounts, routes MBTX and ISLD, ABC at 50) and the program's
''' busy state, which pumps the window messages the client's events come through.
Public Class CDesktopWorld

    ''' <summary>
    ''' A new GUID in "N" form gives each instance its own folder, so one test's settings never meet
    ''' another's.
    ''' </summary>
    Public ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid.ToString("N"))
    Public ReadOnly OTUtility As New CFake(Of IOTUtility)
    Public ReadOnly Notify As New CNotificationManager
    Public ReadOnly Events As New COrderEvents
    Public ReadOnly Client As IBrokerClient

    Public Sub New()
        Dim oProcess As New CFake(Of IOTProcessStatus)
        ' The settings sit under Folder\config, the same directory XDG_CONFIG_HOME is set to
        ' below.
        Dim sSettings As String = Path.Combine(Folder, "config", "MBTrading", "MIROLIA Desktop", "SettingsGlobal.ini")
        Dim sHandle As String = Nothing

        ' CreateDirectory makes every missing parent, and WriteAllText needs the folder to exist.
        Directory.CreateDirectory(Path.GetDirectoryName(sSettings))
        ' The tests depend on these values: pa55 to log on, A2 as the default account, A2 listing
        ' Futures for PermedForFutures, and ABC at 50 as the fill price.
        File.WriteAllText(sSettings, String.Join(vbLf, "[Logon]", "User=trader", "Password=pa55", "DefaultAccount=A2", _
                                                 "[Accounts]", "A1=Equities", "A2=Equities,Futures", "[Routes]", "Names=MBTX,ISLD", "[Quotes]", "ABC=50"))
        ' Both this variable and gsAppPath are process-wide, which is why AssemblyInfo turns off
        ' parallel tests.
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", Path.Combine(Folder, "config"))
        VCheck.modGlobals.gsAppPath = Folder

        ' DoEvents lets window messages run, which is how the client's events arrive while the
        ' program is busy.
        oProcess.Handlers("DoEvents") = Function(a)
                                            Application.DoEvents()
                                            Return Nothing
                                        End Function
        ' This is set before the client is created, so the client sees this process status from
        ' the start.
        modMain.goProcess = oProcess.Instance
        ' a(0) is the symbol asked for. Any symbol but ABC answers False. For ABC, a US stock with
        ' an empty exchange is placed in a(2) and True is returned.
        OTUtility.Handlers("GetSymbolInfo") = Function(a)
                                                  If CStr(a(0)) <> "ABC" Then Return False
                                                  Dim oSymbol As New CFake(Of INSSymbol)
                                                  oSymbol.Answers("get_Symbol") = "ABC"
                                                  oSymbol.Answers("get_Country") = "US"
                                                  oSymbol.Answers("get_Exchange") = ""
                                                  oSymbol.Answers("get_SymbolType") = enuSymbolType.enuSymbolTypeStock
                                                  a(2) = oSymbol.Instance
                                                  Return True
                                              End Function

        Client = New CMBClient(Nothing, Nothing, OTUtility.Instance, Nothing, Notify, Nothing, New VTUtility80.frmThreadSynch)
        ' Subscribing Events here means every order notification from now on is appended to
        ' Events.Lines.
        Client.AdviseOrderEvents(Events, sHandle)
    End Sub

    ''' Lets the queued desktop events run until the condition holds (or 5 seconds pass).
    Public Shared Function Pump(ByVal fnDone As Func(Of Boolean)) As Boolean
        ' The deadline is measured on the wall clock, so a slow pump still gives up after about 5
        ' seconds and returns False for the test to assert on.
        Dim dUntil As Date = Now.AddSeconds(5)
        ' The condition is tested before any pumping, so one that already holds returns True at
        ' once. The 10 ms sleep keeps the loop from spinning.
        Do Until fnDone()
            If Now > dUntil Then Return False
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        Loop
        Return True
    End Function

    ''' <summary>
    ''' The symbol is always ABC, with good-till-cancel and the default route. dLimit defaults to 0
    ''' for market orders, e.g. Order("A1", Buy, Limit, 100, 45) is a 100-share buy limit at 45.
    ''' </summary>
    Public Shared Function Order(ByVal sAccount As String, ByVal nAction As IOrder.enuOrderAction, ByVal nType As IOrder.enuOrderType, ByVal fQuantity As Single, Optional ByVal dLimit As Double = 0) As IBrokerClient.TypePlaceOrderDetails
        Dim tOrder As New IBrokerClient.TypePlaceOrderDetails
        tOrder.sAccountName = sAccount
        tOrder.sSymbol = "ABC"
        tOrder.nOrderAction = nAction
        tOrder.nOrderType = nType
        tOrder.nOrderTIF = IOrder.enuTimeInForce.GoodTillCancel
        tOrder.sOrderRoute = COrderUtils.DefaultRoute
        tOrder.fQuantity = fQuantity
        tOrder.dLimitPrice = dLimit
        Return tOrder
    End Function

End Class

''' The order events the client tells the brokerage engine, as "event order" lines.
Public Class COrderEvents
    Implements IOrderEventsNotify

    ''' <summary>
    ''' Lines are kept in arrival order, each as "&lt;event&gt; &lt;OrderNumber&gt;", e.g. "Executed
    ''' " followed by the order number.
    ''' </summary>
    Public ReadOnly Lines As New List(Of String)

    Public ReadOnly Property Name As String Implements IOrderEventsNotify.Name
        Get
            Return "engine"
        End Get
    End Property

    Private Sub Add(ByVal sEvent As String, ByVal oOrder As IOrder)
        Lines.Add(sEvent & " " & oOrder.OrderNumber)
    End Sub

    Public Sub OrderSubmitted(ByVal o As IOrder) Implements IOrderEventsNotify.OrderSubmitted
        Add("Submitted", o)
    End Sub
    Public Sub OrderAcknowledged(ByVal o As IOrder) Implements IOrderEventsNotify.OrderAcknowledged
        Add("Acknowledged", o)
    End Sub
    Public Sub OrderExecuted(ByVal o As IOrder) Implements IOrderEventsNotify.OrderExecuted
        Add("Executed", o)
    End Sub
    Public Sub OrderExecuting(ByVal o As IOrder) Implements IOrderEventsNotify.OrderExecuting
        Add("Executing", o)
    End Sub
    Public Sub OrderReplacePlaced(ByVal o As IOrder) Implements IOrderEventsNotify.OrderReplacePlaced
        Add("Replaced", o)
    End Sub
    Public Sub OrderReplaceRejected(ByVal o As IOrder) Implements IOrderEventsNotify.OrderReplaceRejected
        Add("ReplaceRejected", o)
    End Sub
    Public Sub OrderRemoved(ByVal o As IOrder) Implements IOrderEventsNotify.OrderRemoved
        Add("Removed", o)
    End Sub
    ''' <summary>
    ''' The error text is dropped; only "Error" and the number are recorded.
    ''' </summary>
    Public Sub OrderSubmissionError(ByVal o As IOrder, ByVal sError As String) Implements IOrderEventsNotify.OrderSubmissionError
        Add("Error", o)
    End Sub
    ''' <summary>
    ''' History changes are not recorded, so they never appear in Lines.
    ''' </summary>
    Public Sub OrderHistoryAdded(ByVal o As IOrder) Implements IOrderEventsNotify.OrderHistoryAdded
    End Sub
    Public Sub OrderHistoryRemoved(ByVal o As IOrder) Implements IOrderEventsNotify.OrderHistoryRemoved
    End Sub
End Class
