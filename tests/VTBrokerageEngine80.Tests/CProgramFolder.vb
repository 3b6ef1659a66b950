Imports System.IO

''' Runs engine code in an app domain whose program folder (AppPath) is a fresh temp folder, so
''' that what the engine keeps in the program folder (brokerage database, web.ini, logs) stays
''' there. The scenarios return what the tests check.
Public Class CProgramFolder
    Inherits MarshalByRefObject

    Public Shared Function Create(ByRef sFolder As String) As CProgramFolder
        Dim oSetup As New AppDomainSetup
        sFolder = Path.Combine(Path.GetTempPath(), Guid.NewGuid.ToString("N"))
        Directory.CreateDirectory(sFolder)
        oSetup.ApplicationBase = sFolder
        Dim oDomain As AppDomain = AppDomain.CreateDomain("Program " & sFolder, Nothing, oSetup)
        ' CodeBase is where the tests were built, with the engine beside them (Location may be a shadow copy).
        Dim sAssembly As String = New Uri(GetType(CProgramFolder).Assembly.CodeBase).LocalPath
        oDomain.SetData("TestBin", Path.GetDirectoryName(sAssembly))
        Return CType(oDomain.CreateInstanceFromAndUnwrap(sAssembly, GetType(CProgramFolder).FullName), CProgramFolder)
    End Function

    ''' In the program's domain, the engine's assemblies come from the tests' folder.
    Public Sub New()
        AddHandler AppDomain.CurrentDomain.AssemblyResolve, AddressOf ResolveFromTestBin
    End Sub

    Private Shared Function ResolveFromTestBin(ByVal sender As Object, ByVal e As ResolveEventArgs) As Reflection.Assembly
        Dim sPath As String = Path.Combine(CStr(AppDomain.CurrentDomain.GetData("TestBin")), New Reflection.AssemblyName(e.Name).Name & ".dll")
        If Not File.Exists(sPath) Then Return Nothing
        Return Reflection.Assembly.LoadFrom(sPath)
    End Function

    ''' Broker Settings: a connection entered in the dialog is stored and read back, its password only in stored form.
    Public Function SaveAndReadSettings() As String()
        Dim oDB As dao.Database
        Dim oSettings As CBrokerSettings
        Dim oBrokers As IBrokerClientCollection = New CBrokerClientCollection
        Dim oClient As New CFake(Of IBrokerClient)
        Dim asResult As New List(Of String)
        Dim sUser As String = "", sPassword As String = "", sHost As String = "", sSpot As String = "", sContributor As String = ""
        Dim nPort, nClientID, nTimeout As Integer
        Dim fLeverage As Single
        Dim bAutoTrade, bAutoConnect As Boolean

        oClient.Answers("get_Name") = "Interactive Brokers"
        oBrokers.AddClient("Interactive Brokers", oClient.Instance)

        oSettings = New CBrokerSettings(CDBUtils.BrokerageDBPath)
        oDB = VCheck.modGlobals.goDBEngine.OpenDatabase(CDBUtils.BrokerageDBPath)
        UpdateDB(oDB, Nothing)

        AddHandler Application.Idle, AddressOf FillSettingsDialog
        oSettings.EditSettings(oBrokers, New SortedList, New SortedList)

        oSettings.GetBrokerInfo("My IB", sUser, sPassword, sHost, nPort, nClientID, nTimeout, fLeverage, sSpot, sContributor)
        oSettings.GetGlobalOptions(bAutoTrade, bAutoConnect)
        asResult.Add(oSettings.GetBroker("my ib"))
        asResult.Add(sUser & "/" & sPassword & "@" & sHost & ":" & nPort & "#" & nClientID & " " & nTimeout & "s")
        asResult.Add(bAutoConnect.ToString())
        oSettings.SetDefaultBroker("My IB")
        asResult.Add(oSettings.GetDefaultBroker())
        Dim oRS As dao.Recordset = oDB.OpenRecordset("Brokers")
        asResult.Add(CStr(oRS.Fields("Password").Value))
        oRS.Close()
        oDB.Close()
        oSettings.Dispose()
        Return asResult.ToArray()
    End Function

    ''' Broker Settings: the first of two stored connections renamed as the second; the save is
    ''' refused (one name twice) and the stored names are read back.
    Public Function RenameOntoAnotherConnection() As String
        Dim oSettings As New CBrokerSettings(CDBUtils.BrokerageDBPath)
        Dim oDB As dao.Database = VCheck.modGlobals.goDBEngine.OpenDatabase(CDBUtils.BrokerageDBPath)
        Dim asResult As New List(Of String)

        UpdateDB(oDB, Nothing)
        For Each sName As String In {"My IB", "Second"}
            oDB.Execute("INSERT INTO [Brokers] ([Name], [Broker], [UserID], [Password], [Default]) VALUES ('" & sName & "', 'Interactive Brokers', '', '', 0)")
        Next
        AddHandler Application.Idle, AddressOf RenameFirstConnection
        Try
            oSettings.EditSettings(New CBrokerClientCollection, New SortedList, New SortedList)
        Catch ex As Runtime.InteropServices.COMException
            asResult.Add("refused")
        End Try
        Dim oRS As dao.Recordset = oDB.OpenRecordset("SELECT [Name] FROM [Brokers] ORDER BY [Name]")
        Do While Not oRS.EOF
            asResult.Add(CStr(oRS.Fields("Name").Value))
            oRS.MoveNext()
        Loop
        oRS.Close()
        oDB.Close()
        oSettings.Dispose()
        Return String.Join(",", asResult)
    End Function

    ''' The Broker Settings dialog once it shows, else Nothing.
    Private Shared Function ShownSettingsDialog() As Form
        For Each oOpen As Form In Application.OpenForms
            If TypeOf oOpen Is VTBrokerageUI80.frmBrokerageSettings AndAlso oOpen.Visible Then Return oOpen
        Next
        Return Nothing
    End Function

    Private Sub RenameFirstConnection(ByVal sender As Object, ByVal e As EventArgs)
        Dim oForm As Form = ShownSettingsDialog()
        If oForm Is Nothing Then Exit Sub
        RemoveHandler Application.Idle, AddressOf RenameFirstConnection

        FieldAfter(oForm, "Connection name:").Text = "Second"
        CType(oForm.AcceptButton, Button).PerformClick()
    End Sub

    ''' Fills the Broker Settings dialog as a user would once it shows, and accepts it.
    Private Sub FillSettingsDialog(ByVal sender As Object, ByVal e As EventArgs)
        Dim oForm As Form = ShownSettingsDialog()
        If oForm Is Nothing Then Exit Sub
        RemoveHandler Application.Idle, AddressOf FillSettingsDialog

        Find(Of Button)(oForm, "New").PerformClick()
        FieldAfter(oForm, "Connection name:").Text = "My IB"
        CType(FieldAfter(oForm, "Broker:"), ComboBox).SelectedItem = "Interactive Brokers"
        FieldAfter(oForm, "User ID:").Text = "trader"
        FieldAfter(oForm, "Password:").Text = "pa55"
        FieldAfter(oForm, "Host:").Text = "127.0.0.1"
        FieldAfter(oForm, "Port:").Text = "7496"
        FieldAfter(oForm, "Client ID:").Text = "3"
        FieldAfter(oForm, "Timeout (seconds):").Text = "0"
        Find(Of CheckBox)(oForm, "Connect to the default broker on startup").Checked = True
        CType(oForm.AcceptButton, Button).PerformClick()
    End Sub

    Private Shared Function Find(Of TControl As Control)(ByVal oParent As Control, ByVal sText As String) As TControl
        For Each oControl As Control In oParent.Controls
            If TypeOf oControl Is TControl AndAlso oControl.Text = sText Then Return CType(oControl, TControl)
            Dim oFound As TControl = Find(Of TControl)(oControl, sText)
            If oFound IsNot Nothing Then Return oFound
        Next
        Return Nothing
    End Function

    Private Shared Function FieldAfter(ByVal oParent As Control, ByVal sLabel As String) As Control
        Dim oLabel As Label = Find(Of Label)(oParent, sLabel)
        Return oLabel.Parent.Controls(oLabel.Parent.Controls.IndexOf(oLabel) + 1)
    End Function

    ''' The licence checks ask the licence server of web.ini, which refuses: every module stays unlicensed and the log says so.
    Public Function CheckLicence(ByVal nServerPort As Integer) As String()
        Dim sFolder As String = VTUtility80.modAppUtils.AppPath
        File.WriteAllText(Path.Combine(sFolder, "web.ini"), "[Licence]" & vbCrLf & "ServerAddress=127.0.0.1:" & nServerPort & vbCrLf)
        modOTError.InitError(sFolder, "Licence.Log")

        Dim oManager As IBrokerManager = New CBrokerManager
        Dim asResult As New List(Of String)
        asResult.Add(goSecurity.AuthorizedBrokerage().ToString())
        asResult.Add(goSecurity.AuthorizedGXTrader().ToString())
        asResult.Add(goSecurity.AuthorizedRT().ToString())
        asResult.Add(oManager.HasGXTrader().ToString())
        asResult.Add(File.ReadAllText(Path.Combine(sFolder, "Licence.Log")))
        Return asResult.ToArray()
    End Function

    ''' Elite accounts: the send-trades flag of a broker's account, set through the OT utility (its
    ''' Elite account manager), is kept, also for the next start's OT utility.
    Public Function SendTradesToElite() As String()
        Dim oUtility As IOTUtility = New COTUtility(Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, 0)
        Dim asResult As New List(Of String)

        asResult.Add(oUtility.GetSendTradesToElite("MB Trading", "Acct1").ToString())
        oUtility.SetSendTradesToElite("MB Trading", "Acct1", True)
        Dim oOther As IOTUtility = New COTUtility(Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, 0)
        asResult.Add(oOther.GetSendTradesToElite("MB Trading", "ACCT1").ToString())
        asResult.Add(oOther.GetSendTradesToElite("Interactive Brokers", "Acct1").ToString())
        Return asResult.ToArray()
    End Function

End Class
