' Keeps every price, trendline, signal and pattern alert in memory, saves it through CAlertData
' and shows it in an alerts viewer window, with frmEditAlert dialogs used to create and edit
' alerts. Tick notifications from the data manager and vote or pattern notifications from the
' analyzer go to ProcessAlerts or ProcessAlertsForPatterns. Those pick the enabled alerts for a
' symbol key and pass each one to CheckAlert, which decides whether it fired or expired. On a fire
' it notifies the host, plays a sound, shows windows, and for signal-style alerts saves a fired
' clone. Two lists must stay in step: mcolAlerts maps an alert ID to its alert, and
' mcolAlertTracker maps a symbol key to the list of its alert IDs. AddAlertToCache subscribes to
' data notifications for an enabled alert's symbol, and RemoveAlertFromCache unsubscribes only
' once no alert is left under that key.
Imports VTMBTrading80.VTIntegratedOrdersLib
Imports IxteNix.VTTranscendLib
Imports VTBrokerageUI80
Imports VTUtility80
Imports VTReportingEngine80
Imports DraneTo
Imports VTBrokerageUtility80
Imports VTUtility80.modUtility
Imports VTInteractiveBrokers80.VTInteractiveBrokersLib


#Region " CAlertManager implementation"
''' <summary>
''' Implements the alert manager, so the host can add, edit and remove alerts. Also implements the
''' data and analysis notification interfaces, so the host can push ticks, votes and patterns into
''' it. The collaborator fields are used without creation or null checks in most members, so they
''' must be assigned before any interface call arrives.
''' </summary>
Public Class CAlertManager
    Implements VTBase80.IAlertManager
    Implements VTBase80.IOTDataNotify
    Implements VTBase80.INSAnalyzeNotify

    ''' <summary>
    ''' Source of real-time data objects, per-symbol notification subscriptions, last-bar values and
    ''' field values read by CheckAlert.
    ''' </summary>
    Private moDataManager As VTBase80.IDataManager
    ''' <summary>
    ''' Analysis manager this instance is registered with for vote and pattern notifications;
    ''' Dispose unregisters from it.
    ''' </summary>
    Private moAnalyzeManager As VTBase80.IAnalyzeManager
    ''' <summary>
    ''' Host utility: loaded periodicity/compression pairs, symbol lookup, current mode, chart
    ''' trendline calls and chart replacement. CheckAlert also casts it to IAlertNotify, so the
    ''' object must implement that interface as well.
    ''' </summary>
    Private moOTUtility As VTBase80.IOTUtility

    'this dictionary will contain a key=> signal_info value=> signaltype
    'the key contains info on the symbol with the symbol type period and compression
    'when a new vote gets thrown on that key then the data can be checked against the alerts that are of the same key
    'to see if the alert is fired when the comparer is new signal
    Private mcolSignalAlert As SortedList(Of String, String)

    ''' <summary>
    ''' Storage for alerts. Callers add an alert to the in-memory cache only when its AddAlert
    ''' returns True, except ImportAlerts, which adds it to the cache regardless.
    ''' </summary>
    Private moAlertData As CAlertData

    ''' <summary>
    ''' Non-generic SortedList from CAlertUtil.CollectionKey (symbol, country, exchange, type) to an
    ''' ArrayList of alert IDs. RemoveAlertFromCache drops a key once its list is empty, and
    ''' ProcessAlerts uses it to find the alerts for one symbol.
    ''' </summary>
    Private mcolAlertTracker As SortedList
    ''' <summary>
    ''' Master SortedList from boxed Integer AlertID to the IAlert instance. Every ID held in
    ''' mcolAlertTracker is expected to be present here, because ProcessAlerts casts the lookup
    ''' result without a check.
    ''' </summary>
    Private mcolAlerts As SortedList
    ''' <summary>
    ''' Viewer window whose OnReplaceChart, OnAddAlert, OnEditAlert and OnDeleteAlert events are
    ''' handled below. Every cache add, update and removal is mirrored to it.
    ''' </summary>
    Private WithEvents moAlertsViewer As frmAlertsViewer


    ''' <summary>
    ''' Unregisters from both notification sources before the viewer and alert storage are shut
    ''' down, because tick, vote and pattern callbacks touch both of them. Reachable only through
    ''' the IDisposable interface, since the method is private.
    ''' </summary>
    Private Sub Dispose() Implements IDisposable.Dispose
        moDataManager.RemoveNotify(CType(Me, VTBase80.IOTDataNotify))
        moAnalyzeManager.UnNotify(CType(Me, VTBase80.INSAnalyzeNotify))
        moAlertsViewer.Shutdown()
        moAlertData.Dispose()

        moDataManager = Nothing
        moAnalyzeManager = Nothing
        moAlertsViewer = Nothing
        moAlertData = Nothing
        moOTUtility = Nothing

        ' Tells the runtime not to run a finalizer for this instance now that cleanup has been
        ' done.
        GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' Returns False without a dialog when no periodicities are loaded, or when an enabled regular
    ''' alert with the same symbol and limit already exists. Otherwise it returns whether the dialog
    ''' closed with OK. A True result does not mean the alert was stored; nAlertID is set only when
    ''' AddAlert succeeds. oSymbol may be Nothing (the viewer's Add button), which skips the
    ''' duplicate scan and opens the dialog with an empty symbol.
    ''' </summary>
    Private Function AddRegularAlert(ByVal oSymbol As VTBase80.INSSymbol, ByVal fPrice As Single, ByRef nAlertID As Integer) As Boolean Implements VTBase80.IAlertManager.AddRegularAlert
        Dim oNewAlert As VTBase80.IAlert
        Dim bOk As Boolean
        Dim nIndex As Integer
        Dim eResult As DialogResult
        Dim oEditAlert As frmEditAlert
        Dim oAlert As VTBase80.IAlert
        Dim bOverWriteExistingAlert As Boolean

        Dim anPeriods() As VTBase80.enuPeriodicity
        Dim anCompressions() As Short

        ' LoadedPCs fills the two arrays with the periodicity/compression pairs the dialog can
        ' offer. A zero result ends the function with its default False.
        Dim lResult As Long = moOTUtility.LoadedPCs(anPeriods, anCompressions)

        If lResult = 0 Then
            Exit Function
        End If

        'Check to see if the alert does already exist or not

        If Not oSymbol Is Nothing Then
            ' Scans every cached alert for an enabled duplicate of the requested price alert.
            For nIndex = 0 To mcolAlerts.Count - 1
                oAlert = CType(mcolAlerts.GetByIndex(nIndex), VTBase80.IAlert)
                ' True only for regular (price or field) alerts. Signal and pattern alerts on the
                ' same symbol never count as duplicates.
                bOverWriteExistingAlert = Not (oAlert.RTField = VTBase80.IAlertManager.enuAlertType.Pattern OrElse _
                    oAlert.RTField = VTBase80.IAlertManager.enuAlertType.PatternProbability OrElse _
                    oAlert.RTField = VTBase80.IAlertManager.enuAlertType.SignalPercent OrElse _
                    oAlert.RTField = VTBase80.IAlertManager.enuAlertType.Signal)

                ' Symbol, country and exchange are compared case-insensitively; the symbol type
                ' must match exactly.
                If StrComp(oAlert.Symbol, oSymbol.Symbol, CompareMethod.Text) = 0 AndAlso _
                    StrComp(oAlert.Country, oSymbol.Country, CompareMethod.Text) = 0 AndAlso _
                    StrComp(oAlert.Exchange, oSymbol.Exchange, CompareMethod.Text) = 0 AndAlso _
                    oAlert.SymbolType = oSymbol.SymbolType Then
                    If bOverWriteExistingAlert Then
                        ' The requested price is round-tripped through its default string form and
                        ' back to Single before the exact comparison with the stored limit.
                        If oAlert.Limit = CType(Format(fPrice, ""), Single) Then
                            If oAlert.Status = VTBase80.IAlertManager.enuAlertStatus.Enabled Then
                                'This alert does already exist and is enabled
                                Return False
                            End If
                        End If
                    End If
                End If
            Next
        End If

        oNewAlert = New CVTAlert
        oEditAlert = New frmEditAlert
        ' The same symbol text is passed both to the general initializer and to the regular-alert
        ' initializer, with an empty string when no symbol was given.
        oEditAlert.Initialize(If(oSymbol IsNot Nothing, oSymbol.Symbol, ""), anPeriods, anCompressions, moOTUtility)
        oEditAlert.InitRegularAlert(If(oSymbol IsNot Nothing, oSymbol.Symbol, ""), fPrice)
        eResult = oEditAlert.ShowDialog()
        bOk = (eResult = DialogResult.OK)

        If bOk Then
            ' Copies the dialog's values into the new alert. nAlertID is read only after AddAlert,
            ' so the caller receives the ID the stored alert carries after saving.
            oEditAlert.GetValues(oNewAlert)
            If moAlertData.AddAlert(oNewAlert) Then
                AddAlertToCache(oNewAlert)
                nAlertID = oNewAlert.AlertID
            End If
        End If

        ' The form is disposed on every path after it was shown, OK or not.
        oEditAlert.Dispose()
        Return bOk
    End Function

    ''' <summary>
    ''' If an identical trendline alert with Status 0 already exists for the same symbol and
    ''' periodicity/compression, its ID and type are returned and no dialog opens. oSymbol is
    ''' dereferenced without a check, so callers must pass one. When the dialog is cancelled or
    ''' saving fails, nAlertID and nRTField are left as the caller passed them.
    ''' </summary>
    Private Sub AddTrendlineAlert(ByVal oSymbol As VTBase80.INSSymbol, ByVal nPeriodicity As VTBase80.enuPeriodicity, ByVal nCompression As Short, ByVal dCreateDate As Date, ByVal dX1 As Date, ByVal fY1 As Single, ByVal dX2 As Date, ByVal fY2 As Single, ByRef nAlertID As Integer, ByRef nRTField As VTBase80.IAlertManager.enuAlertType) Implements VTBase80.IAlertManager.AddTrendlineAlert
        Dim oNewAlert As VTBase80.IAlert
        Dim eResult As DialogResult
        Dim oEditAlert As frmEditAlert
        Dim nIndex As Integer
        Dim oAlert As VTBase80.IAlert
        Dim bPriceAbove As Boolean

        Dim anPeriods() As VTBase80.enuPeriodicity
        Dim anCompressions() As Short

        Dim lResult As Long = moOTUtility.LoadedPCs(anPeriods, anCompressions)

        If lResult = 0 Then
            Exit Sub
        End If

        ' A match needs both trendline endpoints, the symbol identity, the periodicity, the
        ' compression and Status all equal. Moving either endpoint therefore creates a new alert.
        For nIndex = 0 To mcolAlerts.Count - 1
            oAlert = CType(mcolAlerts.GetByIndex(nIndex), VTBase80.IAlert)
            If oAlert.Symbol = oSymbol.Symbol AndAlso _
               oAlert.SymbolType = oSymbol.SymbolType AndAlso _
               oAlert.Country = oSymbol.Country AndAlso _
               oAlert.Exchange = oSymbol.Exchange AndAlso _
               oAlert.Periodicity = nPeriodicity AndAlso _
               oAlert.Compression = nCompression AndAlso _
               oAlert.TrendlineDate1 = dX1 AndAlso _
               oAlert.TrendlineDate2 = dX2 AndAlso _
               oAlert.TrendlinePrice1 = fY1 AndAlso _
               oAlert.TrendlinePrice2 = fY2 AndAlso _
               oAlert.Status = 0 Then
                nAlertID = oAlert.AlertID
                nRTField = oAlert.RTField
                Exit Sub
            End If
        Next

        oNewAlert = New CVTAlert
        oEditAlert = New frmEditAlert

        'establish if the trendline is bottomline, topline or closeline 
        CalculateTrendlineDirection(oSymbol, nPeriodicity, nCompression, dCreateDate, dX1, fY1, dX2, fY2, bPriceAbove)

        oEditAlert.Initialize(oSymbol.Symbol, anPeriods, anCompressions, moOTUtility)
        oEditAlert.InitTrendlineAlert(oSymbol.Symbol, nPeriodicity, nCompression, dCreateDate, dX1, fY1, dX2, fY2, bPriceAbove)
        eResult = oEditAlert.ShowDialog()
        If eResult = DialogResult.OK Then
            oEditAlert.GetValues(oNewAlert)
            If moAlertData.AddAlert(oNewAlert) Then
                AddAlertToCache(oNewAlert)
                nAlertID = oNewAlert.AlertID
                nRTField = oNewAlert.RTField
            End If
        End If

        oEditAlert.Dispose()
    End Sub

    'we need to establish the direction of the trendline 
    Private Function CalculateTrendlineDirection(ByVal oSymbol As VTBase80.INSSymbol, ByVal nPeriodicity As VTBase80.enuPeriodicity, ByVal nCompression As Short, ByVal dCreateDate As Date, ByVal dX1 As Date, ByVal fY1 As Single, ByVal dX2 As Date, ByVal fY2 As Single, ByRef bPriceAbove As Boolean) As Boolean
        Dim objOTRTData As VTBase80.IOTRTData
        Dim oDPPC As VTBase80.COTDPBase
        Dim fClose As Single
        Dim nIndex As Integer
        Dim dDate As Date
        Dim dbClose As Double

        ' Loads the symbol into the data manager if needed, so the bar data can be read even when
        ' no chart has it open.
        If Not moDataManager.ContainsDataObject(oSymbol.Symbol, oSymbol.Country, oSymbol.Exchange, oSymbol.SymbolType) Then
            moDataManager.ObtainDataObject(oSymbol.Symbol, oSymbol.Country, oSymbol.Exchange, oSymbol.SymbolType)
        End If
        objOTRTData = moDataManager.GetDataObject(oSymbol.Symbol, oSymbol.Country, oSymbol.Exchange, oSymbol.SymbolType)
        If objOTRTData Is Nothing Then
            Return False
        End If

        ' Bar data for the requested periodicity and compression; it is Nothing when that
        ' combination is not available for the symbol.
        oDPPC = CType(objOTRTData.DP(nPeriodicity, nCompression), VTBase80.COTDPBase)
        If oDPPC Is Nothing Then
            Return False
        End If

        'get last bar info - it contains the last Real Time Close  which is the same with the close of the last historical bar                                            
        moDataManager.GetLastBarInfo(oDPPC, False, nIndex, dDate, dbClose)

        If CalcTrendlineLimit(objOTRTData, nPeriodicity, nCompression, dCreateDate, dX1, fY1, dX2, fY2, fClose) Then
            If dbClose > 0 Then
                bPriceAbove = (CType(fClose, Double) > dbClose)
            End If
            Return True
        End If

        Return False
    End Function

    ''' <summary>
    ''' Opens the edit dialog for a cached alert. nRTField is written only when the user confirms.
    ''' The function returns silently when no periodicities are loaded or the ID is not cached.
    ''' </summary>
    Private Sub EditAlert(ByVal nAlertID As Integer, ByRef nRTField As VTBase80.IAlertManager.enuAlertType, ByVal oSymbol As VTBase80.INSSymbol) Implements VTBase80.IAlertManager.EditAlert
        Dim anPeriods() As VTBase80.enuPeriodicity
        Dim anCompressions() As Short

        Dim lResult As Long = moOTUtility.LoadedPCs(anPeriods, anCompressions)

        If lResult = 0 Then
            Exit Sub
        End If


        Dim eResult As DialogResult
        Dim oEditAlert As frmEditAlert

        If Not mcolAlerts.Contains(nAlertID) Then Exit Sub

        Dim oAlert As VTBase80.IAlert = CType(mcolAlerts.Item(nAlertID), VTBase80.IAlert)
        oEditAlert = New frmEditAlert
        oEditAlert.Initialize(oAlert.Symbol, anPeriods, anCompressions, moOTUtility)
        oEditAlert.InitData(oAlert)
        eResult = oEditAlert.ShowDialog()
        If eResult = DialogResult.OK Then
            ' GetValues writes straight into the cached instance, so the in-memory alert already
            ' holds the new values before they are saved and pushed to the viewer.
            oEditAlert.GetValues(oAlert)
            moAlertData.UpdateAlert(oAlert)
            moAlertsViewer.UpdateAlert(oAlert)

            nRTField = oAlert.RTField
        End If

        oEditAlert.Dispose()
    End Sub

    ''' <summary>
    ''' Applies a chart drag to an alert. A trendline alert takes both new endpoints. Any other
    ''' alert takes only fY1 as its new limit, and dX1, dX2 and fY2 are ignored.
    ''' </summary>
    Private Sub UpdateAlert(ByVal nAlertID As Integer, ByVal dX1 As Date, ByVal fY1 As Single, ByVal dX2 As Date, ByVal fY2 As Single) Implements VTBase80.IAlertManager.UpdateAlert
        If Not mcolAlerts.Contains(nAlertID) Then Exit Sub

        Dim oAlert As VTBase80.IAlert = CType(mcolAlerts.Item(nAlertID), VTBase80.IAlert)
        If Not oAlert Is Nothing Then
            If oAlert.Trendline Then
                oAlert.TrendlineDate1 = dX1
                oAlert.TrendlineDate2 = dX2
                oAlert.TrendlinePrice1 = fY1
                oAlert.TrendlinePrice2 = fY2
            Else
                oAlert.Limit = fY1
            End If

            moAlertData.UpdateAlert(oAlert)
            moAlertsViewer.UpdateAlert(oAlert)
        End If
    End Sub

    ''' <summary>
    ''' A trendline alert is first removed from the chart drawing and then from the cache. The
    ''' stored record is deleted even when the ID was not in the cache.
    ''' </summary>
    Private Sub RemoveAlert(ByVal nAlertID As Integer, ByVal bRemoveChart As Boolean) Implements VTBase80.IAlertManager.RemoveAlert
        If mcolAlerts.Contains(nAlertID) Then
            With CType(mcolAlerts.Item(nAlertID), VTBase80.IAlert)
                If .Trendline Then
                    'remove trendline from chart viz.
                    moOTUtility.RemoveTrendlineAlert(.Symbol, .Country, .Exchange, .SymbolType, .AlertID, bRemoveChart)
                End If

                RemoveAlertFromCache(nAlertID)
            End With
        End If

        moAlertData.RemoveAlert(nAlertID)
    End Sub

    ''' <summary>
    ''' Restores the viewer from minimized before showing it and bringing it to the front. It does
    ''' nothing before a viewer exists.
    ''' </summary>
    Private Sub ViewAlerts() Implements VTBase80.IAlertManager.ViewAlerts
        If moAlertsViewer Is Nothing Then
            Exit Sub
        End If

        moAlertsViewer.WindowState = FormWindowState.Normal
        moAlertsViewer.Show()
        moAlertsViewer.BringToFront()
    End Sub

    Private Sub HideAlerts() Implements VTBase80.IAlertManager.HideAlerts
        If moAlertsViewer Is Nothing Then
            Exit Sub
        End If

        moAlertsViewer.Hide()
    End Sub

    ''' <summary>
    ''' Reads every row of the Alerts table in the given database into new CVTAlert objects.
    ''' ScreenForNull supplies a default for each null column. A row is kept only when its symbol is
    ''' the all-symbols marker or is still known to the host. Each kept alert is saved, cached and,
    ''' for trendlines, has its chart objects copied across with ImportGOs.
    ''' </summary>
    Private Sub ImportAlerts(ByVal sPortfolioDBPath As String, ByVal sOTDBPath As String) Implements VTBase80.IAlertManager.ImportAlerts
        Dim oAlert As VTBase80.IAlert

        'import pending alerts from portfolio.pmd
        Dim oDB As dao.Database = goDBEngine.OpenDatabase(sPortfolioDBPath)
        Dim sSQL As String = "Select * From [Alerts]"
        Dim oRS As dao.Recordset = oDB.OpenRecordset(sSQL, dao.RecordsetTypeEnum.dbOpenForwardOnly)
        Dim oSymbol As VTBase80.INSSymbol

        ' The Finally block closes the recordset and database even when a row fails to convert;
        ' the exception still reaches the caller.
        Try
        Do While Not oRS.EOF
            oAlert = New CVTAlert

            With oAlert
                .Symbol = CStr(ScreenForNull(oRS.Fields("Symbol").Value, ""))
                ' Looks up the symbol with an empty country. The result decides whether the row is
                ' kept and supplies its country, exchange and type.
                moOTUtility.GetSymbolInfo(.Symbol, "", oSymbol)

                If StrComp(.Symbol, CAlertUtil.AllSymbols, CompareMethod.Text) = 0 Or oSymbol Is Nothing = False Then
                    'ignore alerts specific to symbols that no longer exist in OT
                    If StrComp(.Symbol, CAlertUtil.AllSymbols, CompareMethod.Text) = 0 Then
                        ' All-symbols alerts take the default country, exchange and type, which
                        ' makes them share the cache key that ProcessAlerts uses when no data
                        ' object is given.
                        .Country = CAlertUtil.DefaultCountry
                        .Exchange = CAlertUtil.DefaultExchange
                        .SymbolType = CAlertUtil.DefaultSymbolType
                    Else
                        .Country = oSymbol.Country
                        .Exchange = oSymbol.Exchange
                        .SymbolType = oSymbol.SymbolType
                    End If

                    .DirectionBelow = CBool(ScreenForNull(oRS.Fields("Direction_Below").Value, False))
                    .RTField = CType(ScreenForNull(oRS.Fields("RTField").Value, 0), VTBase80.IAlertManager.enuAlertType)
                    .Status = CType(ScreenForNull(oRS.Fields("Status").Value, 0), VTBase80.IAlertManager.enuAlertStatus)
                    .GTC = CBool(ScreenForNull(oRS.Fields("GTC").Value, False))
                    .DateCreated = CDate(ScreenForNull(oRS.Fields("DateCreated").Value, #1/1/1970#))
                    .AlertType = CInt(ScreenForNull(oRS.Fields("AlertType").Value, 0))
                    .WAVPath = CStr(ScreenForNull(oRS.Fields("WAV Path").Value, ""))
                    .DateHit = CDate(ScreenForNull(oRS.Fields("DateHit").Value, #1/1/1970#))
                    .RTValueHit = CSng(ScreenForNull(oRS.Fields("RTValueHit").Value, 0.0F))
                    .Periodicity = CType(ScreenForNull(oRS.Fields("Periodicity").Value, VTBase80.enuPeriodicity.OneDay), VTBase80.enuPeriodicity)
                    .Compression = CShort(ScreenForNull(oRS.Fields("Compression").Value, CShort(0)))
                    .Trendline = CBool(ScreenForNull(oRS.Fields("Trendline").Value, False))
                    .TrendlineDate1 = CDate(ScreenForNull(oRS.Fields("TrendlineDate1").Value, #1/1/1970#))
                    .TrendlineDate2 = CDate(ScreenForNull(oRS.Fields("TrendlineDate2").Value, #1/1/1970#))
                    .TrendlinePrice1 = CSng(ScreenForNull(oRS.Fields("TrendlinePrice1").Value, 0.0F))
                    .TrendlinePrice2 = CSng(ScreenForNull(oRS.Fields("TrendlinePrice2").Value, 0.0F))

                    ' The AddAlert result is not checked here, so the alert is cached even if
                    ' saving fails.
                    moAlertData.AddAlert(oAlert)
                    AddAlertToCache(oAlert)

                    If oAlert.Trendline Then
                        ' Runs once per trendline alert. Each run first deletes and then recopies
                        ' all objects for that symbol, so several trendline alerts on one symbol
                        ' still leave a single copy.
                        ImportGOs(sOTDBPath, oAlert.Symbol, oAlert.Country, oAlert.Exchange, oAlert.SymbolType)
                    End If
                Else
                    ' Rows whose symbol no longer exists are dropped without being saved or
                    ' cached.
                    oAlert = Nothing
                End If
            End With
            oRS.MoveNext()
        Loop

        Finally
        oRS.Close()
        oDB.Close()
        End Try

        oRS = Nothing
        oDB = Nothing
    End Sub

    'When importing we need to move the chart's Graphical Objs from Personal.otd to 
    'the OT.otd
    Private Sub ImportGOs(ByVal sDBPath As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As VTBase80.enuSymbolType)
        Dim oCADOConnection As New VTUtility80.CADOConnection
        Dim sSQL As String

        ' The first connection opens the target OT.otd and removes that symbol's existing
        ' graphical objects.
        oCADOConnection.Open(connectionString:="Provider=""Microsoft.Jet.OLEDB.4.0"";" & _
                              "Jet OLEDB:Engine Type=5;" & _
                              "Jet OLEDB:Compact Without Replica Repair=False;" & _
                              "Jet OLEDB:Create System Database=False;" & _
                              "Jet OLEDB:Database Locking Mode=1;" & _
                              "Jet OLEDB:Don't Copy Locale on Compact=False;" & _
                              "Jet OLEDB:Encrypt Database=False;" & _
                              "Jet OLEDB:Global Bulk Transactions=1;" & _
                              "Jet OLEDB:Global Partial Bulk Ops=2;" & _
                              "Jet OLEDB:Registry Path=;" & _
                              "Jet OLEDB:SFP=False;" & _
                              "Jet OLEDB:System database=;" & _
                              "Extended Properties=;" & _
                              "Mode=Share Deny None;" & _
                              "Persist Security Info=False;" & _
                              "Data Source=" & AppPath & "\OT.otd")

        sSQL = "Delete From [GraphicalObjects] Where [Symbol] = '" & VTUtility80.modDBUtils.SQLFixup(sSymbol) & "' AND " & _
               "      [Country] = '" & VTUtility80.modDBUtils.SQLFixup(sCountry) & "' AND " & _
               "      [Exchange] = '" & VTUtility80.modDBUtils.SQLFixup(sExchange) & "' AND " & _
               "      [SymbolType] = " & CStr(nSymbolType)

        oCADOConnection.ExecuteNonQuery(sSQL)
        oCADOConnection.Close()

        ' The second connection opens the source database; the insert below pushes rows from it
        ' into the target file.
        oCADOConnection.Open(connectionString:="Provider=""Microsoft.Jet.OLEDB.4.0"";" & _
                              "Jet OLEDB:Engine Type=5;" & _
                              "Jet OLEDB:Compact Without Replica Repair=False;" & _
                              "Jet OLEDB:Create System Database=False;" & _
                              "Jet OLEDB:Database Locking Mode=1;" & _
                              "Jet OLEDB:Don't Copy Locale on Compact=False;" & _
                              "Jet OLEDB:Encrypt Database=False;" & _
                              "Jet OLEDB:Global Bulk Transactions=1;" & _
                              "Jet OLEDB:Global Partial Bulk Ops=2;" & _
                              "Jet OLEDB:Registry Path=;" & _
                              "Jet OLEDB:SFP=False;" & _
                              "Jet OLEDB:System database=;" & _
                              "Extended Properties=;" & _
                              "Mode=Share Deny None;" & _
                              "Persist Security Info=False;" & _
                              "Data Source=" & sDBPath)

        ' The IN clause names the external target file, so the source connection can select its
        ' matching rows and append them to OT.otd in a single statement.
        sSQL = "Insert Into [GraphicalObjects] In '" & AppPath & "\OT.otd'" & _
               " Select [GraphicalObjects].*" & _
               " From [GraphicalObjects]" & _
               " Where [Symbol] = '" & VTUtility80.modDBUtils.SQLFixup(sSymbol) & "' AND" & _
               "       [Country] = '" & VTUtility80.modDBUtils.SQLFixup(sCountry) & "' AND" & _
               "       [Exchange] = '" & VTUtility80.modDBUtils.SQLFixup(sExchange) & "' AND" & _
               "       [SymbolType] = " & CStr(nSymbolType)

        oCADOConnection.ExecuteNonQuery(sSQL)
        oCADOConnection.Close()

        oCADOConnection = Nothing
    End Sub

    Public Function AddTrendlineAlertEx(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As VTBase80.enuSymbolType, ByVal nPeriodicity As VTBase80.enuPeriodicity, ByVal nCompression As Short, ByVal dCreationDate As Date, ByVal dX1 As Date, ByVal fY1 As Single, ByVal dX2 As Date, ByVal fY2 As Single, ByVal nNumBands As Short, ByRef nAlertBand As Short, ByRef bPriceAbove As Boolean) As Integer Implements VTBase80.IAlertManager.AddTrendlineAlertEx
        Dim sCallStack As String = String.Empty

        Try

        Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sCallStack)
            VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sCallStack, False)
        End Try

    End Function

    Public Sub EditTrendlineAlert(ByVal nAlertID As Integer, ByVal dX1 As Date, ByVal fY1 As Single, ByVal dX2 As Date, ByVal fY2 As Single, ByVal nNumBands As Short, ByRef nAlertBand As Short, ByVal bAutoPriceCalc As Boolean, ByRef bPriceAbove As Boolean) Implements VTBase80.IAlertManager.EditTrendlineAlert
        Dim sCallStack As String = String.Empty

        Try

        Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sCallStack)
            VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sCallStack, False)
        End Try

    End Sub


#Region " IOTDataNotify interface"

    ''' <summary>
    ''' Name this subscriber reports to the data manager.
    ''' </summary>
    Private ReadOnly Property Name() As String Implements VTBase80.IOTDataNotify.Name
        Get
            Name = "AlertManager"
        End Get
    End Property

    ''' <summary>
    ''' Tells the data manager this subscriber is not a chart.
    ''' </summary>
    Private ReadOnly Property IsChart() As Boolean Implements VTBase80.IOTDataNotify.IsChart
        Get
            IsChart = False
        End Get
    End Property

    ''' <summary>
    ''' Bar notifications are ignored; alerts are checked on ticks and analysis events.
    ''' </summary>
    Private Sub NotifyBars(ByVal oRTData As VTBase80.IOTRTData, ByVal nPeriodicity As VTBase80.enuPeriodicity, ByVal nCompression As Short, ByVal nNumBars As Integer) Implements VTBase80.IOTDataNotify.NotifyBars
    End Sub

    Private Sub NotifyChange(ByVal oRTData As VTBase80.IOTRTData, ByVal nMessage As VTBase80.enuDataChangedType, ByVal nPeriodicity As VTBase80.enuPeriodicity, ByVal nCompression As Short) Implements VTBase80.IOTDataNotify.NotifyChange
    End Sub

    ''' <summary>
    ''' Ticks are processed only in RealTime mode. The tick's symbol key is checked with bRealTime
    ''' True and no signal arguments, so only price and field alerts can fire from here.
    ''' </summary>
    Private Sub NotifyTick(ByVal oRTData As VTBase80.IOTRTData, ByVal bTrade As Boolean, ByVal bLastTick As Boolean) Implements VTBase80.IOTDataNotify.NotifyTick
        If moOTUtility.Mode <> VTBase80.enuMode.RealTime Then
            Exit Sub
        End If
        ProcessAlerts(oRTData, True, False, CType(0, VTBase80.enuPeriodicity), 0, 0, "")
    End Sub

