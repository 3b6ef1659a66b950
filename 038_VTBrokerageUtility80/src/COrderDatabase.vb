Imports VTBase80

''' <summary>
''' One broker's orders in the brokerage database (table Orders: broker, account, order number,
''' whether it is history, and the order's binary form). Rows are found by reading the broker's
''' rows, so no values are put into SQL text.
''' </summary>
Public Class COrderDatabase
    Implements IDisposable

    Private msBroker As String
    Private moDB As dao.Database

    Public Sub New(ByVal sBroker As String, ByVal oBrokerageDB As dao.Database)
        msBroker = sBroker
        moDB = oBrokerageDB
    End Sub

    ''' <summary>
    ''' Deletes the stored order with the order's number, from the open orders or, with
    ''' bHistory, from the order history.
    ''' </summary>
    Public Sub Remove(ByVal oOrder As IOrder, ByVal bHistory As Boolean)
        DeleteRows(Function(oRS) StrComp(CStr(oRS.Fields("OrderNumber").Value), oOrder.OrderNumber, CompareMethod.Text) = 0 AndAlso CBool(oRS.Fields("History").Value) = bHistory)
    End Sub

    ''' <summary>
    ''' Deletes every stored order, open or history, of the account.
    ''' </summary>
    Public Sub RemoveAllByAccount(ByVal sAccountName As String)
        DeleteRows(Function(oRS) StrComp(CStr(oRS.Fields("AccountName").Value), sAccountName, CompareMethod.Text) = 0)
    End Sub

    Private Sub DeleteRows(ByVal fnMatch As Func(Of dao.Recordset, Boolean))
        Dim oRS As dao.Recordset = moDB.OpenRecordset(modCommGlobal.ORDERS_TABLE)

        Try
            Do While Not oRS.EOF
                If StrComp(CStr(oRS.Fields("Broker").Value), msBroker, CompareMethod.Text) = 0 AndAlso fnMatch(oRS) Then oRS.Delete()
                oRS.MoveNext()
            Loop
        Finally
            oRS.Close()
        End Try
    End Sub

    ''' <summary>
    ''' The database belongs to the caller and stays open.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        moDB = Nothing
    End Sub

End Class
