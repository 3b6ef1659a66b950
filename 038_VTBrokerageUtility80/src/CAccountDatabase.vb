Imports System.IO
Imports VTBase80

''' <summary>
''' One broker's accounts in the brokerage database (table Accounts: broker, account name and the
''' account's binary form). The lab and game modes trade in accounts of fixed names.
''' </summary>
Public Class CAccountDatabase
    Implements IDisposable

    Public Const LabModeAccountName As String = "Lab Mode"
    Public Const GameModeAccountName As String = "Game Mode"

    Private msBroker As String
    Private moDB As dao.Database

    Public Sub New(ByVal sBroker As String, ByVal oBrokerageDB As dao.Database)
        msBroker = sBroker
        moDB = oBrokerageDB
    End Sub

    ''' <summary>
    ''' Adds the broker's stored accounts to the collection.
    ''' </summary>
    Public Sub Load(ByVal colAccounts As IAccountCollection)
        Dim oRS As dao.Recordset = moDB.OpenRecordset(modCommGlobal.ACCOUNTS_TABLE)
        Dim oAccount As IAccount

        Try
            Do While Not oRS.EOF
                If StrComp(CStr(oRS.Fields("Broker").Value), msBroker, CompareMethod.Text) = 0 Then
                    oAccount = New CAccount
                    Using oReader As New BinaryReader(New MemoryStream(CType(oRS.Fields("AccountData").Value, Byte())))
                        oAccount.FromBinary(oReader)
                    End Using
                    oAccount.Loaded = True
                    colAccounts.AddAccount(oAccount.AccountName, oAccount)
                End If
                oRS.MoveNext()
            Loop
        Finally
            oRS.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Stores the account under its name, replacing what was stored for it.
    ''' </summary>
    Public Sub Update(ByVal oAccount As IAccount)
        Dim oRS As dao.Recordset = moDB.OpenRecordset(modCommGlobal.ACCOUNTS_TABLE)
        Dim oStream As New MemoryStream
        Dim bFound As Boolean

        Using oWriter As New BinaryWriter(oStream)
            oAccount.ToBinary(oWriter)
        End Using

        Try
            Do While Not oRS.EOF
                If StrComp(CStr(oRS.Fields("Broker").Value), msBroker, CompareMethod.Text) = 0 AndAlso _
                   StrComp(CStr(oRS.Fields("AccountName").Value), oAccount.AccountName, CompareMethod.Text) = 0 Then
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
            End If
            oRS.Fields("AccountName").Value = oAccount.AccountName
            oRS.Fields("AccountData").Value = oStream.ToArray()
            oRS.Update()
        Finally
            oRS.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Deletes the stored account of that name.
    ''' </summary>
    Public Sub Remove(ByVal sAccountName As String)
        Dim oRS As dao.Recordset = moDB.OpenRecordset(modCommGlobal.ACCOUNTS_TABLE)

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
