''' <summary>
''' A price or trendline alert: the symbol, the periodicity it watches, the limit and whether it
''' fires below or above it, whether it stays until cancelled and the sound it plays. A trendline
''' alert's line is shown and its limit follows the line.
''' </summary>
Public Class frmEditAlert
    Inherits Form

    Private lblSymbol As New Label
    Private cboPeriod As New ComboBox
    Private txtLimit As New TextBox
    Private cboDirection As New ComboBox
    Private chkGTC As New CheckBox
    Private txtWAV As New TextBox
    Private lblTrendline As New Label

    ''' <summary>
    ''' manPeriods and manCompressions are parallel to the items of cboPeriod: item i stands for
    ''' manPeriods(i) with manCompressions(i), and GetValues and SelectPeriod read both arrays by
    ''' that index.
    ''' </summary>
    Private manPeriods() As enuPeriodicity
    Private manCompressions() As Short
    ''' <summary>
    ''' The trendline flag and the line's points are kept only to be written back by GetValues; the
    ''' points matter only while mbTrendline is True.
    ''' </summary>
    Private mbTrendline As Boolean
    Private mdCreateDate As Date
    Private mdX1 As Date
    Private mfY1 As Single
    Private mdX2 As Date
    Private mfY2 As Single

    Public Sub New()
        cboPeriod.DropDownStyle = ComboBoxStyle.DropDownList
        cboDirection.DropDownStyle = ComboBoxStyle.DropDownList
        cboDirection.Items.AddRange(New Object() {TL("At or above"), TL("At or below")})
        AddField(Me, 0, TL("Symbol:"), lblSymbol)
        AddField(Me, 1, TL("Period:"), cboPeriod)
        AddField(Me, 2, TL("Limit:"), txtLimit)
        AddField(Me, 3, TL("Fires when price is:"), cboDirection)
        AddField(Me, 4, TL("Good till cancelled:"), chkGTC)
        AddField(Me, 5, TL("Sound (WAV file):"), txtWAV)
        AddField(Me, 6, TL("Trendline:"), lblTrendline)
        MakeDialog(Me, TL("Alert"), 7)
    End Sub

    ''' <summary>
    ''' The periods the alert may watch: anPeriods(i) with anCompressions(i).
    ''' </summary>
    Public Sub Initialize(ByVal sSymbol As String, ByVal anPeriods() As enuPeriodicity, ByVal anCompressions() As Short, ByVal oOTUtility As IOTUtility)
        lblSymbol.Text = sSymbol
        ' Initialize must run before InitTrendlineAlert or InitData, because SelectPeriod does
        ' nothing until these arrays are set. It also resets the direction and GTC, so it would
        ' overwrite values loaded earlier.
        manPeriods = anPeriods
        manCompressions = anCompressions
        cboPeriod.Items.Clear()
        If anPeriods IsNot Nothing Then
            For nIndex As Integer = 0 To anPeriods.Length - 1
                ' Each item reads as the compression and then the enum name without "enuPeriod";
                ' for example, compression 5 with a member named enuPeriodMinute shows "5 Minute".
                ' anCompressions must be at least as long as anPeriods.
                cboPeriod.Items.Add(anCompressions(nIndex) & " " & anPeriods(nIndex).ToString().Replace("enuPeriod", ""))
            Next
        End If
        If cboPeriod.Items.Count > 0 Then cboPeriod.SelectedIndex = 0
        cboDirection.SelectedIndex = 0
        chkGTC.Checked = True
    End Sub

    ''' <summary>
    ''' A new alert at fPrice.
    ''' </summary>
    Public Sub InitRegularAlert(ByVal sSymbol As String, ByVal fPrice As Single)
        mbTrendline = False
        lblSymbol.Text = sSymbol
        txtLimit.Text = fPrice.ToString()
        lblTrendline.Text = TL("None")
    End Sub

    ''' <summary>
    ''' A new alert on the trendline from (dX1, fY1) to (dX2, fY2), firing when the price crosses
    ''' it from the side it is on now.
    ''' </summary>
    Public Sub InitTrendlineAlert(ByVal sSymbol As String, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal dCreateDate As Date, ByVal dX1 As Date, ByVal fY1 As Single, ByVal dX2 As Date, ByVal fY2 As Single, ByVal bPriceAbove As Boolean)
        mbTrendline = True
        mdCreateDate = dCreateDate
        mdX1 = dX1
        mfY1 = fY1
        mdX2 = dX2
        mfY2 = fY2
        lblSymbol.Text = sSymbol
        SelectPeriod(nPeriodicity, nCompression)
        ' The limit shows the line's second price and is locked, since a trendline alert's limit
        ' follows the line rather than the typed value.
        txtLimit.Text = fY2.ToString()
        txtLimit.Enabled = False
        ' A price above the line selects index 1, "At or below", so the alert fires when the price
        ' falls to the line; a price below it fires at or above.
        cboDirection.SelectedIndex = If(bPriceAbove, 1, 0)
        lblTrendline.Text = String.Format("{0:d} {1} - {2:d} {3}", dX1, fY1, dX2, fY2)
    End Sub

    ''' <summary>
    ''' An existing alert.
    ''' </summary>
    Public Sub InitData(ByVal oAlert As IAlert)
        If oAlert.Trendline Then
            ' DirectionBelow is passed as bPriceAbove, so a stored below-alert maps back to index
            ' 1, the same direction it was saved with.
            InitTrendlineAlert(oAlert.Symbol, oAlert.Periodicity, oAlert.Compression, oAlert.DateCreated, oAlert.TrendlineDate1, oAlert.TrendlinePrice1, oAlert.TrendlineDate2, oAlert.TrendlinePrice2, oAlert.DirectionBelow)
        Else
            InitRegularAlert(oAlert.Symbol, oAlert.Limit)
            ' The period is chosen after the regular init; if no listed period matches, the
            ' current selection stays.
            SelectPeriod(oAlert.Periodicity, oAlert.Compression)
            cboDirection.SelectedIndex = If(oAlert.DirectionBelow, 1, 0)
        End If
        ' GTC and the sound are set after either branch, replacing the defaults Initialize set.
        chkGTC.Checked = oAlert.GTC
        txtWAV.Text = oAlert.WAVPath
    End Sub

    Public Sub GetValues(ByVal oAlert As IAlert)
        oAlert.Symbol = lblSymbol.Text
        ' With no period selected, the alert keeps its existing periodicity and compression.
        If cboPeriod.SelectedIndex >= 0 Then
            oAlert.Periodicity = manPeriods(cboPeriod.SelectedIndex)
            oAlert.Compression = manCompressions(cboPeriod.SelectedIndex)
        End If
        ' An unparsable limit is stored as 0.
        oAlert.Limit = CSng(NumberOf(txtLimit, 0))
        oAlert.DirectionBelow = (cboDirection.SelectedIndex = 1)
        oAlert.GTC = chkGTC.Checked
        oAlert.WAVPath = txtWAV.Text
        oAlert.Trendline = mbTrendline
        If mbTrendline Then
            oAlert.DateCreated = mdCreateDate
            oAlert.TrendlineDate1 = mdX1
            oAlert.TrendlinePrice1 = mfY1
            oAlert.TrendlineDate2 = mdX2
            oAlert.TrendlinePrice2 = mfY2
        Else
            ' A regular alert takes the current time as its creation date on every save, including
            ' edits; a trendline alert keeps the date it was created with.
            oAlert.DateCreated = Now
        End If
        ' Every alert saved through this dialog is marked active.
        oAlert.Status = IAlertManager.enuAlertStatus.Alert_Active
    End Sub

    Private Sub SelectPeriod(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short)
        If manPeriods Is Nothing Then Exit Sub
        For nIndex As Integer = 0 To manPeriods.Length - 1
            ' When several items match, the last one wins; when none matches, the selection is
            ' left as it was.
            If manPeriods(nIndex) = nPeriodicity AndAlso manCompressions(nIndex) = nCompression Then cboPeriod.SelectedIndex = nIndex
        Next
    End Sub

End Class
