Imports System.Security.Cryptography
Imports System.Text
Imports VTBase80
Imports VTUtility80

''' <summary>
''' Helpers shared by the brokerage: the TripleDES form in which broker user IDs and passwords
''' are stored (as Base64 text of the ciphertext), and the brokerage database's tables.
''' </summary>
Public Module modCommGlobal

    ' The program's own key and IV for stored broker credentials.
    Private ReadOnly mabKey() As Byte = Encoding.ASCII.GetBytes("VelmeVikBrokerageKey2008")
    Private ReadOnly mabIV() As Byte = Encoding.ASCII.GetBytes("VVBrkIV8")

    Public Const ORDERS_TABLE As String = "Orders"
    Public Const POSITIONS_TABLE As String = "Positions"
    Public Const ACCOUNTS_TABLE As String = "Accounts"
    Private Const BROKERS_TABLE As String = "Brokers"

    ''' <summary>
    ''' The TripleDES (CBC, PKCS7) ciphertext of the text's UTF-8 bytes. Nothing is taken as
    ''' empty.
    ''' </summary>
    Public Function EncryptTripleDES(ByVal sText As String) As Byte()
        Dim abPlain() As Byte = Encoding.UTF8.GetBytes(If(sText, ""))

        Using oDES As New TripleDESCryptoServiceProvider
            Using oEncryptor As ICryptoTransform = oDES.CreateEncryptor(mabKey, mabIV)
                Return oEncryptor.TransformFinalBlock(abPlain, 0, abPlain.Length)
            End Using
        End Using
    End Function

    ''' <summary>
    ''' The text EncryptTripleDES encrypted. Empty data gives an empty string.
    ''' </summary>
    Public Function DecryptTripleDES(ByVal abCipher() As Byte) As String
        If abCipher Is Nothing OrElse abCipher.Length = 0 Then Return ""

        Using oDES As New TripleDESCryptoServiceProvider
            Using oDecryptor As ICryptoTransform = oDES.CreateDecryptor(mabKey, mabIV)
                Return Encoding.UTF8.GetString(oDecryptor.TransformFinalBlock(abCipher, 0, abCipher.Length))
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Brings the brokerage database up to date: the connection columns of the broker table
    ''' (host, port, client id, timeout, leverage, forex codes) and the tables in which the
    ''' clients store their orders, positions and accounts. Existing data is kept.
    ''' </summary>
    Public Sub UpdateDB(ByVal oDB As dao.Database, ByVal oOTUtility As IOTUtility)
        If modDBUtils.DAOTableExists(oDB, BROKERS_TABLE) Then
            AddColumn(oDB, BROKERS_TABLE, "Host", "TEXT(255)", "''")
            AddColumn(oDB, BROKERS_TABLE, "Port", "LONG", "0")
            AddColumn(oDB, BROKERS_TABLE, "ClientID", "LONG", "0")
            AddColumn(oDB, BROKERS_TABLE, "Timeout", "LONG", "60")
            AddColumn(oDB, BROKERS_TABLE, "MaxLeverage", "SINGLE", "0")
            AddColumn(oDB, BROKERS_TABLE, "ForexSpotCode", "TEXT(255)", "''")
            AddColumn(oDB, BROKERS_TABLE, "ForexContributor", "TEXT(255)", "''")
        End If

        If Not modDBUtils.DAOTableExists(oDB, ORDERS_TABLE) Then
            oDB.Execute("CREATE TABLE [" & ORDERS_TABLE & "] ([Broker] TEXT(255) NOT NULL, [AccountName] TEXT(255) NOT NULL, " & _
                        "[OrderNumber] TEXT(255) NOT NULL, [History] BIT NOT NULL, [OrderData] LONGBINARY)")
        End If
        If Not modDBUtils.DAOTableExists(oDB, POSITIONS_TABLE) Then
            oDB.Execute("CREATE TABLE [" & POSITIONS_TABLE & "] ([Broker] TEXT(255) NOT NULL, [AccountName] TEXT(255) NOT NULL, " & _
                        "[ID] TEXT(255) NOT NULL, [History] BIT NOT NULL, [PositionData] LONGBINARY)")
        End If
        If Not modDBUtils.DAOTableExists(oDB, ACCOUNTS_TABLE) Then
            oDB.Execute("CREATE TABLE [" & ACCOUNTS_TABLE & "] ([Broker] TEXT(255) NOT NULL, [AccountName] TEXT(255) NOT NULL, " & _
                        "[AccountData] LONGBINARY)")
        End If
    End Sub

    Private Sub AddColumn(ByVal oDB As dao.Database, ByVal sTable As String, ByVal sColumn As String, ByVal sType As String, ByVal sDefault As String)
        Dim oRS As dao.Recordset = oDB.OpenRecordset("SELECT * FROM [" & sTable & "] WHERE 1 = 0")
        Dim bFound As Boolean

        For Each oField As dao.Field In oRS.Fields
            If String.Compare(oField.Name, sColumn, StringComparison.OrdinalIgnoreCase) = 0 Then bFound = True
        Next
        oRS.Close()

        If Not bFound Then oDB.Execute("ALTER TABLE [" & sTable & "] ADD COLUMN [" & sColumn & "] " & sType & " DEFAULT " & sDefault)
    End Sub

End Module
