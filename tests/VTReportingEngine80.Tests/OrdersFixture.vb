Imports System.IO
Imports VTBase80
Imports VTDataStoreAPI80
Imports VTUtility80

''' <summary>
''' A profile as the program has it when it stores orders: its profile database with a focus list,
''' its results database (opened by a strategy's results manager), and daily data packs.
''' </summary>
Public Class OrdersFixture

    Public Const BARS As Integer = 60
    Public Const BARS_PER_YEAR As Integer = 250

    Public ReadOnly Folder As String

    Public Sub New()
        Folder = Path.Combine(Path.GetTempPath(), Guid.NewGuid.ToString("N"))
        Directory.CreateDirectory(Folder)
        modOTError.InitError(Folder, "Reporting.Log")

        Dim sProfile As String = Path.Combine(Folder, "Profile1.vtp")
        Dim oProfile As dao.Database = VCheck.modGlobals.goDBEngine.CreateDatabase(sProfile, ";LANGID=0x0409;CP=1252;COUNTRY=0")
        oProfile.Execute("CREATE TABLE [FocusList] ([Symbol] TEXT(16), [Country] TEXT(16), [ExchangeName] TEXT(16), [Type] SHORT)")
        oProfile.Execute("INSERT INTO [FocusList] VALUES ('MSFT', 'US', 'NASDAQ', " & CInt(enuSymbolType.enuSymbolTypeStock) & ")")
        oProfile.Execute("INSERT INTO [FocusList] VALUES ('IBM', 'US', 'NYSE', " & CInt(enuSymbolType.enuSymbolTypeStock) & ")")
        goGlobals = New CGlobals
        goGlobals.gdbProfile = oProfile

        Dim oResults As New CResultsMgr(Path.Combine(Folder, "Results", "Profile1.otr"), "Trend")
    End Sub

    ''' <summary>Backtest over the first 40 bars, forward test over the last 20.</summary>
    Public Shared Function Settings() As TypeAnalyzeSettings
        Dim tSettings As TypeAnalyzeSettings
        tSettings.bFloatingBacktest = True
        tSettings.nLenBT = 40
        tSettings.dBTEndDate = #1/2/2020#.AddDays(39)
        Return tSettings
    End Function

    Public Shared Function Stats() As TSTATS
        Dim tStats As TSTATS
        tStats.BarsPerYear = BARS_PER_YEAR
        Return tStats
    End Function

    ''' <summary>
    ''' A trade entered at bar nEntry and left at bar nExit, one share or contract, filled at the
    ''' given prices: a buy then a sell when long, a sell then a buy when short.
    ''' </summary>
    Public Shared Function Trade(ByVal bLong As Boolean, ByVal nEntry As Integer, ByVal fEntry As Single, ByVal nExit As Integer, ByVal fExit As Single, _
                                 Optional ByVal fCommission As Single = 0, Optional ByVal sCondition As String = "Signal") As COrderStrategy
        Dim oOrder As New COrderStrategy
        oOrder.bLong = bLong
        oOrder.nEntryRec = nEntry
        oOrder.nExitRec = nExit
        oOrder.nEntryExecution = 1
        oOrder.nExitExecution = 1
        oOrder.fEntryValue = fEntry
        oOrder.fExitValue = fExit
        oOrder.nADV = 5
        ReDim oOrder.aoOrderTradePlan(1)
        oOrder.aoOrderTradePlan(0) = Fill(If(bLong, 1, -1), nEntry, fEntry, 0, sCondition)
        oOrder.aoOrderTradePlan(1) = Fill(If(bLong, -1, 1), nExit, fExit, fCommission, "Exit")
        oOrder.aoOrderTradePlan(1).nStep = 1
        Return oOrder
    End Function

    Private Shared Function Fill(ByVal fQuantity As Single, ByVal nBar As Integer, ByVal fPrice As Single, ByVal fCommission As Single, ByVal sCondition As String) As COrderTradePlan
        Dim oFill As New COrderTradePlan
        oFill.fQuantity = fQuantity
        oFill.nTBO = nBar
        oFill.dDate = #1/2/2020#.AddDays(nBar)
        oFill.fPrice = fPrice
        oFill.fCommissions = fCommission
        oFill.sCondition = sCondition
        oFill.bMainSymbol = True
        Return oFill
    End Function

    ''' <summary>Stores the trades of a symbol for a strategy, as the voting signals do.</summary>
    Public Shared Sub Save(ByVal sStrategy As String, ByVal oDP As CTestDP, ByVal aoTrades() As COrderStrategy)
        Dim oOrders As New COrders
        oOrders.Initialize(sStrategy, oDP.Symbol, oDP.Country, oDP.Exchange, oDP.SymbolType, enuPeriodicity.enuPeriodDaily, 1, Settings())
        oOrders.SaveOrders(oDP, aoTrades, Stats(), Settings())
        oOrders.Dispose()
    End Sub

End Class

''' <summary>
''' Daily bars at 10 (high 10.5, low 9.5) from 2 Jan 2020; bar 7 dips to 8.
''' </summary>
Public Class CTestDP
    Inherits PatternSeries.CSeriesDP

    Private ReadOnly msSymbol As String, msExchange As String

    Public Sub New(ByVal sSymbol As String, ByVal sExchange As String)
        msSymbol = sSymbol
        msExchange = sExchange
        For nBar As Integer = 0 To OrdersFixture.BARS - 1
            AddBar(10, 10.5F, If(nBar = 7, 8, 9.5F), 10)
        Next
        Dim oProfit As New CProfitData
        oProfit.PriceFactor = 1
        ProfitData = oProfit
    End Sub

    Public Overrides ReadOnly Property Symbol() As String
        Get
            Return msSymbol
        End Get
    End Property
    Public Overrides ReadOnly Property Country() As String
        Get
            Return "US"
        End Get
    End Property
    Public Overrides ReadOnly Property Exchange() As String
        Get
            Return msExchange
        End Get
    End Property
    Public Overrides ReadOnly Property SymbolType() As enuSymbolType
        Get
            Return enuSymbolType.enuSymbolTypeStock
        End Get
    End Property
End Class
