' Builds each report in three steps. CBrokerage first supplies the report's empty data set. One
' row is then added per account, position, order or fill of the client. CBrokerage finally
' summarizes the filled set and prints it when asked. Rows are filled by reflection (AddRow and
' ValueOf), which matches each column name, ignoring case, to a public field or to a property of
' IAccount, IPosition or IOrder. Each Generate method returns False when there is no client (and,
' for transactions, when the account is unknown), and True otherwise. Dispose releases the
' CBrokerage this class creates.
Imports VTBase80
Imports VTReportingEngine80

''' <summary>
''' The brokerage reports of one broker client (Print Reports): its accounts, open and closed
''' positions, open orders, cash transactions and the Schedule D of realized gains. The reporting
''' engine gives each report's data set its columns; a column is filled from the account,
''' position, order or transaction value of the same name.
''' </summary>
Public Class CReporting
    Implements IDisposable

    Private moClient As IBrokerClient
    ''' <summary>
    ''' Created per instance and owned here; Dispose releases it.
    ''' </summary>
    Private moBrokerage As CBrokerage

    Public Sub New(ByVal oClient As IBrokerClient)
        moClient = oClient
        moBrokerage = New CBrokerage
        ' Without a client the brokerage name stays unset, and every report returns False before
        ' using it.
        If oClient IsNot Nothing Then moBrokerage.Brokerage = oClient.Name
    End Sub

    Public Function GenerateAccountReport(ByVal bPrint As Boolean) As Boolean
        Dim dsData As New DataSet

        If moClient Is Nothing Then Return False
        moBrokerage.GetAccountDataSchema(dsData)
        For Each oAccount As IAccount In moClient.AccountCollection.Accounts
            AddRow(dsData, oAccount)
        Next
        moBrokerage.GenerateAccountSummary(dsData, bPrint)
        Return True
    End Function

    Public Function GenerateOpenPositionsReport(ByVal sAccountName As String, ByVal bPrint As Boolean) As Boolean
        Dim dsData As New DataSet

        If moClient Is Nothing Then Return False
        moBrokerage.GetPositionDataSchema(dsData)
        ' The account's sub-positions come from the open collection; ClosedPositions reads the
        ' history collection instead.
        For Each oPosition As IPosition In moClient.OpenPositionCollection.SubPositionsByAccount(sAccountName)
            AddRow(dsData, oPosition)
        Next
        moBrokerage.GenerateOpenPositionSummary(dsData, sAccountName, bPrint)
        Return True
    End Function

    ''' <summary>
    ''' Positions closed from dBeginDate to dEndDate.
    ''' </summary>
    Public Function GenerateClosedPositionsReport(ByVal sAccountName As String, ByVal dBeginDate As Date, ByVal dEndDate As Date, ByVal bPrint As Boolean) As Boolean
        Dim dsData As New DataSet

        If moClient Is Nothing Then Return False
        moBrokerage.GetPositionDataSchema(dsData)
        For Each oPosition As IPosition In ClosedPositions(sAccountName, dBeginDate, dEndDate)
            AddRow(dsData, oPosition)
        Next
        moBrokerage.GenerateClosedPositionSummary(dsData, sAccountName, dBeginDate, dEndDate, bPrint)
        Return True
    End Function

    Public Function GenerateOpenOrdersReport(ByVal sAccountName As String, ByVal bPrint As Boolean) As Boolean
        Dim dsData As New DataSet

        If moClient Is Nothing Then Return False
        moBrokerage.GetOrderDataSchema(dsData)
        For Each oOrder As IOrder In moClient.OpenOrderCollection.OrdersByAccount(sAccountName)
            AddRow(dsData, oOrder)
        Next
        moBrokerage.GenerateOpenOrdersSummary(dsData, sAccountName, bPrint)
        Return True
    End Function

    ''' <summary>
    ''' Realized gains of positions closed in the period, held a year or less (bShortTerm) or
    ''' longer.
    ''' </summary>
    Public Function GenerateScheduleDReport(ByVal sAccountName As String, ByVal dBeginDate As Date, ByVal dEndDate As Date, ByVal bShortTerm As Boolean, ByVal bPrint As Boolean) As Boolean
        Dim dsData As New DataSet
        Dim bShort As Boolean

        If moClient Is Nothing Then Return False
        moBrokerage.GetPositionDataSchema(dsData)
        For Each oPosition As IPosition In ClosedPositions(sAccountName, dBeginDate, dEndDate)
            ' A position held exactly one calendar year or less counts as short term. With entry
            ' on day D, an exit on the same day a year later is short, and an exit one day later
            ' is long.
            bShort = (oPosition.ExitDate <= oPosition.EntryDate.AddYears(1))
            If bShort = bShortTerm Then AddRow(dsData, oPosition)
        Next
        ' The term label given to the summary follows the requested side, not the rows found, so
        ' an empty set still gets "Short" or "Long".
        moBrokerage.GenerateScheduleD(dsData, sAccountName, dBeginDate, dEndDate, If(bShortTerm, "Short", "Long"), bPrint)
        Return True
    End Function

    ''' <summary>
    ''' The account's fills from dBeginDate to the end of dEndDate: the transactions of its open and
    ''' closed positions.
    ''' </summary>
    Public Function GenerateTransactionReport(ByVal sAccountName As String, ByVal dBeginDate As Date, ByVal dEndDate As Date, ByVal bPrint As Boolean) As Boolean
        Dim dsData As New DataSet
        Dim oAccount As IAccount

        If moClient Is Nothing Then Return False
        oAccount = moClient.AccountCollection.Account(sAccountName)
        ' Only this report checks that the account exists; the others just produce an empty set
        ' for an unknown name.
        If oAccount Is Nothing Then Return False
        moBrokerage.GetTransactionDataSchema(dsData)
        ' Open positions come first, then closed ones, so rows are grouped that way rather than by
        ' date.
        For Each oPosition As IPosition In moClient.OpenPositionCollection.SubPositionsByAccount(sAccountName).Concat(moClient.HistPositionCollection.SubPositionsByAccount(sAccountName))
            If oPosition.Transactions Is Nothing Then Continue For
            For Each tTrans As IPosition.TypePositionTransaction In oPosition.Transactions
                ' The begin test compares the full time stamp, but the end test compares only the
                ' date. Every fill on dEndDate's day is therefore included. If dBeginDate carries
                ' a time, fills earlier that day are left out.
                If tTrans.dTransDate >= dBeginDate AndAlso tTrans.dTransDate.Date <= dEndDate Then
                    ' Rows.Add takes values by position, so this order must match the column order
                    ' of the transaction schema's first table.
                    dsData.Tables(0).Rows.Add(sAccountName, tTrans.sOrderNumber, tTrans.dTransDate, oPosition.Symbol, VTBrokerageUtility80.COrderUtils.OrderActionToString(tTrans.nOrderAction), tTrans.fQuantity, tTrans.dPrice, tTrans.dCommission, tTrans.dFees, tTrans.dAmount)
                End If
            Next
        Next
        moBrokerage.GenerateTransactionSummary(dsData, sAccountName, dBeginDate, dEndDate, bPrint)
        Return True
    End Function

    ''' <summary>
    ''' The account's filled orders as equity orders; returns their number. The array is replaced
    ''' only when there are some.
    ''' </summary>
    Public Function GetSimulationOrders(ByVal sAccountName As String, ByRef aoOrders() As CEquityOrder) As Integer
        Dim colFilled As List(Of IOrder)

        If moClient Is Nothing Then Return 0
        ' Only orders from the history collection whose event is an execution count.
        colFilled = moClient.HistOrderCollection.OrdersByAccount(sAccountName).FindAll(Function(oOrder) oOrder.OrderEvent = IOrder.enuOrderEvent.enuOrderExecuted)
        If colFilled.Count = 0 Then Return 0
        ' The array is resized only when there is at least one filled order, so with none the
        ' caller's array is left as it was.
        ReDim aoOrders(colFilled.Count - 1)
        For nIndex As Integer = 0 To colFilled.Count - 1
            aoOrders(nIndex) = New CEquityOrder
        Next
        Return colFilled.Count
    End Function

    Private Function ClosedPositions(ByVal sAccountName As String, ByVal dBeginDate As Date, ByVal dEndDate As Date) As List(Of IPosition)
        ' Uses the same window as the transaction report: the exit time must be at or after
        ' dBeginDate, and the exit date at or before dEndDate's day.
        Return moClient.HistPositionCollection.SubPositionsByAccount(sAccountName).FindAll(Function(oPosition) oPosition.ExitDate >= dBeginDate AndAlso oPosition.ExitDate.Date <= dEndDate)
    End Function

    ''' <summary>
    ''' A row of the data set's first table, each column taken from the value of that name.
    ''' </summary>
    Private Shared Sub AddRow(ByVal dsData As DataSet, ByVal oSource As Object)
        Dim oTable As DataTable
        Dim oRow As DataRow
        Dim oValue As Object

        ' A schema call that produced no table adds nothing rather than failing.
        If dsData.Tables.Count = 0 Then Exit Sub
        oTable = dsData.Tables(0)
        oRow = oTable.NewRow()
        For Each oColumn As DataColumn In oTable.Columns
            oValue = ValueOf(oSource, oColumn.ColumnName)
            ' A column with no matching value keeps the new row's default, which is DBNull unless
            ' the schema set a DefaultValue.
            If oValue IsNot Nothing Then oRow(oColumn) = oValue
        Next
        oTable.Rows.Add(oRow)
    End Sub

    Private Shared Function ValueOf(ByVal oSource As Object, ByVal sName As String) As Object
        Dim oType As Type = oSource.GetType()
        ' A public instance field of the object's own class, found ignoring case, is checked first
        ' and wins over everything below.
        Dim oField As Reflection.FieldInfo = oType.GetField(sName, Reflection.BindingFlags.Public Or Reflection.BindingFlags.Instance Or Reflection.BindingFlags.IgnoreCase)

        If oField IsNot Nothing Then Return oField.GetValue(oSource)
        ' A position's Quantity column is computed by HeldQuantity rather than read from a
        ' property of that name. A field named Quantity would still take precedence.
        If TypeOf oSource Is IPosition AndAlso String.Compare(sName, "Quantity", True) = 0 Then Return VTBrokerageUtility80.CBrokerUtils.HeldQuantity(CType(oSource, IPosition))
        ' Properties are looked up on these interface types, not on the object's class, so only
        ' members they declare are used. The first interface that the object implements and that
        ' has the name supplies the value.
        For Each oInterface As Type In New Type() {GetType(IAccount), GetType(IPosition), GetType(IOrder)}
            If oInterface.IsInstanceOfType(oSource) Then
                Dim oProperty As Reflection.PropertyInfo = oInterface.GetProperty(sName, Reflection.BindingFlags.Public Or Reflection.BindingFlags.Instance Or Reflection.BindingFlags.IgnoreCase)
                ' Indexed properties are skipped because GetValue with no arguments cannot read
                ' them.
                If oProperty IsNot Nothing AndAlso oProperty.GetIndexParameters().Length = 0 Then Return oProperty.GetValue(oSource, Nothing)
            End If
        Next
        ' Nothing leaves the column at its default in AddRow.
        Return Nothing
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        If moBrokerage IsNot Nothing Then moBrokerage.Dispose()
        moBrokerage = Nothing
        ' After Dispose every report returns False, because the client is gone.
        moClient = Nothing
    End Sub

End Class
