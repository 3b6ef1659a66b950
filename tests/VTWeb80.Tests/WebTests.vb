' These tests check the web calls of CWebComm, and the program paths that use them, through the
' shared fixture P. P supplies the service folder, runs code on the UI thread, finds menu items,
' answers dialogs and exposes the program log. Direct calls must return a refusal and reset their
' ByRef outputs. Help > Registration must report the refusal and hide the licensed menu items, and
' an unreachable or empty service address must give the same refusal plus a logged error. One test
' changes the fixture's service address and restores it in Finally so that later tests still reach
' the service.
Imports System.Runtime.Remoting.Messaging
Imports System.Runtime.Remoting.Proxies
Imports System.Windows.Forms
Imports VTBase80

''' <summary>
''' The web service calls of VTWeb80.CWebComm against the stand-in, and the program's calls of them
''' (Help > Registration, data corrections when a profile opens).
''' </summary>
<Collection("Web")>
Public Class WebTests
    ''' <summary>
    ''' xUnit injects the collection's fixture through the constructor, and tests in one collection
    ''' run one after another, so they never race on its address or log.
    ''' </summary>
    Private ReadOnly P As WebFixture

    Public Sub New(ByVal oFixture As WebFixture)
        P = oFixture
    End Sub

    <Fact>
    Public Sub LicenceKeyAgreementAndLogInCallsAreRefused()
        Using oWeb As New VTWeb80.CWebComm
            ' Both slots start True, so the assertion proves the refused call writes False into
            ' every slot.
            Dim abValid() As Boolean = {True, True}
            Assert.False(oWeb.CheckRegCodes(New String() {"R-1", "R-2"}, 1234, 77, abValid))
            Assert.Equal(New Boolean() {False, False}, abValid)
            abValid = New Boolean() {True}
            Assert.False(oWeb.CheckCDKeys(New String() {"K-1"}, 77, abValid))
            Assert.Equal(New Boolean() {False}, abValid)
            Assert.False(oWeb.DoSubscriptionCheck("trader", "pw", "K-1"))
            Assert.False(oWeb.HasBrokerageAgreement("trader", "pw"))
            Assert.False(oWeb.HasOmniPilotAgreement("trader", "pw"))

            ' The outputs start with non-default values (5, True), so the assertions show that a
            ' refused call resets them.
            Dim nCustNum As Integer = 5, bGXTrader As Boolean = True, sPW As String = "", sName As String = "", asKeys() As String = Nothing, nNumKeys As Integer
            Assert.False(oWeb.GetCustInfo("trader", "pw", nCustNum, bGXTrader, sPW, sName, asKeys, nNumKeys))
            Assert.Equal(0, nNumKeys)
            Assert.False(bGXTrader)
            ' The array starts with one element, so the refused call must return 0 and also empty
            ' the array.
            Dim anItems() As Integer = {7}
            Assert.Equal(0, oWeb.GetRegList("trader", "pw", anItems))
            Assert.Empty(anItems)

            ' A Date.MinValue return is how a refused login shows.
            Assert.Equal(Date.MinValue, oWeb.LoginUser("Dalriza", "trader", "RT", "VelmeVik", "8.0", "1", "Linux", "PC1", "ss", "hs", "cs", ""))
        End Using
        ' The service side logs each call, and this line confirms the login reached it and was
        ' refused there.
        Assert.Contains("LoginUser Dalriza | trader | VelmeVik | refused", IO.File.ReadAllText(IO.Path.Combine(P.ServiceDir, "calls.log")))
    End Sub

    <Fact>
    Public Sub RegistrationIsRefusedAndTheLicensedMenusStayHidden()
        ' A fresh profile is opened first, so the registration check runs against a known profile.
        P.UI(Sub() P.Core.mnuFileNewClick(P.ProfilePath("Registration")))
        ' As if Pro and Elite Trader had been granted before the check.
        P.UI(Sub()
                 ' These items are made visible beforehand, so seeing them hidden afterwards
                 ' proves the refused check hides them.
                 P.MenuItem("mnuEditVBA").Available = True
                 P.MenuItem("mnuEditEliteTrader").Available = True
             End Sub)

        ' AnswerDialogs clicks the menu, types the keys into the prompt and returns every message
        ' shown. The two comma-separated keys give "2 checked, 2 not accepted" in the log.
        Dim asMessages As List(Of String) = P.AnswerDialogs(Sub() P.MenuItem("mnuHelpRegistration").PerformClick(), "KEY-1, KEY-2")

        Assert.Equal(New String() {"The CD key KEY-1, KEY-2 was not accepted; the program stays unregistered."}, asMessages.ToArray())
        Assert.Contains("Registration: 2 CD key(s) checked, 2 not accepted", P.LogText)
        ' Only the licensed items are hidden; the Edit menu itself stays enabled.
        Assert.True(P.UI(Function() P.MenuItem("mnuEdit").Enabled))
        Assert.False(P.UI(Function() P.MenuItem("mnuEditVBA").Available))
        Assert.False(P.UI(Function() P.MenuItem("mnuEditEliteTrader").Available))
    End Sub

    <Fact>
    Public Sub AServiceThatIsDownGivesTheLoggedErrorNotAGrant()
        ' Port 0 lets the OS pick a free port. The port is read and the listener stopped, so
        ' connections to it are refused.
        Dim oProbe As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        oProbe.Start()
        Dim nClosedPort As Integer = CType(oProbe.LocalEndpoint, Net.IPEndPoint).Port
        oProbe.Stop()
        P.SetServiceUrl("http://127.0.0.1:" & nClosedPort & "/OTWebService.asmx")
        Try
            ' The log length is captured here, so only text written during this test is inspected.
            Dim nLogLength As Integer = P.LogText.Length
            Dim asMessages As List(Of String) = P.AnswerDialogs(Sub() P.MenuItem("mnuHelpRegistration").PerformClick(), "KEY-3")

            Assert.Equal(New String() {"The CD key KEY-3 was not accepted; the program stays unregistered."}, asMessages.ToArray())
            Dim sNewLog As String = P.LogText.Substring(nLogLength)
            Assert.Contains("ERROR", sNewLog)
            Assert.Contains("Registration: 1 CD key(s) checked, 1 not accepted", sNewLog)
            Assert.False(P.UI(Function() P.MenuItem("mnuEditVBA").Available))

            ' Direct calls to the closed port return the same refusal values rather than throwing.
            Using oWeb As New VTWeb80.CWebComm
                Dim abValid() As Boolean = {False}
                Assert.False(oWeb.CheckRegCodes(New String() {"R-1"}, 1234, 77, abValid))
                Assert.Equal(Date.MinValue, oWeb.LoginUser("Dalriza", "trader", "RT", "VelmeVik", "8.0", "1", "Linux", "PC1", "ss", "hs", "cs", ""))
            End Using

            ' No address at all (web.ini without it): the same, so that a profile still opens.
            P.SetServiceUrl("")
            Using oWeb As New VTWeb80.CWebComm
                ' With no address, the corrections call returns Nothing, and opening a profile
                ' goes on without corrections.
                Assert.Null(oWeb.GetOmniDataCorrections(Date.MinValue, Date.MinValue))
            End Using
        Finally
            ' The fixture's own service address is put back, so later tests in the collection
            ' reach the service again.
            P.SetServiceUrl(P.Service.Url)
        End Try
    End Sub

    <Fact>
    Public Sub NewMessagesAreCountedByKindAndShownAtTheMainWindowsCorner()
        ' NotifyOfOffers is written as False and the file is disposed before the check reads it.
        ' The notice is then expected to list only the three other kinds.
        Dim sIniPath As String = IO.Path.Combine(P.AppDir, "Messages.otd")
        Dim oIni As New VCheck.CIni(sIniPath, "INI")
        oIni.SaveData("MessageCenterNotifications", "NotifyOfOffers", False)
        oIni.Dispose()
        Dim oWindow As IWindowInfo = P.UI(Function() CType(P.Main, IVTMDIMainUI).GetIWindowInfo())
        ' The proxy's transparent proxy poses as IOTSignalWatch, and its only answer is the main
        ' window details.
        Dim oSignalWatch As IOTSignalWatch = CType(New CSignalWatch(oWindow).GetTransparentProxy(), IOTSignalWatch)

        Using oWeb As New VTWeb80.CWebComm
            ' The check may open a form, so it runs on the UI thread.
            P.UI(Sub() oWeb.CheckForNewMessages(oSignalWatch, sIniPath, "http://127.0.0.1/MessageCenter?cust=", 1234))
            ' Single fails unless exactly one notice form is open.
            Dim oNotify As Form = P.UI(Function() Application.OpenForms.OfType(Of VTWeb80.frmMessageNotify).Single())
            Dim sText As String = P.UI(Function() oNotify.Controls("lblMessages").Text)
            Assert.Equal("You have new messages:" & vbCrLf & "Subscriptions: 2" & vbCrLf & "Administrative: 1" & vbCrLf & "Education: 1", sText)
            ' The notice's right and bottom edges equal the window's, placing it at the
            ' bottom-right corner.
            Assert.Equal(oWindow.Left + oWindow.Width, P.UI(Function() oNotify.Right))
            Assert.Equal(oWindow.Top + oWindow.Height, P.UI(Function() oNotify.Bottom))
            P.UI(Sub() oNotify.Close())

            ' Checked once for this client: no second notice.
            P.UI(Sub() oWeb.CheckForNewMessages(oSignalWatch, sIniPath, "http://127.0.0.1/MessageCenter?cust=", 1234))
            ' A second check for the same customer, 1234, opens no notice.
            Assert.Empty(P.UI(Function() Application.OpenForms.OfType(Of VTWeb80.frmMessageNotify).ToList()))
        End Using
    End Sub

    <Fact>
    Public Sub DataCorrectionsPostedSinceTheLastCheckAreAppliedWhenAProfileOpens()
        ' Each string has the key form that DeleteSymbol builds, so whatever is left in TimeFrames
        ' shows which time frames were not corrected.
        Dim oStore As New CDataStore("MSFT|US|NASDAQ|1|2|1", "MSFT|US|NASDAQ|1|3|1", "IBM|US|NYSE|1|2|1")
        ' Pointing the globals at this folder and store routes the corrections' deletions to
        ' CDataStore.
        P.Globals.SymbolDir = IO.Path.Combine(P.AppDir, "Data")
        P.Globals.goLoadSave = oStore
        Try
            P.UI(Sub() P.Core.mnuFileNewClick(P.ProfilePath("Corrections1")))
            ' The first open deleted MSFT with periodicity 2 and IBM, leaving only MSFT with
            ' periodicity 3.
            Assert.Equal(New String() {"MSFT|US|NASDAQ|1|3|1"}, oStore.TimeFrames.ToArray())
            ' Every deletion used SymbolDir as its data path.
            Assert.Equal(New String() {P.Globals.SymbolDir}, oStore.Paths.Distinct().ToArray())
            ' The newest posting time among the applied corrections is stored, so the next open
            ' asks only for later ones.
            Assert.Equal(#3/5/2024 4:30:00 PM#, P.Globals.goIni.LoadData("OmniData", "LastCorrection", Date.MinValue))

            ' Only what was posted since then: the weekly MSFT data, not IBM again.
            IO.File.AppendAllText(IO.Path.Combine(P.ServiceDir, "corrections.txt"), "2024-03-09T09:00:00,US,NASDAQ,1,MSFT,3,1" & vbCrLf)
            ' IBM is added back, and the appended line names only MSFT with periodicity 3. The
            ' second open deletes just that entry, showing that earlier corrections are not
            ' applied again.
            oStore.TimeFrames.Add("IBM|US|NYSE|1|2|1")
            P.UI(Sub() P.Core.mnuFileNewClick(P.ProfilePath("Corrections2")))
            Assert.Equal(New String() {"IBM|US|NYSE|1|2|1"}, oStore.TimeFrames.ToArray())
            Assert.Equal(#3/9/2024 9:00:00 AM#, P.Globals.goIni.LoadData("OmniData", "LastCorrection", Date.MinValue))
        Finally
            ' The store is cleared, so later tests do not route deletions here.
            P.Globals.goLoadSave = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' The program's signal watch as CheckForNewMessages uses it: it names the main window.
    ''' </summary>
    Private Class CSignalWatch
        Inherits RealProxy

        Private ReadOnly moWindow As IWindowInfo

        Public Sub New(ByVal oWindow As IWindowInfo)
            ' The interface type passed to the base constructor is what allows the transparent
            ' proxy to be cast to IOTSignalWatch.
            MyBase.New(GetType(IOTSignalWatch))
            moWindow = oWindow
        End Sub

        ''' <summary>
        ''' Every call on the proxy arrives here, and any method other than MainWindowDetails fails
        ''' the assertion.
        ''' </summary>
        Public Overrides Function Invoke(ByVal oMessage As IMessage) As IMessage
            Dim oCall As IMethodCallMessage = CType(oMessage, IMethodCallMessage)
            Assert.Equal("MainWindowDetails", oCall.MethodName)
            ' The return value is Nothing and there is one out argument, so the window reaches the
            ' caller through the method's ByRef parameter.
            Return New ReturnMessage(Nothing, New Object() {moWindow}, 1, oCall.LogicalCallContext, oCall)
        End Function
    End Class

    ''' <summary>
    ''' A data store holding time frames of symbols (symbol|country|exchange|type|periodicity|compression).
    ''' </summary>
    Private Class CDataStore
        Implements INSLoadSave

        Public ReadOnly TimeFrames As List(Of String)
        Public ReadOnly Paths As New List(Of String)

        Public Sub New(ByVal ParamArray asTimeFrames() As String)
            ' The list is built from the arguments, so the test's later Add and Remove calls act
            ' on this store only.
            TimeFrames = New List(Of String)(asTimeFrames)
        End Sub

        Public ReadOnly Property [ReadOnly]() As Boolean Implements INSLoadSave.ReadOnly
            Get
                Return False
            End Get
        End Property

        ''' <summary>
        ''' The store reports itself writable and installed, so the program treats it as usable for
        ''' corrections.
        ''' </summary>
        Public Function IsInstalled(ByVal nSymbolType As enuSymbolType, ByVal bFullHistory As Boolean) As Boolean Implements INSLoadSave.IsInstalled
            Return True
        End Function

        Public Sub DeleteSymbol(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal sDataPath As String, ByVal nProfileMode As enuProfileMode, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal bRefresh As Boolean) Implements INSLoadSave.DeleteSymbol
            ' The key uses the constructor's field order, with both enums cast to Integer.
            ' Removing a key that is not present leaves the list unchanged.
            TimeFrames.Remove(String.Join("|", sSymbol, sCountry, sExchange, CInt(nSymbolType), CInt(nPeriodicity), nCompression))
            ' The path is recorded on every call, whether or not a key matched.
            Paths.Add(sDataPath)
        End Sub

        Public ReadOnly Property VendorName() As String Implements INSLoadSave.VendorName
            Get
                Return "Dalriza"
            End Get
        End Property

        Public Function LoadData(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal sDataPath As String, ByVal nProfileMode As enuProfileMode, ByVal nNumRecsToLoad As Integer, ByVal dStartTime As Date, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef adDate() As Date, ByRef afOpen() As Single, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByRef afVolume() As Single, ByRef afOpenInt() As Single, ByRef dLastUpdated As Date) As Integer Implements INSLoadSave.LoadData
            ' It reports zero records loaded.
            Return 0
        End Function

        Public Sub SaveData(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal sName As String, ByVal sDataPath As String, ByVal nProfileMode As enuProfileMode, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal bAppend As Boolean, ByVal nNumRec As Integer, ByVal adDate() As Date, ByVal afOpen() As Single, ByVal afHigh() As Single, ByVal afLow() As Single, ByVal afClose() As Single, ByVal afVolume() As Single, ByVal afOpenInt() As Single, ByVal nMaxRecs As Integer) Implements INSLoadSave.SaveData
        End Sub
    End Class
End Class
