Imports System.IO

''' The brokerage reports of a paper client's positions (Print Reports), as the Crystal stand-in
''' prints them to its file on a machine without a printer.
Public Class ReportingTests

    ''' A client whose account "A" holds 50 OPN and closed PPR (100 bought at 20, sold at 25).
    Private Shared Function NewReporting() As CReporting
        Dim oClient As New CFake(Of IBrokerClient)
        Dim colOpen As IPositionCollection = New CPositionCollection
        Dim colHist As IPositionHistCollection = New CPositionHistCollection
        Dim oOpen As IPosition = New CPosition, oClosed As IPosition = New CPosition
        Dim oAccount As IAccount = New CAccount
        oOpen.AccountName = "A" : oOpen.Symbol = "OPN" : oOpen.AggregateQuantity = 50
        oClosed.AccountName = "A" : oClosed.Symbol = "PPR" : oClosed.EntryDate = Today.AddDays(-10) : oClosed.ExitDate = Today
        oClosed.AddTransaction("1", Today.AddDays(-10), IOrder.enuOrderAction.enuBuy, IOrder.enuOrderType.enuMarket, 100, 20, 0, 0, -2000)
        oClosed.AddTransaction("2", Today, IOrder.enuOrderAction.enuSell, IOrder.enuOrderType.enuMarket, 100, 25, 0, 0, 2500)
        For Each oPosition As IPosition In {oOpen, oClosed}
            Dim oManager As IPositionManager = CBrokerUtils.CreatePosition(oPosition)
            oManager.AddPosition(oPosition)
            If oPosition Is oOpen Then colOpen.AddPosition(oManager) Else colHist.AddPosition(oManager)
        Next
        oClient.Answers("get_Name") = "Paper"
        oClient.Answers("get_AccountCollection") = New CAccountCollection
        oAccount.AccountName = "A"
        oClient.Instance.AccountCollection.AddAccount("A", oAccount)
        oClient.Answers("get_OpenPositionCollection") = colOpen
        oClient.Answers("get_HistPositionCollection") = colHist
        Return New CReporting(oClient.Instance)
    End Function

    ''' The rows of the report printed by fnPrint: the file's lines split at their blanks.
    Private Shared Function PrintedRows(ByVal sTitle As String, ByVal fnPrint As Func(Of Boolean)) As String()()
        Dim sFile As String = Path.Combine(Path.GetTempPath(), "Crystal Reports", sTitle & ".txt")
        File.Delete(sFile)
        Assert.True(fnPrint())
        Return File.ReadAllLines(sFile).Select(Function(s) s.Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)).ToArray()
    End Function

    ''' The Quantity column: what an open position holds, and what a closed one held.
    <Fact>
    Public Sub PositionReportsGiveTheQuantityHeldAndClosed()
        Dim oReporting As CReporting = NewReporting()
        Dim aasRows()() As String = PrintedRows("Schedule D Report", Function() oReporting.GenerateScheduleDReport("A", Today.AddDays(-30), Today, True, True))
        Assert.Equal({"PPR", 100.0.ToString("N2")}, aasRows.Single(Function(a) a.Length > 1 AndAlso a(0) = "PPR").Take(2).ToArray())
        aasRows = PrintedRows("Open Position Summary Report", Function() oReporting.GenerateOpenPositionsReport("A", True))
        Assert.Equal({"OPN", 50.0.ToString("N2")}, aasRows.Single(Function(a) a.Length > 1 AndAlso a(0) = "OPN").Take(2).ToArray())
    End Sub

    ''' The transaction summary names a buy and a sell alike (their order actions' names).
    <Fact>
    Public Sub TransactionSummaryNamesTheActions()
        Dim oReporting As CReporting = NewReporting()
        Dim aasRows()() As String = PrintedRows("Transaction Summary Report", Function() oReporting.GenerateTransactionReport("A", Today.AddDays(-30), Today, True))
        Assert.Equal({"Buy", "Sell"}, aasRows.Where(Function(a) a.Contains("PPR")).Select(Function(a) a(Array.IndexOf(a, "PPR") + 1)).ToArray())
    End Sub

End Class