#End Region


#Region " INSAnalyze Notify interface"

    ''' <summary>
    ''' Name reported to the analysis manager.
    ''' </summary>
    Private ReadOnly Property AnalyzeNotifyName() As String Implements VTBase80.INSAnalyzeNotify.Name
        Get
            AnalyzeNotifyName = "AlertManager"
        End Get
    End Property

    ''' <summary>
    ''' Runs only in RealTime or EndOfDay mode. It builds a trade-time stamp for the vote and
    ''' compares the signal plus that time with the last one stored for the symbol and period. If
    ''' the stored value is the same signal followed by "_" and 10:30:00, a repeat vote whose trade
    ''' time also maps to 10:30:00 is not treated as new. A new signal checks the symbol's own
    ''' alerts and then the all-symbols alerts, and records the new value.
    ''' </summary>
    Private Sub NotifyVote(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As VTBase80.enuSymbolType, ByVal nPeriodicity As VTBase80.enuPeriodicity, ByVal nCompression As Short, ByVal sProfile As String, ByVal sStrategy As String, ByVal nCurrentSignal As Integer, ByVal nCurrentAdv As Short, ByVal nPreviousSignal As Integer, ByVal nPreviousAdv As Short, ByVal nCurrentSignalUnMasked As Integer, ByVal nPreviousSignalUnMasked As Integer, ByVal nCurrentSignalEnum As VTBase80.enuSignals, ByVal nPrevSignalEnum As VTBase80.enuSignals) Implements VTBase80.INSAnalyzeNotify.NotifyVote
        'Don't call ProcessAlerts here for New Vote (i.e. New Signal alerts), because each time is
        'fired, a New Signal alert will be enabled, which defeats the purpose of New Signal.
        'It must be called only when the Quote Window is made dirty in the integrated trade window
        Dim oData As VTBase80.IOTRTData = Nothing
        ' Starts True, so the first vote seen for a signal key always counts as new.
        Dim bNewSignal As Boolean = True
        Dim dtMarketDate As Date
        Dim oPeriod As VTUtility80.CPeriod

        If Not (moOTUtility.Mode = VTBase80.enuMode.RealTime Or moOTUtility.Mode = VTBase80.enuMode.EndOfDay) Then
            Exit Sub
        End If

        oPeriod = VTUtility80.CProfile.GetPeriod(nPeriodicity, nCompression)

        Dim oTradePeriod As VTBase80.INSTradePeriodPC
        ' Volume-based periods use a one-minute base for the trade period; other periods use their
        ' own base periodicity and compression.
        If oPeriod.BasePeriodicity = VTBase80.enuPeriodicity.Volume Then
            oTradePeriod = goTradePeriodMgr.GetReferenceEx(sSymbol, sCountry, sExchange, nPeriodicity, nCompression, VTBase80.enuPeriodicity.OneMinute, 1,
                                                           VTBase80.enuNSTimeZone.ntzUseDefault,
                                                           0, -100, False, Nothing)
        Else
            oTradePeriod = goTradePeriodMgr.GetReferenceEx(sSymbol, sCountry, sExchange, nPeriodicity, nCompression, oPeriod.BasePeriodicity, oPeriod.BaseCompression,
                                                          VTBase80.enuNSTimeZone.ntzUseDefault,
                                                          0, -100, False, Nothing)
        End If
        ' Only the time-of-day part of this trade date goes into the stored signal value, so a
        ' signal that changes within the same bar time is still caught.
        dtMarketDate = oTradePeriod.MakeTradeDate(Now)

        'Need to check whether the key exists in for this symbol and the preciously stored signal is not the same
        'if if is the same then no new signal is fired - otherwise the new signal is being treated and re-populates or adds a new entry in the dictionary
        Dim sSignalKey As String = CAlertUtil.SignalKey(sSymbol, sCountry, sExchange, nSymbolType, nPeriodicity, nCompression)


        Dim sTempValue As String
        Dim sKey As String
        Dim sFiringTime As String


        If mcolSignalAlert.ContainsKey(sSignalKey) Then
            'we will build the value - similar to a new key 
            'and analyze checking if the built value was stored
            'we do not want the date in the key as some of the votes do get changed even intraday in a day
            sTempValue = "" & CInt(nCurrentSignalEnum)
            sFiringTime = dtMarketDate.TimeOfDay.ToString
            sKey = sTempValue & "_" & sFiringTime

            If mcolSignalAlert.Item(sSignalKey) <> sKey Then
                bNewSignal = True
            Else
                bNewSignal = False
            End If
        End If

        ' Unlike NotifyPattern, this does not obtain a data object, so a symbol that is not loaded
        ' gets only the all-symbols check.
        If moDataManager.ContainsDataObject(sSymbol, sCountry, sExchange, nSymbolType) Then
            'We don't want to obtain a data object that does not exist if the symbol is not loaded into memory
            oData = moDataManager.GetDataObject(sSymbol, sCountry, sExchange, nSymbolType)
        End If


        If bNewSignal Then
            If Not oData Is Nothing Then
                ' The symbol's own alerts are checked only when its data object is loaded.
                ProcessAlerts(oData, False, True, nPeriodicity, nCompression, nCurrentSignalEnum, sSymbol)
            End If
            ' With no data object, ProcessAlerts uses the all-symbols key, so alerts set for every
            ' symbol are checked against this vote.
            ProcessAlerts(Nothing, False, True, nPeriodicity, nCompression, nCurrentSignalEnum, sSymbol)
            ' Stores the same "signal_time" text that the comparison above builds, so the next
            ' identical vote is recognized.
            If mcolSignalAlert.ContainsKey(sSignalKey) Then
                mcolSignalAlert.Item(sSignalKey) = "" & CType(nCurrentSignalEnum, Integer) & "_" & dtMarketDate.TimeOfDay.ToString()
            Else
                mcolSignalAlert.Add(sSignalKey, "" & CType(nCurrentSignalEnum, Integer) & "_" & dtMarketDate.TimeOfDay.ToString())
            End If
        End If

        'Following code is needed to ensure that alerts of other types are checked for all symbols
        'when vote notifications are not for base periodicity
        If nPeriodicity >= VTBase80.enuPeriodicity.OneDay Then
            ProcessAlerts(oData, False, False, CType(0, VTBase80.enuPeriodicity), 0, 0, "")
        End If
    End Sub

    'The validation of the timestamp of New Pattern alert has to happen here
    'because ProcessAlerts will fire a CheckAlert even if the Pattern Name is not
    'refreshed in the VTBrokerageTradeWindow. Also this time stamp will be in sync with
    'the time stamp validation that in the Trade Window when displaying the Alerts screen.
    'The validation in the Trade Window will continue for safety for other alert types
    Private Sub NotifyPattern(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As VTBase80.enuSymbolType, ByVal nPeriodicity As VTBase80.enuPeriodicity, ByVal nCompression As Short, ByVal sProfile As String, ByRef atPatternInfo() As VTBase80.TypePatternInfo) Implements VTBase80.INSAnalyzeNotify.NotifyPattern
        ' Unlike NotifyVote, this obtains the data object when needed, so pattern alerts are
        ' checked even for symbols not yet loaded.
        Dim oData As VTBase80.IOTRTData = Nothing
        Dim tSymbolInfo As VTBase80.tSymbol


        If moDataManager.ContainsDataObject(sSymbol, sCountry, sExchange, nSymbolType) Then
            oData = moDataManager.GetDataObject(sSymbol, sCountry, sExchange, nSymbolType)
        Else
            moDataManager.ObtainDataObject(sSymbol, sCountry, sExchange, nSymbolType)
            oData = moDataManager.GetDataObject(sSymbol, sCountry, sExchange, nSymbolType)
        End If

        tSymbolInfo.sSymbol = sSymbol
        tSymbolInfo.sCountry = sCountry
        tSymbolInfo.sExchange = sExchange
        tSymbolInfo.nSymbolType = nSymbolType

        ProcessAlertsForPatterns(oData, tSymbolInfo, atPatternInfo, nPeriodicity, nCompression)
    End Sub

    Private Sub NotifyThrottle() Implements VTBase80.INSAnalyzeNotify.NotifyThrottle
        'Throttle has no effect on alerts
    End Sub
