Imports VTBase80

''' <summary>
''' One broker's positions in the brokerage database (table Positions: broker, account, position
''' ID, whether it is history, and the position's binary form).
''' </summary>
Public Class CPositionDatabase
    Implements IDisposable

    Private msBroker As String
    Private moDB As dao.Database

    Public Sub New(ByVal sBroker As String, ByVal oBrokerageDB As dao.Database)
        msBroker = sBroker
        moDB = oBrokerageDB
    End Sub

    ''' <summary>
    ''' Deletes every stored position, open or history, of the account.
    ''' </summary>
    Public Sub RemoveAllByAccount(ByVal sAccountName As String)
        Dim oRS As dao.Recordset = moDB.OpenRecordset(modCommGlobal.POSITIONS_TABLE)

        Try
            Do While Not oRS.EOF
                If StrComp(CStr(oRS.Fields("Broker").Value), msBroker, CompareMethod.Text) = 0 AndAlso _
                   StrComp(CStr(oRS.Fields("AccountName").Value), sAccountName, CompareMethod.Text) = 0 Then oRS.Delete()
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
