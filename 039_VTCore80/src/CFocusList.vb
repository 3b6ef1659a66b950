''' <summary>
''' The focus list: the open profile's groups and symbols as the rows of a list in a window of the
''' main window (View > List, List2), with the columns the list's column menu adds. The symbols are
''' those of the profile's FocusList table, each in the group its [Group] field names; the groups,
''' with their place in the list (Location, and the place kept by Backup Groups Location), are the
''' profile's FocusListGroups table. The columns of each list, with their widths, are kept in the
''' profile's settings (section Focus List, Columns1 or Columns2). A column shows the symbol's
''' daily bars (prices, ATR, 52-week range; while the feed is connected they take the feed's bars
''' and follow its trades), its signal statistics of the latest analysis (table
''' SignalStats: the whole record's at the main time frame, or at the time frame the column
''' names), the last quote of its real-time data (bid, ask and their sizes, which follow the
''' feed's quotes), the setup its analysis found (while a list shows the Setup column, the
''' analysis computes the setups), or the symbol's own field of that name in the focus list.
''' A right click asks the core for the list's menu (MenuRequested): on a column's header the
''' columns menu, elsewhere the focus list menu; a double click plots the symbol (SymbolOpened).
''' </summary>
Public Class CFocusList
    Implements IOTDataNotify

    Private Const FOCUS_LIST_TABLE As String = "FocusList"
    Private Const GROUPS_TABLE As String = "FocusListGroups"
    Private Const SIGNAL_STATS_TABLE As String = "SignalStats"
    Private Const INI_SECT_FOCUS_LIST As String = "Focus List"
    Private Const DEFAULT_WIDTH As Integer = 70
    Private Const ATR_BARS As Integer = 14
    ''' <summary>
    ''' A column of a time frame (the Timeframes menu) shows the signal at that time frame; one of a
    ''' leading indicator clock, the clock's value.
    ''' </summary>
    Public Const TIMEFRAME_COLUMN As String = "STime:"
    Public Const CLOCK_COLUMN As String = "LTime:"
    Private Shared ReadOnly QUOTE_COLUMNS() As String = {"Bid", "Ask", "BidSize", "AskSize"}
    Private Shared ReadOnly PRICE_COLUMNS() As String = {"Open", "High", "Low", "Close", "Volume", "LastPrice", "PrevClose", "Net", "NetPct", "52High", "52Low", "ATR"}

    Public Event MenuRequested(ByVal bColumns As Boolean)
    Public Event SymbolOpened()

    Private WithEvents moGrid As DataGridView
    Private msColumnsItem As String
    Private mnMenuColumn As Integer = -1
    ''' <summary>
    ''' The daily data of the symbols shown, by symbol, as the data server gave it.
    ''' </summary>
    Private ReadOnly moData As New Dictionary(Of String, VTProcess80.CRTData)(StringComparer.OrdinalIgnoreCase)
    ''' <summary>
    ''' The analysis of the symbols shown, by symbol: the list's reference keeps its results.
    ''' </summary>
    Private ReadOnly moAnalysis As New Dictionary(Of String, VTProcess80.CAnalyze)(StringComparer.OrdinalIgnoreCase)
    ''' <summary>
    ''' The lists that show the Setup column.
    ''' </summary>
    Private Shared ReadOnly moSetupLists As New HashSet(Of CFocusList)

    ''' <summary>
    ''' The list fills the window; nList (1 or 2) says whose columns it shows.
    ''' </summary>
    Public Sub Initialize(ByVal oWindow As Control, ByVal nList As Integer)
        msColumnsItem = "Columns" & nList
        moGrid = New DataGridView With {.Dock = DockStyle.Fill, .ReadOnly = True, .AllowUserToAddRows = False, .AllowUserToDeleteRows = False,
                                        .RowHeadersVisible = False, .SelectionMode = DataGridViewSelectionMode.FullRowSelect, .MultiSelect = True,
                                        .Name = "grdFocusList"}
        oWindow.Controls.Add(moGrid)
        Refresh()
    End Sub

    ''' <summary>
    ''' The data the list holds is let go.
    ''' </summary>
    Public Sub Terminate()
        For Each oData As VTProcess80.CRTData In moData.Values
            VTProcess80.modMain.goDataServer.FreeReference(oData, Me)
        Next
        moData.Clear()
        For Each oAnalysis As VTProcess80.CAnalyze In moAnalysis.Values
            VTProcess80.modMain.goAnalyzeServer.FreeReference(oAnalysis, Nothing)
        Next
        moAnalysis.Clear()
        SetupColumnShown(False)
    End Sub

    ''' <summary>
    ''' The analysis computes the setups (goGlobals.SetupColumnPresent) while a list shows them.
    ''' </summary>
    Private Sub SetupColumnShown(ByVal bShown As Boolean)
        If bShown Then moSetupLists.Add(Me) Else moSetupLists.Remove(Me)
        goGlobals.SetupColumnPresent = moSetupLists.Count > 0
    End Sub

#Region "Rows and columns"

    ''' <summary>
    ''' The list anew from the open profile: its columns, its groups by place with their symbols
    ''' (the symbols of no group first), and the values; the rows selected stay selected.
    ''' </summary>
    Public Sub Refresh()
        Dim sSelected As String = SelectedName()
        Dim asSelected() As String = moGrid.SelectedRows.Cast(Of DataGridViewRow).Select(Function(o) CStr(o.Cells(0).Value)).ToArray()
        moGrid.Rows.Clear()
        moGrid.Columns.Clear()
        moGrid.Columns.Add("Symbol", TL("Symbol"))
        If goGlobals.gdbProfile Is Nothing Then Exit Sub
        For Each oColumn As KeyValuePair(Of String, Integer) In Columns()
            Dim nColumn As Integer = moGrid.Columns.Add(oColumn.Key, ColumnCaption(oColumn.Key))
            moGrid.Columns(nColumn).Width = oColumn.Value
        Next
        SetupColumnShown(moGrid.Columns.Contains("Setup"))

        Dim colSymbols As List(Of Dictionary(Of String, Object)) = Symbols()
        Dim colStats As Dictionary(Of String, Dictionary(Of String, Object)) = SignalStats()
        AddSymbolRows(colSymbols, "", colStats)
        For Each sGroup As String In Groups("Location")
            Dim nRow As Integer = moGrid.Rows.Add(sGroup)
            moGrid.Rows(nRow).Tag = New String() {"", sGroup}
            moGrid.Rows(nRow).DefaultCellStyle.Font = New Font(moGrid.Font, FontStyle.Bold)
            AddSymbolRows(colSymbols, sGroup, colStats)
        Next
        For Each oRow As DataGridViewRow In moGrid.Rows
            If String.Equals(CStr(oRow.Cells(0).Value), sSelected, StringComparison.OrdinalIgnoreCase) Then oRow.Selected = True : moGrid.CurrentCell = oRow.Cells(0)
        Next
        For Each oRow As DataGridViewRow In moGrid.Rows
            If asSelected.Contains(CStr(oRow.Cells(0).Value), StringComparer.OrdinalIgnoreCase) Then oRow.Selected = True
        Next
    End Sub

    Private Sub AddSymbolRows(ByVal colSymbols As List(Of Dictionary(Of String, Object)), ByVal sGroup As String, ByVal colStats As Dictionary(Of String, Dictionary(Of String, Object)))
        For Each oSymbol As Dictionary(Of String, Object) In colSymbols
            If Not String.Equals(CStr(oSymbol("Group")), sGroup, StringComparison.OrdinalIgnoreCase) Then Continue For
            Dim sSymbol As String = CStr(oSymbol("Symbol"))
            Dim aoValues(moGrid.Columns.Count - 1) As Object
            aoValues(0) = sSymbol
            For nColumn As Integer = 1 To moGrid.Columns.Count - 1
                aoValues(nColumn) = CellValue(moGrid.Columns(nColumn).Name, oSymbol, colStats)
            Next
            Dim nRow As Integer = moGrid.Rows.Add(aoValues)
            moGrid.Rows(nRow).Tag = New String() {sSymbol, sGroup}
        Next
    End Sub

    ''' <summary>
    ''' The list's columns (key and width) as the profile keeps them: "key:width|key:width".
    ''' </summary>
    Private Function Columns() As List(Of KeyValuePair(Of String, Integer))
        Dim colColumns As New List(Of KeyValuePair(Of String, Integer))
        For Each sColumn As String In goProfileIni.LoadData(INI_SECT_FOCUS_LIST, msColumnsItem, "").Split(New Char() {"|"c}, StringSplitOptions.RemoveEmptyEntries)
            Dim nColon As Integer = sColumn.LastIndexOf(":"c)
            colColumns.Add(New KeyValuePair(Of String, Integer)(sColumn.Substring(0, nColon), CInt(sColumn.Substring(nColon + 1))))
        Next
        Return colColumns
    End Function

    Private Sub SaveColumns(ByVal colColumns As List(Of KeyValuePair(Of String, Integer)))
        goProfileIni.SaveData(INI_SECT_FOCUS_LIST, msColumnsItem, String.Join("|", colColumns.Select(Function(o) o.Key & ":" & o.Value)))
    End Sub

    Private Shared Function ColumnCaption(ByVal sKey As String) As String
        If sKey.StartsWith(TIMEFRAME_COLUMN) OrElse sKey.StartsWith(CLOCK_COLUMN) Then Return sKey.Substring(sKey.IndexOf(":"c) + 1)
        Return TL(sKey)
    End Function

    ''' <summary>
    ''' A column the list lacks is added at its end, with the default width.
    ''' </summary>
    Public Sub AddColumn(ByVal sKey As String)
        If goProfileIni Is Nothing Then Exit Sub
        Dim colColumns As List(Of KeyValuePair(Of String, Integer)) = Columns()
        If colColumns.Any(Function(o) o.Key = sKey) Then Exit Sub
        colColumns.Add(New KeyValuePair(Of String, Integer)(sKey, DEFAULT_WIDTH))
        SaveColumns(colColumns)
        Refresh()
    End Sub

    ''' <summary>
    ''' The column whose header was right-clicked last; -1 for none (or the symbols' column, which stays).
    ''' </summary>
    Private Function MenuColumnIndex() As Integer
        If mnMenuColumn < 1 OrElse mnMenuColumn >= moGrid.Columns.Count Then Return -1
        Return mnMenuColumn - 1
    End Function

    Public Sub RemoveColumn()
        Dim nIndex As Integer = MenuColumnIndex()
        If nIndex < 0 Then Exit Sub
        Dim colColumns As List(Of KeyValuePair(Of String, Integer)) = Columns()
        colColumns.RemoveAt(nIndex)
        SaveColumns(colColumns)
        Refresh()
    End Sub

    ''' <summary>
    ''' The width of the column whose header was right-clicked, as the user types it.
    ''' </summary>
    Public Sub EditColumnWidth()
        Dim nIndex As Integer = MenuColumnIndex()
        If nIndex < 0 Then Exit Sub
        Dim colColumns As List(Of KeyValuePair(Of String, Integer)) = Columns()
        Dim sWidth As String = InputBox(TL("Width of the column %1:", ColumnCaption(colColumns(nIndex).Key)), TL("Column Width"), CStr(colColumns(nIndex).Value)).Trim()
        If Not IsNumeric(sWidth) OrElse CInt(sWidth) < 1 Then Exit Sub
        colColumns(nIndex) = New KeyValuePair(Of String, Integer)(colColumns(nIndex).Key, CInt(sWidth))
        SaveColumns(colColumns)
        Refresh()
    End Sub

#End Region

#Region "Values"

    ''' <summary>
    ''' The focus list's symbols with their fields; the [Group] field is added to the table when it
    ''' lacks it.
    ''' </summary>
    Private Shared Function Symbols() As List(Of Dictionary(Of String, Object))
        Dim colSymbols As New List(Of Dictionary(Of String, Object))
        If Not DAOTableExists(goGlobals.gdbProfile, FOCUS_LIST_TABLE) Then Return colSymbols
        EnsureGroups()
        Dim rs As DAO.Recordset = goGlobals.gdbProfile.OpenRecordset("SELECT * FROM [" & FOCUS_LIST_TABLE & "] ORDER BY [Symbol]")
        Do While Not rs.EOF
            Dim oSymbol As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
            For Each oField As DAO.Field In rs.Fields
                oSymbol(oField.Name) = oField.Value
            Next
            oSymbol("Group") = ScreenForNull(oSymbol("Group"), "")
            colSymbols.Add(oSymbol)
            rs.MoveNext()
        Loop
        rs.Close()
        Return colSymbols
    End Function

    ''' <summary>
    ''' The latest signal statistics of each symbol (the whole record's, strategy name empty) by
    ''' symbol and time frame ("SYMBOL|periodicity|compression").
    ''' </summary>
    Private Shared Function SignalStats() As Dictionary(Of String, Dictionary(Of String, Object))
        Dim colStats As New Dictionary(Of String, Dictionary(Of String, Object))(StringComparer.OrdinalIgnoreCase)
        If Not DAOTableExists(goGlobals.gdbProfile, SIGNAL_STATS_TABLE) Then Return colStats
        Dim rs As DAO.Recordset = goGlobals.gdbProfile.OpenRecordset("SELECT * FROM [" & SIGNAL_STATS_TABLE & "] ORDER BY [SIGRUNDATE]")
        Do While Not rs.EOF
            If CStr(ScreenForNull(rs.Fields("Name").Value, "")).Length = 0 Then
                Dim oStats As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
                For Each oField As DAO.Field In rs.Fields
                    oStats(oField.Name) = oField.Value
                Next
                colStats(StatsKey(CStr(oStats("SYMBOL")), CType(CInt(oStats("Periodicity")), enuPeriodicity), CShort(oStats("Compression")))) = oStats
            End If
            rs.MoveNext()
        Loop
        rs.Close()
        Return colStats
    End Function

    Private Shared Function StatsKey(ByVal sSymbol As String, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As String
        Return sSymbol & "|" & CInt(nPeriodicity) & "|" & nCompression
    End Function

    ''' <summary>
    ''' The time frame the list shows: the main one once set, else daily bars.
    ''' </summary>
    Private Shared Sub MainPeriod(ByRef nPeriodicity As enuPeriodicity, ByRef nCompression As Short)
        nPeriodicity = goGlobals.MainPeriodicity
        nCompression = goGlobals.MainCompression
        If nCompression < 1 Then
            nPeriodicity = enuPeriodicity.Daily
            nCompression = 1
        End If
    End Sub

    Private Function CellValue(ByVal sKey As String, ByVal oSymbol As Dictionary(Of String, Object), ByVal colStats As Dictionary(Of String, Dictionary(Of String, Object))) As Object
        Dim nPeriodicity As enuPeriodicity, nCompression As Short
        Dim sSymbol As String = CStr(oSymbol("Symbol"))
        Dim oStats As Dictionary(Of String, Object) = Nothing
        MainPeriod(nPeriodicity, nCompression)

        If QUOTE_COLUMNS.Contains(sKey) Then Return QuoteValue(sKey, Data(oSymbol))
        If PRICE_COLUMNS.Contains(sKey) Then Return PriceValue(sKey, Data(oSymbol).DP(enuPeriodicity.Daily, 1))
        Select Case sKey
            Case "Exchange"
                Return oSymbol("ExchangeName")
            Case "Setup"
                Return SetupName(Analysis(oSymbol).SetupData("", nPeriodicity, nCompression))
            Case "Signal", "Adv", "Bars", "StrategyName", "Pattern", "PatternName", "BTNT", "BTNL", "BTNS", "BTHR", "BTAPR", "BTProf", "FTNT", "FTNL", "FTNS", "FTHR", "FTAPR", "FTProf"
                If Not colStats.TryGetValue(StatsKey(sSymbol, nPeriodicity, nCompression), oStats) Then Return Nothing
                Return oStats(StatsField(sKey))
        End Select
        If sKey.StartsWith(TIMEFRAME_COLUMN) Then
            If Not TimeframeOf(sKey.Substring(TIMEFRAME_COLUMN.Length), nPeriodicity, nCompression) Then Return Nothing
            If Not colStats.TryGetValue(StatsKey(sSymbol, nPeriodicity, nCompression), oStats) Then Return Nothing
            Return oStats("SIG")
        End If
        ' Any other column is the symbol's own field of that name, when the focus list holds one.
        Dim oValue As Object = Nothing
        oSymbol.TryGetValue(sKey, oValue)
        Return oValue
    End Function

    Private Shared Function StatsField(ByVal sKey As String) As String
        Select Case sKey
            Case "Signal" : Return "SIG"
            Case "StrategyName" : Return "STRATEGY"
            Case "Pattern" : Return "PAT"
            Case "PatternName" : Return "PNAME"
            Case "BTProf" : Return "BTPROFPCT"
            Case "FTProf" : Return "FTPROFPCT"
        End Select
        Return sKey.ToUpperInvariant()
    End Function

    ''' <summary>
    ''' The time frame of the profile's time frames (goVote) whose description is the caption.
    ''' </summary>
    Private Shared Function TimeframeOf(ByVal sCaption As String, ByRef nPeriodicity As enuPeriodicity, ByRef nCompression As Short) As Boolean
        If goVote Is Nothing Then Return False
        For i As Integer = 0 To goVote.NumPeriods - 1
            Dim oPeriod As CPeriod = goVote.Period(i)
            If CPeriod.GetDescription(oPeriod.Periodicity, oPeriod.Compression, CPeriod.enuCPeriodDescription.enuNiceCase) = sCaption Then
                nPeriodicity = oPeriod.Periodicity
                nCompression = oPeriod.Compression
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' The name of the setup of the symbol's setup data ("sort:setup:cell:cell...", each cell
    ''' "ordinal/timeframe/day only/rule/colour index", a column's cells of each time frame joined
    ''' by "|") when the rule of one of its cells holds; nothing else.
    ''' </summary>
    Private Shared Function SetupName(ByVal sSetupData As String) As String
        Dim asParts() As String = If(sSetupData, "").Split(":"c)
        If asParts.Skip(2).SelectMany(Function(s) s.Split("|"c)).Any(Function(s) s.Split("/"c).Length = 5 AndAlso s.Split("/"c)(3).Length > 0) Then Return asParts(1)
        Return Nothing
    End Function

    ''' <summary>
    ''' The field of the symbol's last quote that the column names (its enuField name); nothing
    ''' while the feed gave no quote.
    ''' </summary>
    Private Shared Function QuoteValue(ByVal sKey As String, ByVal oData As IOTRTData) As Object
        Dim fValue As Double = oData.GetRTFieldDouble(CType([Enum].Parse(GetType(enuField), sKey), enuField))
        If fValue = 0 Then Return Nothing
        Return fValue
    End Function

    ''' <summary>
    ''' A value of the symbol's daily bars: the last bar's prices, its change on the bar before, the
    ''' range of the last 52 weeks, the average true range of the last 14 bars. Nothing without bars.
    ''' </summary>
    Private Shared Function PriceValue(ByVal sKey As String, ByVal oDP As IOTDP) As Object
        If oDP Is Nothing OrElse oDP.NumRec = 0 Then Return Nothing
        Dim nLast As Integer = oDP.NumRec - 1
        Dim fPrevClose As Single = If(nLast > 0, oDP.Close(nLast - 1), oDP.Close(nLast))
        Select Case sKey
            Case "Open" : Return oDP.Open(nLast)
            Case "High" : Return oDP.High(nLast)
            Case "Low" : Return oDP.Low(nLast)
            Case "Close", "LastPrice" : Return oDP.Close(nLast)
            Case "Volume" : Return oDP.Volume(nLast)
            Case "PrevClose" : Return fPrevClose
            Case "Net" : Return oDP.Close(nLast) - fPrevClose
            Case "NetPct" : Return If(fPrevClose = 0, 0, Math.Round(100 * (oDP.Close(nLast) - fPrevClose) / fPrevClose, 2))
            Case "52High", "52Low"
                Dim fValue As Single = If(sKey = "52High", Single.MinValue, Single.MaxValue)
                Dim i As Integer = nLast
                Do While i >= 0 AndAlso oDP.Date(i) > oDP.Date(nLast).AddDays(-7 * 52)
                    fValue = If(sKey = "52High", Math.Max(fValue, oDP.High(i)), Math.Min(fValue, oDP.Low(i)))
                    i -= 1
                Loop
                Return fValue
            Case Else
                Dim fSum As Double
                Dim nBars As Integer = Math.Min(ATR_BARS, nLast)
                If nBars = 0 Then Return oDP.High(nLast) - oDP.Low(nLast)
                For i As Integer = nLast - nBars + 1 To nLast
                    fSum += Math.Max(oDP.High(i), oDP.Close(i - 1)) - Math.Min(oDP.Low(i), oDP.Close(i - 1))
                Next
                Return Math.Round(fSum / nBars, 4)
        End Select
    End Function

#End Region

#Region "Data"

    ''' <summary>
    ''' The symbol's daily data from the data server, loaded the first time the list needs it and,
    ''' while the feed is connected, opened on it (its missing bars asked for).
    ''' </summary>
    Private Function Data(ByVal oSymbol As Dictionary(Of String, Object)) As VTProcess80.CRTData
        Dim oData As VTProcess80.CRTData = Nothing
        If moData.TryGetValue(CStr(oSymbol("Symbol")), oData) Then Return oData
        oData = VTProcess80.modMain.goDataServer.GetReference(CStr(oSymbol("Symbol")), CStr(oSymbol("Country")), CStr(oSymbol("ExchangeName")), CType(CInt(oSymbol("Type")), enuSymbolType), Me)
        oData.AddPCToLoad(CProfile.GetPeriod(enuPeriodicity.Daily, 1))
        oData.LoadData("", 0)
        If VTProcess80.modMain.goDataServer.RTManager IsNot Nothing Then oData.StartRT(True)
        moData(CStr(oSymbol("Symbol"))) = oData
        Return oData
    End Function

    ''' <summary>
    ''' The symbol's analysis (the analysis server's, shared with the analysis that runs).
    ''' </summary>
    Private Function Analysis(ByVal oSymbol As Dictionary(Of String, Object)) As VTProcess80.CAnalyze
        Dim oAnalysis As VTProcess80.CAnalyze = Nothing
        If moAnalysis.TryGetValue(CStr(oSymbol("Symbol")), oAnalysis) Then Return oAnalysis
        oAnalysis = VTProcess80.modMain.goAnalyzeServer.GetReference(CStr(oSymbol("Symbol")), CStr(oSymbol("Country")), CStr(oSymbol("ExchangeName")), CType(CInt(oSymbol("Type")), enuSymbolType), Nothing)
        moAnalysis(CStr(oSymbol("Symbol"))) = oAnalysis
        Return oAnalysis
    End Function

    ''' <summary>
    ''' A tick of a symbol's data: its row's quote columns show the quote; after a trade its
    ''' columns of the daily bars show them as the trade left them.
    ''' </summary>
    Private Sub NotifyTick(ByVal oRTData As IOTRTData, ByVal bTrade As Boolean, ByVal bLastTick As Boolean) Implements IOTDataNotify.NotifyTick
        ShowData(oRTData, True, bTrade)
    End Sub

    ''' <summary>
    ''' The symbol's row shows its data anew: the quote columns (bQuotes), the columns of its daily
    ''' bars (bPrices).
    ''' </summary>
    Private Sub ShowData(ByVal oRTData As IOTRTData, ByVal bQuotes As Boolean, ByVal bPrices As Boolean)
        Dim oData As VTProcess80.CRTData = Nothing
        If Not moData.TryGetValue(oRTData.Symbol, oData) Then Exit Sub
        For Each oRow As DataGridViewRow In moGrid.Rows
            If Not String.Equals(CType(oRow.Tag, String())(0), oRTData.Symbol, StringComparison.OrdinalIgnoreCase) Then Continue For
            For Each oColumn As DataGridViewColumn In moGrid.Columns
                If bQuotes AndAlso QUOTE_COLUMNS.Contains(oColumn.Name) Then oRow.Cells(oColumn.Index).Value = QuoteValue(oColumn.Name, oRTData)
                If bPrices AndAlso PRICE_COLUMNS.Contains(oColumn.Name) Then oRow.Cells(oColumn.Index).Value = PriceValue(oColumn.Name, oData.DP(enuPeriodicity.Daily, 1))
            Next
        Next
    End Sub

    Private ReadOnly Property NotifyName As String = "Focus list" Implements IOTDataNotify.Name
    Private ReadOnly Property IsChart As Boolean = False Implements IOTDataNotify.IsChart

    ''' <summary>
    ''' Bars came (the feed's history) or the data changed: the row's columns of the daily bars show them.
    ''' </summary>
    Private Sub NotifyBars(ByVal oRTData As IOTRTData, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nNumBars As Integer) Implements IOTDataNotify.NotifyBars
        ShowData(oRTData, False, True)
    End Sub

    Private Sub NotifyChange(ByVal oRTData As IOTRTData, ByVal nMessage As enuDataChangedType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) Implements IOTDataNotify.NotifyChange
        ShowData(oRTData, False, True)
    End Sub

    ''' <summary>
    ''' Load All Data: the daily data of every symbol of the list.
    ''' </summary>
    Public Sub LoadAllData()
        For Each oSymbol As Dictionary(Of String, Object) In Symbols()
            Data(oSymbol)
        Next
        Refresh()
    End Sub

    ''' <summary>
    ''' The data of the selected symbol (or of all symbols) read again from its source.
    ''' </summary>
    Public Sub ReloadData(ByVal bAll As Boolean)
        For Each oSymbol As Dictionary(Of String, Object) In Symbols()
            If bAll OrElse String.Equals(CStr(oSymbol("Symbol")), SelectedSymbol, StringComparison.OrdinalIgnoreCase) Then Data(oSymbol).ReloadData(False, False)
        Next
        Refresh()
    End Sub

    ''' <summary>
    ''' Where the selected symbol's data comes from and how many daily bars it has.
    ''' </summary>
    Public Function DataSourceText() As String
        Dim oSymbol As Dictionary(Of String, Object) = Symbols().FirstOrDefault(Function(o) String.Equals(CStr(o("Symbol")), SelectedSymbol, StringComparison.OrdinalIgnoreCase))
        If oSymbol Is Nothing Then Return String.Empty
        Dim oData As VTProcess80.CRTData = Data(oSymbol)
        Dim oDP As IOTDP = oData.DP(enuPeriodicity.Daily, 1)
        Return TL("%1: data source %2, %3 daily bars", CStr(oSymbol("Symbol")), If(oData.DataSource, ""), CStr(If(oDP Is Nothing, 0, oDP.NumRec)))
    End Function

#End Region

#Region "Selection and mouse"

    ''' <summary>
    ''' The symbol of the selected row; empty for a group's row or none.
    ''' </summary>
    Public ReadOnly Property SelectedSymbol() As String
        Get
            If moGrid.CurrentRow Is Nothing Then Return String.Empty
            Return CType(moGrid.CurrentRow.Tag, String())(0)
        End Get
    End Property

    ''' <summary>
    ''' The group of the selected row (the group itself on a group's row); empty for none.
    ''' </summary>
    Public ReadOnly Property SelectedGroup() As String
        Get
            If moGrid.CurrentRow Is Nothing Then Return String.Empty
            Return CType(moGrid.CurrentRow.Tag, String())(1)
        End Get
    End Property

    ''' <summary>
    ''' The symbols of the selected rows (the list lets several be selected), in the list's order.
    ''' </summary>
    Public ReadOnly Property SelectedSymbols() As String()
        Get
            Return moGrid.SelectedRows.Cast(Of DataGridViewRow).OrderBy(Function(o) o.Index).Select(Function(o) CType(o.Tag, String())(0)).Where(Function(sSymbol) sSymbol.Length > 0).ToArray()
        End Get
    End Property

    Private Function SelectedName() As String
        If moGrid.CurrentRow Is Nothing Then Return String.Empty
        Return CStr(moGrid.CurrentRow.Cells(0).Value)
    End Function

    Private Sub moGrid_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs) Handles moGrid.MouseDown
        If e.Button <> MouseButtons.Right Then Exit Sub
        Dim oHit As DataGridView.HitTestInfo = moGrid.HitTest(e.X, e.Y)
        If oHit.Type = DataGridViewHitTestType.ColumnHeader Then
            mnMenuColumn = oHit.ColumnIndex
            RaiseEvent MenuRequested(True)
            Exit Sub
        End If
        If oHit.RowIndex >= 0 AndAlso Not moGrid.Rows(oHit.RowIndex).Selected Then
            moGrid.CurrentCell = moGrid.Rows(oHit.RowIndex).Cells(0)
        ElseIf oHit.RowIndex >= 0 Then
            ' A right click on a selected row keeps the rows selected (Mono's grid selects the row
            ' clicked alone once this event is done).
            Dim aoRows() As DataGridViewRow = moGrid.SelectedRows.Cast(Of DataGridViewRow).ToArray()
            moGrid.BeginInvoke(New Action(Sub() Array.ForEach(aoRows, Sub(oRow) oRow.Selected = True)))
        End If
        RaiseEvent MenuRequested(False)
    End Sub

    Private Sub moGrid_CellDoubleClick(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs) Handles moGrid.CellDoubleClick
        If e.RowIndex >= 0 AndAlso SelectedSymbol.Length > 0 Then RaiseEvent SymbolOpened()
    End Sub

#End Region

#Region "Groups"

    ''' <summary>
    ''' The groups table and the focus list's [Group] field, made when the profile lacks them.
    ''' </summary>
    Private Shared Sub EnsureGroups()
        Dim oDB As DAO.Database = goGlobals.gdbProfile
        If Not DAOTableExists(oDB, GROUPS_TABLE) Then oDB.Execute("CREATE TABLE [" & GROUPS_TABLE & "] ([Group] TEXT(50), [Location] LONG, [BackupLocation] LONG)")
        Dim rs As DAO.Recordset = oDB.OpenRecordset("SELECT * FROM [" & FOCUS_LIST_TABLE & "] WHERE 1 = 0")
        Dim bHasGroup As Boolean = rs.Fields.Cast(Of DAO.Field).Any(Function(o) String.Equals(o.Name, "Group", StringComparison.OrdinalIgnoreCase))
        rs.Close()
        If Not bHasGroup Then oDB.Execute("ALTER TABLE [" & FOCUS_LIST_TABLE & "] ADD COLUMN [Group] TEXT(50) DEFAULT ''")
    End Sub

    ''' <summary>
    ''' The profile's groups in the order of their places (sField: Location, or BackupLocation).
    ''' </summary>
    Public Shared Function Groups(ByVal sField As String) As List(Of String)
        Dim colGroups As New List(Of String)
        If goGlobals.gdbProfile Is Nothing OrElse Not DAOTableExists(goGlobals.gdbProfile, FOCUS_LIST_TABLE) Then Return colGroups
        EnsureGroups()
        Dim rs As DAO.Recordset = goGlobals.gdbProfile.OpenRecordset("SELECT [Group] FROM [" & GROUPS_TABLE & "] ORDER BY [" & sField & "], [Group]")
        Do While Not rs.EOF
            colGroups.Add(CStr(rs.Fields("Group").Value))
            rs.MoveNext()
        Loop
        rs.Close()
        Return colGroups
    End Function

    ''' <summary>
    ''' A new group at the end of the list. False when the name is empty or taken.
    ''' </summary>
    Public Shared Function AddGroup(ByVal sGroup As String) As Boolean
        sGroup = sGroup.Trim()
        Dim colGroups As List(Of String) = Groups("Location")
        If sGroup.Length = 0 OrElse colGroups.Contains(sGroup, StringComparer.OrdinalIgnoreCase) Then Return False
        Dim rs As DAO.Recordset = goGlobals.gdbProfile.OpenRecordset(GROUPS_TABLE)
        rs.AddNew()
        rs.Fields("Group").Value = sGroup
        rs.Fields("Location").Value = colGroups.Count
        rs.Update()
        rs.Close()
        Return True
    End Function

    ''' <summary>
    ''' A new group named after the first free "Group n".
    ''' </summary>
    Public Shared Function NewGroupName() As String
        Dim colGroups As List(Of String) = Groups("Location")
        Dim n As Integer = 1
        Do While colGroups.Contains(TL("Group %1", CStr(n)), StringComparer.OrdinalIgnoreCase)
            n += 1
        Loop
        Return TL("Group %1", CStr(n))
    End Function

    ''' <summary>
    ''' The group's new name, for it and for its symbols. False when the name is empty or taken.
    ''' </summary>
    Public Shared Function RenameGroup(ByVal sGroup As String, ByVal sNewName As String) As Boolean
        sNewName = sNewName.Trim()
        If sNewName.Length = 0 OrElse Groups("Location").Contains(sNewName, StringComparer.OrdinalIgnoreCase) Then Return False
        EditRows(GROUPS_TABLE, "Group", sGroup, sNewName)
        EditRows(FOCUS_LIST_TABLE, "Group", sGroup, sNewName)
        Return True
    End Function

    ''' <summary>
    ''' The group goes from the list; its symbols stay, in no group.
    ''' </summary>
    Public Shared Sub RemoveGroup(ByVal sGroup As String)
        EditRows(FOCUS_LIST_TABLE, "Group", sGroup, "")
        EditRows(GROUPS_TABLE, "Group", sGroup, Nothing)
    End Sub

    ''' <summary>
    ''' The symbol goes into the group (none for an empty name).
    ''' </summary>
    Public Shared Sub SetSymbolGroup(ByVal sSymbol As String, ByVal sGroup As String)
        EnsureGroups()
        EditRows(FOCUS_LIST_TABLE, "Symbol", sSymbol, Nothing, sGroup)
    End Sub

    ''' <summary>
    ''' The rows of the table whose field holds the value: the field set to the new value, or the
    ''' rows deleted (oNewValue Nothing), or their group set (sGroup).
    ''' </summary>
    Private Shared Sub EditRows(ByVal sTable As String, ByVal sField As String, ByVal sValue As String, ByVal oNewValue As Object, Optional ByVal sGroup As String = Nothing)
        EnsureGroups()
        Dim rs As DAO.Recordset = goGlobals.gdbProfile.OpenRecordset(sTable)
        Do While Not rs.EOF
            If String.Equals(CStr(ScreenForNull(rs.Fields(sField).Value, "")), sValue, StringComparison.OrdinalIgnoreCase) Then
                If sGroup IsNot Nothing Then
                    rs.Edit()
                    rs.Fields("Group").Value = sGroup
                    rs.Update()
                ElseIf oNewValue Is Nothing Then
                    rs.Delete()
                Else
                    rs.Edit()
                    rs.Fields(sField).Value = oNewValue
                    rs.Update()
                End If
            End If
            rs.MoveNext()
        Loop
        rs.Close()
    End Sub

    ''' <summary>
    ''' Backup Groups Location keeps each group's place; Restore puts the groups back in the places
    ''' kept (a group added since goes after them); Reset places them in the order of their names.
    ''' </summary>
    Public Shared Sub BackupGroupsLocation()
        SetLocations(Groups("Location"), "BackupLocation")
    End Sub

    Public Shared Sub RestoreGroupsLocation()
        Dim colGroups As List(Of String) = Groups("Location")
        Dim colKept As List(Of String) = Groups("BackupLocation").Where(Function(s) HasBackup(s)).ToList()
        SetLocations(colKept.Concat(colGroups.Except(colKept)).ToList(), "Location")
    End Sub

    Public Shared Sub ResetGroupsLocation()
        SetLocations(Groups("Location").OrderBy(Function(s) s, StringComparer.OrdinalIgnoreCase).ToList(), "Location")
    End Sub

    Private Shared Function HasBackup(ByVal sGroup As String) As Boolean
        Dim rs As DAO.Recordset = goGlobals.gdbProfile.OpenRecordset(GROUPS_TABLE)
        Try
            Do While Not rs.EOF
                If String.Equals(CStr(rs.Fields("Group").Value), sGroup, StringComparison.OrdinalIgnoreCase) Then Return Not IsDBNull(rs.Fields("BackupLocation").Value)
                rs.MoveNext()
            Loop
        Finally
            rs.Close()
        End Try
        Return False
    End Function

    Private Shared Sub SetLocations(ByVal colGroups As List(Of String), ByVal sField As String)
        Dim rs As DAO.Recordset = goGlobals.gdbProfile.OpenRecordset(GROUPS_TABLE)
        Do While Not rs.EOF
            rs.Edit()
            rs.Fields(sField).Value = colGroups.FindIndex(Function(s) String.Equals(s, CStr(rs.Fields("Group").Value), StringComparison.OrdinalIgnoreCase))
            rs.Update()
            rs.MoveNext()
        Loop
        rs.Close()
    End Sub

#End Region

End Class
