' Keeps the in-memory alert set and watch list in step with the Alerts and WatchList tables of the
' profile database, and checks alerts when analysis results arrive. Initialize must run after
' construction. It purges stale rows, loads the alerts into mcolAlerts keyed by AlertID, and loads
' the watch list keyed by the string Key builds. Adds, edits, acknowledgements and fires are
' written back through SaveAlert, and each change raises AlertsChanged or WatchListChanged with
' the whole collection. The analysis manager calls NotifyVote and NotifyPattern, which fetch
' real-time data and pass it to ProcessAlerts or ProcessAlertsForPatterns; both end in CheckAlert,
' which expires, fires or clones alerts and takes new IDs from mnAlertID.
Imports VTBase80
Imports VTUtility80
Imports dao
Imports System.Runtime.InteropServices
Imports VTBrokerageUI80

''' <summary>
''' ComClass supplies the class, interface and event GUIDs under which COM clients see this type.
''' Changing any of them breaks clients that bind to the current identifiers.
''' </summary>
<ComClass("5DC4BBEE-D7C9-4987-9CF6-F203CEB20F4F", "2BF8B154-26A8-45FB-A9D8-7CBC5EDB931F", _
    "EEF059F2-2BCF-4B77-9B56-F0C90C6DC759")> Public Class CVTAlertManager
    Implements VTBase80.IAlertManager, INSAnalyzeNotify

    ''' <summary>
    ''' Raised after changes to the alert set, and by Initialize, Terminate and RefreshAlerts. The
    ''' argument is the live mcolAlerts instance, not a snapshot, so handlers that keep it will see
    ''' later additions.
    ''' </summary>
    Public Event AlertsChanged(ByVal colAlerts As INSCollection)
    ''' <summary>
    ''' Raised after the watch list is loaded, added to, removed from or reset. Despite the
    ''' parameter name, every RaiseEvent here passes mcolWatchList.
    ''' </summary>
    Public Event WatchListChanged(ByVal colAlerts As INSCollection)

    ''' <summary>
    ''' Source of real-time data objects per symbol. Alerts are registered with it through AddNotify
    ''' and Notify, and are released through RemoveNotify or UnNotify.
    ''' </summary>
    Private moDataManager As IDataManager
    ''' <summary>
    ''' The constructor registers this object with it so that NotifyVote and NotifyPattern calls
    ''' arrive; Terminate unregisters it.
    ''' </summary>
    Private moAnalyzeManager As IAnalyzeManager
    ''' <summary>
    ''' Highest alert ID handed out so far. Initialize sets it to the largest loaded ID and
    ''' Terminate resets it to zero. AddTrendlineAlert, AddRegularAlert and the clones made in
    ''' CheckAlert each increment it before taking their ID.
    ''' </summary>
    Private mnAlertID As Integer
    ''' <summary>
    ''' Used to remove or enable trendline alerts and to read the current mode in NotifyVote and
    ''' CheckAlert.
    ''' </summary>
    Private moOTUtility As IOTUtility
    ''' <summary>
    ''' Alerts keyed by AlertID. ProcessAlerts and ProcessAlertsForPatterns also read it by position
    ''' index.
    ''' </summary>
    Private mcolAlerts As CNSCollection = New CNSCollection
    ''' <summary>
    ''' Watch list items keyed by the Symbol;Country;Exchange;Type string that Key builds.
    ''' </summary>
    Private mcolWatchList As CNSCollection = New CNSCollection
    Private mcolSignalAlerts As System.Collections.SortedList
    ''' <summary>
    ''' Set only through UserInterface. ProcessAlertsForPatterns reads PatternPower from it, so it
    ''' must be assigned before pattern notifications arrive.
    ''' </summary>
    Private moUserInterface As IVTUserInterface

    ''' <summary>
    ''' Only code in this assembly can construct it. Registration with the analysis manager happens
    ''' here, before Initialize, so callbacks can arrive while mcolAlerts is still empty;
    ''' ProcessAlerts then returns at its empty-collection check.
    ''' </summary>
    Friend Sub New(ByVal oDataManager As IDataManager, ByVal oAnalyzeManager As IAnalyzeManager, ByVal oOTUtility As IOTUtility)
        moDataManager = oDataManager
        moAnalyzeManager = oAnalyzeManager
        moAnalyzeManager.Notify(Me)

        moOTUtility = oOTUtility
        mcolSignalAlerts = New System.Collections.SortedList()

    End Sub

    ''' <summary>
    ''' Rebuilds in-memory state from the database; call it once after construction. It deletes rows
    ''' as it goes: alerts for symbols no longer in FocusList, and trendline alerts outside the
    ''' trade period. Both change events are raised only after both collections are filled.
    ''' </summary>
    Public Sub Initialize()
        ' FilterNativeException fills this with native handler details when an exception is
        ' filtered, and it is appended to the logged stack trace. Every Try block below follows
        ' the same pattern.
        Dim sHandler As String = String.Empty
        Try

            Dim sSQL As String
            Dim oRS As Recordset
            Dim nIdx As Integer
            Dim bTrendline As Boolean
            Dim eAlertPeriodicity As enuPeriodicity
            Dim nAlertCompression As Short
            Dim oPeriod As VTUtility80.CPeriod
            Dim oTradePeriod As INSTradePeriodPC
            Dim dStartTrade As Date
            Dim dEndTrade As Date
            Dim nExecOptions As Integer
            Dim alAlerts() As Integer
            Dim lAlertCount As Integer
            Dim lDeleteCount As Integer
            Dim oAlert As CVTAlert
            Dim oOtherRS As Recordset
            Dim oWatchListItem As CVTWatchList
            Dim oSymbolInfo As tSymbol
            Dim oKey As String
            Dim lItemCount As Integer


            ' Deletes alerts whose Symbol matches neither a FocusList Symbol nor a FocusList
            ' NVIndustry. Rows whose Symbol is 'All Symbols' are kept whatever the focus list
            ' holds.
            sSQL = "DELETE FROM Alerts WHERE " & _
                   " Alerts.Symbol NOT IN (SELECT Symbol FROM FocusList) " & _
                   " And Alerts.Symbol NOT IN (SELECT NVIndustry FROM FocusList) " & _
                   " AND Alerts.Symbol <> 'All Symbols'"
            ' nExecOptions is never assigned, so zero is passed as the Execute options here and in
            ' the delete loop below.
            goGlobals.gdbProfile.Execute(sSQL, nExecOptions)

            ' The join can yield more than one row per alert, one for each FocusList row that
            ' qualifies. ORDER BY AlertID keeps those rows adjacent, which the loop's comparison
            ' against mnAlertID and the Contains check depend on to load each alert only once.
            sSQL = "SELECT Distinct alerts.*, FocusList.Name AS Name, FocusList.NVIndustry AS NVIndustry FROM Alerts INNER JOIN FocusList ON Alerts.Symbol<>focuslist.nvindustry   ORDER BY AlertID ASC"
            oRS = goGlobals.gdbProfile.OpenRecordset(sSQL, RecordsetTypeEnum.dbOpenSnapshot, _
                                                     RecordsetOptionEnum.dbReadOnly)
            ' A DAO snapshot reports an exact RecordCount only after it has been traversed, so the
            ' code moves to the last row, reads the count and returns to the first.
            If Not oRS.EOF Then
                oRS.MoveLast(0)
            End If
            If oRS.RecordCount > 0 Then
                lAlertCount = oRS.RecordCount
                oRS.MoveFirst()
            End If

            ' Second source: Type 9 alerts whose Symbol equals a FocusList NVIndustry. The alert's
            ' own Symbol is returned as Name. Its row count is added to the first set's count.
            sSQL = "select distinct alerts.*, Alerts.symbol AS Name, FocusList.NVIndustry AS NVIndustry from alerts inner join  focuslist on alerts.symbol = focuslist.nvindustry Where Alerts.Type = 9 ORDER BY AlertID ASC"
            oOtherRS = goGlobals.gdbProfile.OpenRecordset(sSQL, RecordsetTypeEnum.dbOpenSnapshot, _
                                           RecordsetOptionEnum.dbReadOnly)

            If Not oOtherRS.EOF Then
                oOtherRS.MoveLast(0)
            End If
            If oOtherRS.RecordCount > 0 Then
                lAlertCount = lAlertCount + oOtherRS.RecordCount
                ' lItemCount = 1 marks that oOtherRS still has to be walked once oRS is exhausted.
                ' The loop clears it after switching, so the switch happens at most once.
                lItemCount = 1
                oOtherRS.MoveFirst()
            End If
            ' Sized to the combined row count of both sets, which bounds how many IDs can be
            ' marked for deletion. For example, 3 plus 2 rows gives indices 0 to 4. With no rows
            ' at all, ReDim to -1 yields an empty array.
            ReDim alAlerts(lAlertCount - 1)
            ' Reset so that it serves both as the running maximum ID and as the filter for
            ' repeated rows. This works because both queries return rows in ascending AlertID
            ' order.
            mnAlertID = 0

            ' If the first set is empty, the loop starts directly on the second set.
            If oRS.EOF Then
                If lItemCount = 1 Then
                    oRS.Close()
                    lItemCount = 0
                    oRS = oOtherRS
                End If
            End If

            ' One loop covers both recordsets by swapping oRS to oOtherRS when the first runs out.
            While Not oRS.EOF
                bTrendline = oRS.Fields("TrendLine").Value
                eAlertPeriodicity = oRS.Fields("Periodicity").Value
                nAlertCompression = oRS.Fields("Compression").Value
                ' Non-time-based periodicities are converted to a base time period before the
                ' trade period is asked for bounds. A stored periodicity of 0 becomes periodicity
                ' 1 with compression 1; any other value goes through CProfile.GetPeriod.
                If CPeriod.IsNonTimeBased(eAlertPeriodicity) Then
                    If eAlertPeriodicity = 0 Then
                        eAlertPeriodicity = 1
                        nAlertCompression = 1
                    Else
                        oPeriod = CProfile.GetPeriod(eAlertPeriodicity, nAlertCompression)
                        eAlertPeriodicity = oPeriod.BasePeriodicity
                        nAlertCompression = oPeriod.BaseCompression
                    End If
                End If
                ' Gets the alert symbol's trade period in profile time zone; its date bounds
                ' decide below whether a trendline's anchors are still in range.
                oTradePeriod = _
                   goTradePeriodMgr.GetReference(CStr(oRS.Fields("Symbol").Value), _
                                                 CStr(oRS.Fields("Country").Value), _
                                                 CStr(oRS.Fields("Exchange").Value), _
                                                 eAlertPeriodicity, nAlertCompression, _
                                                 VTBase80.enuNSTimeZone.NSTimeZoneProfile, Nothing)
                oTradePeriod.GetDateBounds(dStartTrade, dEndTrade)
                ' A trendline alert is discarded when either anchor date lies outside the closed
                ' range from dStartTrade to dEndTrade. For example, if Date2 falls one day after
                ' dEndTrade, the alert is logged, queued for deletion and removed from OT utility.
                ' Alerts that are not trendlines never take this branch.
                If bTrendline AndAlso ((CDate(oRS.Fields("Date1").Value) < dStartTrade) Or (CDate(oRS.Fields("Date1").Value) > dEndTrade) Or (CDate(oRS.Fields("Date2").Value) < dStartTrade) Or (CDate(oRS.Fields("Date2").Value) > dEndTrade)) Then
                    modOTError.Log("Deleteting outdated alert: " & CStr(oRS.Fields("Symbol").Value) & _
                             ";" & CStr(oRS.Fields("Country").Value) & _
                             ";" & CStr(oRS.Fields("Exchange").Value) & " " & _
                             CStr(CInt(oRS.Fields("Periodicity").Value)) & "/" & _
                             CStr(CShort(oRS.Fields("Compression").Value)) & _
                             " Id=" & CStr(CInt(oRS.Fields("AlertId").Value)) & _
                             ", CreationDate=" & CStr(CDate(oRS.Fields("CreationDate").Value)) & _
                             ", Date1=" & CStr(CDate(oRS.Fields("Date1").Value)) & _
                             ", Date2=" & CStr(CDate(oRS.Fields("Date2").Value)))
                    ' IDs are only collected here because both recordsets are read-only snapshots.
                    ' The rows themselves are deleted after the loop.
                    alAlerts(lDeleteCount) = oRS.Fields("AlertId").Value
                    lDeleteCount += 1
                    moOTUtility.RemoveTrendlineAlert(oRS.Fields("Symbol").Value, _
                                                     oRS.Fields("Country").Value,
                                                     oRS.Fields("Exchange").Value,
                                                     oRS.Fields("Type").Value,
                                                     oRS.Fields("AlertId").Value, False)
                ElseIf CInt(oRS.Fields("AlertId").Value) <> mnAlertID Then
                    ' The alert is registered with the data manager and subscribed to its symbol
                    ' before RTData is fetched, the same order AddTrendlineAlert uses.
                    oAlert = New CVTAlert(Me)
                    oAlert.AlertID = oRS.Fields("AlertID").Value
                    moDataManager.AddNotify(oAlert)
                    moDataManager.Notify(oRS.Fields("Symbol").Value, _
                                         oRS.Fields("Country").Value, _
                                         oRS.Fields("Exchange").Value, _
                                         oRS.Fields("Type").Value, _
                                         oAlert)
                    oAlert.RTData = moDataManager.GetDataObject(oRS.Fields("Symbol").Value, _
                                                                oRS.Fields("Country").Value, _
                                                                oRS.Fields("Exchange").Value, _
                                                                oRS.Fields("Type").Value)
                    ' LoadAlert reads the remaining fields from the row oRS is positioned on, so
                    ' it must run before MoveNext.
                    LoadAlert(oAlert, oRS)
                    If Not mcolAlerts.Contains(oAlert.AlertID) Then
                        mcolAlerts.Add(oAlert.AlertID, oAlert)
                    End If

                    ' Keeps mnAlertID at the largest loaded ID, so IDs issued later start above
                    ' every persisted alert.
                    If oAlert.AlertID > mnAlertID Then mnAlertID = oAlert.AlertID
                End If
                oRS.MoveNext()
                ' When the first set ends and the second is pending, it is closed and oRS switches
                ' to oOtherRS. lItemCount returns to 0 so the switch is not repeated.
                If oRS.EOF Then
                    If lItemCount = 1 Then
                        oRS.Close()
                        oRS = oOtherRS
                        lItemCount = 0
                    End If
                End If
            End While
            ' After a switch both variables refer to the same recordset, so oOtherRS is closed
            ' only if it is a different object.
            oRS.Close()
            If Not oOtherRS Is oRS Then oOtherRS.Close()

            ' Runs one DELETE per queued ID, so out-of-range trendline rows are gone before the
            ' next load.
            For nIdx = 0 To lDeleteCount - 1
                sSQL = "DELETE From ALERTS WHERE AlertId=" & Format(alAlerts(nIdx), "")
                goGlobals.gdbProfile.Execute(sSQL, nExecOptions)
            Next

            ' Forward-only read of the watch list. A row whose key is already present is skipped,
            ' so duplicate table rows produce one item.
            sSQL = "SELECT * FROM [WatchList] ORDER BY Symbol ASC"
            oRS = goGlobals.gdbProfile.OpenRecordset(sSQL, RecordsetTypeEnum.dbOpenForwardOnly, _
                                                        RecordsetOptionEnum.dbReadOnly)
            While Not oRS.EOF
                oWatchListItem = New CVTWatchList
                oSymbolInfo = oWatchListItem.SymbolInfo
                oSymbolInfo.sSymbol = oRS.Fields("Symbol").Value
                oSymbolInfo.sCountry = oRS.Fields("Country").Value
                oSymbolInfo.sExchange = oRS.Fields("Exchange").Value
                oSymbolInfo.nSymbolType = oRS.Fields("Type").Value
                oWatchListItem.SymbolInfo = oSymbolInfo
                oKey = Key(oSymbolInfo.sSymbol, oSymbolInfo.sCountry, oSymbolInfo.sExchange, oSymbolInfo.nSymbolType)
                If Not mcolWatchList.Contains(oKey) Then
                    mcolWatchList.Add(oKey, oWatchListItem)
                End If
                oRS.MoveNext()
            End While
            oRS.Close()

            ' Raised only after both collections are fully built, so listeners never see a partial
            ' load.
            RaiseEvent AlertsChanged(mcolAlerts)
            RaiseEvent WatchListChanged(mcolWatchList)
        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sHandler)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & _
                          "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sHandler, False)
        End Try
    End Sub

    ''' <summary>
    ''' First detaches every alert from the data manager and clears its RTData, then unregisters
    ''' from the analysis manager. It then replaces both collections with new empty ones rather than
    ''' clearing them, so collections handed out earlier through events or properties keep their old
    ''' contents. Dispose also calls this.
    ''' </summary>
    Public Sub Terminate()
        Dim sHandler As String = String.Empty
        Try
            Dim oAlert As CVTAlert
            For Each oAlert In mcolAlerts.Values
                moDataManager.RemoveNotify(oAlert)
                oAlert.RTData = Nothing
            Next

            moAnalyzeManager.UnNotify(Me)

            mcolAlerts = New CNSCollection
            mcolWatchList = New CNSCollection

            mnAlertID = 0
            RaiseEvent AlertsChanged(mcolAlerts)
            RaiseEvent WatchListChanged(mcolWatchList)
       Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sHandler)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & _
                          "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sHandler, False)
        End Try
    End Sub

    ''' <summary>
    ''' Re-raises AlertsChanged with the unchanged collection, so listeners can redraw without any
    ''' state change.
    ''' </summary>
    Public Sub RefreshAlerts()
        Dim sHandler As String = String.Empty
        Try
            RaiseEvent AlertsChanged(mcolAlerts)
        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sHandler)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & _
                          "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sHandler, False)
        End Try
    End Sub

    ''' <summary>
    ''' Copies one Alerts row into oAlert; the caller positions the recordset first. Columns read
    ''' directly must not be Null. The later ones go through ScreenForNull with defaults.
    ''' </summary>
    Private Sub LoadAlert(ByVal oAlert As CVTAlert, ByVal oRS As Recordset)
        Dim bTrendline As Boolean

        bTrendline = oRS.Fields("TrendLine").Value
        oAlert.Periodicity = oRS.Fields("Periodicity").Value
        oAlert.Compression = oRS.Fields("Compression").Value
        oAlert.NumBands = oRS.Fields("NumBands").Value


        ' Trendline geometry is applied with False in the slot that EditTrendlineAlert below fills
        ' from bAutoPriceCalc, and with the stored PriceAbove value.
        If bTrendline Then
            oAlert.EditTrendlineAlert(CDate(oRS.Fields("Date1").Value), _
                                      oRS.Fields("Price1").Value, _
                        CDate(oRS.Fields("Date2").Value), _
                                      oRS.Fields("Price2").Value, _
                                      False, CBool(oRS.Fields("PriceAbove").Value), _
                                      moDataManager)
        End If

        oAlert.DateCreated = oRS.Fields("CreationDate").Value
        oAlert.Mode = oRS.Fields("Mode").Value
        ' LastLimit is read only for banded alerts (NumBands > 0); otherwise Limit is not set from
        ' the row.
        If oAlert.NumBands > 0 Then oAlert.Limit = oRS.Fields("LastLimit").Value
        oAlert.Fired = oRS.Fields("Fired").Value
        oAlert.FiredAt = oRS.Fields("FiredAt").Value
        oAlert.DateFired = oRS.Fields("DateFired").Value
        oAlert.Acknowledged = oRS.Fields("Acknowledged").Value
        oAlert.DateAcknowledged = oRS.Fields("DateAcknowledged").Value
        oAlert.Trendline = ScreenForNull(oRS.Fields("Trendline").Value, False)
        oAlert.AlertType = ScreenForNull(oRS.Fields("AlertType").Value, 0)
        oAlert.WAVPath = ScreenForNull(oRS.Fields("WAVPath").Value, "")
        oAlert.RTField = ScreenForNull(oRS.Fields("RTField").Value, enuAlertType.Ranking)
        ' A missing Status defaults to Expired. ProcessAlerts and ProcessAlertsForPatterns only
        ' check alerts whose Status is NotSet, so such an alert is never evaluated.
        oAlert.Status = ScreenForNull(oRS.Fields("Status").Value, enuAlertStatus.Expired)
        oAlert.GTC = ScreenForNull(oRS.Fields("GTC").Value, False)
        oAlert.AlertAlwaysActive = ScreenForNull(oRS.Fields("AlwaysActive").Value, False)
        ' Missing direction and type default to Both and ChangeDirectonMask. CheckNewSignal then
        ' matches EnterLong and EnterShort signals for that alert.
        oAlert.AlertSignalDirection = ScreenForNull(oRS.Fields("SigDirection").Value, enuSignalAlertDirections.Both)
        oAlert.AlertSignalType = ScreenForNull(oRS.Fields("SigType").Value, enuSignals.ChangeDirectonMask)
    End Sub

    ''' <summary>
    ''' Writes an alert by deleting any row with its AlertID and inserting a fresh one, so it serves
    ''' for both new and changed alerts. Dates go through DateFormatToUS inside # delimiters, and
    ''' numbers and Booleans through the US helpers, so the SQL text does not depend on the locale's
    ''' separators. Text fields go through SQLFixup. The column list and the VALUES list must stay
    ''' in the same order, and any new column also needs a read in LoadAlert.
    ''' </summary>
    Private Sub SaveAlert(ByVal oAlert As CVTAlert)
        Dim oTempAlert As CVTAlert
        oTempAlert = oAlert
        DeleteAlert(oAlert)
        Dim sSQL As String

        sSQL = "INSERT INTO Alerts (AlertID, Symbol, Country, Exchange, Type, Periodicity, [Compression], " & _
               "CreationDate, NumBands, Date1, Price1, Date2, Price2, PriceAbove, LastLimit, Fired, " & _
               "FiredAt, DateFired, Acknowledged, DateAcknowledged, Mode, TrendLine, WAVPath, " & _
               "RTField, GTC, AlertType, Status, AlwaysActive, SigDirection, SigType) " & _
                  "VALUES (" & oTempAlert.AlertID & ", '" & _
                           SQLFixup(oTempAlert.Symbol) & "', '" & _
                           SQLFixup(oTempAlert.Country) & "', '" & _
                           SQLFixup(oTempAlert.Exchange) & "', " & _
                           oTempAlert.SymbolType & ", " & _
                           oTempAlert.Periodicity & ", " & _
                           oTempAlert.Compression & ", #" & _
                           DateFormatToUS(oTempAlert.DateCreated) & "#, " & _
                           oTempAlert.NumBands & ", #" & _
                           DateFormatToUS(oTempAlert.TrendlineDate1) & "#, " & _
                           NumericToUS(oTempAlert.TrendlinePrice1) & ", #" & _
                           DateFormatToUS(oTempAlert.TrendlineDate2) & "#, " & _
                           NumericToUS(oTempAlert.TrendlinePrice2) & ", " & _
                           BooleanToUS(oTempAlert.PriceAbove) & ", " & _
                           NumericToUS(oTempAlert.Limit) & ", " & _
                           BooleanToUS(oTempAlert.Fired) & ", " & _
                           NumericToUS(oTempAlert.FiredAt) & ", #" & _
                           DateFormatToUS(oTempAlert.DateFired) & "#, " & _
                           BooleanToUS(oTempAlert.Acknowledged) & ", #" & _
                           DateFormatToUS(oTempAlert.DateAcknowledged) & "#, " & _
                           oTempAlert.Mode & ", " & _
                           oTempAlert.Trendline & ", '" & _
                           SQLFixup(oTempAlert.WAVPath) & "', " & _
                           oTempAlert.RTField & ", " & _
                           oTempAlert.GTC & ", " & _
                           oTempAlert.AlertType & ", " & _
                           oTempAlert.Status & "," & _
                           oTempAlert.AlertAlwaysActive & ", " & _
                           oTempAlert.AlertSignalDirection & ", " & _
                           oTempAlert.AlertSignalType & ")"

        goGlobals.gdbProfile.Execute(sSQL)
        oTempAlert = Nothing
    End Sub

    ''' <summary>
    ''' Removes only the database row; mcolAlerts and the data-manager registration are untouched.
    ''' SaveAlert relies on this before re-inserting.
    ''' </summary>
    Private Sub DeleteAlert(ByVal oAlert As CVTAlert)
        Dim sSQL As String

        sSQL = "DELETE FROM Alerts WHERE AlertID=" & oAlert.AlertID
        goGlobals.gdbProfile.Execute(sSQL)
    End Sub

    ''' <summary>
    ''' Persists the alert's new state, then tells OT utility to enable the trendline alert only
    ''' while it has not fired (Not Fired) and passes its Band. It raises AlertsChanged, and when
    ''' fired plays the Resistance Level sound for PriceAbove alerts and the Support Level sound
    ''' otherwise, both from the WAV folder under AppPath(). RTData must be set, since its symbol
    ''' fields identify the trendline.
    ''' </summary>
    Public Sub AlertFired(ByVal oAlert As CVTAlert)
        Dim sHandler As String = String.Empty
        Try
            Dim sWav As String
            Dim oData As IOTRTData
            SaveAlert(oAlert)
            oData = oAlert.RTData
            moOTUtility.EnableTrendlineAlert(oData.Symbol, oData.Country, oData.Exchange, _
                                             oData.SymbolType, oAlert.AlertID, _
                                             Not oAlert.Fired, oAlert.Band)
            RaiseEvent AlertsChanged(mcolAlerts)

            If oAlert.Fired Then
                If oAlert.PriceAbove Then
                    sWav = AppPath() & "\WAV\Resistance Level.wav"
                Else
                    sWav = AppPath() & "\WAV\Support Level.wav"
                End If
                CUtility.PlaySound(sWav)
            End If
       Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sHandler)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & _
                          "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sHandler, False)
        End Try
    End Sub

    ''' <summary>
    ''' Does nothing for an unknown ID or an alert that is already acknowledged. Repeated calls
    ''' therefore neither rewrite the row nor raise events.
    ''' </summary>
    Public Sub Acknowledge(ByVal nAlertID As Integer)
        Dim sHandler As String = String.Empty
        Try
            If Not mcolAlerts.Contains(nAlertID) Then Exit Sub
            Dim oAlert As CVTAlert
            oAlert = mcolAlerts.Item(CObj(nAlertID))
            If Not oAlert.Acknowledged Then
                oAlert.Acknowledged = True
                SaveAlert(oAlert)
                RaiseEvent AlertsChanged(mcolAlerts)
            End If
        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sHandler)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & _
                          "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sHandler, False)
        End Try
    End Sub

    ''' <summary>
    ''' Returns True when no exception is caught, including when the item was already present. Only
    ''' a caught exception leaves the default False. The item is added in memory first. A row is
    ''' inserted only when no matching WatchList row exists, so the table gets no duplicate even if
    ''' it already held the symbol.
    ''' </summary>
    Public Function AddWatchListItem(ByRef tSymbolInfo As tSymbol) As Boolean
        Dim sHandler As String = String.Empty
        Try
            Dim oWatchListItem As CVTWatchList
            Dim sSQL As String
            Dim oRS As Recordset
            oWatchListItem = New CVTWatchList
            Dim sKey As String
            sKey = KeyEx(tSymbolInfo)
            If Not mcolWatchList.Contains(sKey) Then
                oWatchListItem.SymbolInfo = tSymbolInfo
                mcolWatchList.Add(sKey, oWatchListItem)
                sSQL = "SELECT Symbol FROM [WatchList] WHERE [Symbol]='" & _
                       SQLFixup(tSymbolInfo.sSymbol) & "' AND [Country]='" & _
                       SQLFixup(tSymbolInfo.sCountry) & "' AND [Exchange]='" & _
                       SQLFixup(tSymbolInfo.sExchange) & "' AND [Type]=" & _
                       tSymbolInfo.nSymbolType
                oRS = goGlobals.gdbProfile.OpenRecordset(sSQL)
                If oRS.EOF Then
                    sSQL = String.Format("INSERT INTO [WatchList] ([Symbol], [Country], [Exchange], [Type]) VALUES('{0}','{1}','{2}',{3})", _
                                         SQLFixup(tSymbolInfo.sSymbol), _
                                         SQLFixup(tSymbolInfo.sCountry), _
                                         SQLFixup(tSymbolInfo.sExchange), _
                                         CInt(tSymbolInfo.nSymbolType))
                        goGlobals.gdbProfile.Execute(sSQL)
                End If
                oRS.Close()
                RaiseEvent WatchListChanged(mcolWatchList)
            End If
            AddWatchListItem = True
       Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sHandler)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & _
                          "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sHandler, False)
        End Try
    End Function

    ''' <summary>
    ''' Returns True only when the key was present; otherwise neither memory nor the table is
    ''' touched. The key is built from symbol, country, exchange and type, the same way Initialize
    ''' and AddWatchListItem build it.
    ''' </summary>
    Public Function RemoveWatchListItem(ByVal sSymbol As String, ByVal sGroup As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As Boolean
        Dim sHandler As String = String.Empty
        Try
            Dim sSQL As String
            Dim sKey As String
            sKey = Key(sSymbol, sCountry, sExchange, nSymbolType)

            If mcolWatchList.Contains(sKey) Then

                mcolWatchList.Remove(sKey)
                sSQL = "DELETE FROM [WatchList] WHERE Symbol='" & SQLFixup(sSymbol) & "' AND Country='" & SQLFixup(sCountry) & "' AND Exchange='" & SQLFixup(sExchange) & "' AND Type=" & nSymbolType
                goGlobals.gdbProfile.Execute(sSQL)
                RaiseEvent WatchListChanged(mcolWatchList)
                RemoveWatchListItem = True
            End If
       Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sHandler)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & _
                          "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sHandler, False)
        End Try
    End Function

    ''' <summary>
    ''' Direct lookup by AlertID in mcolAlerts. If an exception is caught and logged, the function
    ''' returns Nothing.
    ''' </summary>
    Public Function GetAlert(ByVal nAlertID As Integer) As CVTAlert
        Dim sHandler As String = String.Empty
        Try
            GetAlert = mcolAlerts.Item(CObj(nAlertID))
        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sHandler)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & _
                          "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sHandler, False)
        End Try
    End Function

    ''' <summary>
    ''' Creates, registers, configures and saves a trendline alert, then returns its new ID, or 0 if
    ''' an exception was caught. mnAlertID is incremented first, so a failure later still consumes
    ''' that ID. EditTrendlineAlert is called with True in the auto-price-calc slot. The ByRef
    ''' outputs nAlertBand and bPriceAbove are written back only for banded alerts.
    ''' </summary>
    Public Function AddTrendlineAlert(ByVal sSymbol As String, ByVal sCountry As String, _
                                      ByVal sExchange As String, _
                                      ByVal nSymbolType As enuSymbolType, _
                                      ByVal nPeriodicity As enuPeriodicity, _
                                      ByVal nCompression As Short, ByVal dCreationDate As Date, _
                                      ByVal dX1 As Date, ByVal fY1 As Single, _
                                      ByVal dX2 As Date, ByVal fY2 As Single, _
                                      ByVal nNumBands As Short, _
                                      ByRef nAlertBand As Short, _
                                      ByRef bPriceAbove As Boolean) As Integer
        Dim sHandler As String = String.Empty
        Try
            Dim oAlert As CVTAlert

            mnAlertID = mnAlertID + 1

            oAlert = New CVTAlert(Me)
            oAlert.AlertID = mnAlertID
            moDataManager.AddNotify(oAlert)
            moDataManager.Notify(sSymbol, sCountry, sExchange, nSymbolType, oAlert)

            oAlert.RTData = moDataManager.GetDataObject(sSymbol, sCountry, _
                                                        sExchange, nSymbolType)

            oAlert.Mode = goGlobals.Mode
            oAlert.Periodicity = nPeriodicity
            oAlert.Compression = nCompression
            oAlert.NumBands = nNumBands
            oAlert.Trendline = True
            oAlert.EditTrendlineAlert(dX1, fY1, dX2, fY2, True, bPriceAbove, _
                                      moDataManager)
            oAlert.DateCreated = dCreationDate
            ' The alert goes into the collection before SaveAlert writes it, then AlertsChanged
            ' announces it.
            mcolAlerts.Add(oAlert.AlertID, oAlert)
            SaveAlert(oAlert)

            If oAlert.NumBands > 0 Then
                nAlertBand = oAlert.Band
                bPriceAbove = oAlert.PriceAbove
            End If

            RaiseEvent AlertsChanged(mcolAlerts)
            Return oAlert.AlertID
        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sHandler)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & _
                          "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sHandler, False)
        End Try
    End Function

    ''' <summary>
    ''' Does nothing, and leaves the ByRef outputs unchanged, for an unknown ID. For a banded alert
    ''' with bAutoPriceCalc False, the caller's bPriceAbove is forced onto the alert first. With
    ''' bAutoPriceCalc True, the value the alert settles on is returned through bPriceAbove.
    ''' nAlertBand is returned for banded alerts in either case.
    ''' </summary>
    Public Sub EditTrendlineAlert(ByVal nAlertID As Integer, ByVal dX1 As Date, ByVal fY1 As Single, _
                                  ByVal dX2 As Date, ByVal fY2 As Single, _
                                  ByVal nNumBands As Short, _
                                  ByRef nAlertBand As Short, _
                                  ByVal bAutoPriceCalc As Boolean, _
                                  ByRef bPriceAbove As Boolean)
        Dim sHandler As String = String.Empty
        Try
            If Not mcolAlerts.Contains(nAlertID) Then Return

            Dim oAlert As CVTAlert
            oAlert = mcolAlerts.Item(CObj(nAlertID))

            If oAlert.NumBands > 0 And Not bAutoPriceCalc Then
                oAlert.PriceAbove = bPriceAbove
            End If

            oAlert.EditTrendlineAlert(dX1, fY1, dX2, fY2, bAutoPriceCalc, bPriceAbove, _
                                      moDataManager)
            SaveAlert(oAlert)

            If oAlert.NumBands > 0 Then
                nAlertBand = oAlert.Band
                If bAutoPriceCalc Then
                    bPriceAbove = oAlert.PriceAbove
                End If
            End If

            RaiseEvent AlertsChanged(mcolAlerts)
       Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sHandler)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & _
                          "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sHandler, False)
        End Try
    End Sub

    ''' <summary>
    ''' Order matters: the row is deleted and the collection entry removed before the alert is
    ''' unsubscribed from its symbol in the data manager. Unknown IDs are ignored.
    ''' </summary>
    Public Sub RemoveAlert(ByVal nAlertID As Integer)
        Dim sHandler As String = String.Empty
        Try
            If Not mcolAlerts.Contains(nAlertID) Then Exit Sub
            Dim oAlert As CVTAlert
            oAlert = mcolAlerts.Item(CObj(nAlertID))
            DeleteAlert(oAlert)
            mcolAlerts.Remove(CObj(nAlertID))
            moDataManager.UnNotify(oAlert.Symbol, oAlert.Country, _
                                   oAlert.Exchange, oAlert.SymbolType, _
                                   oAlert)
            RaiseEvent AlertsChanged(mcolAlerts)
       Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sHandler)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & _
                          "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sHandler, False)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the live collection instance, which Terminate replaces rather than clears.
    ''' </summary>
    Public ReadOnly Property Alerts() As VTBase80.INSCollection
        Get
            Dim sHandler As String = String.Empty
            Try
                Alerts = mcolAlerts
            Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sHandler)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & _
                              "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sHandler, False)
            End Try
        End Get
    End Property

    Public ReadOnly Property WatchList() As VTBase80.INSCollection
        Get
            Dim sHandler As String = String.Empty
            Try
                WatchList = mcolWatchList
            Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sHandler)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & _
                              "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sHandler, False)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Write-only. Stores the UI whose PatternPower gates pattern alert checks.
    ''' </summary>
    Public WriteOnly Property UserInterface() As VTBase80.IVTUserInterface
        Set(ByVal Value As VTBase80.IVTUserInterface)
            Dim sHandler As String = String.Empty
            Try
                moUserInterface = Value
            Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sHandler)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & _
                              "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sHandler, False)
            End Try
        End Set
    End Property

    ''' <summary>
    ''' Builds the same watch-list key as Key from a tSymbol, so every lookup uses one format.
    ''' </summary>
    Private Function KeyEx(ByRef tSymbolInfo As tSymbol) As String
        KeyEx = Key(tSymbolInfo.sSymbol, tSymbolInfo.sCountry, tSymbolInfo.sExchange, tSymbolInfo.nSymbolType)
    End Function

    ''' <summary>
    ''' Produces Symbol;Country;Exchange;TypeName. For example, "ABC", "US", "NY" with Stock gives
    ''' "ABC;US;NY;Stock". A type outside the listed cases ends in its numeric value formatted as
    ''' text.
    ''' </summary>
    Private Function Key(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As String
        Key = sSymbol & ";" & sCountry & ";" & sExchange & ";"
        Select Case nSymbolType
            Case enuSymbolType.Commodity
                Key = Key & "Commodity"
            Case enuSymbolType.Fund
                Key = Key & "Fund"
            Case enuSymbolType.Future
                Key = Key & "Future"
            Case enuSymbolType.FutureSpread
                Key = Key & "FutureSpread"
            Case enuSymbolType.Group
                Key = Key & "Group"
            Case enuSymbolType.Index
                Key = Key & "Index"
            Case enuSymbolType.Invalid
                Key = Key & "Invalid"
            Case enuSymbolType.Stock
                Key = Key & "Stock"
            Case enuSymbolType.StockSpread
                Key = Key & "StockSpread"
            Case enuSymbolType.Composite
                Key = Key & "Composite"
            Case Else
                Key = Key & Format(nSymbolType)
        End Select
    End Function


    ''' <summary>
    ''' Interface entry point that forwards every argument, including the ByRef band and price-above
    ''' outputs, to AddTrendlineAlert.
    ''' </summary>
    Private Function IAlertManager_AddTrendlineAlertEx(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal dCreationDate As Date, ByVal dX1 As Date, ByVal fY1 As Single, ByVal dX2 As Date, ByVal fY2 As Single, ByVal nNumBands As Short, ByRef nAlertBand As Short, ByRef bPriceAbove As Boolean) As Integer Implements IAlertManager.AddTrendlineAlertEx
        Return Me.AddTrendlineAlert(sSymbol, sCountry, sExchange, nSymbolType, nPeriodicity, nCompression, dCreationDate, dX1, fY1, dX2, fY2, nNumBands, nAlertBand, bPriceAbove)
    End Function

    ''' <summary>
    ''' Forwards to the public EditTrendlineAlert with the same ByRef outputs.
    ''' </summary>
    Private Sub IAlertManager_EditTrendlineAlert(ByVal lAlertID As Integer, ByVal dX1 As Date, ByVal fY1 As Single, ByVal dX2 As Date, ByVal fY2 As Single, ByVal nNumBands As Short, ByRef nAlertBand As Short, ByVal bAutoPriceCalc As Boolean, ByRef bPriceAbove As Boolean) Implements IAlertManager.EditTrendlineAlert
        Me.EditTrendlineAlert(lAlertID, dX1, fY1, dX2, fY2, nNumBands, nAlertBand, bAutoPriceCalc, bPriceAbove)
    End Sub

    ''' <summary>
    ''' Forwards only the ID to RemoveAlert.
    ''' </summary>
    Private Sub IAlertManager_RemoveAlert(ByVal nAlertID As Integer, ByVal bRemoveChart As Boolean) Implements IAlertManager.RemoveAlert
        Me.RemoveAlert(nAlertID)
    End Sub

    ''' <summary>
    ''' Dispose runs the same teardown as Terminate.
    ''' </summary>
    Private Sub Disposer() Implements IDisposable.Dispose
        Me.Terminate()
    End Sub

    Private Function IAlertManager_AddRegularAlert(ByVal oSymbol As INSSymbol, ByVal fPrice As Single, ByRef nAlertID As Integer) As Boolean Implements IAlertManager.AddRegularAlert
        Return AddRegularAlert(oSymbol, fPrice, nAlertID)
    End Function

    Private Sub IAlertManager_AddTrendlineAlert(ByVal oSymbol As INSSymbol, ByVal nPeriodicity As VTBase80.enuPeriodicity, ByVal nCompression As Short, ByVal dCreateDate As Date, ByVal dX1 As Date, ByVal fY1 As Single, ByVal dX2 As Date, ByVal fY2 As Single, ByRef nAlertID As Integer, ByRef nRTField As enuAlertType) Implements IAlertManager.AddTrendlineAlert
        Throw New NotImplementedException("IAlertManager_AddTrendlineAlert: not implemented.")
    End Sub

    Private Sub IAlertManager_EditAlert(ByVal nAlertID As Integer, ByRef nRTField As enuAlertType, ByVal oSymbol As INSSymbol) Implements IAlertManager.EditAlert
        Throw New NotImplementedException("IAlertManager_EditAlert: not implemented.")
    End Sub

    Private Sub IAlertManager_ImportAlerts(ByVal sPortfolioDBPath As String, ByVal sOTDBPath As String) Implements IAlertManager.ImportAlerts
        Throw New NotImplementedException("IAlertManager_ImportAlerts: not implemented.")
    End Sub

    Private Sub IAlertManager_UpdateAlert(ByVal nAlertID As Integer, ByVal dX1 As Date, ByVal fY1 As Single, ByVal dX2 As Date, ByVal fY2 As Single) Implements IAlertManager.UpdateAlert
        Throw New NotImplementedException("IAlertManager_UpdateAlert: not implemented.")
    End Sub

    Private Sub IAlertManager_ViewAlerts() Implements IAlertManager.ViewAlerts
        Throw New NotImplementedException("IAlertManager_ViewAlerts: not implemented.")
    End Sub

    Private Sub IAlertManager_HideAlerts() Implements IAlertManager.HideAlerts
        Throw New NotImplementedException("IAlertManager_HideAlerts: not implemented.")
    End Sub

    ''' <summary>
    ''' Returns False without showing a dialog when LoadPCs cannot supply the periodicity and
    ''' compression lists. ObtainDataObject runs before GetDataObject so a data object exists for
    ''' the symbol. An ID is taken only after the dialog returns OK, so cancelling consumes none.
    ''' Only trendline alerts are subscribed to data-manager notifications. AlertsChanged is raised
    ''' whether or not an alert was added. There is no Try block here, so exceptions reach the
    ''' interface caller.
    ''' </summary>
    Private Function AddRegularAlert(ByVal oSymbol As INSSymbol, ByVal fPrice As Single, ByRef nAlertID As Integer) As Boolean
        Dim nPCs As Short()
        Dim ePCs As enuPeriodicity()
        If Not goGlobals.Utility.LoadPCs(ePCs, nPCs) Then Return False
        Dim bReturn As Boolean
        Dim oAlert As New CVTAlert(Me)
        Dim oForm As New frmEditAlert
        Dim eResult As System.Windows.Forms.DialogResult

        moDataManager.ObtainDataObject(oSymbol.Symbol, _
                                                    oSymbol.Country, _
                                                    oSymbol.Exchange, _
                                                    oSymbol.SymbolType)

        oAlert.RTData = moDataManager.GetDataObject(oSymbol.Symbol, oSymbol.Country, oSymbol.Exchange, oSymbol.SymbolType)
        oAlert.Mode = goGlobals.Mode



        oForm.Initialize(oSymbol.Symbol, ePCs, nPCs, moOTUtility)

        oForm.InitRegularAlert(oSymbol.Symbol, fPrice)
        eResult = oForm.ShowDialog()
        ' bReturn is True only for DialogResult.OK; any other result leaves the alert unsaved and
        ' out of the collection.
        bReturn = eResult = DialogResult.OK
        If bReturn Then
            oForm.GetValues(oAlert)
            mnAlertID = mnAlertID + 1
            oAlert.AlertID = mnAlertID
            If oAlert.Trendline Then
                moDataManager.AddNotify(oAlert)
                moDataManager.Notify(oSymbol.Symbol, oSymbol.Country, oSymbol.Exchange, oSymbol.SymbolType, oAlert)
            End If
            mcolAlerts.Add(oAlert.AlertID, oAlert)
            SaveAlert(oAlert)
        End If
        oForm.Dispose()
        RaiseEvent AlertsChanged(mcolAlerts)
        Return bReturn
    End Function


    ''' <summary>
    ''' Looks up an existing data object without creating one. bExits is True and the object is
    ''' returned only when the data manager already holds it; otherwise the result is Nothing.
    ''' </summary>
    Public Function GetRTData(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByRef bExits As Boolean) As IOTRTData
        Dim sHandler As String = String.Empty
        Try
            Dim oRTData As IOTRTData = Nothing
            bExits = False
            If moDataManager.ContainsDataObject(sSymbol, sCountry, _
                                                             sExchange, nSymbolType) Then
                bExits = True
                oRTData = moDataManager.GetDataObject(sSymbol, sCountry, _
                                                      sExchange, nSymbolType)
            End If
            GetRTData = oRTData
        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sHandler)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & _
                          "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sHandler, False)
        End Try
    End Function

    Public ReadOnly Property INSAnalyzeNotify_Name() As String Implements INSAnalyzeNotify.Name
        Get
            Dim sHandler As String = String.Empty
            Try
                Return "AlertManager"
            Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sHandler)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & _
                              "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sHandler, False)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Acts only in the two real-time modes. It makes sure a data object exists, creating it if
    ''' needed, then checks signal alerts for the reported periodicity and compression. When
    ''' nPeriodicity is 2 or more, a second pass with periodicity 0, compression 0 and signal 0
    ''' reaches alerts stored with those zero values. CheckAlert needs periodicity and compression
    ''' to match exactly.
    ''' </summary>
    Public Sub INSAnalyzeNotify_NotifyVote(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal sProfile As String, ByVal sStrategy As String, ByVal nCurrentSignal As Integer, ByVal nCurrentAdv As Short, ByVal nPreviousSignal As Integer, ByVal nPreviousAdv As Short, ByVal nCurrentSignalOP As Integer, ByVal nPreviousSignalOP As Integer, ByVal nCurrentSignalEnum As enuSignals, ByVal nPevSignalEnum As enuSignals) Implements INSAnalyzeNotify.NotifyVote
        Dim sHandler As String = String.Empty
        Try
            Dim oData As IOTRTData
            Dim oSymbolInfo As tSymbol
            oData = Nothing
            If moOTUtility.Mode = enuMode.RealTime_NoTrade Or moOTUtility.Mode = enuMode.RealTime_Trade Then
                oSymbolInfo.sSymbol = sSymbol
                oSymbolInfo.sCountry = sCountry
                oSymbolInfo.sExchange = sExchange
                oSymbolInfo.nSymbolType = nSymbolType
                If moDataManager.ContainsDataObject(sSymbol, sCountry, sExchange, nSymbolType) Then
                    oData = moDataManager.GetDataObject(sSymbol, sCountry, sExchange, nSymbolType)
                Else
                    moDataManager.ObtainDataObject(sSymbol, sCountry, _
                       sExchange, nSymbolType)
                    oData = moDataManager.GetDataObject(sSymbol, sCountry, sExchange, nSymbolType)
                End If
                If Not oData Is Nothing Then
                    ProcessAlerts(oData, False, nPeriodicity, nCompression, CType(nCurrentSignal, enuSignals), oSymbolInfo)
                Else
                    ProcessAlerts(Nothing, False, nPeriodicity, nCompression, CType(nCurrentSignal, enuSignals), oSymbolInfo)
                End If
                'This is for the alerts on all PCs.
                If nPeriodicity >= 2 Then ProcessAlerts(oData, False, 0, 0, 0, oSymbolInfo)
            End If
       Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sHandler)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & _
                          "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sHandler, False)
        End Try
    End Sub


    ''' <summary>
    ''' Unlike NotifyVote, it runs in every mode. It has no Try block, so exceptions propagate to
    ''' the analysis manager. The data object is created if absent before the pattern list is handed
    ''' on.
    ''' </summary>
    Private Sub INSAnalyzeNotify_NotifyPattern(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal sProfile As String, ByRef atPatternInfo() As TypePatternInfo) Implements INSAnalyzeNotify.NotifyPattern
        Dim oData As IOTRTData
        Dim oSymbolInfo As tSymbol
        oData = Nothing
        If moDataManager.ContainsDataObject(sSymbol, sCountry, sExchange, nSymbolType) Then
            oData = moDataManager.GetDataObject(sSymbol, sCountry, _
                                                         sExchange, nSymbolType)
        Else
            moDataManager.ObtainDataObject(sSymbol, sCountry, _
                                                        sExchange, nSymbolType)
            oData = moDataManager.GetDataObject(sSymbol, sCountry, _
                                                 sExchange, nSymbolType)
        End If
        oSymbolInfo.sSymbol = sSymbol
        oSymbolInfo.sCountry = sCountry
        oSymbolInfo.sExchange = sExchange
        oSymbolInfo.nSymbolType = nSymbolType
        ProcessAlertsForPatterns(oData, oSymbolInfo, atPatternInfo, nPeriodicity, nCompression)
    End Sub

    Private Sub INSAnalyzeNotify_NotifyThrottle() Implements INSAnalyzeNotify.NotifyThrottle
        'Not used
    End Sub

    ''' <summary>
    ''' Returns early when there is no data, pattern support is NoSupport, or no alerts exist. The
    ''' last pattern-check timestamp for the symbol is computed once, before the loop. Only NotSet,
    ''' non-trendline pattern alerts are considered. Pattern_Symbol alerts must match the symbol
    ''' case-insensitively, while Pattern_AllSymbols alerts match any symbol.
    ''' </summary>
    Private Sub ProcessAlertsForPatterns(ByVal oData As IOTRTData, ByVal tSymbolInfo As tSymbol, ByVal atPatternInfo() As TypePatternInfo, ByVal nPeriod As enuPeriodicity, ByVal nCompression As Short)
        If oData Is Nothing Then Exit Sub

        Dim tPatternInfo As New TypePatternInfo
        If moUserInterface.PatternPower = enuPatternPower.NoSupport Then Exit Sub

        If mcolAlerts.Count = 0 Then Exit Sub

        Dim bNewPattern As Boolean
        Dim dTimeStampPatternChecked As Date
        Dim lAlertCount As Integer
        Dim i As Integer
        Dim oAlert As CVTAlert
        lAlertCount = mcolAlerts.Count

        dTimeStampPatternChecked = CAlertUtil.GetTimeStampPatternCheckedVT(tSymbolInfo.sSymbol, _
                                                          mcolAlerts, nPeriod, nCompression)

        For i = 0 To lAlertCount - 1
            oAlert = mcolAlerts.Item(i)
            If oAlert.Status = enuAlertStatus.NotSet And (Not oAlert.Trendline) Then
                If oAlert.RTField = enuAlertType.Pattern_Symbol Or oAlert.RTField = enuAlertType.Pattern_AllSymbols Then
                    If oAlert.RTField <> enuAlertType.Pattern_Symbol Or _
                       StrComp(oAlert.Symbol, tSymbolInfo.sSymbol, CompareMethod.Text) = 0 Then
                        'Get the pattern with latest time stamp
                        tPatternInfo = CAlertUtil.GetPattern(atPatternInfo, bNewPattern)

                        ' Exit For ends the whole pass, not just this alert, so no later alert is
                        ' checked for this notification.
                        If bNewPattern Then Exit For

                        ' With the fixed sentinel date, the timestamp test is skipped. Otherwise a
                        ' latest pattern dated before the checked timestamp also ends the pass.
                        If dTimeStampPatternChecked = #1/2/1970# Then
                            'Old version project file is loaded.
                        ElseIf tPatternInfo.dDate < dTimeStampPatternChecked Then
                            'No new pattern
                            Exit For
                        End If
                        ' Patterns always go through CheckAlert with bNewPattern True and signal
                        ' 0. There the match depends only on periodicity and compression.
                        CheckAlert(oAlert, oData, False, nPeriod, nCompression, 0, _
                            tSymbolInfo, True, tPatternInfo.sShortName)
                    End If
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Returns at once when there is no data or no alerts. The count is captured before the loop,
    ''' so the pass covers indices 0 to that count minus 1 even if CheckAlert adds clones to
    ''' mcolAlerts meanwhile. An alert is checked only if its signal filter matches and it is NotSet
    ''' and not a trendline.
    ''' </summary>
    Private Sub ProcessAlerts(ByVal oData As IOTRTData, ByVal bRealTime As Boolean, _
                                ByVal nSignalPeriodicity As enuPeriodicity, _
                                ByVal nSignalCompression As Short, _
                                ByVal nSignal As enuSignals, ByVal tSymbolInfo As tSymbol)
        If oData Is Nothing Then Exit Sub

        If mcolAlerts.Count = 0 Then Exit Sub

        Dim lAlertCount As Integer
        Dim i As Integer
        Dim oAlert As CVTAlert
        Dim bNewSignal As Boolean
        lAlertCount = mcolAlerts.Count

        For i = 0 To lAlertCount - 1
            oAlert = mcolAlerts.Item(i)
            bNewSignal = CheckNewSignal(oAlert, nSignal)
            If bNewSignal Then
                If oAlert.Status = enuAlertStatus.NotSet And (Not oAlert.Trendline) Then
                    CheckAlert(oAlert, oData, bNewSignal, nSignalPeriodicity, nSignalCompression, nSignal, _
                                            tSymbolInfo, False, "")
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Maps the alert's direction to long and short flags: Both enables both, LongOnly only long,
    ''' ShortOnly only short. Any other direction value leaves the function's default False.
    ''' </summary>
    Private Function CheckNewSignal(ByVal oAlert As CVTAlert, ByVal nSignal As enuSignals) As Boolean
        If oAlert.AlertSignalDirection = enuSignalAlertDirections.Both Then
            CheckNewSignal = CheckNewSignal(oAlert, nSignal, True, True)
        ElseIf oAlert.AlertSignalDirection = enuSignalAlertDirections.LongOnly Then
            CheckNewSignal = CheckNewSignal(oAlert, nSignal, True, False)
        ElseIf oAlert.AlertSignalDirection = enuSignalAlertDirections.ShortOnly Then
            CheckNewSignal = CheckNewSignal(oAlert, nSignal, False, True)
        End If
    End Function

    ''' <summary>
    ''' Each mask counts only if AlertSignalType contains all of its bits. EnterLong, Buy_Area and
    ''' PartialBuy need bLong; EnterShort, Sell_Area and PartialSell need bShort. BreakOut, and
    ''' Divergence when the Target bit is set, match whatever the direction. For example, SigType
    ''' ChangeDirectonMask with ShortOnly and signal EnterLong matches nothing and returns False.
    ''' </summary>
    Private Function CheckNewSignal(ByVal oAlert As CVTAlert, ByVal nSignal As enuSignals, ByVal bLong As Boolean, ByVal bShort As Boolean) As Boolean
        If (oAlert.AlertSignalType And enuSignals.ChangeDirectonMask) = enuSignals.ChangeDirectonMask Then
            If nSignal = enuSignals.EnterLong Then If bLong Then Return True
            If nSignal = enuSignals.EnterShort Then If bShort Then Return True
        End If

        If (oAlert.AlertSignalType And enuSignals.AreaMask) = enuSignals.AreaMask Then
            If nSignal = enuSignals.Buy_Area Then If bLong Then Return True
            If nSignal = enuSignals.Sell_Area Then If bShort Then Return True
        End If

        If (oAlert.AlertSignalType And enuSignals.BoundaryMask) = enuSignals.BoundaryMask Then
            If nSignal = enuSignals.PartialBuy Then If bLong Then Return True
            If nSignal = enuSignals.PartialSell Then If bShort Then Return True
        End If

        If (oAlert.AlertSignalType And enuSignals.BreakOutMask) = enuSignals.BreakOutMask Then
            If nSignal = enuSignals.BreakOut Then
                Return True
            End If
        End If

        If (oAlert.AlertSignalType And enuSignals.Target) = enuSignals.Target Then
            If nSignal = enuSignals.Divergence Then Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Decides whether a candidate alert expires, fires, or is left alone. Ranking alerts apply
    ''' only to their own symbol, compared case-insensitively. Signal alerts count as symbol alerts
    ''' with no symbol check.
    ''' </summary>
    Private Sub CheckAlert(ByVal oAlert As CVTAlert, ByVal oData As IOTRTData, _
                           ByVal bNewSignal As Boolean, ByVal nAlertPeriodicity As enuPeriodicity, ByVal nAlertCompression As Short, _
                            ByVal nSignal As enuSignals, ByVal tSymbolInfo As tSymbol, _
                           ByVal bNewPattern As Boolean, ByVal sPatternName As String)
        If oAlert Is Nothing Then Exit Sub
        Dim bSymbol As Boolean
        Dim bExpired As Boolean
        Dim bFire As Boolean
        Dim oNewAlert As CVTAlert

        bSymbol = (oAlert.RTField = enuAlertType.Ranking Or _
                                oAlert.RTField = enuAlertType.Signal)
        If bSymbol Then
            If (oAlert.RTField = enuAlertType.Ranking) Then
                If StrComp(oAlert.Symbol, tSymbolInfo.sSymbol, CompareMethod.Text) <> 0 Then
                    Exit Sub
                End If
            End If
        End If

        ' Expiry compares whole days from the truncated OLE date. For example, an alert created at
        ' 23:59 and checked at 00:01 the next day gives values one apart, so a non-GTC NotSet
        ' alert expires. Expiry takes precedence over firing.
        bExpired = (Not oAlert.GTC And CLng(Fix(oAlert.DateCreated.ToOADate)) < CLng(Fix(Now.ToOADate)) And oAlert.Status = enuAlertStatus.NotSet)
        ' A signal fires only symbol alerts (Ranking or Signal) and only when bNewSignal is set; a
        ' pattern fires any alert passed in. Either way, periodicity and compression must equal
        ' the reported ones exactly, for example 1/5 against 1/5.
        bFire = ((bSymbol And bNewSignal) Or bNewPattern)
        bFire = bFire And _
                (oAlert.Periodicity = nAlertPeriodicity) And _
                (oAlert.Compression = nAlertCompression)
        If bExpired Then
            oAlert.Status = enuAlertStatus.Expired
        ElseIf bFire Then
            ' AlertType is read as bit flags: bit 0 plays the WAV and bit 1 shows the alert window
            ' unless the mode is HTMLView. For example, 3 does both, 2 only shows, and 1 only
            ' plays.
            If oAlert.AlertType Mod 2 = 1 Then
                CAlertManager.PlayAlertSound(oAlert.WAVPath)
            End If
            If (oAlert.AlertType \ 2) Mod 2 = 1 And _
            moOTUtility.Mode <> enuMode.HTMLView Then
                CAlertManager.ShowAlert(oAlert, bNewSignal, nAlertPeriodicity, _
                                        nAlertCompression, nSignal, _
                                        0.0#, tSymbolInfo.sSymbol, _
                                        bNewPattern, sPatternName)
            End If

            ' All-symbols alerts and always-active Ranking alerts stay NotSet so they can fire
            ' again; a fired clone with the next ID records this hit. The clone gets the incoming
            ' data, or explicit symbol info when there is none. Single-symbol Ranking and
            ' Pattern_Symbol alerts are themselves marked Fired, which excludes them from later
            ' passes because those only check NotSet alerts.
            If oAlert.RTField = enuAlertType.Signal_AllSymbols Or _
               oAlert.RTField = enuAlertType.Pattern_AllSymbols Or _
            (oAlert.RTField = enuAlertType.Ranking And oAlert.AlertAlwaysActive) Then
                'Create new alert and disable it
                oNewAlert = oAlert.Clone()
                oNewAlert.AlertID = mnAlertID + 1
                mnAlertID = mnAlertID + 1
                If oData Is Nothing Then
                    oNewAlert.SetAlertSymbolInfo(tSymbolInfo.sSymbol, tSymbolInfo.sCountry, tSymbolInfo.sExchange, tSymbolInfo.nSymbolType)
                Else
                    oNewAlert.RTData = oData
                End If
                oNewAlert.Fired = True
                oNewAlert.DateHit = Now()
                oNewAlert.Status = enuAlertStatus.Fired
                mcolAlerts.Add(oNewAlert.AlertID, oNewAlert)
            ElseIf (oAlert.RTField = enuAlertType.Ranking) Or _
                    oAlert.RTField = enuAlertType.Pattern_Symbol Then
                oAlert.Fired = True
                oAlert.Status = enuAlertStatus.Fired
                oAlert.DateHit = Now()
            End If
            ' Raised only on the fire path; an alert that merely expires changes Status without
            ' raising AlertsChanged.
            RaiseEvent AlertsChanged(mcolAlerts)
        End If
    End Sub

End Class
