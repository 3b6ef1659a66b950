' Computes a set of licence flags once at start-up, one for each product module and one for each
' numbered system library, and answers later queries from those stored flags. For each check,
' Initialize fills a 128-byte key with Rnd values, wraps it in a new CSecurityDescriptor and
' raises the matching Authorize event so attached handlers can act on the descriptor. It then
' stores descriptor.Authorized() in a private flag. System libraries follow the same path through
' InitializeSystem into mabSystemAuthorized, which is indexed by library ID, and
' SystemsAuthorization re-runs that check for one library after raising
' UpdateSystemsAuthorization. The Authorized* functions, OTXpress and RealTime only read stored
' flags, so Initialize must run before them; CustomerNumber, UserName and Company instead read the
' INI file at msPath on every access.
Option Strict On
Option Explicit On

Imports VTBase80
Imports VTUtility80

''' <summary>
''' ComClass exposes the Public members to COM: the events and the licence queries, which the
''' program's other parts call. COM clients are bound to these three GUIDs, so changing them
''' breaks registered clients.
''' </summary>
<ComClass("F8F944CF-53E5-46D6-91BB-257C1B199AEA", "E92B285A-7EE6-4A2B-809F-190D0E54DE77", "63E800A7-04FE-4BDC-8165-34880E168E2C")>
Public Class CSecurity

    ''' <summary>
    ''' Path of the INI file that CustomerNumber, UserName and Company read on every access; none of
    ''' those values are cached in the class.
    ''' </summary>
    Private msPath As String
    Private mbOTXpress As Boolean 'Advanced or XPress
    ''' <summary>
    ''' Like the flag above, every mbAuthorized field holds the Authorized() result of one
    ''' descriptor check made in Initialize or in InitializeNSP31 to InitializeNSP41. Each stays
    ''' False, the Boolean default, until its check runs.
    ''' </summary>
    Private mbAuthorizedFutures As Boolean
    Private mbAuthorizedRT As Boolean
    Private mbAuthorizedPRO As Boolean
    Private mbAuthorizedGXTrader As Boolean
    Private mbAuthorizedStrategyBuilder As Boolean
    Private mbAuthorizedPatterns As Boolean
    Private mbAuthorizedCPRM3 As Boolean
    Private mbAuthorizedCPRM4 As Boolean
    Private mbAuthorizedARM2Stocks As Boolean
    Private mbAuthorizedARM2Futures As Boolean
    Private mbAuthorizedARM2Funds As Boolean
    Private mbAuthorizedARM3Stocks As Boolean
    Private mbAuthorizedARM3Futures As Boolean
    Private mbAuthorizedARM3Funds As Boolean
    Private mbAuthorizedARM4Stocks As Boolean
    Private mbAuthorizedARM4Futures As Boolean
    Private mbAuthorizedARM4Funds As Boolean
    Private mbAuthorizedGroupTrader As Boolean
    Private mbAuthorizedGroupTrader3 As Boolean
    Private mbAuthorizedBrokerage As Boolean
    Private mbAuthorizedEliteTrader As Boolean
    Private mbAuthorizedFuturesTradeCalculator As Boolean
    Private mbAuthorizedFOLIOfn As Boolean
    Private mbAuthorizedFulcrum As Boolean
    Private mbAuthorizedFulcrumBlock As Boolean
    Private mbAuthorizedNSP31 As Boolean
    Private mbAuthorizedNSP33 As Boolean
    Private mbAuthorizedNSP35 As Boolean
    Private mbAuthorizedNSP41 As Boolean
    Private mbAuthorizedHotStrategyFinder As Boolean
    Private mbAuthorizedSeasonality As Boolean
    Private mbAuthorizedMoneyZone As Boolean
    Private mbAuthorizedMoneyZone2 As Boolean
    Private mbAuthorizedOptionsModule As Boolean
    Private mbAuthorizedOptionsModule2 As Boolean
    Private mbAuthorizedDalrizaInternal As Boolean
    Private mbAuthorizedPairTrader As Boolean
    Private mbAuthorizedDynamicTarget As Boolean
    Private mbAuthorizedTradeOnAdvancedChartTypes As Boolean
    Private mbAuthorizedTradeScope As Boolean
    Private mbAuthorizedTradeProcessorClient As Boolean
    Private mbAuthorizedTradeProcessorServer As Boolean
    Private mbAuthorizedTradeThrottle As Boolean
    Private mbAuthorizedRecurring As Boolean
    ''' <summary>
    ''' Indexed by library ID. Initialize resets it to one element with index 0 set True, and
    ''' InitializeSystem grows it with ReDim Preserve to fit each ID. Slots for IDs that are never
    ''' checked, such as 1 to 199 and 216 after Initialize, stay False.
    ''' </summary>
    Private mabSystemAuthorized() As Boolean
    Private mbInitialized As Boolean

    ''' <summary>
    ''' Raised by SystemsAuthorization just before that one library is re-checked; sName is the
    ''' library's Name, or "Unknown" when no library object was passed.
    ''' </summary>
    Public Event UpdateSystemsAuthorization(ByVal nLibraryID As Integer, ByVal sSysFile As String, ByVal sName As String)
    ''' <summary>
    ''' Raised by InitializeSystem once per library check; nClassID carries the library ID, so one
    ''' handler can serve every system.
    ''' </summary>
    Public Event AuthorizeSystem(ByRef abKey() As Byte, ByVal nClassID As Integer, ByVal oSecurityDescriptor As VTUtility80.CSecurityDescriptor)
    ''' <summary>
    ''' Each Authorize event from here down is raised from one place only, either a block in
    ''' Initialize or one InitializeNSP method. Each call passes a freshly randomized key and a new
    ''' descriptor built from that key, and the stored flag is whatever Authorized() reports once
    ''' all handlers return.
    ''' </summary>
    Public Event AuthorizeARM2Stocks(ByRef abKey() As Byte, ByVal oSecurityDescriptor As VTUtility80.CSecurityDescriptor)
    Public Event AuthorizeARM2Futures(ByRef abKey() As Byte, ByVal oSecurityDescriptor As VTUtility80.CSecurityDescriptor)
    Public Event AuthorizeARM2Funds(ByRef abKey() As Byte, ByVal oSecurityDescriptor As VTUtility80.CSecurityDescriptor)
    Public Event AuthorizeARM3Stocks(ByRef abKey() As Byte, ByVal oSecurityDescriptor As VTUtility80.CSecurityDescriptor)
    Public Event AuthorizeARM3Futures(ByRef abKey() As Byte, ByVal oSecurityDescriptor As VTUtility80.CSecurityDescriptor)
    Public Event AuthorizeARM3Funds(ByRef abKey() As Byte, ByVal oSecurityDescriptor As VTUtility80.CSecurityDescriptor)
    Public Event AuthorizeARM4Stocks(ByRef abKey() As Byte, ByVal oSecurityDescriptor As VTUtility80.CSecurityDescriptor)
    Public Event AuthorizeARM4Futures(ByRef abKey() As Byte, ByVal oSecurityDescriptor As VTUtility80.CSecurityDescriptor)
    Public Event AuthorizeARM4Funds(ByRef abKey() As Byte, ByVal oSecurityDescriptor As VTUtility80.CSecurityDescriptor)
    Public Event AuthorizeBrokerage(ByRef abKey() As Byte, ByVal oSecurityDescriptor As VTUtility80.CSecurityDescriptor)
    Public Event AuthorizeCPRM3(ByRef abKey() As Byte, ByVal oSecurityDescriptor As VTUtility80.CSecurityDescriptor)
    Public Event AuthorizeCPRM4(ByRef abKey() As Byte, ByVal oSecurityDescriptor As VTUtility80.CSecurityDescriptor)
    Public Event AuthorizeDynamicTarget(ByRef abKey() As Byte, ByVal oSecurityDescriptor As VTUtility80.CSecurityDescriptor)
    Public Event AuthorizeEliteTrader(ByRef abKey() As Byte, ByVal oSecurityDescriptor As VTUtility80.CSecurityDescriptor)
    Public Event AuthorizeFOLIOfn(ByRef abKey() As Byte, ByVal oSecurityDescriptor As VTUtility80.CSecurityDescriptor)
    Public Event AuthorizeFulcrum(ByRef abKey() As Byte, ByVal oSecurityDescriptor As VTUtility80.CSecurityDescriptor)
    Public Event AuthorizeFulcrumBlock(ByRef abKey() As Byte, ByVal oSecurityDescriptor As VTUtility80.CSecurityDescriptor)
    Public Event AuthorizeFutures(ByRef abKey() As Byte, ByVal oSecurityDescriptor As VTUtility80.CSecurityDescriptor)
    Public Event AuthorizeFuturesTradeCalculator(ByRef abKey() As Byte, ByVal oSecurityDescriptor As VTUtility80.CSecurityDescriptor)
    Public Event AuthorizeGroupTrader(ByRef abKey() As Byte, ByVal oSecurityDescriptor As VTUtility80.CSecurityDescriptor)
    Public Event AuthorizeGroupTrader3(ByRef abKey() As Byte, ByVal oSecurityDescriptor As VTUtility80.CSecurityDescriptor)
    Public Event AuthorizeGXTrader(ByRef abKey() As Byte, ByVal oSecurityDescriptor As VTUtility80.CSecurityDescriptor)
    Public Event AuthorizeHotStrategyFinder(ByRef abKey() As Byte, ByVal oSecurityDescriptor As VTUtility80.CSecurityDescriptor)
    Public Event AuthorizeMoneyZone(ByRef abKey() As Byte, ByVal oSecurityDescriptor As VTUtility80.CSecurityDescriptor)
    Public Event AuthorizeMoneyZone2(ByRef abKey() As Byte, ByVal oSecurityDescriptor As VTUtility80.CSecurityDescriptor)
    Public Event AuthorizeDalrizaInternal(ByRef abKey() As Byte, ByVal oSecurityDescriptor As VTUtility80.CSecurityDescriptor)
    Public Event AuthorizeNSP31(ByRef abKey() As Byte, ByVal oSecurityDescriptor As VTUtility80.CSecurityDescriptor)
    Public Event AuthorizeNSP33(ByRef abKey() As Byte, ByVal oSecurityDescriptor As VTUtility80.CSecurityDescriptor)
    Public Event AuthorizeNSP35(ByRef abKey() As Byte, ByVal oSecurityDescriptor As VTUtility80.CSecurityDescriptor)
    Public Event AuthorizeNSP41(ByRef abKey() As Byte, ByVal oSecurityDescriptor As VTUtility80.CSecurityDescriptor)
    Public Event AuthorizeOptionsModule(ByRef abKey() As Byte, ByVal oSecurityDescriptor As VTUtility80.CSecurityDescriptor)
    Public Event AuthorizeOptionsModule2(ByRef abKey() As Byte, ByVal oSecurityDescriptor As VTUtility80.CSecurityDescriptor)
    Public Event AuthorizePairTrader(ByRef abKey() As Byte, ByVal oSecurityDescriptor As VTUtility80.CSecurityDescriptor)
    Public Event AuthorizePatternRecognition(ByRef abKey() As Byte, ByVal oSecurityDescriptor As VTUtility80.CSecurityDescriptor)
    Public Event AuthorizePRO(ByRef abKey() As Byte, ByVal oSecurityDescriptor As VTUtility80.CSecurityDescriptor)
    Public Event AuthorizeRecurring(ByRef abKey() As Byte, ByVal oSecurityDescriptor As VTUtility80.CSecurityDescriptor)
    Public Event AuthorizeRT(ByRef abKey() As Byte, ByVal oSecurityDescriptor As VTUtility80.CSecurityDescriptor)
    Public Event AuthorizeSeasonality(ByRef abKey() As Byte, ByVal oSecurityDescriptor As VTUtility80.CSecurityDescriptor)
    Public Event AuthorizeStrategyBuilder(ByRef abKey() As Byte, ByVal oSecurityDescriptor As VTUtility80.CSecurityDescriptor)
    Public Event AuthorizeTradeAdvancedChartTypes(ByRef abKey() As Byte, ByVal oSecurityDescriptor As VTUtility80.CSecurityDescriptor)
    Public Event AuthorizeTradeScope(ByRef abKey() As Byte, ByVal oSecurityDescriptor As VTUtility80.CSecurityDescriptor)
    Public Event AuthorizeTradeProcessorClient(ByRef abKey() As Byte, ByVal oSecurityDescriptor As VTUtility80.CSecurityDescriptor)
    Public Event AuthorizeTradeProcessorServer(ByRef abKey() As Byte, ByVal oSecurityDescriptor As VTUtility80.CSecurityDescriptor)
    Public Event AuthorizeTradeThrottle(ByRef abKey() As Byte, ByVal oSecurityDescriptor As VTUtility80.CSecurityDescriptor)
    Public Event AuthorizeXPress(ByRef abKey() As Byte, ByVal oSecurityDescriptor As VTUtility80.CSecurityDescriptor)

    ''' <summary>
    ''' Runs every licence check in a fixed order and must be called before any query or
    ''' AuthorizedSystem; until then the flags read False and the system array is Nothing. Calling
    ''' it again shrinks the system array back to one element and repeats every check with new keys.
    ''' </summary>
    Public Sub Initialize()

        ' One key buffer with indices 0 to 127 is refilled in place before each check, so each
        ' descriptor in this method is built from a different random key.
        Dim abKey(127) As Byte
        Dim nIndex As Integer
        Dim oSecurityDescriptor As VTUtility80.CSecurityDescriptor

        ' Resetting to a single element discards system results from any earlier run; index 0 is
        ' set True directly, so AuthorizedSystem(0) answers True without raising an event.
        ReDim mabSystemAuthorized(0)
        mabSystemAuthorized(0) = True

        'Initialize all System credentials
        InitializeSystem(200) 'CHART1000B
        ' The call above for 200 grows the array from 1 to 201 elements, and each call in this
        ' list adds one more, so after 238 the array holds indices 0 to 238.
        InitializeSystem(201) 'CHART1100B
        InitializeSystem(202) 'CHART1200B
        InitializeSystem(203) 'CHART1300B
        InitializeSystem(204) 'CHART1500B
        InitializeSystem(205) 'CHART1600B
        InitializeSystem(206) 'CHART1700B
        InitializeSystem(207) 'CHART1800B
        InitializeSystem(208) 'CHART1900B
        InitializeSystem(209) 'CHART2000B
        InitializeSystem(210) 'CHART2100B
        InitializeSystem(211) 'CHART2200B
        InitializeSystem(212) 'CHART2300B
        InitializeSystem(213) 'CHART2400B
        InitializeSystem(214) 'CHART2500B
        ' For 215, InitializeSystem also runs InitializeNSP31, and it does the same with
        ' InitializeNSP33, InitializeNSP35 and InitializeNSP41 for 220, 225 and 230. So those four
        ' NSP checks first happen inside this list.
        InitializeSystem(215) 'CPRM2000B
        ' No call is made for 216, so its slot is created as False when 217 grows the array.
        ' AuthorizedSystem(216) stays False unless SystemsAuthorization later checks that ID.
        InitializeSystem(217) 'BROKERAGE1000B
        InitializeSystem(218) 'BROKERAGE1100B
        InitializeSystem(219) 'BROKERAGE1200B
        InitializeSystem(220) 'BROKERAGE1300B
        InitializeSystem(221) 'BROKERAGE1400B
        InitializeSystem(222) 'BROKERAGE1500B
        InitializeSystem(223) 'BROKERAGE1600B
        InitializeSystem(224) 'BROKERAGE1700B
        InitializeSystem(225) 'BROKERAGE1800B
        InitializeSystem(226) 'BROKERAGE1900B
        InitializeSystem(227) 'BROKERAGE2000B
        InitializeSystem(228) 'BROKERAGE2100B
        InitializeSystem(229) 'BROKERAGE2200B
        InitializeSystem(230) 'BROKERAGE2300B
        InitializeSystem(231) 'BROKERAGE2400B
        InitializeSystem(232) 'BROKERAGE2500B
        InitializeSystem(233) 'BROKERAGE2600B
        InitializeSystem(234) 'BROKERAGE2700B
        InitializeSystem(235) 'BROKERAGE2800B
        InitializeSystem(236) 'BROKERAGE2900B
        InitializeSystem(237) 'BROKERAGE3000B
        InitializeSystem(238) 'BROKERAGE3100B

        'Initialize some methods in the Security that use Runtime protection
        For nIndex = 0 To (abKey.Length - 1) : abKey(nIndex) = CByte(CSng(255 * Rnd())) : Next
        ' Each byte comes from CByte(CSng(255 * Rnd())). Rnd lies in [0, 1), so the product lies
        ' in [0, 255) and CByte rounds it to a whole value from 0 to 255. For example, Rnd 0.5
        ' gives 127.5, which rounds to the even 128.
        oSecurityDescriptor = New VTUtility80.CSecurityDescriptor(abKey)
        ' The descriptor is created before the event, so handlers receive it already bound to the
        ' current key. Because abKey is passed ByRef, a handler may replace the array; the next
        ' fill loop follows that replacement because it is sized by abKey.Length. This
        ' StrategyBuilder flag feeds both AuthorizedEditFlowchart and
        ' AuthorizedRunAdvancedStrategies.
        RaiseEvent AuthorizeStrategyBuilder(abKey, oSecurityDescriptor)
        mbAuthorizedStrategyBuilder = oSecurityDescriptor.Authorized()

        For nIndex = 0 To (abKey.Length - 1) : abKey(nIndex) = CByte(CSng(255 * Rnd())) : Next
        oSecurityDescriptor = New VTUtility80.CSecurityDescriptor(abKey)
        RaiseEvent AuthorizePatternRecognition(abKey, oSecurityDescriptor)
        ' mbAuthorizedPatterns is filled from the AuthorizePatternRecognition event, whose name
        ' differs from the flag's, and is read only by AuthorizedPatterns.
        mbAuthorizedPatterns = oSecurityDescriptor.Authorized()

        For nIndex = 0 To (abKey.Length - 1) : abKey(nIndex) = CByte(CSng(255 * Rnd())) : Next
        oSecurityDescriptor = New VTUtility80.CSecurityDescriptor(abKey)
        RaiseEvent AuthorizeCPRM3(abKey, oSecurityDescriptor)
        ' The CPRM3 and CPRM4 flags are read only by their own queries; AuthorizedSystem does not
        ' combine them with any library result.
        mbAuthorizedCPRM3 = oSecurityDescriptor.Authorized()

        For nIndex = 0 To (abKey.Length - 1) : abKey(nIndex) = CByte(CSng(255 * Rnd())) : Next
        oSecurityDescriptor = New VTUtility80.CSecurityDescriptor(abKey)
        RaiseEvent AuthorizeCPRM4(abKey, oSecurityDescriptor)
        mbAuthorizedCPRM4 = oSecurityDescriptor.Authorized()

        For nIndex = 0 To (abKey.Length - 1) : abKey(nIndex) = CByte(CSng(255 * Rnd())) : Next
        oSecurityDescriptor = New VTUtility80.CSecurityDescriptor(abKey)
        ' The six ARM2, ARM3 and ARM4 flags checked from here are also combined by
        ' AuthorizedSystem for IDs 199 and 208. AuthorizedRunAdvancedStrategies uses only the ARM3
        ' and ARM4 ones, and AuthorizedARM2, AuthorizedARM3 and AuthorizedARM4 pick among them by
        ' symbol type.
        RaiseEvent AuthorizeARM2Stocks(abKey, oSecurityDescriptor)
        mbAuthorizedARM2Stocks = oSecurityDescriptor.Authorized()

        For nIndex = 0 To (abKey.Length - 1) : abKey(nIndex) = CByte(CSng(255 * Rnd())) : Next
        oSecurityDescriptor = New VTUtility80.CSecurityDescriptor(abKey)
        RaiseEvent AuthorizeARM2Futures(abKey, oSecurityDescriptor)
        mbAuthorizedARM2Futures = oSecurityDescriptor.Authorized()

        For nIndex = 0 To (abKey.Length - 1) : abKey(nIndex) = CByte(CSng(255 * Rnd())) : Next
        oSecurityDescriptor = New VTUtility80.CSecurityDescriptor(abKey)
        RaiseEvent AuthorizeARM2Funds(abKey, oSecurityDescriptor)
        mbAuthorizedARM2Funds = oSecurityDescriptor.Authorized()

        For nIndex = 0 To (abKey.Length - 1) : abKey(nIndex) = CByte(CSng(255 * Rnd())) : Next
        oSecurityDescriptor = New VTUtility80.CSecurityDescriptor(abKey)
        RaiseEvent AuthorizeARM3Stocks(abKey, oSecurityDescriptor)
        mbAuthorizedARM3Stocks = oSecurityDescriptor.Authorized()

        For nIndex = 0 To (abKey.Length - 1) : abKey(nIndex) = CByte(CSng(255 * Rnd())) : Next
        oSecurityDescriptor = New VTUtility80.CSecurityDescriptor(abKey)
        RaiseEvent AuthorizeARM3Futures(abKey, oSecurityDescriptor)
        mbAuthorizedARM3Futures = oSecurityDescriptor.Authorized()

        For nIndex = 0 To (abKey.Length - 1) : abKey(nIndex) = CByte(CSng(255 * Rnd())) : Next
        oSecurityDescriptor = New VTUtility80.CSecurityDescriptor(abKey)
        RaiseEvent AuthorizeARM3Funds(abKey, oSecurityDescriptor)
        mbAuthorizedARM3Funds = oSecurityDescriptor.Authorized()

        For nIndex = 0 To (abKey.Length - 1) : abKey(nIndex) = CByte(CSng(255 * Rnd())) : Next
        oSecurityDescriptor = New VTUtility80.CSecurityDescriptor(abKey)
        RaiseEvent AuthorizeARM4Stocks(abKey, oSecurityDescriptor)
        mbAuthorizedARM4Stocks = oSecurityDescriptor.Authorized()

        For nIndex = 0 To (abKey.Length - 1) : abKey(nIndex) = CByte(CSng(255 * Rnd())) : Next
        oSecurityDescriptor = New VTUtility80.CSecurityDescriptor(abKey)
        RaiseEvent AuthorizeARM4Futures(abKey, oSecurityDescriptor)
        mbAuthorizedARM4Futures = oSecurityDescriptor.Authorized()

        For nIndex = 0 To (abKey.Length - 1) : abKey(nIndex) = CByte(CSng(255 * Rnd())) : Next
        oSecurityDescriptor = New VTUtility80.CSecurityDescriptor(abKey)
        RaiseEvent AuthorizeARM4Funds(abKey, oSecurityDescriptor)
        mbAuthorizedARM4Funds = oSecurityDescriptor.Authorized()

        For nIndex = 0 To (abKey.Length - 1) : abKey(nIndex) = CByte(CSng(255 * Rnd())) : Next
        oSecurityDescriptor = New VTUtility80.CSecurityDescriptor(abKey)
        RaiseEvent AuthorizeXPress(abKey, oSecurityDescriptor)
        ' The XPress result is stored in mbOTXpress and read by OTXpress(); it is the only check
        ' whose flag does not follow the mbAuthorized naming.
        mbOTXpress = oSecurityDescriptor.Authorized()

        For nIndex = 0 To (abKey.Length - 1) : abKey(nIndex) = CByte(CSng(255 * Rnd())) : Next
        oSecurityDescriptor = New VTUtility80.CSecurityDescriptor(abKey)
        RaiseEvent AuthorizeFutures(abKey, oSecurityDescriptor)
        ' The Futures flag is also required by AuthorizedProfile whenever the profile type is
        ' Futures.
        mbAuthorizedFutures = oSecurityDescriptor.Authorized()

        For nIndex = 0 To (abKey.Length - 1) : abKey(nIndex) = CByte(CSng(255 * Rnd())) : Next
        oSecurityDescriptor = New VTUtility80.CSecurityDescriptor(abKey)
        ' The RT flag also sets the RealTime property and gates the ETF and SPT modes in
        ' AuthorizedProfile. A False here therefore makes RealTime report end of day and refuses
        ' those two profile modes.
        RaiseEvent AuthorizeRT(abKey, oSecurityDescriptor)
        mbAuthorizedRT = oSecurityDescriptor.Authorized()

        For nIndex = 0 To (abKey.Length - 1) : abKey(nIndex) = CByte(CSng(255 * Rnd())) : Next
        oSecurityDescriptor = New VTUtility80.CSecurityDescriptor(abKey)
        RaiseEvent AuthorizePRO(abKey, oSecurityDescriptor)
        mbAuthorizedPRO = oSecurityDescriptor.Authorized()

        For nIndex = 0 To (abKey.Length - 1) : abKey(nIndex) = CByte(CSng(255 * Rnd())) : Next
        oSecurityDescriptor = New VTUtility80.CSecurityDescriptor(abKey)
        RaiseEvent AuthorizeGXTrader(abKey, oSecurityDescriptor)
        mbAuthorizedGXTrader = oSecurityDescriptor.Authorized()

        For nIndex = 0 To (abKey.Length - 1) : abKey(nIndex) = CByte(CSng(255 * Rnd())) : Next
        oSecurityDescriptor = New VTUtility80.CSecurityDescriptor(abKey)
        RaiseEvent AuthorizeGroupTrader(abKey, oSecurityDescriptor)
        mbAuthorizedGroupTrader = oSecurityDescriptor.Authorized()

        For nIndex = 0 To (abKey.Length - 1) : abKey(nIndex) = CByte(CSng(255 * Rnd())) : Next
        oSecurityDescriptor = New VTUtility80.CSecurityDescriptor(abKey)
        RaiseEvent AuthorizeGroupTrader3(abKey, oSecurityDescriptor)
        mbAuthorizedGroupTrader3 = oSecurityDescriptor.Authorized()

        For nIndex = 0 To (abKey.Length - 1) : abKey(nIndex) = CByte(CSng(255 * Rnd())) : Next
        oSecurityDescriptor = New VTUtility80.CSecurityDescriptor(abKey)
        RaiseEvent AuthorizeBrokerage(abKey, oSecurityDescriptor)
        ' The Brokerage flag is stored like the others and read only through AuthorizedBrokerage.
        mbAuthorizedBrokerage = oSecurityDescriptor.Authorized()

        For nIndex = 0 To (abKey.Length - 1) : abKey(nIndex) = CByte(CSng(255 * Rnd())) : Next
        oSecurityDescriptor = New VTUtility80.CSecurityDescriptor(abKey)
        RaiseEvent AuthorizeFuturesTradeCalculator(abKey, oSecurityDescriptor)
        mbAuthorizedFuturesTradeCalculator = oSecurityDescriptor.Authorized()

        For nIndex = 0 To (abKey.Length - 1) : abKey(nIndex) = CByte(CSng(255 * Rnd())) : Next
        oSecurityDescriptor = New VTUtility80.CSecurityDescriptor(abKey)
        RaiseEvent AuthorizeTradeScope(abKey, oSecurityDescriptor)
        mbAuthorizedTradeScope = oSecurityDescriptor.Authorized()

        For nIndex = 0 To (abKey.Length - 1) : abKey(nIndex) = CByte(CSng(255 * Rnd())) : Next
        oSecurityDescriptor = New VTUtility80.CSecurityDescriptor(abKey)
        RaiseEvent AuthorizeTradeAdvancedChartTypes(abKey, oSecurityDescriptor)
        ' The AuthorizeTradeAdvancedChartTypes event feeds mbAuthorizedTradeOnAdvancedChartTypes;
        ' the event and the flag differ in name, so search for both when tracing it.
        mbAuthorizedTradeOnAdvancedChartTypes = oSecurityDescriptor.Authorized()

        For nIndex = 0 To (abKey.Length - 1) : abKey(nIndex) = CByte(CSng(255 * Rnd())) : Next
        oSecurityDescriptor = New VTUtility80.CSecurityDescriptor(abKey)
        RaiseEvent AuthorizeTradeProcessorClient(abKey, oSecurityDescriptor)
        mbAuthorizedTradeProcessorClient = oSecurityDescriptor.Authorized()

        For nIndex = 0 To (abKey.Length - 1) : abKey(nIndex) = CByte(CSng(255 * Rnd())) : Next
        oSecurityDescriptor = New VTUtility80.CSecurityDescriptor(abKey)
        RaiseEvent AuthorizeTradeProcessorServer(abKey, oSecurityDescriptor)
        mbAuthorizedTradeProcessorServer = oSecurityDescriptor.Authorized()

        For nIndex = 0 To (abKey.Length - 1) : abKey(nIndex) = CByte(CSng(255 * Rnd())) : Next
        oSecurityDescriptor = New VTUtility80.CSecurityDescriptor(abKey)
        RaiseEvent AuthorizeEliteTrader(abKey, oSecurityDescriptor)
        mbAuthorizedEliteTrader = oSecurityDescriptor.Authorized()

        For nIndex = 0 To (abKey.Length - 1) : abKey(nIndex) = CByte(CSng(255 * Rnd())) : Next
        oSecurityDescriptor = New VTUtility80.CSecurityDescriptor(abKey)
        RaiseEvent AuthorizeFOLIOfn(abKey, oSecurityDescriptor)
        mbAuthorizedFOLIOfn = oSecurityDescriptor.Authorized()

        For nIndex = 0 To (abKey.Length - 1) : abKey(nIndex) = CByte(CSng(255 * Rnd())) : Next
        oSecurityDescriptor = New VTUtility80.CSecurityDescriptor(abKey)
        RaiseEvent AuthorizeFulcrum(abKey, oSecurityDescriptor)
        mbAuthorizedFulcrum = oSecurityDescriptor.Authorized()

        For nIndex = 0 To (abKey.Length - 1) : abKey(nIndex) = CByte(CSng(255 * Rnd())) : Next
        oSecurityDescriptor = New VTUtility80.CSecurityDescriptor(abKey)
        RaiseEvent AuthorizeFulcrumBlock(abKey, oSecurityDescriptor)
        mbAuthorizedFulcrumBlock = oSecurityDescriptor.Authorized()

        ' These four calls come after the system list, so each NSP event is raised a second time
        ' with new keys. Their results replace the values set when IDs 215, 220, 225 and 230 were
        ' initialized above.
        InitializeNSP31()
        InitializeNSP33()
        InitializeNSP35()
        InitializeNSP41()

        For nIndex = 0 To (abKey.Length - 1) : abKey(nIndex) = CByte(CSng(255 * Rnd())) : Next
        oSecurityDescriptor = New VTUtility80.CSecurityDescriptor(abKey)
        RaiseEvent AuthorizeHotStrategyFinder(abKey, oSecurityDescriptor)
        mbAuthorizedHotStrategyFinder = oSecurityDescriptor.Authorized()

        For nIndex = 0 To (abKey.Length - 1) : abKey(nIndex) = CByte(CSng(255 * Rnd())) : Next
        oSecurityDescriptor = New VTUtility80.CSecurityDescriptor(abKey)
        RaiseEvent AuthorizeSeasonality(abKey, oSecurityDescriptor)
        mbAuthorizedSeasonality = oSecurityDescriptor.Authorized()

        For nIndex = 0 To (abKey.Length - 1) : abKey(nIndex) = CByte(CSng(255 * Rnd())) : Next
        oSecurityDescriptor = New VTUtility80.CSecurityDescriptor(abKey)
        RaiseEvent AuthorizeMoneyZone(abKey, oSecurityDescriptor)
        mbAuthorizedMoneyZone = oSecurityDescriptor.Authorized()

        For nIndex = 0 To (abKey.Length - 1) : abKey(nIndex) = CByte(CSng(255 * Rnd())) : Next
        oSecurityDescriptor = New VTUtility80.CSecurityDescriptor(abKey)
        RaiseEvent AuthorizeMoneyZone2(abKey, oSecurityDescriptor)
        mbAuthorizedMoneyZone2 = oSecurityDescriptor.Authorized()

        For nIndex = 0 To (abKey.Length - 1) : abKey(nIndex) = CByte(CSng(255 * Rnd())) : Next
        oSecurityDescriptor = New VTUtility80.CSecurityDescriptor(abKey)
        RaiseEvent AuthorizeOptionsModule(abKey, oSecurityDescriptor)
        mbAuthorizedOptionsModule = oSecurityDescriptor.Authorized()

        For nIndex = 0 To (abKey.Length - 1) : abKey(nIndex) = CByte(CSng(255 * Rnd())) : Next
        oSecurityDescriptor = New VTUtility80.CSecurityDescriptor(abKey)
        RaiseEvent AuthorizeOptionsModule2(abKey, oSecurityDescriptor)
        mbAuthorizedOptionsModule2 = oSecurityDescriptor.Authorized()

        For nIndex = 0 To (abKey.Length - 1) : abKey(nIndex) = CByte(CSng(255 * Rnd())) : Next
        oSecurityDescriptor = New VTUtility80.CSecurityDescriptor(abKey)
        RaiseEvent AuthorizeDalrizaInternal(abKey, oSecurityDescriptor)
        mbAuthorizedDalrizaInternal = oSecurityDescriptor.Authorized()

        For nIndex = 0 To (abKey.Length - 1) : abKey(nIndex) = CByte(CSng(255 * Rnd())) : Next
        oSecurityDescriptor = New VTUtility80.CSecurityDescriptor(abKey)
        RaiseEvent AuthorizePairTrader(abKey, oSecurityDescriptor)
        mbAuthorizedPairTrader = oSecurityDescriptor.Authorized()

        For nIndex = 0 To (abKey.Length - 1) : abKey(nIndex) = CByte(CSng(255 * Rnd())) : Next
        oSecurityDescriptor = New VTUtility80.CSecurityDescriptor(abKey)
        RaiseEvent AuthorizeDynamicTarget(abKey, oSecurityDescriptor)
        mbAuthorizedDynamicTarget = oSecurityDescriptor.Authorized()

        For nIndex = 0 To (abKey.Length - 1) : abKey(nIndex) = CByte(CSng(255 * Rnd())) : Next
        oSecurityDescriptor = New VTUtility80.CSecurityDescriptor(abKey)
        RaiseEvent AuthorizeTradeThrottle(abKey, oSecurityDescriptor)
        mbAuthorizedTradeThrottle = oSecurityDescriptor.Authorized()

        For nIndex = 0 To (abKey.Length - 1) : abKey(nIndex) = CByte(CSng(255 * Rnd())) : Next
        oSecurityDescriptor = New VTUtility80.CSecurityDescriptor(abKey)
        RaiseEvent AuthorizeRecurring(abKey, oSecurityDescriptor)
        mbAuthorizedRecurring = oSecurityDescriptor.Authorized()

        ' Reached only after every check above has stored its flag. If a handler throws, this
        ' stays False on a first run, and the flags after the failing check keep their previous
        ' values.
        mbInitialized = True

    End Sub

    ''' <summary>
    ''' Keeps one NSP check in its own method so both Initialize and InitializeSystem (for ID 215)
    ''' can repeat it. It allocates its own 128-byte key rather than sharing the caller's buffer,
    ''' and each call overwrites the flag with the newest result.
    ''' </summary>
    Private Sub InitializeNSP31()

        Dim abKey(127) As Byte
        Dim nIndex As Integer
        Dim oSecurityDescriptor As VTUtility80.CSecurityDescriptor

        'Initialize some methods in the Security that use Runtime protection
        For nIndex = 0 To (abKey.Length - 1) : abKey(nIndex) = CByte(CSng(255 * Rnd())) : Next
        oSecurityDescriptor = New VTUtility80.CSecurityDescriptor(abKey)
        RaiseEvent AuthorizeNSP31(abKey, oSecurityDescriptor)
        mbAuthorizedNSP31 = oSecurityDescriptor.Authorized()

    End Sub

    ''' <summary>
    ''' Same pattern as InitializeNSP31, for the NSP33 flag; InitializeSystem repeats it for ID 220.
    ''' </summary>
    Private Sub InitializeNSP33()

        Dim abKey(127) As Byte
        Dim nIndex As Integer
        Dim oSecurityDescriptor As VTUtility80.CSecurityDescriptor

        'Initialize some methods in the Security that use Runtime protection
        For nIndex = 0 To (abKey.Length - 1) : abKey(nIndex) = CByte(CSng(255 * Rnd())) : Next
        oSecurityDescriptor = New VTUtility80.CSecurityDescriptor(abKey)
        RaiseEvent AuthorizeNSP33(abKey, oSecurityDescriptor)
        mbAuthorizedNSP33 = oSecurityDescriptor.Authorized()

    End Sub

    ''' <summary>
    ''' Same pattern, for the NSP35 flag; InitializeSystem repeats it for ID 225.
    ''' </summary>
    Private Sub InitializeNSP35()

        Dim abKey(127) As Byte
        Dim nIndex As Integer
        Dim oSecurityDescriptor As VTUtility80.CSecurityDescriptor

        'Initialize some methods in the Security that use Runtime protection
        For nIndex = 0 To (abKey.Length - 1) : abKey(nIndex) = CByte(CSng(255 * Rnd())) : Next
        oSecurityDescriptor = New VTUtility80.CSecurityDescriptor(abKey)
        RaiseEvent AuthorizeNSP35(abKey, oSecurityDescriptor)
        mbAuthorizedNSP35 = oSecurityDescriptor.Authorized()

    End Sub

    ''' <summary>
    ''' Same pattern, for the NSP41 flag; InitializeSystem repeats it for ID 230.
    ''' </summary>
    Private Sub InitializeNSP41()

        Dim abKey(127) As Byte
        Dim nIndex As Integer
        Dim oSecurityDescriptor As VTUtility80.CSecurityDescriptor

        'Initialize some methods in the Security that use Runtime protection
        For nIndex = 0 To (abKey.Length - 1) : abKey(nIndex) = CByte(CSng(255 * Rnd())) : Next
        oSecurityDescriptor = New VTUtility80.CSecurityDescriptor(abKey)
        RaiseEvent AuthorizeNSP41(abKey, oSecurityDescriptor)
        mbAuthorizedNSP41 = oSecurityDescriptor.Authorized()

    End Sub

    ''' <summary>
    ''' Called when a compiled system file did not unlock. It raises UpdateSystemsAuthorization so
    ''' listeners can react, then re-checks only that library ID and leaves every other flag as it
    ''' was. An ID beyond the current array grows the array through InitializeSystem, so later
    ''' AuthorizedSystem calls for it no longer go out of range.
    ''' </summary>
    Public Sub SystemsAuthorization(ByVal oLibrary As VTBase80.CLibraryBase, ByVal nLibraryID As Integer, ByVal sSysFile As String)

        Dim sName As String

        ' A missing library object still lets the event fire, with "Unknown" standing in for the
        ' library name.
        If (oLibrary Is Nothing) Then
            sName = "Unknown"
        Else
            sName = oLibrary.Name
        End If

        'Raise event to indicate that a compiled system file failed to unlock
        'for this Brokerage Engine
        RaiseEvent UpdateSystemsAuthorization(nLibraryID, sSysFile, sName)

        'Reinitialize only the single system - whether a system was removed or just authorized incorrectly
        InitializeSystem(nLibraryID)

    End Sub

    ''' <summary>
    ''' Checks one library ID and stores the result at mabSystemAuthorized(nLibraryID). Initialize
    ''' must have created the array first, because reading Length on Nothing fails.
    ''' </summary>
    Private Sub InitializeSystem(ByVal nLibraryID As Integer)

        Dim abKey(127) As Byte
        Dim nIndex As Integer
        Dim oSecurityDescriptor As VTUtility80.CSecurityDescriptor

        ' Grows the array so the ID becomes a valid index while keeping existing values. For
        ' example, with Length 201 and ID 225, ReDim Preserve makes indices 0 to 225 and adds
        ' False slots for 201 to 224 until they are checked. A negative ID skips this growth, and
        ' the store below then throws IndexOutOfRangeException.
        If (nLibraryID >= mabSystemAuthorized.Length) Then
            ReDim Preserve mabSystemAuthorized(nLibraryID)
        End If

        'Initialize the System
        For nIndex = 0 To (abKey.Length - 1) : abKey(nIndex) = CByte(CSng(255 * Rnd())) : Next
        oSecurityDescriptor = New VTUtility80.CSecurityDescriptor(abKey)
        RaiseEvent AuthorizeSystem(abKey, nLibraryID, oSecurityDescriptor)
        ' For IDs 215, 220, 225 and 230, this stored value is not what AuthorizedSystem returns;
        ' it returns the NSP flag refreshed just below.
        mabSystemAuthorized(nLibraryID) = oSecurityDescriptor.Authorized()

        'Initialize some methods in the Security that use Runtime protection
        If (nLibraryID = 215) Then ' System 15 = CPRM2 = NSP3.10
            InitializeNSP31()
        ElseIf (nLibraryID = 220) Then
            InitializeNSP33()
        ElseIf (nLibraryID = 225) Then
            InitializeNSP35()
        ElseIf (nLibraryID = 230) Then
            InitializeNSP41()
        End If

    End Sub

    ''' <summary>
    ''' Reads key 1 of section KEYS_LNG from the INI file on each access, and a missing value gives
    ''' the default "0". IsNumeric guards CInt: "abc" returns 0, "12.6" passes and CInt rounds it to
    ''' 13, and "3000000000" passes IsNumeric but makes CInt throw OverflowException.
    ''' </summary>
    Public ReadOnly Property CustomerNumber() As Integer
        Get
            Dim sValue As String = VCheck.CIni.LoadStringFromIni(msPath, "KEYS_LNG", "1", "0")
            If IsNumeric(sValue) Then Return CInt(sValue)
            Return 0
        End Get
    End Property

    ''' <summary>
    ''' Reads key 2 of section KEYS_STR on each access and returns an empty string when the value is
    ''' absent; Company below reads key 1 of the same section the same way.
    ''' </summary>
    Public ReadOnly Property UserName() As String
        Get
            Return VCheck.CIni.LoadStringFromIni(msPath, "KEYS_STR", "2", "")
        End Get
    End Property

    Public ReadOnly Property Company() As String
        Get
            Return VCheck.CIni.LoadStringFromIni(msPath, "KEYS_STR", "1", "")
        End Get
    End Property

    ''' <summary>
    ''' Flowchart editing depends on the StrategyBuilder flag alone.
    ''' </summary>
    Public Function AuthorizedEditFlowchart() As Boolean
        Return (mbAuthorizedStrategyBuilder)
    End Function

    ''' <summary>
    ''' True when the StrategyBuilder flag or any of the six ARM3 and ARM4 flags is set; the ARM2
    ''' flags play no part. For example, a licence with only ARM4Funds still returns True.
    ''' </summary>
    Public Function AuthorizedRunAdvancedStrategies() As Boolean
        Return (mbAuthorizedStrategyBuilder Or _
                mbAuthorizedARM3Stocks Or mbAuthorizedARM3Futures Or mbAuthorizedARM3Funds Or _
                mbAuthorizedARM4Stocks Or mbAuthorizedARM4Futures Or mbAuthorizedARM4Funds) 'CPRM3/4 ARM3/4
    End Function

    Public Function AuthorizedPatterns() As Boolean
        Return (mbAuthorizedPatterns)
    End Function

    ''' <summary>
    ''' This query and the single-flag queries after it return a value stored during Initialize
    ''' without checking again. A change in licence state shows only after the check that sets that
    ''' flag runs again.
    ''' </summary>
    Public Function AuthorizedCPRM3() As Boolean
        Return (mbAuthorizedCPRM3)
    End Function

    Public Function AuthorizedCPRM4() As Boolean
        Return (mbAuthorizedCPRM4)
    End Function

    Public Function AuthorizedARM2Stocks() As Boolean
        Return (mbAuthorizedARM2Stocks)
    End Function

    Public Function AuthorizedARM2Futures() As Boolean
        Return (mbAuthorizedARM2Futures)
    End Function

    Public Function AuthorizedARM2Funds() As Boolean
        Return (mbAuthorizedARM2Funds)
    End Function

    Public Function AuthorizedARM3Stocks() As Boolean
        Return (mbAuthorizedARM3Stocks)
    End Function

    Public Function AuthorizedARM3Futures() As Boolean
        Return (mbAuthorizedARM3Futures)
    End Function

    Public Function AuthorizedARM3Funds() As Boolean
        Return (mbAuthorizedARM3Funds)
    End Function

    Public Function AuthorizedARM4Stocks() As Boolean
        Return (mbAuthorizedARM4Stocks)
    End Function

    Public Function AuthorizedARM4Futures() As Boolean
        Return (mbAuthorizedARM4Futures)
    End Function

    Public Function AuthorizedARM4Funds() As Boolean
        Return (mbAuthorizedARM4Funds)
    End Function

    ''' <summary>
    ''' Maps a symbol type to one of the three ARM2 flags. Spot uses the Funds flag; Futures, Index
    ''' and Cash use the Futures flag; Stocks, Funds2, Funds3 and the other listed types use the
    ''' Stocks flag. For example, Funds2 reads the Stocks flag, not the Funds flag, and any type not
    ''' listed returns False. The flags are read through goSecurity rather than through this
    ''' instance.
    ''' </summary>
    Public Function AuthorizedARM2(ByVal nSymbolType As VTBase80.enuSymbolType) As Boolean
        Select Case nSymbolType
            Case enuSymbolType.Stocks : Return (goSecurity.AuthorizedARM2Stocks())
            Case enuSymbolType.Funds2 : Return (goSecurity.AuthorizedARM2Stocks())
            Case enuSymbolType.Funds3 : Return (goSecurity.AuthorizedARM2Stocks())
            Case enuSymbolType.Spot : Return (goSecurity.AuthorizedARM2Funds())
            Case enuSymbolType.Futures : Return (goSecurity.AuthorizedARM2Futures())
            Case enuSymbolType.Index : Return (goSecurity.AuthorizedARM2Futures())
            Case enuSymbolType.Cash : Return (goSecurity.AuthorizedARM2Futures())

            Case enuSymbolType.ShortInterest : Return (goSecurity.AuthorizedARM2Stocks())
            Case enuSymbolType.Forex : Return (goSecurity.AuthorizedARM2Stocks())
            Case enuSymbolType.Currency : Return (goSecurity.AuthorizedARM2Stocks())
            Case enuSymbolType.Other : Return (goSecurity.AuthorizedARM2Stocks())
            Case enuSymbolType.Composite1 : Return (goSecurity.AuthorizedARM2Stocks())
            Case enuSymbolType.Composite2 : Return (goSecurity.AuthorizedARM2Stocks())

            Case Else : Return False
        End Select
    End Function

    ''' <summary>
    ''' Same symbol-type mapping as AuthorizedARM2, applied to the ARM3 flags: Spot reads
    ''' AuthorizedARM3Funds, Cash reads AuthorizedARM3Futures, and Forex reads AuthorizedARM3Stocks.
    ''' The flags are again read through goSecurity.
    ''' </summary>
    Public Function AuthorizedARM3(ByVal nSymbolType As VTBase80.enuSymbolType) As Boolean
        Select Case nSymbolType
            Case enuSymbolType.Stocks : Return (goSecurity.AuthorizedARM3Stocks())
            Case enuSymbolType.Funds2 : Return (goSecurity.AuthorizedARM3Stocks())
            Case enuSymbolType.Funds3 : Return (goSecurity.AuthorizedARM3Stocks())
            Case enuSymbolType.Spot : Return (goSecurity.AuthorizedARM3Funds())
            Case enuSymbolType.Futures : Return (goSecurity.AuthorizedARM3Futures())
            Case enuSymbolType.Index : Return (goSecurity.AuthorizedARM3Futures())
            Case enuSymbolType.Cash : Return (goSecurity.AuthorizedARM3Futures())
            Case enuSymbolType.ShortInterest : Return (goSecurity.AuthorizedARM3Stocks())
            Case enuSymbolType.Forex : Return (goSecurity.AuthorizedARM3Stocks())
            Case enuSymbolType.Currency : Return (goSecurity.AuthorizedARM3Stocks())
            Case enuSymbolType.Other : Return (goSecurity.AuthorizedARM3Stocks())
            Case enuSymbolType.Composite1 : Return (goSecurity.AuthorizedARM3Stocks())
            Case enuSymbolType.Composite2 : Return (goSecurity.AuthorizedARM3Stocks())
            Case Else : Return False
        End Select
    End Function

    ''' <summary>
    ''' Same mapping again for the ARM4 flags, also through goSecurity; an unlisted symbol type
    ''' returns False.
    ''' </summary>
    Public Function AuthorizedARM4(ByVal nSymbolType As VTBase80.enuSymbolType) As Boolean
        Select Case nSymbolType
            Case enuSymbolType.Stocks : Return (goSecurity.AuthorizedARM4Stocks())
            Case enuSymbolType.Funds2 : Return (goSecurity.AuthorizedARM4Stocks())
            Case enuSymbolType.Funds3 : Return (goSecurity.AuthorizedARM4Stocks())
            Case enuSymbolType.Spot : Return (goSecurity.AuthorizedARM4Funds())
            Case enuSymbolType.Futures : Return (goSecurity.AuthorizedARM4Futures())
            Case enuSymbolType.Index : Return (goSecurity.AuthorizedARM4Futures())
            Case enuSymbolType.Cash : Return (goSecurity.AuthorizedARM4Futures())

            Case enuSymbolType.ShortInterest : Return (goSecurity.AuthorizedARM4Stocks())
            Case enuSymbolType.Forex : Return (goSecurity.AuthorizedARM4Stocks())
            Case enuSymbolType.Currency : Return (goSecurity.AuthorizedARM4Stocks())
            Case enuSymbolType.Other : Return (goSecurity.AuthorizedARM4Stocks())
            Case enuSymbolType.Composite1 : Return (goSecurity.AuthorizedARM4Stocks())
            Case enuSymbolType.Composite2 : Return (goSecurity.AuthorizedARM4Stocks())

            Case Else : Return False
        End Select
    End Function

    ''' <summary>
    ''' Applies up to two requirements and returns True unless one of them fails. A Futures profile
    ''' type needs the Futures flag, and the ETF or SPT mode needs the RT flag. For example, type
    ''' Futures with mode EOD and Futures licensed returns True, while any type with mode SPT and RT
    ''' unlicensed returns False.
    ''' </summary>
    Public Function AuthorizedProfile(ByVal nProfileType As enuProfileType, ByVal nProfileMode As enuProfileMode) As Boolean

        If (nProfileType = enuProfileType.Futures) Then
            If (Not AuthorizedFutures()) Then Return (False)
        End If

        Select Case nProfileMode
            ' EOD adds no requirement, and neither does any mode not listed, so such profiles
            ' depend only on the Futures check above.
            Case enuProfileMode.EOD
            Case enuProfileMode.ETF : If (Not AuthorizedRT()) Then Return (False)
            Case enuProfileMode.SPT : If (Not AuthorizedRT()) Then Return (False)
        End Select

        Return (True)
    End Function

    Public Function AuthorizedFutures() As Boolean
        Return (mbAuthorizedFutures)
    End Function

    Public Function AuthorizedRT() As Boolean
        Return (mbAuthorizedRT)
    End Function

    ''' <summary>
    ''' The data source the licence allows: real time with the real-time module, end of day
    ''' without it.
    ''' </summary>
    Public ReadOnly Property RealTime() As VTUtility80.SenSourceIDs
        Get
            Return If(mbAuthorizedRT, VTUtility80.SenSourceIDs.enSourceRealTime, VTUtility80.SenSourceIDs.enSourceEndOfDay)
        End Get
    End Property

    Public Function AuthorizedPRO() As Boolean
        Return (mbAuthorizedPRO)
    End Function

    Public Function AuthorizedGXTrader() As Boolean
        Return (mbAuthorizedGXTrader)
    End Function

    Public Function AuthorizedGroupTrader() As Boolean
        Return (mbAuthorizedGroupTrader)
    End Function

    Public Function AuthorizedGroupTrader3() As Boolean
        Return (mbAuthorizedGroupTrader3)
    End Function

    Public Function AuthorizedBrokerage() As Boolean
        Return (mbAuthorizedBrokerage)
    End Function

    Public Function AuthorizedFuturesTradeCalculator() As Boolean
        Return (mbAuthorizedFuturesTradeCalculator)
    End Function

    Public Function AuthorizedTradeScope() As Boolean
        Return (mbAuthorizedTradeScope)
    End Function

    Public Function AuthorizedTradeOnAdvancedChartTypes() As Boolean
        Return (mbAuthorizedTradeOnAdvancedChartTypes)
    End Function

    Public Function AuthorizedTradeProcessorClient() As Boolean
        Return (mbAuthorizedTradeProcessorClient)
    End Function

    Public Function AuthorizedTradeProcessorServer() As Boolean
        Return (mbAuthorizedTradeProcessorServer)
    End Function

    Public Function AuthorizedEliteTrader() As Boolean
        Return (mbAuthorizedEliteTrader)
    End Function

    Public Function AuthorizedFOLIOfn() As Boolean
        Return (mbAuthorizedFOLIOfn)
    End Function

    Public Function AuthorizedFulcrum() As Boolean
        Return (mbAuthorizedFulcrum)
    End Function

    Public Function AuthorizedFulcrumBlock() As Boolean
        Return (mbAuthorizedFulcrumBlock)
    End Function

    Public Function AuthorizedNSP31() As Boolean
        Return (mbAuthorizedNSP31)
    End Function

    Public Function AuthorizedNSP33() As Boolean
        Return (mbAuthorizedNSP33)
    End Function

    Public Function AuthorizedNSP35() As Boolean
        Return (mbAuthorizedNSP35)
    End Function

    Public Function AuthorizedNSP41() As Boolean
        Return (mbAuthorizedNSP41)
    End Function

    Public Function AuthorizedHotStrategyFinder() As Boolean
        Return (mbAuthorizedHotStrategyFinder)
    End Function

    Public Function AuthorizedSeasonality() As Boolean
        Return (mbAuthorizedSeasonality)
    End Function

    Public Function AuthorizedMoneyZone() As Boolean
        Return (mbAuthorizedMoneyZone)
    End Function

    Public Function AuthorizedMoneyZone2() As Boolean
        Return (mbAuthorizedMoneyZone2)
    End Function

    Public Function AuthorizedOptionsModule() As Boolean
        Return (mbAuthorizedOptionsModule)
    End Function

    Public Function AuthorizedOptionsModule2() As Boolean
        Return (mbAuthorizedOptionsModule2)
    End Function

    Public Function AuthorizedDalrizaInternal() As Boolean
        Return (mbAuthorizedDalrizaInternal)
    End Function

    Public Function AuthorizedPairTrader() As Boolean
        Return (mbAuthorizedPairTrader)
    End Function

    Public Function AuthorizedDynamicTarget() As Boolean
        Return (mbAuthorizedDynamicTarget)
    End Function

    Public Function AuthorizedTradeThrottle() As Boolean
        Return (mbAuthorizedTradeThrottle)
    End Function

    Public Function AuthorizedRecurring() As Boolean
        Return (mbAuthorizedRecurring)
    End Function

    ''' <summary>
    ''' Reports the AuthorizeXPress result stored in mbOTXpress; like the other queries, it reads
    ''' False until Initialize has run.
    ''' </summary>
    Public Function OTXpress() As Boolean
        Return (mbOTXpress)
    End Function

    ''' <summary>
    ''' Returns the licence answer for a library ID. Most IDs read mabSystemAuthorized directly, but
    ''' 199, 208, 215, 220, 225 and 230 are answered from other flags. The default path needs the ID
    ''' inside the array built by Initialize and SystemsAuthorization; for example, 300 after a
    ''' plain Initialize (indices 0 to 238) throws IndexOutOfRangeException, as does any negative
    ''' ID.
    ''' </summary>
    Public Function AuthorizedSystem(nLibraryID As Integer) As Boolean

        ' For ID 199 the stored array slot is ignored: the result is True when any ARM2 flag is
        ' set, and this branch works even before the array exists.
        If (nLibraryID = 199) Then 'Combine ARM2 Systems
            Return (AuthorizedARM2Stocks() Or AuthorizedARM2Futures() Or _
                    AuthorizedARM2Funds())

        ElseIf (nLibraryID = 208) Then 'Combine CHART1900B with ARM3/ARM4 Systems
            ' ID 208 combines its own stored result with all six ARM3 and ARM4 flags, so either
            ' the library check or any one of those module licences unlocks it.
            Return (mabSystemAuthorized(nLibraryID) Or _
                    AuthorizedARM3Stocks() Or AuthorizedARM3Futures() Or AuthorizedARM3Funds() Or _
                    AuthorizedARM4Stocks() Or AuthorizedARM4Futures() Or AuthorizedARM4Funds())

        ElseIf (nLibraryID = 215) Then
            ' IDs 215, 220, 225 and 230 return the NSP31, NSP33, NSP35 and NSP41 flags
            ' respectively, and their stored array slots are ignored.
            Return (AuthorizedNSP31())

        ElseIf (nLibraryID = 220) Then
            Return (AuthorizedNSP33())

        ElseIf (nLibraryID = 225) Then
            Return (AuthorizedNSP35())

        ElseIf (nLibraryID = 230) Then
            Return (AuthorizedNSP41())

        Else 'Return Default System Authorization Result
            ' Every other ID returns its stored slot. That slot is False for IDs the array covers
            ' but that were never checked, such as 216 after Initialize.
            Return (mabSystemAuthorized(nLibraryID))
        End If

    End Function

End Class
