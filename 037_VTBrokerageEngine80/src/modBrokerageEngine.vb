' Runs the brokerage's licence checks. InitializeSecurity makes the one shared CSecurity,
' JoinSecurity attaches a handler to each of its Authorize events, and then Initialize is called
' on it. Each handler passes a module name to AskLicence. AskLicence reads host:port from web.ini,
' sends one AUTHORIZE line over TCP and reads one line back. The reply, or the reason there was
' none, is only logged; no handler touches a descriptor, so every module is logged as not
' licensed.
Imports System.IO
Imports System.Net.Sockets
Imports VTBase80
Imports VTBase80.modOTError
Imports VTBrokerageUtility80

''' <summary>
''' The licence object of the brokerage, which the brokerage engine makes at its start and joins
''' to the licence checks: every Authorize event of CSecurity asks the licence server
''' ([Licence] ServerAddress, host:port, in web.ini) for that module. Only the licence
''' server's own handling marks a check authorized in its descriptor; the program never does, so
''' each check stays unauthorized, and the server's answer (or that none could be asked) is logged.
''' </summary>
Public Module modBrokerageEngine

    Public goSecurity As CSecurity

    ''' <summary>
    ''' Milliseconds. It limits both the wait for the connection and the socket's receive timeout,
    ''' so a silent server can hold one check for about twice this long.
    ''' </summary>
    Private Const LICENCE_TIMEOUT As Integer = 5000

    ''' <summary>
    ''' Makes the licence object when there is none yet, joins its checks and runs them.
    ''' </summary>
    Friend Sub InitializeSecurity()
        ' Repeat calls return here, so the handlers are joined once. A second join would ask the
        ' server twice for each event.
        If goSecurity IsNot Nothing Then Exit Sub
        goSecurity = New CSecurity
        ' Handlers are joined before Initialize, so any Authorize event raised during Initialize
        ' already reaches them.
        JoinSecurity(goSecurity)
        goSecurity.Initialize()
    End Sub

    ''' <summary>
    ''' Every Authorize event of oSecurity asks the licence server.
    ''' </summary>
    Friend Sub JoinSecurity(ByVal oSecurity As CSecurity)
        ' Only AuthorizeSystem uses its arguments: the class ID goes into the module name, so
        ' class 7 is asked for as "System 7". The key and descriptor are ignored.
        AddHandler oSecurity.AuthorizeSystem, Sub(ByRef abKey() As Byte, nClassID As Integer, oDescriptor As VTUtility80.CSecurityDescriptor) AskLicence("System " & nClassID)
        ' These handlers are parameterless Sub() lambdas, which relaxed delegate conversion
        ' accepts for these events, so each sends only its fixed name.
        AddHandler oSecurity.AuthorizeARM2Stocks, Sub() AskLicence("ARM2Stocks")
        AddHandler oSecurity.AuthorizeARM2Futures, Sub() AskLicence("ARM2Futures")
        AddHandler oSecurity.AuthorizeARM2Funds, Sub() AskLicence("ARM2Funds")
        AddHandler oSecurity.AuthorizeARM3Stocks, Sub() AskLicence("ARM3Stocks")
        AddHandler oSecurity.AuthorizeARM3Futures, Sub() AskLicence("ARM3Futures")
        AddHandler oSecurity.AuthorizeARM3Funds, Sub() AskLicence("ARM3Funds")
        AddHandler oSecurity.AuthorizeARM4Stocks, Sub() AskLicence("ARM4Stocks")
        AddHandler oSecurity.AuthorizeARM4Futures, Sub() AskLicence("ARM4Futures")
        AddHandler oSecurity.AuthorizeARM4Funds, Sub() AskLicence("ARM4Funds")
        AddHandler oSecurity.AuthorizeBrokerage, Sub() AskLicence("Brokerage")
        AddHandler oSecurity.AuthorizeCPRM3, Sub() AskLicence("CPRM3")
        AddHandler oSecurity.AuthorizeCPRM4, Sub() AskLicence("CPRM4")
        AddHandler oSecurity.AuthorizeDynamicTarget, Sub() AskLicence("DynamicTarget")
        AddHandler oSecurity.AuthorizeEliteTrader, Sub() AskLicence("EliteTrader")
        AddHandler oSecurity.AuthorizeFOLIOfn, Sub() AskLicence("FOLIOfn")
        AddHandler oSecurity.AuthorizeFulcrum, Sub() AskLicence("Fulcrum")
        AddHandler oSecurity.AuthorizeFulcrumBlock, Sub() AskLicence("FulcrumBlock")
        AddHandler oSecurity.AuthorizeFutures, Sub() AskLicence("Futures")
        AddHandler oSecurity.AuthorizeFuturesTradeCalculator, Sub() AskLicence("FuturesTradeCalculator")
        AddHandler oSecurity.AuthorizeGroupTrader, Sub() AskLicence("GroupTrader")
        AddHandler oSecurity.AuthorizeGroupTrader3, Sub() AskLicence("GroupTrader3")
        AddHandler oSecurity.AuthorizeGXTrader, Sub() AskLicence("GXTrader")
        AddHandler oSecurity.AuthorizeHotStrategyFinder, Sub() AskLicence("HotStrategyFinder")
        AddHandler oSecurity.AuthorizeMoneyZone, Sub() AskLicence("MoneyZone")
        AddHandler oSecurity.AuthorizeMoneyZone2, Sub() AskLicence("MoneyZone2")
        AddHandler oSecurity.AuthorizeDalrizaInternal, Sub() AskLicence("DalrizaInternal")
        AddHandler oSecurity.AuthorizeNSP31, Sub() AskLicence("NSP31")
        AddHandler oSecurity.AuthorizeNSP33, Sub() AskLicence("NSP33")
        AddHandler oSecurity.AuthorizeNSP35, Sub() AskLicence("NSP35")
        AddHandler oSecurity.AuthorizeNSP41, Sub() AskLicence("NSP41")
        AddHandler oSecurity.AuthorizeOptionsModule, Sub() AskLicence("OptionsModule")
        AddHandler oSecurity.AuthorizeOptionsModule2, Sub() AskLicence("OptionsModule2")
        AddHandler oSecurity.AuthorizePairTrader, Sub() AskLicence("PairTrader")
        AddHandler oSecurity.AuthorizePatternRecognition, Sub() AskLicence("PatternRecognition")
        AddHandler oSecurity.AuthorizePRO, Sub() AskLicence("PRO")
        AddHandler oSecurity.AuthorizeRecurring, Sub() AskLicence("Recurring")
        AddHandler oSecurity.AuthorizeRT, Sub() AskLicence("RT")
        AddHandler oSecurity.AuthorizeSeasonality, Sub() AskLicence("Seasonality")
        AddHandler oSecurity.AuthorizeStrategyBuilder, Sub() AskLicence("StrategyBuilder")
        AddHandler oSecurity.AuthorizeTradeAdvancedChartTypes, Sub() AskLicence("TradeAdvancedChartTypes")
        AddHandler oSecurity.AuthorizeTradeScope, Sub() AskLicence("TradeScope")
        AddHandler oSecurity.AuthorizeTradeProcessorClient, Sub() AskLicence("TradeProcessorClient")
        AddHandler oSecurity.AuthorizeTradeProcessorServer, Sub() AskLicence("TradeProcessorServer")
        AddHandler oSecurity.AuthorizeTradeThrottle, Sub() AskLicence("TradeThrottle")
        AddHandler oSecurity.AuthorizeXPress, Sub() AskLicence("XPress")
    End Sub

    ''' <summary>
    ''' Asks the licence server for the module and logs its answer.
    ''' </summary>
    Private Sub AskLicence(ByVal sModule As String)
        ' The address is read again on every check, so a change to web.ini applies to the next
        ' event. A missing key gives the empty default.
        Dim sAddress As String = VCheck.CIni.LoadStringFromIni(VTUtility80.modAppUtils.AppPath & CDBUtils.WebINIPath, "Licence", "ServerAddress", "")
        Dim asParts() As String = sAddress.Split(":"c)
        Dim nPort As Integer
        Dim sAnswer As String

        ' "host:7000" splits into a host and port 7000. An empty value gives one part and a value
        ' with two colons gives three, so both are logged as not set up and no connection is
        ' tried.
        If asParts.Length <> 2 OrElse Not Integer.TryParse(asParts(1), nPort) Then
            Log(String.Format("Licence for {0}: no licence server is set up; not licensed.", sModule))
            Exit Sub
        End If

        Try
            Using oClient As New TcpClient
                ' Wait returns False if the connection has not finished within the timeout. A
                ' refused connection instead makes Wait throw an AggregateException, which is
                ' caught below.
                If Not oClient.ConnectAsync(asParts(0), nPort).Wait(LICENCE_TIMEOUT) Then
                    sAnswer = "no answer"
                Else
                    oClient.ReceiveTimeout = LICENCE_TIMEOUT
                    Using oStream As NetworkStream = oClient.GetStream(), oReader As New StreamReader(oStream), oWriter As New StreamWriter(oStream)
                        ' AutoFlush sends the request at once; otherwise it could stay in the
                        ' writer's buffer while ReadLine waits for a reply.
                        oWriter.AutoFlush = True
                        oWriter.WriteLine("AUTHORIZE " & sModule)
                        ' One line is the whole answer. If the server closes without sending one,
                        ' ReadLine gives Nothing and "no answer" is used.
                        sAnswer = If(oReader.ReadLine(), "no answer")
                    End Using
                End If
            End Using
        Catch ex As Exception When TypeOf ex Is SocketException OrElse TypeOf ex Is IOException OrElse TypeOf ex Is AggregateException
            ' GetBaseException unwraps an AggregateException to the socket error inside it, so the
            ' log shows the underlying message.
            sAnswer = ex.GetBaseException().Message
        End Try

        ' Every path that reaches here logs "not licensed", because the reply text is logged but
        ' never read for its meaning.
        Log(String.Format("Licence for {0}: {1}; not licensed.", sModule, sAnswer))
    End Sub

End Module
