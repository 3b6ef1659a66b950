''' <summary>
''' The end-of-day actions of the To-Do list: each task with the date it was last done and a
''' button that starts it now, or ticked together and started as one run.
''' </summary>
Friend Class ctlEODActions
    Inherits VTBase80.ctlBase

    Public Event Analyze(ByVal bAnalyzeAll As Boolean)
    Public Event ConfirmOrders()
    Public Event DownloadData(ByVal bDownloadAll As Boolean)
    Public Event Train()
    Public Event UpdateCOT()
    Public Event UpdatePortfolio()
    Public Event RunTasks(ByVal bDownloadData As Boolean, ByVal bTrain As Boolean, ByVal bAnalyze As Boolean, ByVal bDoAll As Boolean, ByVal bUpdatePortfolio As Boolean)

    ''' <summary>
    ''' Each task fills one three-column row (tick box, Now button, last-date label); the closing
    ''' row puts chkAll across two columns and cmdRun in the third.
    ''' </summary>
    Private ReadOnly moTable As New TableLayoutPanel With {.Dock = DockStyle.Fill, .ColumnCount = 3, .AutoScroll = True}
    ''' <summary>
    ''' These three dictionaries share the task keys of the constructor loop, and TranslateForm,
    ''' Initialize, StartTask and cmdRun_Click index them by the same literal strings; a key that
    ''' differs throws KeyNotFoundException.
    ''' </summary>
    Private ReadOnly mcolTasks As New Dictionary(Of String, CheckBox)
    Private ReadOnly mcolButtons As New Dictionary(Of String, Button)
    Private ReadOnly mcolDates As New Dictionary(Of String, Label)
    Private ReadOnly chkAll As New CheckBox With {.AutoSize = True}
    Private WithEvents cmdRun As New Button With {.AutoSize = True}

    Public Sub New()
        Controls.Add(moTable)
        For Each sTask As String In New String() {"Download", "Train", "Analyze", "COT", "Portfolio", "Orders"}
            ' The lambda below captures sKey, so each Now button calls StartTask with its own
            ' task's key.
            Dim sKey As String = sTask
            mcolTasks(sKey) = New CheckBox With {.AutoSize = True}
            ' The name is "cmd" plus the key, for example "cmdDownload".
            mcolButtons(sKey) = New Button With {.Name = "cmd" & sKey, .AutoSize = True}
            mcolDates(sKey) = New Label With {.AutoSize = True}
            AddHandler mcolButtons(sKey).Click, Sub() StartTask(sKey)
            moTable.Controls.Add(mcolTasks(sKey))
            moTable.Controls.Add(mcolButtons(sKey))
            moTable.Controls.Add(mcolDates(sKey))
        Next
        moTable.Controls.Add(chkAll)
        moTable.SetColumnSpan(chkAll, 2)
        moTable.Controls.Add(cmdRun)
    End Sub

    Protected Overrides Sub TranslateForm()
        mcolTasks("Download").Text = TL("Download data")
        mcolTasks("Train").Text = TL("Train")
        mcolTasks("Analyze").Text = TL("Analyze")
        mcolTasks("COT").Text = TL("Update COT data")
        mcolTasks("Portfolio").Text = TL("Update portfolio")
        mcolTasks("Orders").Text = TL("Confirm orders")
        ' Every task's button gets the same "Now" caption.
        For Each oButton As Button In mcolButtons.Values
            oButton.Text = TL("Now")
        Next
        chkAll.Text = TL("All symbols")
        cmdRun.Text = TL("&Run Selected")
    End Sub

    ''' <summary>
    ''' Shows each task's last date (never for Date.MinValue); training only when the strategies
    ''' can be trained, COT only with its licence. Confirm orders is not offered: no part of the
    ''' program confirms an end-of-day run's orders.
    ''' </summary>
    Public Sub Initialize(ByVal bTrainable As Boolean, ByVal dTrainingDate As Date, ByVal dDownloadDataDate As Date, ByVal dAnalyzeDate As Date, ByVal dUpdatePortfolioDate As Date, ByVal dConfirmOrdersDate As Date, ByVal bAuthorizedForCOT As Boolean, ByVal dCOTDate As Date)
        ShowDate("Download", dDownloadDataDate)
        ShowDate("Train", dTrainingDate)
        ShowDate("Analyze", dAnalyzeDate)
        ShowDate("COT", dCOTDate)
        ShowDate("Portfolio", dUpdatePortfolioDate)
        ShowDate("Orders", dConfirmOrdersDate)
        ' Without training the row stays visible, but its tick box and button are disabled.
        mcolTasks("Train").Enabled = bTrainable
        mcolButtons("Train").Enabled = bTrainable
        ' Without the COT licence, all three controls of the COT row are hidden, not only
        ' disabled.
        mcolTasks("COT").Visible = bAuthorizedForCOT
        mcolButtons("COT").Visible = bAuthorizedForCOT
        mcolDates("COT").Visible = bAuthorizedForCOT
        ' The Orders row keeps its place in the table, but none of its three controls is shown.
        mcolTasks("Orders").Visible = False
        mcolButtons("Orders").Visible = False
        mcolDates("Orders").Visible = False
    End Sub

    Private Sub ShowDate(ByVal sTask As String, ByVal dDate As Date)
        ' Date.MinValue stands for a task never run; any other date uses format "g", the culture's
        ' short date with short time. IIf evaluates both branches, so the date is formatted either
        ' way.
        mcolDates(sTask).Text = CStr(IIf(dDate = Date.MinValue, TL("never"), Format(dDate, "g")))
    End Sub

    Private Sub StartTask(ByVal sTask As String)
        Select Case sTask
            ' The All symbols tick also widens a single Download or Analyze started with Now.
            Case "Download" : RaiseEvent DownloadData(chkAll.Checked)
            Case "Train" : RaiseEvent Train()
            Case "Analyze" : RaiseEvent Analyze(chkAll.Checked)
            Case "COT" : RaiseEvent UpdateCOT()
            Case "Portfolio" : RaiseEvent UpdatePortfolio()
            Case "Orders" : RaiseEvent ConfirmOrders()
        End Select
    End Sub

    ''' <summary>
    ''' The ticked tasks as one run; nothing ticked asks for a task.
    ''' </summary>
    Private Sub cmdRun_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdRun.Click
        ' Or evaluates all four ticks; the check and the event read only the Download, Train,
        ' Analyze and Portfolio boxes, and chkAll travels as bDoAll.
        If Not (mcolTasks("Download").Checked Or mcolTasks("Train").Checked Or mcolTasks("Analyze").Checked Or mcolTasks("Portfolio").Checked) Then
            MsgBox(TL("Please select a task to run."), MsgBoxStyle.Exclamation, TL("Run Selected"))
            Exit Sub
        End If
        RaiseEvent RunTasks(mcolTasks("Download").Checked, mcolTasks("Train").Checked, mcolTasks("Analyze").Checked, chkAll.Checked, mcolTasks("Portfolio").Checked)
    End Sub

End Class
