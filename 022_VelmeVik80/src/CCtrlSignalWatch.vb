''' <summary>
''' The program's signal watch as a remote object: registered on the "VT80-Channel" Remoting
''' channel (port 2001) at start, so that other programs on this machine reach the running program
''' at http://localhost:2001/CCtrlSignalWatch through IOTSignalWatch. Each call goes to the core
''' (goConverted, which implements IOTSignalWatch) on the main window's thread, as the core's
''' menus run: a remote call comes on a Remoting thread.
''' </summary>
<ComClass(CCtrlSignalWatchClassID, CCtrlSignalWatchInterfaceID)> _
Public Class CCtrlSignalWatch
    Inherits MarshalByRefObject
    Implements IOTSignalWatch

    ''' <summary>
    ''' The core's answer, or its exception as the core threw it (Mono's Invoke wraps it).
    ''' </summary>
    Private Function OnWindow(Of T)(ByVal fnCall As Func(Of IOTSignalWatch, T)) As T
        ' The form is looked up again on every call rather than kept in a field, and its thread is
        ' the one that runs the core's member. First() throws InvalidOperationException when no
        ' mdiMain form is open, so a remote call that arrives before the main window exists or
        ' after it has closed fails here, before the core is touched.
        Dim oMain As Control = Application.OpenForms.OfType(Of mdiMain)().First()
        Try
            ' Control.Invoke posts fnCall to the window's message queue with the core as its
            ' single argument, and this Remoting thread waits until the window's thread has run
            ' it. The Object it returns is converted to T, so a Func that yields a Date comes back
            ' as a Date. The cast of goConverted to IOTSignalWatch is done on the calling thread
            ' before the post.
            Return CType(oMain.Invoke(fnCall, CType(goConverted, IOTSignalWatch)), T)
        Catch ex As Reflection.TargetInvocationException
            ' Only the invocation wrapper is removed, so the remote caller receives the core's own
            ' exception type and message. Exceptions of any other type, including the one First()
            ' raises, are not caught and pass through unchanged.
            Throw ex.InnerException
        End Try
    End Function

    ''' <summary>
    ''' Void members reuse the generic path, so both overloads share one route for marshalling and
    ''' unwrapping. The Action is wrapped in a Func, T is inferred as Boolean and the result is
    ''' discarded. Members below that pass a Sub lambda bind to this overload, because a Sub lambda
    ''' yields no value it could hand to a Func.
    ''' </summary>
    Private Sub OnWindow(ByVal oCall As Action(Of IOTSignalWatch))
        OnWindow(Function(o)
                     oCall(o)
                     ' The True is never read. It only gives the wrapper a return type so that
                     ' OnWindow(Of T) can accept it.
                     Return True
                 End Function)
    End Sub

    ''' <summary>
    ''' Each member below captures its arguments in a lambda and calls the core's member of the same
    ''' name on the window's thread, so the remote caller waits until that member returns. A Sub
    ''' lambda is used where the core's member returns nothing.
    ''' </summary>
    Public Sub PeriodicityCompression(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) Implements IOTSignalWatch.PeriodicityCompression
        OnWindow(Sub(o) o.PeriodicityCompression(nPeriodicity, nCompression))
    End Sub

    Public Function OpenProfile(ByVal sProfileName As String, ByVal bBypassQueue As Boolean) As Boolean Implements IOTSignalWatch.OpenProfile
        ' A Function lambda binds to the generic overload with T inferred as Boolean, so the
        ' caller gets the core's own result rather than the True of the void wrapper.
        Return OnWindow(Function(o) o.OpenProfile(sProfileName, bBypassQueue))
    End Function

    Public Sub CloseProfile() Implements IOTSignalWatch.CloseProfile
        OnWindow(Sub(o) o.CloseProfile())
    End Sub

    Public Function SymbolExists(ByVal sSymbol As String) As Boolean Implements IOTSignalWatch.SymbolExists
        ' SymbolExists answers from the core's state as the window's thread sees it when the
        ' posted call is run.
        Return OnWindow(Function(o) o.SymbolExists(sSymbol))
    End Function

    Public Function AddSymbol(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As Boolean Implements IOTSignalWatch.AddSymbol
        Return OnWindow(Function(o) o.AddSymbol(sSymbol, sCountry, sExchange, nSymbolType))
    End Function

    Public Function MakeTradeDate(ByVal dDate As Date) As Date Implements IOTSignalWatch.MakeTradeDate
        ' Date is a value type: it travels back from Invoke boxed as Object and is unboxed into a
        ' Date by the conversion in OnWindow.
        Return OnWindow(Function(o) o.MakeTradeDate(dDate))
    End Function

    Public Function PrevTradeDate(ByVal dDate As Date) As Date Implements IOTSignalWatch.PrevTradeDate
        Return OnWindow(Function(o) o.PrevTradeDate(dDate))
    End Function

    Public Function NextTradeDate(ByVal dDate As Date) As Date Implements IOTSignalWatch.NextTradeDate
        Return OnWindow(Function(o) o.NextTradeDate(dDate))
    End Function

    Public Function GetRTField(ByVal sSymbol As String, ByVal nFieldID As enuField) As String Implements IOTSignalWatch.GetRTField
        Return OnWindow(Function(o) o.GetRTField(sSymbol, nFieldID))
    End Function

    Public Property ChartDate() As Date Implements IOTSignalWatch.ChartDate
        Get
            ' The getter of a property passes a Function lambda, so it goes through the generic
            ' overload with T inferred as Date.
            Return OnWindow(Function(o) o.ChartDate)
        End Get
        Set(ByVal value As Date)
            ' The setter has to be a Sub lambda. Inside Function(o) the text o.ChartDate = value
            ' would be a comparison that returns a Boolean and sets nothing. In a Sub lambda the
            ' same text is an assignment to the core's property.
            OnWindow(Sub(o) o.ChartDate = value)
        End Set
    End Property

    Public Property ChartBars() As Short Implements IOTSignalWatch.ChartBars
        Get
            Return OnWindow(Function(o) o.ChartBars)
        End Get
        Set(ByVal value As Short)
            ' This is the same Sub-lambda form, so the Short value is assigned to the core's
            ' ChartBars instead of being compared with it.
            OnWindow(Sub(o) o.ChartBars = value)
        End Set
    End Property

    Public Sub SetupChart(ByVal sFont As String, ByVal fFontSize As Single, ByVal nChartType As enuChartType, ByVal nColorScheme As enuChartColorScheme, ByVal lWidth As Integer, ByVal lHeight As Integer) Implements IOTSignalWatch.SetupChart
        ' All six setup values are captured by value at the time of the call and handed to the
        ' core together in one posted call.
        OnWindow(Sub(o) o.SetupChart(sFont, fFontSize, nChartType, nColorScheme, lWidth, lHeight))
    End Sub

    Public Sub AddSignalToChart(ByVal sSymbol As String, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal dSigDate As Date, ByVal nSignal As enuSignals) Implements IOTSignalWatch.AddSignalToChart
        OnWindow(Sub(o) o.AddSignalToChart(sSymbol, nPeriodicity, nCompression, dSigDate, nSignal))
    End Sub

    Public Function IsCharted(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Boolean Implements IOTSignalWatch.IsCharted
        Return OnWindow(Function(o) o.IsCharted(sSymbol, sCountry, sExchange, nSymbolType, nPeriodicity, nCompression))
    End Function

    Public Sub ReplaceChart(ByVal sSymbol As String, ByVal bRequireInProfile As Boolean, ByVal bAddIfNotInProfile As Boolean) Implements IOTSignalWatch.ReplaceChart
        OnWindow(Sub(o) o.ReplaceChart(sSymbol, bRequireInProfile, bAddIfNotInProfile))
    End Sub

    Public Function CurrentOrderDetails(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef dSignalDate As Date, ByRef dEntryDate As Date, ByRef nAdvisor As Integer, ByRef sClosestStop As String, ByRef fClosestStopLevel As Single, ByRef sChartTemplate As String) As Boolean Implements IOTSignalWatch.CurrentOrderDetails
        ' VB does not allow a ByRef parameter inside a lambda, so each ByRef argument is first
        ' copied into a local that the lambda can capture. The core receives the caller's incoming
        ' value through that local.
        Dim dSignalDateOut As Date = dSignalDate
        Dim dEntryDateOut As Date = dEntryDate
        Dim nAdvisorOut As Integer = nAdvisor
        Dim sClosestStopOut As String = sClosestStop
        Dim fClosestStopLevelOut As Single = fClosestStopLevel
        Dim sChartTemplateOut As String = sChartTemplate
        ' Assigning to the function name sets the return value without leaving the function, so
        ' the copy-back lines below still run. If the core throws, execution stops here and the
        ' caller's ByRef arguments keep their incoming values.
        CurrentOrderDetails = OnWindow(Function(o) o.CurrentOrderDetails(sSymbol, sCountry, sExchange, nSymbolType, nPeriodicity, nCompression, dSignalDateOut, dEntryDateOut, nAdvisorOut, sClosestStopOut, fClosestStopLevelOut, sChartTemplateOut))
        ' The values the core wrote through its ByRef parameters reach the caller only here, after
        ' Invoke has returned. For example, if the caller passes nAdvisor = 0 and the core sets it
        ' to 3, then nAdvisorOut holds 3 and nAdvisor becomes 3.
        dSignalDate = dSignalDateOut
        dEntryDate = dEntryDateOut
        nAdvisor = nAdvisorOut
        sClosestStop = sClosestStopOut
        fClosestStopLevel = fClosestStopLevelOut
        sChartTemplate = sChartTemplateOut
    End Function

    Public Sub CloseCharts() Implements IOTSignalWatch.CloseCharts
        OnWindow(Sub(o) o.CloseCharts())
    End Sub

    Public Sub EnableFLFilter(ByVal nNumProfiles As Integer, ByRef asProfiles() As String) Implements IOTSignalWatch.EnableFLFilter
        ' nNumProfiles is ByVal and is captured directly, so only the array needs a local. If the
        ' core changes elements, they change in the same array object the caller passed. If the
        ' core assigns a new array, the copy-back below hands that new reference to the caller.
        Dim asProfilesOut() As String = asProfiles
        OnWindow(Sub(o) o.EnableFLFilter(nNumProfiles, asProfilesOut))
        asProfiles = asProfilesOut
    End Sub

    Public Sub DisableFLFilter(ByVal nNumProfiles As Integer, ByRef asProfiles() As String) Implements IOTSignalWatch.DisableFLFilter
        Dim asProfilesOut() As String = asProfiles
        OnWindow(Sub(o) o.DisableFLFilter(nNumProfiles, asProfilesOut))
        asProfiles = asProfilesOut
    End Sub

    Public Sub SetDataService(ByVal sServiceID As String, ByVal sUserName As String, ByVal sPassword As String, ByVal bEndOfDay As Boolean, ByVal bIntraday As Boolean, ByVal bRealtime As Boolean, ByVal nTab As Short) Implements IOTSignalWatch.SetDataService
        ' The three Boolean flags and the tab number are forwarded unchanged. No check is made
        ' here; any validation of the service and the credentials is left to the core.
        OnWindow(Sub(o) o.SetDataService(sServiceID, sUserName, sPassword, bEndOfDay, bIntraday, bRealtime, nTab))
    End Sub

    Public Sub SetDataSettings(ByVal nOnDemand As IOTSignalWatch.enuCheckState, ByVal nAllowIntraday As IOTSignalWatch.enuCheckState) Implements IOTSignalWatch.SetDataSettings
        ' enuCheckState is nested in IOTSignalWatch, so it is qualified with the interface name
        ' here and in RunAutoMode.
        OnWindow(Sub(o) o.SetDataSettings(nOnDemand, nAllowIntraday))
    End Sub

    Public Sub RunAutoMode(ByVal nNumProfiles As Integer, ByRef asProfiles() As String, ByVal nCollectData As IOTSignalWatch.enuCheckState, ByVal nUpdatePortfolio As IOTSignalWatch.enuCheckState, ByVal nAnalyze As IOTSignalWatch.enuCheckState, ByVal nOptionAsNeeded As IOTSignalWatch.enuCheckState) Implements IOTSignalWatch.RunAutoMode
        ' This is the same copy-in and copy-out of the profiles array as in the filter members.
        ' The four enuCheckState options are ByVal and are captured directly.
        Dim asProfilesOut() As String = asProfiles
        OnWindow(Sub(o) o.RunAutoMode(nNumProfiles, asProfilesOut, nCollectData, nUpdatePortfolio, nAnalyze, nOptionAsNeeded))
        asProfiles = asProfilesOut
    End Sub

    Public Sub MainWindowDetails(ByRef oWindow As IWindowInfo) Implements IOTSignalWatch.MainWindowDetails
        ' Only the IWindowInfo reference is copied in and out. The core may fill in the object the
        ' caller passed or give back a different one, and either way the caller ends up with
        ' whatever the core left in the parameter.
        Dim oWindowOut As IWindowInfo = oWindow
        OnWindow(Sub(o) o.MainWindowDetails(oWindowOut))
        oWindow = oWindowOut
    End Sub

    Public Sub MainChartDetails(ByRef oWindow As IWindowInfo) Implements IOTSignalWatch.MainChartDetails
        Dim oWindowOut As IWindowInfo = oWindow
        OnWindow(Sub(o) o.MainChartDetails(oWindowOut))
        oWindow = oWindowOut
    End Sub

    Public Sub CloseOT() Implements IOTSignalWatch.CloseOT
        ' CloseOT runs on the window's thread like every other member. The Remoting thread stays
        ' blocked in Invoke until the core's CloseOT returns.
        OnWindow(Sub(o) o.CloseOT())
    End Sub

    Public ReadOnly Property Periodicity() As enuPeriodicity Implements IOTSignalWatch.Periodicity
        Get
            ' Read-only properties need only the getter form, so the generic overload returns the
            ' enuPeriodicity unchanged.
            Return OnWindow(Function(o) o.Periodicity)
        End Get
    End Property

    Public ReadOnly Property Compression() As Short Implements IOTSignalWatch.Compression
        Get
            Return OnWindow(Function(o) o.Compression)
        End Get
    End Property

    Public Property Mode() As enuMode Implements IOTSignalWatch.Mode
        Get
            Return OnWindow(Function(o) o.Mode)
        End Get
        Set(ByVal value As enuMode)
            OnWindow(Sub(o) o.Mode = value)
        End Set
    End Property

    Public Property FLVisible() As Boolean Implements IOTSignalWatch.FLVisible
        Get
            Return OnWindow(Function(o) o.FLVisible)
        End Get
        Set(ByVal value As Boolean)
            OnWindow(Sub(o) o.FLVisible = value)
        End Set
    End Property

    Public ReadOnly Property LastDPDate(ByVal sSymbol As String, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Date Implements IOTSignalWatch.LastDPDate
        Get
            ' A parameterized property: its three arguments are captured by the lambda just as a
            ' method's arguments would be.
            Return OnWindow(Function(o) o.LastDPDate(sSymbol, nPeriodicity, nCompression))
        End Get
    End Property

    Public ReadOnly Property ProfileName() As String Implements IOTSignalWatch.ProfileName
        Get
            Return OnWindow(Function(o) o.ProfileName)
        End Get
    End Property

    Public ReadOnly Property GameProfileName() As String Implements IOTSignalWatch.GameProfileName
        Get
            Return OnWindow(Function(o) o.GameProfileName)
        End Get
    End Property

    Public ReadOnly Property NewLabProfileName() As String Implements IOTSignalWatch.NewLabProfileName
        Get
            Return OnWindow(Function(o) o.NewLabProfileName)
        End Get
    End Property

    Public ReadOnly Property ProfileDate() As Date Implements IOTSignalWatch.ProfileDate
        Get
            Return OnWindow(Function(o) o.ProfileDate)
        End Get
    End Property

    Public Property IniFile(ByVal sFile As String, ByVal sSection As String, ByVal sItem As String) As String Implements IOTSignalWatch.IniFile
        Get
            ' Both the getter and the setter pass the same three arguments, sFile, sSection and
            ' sItem, to the core's parameterized IniFile.
            Return OnWindow(Function(o) o.IniFile(sFile, sSection, sItem))
        End Get
        Set(ByVal value As String)
            ' The Sub lambda makes this an assignment through the core's parameterized property.
            ' It is not a comparison.
            OnWindow(Sub(o) o.IniFile(sFile, sSection, sItem) = value)
        End Set
    End Property

    Public ReadOnly Property AppPath() As String Implements IOTSignalWatch.AppPath
        Get
            Return OnWindow(Function(o) o.AppPath)
        End Get
    End Property

    Public ReadOnly Property Version() As Short Implements IOTSignalWatch.Version
        Get
            Return OnWindow(Function(o) o.Version)
        End Get
    End Property

    Public Property Strategy() As String Implements IOTSignalWatch.Strategy
        Get
            Return OnWindow(Function(o) o.Strategy)
        End Get
        Set(ByVal value As String)
            OnWindow(Sub(o) o.Strategy = value)
        End Set
    End Property

    Public Property FLSort() As String Implements IOTSignalWatch.FLSort
        Get
            Return OnWindow(Function(o) o.FLSort)
        End Get
        Set(ByVal value As String)
            OnWindow(Sub(o) o.FLSort = value)
        End Set
    End Property

    Public Property FLList() As String Implements IOTSignalWatch.FLList
        Get
            Return OnWindow(Function(o) o.FLList)
        End Get
        Set(ByVal value As String)
            OnWindow(Sub(o) o.FLList = value)
        End Set
    End Property

    Public ReadOnly Property Initialized() As Boolean Implements IOTSignalWatch.Initialized
        Get
            Return OnWindow(Function(o) o.Initialized)
        End Get
    End Property

    Public ReadOnly Property CommandCount() As Integer Implements IOTSignalWatch.CommandCount
        Get
            ' CommandCount is read on the window's thread, so the count is never read while a
            ' posted call is running there.
            Return OnWindow(Function(o) o.CommandCount)
        End Get
    End Property

    Public Sub SubscribeAnalyzeNotification(ByVal oNotifee As INSAnalyzeNotify, ByRef sHandle As String) Implements IOTSignalWatch.SubscribeAnalyzeNotification
        ' The handle the core writes into sHandle is copied back to the caller. The matching
        ' UnSubscribe member takes a handle string, while oNotifee is forwarded as received.
        Dim sHandleOut As String = sHandle
        OnWindow(Sub(o) o.SubscribeAnalyzeNotification(oNotifee, sHandleOut))
        sHandle = sHandleOut
    End Sub

    Public Sub UnSubscribeAnalyzeNotification(ByVal sHandle As String) Implements IOTSignalWatch.UnSubscribeAnalyzeNotification
        OnWindow(Sub(o) o.UnSubscribeAnalyzeNotification(sHandle))
    End Sub

    Public Sub SubscribeOrderNotification(ByVal oNotifee As IOrderEventsNotify, ByRef sHandle As String) Implements IOTSignalWatch.SubscribeOrderNotification
        Dim sHandleOut As String = sHandle
        OnWindow(Sub(o) o.SubscribeOrderNotification(oNotifee, sHandleOut))
        sHandle = sHandleOut
    End Sub

    Public Sub UnSubscribeOrderNotification(ByVal sHandle As String) Implements IOTSignalWatch.UnSubscribeOrderNotification
        OnWindow(Sub(o) o.UnSubscribeOrderNotification(sHandle))
    End Sub

    Public Sub SubscribeAlertNotification(ByVal oNotifee As IAlertNotify, ByRef sHandle As String) Implements IOTSignalWatch.SubscribeAlertNotification
        Dim sHandleOut As String = sHandle
        OnWindow(Sub(o) o.SubscribeAlertNotification(oNotifee, sHandleOut))
        sHandle = sHandleOut
    End Sub

    Public Sub UnSubscribeAlertNotification(ByVal sName As String) Implements IOTSignalWatch.UnSubscribeAlertNotification
        ' The alert and fulcrum unsubscribe members take a string named sName, which is forwarded
        ' unchanged to the core's member of the same name.
        OnWindow(Sub(o) o.UnSubscribeAlertNotification(sName))
    End Sub

    Public Sub SubscribeFulcrumNotification(ByVal oNotifee As IFulcrumNotify, ByRef sHandle As String) Implements IOTSignalWatch.SubscribeFulcrumNotification
        Dim sHandleOut As String = sHandle
        OnWindow(Sub(o) o.SubscribeFulcrumNotification(oNotifee, sHandleOut))
        sHandle = sHandleOut
    End Sub

    Public Sub UnSubscribeFulcrumNotification(ByVal sName As String) Implements IOTSignalWatch.UnSubscribeFulcrumNotification
        OnWindow(Sub(o) o.UnSubscribeFulcrumNotification(sName))
    End Sub

    Public Sub SubscribePositionNotification(ByVal oNotifee As IPositionEventsNotify, ByRef sHandle As String) Implements IOTSignalWatch.SubscribePositionNotification
        Dim sHandleOut As String = sHandle
        OnWindow(Sub(o) o.SubscribePositionNotification(oNotifee, sHandleOut))
        sHandle = sHandleOut
    End Sub

    Public Sub UnSubscribePositionNotification(ByVal sHandle As String) Implements IOTSignalWatch.UnSubscribePositionNotification
        OnWindow(Sub(o) o.UnSubscribePositionNotification(sHandle))
    End Sub

    Public Sub SubscribeBrokerNotification(ByVal oNotifee As IBrokerEventsNotify, ByRef sHandle As String) Implements IOTSignalWatch.SubscribeBrokerNotification
        Dim sHandleOut As String = sHandle
        OnWindow(Sub(o) o.SubscribeBrokerNotification(oNotifee, sHandleOut))
        sHandle = sHandleOut
    End Sub

    Public Sub UnSubscribeBrokerNotification(ByVal sHandle As String) Implements IOTSignalWatch.UnSubscribeBrokerNotification
        OnWindow(Sub(o) o.UnSubscribeBrokerNotification(sHandle))
    End Sub

    Public Function GetFLQuery(ByVal sList As String) As String Implements IOTSignalWatch.GetFLQuery
        Return OnWindow(Function(o) o.GetFLQuery(sList))
    End Function

    Public Sub GetFLLists(ByVal bEnabledOnly As Boolean, ByRef lNumLists As Integer, ByRef asLists() As String) Implements IOTSignalWatch.GetFLLists
        ' The count and the array are both ByRef, so each gets its own local. The core's values
        ' for both are copied back after the one posted call.
        Dim lNumListsOut As Integer = lNumLists
        Dim asListsOut() As String = asLists
        OnWindow(Sub(o) o.GetFLLists(bEnabledOnly, lNumListsOut, asListsOut))
        lNumLists = lNumListsOut
        asLists = asListsOut
    End Sub

    Public Function FLListExists(ByVal sList As String, ByVal bEnabledOnly As Boolean) As Boolean Implements IOTSignalWatch.FLListExists
        Return OnWindow(Function(o) o.FLListExists(sList, bEnabledOnly))
    End Function

    Public Sub GetListSymbols(ByVal sList As String, ByVal bFilter As Boolean, ByRef atSymbols() As tSymbol, ByRef nNumSymbols As Integer) Implements IOTSignalWatch.GetListSymbols
        ' Here the array comes before the count, the reverse of GetFLLists. The locals and the
        ' copy-back keep the order of the interface's parameters.
        Dim atSymbolsOut() As tSymbol = atSymbols
        Dim nNumSymbolsOut As Integer = nNumSymbols
        OnWindow(Sub(o) o.GetListSymbols(sList, bFilter, atSymbolsOut, nNumSymbolsOut))
        atSymbols = atSymbolsOut
        nNumSymbols = nNumSymbolsOut
    End Sub

    ''' <summary>
    ''' This is the default property, so a caller holding this class can write obj(sSymbol, sField)
    ''' without naming GetField. T is Object here, so OnWindow performs no conversion on the value.
    ''' </summary>
    Public Default ReadOnly Property GetField(ByVal sSymbol As String, ByVal sField As String) As Object Implements IOTSignalWatch.GetField
        Get
            Return OnWindow(Function(o) o.GetField(sSymbol, sField))
        End Get
    End Property

    Public Function GetDataReference(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal oNotify As IOTDataNotify) As IOTRTData Implements IOTSignalWatch.GetDataReference
        ' The IOTRTData the core creates is returned unchanged through OnWindow. oNotify is
        ' forwarded as the caller gave it.
        Return OnWindow(Function(o) o.GetDataReference(sSymbol, sCountry, sExchange, nSymbolType, oNotify))
    End Function

    Public Function GetDataReferenceEx(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal oNotify As IOTDataNotify, ByVal oNotifyTicks As IOTDataNotifyTicks) As IOTRTData Implements IOTSignalWatch.GetDataReferenceEx
        Return OnWindow(Function(o) o.GetDataReferenceEx(sSymbol, sCountry, sExchange, nSymbolType, oNotify, oNotifyTicks))
    End Function

    Public Sub FreeDataReference(ByVal oData As IOTRTData, ByVal oNotify As IOTDataNotify) Implements IOTSignalWatch.FreeDataReference
        ' This forwards oData and oNotify unchanged. Nothing is tracked in this class, so pairing
        ' these calls with GetDataReference is left to the caller and the core.
        OnWindow(Sub(o) o.FreeDataReference(oData, oNotify))
    End Sub

    Public Sub FreeDataReferenceEx(ByVal oData As IOTRTData, ByVal oNotify As IOTDataNotify, ByVal oNotifyTicks As IOTDataNotifyTicks) Implements IOTSignalWatch.FreeDataReferenceEx
        OnWindow(Sub(o) o.FreeDataReferenceEx(oData, oNotify, oNotifyTicks))
    End Sub

    Public Function CreatePlottable(ByVal sProgID As String) As INSPlottable Implements IOTSignalWatch.CreatePlottable
        Return OnWindow(Function(o) o.CreatePlottable(sProgID))
    End Function

    Public Function IndicatorLib() As INSIndicatorLib Implements IOTSignalWatch.IndicatorLib
        ' IndicatorLib is a method on the interface, not a property, so the lambda calls it with
        ' parentheses.
        Return OnWindow(Function(o) o.IndicatorLib())
    End Function

    Public Function GetAllStops(ByRef SasNames() As String, ByRef asProgIDs() As String) As Integer Implements IOTSignalWatch.GetAllStops
        Dim SasNamesOut() As String = SasNames
        Dim asProgIDsOut() As String = asProgIDs
        ' The return value is set through the function name. Both name and ProgID arrays are then
        ' copied back, after the one posted call has finished.
        GetAllStops = OnWindow(Function(o) o.GetAllStops(SasNamesOut, asProgIDsOut))
        SasNames = SasNamesOut
        asProgIDs = asProgIDsOut
    End Function

    Public Sub CancelProcess() Implements IOTSignalWatch.CancelProcess
        ' The cancel request reaches the core only when the window's thread takes the posted
        ' delegate from its message queue, and the remote caller waits until it has run.
        OnWindow(Sub(o) o.CancelProcess())
    End Sub

    Public Function ProcessIsCancellable() As Boolean Implements IOTSignalWatch.ProcessIsCancellable
        Return OnWindow(Function(o) o.ProcessIsCancellable())
    End Function

    Public Sub GetCurrentSignalsAndPatterns(ByRef atSymbolsLong() As tSymbol, ByRef anSignalsLong() As enuSignals, ByRef anPatternsLong() As enuPatternDirection, ByRef atSymbolsShort() As tSymbol, ByRef anSignalsShort() As enuSignals, ByRef anPatternsShort() As enuPatternDirection, ByRef bUseSecondList As Boolean) Implements IOTSignalWatch.GetCurrentSignalsAndPatterns
        ' Seven ByRef arguments, one of them a Boolean, are each copied in before the single
        ' Invoke and out after it. All seven are written back, and any the core left untouched
        ' simply get their incoming values again.
        Dim atSymbolsLongOut() As tSymbol = atSymbolsLong
        Dim anSignalsLongOut() As enuSignals = anSignalsLong
        Dim anPatternsLongOut() As enuPatternDirection = anPatternsLong
        Dim atSymbolsShortOut() As tSymbol = atSymbolsShort
        Dim anSignalsShortOut() As enuSignals = anSignalsShort
        Dim anPatternsShortOut() As enuPatternDirection = anPatternsShort
        Dim bUseSecondListOut As Boolean = bUseSecondList
        OnWindow(Sub(o) o.GetCurrentSignalsAndPatterns(atSymbolsLongOut, anSignalsLongOut, anPatternsLongOut, atSymbolsShortOut, anSignalsShortOut, anPatternsShortOut, bUseSecondListOut))
        atSymbolsLong = atSymbolsLongOut
        anSignalsLong = anSignalsLongOut
        anPatternsLong = anPatternsLongOut
        atSymbolsShort = atSymbolsShortOut
        anSignalsShort = anSignalsShortOut
        anPatternsShort = anPatternsShortOut
        bUseSecondList = bUseSecondListOut
    End Sub

    Public Sub RefreshChart(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) Implements IOTSignalWatch.RefreshChart
        OnWindow(Sub(o) o.RefreshChart(sSymbol, sCountry, sExchange, nSymbolType))
    End Sub

    Public Sub RefreshCharts() Implements IOTSignalWatch.RefreshCharts
        OnWindow(Sub(o) o.RefreshCharts())
    End Sub

    Public Function GetSymbol(ByVal sSymbol As String, ByVal sCountry As String) As INSSymbol Implements IOTSignalWatch.GetSymbol
        Return OnWindow(Function(o) o.GetSymbol(sSymbol, sCountry))
    End Function

    Public Function GetMarketDate(ByVal oTP As INSTradePeriodPC) As Date Implements IOTSignalWatch.GetMarketDate
        Return OnWindow(Function(o) o.GetMarketDate(oTP))
    End Function

    Public Sub EnableTrendlineAlert(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal lAlertID As Integer, ByVal bEnable As Boolean, ByVal nAlertLine As Short) Implements IOTSignalWatch.EnableTrendlineAlert
        OnWindow(Sub(o) o.EnableTrendlineAlert(sSymbol, sCountry, sExchange, nSymbolType, lAlertID, bEnable, nAlertLine))
    End Sub

    Public Sub RemoveTrendlineAlert(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal lAlertID As Integer, ByVal bRemoveChart As Boolean) Implements IOTSignalWatch.RemoveTrendlineAlert
        OnWindow(Sub(o) o.RemoveTrendlineAlert(sSymbol, sCountry, sExchange, nSymbolType, lAlertID, bRemoveChart))
    End Sub

    Public Sub RemoveFulcrum(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal lFulcrumID As Integer) Implements IOTSignalWatch.RemoveFulcrum
        OnWindow(Sub(o) o.RemoveFulcrum(sSymbol, sCountry, sExchange, nSymbolType, lFulcrumID))
    End Sub

    Public Function LoadedPCs(ByRef anPeriodicities() As enuPeriodicity, ByRef anCompressions() As Short) As Int32 Implements IOTSignalWatch.LoadedPCs
        ' The count comes back as the return value and the two arrays through ByRef, all from the
        ' same posted call.
        Dim anPeriodicitiesOut() As enuPeriodicity = anPeriodicities
        Dim anCompressionsOut() As Short = anCompressions
        LoadedPCs = OnWindow(Function(o) o.LoadedPCs(anPeriodicitiesOut, anCompressionsOut))
        anPeriodicities = anPeriodicitiesOut
        anCompressions = anCompressionsOut
    End Function

    Public Sub SetBroker(ByVal sBroker As String) Implements IOTSignalWatch.SetBroker
        OnWindow(Sub(o) o.SetBroker(sBroker))
    End Sub

    Public Sub RefreshRowFL(ByVal sSymbol As String) Implements IOTSignalWatch.RefreshRowFL
        OnWindow(Sub(o) o.RefreshRowFL(sSymbol))
    End Sub

    Public Sub NotificationsAlert(ByVal bEnable As Boolean) Implements IOTSignalWatch.NotificationsAlert
        OnWindow(Sub(o) o.NotificationsAlert(bEnable))
    End Sub

    Public Function GetProfileTimeframes(ByVal sProfile As String, ByRef anPeriodicity() As enuPeriodicity, ByRef anCompression() As Int32, ByRef abAnalysis() As Boolean) As Integer Implements IOTSignalWatch.GetProfileTimeframes
        ' Compressions are Int32 here, while most members of this interface pass compression as
        ' Short. Each local takes the exact type of its parameter.
        Dim anPeriodicityOut() As enuPeriodicity = anPeriodicity
        Dim anCompressionOut() As Int32 = anCompression
        Dim abAnalysisOut() As Boolean = abAnalysis
        GetProfileTimeframes = OnWindow(Function(o) o.GetProfileTimeframes(sProfile, anPeriodicityOut, anCompressionOut, abAnalysisOut))
        anPeriodicity = anPeriodicityOut
        anCompression = anCompressionOut
        abAnalysis = abAnalysisOut
    End Function

    Public Function GetProfileEnabledStrategies(ByVal sProfile As String) As String() Implements IOTSignalWatch.GetProfileEnabledStrategies
        Return OnWindow(Function(o) o.GetProfileEnabledStrategies(sProfile))
    End Function

    Public Function GetProfileLists(ByVal sProfile As String) As String() Implements IOTSignalWatch.GetProfileLists
        Return OnWindow(Function(o) o.GetProfileLists(sProfile))
    End Function

    Public Function InList(ByVal sListName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As Boolean Implements IOTSignalWatch.InList
        Return OnWindow(Function(o) o.InList(sListName, sSymbol, sCountry, sExchange, nSymbolType))
    End Function

    Public Function GetSymbolInfo(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByRef tSymbolInfo As TypeSymbolInfo) As Boolean Implements IOTSignalWatch.GetSymbolInfo
        ' The symbol information record is copied into a local and copied back after the call. The
        ' core's changes reach the caller only through that assignment.
        Dim tSymbolInfoOut As TypeSymbolInfo = tSymbolInfo
        GetSymbolInfo = OnWindow(Function(o) o.GetSymbolInfo(sSymbol, sCountry, sExchange, nSymbolType, tSymbolInfoOut))
        tSymbolInfo = tSymbolInfoOut
    End Function

    Public Function AddGraph(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Int16, ByVal oGraph As IOTGraph) As Boolean Implements IOTSignalWatch.AddGraph
        ' Int16 is the same type as Short, so these graph members pass compression with the same
        ' width as the members that declare it Short.
        Return OnWindow(Function(o) o.AddGraph(sSymbol, sCountry, sExchange, nSymbolType, nPeriodicity, nCompression, oGraph))
    End Function

    Public Function ChangeGraph(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Int16, ByVal oGraph As IOTGraph) As Boolean Implements IOTSignalWatch.ChangeGraph
        Return OnWindow(Function(o) o.ChangeGraph(sSymbol, sCountry, sExchange, nSymbolType, nPeriodicity, nCompression, oGraph))
    End Function

    Public Function DeleteGraph(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Int16, ByVal oGraph As IOTGraph) As Boolean Implements IOTSignalWatch.DeleteGraph
        Return OnWindow(Function(o) o.DeleteGraph(sSymbol, sCountry, sExchange, nSymbolType, nPeriodicity, nCompression, oGraph))
    End Function

    Public Function GetGraph(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Int16, ByVal nGraphType As enuGraphType, ByVal nTag As Integer) As IOTGraph Implements IOTSignalWatch.GetGraph
        Return OnWindow(Function(o) o.GetGraph(sSymbol, sCountry, sExchange, nSymbolType, nPeriodicity, nCompression, nGraphType, nTag))
    End Function

    Public Function SelectGraph(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Int16, ByVal oGraph As IOTGraph) As Boolean Implements IOTSignalWatch.SelectGraph
        Return OnWindow(Function(o) o.SelectGraph(sSymbol, sCountry, sExchange, nSymbolType, nPeriodicity, nCompression, oGraph))
    End Function

    Public Sub RemoveAllSymbols() Implements IOTSignalWatch.RemoveAllSymbols
        OnWindow(Sub(o) o.RemoveAllSymbols())
    End Sub

    Public Function ImportMySymbols(ByVal sProfile As String) As Boolean Implements IOTSignalWatch.ImportMySymbols
        Return OnWindow(Function(o) o.ImportMySymbols(sProfile))
    End Function

    Public Function ImportList(ByVal sProfile As String, ByVal sListName As String) As Boolean Implements IOTSignalWatch.ImportList
        Return OnWindow(Function(o) o.ImportList(sProfile, sListName))
    End Function

    Public Function SendEmail(ByVal nCustNum As Integer, ByVal sFrom As String, ByVal sFromName As String, ByVal sTo As String, ByVal sToName As String, ByVal sSubject As String, ByVal sBody As String, ByVal bHighPriority As Boolean) As Boolean Implements IOTSignalWatch.SendEmail
        ' All eight message fields are captured by value and sent in one call. The caller receives
        ' the core's Boolean result.
        Return OnWindow(Function(o) o.SendEmail(nCustNum, sFrom, sFromName, sTo, sToName, sSubject, sBody, bHighPriority))
    End Function

    Public Function GetParameterList() As CSFData Implements IOTSignalWatch.GetParameterList
        Return OnWindow(Function(o) o.GetParameterList())
    End Function

    Public Sub SetParameters(ByVal oData As CSFData) Implements IOTSignalWatch.SetParameters
        OnWindow(Sub(o) o.SetParameters(oData))
    End Sub

    Public Sub SaveStrategy(ByVal sStrategy As String) Implements IOTSignalWatch.SaveStrategy
        OnWindow(Sub(o) o.SaveStrategy(sStrategy))
    End Sub

    Public Function GetPerformanceDetailReport(ByVal sStrategy As String) As CSFData Implements IOTSignalWatch.GetPerformanceDetailReport
        Return OnWindow(Function(o) o.GetPerformanceDetailReport(sStrategy))
    End Function

    Public Sub PerformDalrizaSubCheck() Implements IOTSignalWatch.PerformDalrizaSubCheck
        OnWindow(Sub(o) o.PerformDalrizaSubCheck())
    End Sub

    Public Sub RefreshBrokerList() Implements IOTSignalWatch.RefreshBrokerList
        OnWindow(Sub(o) o.RefreshBrokerList())
    End Sub

    Public Sub CreateListSymbolsTable(ByVal sTableName As String, ByVal sListName As String, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) Implements IOTSignalWatch.CreateListSymbolsTable
        OnWindow(Sub(o) o.CreateListSymbolsTable(sTableName, sListName, nPeriodicity, nCompression))
    End Sub

    Public Function CreatePage(ByVal sPageName As String) As Boolean Implements IOTSignalWatch.CreatePage
        Return OnWindow(Function(o) o.CreatePage(sPageName))
    End Function

    Public Sub DeletePage(ByVal sPageName As String) Implements IOTSignalWatch.DeletePage
        OnWindow(Sub(o) o.DeletePage(sPageName))
    End Sub

    Public Function AddChart(ByVal sPageName As String, ByVal sSymbol As String, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nChartWidth As Short, ByVal nChartHeight As Short, ByVal nNumBars As Integer) As Boolean Implements IOTSignalWatch.AddChart
        Return OnWindow(Function(o) o.AddChart(sPageName, sSymbol, nPeriodicity, nCompression, nChartWidth, nChartHeight, nNumBars))
    End Function

    Public Sub SaveChart(ByVal sPageName As String, ByVal sSymbol As String, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal sPath As String) Implements IOTSignalWatch.SaveChart
        OnWindow(Sub(o) o.SaveChart(sPageName, sSymbol, nPeriodicity, nCompression, sPath))
    End Sub

    Public Function MainHandle() As Integer Implements IOTSignalWatch.MainHandle
        ' The Integer returned here comes from the core's MainHandle, read on the window's thread.
        Return OnWindow(Function(o) o.MainHandle())
    End Function

    Public Sub DeleteListSymbolsTable(ByVal sTableName As String) Implements IOTSignalWatch.DeleteListSymbolsTable
        OnWindow(Sub(o) o.DeleteListSymbolsTable(sTableName))
    End Sub

    Public Function GetSimulationOrdersFromPortfolio(ByVal sAccountName As String, ByRef aoOrders() As CEquityOrder) As Integer Implements IOTSignalWatch.GetSimulationOrdersFromPortfolio
        ' The same copy-in and copy-out applies to the orders array, with the count taken from the
        ' function result.
        Dim aoOrdersOut() As CEquityOrder = aoOrders
        GetSimulationOrdersFromPortfolio = OnWindow(Function(o) o.GetSimulationOrdersFromPortfolio(sAccountName, aoOrdersOut))
        aoOrders = aoOrdersOut
    End Function

    Public Function GetAnalyzeSettings(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef tSettings As TypeAnalyzeSettings) As Boolean Implements IOTSignalWatch.GetAnalyzeSettings
        Dim tSettingsOut As TypeAnalyzeSettings = tSettings
        ' The settings record is copied into a local before the call. The caller's tSettings
        ' receives whatever the core wrote there once Invoke returns.
        GetAnalyzeSettings = OnWindow(Function(o) o.GetAnalyzeSettings(nPeriodicity, nCompression, tSettingsOut))
        tSettings = tSettingsOut
    End Function

    Public Function ResetOpenPositions() As Boolean Implements IOTSignalWatch.ResetOpenPositions
        Return OnWindow(Function(o) o.ResetOpenPositions())
    End Function

    Public Function RefreshList(ByVal sListID As String) As Boolean Implements IOTSignalWatch.RefreshList
        Return OnWindow(Function(o) o.RefreshList(sListID))
    End Function

    Public Function SetFieldLong(ByVal sSymbol As String, ByVal sCountry As String, ByVal sField As String, ByVal nValue As Integer) As Boolean Implements IOTSignalWatch.SetFieldLong
        Return OnWindow(Function(o) o.SetFieldLong(sSymbol, sCountry, sField, nValue))
    End Function

    Public Function TimeZoneMgr() As INSTimeZoneMgr Implements IOTSignalWatch.TimeZoneMgr
        ' TimeZoneMgr is a method on the interface and the reference the core returns is passed
        ' back unchanged.
        Return OnWindow(Function(o) o.TimeZoneMgr())
    End Function

    Public Sub BrokerDisconnected() Implements IOTSignalWatch.BrokerDisconnected
        OnWindow(Sub(o) o.BrokerDisconnected())
    End Sub

    Public Sub BrokerReconnected() Implements IOTSignalWatch.BrokerReconnected
        OnWindow(Sub(o) o.BrokerReconnected())
    End Sub

    Public Sub EliteConnectionUpdate(ByVal bConnected As Boolean) Implements IOTSignalWatch.EliteConnectionUpdate
        ' The connection flag is forwarded as a ByVal Boolean.
        OnWindow(Sub(o) o.EliteConnectionUpdate(bConnected))
    End Sub

    Public Function DoBrokerageAgreementCheck() As Boolean Implements IOTSignalWatch.DoBrokerageAgreementCheck
        Return OnWindow(Function(o) o.DoBrokerageAgreementCheck())
    End Function

    Public Sub SetMarketDateMode(ByVal bFixed As Boolean) Implements IOTSignalWatch.SetMarketDateMode
        OnWindow(Sub(o) o.SetMarketDateMode(bFixed))
    End Sub

    Public Sub SetMarketDate(ByVal dMarketDate As Date) Implements IOTSignalWatch.SetMarketDate
        OnWindow(Sub(o) o.SetMarketDate(dMarketDate))
    End Sub

    Public Sub SwitchSessionsView(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) Implements IOTSignalWatch.SwitchSessionsView
        OnWindow(Sub(o) o.SwitchSessionsView(sSymbol, sCountry, sExchange, nSymbolType))
    End Sub

    Public Sub GetWebINIFile(ByVal bRetry As Boolean) Implements IOTSignalWatch.GetWebINIFile
        ' bRetry is forwarded unchanged.
        OnWindow(Sub(o) o.GetWebINIFile(bRetry))
    End Sub

End Class