#End Region

    ''' <summary>
    ''' Opens the chart for an alert chosen in the viewer. A periodicity of -100 from the viewer is
    ''' replaced with the host's current periodicity and compression. Errors that pass the
    ''' native-exception filter are logged rather than thrown.
    ''' </summary>
    Private Sub moOrderNotifyMgr_OnReplaceChart(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As VTBase80.enuSymbolType, ByVal nPeriodicity As VTBase80.enuPeriodicity, ByVal nCompression As Short) Handles moAlertsViewer.OnReplaceChart
        Dim sCallStack As String = String.Empty

        Try
            If nPeriodicity = -100 Then
                moOTUtility.GetCurrentPC(nPeriodicity, nCompression)
            End If
            moOTUtility.ReplaceChart(sSymbol, sCountry, sExchange, nSymbolType, nPeriodicity, nCompression)
        Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sCallStack)
            VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sCallStack, True)
        End Try

    End Sub

    ''' <summary>
    ''' Adds an alert with no symbol and a zero price, which skips the duplicate check and leaves
    ''' the user to fill in the dialog. The returned ID is not used.
    ''' </summary>
    Private Sub moAlertsViewer_OnAddAlert() Handles moAlertsViewer.OnAddAlert
        Dim sCallStack As String = String.Empty

        Try
            Dim nID As Integer
            AddRegularAlert(Nothing, 0, nID)
        Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sCallStack)
            VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sCallStack, True)
        End Try

    End Sub

    ''' <summary>
    ''' Looks up the symbol information for the chosen alert and opens the edit dialog. The alert
    ''' type written back by EditAlert is not used here.
    ''' </summary>
    Private Sub moAlertsViewer_OnEditAlert(ByVal nAlertID As Integer) Handles moAlertsViewer.OnEditAlert
        Dim sCallStack As String = String.Empty

        Try
            If Me.mcolAlerts.Contains(nAlertID) Then
                Dim oVtAlert As VTBase80.IAlert = CType(mcolAlerts(nAlertID), VTBase80.IAlert)

                Dim oINSSymbol As VTBase80.INSSymbol
                moOTUtility.GetSymbolInfo(oVtAlert.Symbol, oVtAlert.Country, oINSSymbol)

                Dim enumAlertType As VTBase80.IAlertManager.enuAlertType = Nothing
                Me.EditAlert(nAlertID, enumAlertType, oINSSymbol)

            End If
        Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sCallStack)
            VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sCallStack, True)
        End Try

    End Sub

    ''' <summary>
    ''' Deleting from the viewer also removes the trendline from the chart, because bRemoveChart is
    ''' True.
    ''' </summary>
    Private Sub moAlertsViewer_OnDeleteAlert(ByVal nAlertID As Integer) Handles moAlertsViewer.OnDeleteAlert
        Dim sCallStack As String = String.Empty

        Try
            Me.RemoveAlert(nAlertID, True)
        Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sCallStack)
            VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sCallStack, True)
        End Try
    End Sub


    ''' <summary>
    ''' Checks every enabled alert under one symbol key. A data object selects that symbol's key.
    ''' Nothing selects the all-symbols key, which is allowed only when bNewSignal is True. The loop
    ''' bound is fixed before the loop starts, so a clone CheckAlert adds under the same key is not
    ''' visited in the same pass.
    ''' </summary>
    Private Sub ProcessAlerts(ByVal oData As VTBase80.IOTRTData, ByVal bRealTime As Boolean, ByVal bNewSignal As Boolean, ByVal nSignalPeriodicity As VTBase80.enuPeriodicity, ByVal nSignalCompression As Short, ByVal nSignal As VTBase80.enuSignals, ByVal sNewSignalSymbol As String)
        Dim colAlerts As ArrayList
        Dim nIndex As Integer
        Dim nAlertID As Integer
        Dim oAlert As VTBase80.IAlert
        Dim sKey As String

        ' With no data object only the new-signal path has work to do; price alerts need live
        ' values.
        If oData Is Nothing And bNewSignal = False Then
            Exit Sub
        End If

        If Not oData Is Nothing Then
            sKey = CAlertUtil.CollectionKey(oData.Symbol, oData.Country, oData.Exchange, oData.SymbolType)
        Else
            sKey = CAlertUtil.CollectionKey(CAlertUtil.AllSymbols, CAlertUtil.DefaultCountry, CAlertUtil.DefaultExchange, CAlertUtil.DefaultSymbolType)
        End If

        If mcolAlertTracker.Contains(sKey) Then
            If mcolAlertTracker.Item(sKey) Is Nothing Then
                'this should never happen
                Exit Sub
            End If

            colAlerts = CType(mcolAlertTracker.Item(sKey), ArrayList)
            For nIndex = 0 To colAlerts.Count - 1
                nAlertID = CType(colAlerts.Item(nIndex), Integer)
                ' Relies on every tracked ID also being in mcolAlerts; AddAlertToCache and
                ' RemoveAlertFromCache update both lists together.
                oAlert = CType(mcolAlerts.Item(nAlertID), VTBase80.IAlert)
                If oAlert.Status = VTBase80.IAlertManager.enuAlertStatus.Enabled Then
                    CheckAlert(oAlert, oData, bRealTime, bNewSignal, nSignalPeriodicity, nSignalCompression, nSignal, sNewSignalSymbol, False, "")
                End If
            Next
        End If
    End Sub


    ''' <summary>
    ''' Scans every cached alert, not one key's list. Pattern alerts must match the incoming symbol
    ''' unless they are for all symbols. PatternProbability alerts fire for any symbol. Nothing is checked while pattern power is
    ''' disabled.
    ''' </summary>
    Private Sub ProcessAlertsForPatterns(ByVal oData As VTBase80.IOTRTData, ByVal tSymbolInfo As VTBase80.tSymbol, ByVal atPatternInfo() As VTBase80.TypePatternInfo, ByVal nPeriod As VTBase80.enuPeriodicity, ByVal nCompression As Short)
        Dim nAlertIndex As Integer
        Dim oAlert As VTBase80.IAlert
        Dim tPatternInfo As VTBase80.TypePatternInfo

        tPatternInfo = New VTBase80.TypePatternInfo
        Dim bErrorExists As Boolean
        Dim dHighestDate As Date
        Dim nCount As Integer

        If oData Is Nothing Then
            Exit Sub
        End If

        'This proc is called when alerts for patterns are sent throuh notify_pattern() notification.
        If goOTProcessCallback.GetPatternPower() = VTBase80.enuPatternPower.Disabled Then
            Exit Sub
        End If

        If mcolAlerts.Count = 0 Then
            Exit Sub
        End If

        ' The count is taken before the loop, so clones that CheckAlert adds for
        ' PatternProbability alerts are not looped over in this call.
        nCount = mcolAlerts.Count
        ' Latest time stamp already checked for this symbol and period; patterns older than it are
        ' not reported again.
        dHighestDate = CAlertUtil.GetTimeStampPatternChecked(tSymbolInfo.sSymbol, mcolAlerts, nPeriod, nCompression)

        For nAlertIndex = 0 To nCount - 1
            ' The cached value is cast to the concrete CVTAlert type.
            oAlert = CType(mcolAlerts.Values(nAlertIndex), CVTAlert)
            If oAlert.Status <> VTBase80.IAlertManager.enuAlertStatus.Enabled Then
                Continue For
            End If

            If oAlert.Trendline = True Then
                Continue For
            End If

            If oAlert.RTField <> VTBase80.IAlertManager.enuAlertType.Pattern And oAlert.RTField <> VTBase80.IAlertManager.enuAlertType.PatternProbability Then
                Continue For
            End If

            'for a Pattern alert, if the symbol is ALL, look for patterns for all symbols. Otherwise, match the
            'symbol in the alert with the incoming symbol.
            If oAlert.RTField = VTBase80.IAlertManager.enuAlertType.Pattern Then
                If StrComp(oAlert.Symbol, CAlertUtil.AllSymbols, CompareMethod.Text) <> 0 AndAlso StrComp(oAlert.Symbol, tSymbolInfo.sSymbol, CompareMethod.Text) <> 0 Then
                    Continue For
                End If
            End If

            ' The pattern is chosen from the same array on every pass, so every matching alert in
            ' one call sees the same pattern.
            tPatternInfo = CAlertUtil.GetPattern(atPatternInfo, bErrorExists)

            ' A failure reading the pattern stops checking the remaining alerts.
            If bErrorExists = True Then
                'Error in getting pattern info.
                Exit For
            End If

            'Fire the alert if the symbol has a new pattern
            If dHighestDate <> #1/2/1970# Then
                If tPatternInfo.dDate < dHighestDate Then
                    Exit Sub
                End If
            End If

            ' Calls CheckAlert with bNewPattern True and the notified periodicity and compression.
            ' The alert fires only when its own periodicity and compression match.
            CheckAlert(oAlert, oData, False, False, nPeriod, nCompression, 0, tSymbolInfo.sSymbol, True, tPatternInfo.sShortName)
        Next nAlertIndex
    End Sub

    ''' <summary>
    ''' Decides whether one alert fired or expired, then acts on it and saves the alert. Price
    ''' alerts fire on a live value crossing the limit. Signal and pattern alerts fire on a matching
    ''' new signal or pattern for the same periodicity and compression. The alert is saved and the
    ''' viewer refreshed on every call, fired or not.
    ''' </summary>
    Private Sub CheckAlert(ByVal oAlert As VTBase80.IAlert, ByVal oData As VTBase80.IOTRTData, ByVal bRealTime As Boolean, ByVal bNewSignal As Boolean, ByVal nAlertPeriodicity As VTBase80.enuPeriodicity, ByVal nAlertCompression As Short, ByVal nSignal As VTBase80.enuSignals, ByVal sAlertSymbol As String, ByVal bNewPattern As Boolean, ByVal sPatternName As String)
        If oAlert Is Nothing Then
            Exit Sub
        End If

        ' Regular means any alert type other than the two signal kinds and the two pattern kinds.
        Dim bRegularAlert As Boolean = Not (oAlert.RTField = VTBase80.IAlertManager.enuAlertType.SignalPercent OrElse _
                                            oAlert.RTField = VTBase80.IAlertManager.enuAlertType.Signal OrElse _
                                            oAlert.RTField = VTBase80.IAlertManager.enuAlertType.Pattern OrElse _
                                            oAlert.RTField = VTBase80.IAlertManager.enuAlertType.PatternProbability)
        Dim bFired As Boolean
        Dim dtHitTimeStamp As Date
        Dim fRTData As Single

        If bRegularAlert Then
            Dim RTField As VTBase80.enuField

            RTField = CAlertUtil.TranslateAlertToRTField(oAlert.RTField)
            ' Only regular alerts read a live field value. For signal and pattern alerts fRTData
            ' stays 0 and the hit time keeps its default value, so the price branch below cannot
            ' fire them.
            fRTData = CSng(moDataManager.GetRTFieldValueEx(oData, RTField, bRealTime, dtHitTimeStamp))

        End If
        ' The value last read is stored on every check, and is 0 for signal and pattern alerts.
        oAlert.RTValueHit = fRTData

        ' A trendline's limit is recalculated at the hit time, so the threshold follows the line.
        ' If the calculation fails, the limit takes the current value and fRTData is zeroed, so
        ' the alert cannot fire on this pass.
        If oAlert.Trendline Then
            If CalcTrendlineLimit(oData, oAlert.Periodicity, oAlert.Compression, dtHitTimeStamp, oAlert.TrendlineDate1, oAlert.TrendlinePrice1, oAlert.TrendlineDate2, oAlert.TrendlinePrice2, oAlert.Limit) = False Then
                oAlert.Limit = fRTData
                fRTData = 0.0F
            End If
        End If

        ' Expired means not good-till-cancelled, still enabled, and created on an earlier calendar
        ' day than today. The integer parts of the OLE dates are the day numbers, so a creation
        ' late yesterday compared with a check early today differs by one and expires.
        Dim bExpired As Boolean = (Not oAlert.GTC And CLng(Fix(oAlert.DateCreated.ToOADate())) < CLng(Fix(Now.ToOADate())) And oAlert.Status = VTBase80.IAlertManager.enuAlertStatus.Enabled)
        ' Signal alerts need a new-signal notification and a signal that CheckNewSignal accepts
        ' for this alert's type and direction settings.
        Dim bNewSignalSet As Boolean = ((oAlert.RTField = VTBase80.IAlertManager.enuAlertType.Signal Or _
                                     oAlert.RTField = VTBase80.IAlertManager.enuAlertType.SignalPercent) AndAlso _
                                     bNewSignal AndAlso _
                                     CheckNewSignal(oAlert, nSignal))

        ' Fires on a new signal or pattern with matching periodicity and compression. It also
        ' fires on a nonzero value from an enabled alert with a non-negative type, read no earlier
        ' than the creation time, that reaches the limit in the alert's direction. With
        ' DirectionBelow False and limit 50, a value of 50.25 fires and 49.9 does not.
        bFired = (((bNewSignalSet OrElse bNewPattern) And _
                   oAlert.Periodicity = nAlertPeriodicity And _
                   oAlert.Compression = nAlertCompression) Or _
                  ((Not fRTData = 0.0 And _
                    oAlert.Status = VTBase80.IAlertManager.enuAlertStatus.Enabled And _
                    dtHitTimeStamp >= oAlert.DateCreated And _
                    oAlert.RTField >= 0) And _
                   ((oAlert.DirectionBelow And fRTData <= oAlert.Limit) Or (Not oAlert.DirectionBelow And fRTData >= oAlert.Limit))))

        ' A trendline that fired or expired is switched off on the chart too.
        If oAlert.Trendline AndAlso (bFired Or bExpired) Then
            moOTUtility.EnableTrendlineAlert(oAlert.Symbol, oAlert.Country, oAlert.Exchange, oAlert.SymbolType, oAlert.AlertID, False, -1)

        End If

        ' Expiry is checked first, so an alert that is both expired and fired is only marked
        ' expired and raises none of the notifications.
        If bExpired Then
            oAlert.Status = VTBase80.IAlertManager.enuAlertStatus.Expired
        ElseIf bFired Then
            'Signal based alerting should not be disabled when fired
            If oAlert.RTField <> VTBase80.IAlertManager.enuAlertType.Signal AndAlso oAlert.RTField <> VTBase80.IAlertManager.enuAlertType.PatternProbability Then
                oAlert.Status = VTBase80.IAlertManager.enuAlertStatus.Fired
                oAlert.DateHit = Now
            End If

            ' The host is told first, before any sound or window.
            CType(moOTUtility, VTBase80.IAlertNotify).AlertFired(oAlert)

            ' AlertType is a set of bits: 1 plays a sound, 2 shows a popup and 4 shows the viewer.
            ' A value of 5 plays the sound and shows the viewer with no popup. Neither window is
            ' shown in RecoveryBackfill mode.
            If ((oAlert.AlertType \ 4) Mod 2 = 1) And moOTUtility.Mode <> VTBase80.enuMode.RecoveryBackfill Then
                moAlertsViewer.Show()
                moAlertsViewer.WindowState = FormWindowState.Normal
            End If

            If ((oAlert.AlertType Mod 2) = 1) Then
                PlayAlertSound(oAlert.WAVPath)
            End If

            If ((oAlert.AlertType \ 2) Mod 2 = 1) And moOTUtility.Mode <> VTBase80.enuMode.RecoveryBackfill Then
                ShowAlert(oAlert, bNewSignal, nAlertPeriodicity, nAlertCompression, nSignal, fRTData, sAlertSymbol, bNewPattern, sPatternName)
            End If

            ' Signal, PatternProbability and always-active SignalPercent alerts keep the original
            ' enabled. They save a fired copy carrying the symbol that triggered it, so one
            ' all-symbols alert can record hits for many symbols.
            If oAlert.RTField = VTBase80.IAlertManager.enuAlertType.Signal OrElse oAlert.RTField = VTBase80.IAlertManager.enuAlertType.PatternProbability OrElse _
               (oAlert.RTField = VTBase80.IAlertManager.enuAlertType.SignalPercent AndAlso oAlert.AlertAlwaysActive = True) Then
                'create an alert instance for all symbols but given the fired symbol into
                'the to be persisted clone version.

                Dim oClonedAlert As VTBase80.IAlert = oAlert.Clone()
                oClonedAlert.Symbol = sAlertSymbol
                oClonedAlert.Status = VTBase80.IAlertManager.enuAlertStatus.Fired
                oClonedAlert.DateHit = Now
                ' Puts the original back to Enabled, which also undoes the Fired status set above
                ' for an always-active SignalPercent alert.
                oAlert.Status = VTBase80.IAlertManager.enuAlertStatus.Enabled

                ' The clone is cached only when saving succeeds, but it is passed to the viewer
                ' either way.
                If moAlertData.AddAlert(oClonedAlert) Then
                    AddAlertToCache(oClonedAlert)
                End If
                moAlertsViewer.AddAlert(oClonedAlert)
            End If
        End If

        ' Saves RTValueHit, the recalculated trendline limit and any status change even when
        ' nothing fired.
        moAlertData.UpdateAlert(oAlert)
        moAlertsViewer.UpdateAlert(oAlert)
    End Sub


