''' <summary>
''' The seasonality of a symbol (CSeasonalityModule): the return of each month of each year, the
''' averages above them, coloured by the module's thresholds, and the average year day by day as
''' a line. Settings opens the module's settings and analyzes again.
''' </summary>
Friend Class frmSeasonality
    Inherits VTBase80.frmBase

    Private ReadOnly lblSymbol As New Label With {.Dock = DockStyle.Top, .Height = 24, .TextAlign = ContentAlignment.MiddleLeft, .Font = New Font(SystemFonts.DefaultFont, FontStyle.Bold)}
    Private ReadOnly grdSeasonality As New DataGridView With {.Dock = DockStyle.Fill, .ReadOnly = True, .AllowUserToAddRows = False, .RowHeadersVisible = False, .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill}
    Private WithEvents picSeasonality As New PictureBox With {.Dock = DockStyle.Bottom, .Height = 140, .BackColor = Color.White}
    Private ReadOnly pnlButtons As New Panel With {.Dock = DockStyle.Bottom, .Height = 34}
    Private WithEvents cmdSettings As New Button With {.Location = New Point(8, 6), .AutoSize = True}
    Private WithEvents cmdClose As New Button With {.Anchor = AnchorStyles.Right Or AnchorStyles.Top, .AutoSize = True}

    Private msSymbol As String
    Private msCountry As String
    Private msExchange As String
    Private mnSymbolType As enuSymbolType
    Private mafSeries() As Single

    Public Sub New()
        ClientSize = New Size(720, 460)
        StartPosition = FormStartPosition.CenterScreen
        pnlButtons.Controls.AddRange(New Control() {cmdSettings, cmdClose})
        cmdClose.Location = New Point(pnlButtons.Width - 90, 6)
        Controls.AddRange(New Control() {grdSeasonality, picSeasonality, pnlButtons, lblSymbol})
        AddHandler grdSeasonality.CellFormatting, AddressOf grdSeasonality_CellFormatting
    End Sub

    Protected Overrides Sub TranslateForm()
        Text = TL("Seasonality")
        cmdSettings.Text = TL("&Settings...")
        cmdClose.Text = TL("&Close")
    End Sub

    ''' <summary>
    ''' The window belongs to the window nParentHandle (it stays above it).
    ''' </summary>
    Public Sub Initialize(ByVal nParentHandle As Integer)
        If nParentHandle <> 0 Then Owner = TryCast(Control.FromHandle(New IntPtr(nParentHandle)), Form)
    End Sub

    ''' <summary>
    ''' Shows the analysis of a symbol: its name, the table (year, months, annual) and the average
    ''' year (oDPSeasonality's closes).
    ''' </summary>
    Public Sub UpdateInfo(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal sSymName As String, ByVal sSymSubGroup As String, ByVal dtSeasonality As DataTable, ByVal oData As VTProcess80.CRTData, ByVal oDPSeasonality As VTVotingEngine80.CDP)
        msSymbol = sSymbol
        msCountry = sCountry
        msExchange = sExchange
        mnSymbolType = nSymbolType
        lblSymbol.Text = sSymbol & "  " & sSymName & CStr(IIf(String.IsNullOrEmpty(sSymSubGroup), "", " (" & sSymSubGroup & ")"))
        grdSeasonality.DataSource = dtSeasonality
        For Each oColumn As DataGridViewColumn In grdSeasonality.Columns
            If oColumn.Index > 0 Then oColumn.DefaultCellStyle.Format = "0.00%"
        Next
        mafSeries = Nothing
        If oDPSeasonality IsNot Nothing AndAlso oDPSeasonality.NumRec > 1 Then mafSeries = oDPSeasonality.ArrClose()
        picSeasonality.Invalidate()
    End Sub

    ''' <summary>
    ''' Returns at or above the average threshold (and below its negative) take the module's strong
    ''' colours, the others its plain up and down colours.
    ''' </summary>
    Private Sub grdSeasonality_CellFormatting(ByVal sender As Object, ByVal e As DataGridViewCellFormattingEventArgs)
        Dim oModule As CSeasonalityModule = TryCast(goGlobals.goSeasonalityModule, CSeasonalityModule)
        If oModule Is Nothing OrElse e.ColumnIndex = 0 OrElse e.Value Is Nothing OrElse IsDBNull(e.Value) Then Exit Sub
        Dim fValue As Single = CSng(e.Value)
        If fValue >= oModule.ThresholdAvg Then
            e.CellStyle.BackColor = oModule.ColorUpAbove
        ElseIf fValue >= 0 Then
            e.CellStyle.BackColor = oModule.ColorUp
        ElseIf fValue > -oModule.ThresholdAvg Then
            e.CellStyle.BackColor = oModule.ColorDown
        Else
            e.CellStyle.BackColor = oModule.ColorDownBelow
        End If
    End Sub

    Private Sub picSeasonality_Paint(ByVal sender As Object, ByVal e As PaintEventArgs) Handles picSeasonality.Paint
        If mafSeries Is Nothing OrElse mafSeries.Length < 2 Then Exit Sub
        Dim fMin As Single = mafSeries.Min(), fMax As Single = mafSeries.Max()
        If fMax = fMin Then fMax = fMin + 1
        Dim aoPoints(mafSeries.Length - 1) As PointF
        For i As Integer = 0 To mafSeries.Length - 1
            aoPoints(i) = New PointF(CSng(i * (picSeasonality.Width - 1) / (mafSeries.Length - 1)), CSng((fMax - mafSeries(i)) * (picSeasonality.Height - 1) / (fMax - fMin)))
        Next
        e.Graphics.DrawLines(Pens.Blue, aoPoints)
    End Sub

    ''' <summary>
    ''' The module's settings; after OK the symbol is analyzed again (its data reloaded when the
    ''' years changed).
    ''' </summary>
    Private Sub cmdSettings_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdSettings.Click
        Dim bReloadData As Boolean
        Using oSettings As New frmSeasonalitySettings
            If Not oSettings.ShowUI(bReloadData) Then Exit Sub
        End Using
        goGlobals.goSeasonalityModule.Analyze(msSymbol, msCountry, msExchange, mnSymbolType, bReloadData)
    End Sub

    Private Sub cmdClose_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdClose.Click
        Close()
    End Sub

End Class
