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
    ''' Adds the broker's stored positions (one position manager a row) to the open positions or
    ''' to the closed ones.
    ''' </summary>
    Public Sub Load(ByVal colOpenPositions As IPositionCollection, ByVal colHistPositions As IPositionHistCollection)
        Dim oRS As dao.Recordset = moDB.OpenRecordset(modCommGlobal.POSITIONS_TABLE)
        Dim oManager As IPositionManager

        Try
            Do While Not oRS.EOF
                If StrComp(CStr(oRS.Fields("Broker").Value), msBroker, CompareMethod.Text) = 0 Then
                    oManager = New CPositionManager
                    Using oReader As New IO.BinaryReader(New IO.MemoryStream(CType(oRS.Fields("PositionData").Value, Byte())))
                        oManager.FromBinary(oReader)
                    End Using
                    If CBool(oRS.Fields("History").Value) Then
                        colHistPositions.AddPosition(oManager)
                    Else
                        colOpenPositions.AddPosition(oManager)
                    End If
                End If
                oRS.MoveNext()
            Loop
        Finally
            oRS.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Stores the position manager with its sub-positions under its ID, among the open or
    ''' (bHistory) the closed positions, replacing what was stored for it there.
    ''' </summary>
    Public Sub Update(ByVal oManager As IPositionManager, ByVal bHistory As Boolean)
        Dim oRS As dao.Recordset = moDB.OpenRecordset(modCommGlobal.POSITIONS_TABLE)
        Dim oStream As New IO.MemoryStream
        Dim bFound As Boolean

        Using oWriter As New IO.BinaryWriter(oStream)
            oManager.ToBinary(oWriter)
        End Using

        Try
            Do While Not oRS.EOF
                If IsRow(oRS, oManager.ID, bHistory) Then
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
                oRS.Fields("ID").Value = oManager.ID
                oRS.Fields("History").Value = bHistory
            End If
            oRS.Fields("AccountName").Value = oManager.AccountName
            oRS.Fields("PositionData").Value = oStream.ToArray()
            oRS.Update()
        Finally
            oRS.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Deletes the stored position manager with that ID among the open or (bHistory) the
    ''' closed positions.
    ''' </summary>
    Public Sub Remove(ByVal sID As String, ByVal bHistory As Boolean)
        Dim oRS As dao.Recordset = moDB.OpenRecordset(modCommGlobal.POSITIONS_TABLE)

        Try
            Do While Not oRS.EOF
                If IsRow(oRS, sID, bHistory) Then oRS.Delete()
                oRS.MoveNext()
            Loop
        Finally
            oRS.Close()
        End Try
    End Sub

    Private Function IsRow(ByVal oRS As dao.Recordset, ByVal sID As String, ByVal bHistory As Boolean) As Boolean
        Return StrComp(CStr(oRS.Fields("Broker").Value), msBroker, CompareMethod.Text) = 0 AndAlso CBool(oRS.Fields("History").Value) = bHistory AndAlso _
               StrComp(CStr(oRS.Fields("ID").Value), sID, CompareMethod.Text) = 0
    End Function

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
