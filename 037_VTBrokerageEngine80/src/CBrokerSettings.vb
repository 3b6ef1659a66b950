' Stores brokerage settings in two places: one row per broker in the Brokers table of a Jet
' database opened by the constructor, and global options plus a static-broker flag through CIni,
' which is given the same database path. EditSettings loads both, shows them in
' frmBrokerageSettings, and writes them back only on OK; SaveBrokers replaces the whole table.
' SetDefaultBroker and GetDefaultBroker share a rule: the names Elite Broker and GXTrader are
' recorded in the Static Broker INI section, and every other name in the Default column. The
' constructor opens moBrokerageDB, and Dispose sets it to Nothing, so the methods that query it
' should not be called after Dispose.
Option Strict Off
Option Explicit On

Imports VTBase80.modOTError
Imports VTBrokerageUI80
Imports VTUtility80
Imports VTBrokerageUtility80
Imports VTBrokerageUtility80.modCommGlobal

''' <summary>
''' The two GUIDs give this class its COM identity, so COM clients stop finding it if they change.
''' </summary>
<ComClass("681E282A-24A8-4232-829F-1EE5C7E1D589", "A6CBEFA6-EF31-4006-BA44-60B17658FBA0")> _
Public Class CBrokerSettings
    Implements System.IDisposable

	' PUBLIC ENUMERATIONS

    ' PUBLIC METHODS
    Public Sub Dispose() Implements System.IDisposable.Dispose
        ' The exception filter fills this string, and the log entry includes it after the managed
        ' stack trace.
        Dim sNativeStack As String = String.Empty

        Try
            ' Closing and clearing the connection makes a second Dispose call do nothing.
            If Not moBrokerageDB Is Nothing Then
                moBrokerageDB.Close()
                moBrokerageDB = Nothing
            End If

            System.GC.SuppressFinalize(Me)

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeStack)
            Call LogError(ex, Err.Number, Err.Description, _
                          ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & _
                          vbCrLf & sNativeStack, False)
        End Try
    End Sub

    ' PUBLIC EVENTS

    ' PRIVATE CONSTANTS
    Const BROKERS_TABLE As String = "Brokers"
    Const ORDER_TRANSLATION_TABLE As String = "OrderTranslation"

    ''' <summary>
    ''' These section and key names are the lookup keys for values already stored, so renaming one
    ''' makes earlier saved values unreadable and the defaults apply.
    ''' </summary>
    Const INI_SECTION_OPTIONS As String = "Brokerage Options"
    Const INI_SECTION_STATIC_BROKER As String = "Static Broker"
    Const INI_ITEM_AUTO_ENTER As String = "Auto Enter Trade"
    Const INI_ITEM_DEFAULT_BROKER As String = "Default Broker"
    Const INI_ITEM_LAST_BROKER As String = "Last Broker"
    Const INI_ITEM_AUTO_CONNECT As String = "Auto Connect On Startup"
    Const INI_ITEM_VALIDATE_BROKER_STOP As String = "Validate Broker Stop"
    Const INI_ITEM_IGNORE_PAPER_WARNINGS As String = "Ignore Paper Broker Warnings"

    ' PRIVATE ENUMERATIONS

    ' PRIVATE TYPES

    ' PRIVATE MEMBERS
    Private moBrokerageDB As CADOConnection

    ' PRIVATE MEMBER METHODS

    Friend Function EditSettings(ByVal colBrokers As VTBase80.IBrokerClientCollection, ByVal colForexSpotCodes As SortedList, ByVal colForexContributors As SortedList) As Boolean
        Dim bAutoConnect As Boolean
        Dim bAutoEnterTrade As Boolean
        Dim bNoBrokerWarnings As Boolean
        Dim dtBrokers As DataTable
        Dim eResult As DialogResult
        Dim frmEdit As frmBrokerageSettings
        ' A single CIni instance serves both the load and the save, and it is disposed at the end.
        Dim oIni As New CIni(CDBUtils.BrokerageDBPath, CDBUtils.INITableName)

        frmEdit = New frmBrokerageSettings
        dtBrokers = LoadBrokers()
        bAutoConnect = oIni.LoadData(INI_SECTION_OPTIONS, INI_ITEM_AUTO_CONNECT, False)
        bAutoEnterTrade = oIni.LoadData(INI_SECTION_OPTIONS, INI_ITEM_AUTO_ENTER, False)
        bNoBrokerWarnings = oIni.LoadData(INI_SECTION_OPTIONS, INI_ITEM_IGNORE_PAPER_WARNINGS, False)
        ' The dialog shows these values, and on OK GetValues reads the user's edits back out of
        ' it.
        frmEdit.Initialize(colBrokers, colForexSpotCodes, colForexContributors, dtBrokers, bAutoEnterTrade, bAutoConnect, bNoBrokerWarnings)
        eResult = frmEdit.ShowDialog

        ' Only perform the edit if the input wasn't cancelled
        If (eResult = DialogResult.OK) Then
            ' Nothing is written when the dialog is cancelled, so the table and the options stay
            ' as they were.
            frmEdit.GetValues(dtBrokers, bAutoEnterTrade, bAutoConnect, bNoBrokerWarnings)

            SaveBrokers(dtBrokers)

            oIni.SaveData(INI_SECTION_OPTIONS, INI_ITEM_AUTO_CONNECT, bAutoConnect)
            oIni.SaveData(INI_SECTION_OPTIONS, INI_ITEM_AUTO_ENTER, bAutoEnterTrade)
            oIni.SaveData(INI_SECTION_OPTIONS, INI_ITEM_IGNORE_PAPER_WARNINGS, bNoBrokerWarnings)
        End If

        ' Clean Up
        frmEdit.Dispose()
        oIni.Dispose()

        ' The result is always True, whether the user confirmed or cancelled.
        Return True
    End Function

    Friend Sub SetDefaultBroker(ByVal sName As String)
        Dim oIni As New CIni(CDBUtils.BrokerageDBPath, CDBUtils.INITableName)
        ' Name is the primary key, so clearing every flag first leaves at most one row marked
        ' Default afterwards.
        Dim sSQL As String = "Update [Brokers] Set [Default] = False"

        ' Remove any previously defined default brokers     
        moBrokerageDB.ExecuteNonQuery(sSQL)

        ' Now set the current broker to the default
        If (StrComp(sName, "Elite Broker", CompareMethod.Text) = 0) OrElse (StrComp(sName, "GXTrader", CompareMethod.Text) = 0) Then
            ' If using Elite or GXTrader, set a flag to tell it that we are using the static broker
            Call oIni.SaveData(INI_SECTION_STATIC_BROKER, INI_ITEM_DEFAULT_BROKER, True)
            ' In this branch no row keeps Default = True, and GetDefaultBroker returns sName
            ' because the flag is set.
            Call oIni.SaveData(INI_SECTION_STATIC_BROKER, INI_ITEM_LAST_BROKER, sName)
        Else
            sSQL = "Update [Brokers] Set [Default] = True Where [Name] = '" & SQLFixup(sName) & "'"
            moBrokerageDB.ExecuteNonQuery(sSQL)

            ' Clearing the flag makes GetDefaultBroker read the Default column instead of the Last
            ' Broker value.
            Call oIni.SaveData(INI_SECTION_STATIC_BROKER, INI_ITEM_DEFAULT_BROKER, False)
        End If

        ' Clean Up
        oIni.Dispose()
    End Sub

    Friend Sub GetGlobalOptions(ByRef bAutoTrade As Boolean, ByRef bAutoConnect As Boolean)
        Dim oIni As New CIni(CDBUtils.BrokerageDBPath, CDBUtils.INITableName)

        ' CBool lets this work under Option Strict Off whatever type LoadData returns; False is
        ' used when a key is absent.
        bAutoTrade = CBool(oIni.LoadData(INI_SECTION_OPTIONS, INI_ITEM_AUTO_ENTER, False))
        bAutoConnect = CBool(oIni.LoadData(INI_SECTION_OPTIONS, INI_ITEM_AUTO_CONNECT, False))

        oIni.Dispose()
    End Sub

    Friend Function GetDefaultBroker() As String
        Dim oIni As New CIni(CDBUtils.BrokerageDBPath, CDBUtils.INITableName)
        Dim oRS As Common.DbDataReader
        Dim sBroker As String = Nothing
        Dim sSQL As String
        Dim bStaticBroker As Boolean
        Dim sLastBroker As String

        ' First, check for Static Broker
        bStaticBroker = CBool(oIni.LoadData(INI_SECTION_STATIC_BROKER, INI_ITEM_DEFAULT_BROKER, False))
        ' When the flag was never set, sLastBroker is unused; when the flag is set, this value is
        ' returned even if it is empty.
        sLastBroker = CStr(oIni.LoadData(INI_SECTION_STATIC_BROKER, INI_ITEM_LAST_BROKER, ""))
        oIni.Dispose()

        If bStaticBroker Then
            sBroker = sLastBroker
        Else
            sSQL = "Select [Name] From [Brokers] Where [Default] = True"
            oRS = moBrokerageDB.GetDataReaderEx(sSQL)
            If oRS.HasRows Then
                Call oRS.Read()
                sBroker = CStr(oRS("Name"))
            End If
            oRS.Close()

            ' For example, if no row has Default = True and there is no static flag, the result is
            ' "Paper".
            If (sBroker Is Nothing) OrElse (sBroker.Length = 0) Then sBroker = "Paper"
        End If

        Return sBroker
    End Function

    ''' <summary>
    ''' Returns the number of names and grows asBrokerNames by one element per row. With zero rows
    ''' the array is left as passed in and 0 is returned, and a logged error also returns 0.
    ''' </summary>
    Public Function GetNames(ByRef asBrokerNames() As String) As Integer

        Dim sNativeStack As String = String.Empty

        Dim nCount As Integer, nSize As Integer

        Try
            Dim sSQL As String
            Dim oRS As Common.DbDataReader

            sSQL = "Select [Name] From [Brokers]"
            oRS = moBrokerageDB.GetDataReaderEx(sSQL)
            Do While oRS.Read
                ' ReDim Preserve keeps the names already copied, so the index always equals the
                ' number of names stored so far.
                ReDim Preserve asBrokerNames(nSize)
                asBrokerNames(nSize) = CStr(oRS("Name"))
                nSize = nSize + 1
            Loop
            oRS.Close()

            nCount = nSize

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeStack)
            Call LogError(ex, Err.Number, Err.Description, _
                          ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & _
                          vbCrLf & sNativeStack, False)
        End Try

        Return nCount
    End Function

    ''' <summary>
    ''' The built-in names come back exactly as passed, with their case, because the match ignores
    ''' case. Other names return the Broker column, or Nothing when no row matches.
    ''' </summary>
    Friend Function GetBroker(ByVal sName As String) As String
        Dim oRS As Common.DbDataReader
        Dim sBroker As String = Nothing
        Dim sSQL As String

        ' Check for hardcoded stuff first
        If (StrComp(sName, "Paper", CompareMethod.Text) = 0) Or (StrComp(sName, "Simulation", CompareMethod.Text) = 0) Or _
                (StrComp(sName, "SimulationMode", CompareMethod.Text) = 0) Or (StrComp(sName, "Paper-GameMode", CompareMethod.Text) = 0) Or _
                (StrComp(sName, "Elite Broker", CompareMethod.Text) = 0) Or (StrComp(sName, "GXTrader", CompareMethod.Text) = 0) Then
            Return sName
        End If

        sSQL = "Select [Broker] From [Brokers] Where [Name] = '" & SQLFixup(sName) & "'"
        oRS = moBrokerageDB.GetDataReaderEx(sSQL)

        If oRS.HasRows Then
            Call oRS.Read()
            sBroker = CStr(oRS("Broker"))
        End If
        oRS.Close()

        Return sBroker
    End Function

    ''' <summary>
    ''' Outputs are set only when a row matches; otherwise each ByRef argument keeps the caller's
    ''' value, apart from the timeout rule at the end.
    ''' </summary>
    Friend Sub GetBrokerInfo(ByVal sName As String, ByRef sUserID As String, ByRef sPassword As String, ByRef sHost As String, _
                             ByRef nPort As Integer, ByRef nClientID As Integer, ByRef nTimeout As Integer, _
                             ByRef fMaxLeverage As Single, ByRef sForexSpotCode As String, ByRef sForexContributor As String)
        Dim oRS As Common.DbDataReader
        Dim sSQL As String

        sSQL = "Select * From [Brokers] Where [Name] = '" & SQLFixup(sName) & "'"
        oRS = moBrokerageDB.GetDataReaderEx(sSQL)

        Try
            If oRS.HasRows Then
                Call oRS.Read()
                ' UserID and Password are stored as Base64 text of TripleDES ciphertext, so both
                ' are decoded and then decrypted.
                sUserID = DecryptTripleDES(Convert.FromBase64String(CStr(oRS("UserID"))))
                sPassword = DecryptTripleDES(Convert.FromBase64String(CStr(oRS("Password"))))
                nTimeout = CInt(oRS("Timeout"))
                sHost = CStr(oRS("Host"))
                nPort = CInt(oRS("Port"))
                nClientID = CInt(oRS("ClientID"))
                fMaxLeverage = CSng(oRS("MaxLeverage"))
                sForexSpotCode = CStr(oRS("ForexSpotCode"))
                sForexContributor = CStr(oRS("ForexContributor"))
            End If
        Finally
            ' The reader is closed even if decryption or a conversion throws, and the exception
            ' then passes on to the caller.
            oRS.Close()
        End Try

        ' For example, a stored Timeout of 0, or no row with the caller passing 0, gives 60.
        If nTimeout <= 0 Then nTimeout = 60
    End Sub

    ' PRIVATE CONSTRUCTORS/DESTRUCTORS
    ''' <summary>
    ''' Opens the brokerage database at sDBPath and makes its Brokers table when missing.
    ''' </summary>
    Public Sub New(ByVal sDBPath As String)
        moBrokerageDB = New CADOConnection
        ' The Jet 4.0 OLE DB provider opens the file given by sDBPath.
        moBrokerageDB.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & sDBPath)
        CreateTables()
    End Sub

    ' PRIVATE CONSTANTS

    ' PRIVATE ENUMERATIONS

    ' PRIVATE TYPES

    ' PRIVATE MEMBERS

    ' PRIVATE MEMBER METHODS
    Private Sub CreateTables()
        Dim sSQL As String

        ' Brokers table
        If (Not moBrokerageDB.TableExists(BROKERS_TABLE)) Then
            ' Name is the primary key, which is why the lookups by Name return at most one row.
            sSQL = "CREATE TABLE [Brokers] ([Name]      TEXT(255) NOT NULL, " & _
                   " [Broker]    TEXT(255) NOT NULL, " & _
                   " [UserID]    TEXT(255) NOT NULL, " & _
                   " [Password]  TEXT(255) NOT NULL, " & _
                   " [Default]   BIT NOT NULL, Primary Key ([Name]))"
            moBrokerageDB.ExecuteNonQuery(sSQL)
        End If
    End Sub

    Private Function LoadBrokers() As DataTable
        Dim sSQL As String = "Select * From [Brokers]"

        ' The table is named after BROKERS_TABLE and holds every column of every row, and the
        ' dialog edits it.
        Return moBrokerageDB.GetDataTable(sSQL, BROKERS_TABLE)
    End Function

    Private Sub SaveBrokers(ByVal dtBrokers As DataTable)
        Dim sSQL As String
        Dim oDB As New CADOConnection

        ' Validate the DB
        If moBrokerageDB Is Nothing Then Exit Sub

        ' Open our own connection
        oDB.Open(moBrokerageDB.Connection.ConnectionString)

        Try
            ' The delete and the inserts are one transaction: when an insert fails, Close below
            ' rolls it back and the stored rows stay.
            oDB.BeginTrans()

            ' Delete all existing records
            sSQL = "Delete From [Brokers]"
            oDB.ExecuteNonQuery(sSQL)

            ' Then insert all the New records
            sSQL = "Select * From [Brokers]"
            ' The replacement rows are read back through the same Select, so the table ends up
            ' with exactly the rows in dtBrokers.
            oDB.Update(CADOConnection.CopyAdd(dtBrokers), sSQL)
            oDB.CommitTrans()
        Finally
            ' Clean up
            oDB.Close()
            oDB.Dispose()
        End Try
    End Sub

End Class
