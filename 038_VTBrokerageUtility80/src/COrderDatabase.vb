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
    ''' Adds the broker's stored open orders or, with bHistory, its order history to the collection.
    ''' </summary>
    Public Sub Load(ByVal colOrders As IOrderCollection, ByVal bHistory As Boolean)
        Dim oRS As dao.Recordset = moDB.OpenRecordset(modCommGlobal.ORDERS_TABLE)
        Dim oOrder As IOrder

        Try
            Do While Not oRS.EOF
                If StrComp(CStr(oRS.Fields("Broker").Value), msBroker, CompareMethod.Text) = 0 AndAlso CBool(oRS.Fields("History").Value) = bHistory Then
                    oOrder = New COrder
                    Using oReader As New IO.BinaryReader(New IO.MemoryStream(CType(oRS.Fields("OrderData").Value, Byte())))
                        oOrder.FromBinary(oReader)
                    End Using
                    colOrders.AddOrder(oOrder.OrderNumber, oOrder)
                End If
                oRS.MoveNext()
            Loop
        Finally
            oRS.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Stores the order under its number among the open orders or, with bHistory, in the order
    ''' history, replacing what was stored for it there.
    ''' </summary>
    Public Sub Update(ByVal oOrder As IOrder, ByVal bHistory As Boolean)
        Dim oRS As dao.Recordset = moDB.OpenRecordset(modCommGlobal.ORDERS_TABLE)
        Dim oStream As New IO.MemoryStream
        Dim bFound As Boolean

        Using oWriter As New IO.BinaryWriter(oStream)
            oOrder.ToBinary(oWriter)
        End Using

        Try
            Do While Not oRS.EOF
                If StrComp(CStr(oRS.Fields("Broker").Value), msBroker, CompareMethod.Text) = 0 AndAlso CBool(oRS.Fields("History").Value) = bHistory AndAlso _
                   StrComp(CStr(oRS.Fields("OrderNumber").Value), oOrder.OrderNumber, CompareMethod.Text) = 0 Then
                    bFound = True
                    Exit Do
                End If
                oRS.MoveNext()
            Loop

            If bFound Then
                oRS.Edit()
            Else
                oRS.AddNew()
                oRS.Fields("Broker").Value = msBroker
                oRS.Fields("OrderNumber").Value = oOrder.OrderNumber
                oRS.Fields("History").Value = bHistory
            End If
            oRS.Fields("AccountName").Value = oOrder.AccountName
            oRS.Fields("OrderData").Value = oStream.ToArray()
            oRS.Update()
        Finally
            oRS.Close()
        End Try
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