#Region "CheckAlert Util Methods"

    ''' <summary>
    ''' Turns the alert's direction setting into long and short flags for the overload below. A
    ''' direction outside the three handled values returns the default False.
    ''' </summary>
    Private Function CheckNewSignal(ByVal oAlert As VTBase80.IAlert, ByVal nSignal As VTBase80.enuSignals) As Boolean
        If oAlert.AlertSignalDirection = VTBase80.enuSignalAlertDirections.eSigAlertDirection_Both Then
            Return CheckNewSignal(oAlert, nSignal, True, True)
        ElseIf oAlert.AlertSignalDirection = VTBase80.enuSignalAlertDirections.eSigAlertDirection_LongOnly Then
            Return CheckNewSignal(oAlert, nSignal, True, False)
        ElseIf oAlert.AlertSignalDirection = VTBase80.enuSignalAlertDirections.eSigAlertDirection_ShortOnly Then
            Return CheckNewSignal(oAlert, nSignal, False, True)
        End If
    End Function

    ''' <summary>
    ''' AlertSignalType is a bit mask of signal kinds the alert accepts, and each enabled kind is
    ''' tested against the incoming signal. Follow, buffered follow and reinforce signals also need
    ''' their side enabled. An alert accepting only Follow with LongOnly returns False for
    ''' FollowShort. Pending exit matches only PendingExitLong and final exit matches only EOD,
    ''' whatever the direction flags.
    ''' </summary>
    Private Function CheckNewSignal(ByVal oAlert As VTBase80.IAlert, ByVal nSignal As VTBase80.enuSignals, ByVal bLong As Boolean, ByVal bShort As Boolean) As Boolean
        If ((oAlert.AlertSignalType And VTBase80.enuSignalAlertTypes.eSigAlertType_BufferedFollow) _
                                                    = VTBase80.enuSignalAlertTypes.eSigAlertType_BufferedFollow) Then
            If nSignal = VTBase80.enuSignals.BufferedFollowLong Then
                If bLong Then
                    Return True
                End If
            End If

            If nSignal = VTBase80.enuSignals.BufferedFollowShort Then
                If bShort Then
                    Return True
                End If
            End If
        End If

        If ((oAlert.AlertSignalType And VTBase80.enuSignalAlertTypes.eSigAlertType_Follow) _
                                                    = VTBase80.enuSignalAlertTypes.eSigAlertType_Follow) Then
            If nSignal = VTBase80.enuSignals.FollowLong Then
                If bLong Then
                    Return True
                End If
            End If

            If nSignal = VTBase80.enuSignals.FollowShort Then
                If bShort Then
                    Return True
                End If
            End If
        End If

        If ((oAlert.AlertSignalType And VTBase80.enuSignalAlertTypes.eSigAlertType_Reinforce) _
                                                    = VTBase80.enuSignalAlertTypes.eSigAlertType_Reinforce) Then
            If (nSignal = VTBase80.enuSignals.ReinforceLong1) Then
                If bLong Then
                    Return True
                End If
            End If

            If (nSignal = VTBase80.enuSignals.ReinforceShort1) Then
                If bShort Then
                    Return True
                End If
            End If
        End If

        If ((oAlert.AlertSignalType And VTBase80.enuSignalAlertTypes.eSigAlertType_PendingExit) _
                                                    = VTBase80.enuSignalAlertTypes.eSigAlertType_PendingExit) Then
            If (nSignal = VTBase80.enuSignals.PendingExitLong) Then
                Return True
            End If
        End If

        If ((oAlert.AlertSignalType And VTBase80.enuSignalAlertTypes.eSigAlertType_FinalExit) _
                                                    = VTBase80.enuSignalAlertTypes.eSigAlertType_FinalExit) Then
            If nSignal = VTBase80.enuSignals.EOD Then
                Return True
            End If
        End If

        Return False
    End Function

    ''' <summary>
    ''' Sound files are looked up under the WAV folder beneath the application path.
    ''' </summary>
    Friend Shared Sub PlayAlertSound(ByVal sWAVPath As String)
        VTUtility80.CUtility.PlaySound(AppPath() & "\WAV\" & sWAVPath)
    End Sub

    ''' <summary>
    ''' Builds and shows the popup text: signal alerts name the signal, pattern alerts name the
    ''' pattern, and others report the limit and current value. The title is the alert's symbol,
    ''' passed through localization.
    ''' </summary>
    Friend Shared Sub ShowAlert(ByVal oAlert As VTBase80.IAlert, ByVal bNewSignal As Boolean, ByVal nSignalPeriodicity As VTBase80.enuPeriodicity, ByVal nSignalCompression As Short, ByVal nSignal As VTBase80.enuSignals, ByVal fRTData As Single, ByVal sNewSignalSymbol As String, ByVal bNewPattern As Boolean, ByVal sPatternName As String)
        Dim oAlertForm As New frmAlert
        Dim oPeriod As New VTUtility80.CPeriod
        oPeriod = VTUtility80.CProfile.GetPeriod(nSignalPeriodicity, nSignalCompression)
        Dim sTitle As String
        Dim sMessage As String
        Dim sSignal As String

        If bNewSignal Then
            ' Select Case True takes the first true case, so the mask test comes before the named
            ' signals and decides the label for any signal that shares a bit with it.
            Select Case True
                Case (nSignal And 496) <> 0
                    sSignal = "Exit"
                Case nSignal = VTBase80.enuSignals.EOD
                    sSignal = "Exit"
                Case nSignal = VTBase80.enuSignals.FollowLong
                    sSignal = "Long"
                Case nSignal = VTBase80.enuSignals.FollowShort
                    sSignal = "Short"
                Case nSignal = VTBase80.enuSignals.BufferedFollowLong
                    sSignal = "Pending Long"
                Case nSignal = VTBase80.enuSignals.BufferedFollowShort
                    sSignal = "Pending Short"
                Case nSignal = VTBase80.enuSignals.PendingExitLong
                    sSignal = "Pending Exit"
                Case nSignal = VTBase80.enuSignals.ReinforceLong1
                    sSignal = "Reinforced Long"
                Case nSignal = VTBase80.enuSignals.ReinforceShort1
                    sSignal = "Reinforced Short"
                Case Else
                    sSignal = "Unknown"
            End Select
            sMessage = sNewSignalSymbol & " has a new " & sSignal & "- Signal for " & oPeriod.XShortDescription
        ElseIf bNewPattern Then
            sMessage = sNewSignalSymbol & " has a new " & sPatternName & "- Pattern for " & oPeriod.XShortDescription
        Else
            ' DirectionBelow chooses between the words "violated" and "exceeded"; the limit and
            ' value use their default number format.
            sMessage = oAlert.Symbol & " has reached, or " & CStr(IIf(oAlert.DirectionBelow, "violated", "exceeded")) & _
                       " the alert-limit of " & Format(oAlert.Limit, "") & "." & vbCrLf & vbCrLf & _
                       "The current '" & CAlertUtil.AlertTypeName(oAlert.RTField) & "' value is: " & Format(fRTData, "")
        End If

        sTitle = VCheck.modLocalize.TL(oAlert.Symbol & "-" & CStr(IIf(bNewSignal, "New Signal ", "")) & CStr(IIf(bNewPattern, "New Pattern ", "")) & "Alert Triggered")
        oAlertForm.ShowAlert(sTitle, sMessage, 0)
    End Sub

#End Region

    ''' <summary>
    ''' Projects the trendline linearly in trade-bar offsets, not clock time, so gaps such as nights
    ''' and weekends do not bend the line. Points (offset 10, 100) and (offset 20, 110) give a slope
    ''' of 1; at offset 25 the limit is 1 × (25 − 10) + 100 = 115. It returns False, leaving fLimit
    ''' unchanged, for missing data, Volume periodicity, no trade period, equal offsets or any
    ''' offset that is not positive.
    ''' </summary>
    Private Function CalcTrendlineLimit(ByVal oData As VTBase80.IOTRTData, ByVal nPeriodicity As VTBase80.enuPeriodicity, ByVal nCompression As Short, ByVal dTimeStamp As Date, ByVal dX1 As Date, ByVal fY1 As Single, ByVal dX2 As Date, ByVal fY2 As Single, ByRef fLimit As Single) As Boolean
        If oData Is Nothing Then
            Return False
        End If

        If nPeriodicity = VTBase80.enuPeriodicity.Volume Then
            Return False
        End If

        Dim fSlope As Single
        Dim nTBO1, nTBO2, nTBOStamp As Long
        Dim oTradePeriod As VTBase80.INSTradePeriodPC = oData.TradePeriodPC(nPeriodicity, nCompression)
        If oTradePeriod Is Nothing Then
            Return False
        End If

        nTBO1 = oTradePeriod.ConvertDateToTBO(dX1)
        nTBO2 = oTradePeriod.ConvertDateToTBO(dX2)
        nTBOStamp = oTradePeriod.ConvertDateToTBO(dTimeStamp)

        ' Equal offsets would divide by zero; offsets that are not positive are treated as dates
        ' the trade period could not place.
        If (nTBO2 - nTBO1) = 0 Or nTBO1 <= 0 Or nTBO2 <= 0 Or nTBOStamp <= 0 Then
            Return False
        End If

        fSlope = (fY2 - fY1) / (nTBO2 - nTBO1)
        fLimit = fSlope * (nTBOStamp - nTBO1) + fY1
        Return True
    End Function

    ''' <summary>
    ''' Replaces the whole cache with the given alerts. A Nothing or empty list leaves the existing
    ''' cache untouched. Clearing does not unsubscribe symbols from the data manager.
    ''' </summary>
    Private Sub InitializeCache(ByVal colAlerts As ArrayList)
        Dim oAlert As VTBase80.IAlert

        If Not colAlerts Is Nothing Then
            If colAlerts.Count = 0 Then
                Exit Sub
            End If

            mcolAlertTracker.Clear()
            mcolAlerts.Clear()

            For Each oAlert In colAlerts
                AddAlertToCache(oAlert)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Files the alert under its symbol key and its ID, keeping only one entry per ID in each list.
    ''' An alert already cached under the same ID is replaced by the new instance. The viewer is
    ''' updated, and enabled alerts subscribe this manager to the symbol's data so ticks arrive.
    ''' </summary>
    Private Sub AddAlertToCache(ByVal oAlert As VTBase80.IAlert)
        Dim colAlerts As ArrayList
        Dim sKey As String = CAlertUtil.CollectionKey(oAlert.Symbol, oAlert.Country, oAlert.Exchange, oAlert.SymbolType)

        If mcolAlertTracker.Contains(sKey) Then
            If Not mcolAlertTracker.Item(sKey) Is Nothing Then
                colAlerts = CType(mcolAlertTracker.Item(sKey), ArrayList)
            Else
                colAlerts = New ArrayList
            End If
        Else
            colAlerts = New ArrayList
            mcolAlertTracker.Add(sKey, colAlerts)
        End If

        ' The key list holds each ID once, so adding the same alert again does not make
        ' ProcessAlerts check it twice.
        If Not colAlerts.Contains(oAlert.AlertID) Then
            colAlerts.Add(oAlert.AlertID)
        End If

        If mcolAlerts.Contains(oAlert.AlertID) Then
            mcolAlerts.Remove(oAlert.AlertID)
        End If
        mcolAlerts.Add(oAlert.AlertID, oAlert)

        moAlertsViewer.AddAlert(oAlert)

        If oAlert.Status = VTBase80.IAlertManager.enuAlertStatus.Enabled Then
            moDataManager.Notify(oAlert.Symbol, oAlert.Country, oAlert.Exchange, oAlert.SymbolType, CType(Me, VTBase80.IOTDataNotify))
        End If
    End Sub

    ''' <summary>
    ''' Removes the ID from its key list and drops the key when the list becomes empty. The symbol
    ''' is unsubscribed only when its key is gone, so other alerts on the same symbol keep receiving
    ''' ticks. The alert is then removed from the master list and the viewer.
    ''' </summary>
    Private Sub RemoveAlertFromCache(ByVal nAlertID As Integer)
        If mcolAlerts.Contains(nAlertID) Then
            Dim colAlerts As ArrayList
            Dim oAlert As VTBase80.IAlert = CType(mcolAlerts.Item(nAlertID), VTBase80.IAlert)
            If oAlert Is Nothing Then
                Exit Sub
            End If

            Dim sKey As String = CAlertUtil.CollectionKey(oAlert.Symbol, oAlert.Country, oAlert.Exchange, oAlert.SymbolType)
            If mcolAlertTracker.Contains(sKey) Then
                If Not mcolAlertTracker.Item(sKey) Is Nothing Then
                    colAlerts = CType(mcolAlertTracker.Item(sKey), ArrayList)
                    colAlerts.Remove(nAlertID)
                    If colAlerts.Count = 0 Then
                        mcolAlertTracker.Remove(sKey)
                    End If
                Else
                    mcolAlertTracker.Remove(sKey)
                End If
            End If

            ' The key is gone either because its list just emptied or because it was never
            ' tracked. In both cases no alert remains for the symbol.
            If Not mcolAlertTracker.Contains(sKey) Then
                moDataManager.UnNotify(oAlert.Symbol, oAlert.Country, oAlert.Exchange, oAlert.SymbolType, CType(Me, VTBase80.IOTDataNotify))
            End If

            mcolAlerts.Remove(nAlertID)
            moAlertsViewer.RemoveAlert(nAlertID)
        End If
    End Sub

End Class
#End Region
