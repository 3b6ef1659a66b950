' Builds, for one test, a paper broker client over a new brokerage database in its own temp
' folder, with fakes for the data manager and the OT utility. The fakes' handlers answer from Bars
' and Symbols each time they are called, so symbols and bars added after construction are still
' seen by the client. Tests register price history with SetBars, which also makes the symbol
' resolvable, add accounts with AddAccount, and build order details with Order to pass to Client.
' A symbol whose last character is a digit is treated as a future, any other as a stock.
Imports System.IO

''' What a paper client is made with in the program, for one test: a brokerage database in a temp
''' folder, the data manager's bars and symbol lookups, the OT utility's symbol information and the
''' shared notification manager. Symbols ending in three digits are futures, others stocks.
Public Class CPaperWorld

    ''' <summary>
    ''' A new GUID in "N" form gives each world its own folder, so the databases of separate tests
    ''' never meet.
    ''' </summary>
    Public ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid.ToString("N"))
    Public ReadOnly DB As dao.Database
    ''' <summary>
    ''' Keys are compared without case, so GetDP finds "abc" under "ABC". Symbols, in contrast, is
    ''' matched case-sensitively against the upper-cased symbol, so a symbol must be added
    ''' upper-case to be resolved.
    ''' </summary>
    Public ReadOnly Bars As New Dictionary(Of String, CNSDPBase)(StringComparer.OrdinalIgnoreCase)
    Public ReadOnly Symbols As New List(Of String)
    Public ReadOnly Data As New CFake(Of IDataManager)
    Public ReadOnly OTUtility As New CFake(Of IOTUtility)
    Public ReadOnly Notify As New CNotificationManager
    Public ReadOnly Client As IBrokerClient

    Public Sub New()
        Directory.CreateDirectory(Folder)
        ' DAO creates the database file at this path, and the connect string sets its language,
        ' code page and country.
        DB = New dao.DBEngine().CreateDatabase(Path.Combine(Folder, "Brokerage.otd"), ";LANGID=0x0409;CP=1252;COUNTRY=0")
        UpdateDB(DB, Nothing)
        ' The program's busy cursor, which the statement imports show.
        modMain.goMouse = New VCheck.CBusy

        ' Returns the series for the symbol in the first argument, or Nothing when no bars were
        ' set for it.
        Data.Handlers("GetDP") = Function(a) If(Bars.ContainsKey(CStr(a(0))), Bars(CStr(a(0))), Nothing)
        ' Fills the out arguments from the last bar: its index NumRec - 1, its date and its close.
        ' With the two bars {48, 51, 47, 49} and {49, 51, 48, 50}, a(2) becomes 1 and a(4) becomes
        ' 50. The series needs at least one bar.
        Data.Handlers("GetLastBarInfo") = Function(a)
                                              Dim oDP As CNSDPBase = CType(a(0), CNSDPBase)
                                              a(2) = oDP.NumRec - 1
                                              a(3) = oDP.Date(oDP.NumRec - 1)
                                              a(4) = CDbl(oDP.Close(oDP.NumRec - 1))
                                              Return Nothing
                                          End Function
        ' An unknown symbol returns False and leaves a(2) as it was. A known one is written to
        ' a(2) upper-cased, with country "US", an empty exchange and its type taken from the last
        ' character.
        Data.Handlers("ResolveSymbol") = Function(a)
                                             Dim tSymbol As tSymbol = CType(a(0), tSymbol)
                                             If Not Symbols.Contains(tSymbol.sSymbol.ToUpper()) Then Return False
                                             tSymbol.sSymbol = tSymbol.sSymbol.ToUpper()
                                             tSymbol.sCountry = "US"
                                             tSymbol.sExchange = ""
                                             tSymbol.nSymbolType = SymbolType(tSymbol.sSymbol)
                                             a(2) = tSymbol
                                             Return True
                                         End Function
        ' Returns whether the symbol is known, and puts its info in a(2), or Nothing if it is
        ' unknown.
        OTUtility.Handlers("GetSymbolInfo") = Function(a)
                                                  a(2) = SymbolInfo(CStr(a(0)))
                                                  Return a(2) IsNot Nothing
                                              End Function

        ' The client is built last, once every handler is in place, so any call it makes to the
        ' fakes is already answered.
        Client = New CPaperClient(Data.Instance, Nothing, OTUtility.Instance, Nothing, Notify, DB, Nothing, "", enuMode.REAL_MODE, False)
    End Sub

    ''' <summary>
    ''' "ESH009" ends in a digit and is a future, while "ABC" is a stock. The symbol must not be
    ''' empty, because Last throws on an empty sequence.
    ''' </summary>
    Private Shared Function SymbolType(ByVal sSymbol As String) As enuSymbolType
        Return If(Char.IsDigit(sSymbol.Last()), enuSymbolType.enuSymbolTypeFuture, enuSymbolType.enuSymbolTypeStock)
    End Function

    ''' <summary>
    ''' The fake answers property getters with fixed values: the upper-cased symbol, "US", an empty
    ''' exchange, the derived type and a price factor of 1.0.
    ''' </summary>
    Private Function SymbolInfo(ByVal sSymbol As String) As INSSymbol
        Dim oSymbol As New CFake(Of INSSymbol)

        If Not Symbols.Contains(sSymbol.ToUpper()) Then Return Nothing
        oSymbol.Answers("get_Symbol") = sSymbol.ToUpper()
        oSymbol.Answers("get_Country") = "US"
        oSymbol.Answers("get_Exchange") = ""
        oSymbol.Answers("get_SymbolType") = SymbolType(sSymbol)
        oSymbol.Answers("get_PriceFactor") = 1.0
        Return oSymbol.Instance
    End Function

    ''' Daily bars of the symbol, one a day from ten days ago, as (open, high, low, close).
    Public Sub SetBars(ByVal sSymbol As String, ByVal ParamArray afBars()() As Single)
        ' Bar n is dated n - 10 days from today. Three bars get today-10, today-9 and today-8, so
        ' the last bar is never dated today.
        Dim nCount As Integer = afBars.Length
        Dim adDates(nCount - 1) As Date
        For nBar As Integer = 0 To nCount - 1
            adDates(nBar) = Today.AddDays(nBar - 10)
        Next
        ' Calling this again for the same symbol replaces its bars without listing it twice. The
        ' check is case-sensitive, though, so "abc" after "ABC" adds a second entry.
        If Not Symbols.Contains(sSymbol) Then Symbols.Add(sSymbol)
        ' Each inner array is read by position as open, high, low and close, so it needs at least
        ' four values. Volume is a new array of zeros of the same length.
        Bars(sSymbol) = New CSeriesDP(adDates, afBars.Select(Function(a) a(0)).ToArray(), afBars.Select(Function(a) a(1)).ToArray(), afBars.Select(Function(a) a(2)).ToArray(), afBars.Select(Function(a) a(3)).ToArray(), New Single(nCount - 1) {}, enuPeriodicity.enuPeriodDaily, 0.01)
    End Sub

    ''' A paper account with a flat commission of 5 a trade.
    Public Sub AddAccount(ByVal sName As String, ByVal dCash As Double, ByVal dMargin As Double)
        ' A flat 5 per trade means that buying 100 at 50 costs 5005, which leaves 4995 of 10000 in
        ' cash.
        Dim oCommissions As ICommissions = New VTUtility80.CCommissions
        oCommissions.CommissionStocks = 5
        oCommissions.CommissionTypeStocks = enuCalculationMethod.cmCalcFlatAmount
        oCommissions.CommissionReferenceStocks = enuCommissionReference.cmRefTrade
        ' Any refusal by the client fails the test right here, rather than at a later assertion.
        Assert.True(Client.AddAccount(sName, sName, dCash, oCommissions, dMargin, True, ""))
    End Sub

    Public Shared Function Order(ByVal sAccount As String, ByVal sSymbol As String, ByVal nAction As IOrder.enuOrderAction, ByVal nType As IOrder.enuOrderType, ByVal fQuantity As Single, Optional ByVal dLimit As Double = 0, Optional ByVal dStop As Double = 0) As IBrokerClient.TypePlaceOrderDetails
        Dim tOrder As New IBrokerClient.TypePlaceOrderDetails
        tOrder.sAccountName = sAccount
        tOrder.sSymbol = sSymbol
        tOrder.nOrderAction = nAction
        tOrder.nOrderType = nType
        ' Every order built here is good-till-cancelled. Only the limit or stop price that the
        ' order type uses needs passing, and the other stays 0.
        tOrder.nOrderTIF = IOrder.enuTimeInForce.enuGTC
        tOrder.fQuantity = fQuantity
        tOrder.dLimitPrice = dLimit
        tOrder.dStopPrice = dStop
        Return tOrder
    End Function

End Class
