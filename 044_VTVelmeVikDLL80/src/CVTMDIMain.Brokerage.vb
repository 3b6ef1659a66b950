''' <summary>
''' The chart window's context menus of the brokerage: the positions and alerts of the charted
''' symbol and the trade basket of the symbols selected in the list, through the brokerage engine
''' (037) that the program started (goBrokerManager).
''' </summary>
Partial Public Class CVTMDIMain

    ''' <summary>
    ''' The connected broker closes each open position of the charted symbol; a refusal is shown.
    ''' </summary>
    Private Sub CloseChartPositions()
        Dim oBroker As IBrokerClient = goBrokerManager.DefaultBroker
        Dim sError As String = String.Empty
        For Each oPosition As IPosition In oBroker.OpenPositionCollection.SubPositions.ToList()
            If String.Equals(oPosition.Symbol, msChartSymbol, StringComparison.OrdinalIgnoreCase) AndAlso Not oBroker.CloseSubPosition(oPosition, sError) Then
                MsgBox(sError, MsgBoxStyle.Exclamation)
            End If
        Next
    End Sub

    Private ReadOnly Property ProgramAlertManager() As VTBrokerageEngine80.CVTAlertManager
        Get
            Return CType(goBrokerManager.AlertManager, VTBrokerageEngine80.CVTAlertManager)
        End Get
    End Property

    ''' <summary>
    ''' The alert manager deletes the alerts that fit.
    ''' </summary>
    Private Sub DeleteAlerts(ByVal fnDelete As Func(Of VTBrokerageEngine80.CVTAlert, Boolean))
        Dim colAlerts As INSCollection = ProgramAlertManager.Alerts
        Dim colIDs As New List(Of Integer)
        For nAlert As Integer = 0 To colAlerts.Count - 1
            Dim oAlert As VTBrokerageEngine80.CVTAlert = CType(colAlerts.Item(nAlert), VTBrokerageEngine80.CVTAlert)
            If fnDelete(oAlert) Then colIDs.Add(oAlert.AlertID)
        Next
        For Each nAlertID As Integer In colIDs
            ProgramAlertManager.RemoveAlert(nAlertID)
        Next
    End Sub

    Private Sub DeleteWatchList()
        Dim colWatchList As INSCollection = ProgramAlertManager.WatchList
        For nItem As Integer = colWatchList.Count - 1 To 0 Step -1
            Dim tSymbol As tSymbol = CType(colWatchList.Item(nItem), VTBrokerageEngine80.CVTWatchList).SymbolInfo
            ProgramAlertManager.RemoveWatchListItem(tSymbol.sSymbol, "", tSymbol.sCountry, tSymbol.sExchange, tSymbol.nSymbolType)
        Next
    End Sub

    ''' <summary>
    ''' The symbols selected in the list whose menu was used last, as the trade basket takes them.
    ''' </summary>
    Private Sub BasketSymbols(ByRef asSymbol() As String, ByRef asCountry() As String, ByRef asExchange() As String, ByRef anSymbolType() As enuSymbolType)
        Dim colRows As New List(Of String())
        Dim oList As Object = ActiveFocusList()
        If msProfilePath.Length > 0 AndAlso oList IsNot Nothing Then
            Dim asSelected() As String = oList.SelectedSymbols
            Dim rs As DAO.Recordset = goGlobals.gdbProfile.OpenRecordset("SELECT [Symbol], [Country], [ExchangeName], [Type] FROM [" & FOCUS_LIST_TABLE & "]")
            Do While Not rs.EOF
                If asSelected.Contains(CStr(rs.Fields("Symbol").Value), StringComparer.OrdinalIgnoreCase) Then colRows.Add(New String() {CStr(rs.Fields("Symbol").Value), CStr(rs.Fields("Country").Value), CStr(rs.Fields("ExchangeName").Value), CStr(rs.Fields("Type").Value)})
                rs.MoveNext()
            Loop
            rs.Close()
        End If
        asSymbol = colRows.Select(Function(a) a(0)).ToArray()
        asCountry = colRows.Select(Function(a) a(1)).ToArray()
        asExchange = colRows.Select(Function(a) a(2)).ToArray()
        anSymbolType = colRows.Select(Function(a) CType(CInt(a(3)), enuSymbolType)).ToArray()
    End Sub

    Private Sub TradeBasket(ByVal bClose As Boolean)
        Dim asSymbol() As String = Nothing, asCountry() As String = Nothing, asExchange() As String = Nothing
        Dim anSymbolType() As enuSymbolType = Nothing
        BasketSymbols(asSymbol, asCountry, asExchange, anSymbolType)
        If bClose Then
            CurrentTradePlans().CloseBasketPositions(asSymbol, asCountry, asExchange, anSymbolType)
        Else
            CurrentTradePlans().DisplayBasketUI(IO.Path.GetFileNameWithoutExtension(msProfilePath), asSymbol, asCountry, asExchange, anSymbolType, CType(asSymbol.Clone(), String()))
        End If
    End Sub

    ''' <summary>
    ''' A new profile holds the alerts and the watch list as the alert manager stores them.
    ''' </summary>
    Private Shared Sub CreateAlertTables(ByVal oDB As DAO.Database)
        oDB.Execute("CREATE TABLE [Alerts] ([AlertID] LONG, [Symbol] TEXT(50), [Country] TEXT(10), [Exchange] TEXT(20), [Type] LONG, [Periodicity] LONG, [Compression] SHORT, " &
                    "[CreationDate] DATETIME, [NumBands] SHORT, [Date1] DATETIME, [Price1] SINGLE, [Date2] DATETIME, [Price2] SINGLE, [PriceAbove] BIT, [LastLimit] SINGLE, " &
                    "[Fired] BIT, [FiredAt] SINGLE, [DateFired] DATETIME, [Acknowledged] BIT, [DateAcknowledged] DATETIME, [Mode] LONG, [TrendLine] BIT, [WAVPath] TEXT(255), " &
                    "[RTField] LONG, [GTC] BIT, [AlertType] LONG, [Status] LONG, [AlwaysActive] BIT, [SigDirection] LONG, [SigType] LONG)")
        oDB.Execute("CREATE TABLE [WatchList] ([Symbol] TEXT(20), [Country] TEXT(5), [Exchange] TEXT(20), [Type] SHORT)")
    End Sub

    ''' <summary>
    ''' The alert manager loads the open profile's alerts and watch list, and drops them when the
    ''' profile closes.
    ''' </summary>
    Private Sub OpenProfileAlerts()
        If TypeOf goBrokerManager.AlertManager Is VTBrokerageEngine80.CVTAlertManager Then ProgramAlertManager.Initialize()
    End Sub

    Private Sub CloseProfileAlerts()
        If TypeOf goBrokerManager.AlertManager Is VTBrokerageEngine80.CVTAlertManager Then ProgramAlertManager.Terminate()
    End Sub

End Class
