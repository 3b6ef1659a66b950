Imports System.IO

Public Class PaperBrokerTests

    ''' The engine started as the program starts it makes the paper client its default broker,
    ''' connected; an order placed with it fills at the symbol's last price, and the broker window
    ''' (View > Brokerage) shows the paper account. The global fulcrum manager is the paper client's,
    ''' and none once the client is disconnected.
    <Fact>
    Public Sub EngineTradesOnPaper()
        Dim sFolder As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid.ToString("N"))
        Dim oSetup As New AppDomainSetup
        Directory.CreateDirectory(sFolder)
        oSetup.ApplicationBase = sFolder
        Dim oDomain As AppDomain = AppDomain.CreateDomain("Program " & sFolder, Nothing, oSetup)
        Dim sAssembly As String = New Uri(GetType(CPaperProgram).Assembly.CodeBase).LocalPath
        oDomain.SetData("TestBin", Path.GetDirectoryName(sAssembly))
        Dim oProgram As CPaperProgram = CType(oDomain.CreateInstanceFromAndUnwrap(sAssembly, GetType(CPaperProgram).FullName), CPaperProgram)

        Assert.Equal(New String() {"Paper True", "Filled 50 5000", "Acct", "True", "True"}, oProgram.StartAndTrade())
    End Sub

End Class

''' The program in its own folder (an app domain whose base is a temp folder): the engine is made
''' and started as the program's start would, with what the main window hands it (its signal
''' watch, data packs and event sinks, fakes here).
Public Class CPaperProgram
    Inherits MarshalByRefObject

    Public Sub New()
        AddHandler AppDomain.CurrentDomain.AssemblyResolve, Function(sender, e)
                                                                Dim sPath As String = Path.Combine(CStr(AppDomain.CurrentDomain.GetData("TestBin")), New Reflection.AssemblyName(e.Name).Name & ".dll")
                                                                Return If(File.Exists(sPath), Reflection.Assembly.LoadFrom(sPath), Nothing)
                                                            End Function
    End Sub

    Public Function StartAndTrade() As String()
        Dim oSignalWatch As New CFake(Of IOTSignalWatch)
        Dim oDPMgr As New CFake(Of IOTDPMgr)
        Dim oSymbol As New CFake(Of INSSymbol)
        Dim oBars As New PatternSeries.CSeriesDP
        Dim oManager As IBrokerManager
        Dim oPaper As IBrokerClient
        Dim tOrder As New IBrokerClient.TypePlaceOrderDetails
        Dim sToken As String = ""
        Dim asResult As New List(Of String)

        modMain.goProcess = New CFake(Of IOTProcessStatus)().Instance
        oSymbol.Answers("get_Symbol") = "ABC"
        oSymbol.Answers("get_Country") = "US"
        oSymbol.Answers("get_Exchange") = ""
        oSymbol.Answers("get_SymbolType") = enuSymbolType.enuSymbolTypeStock
        oSignalWatch.Answers("get_Mode") = enuMode.REAL_MODE
        oSignalWatch.Answers("get_Periodicity") = enuPeriodicity.enuPeriodDaily
        oSignalWatch.Answers("get_Compression") = 1S
        oSignalWatch.Answers("GetSymbol") = oSymbol.Instance
        oBars.AddBar(48, 51, 47, 49)
        oBars.AddBar(49, 51, 48, 50)
        oDPMgr.Answers("GetDPEx") = oBars

        oManager = New CBrokerManager
        VTUtility80.modUtilityMain.goBrokerManager = oManager
        oManager.Initialize(oSignalWatch.Instance, oDPMgr.Instance, New CFake(Of IAlertNotify)().Instance, New CFake(Of IFulcrumNotify)().Instance, New CFake(Of IOrderEventsNotify)().Instance,
                            New CFake(Of IPositionEventsNotify)().Instance, New CFake(Of IOrderNotificationEventsNotify)().Instance, New CFake(Of IBrokerEventsNotify)().Instance, 0)
        oPaper = oManager.DefaultBroker
        asResult.Add(oPaper.Name & " " & oPaper.Connected)

        oPaper.AddAccount("Acct", "Acct", 10000, Nothing, 1, True, "")
        tOrder.sAccountName = "Acct"
        tOrder.sSymbol = "ABC"
        tOrder.nOrderAction = IOrder.enuOrderAction.enuBuy
        tOrder.nOrderType = IOrder.enuOrderType.enuMarket
        tOrder.nOrderTIF = IOrder.enuTimeInForce.enuDay
        tOrder.fQuantity = 100
        oPaper.PlaceOrder(tOrder, sToken)
        asResult.Add(String.Format("Filled {0} {1}", oPaper.HistOrderCollection.Order(sToken).ExecutionPrice, oPaper.AccountCollection.Account("Acct").CurrentCash))

        oManager.ShowAccountInfo()
        For Each oForm As Form In Application.OpenForms
            If TypeOf oForm Is VTBrokerageUI80.frmBrokerManager AndAlso oForm.Visible Then asResult.Add(CStr(AccountList(oForm).SelectedItem))
        Next
        asResult.Add(CStr(oManager.GlobalFulcrumManager Is oPaper.TradePlanManager.FulcrumManager))
        oPaper.Disconnect()
        asResult.Add(CStr(oManager.GlobalFulcrumManager Is Nothing))
        oManager.Shutdown()
        Return asResult.ToArray()
    End Function

    ''' The broker window's account list.
    Private Shared Function AccountList(ByVal oParent As Control) As ComboBox
        For Each oControl As Control In oParent.Controls
            If TypeOf oControl Is ComboBox Then Return CType(oControl, ComboBox)
            If AccountList(oControl) IsNot Nothing Then Return AccountList(oControl)
        Next
        Return Nothing
    End Function

End Class
