' A modal to-do dialog offers either end-of-day actions (ShowEOD) or real-time actions (ShowRT),
' alongside shared Strategies and Test Settings tabs. Each Show method runs Initialize, swaps in
' its own Actions tab, initializes that action control, blocks in ShowDialog and then copies the
' member flags out to its ByRef arguments. While the dialog is open, the action controls' events
' set a combination of request flags and close the form. OK and tab switches save dirty strategy
' or test settings through SaveSettings. The Closing handler folds strategy voting changes into
' mbRunSignals before the Show method reads it.
Option Strict Off
Option Explicit On

Imports VTBase80
Imports VTVotingEngine80

<ComClass("CC8217CA-1EEE-4A06-B099-FFB1B81850FA", "AA8FC974-1CE1-41B4-8FD9-4C7608C95CAF")> Public Class frmToDoList
    Inherits VTBase80.frmBase
    ''' <summary>
    ''' WithEvents lets the Handles clauses below receive this control's events; each event handler
    ''' sets the request flags and closes the dialog.
    ''' </summary>
    Private WithEvents ctlEODActions As New ctlEODActions
    Private WithEvents ctlRTActions As New ctlRTActions
    ''' <summary>
    ''' These are not WithEvents; their edits are detected by polling Dirty and StrategyVotingDirty
    ''' in SaveSettings and the Closing handler.
    ''' </summary>
    Private ctlStrategySelector As New ctlStrategySelector
    Private ctlTestSettings As New ctlTestSettings
    Private moVote As CStrategyManager
    Private msProfilePath As String
    Private msProfileName As String


    ''' <summary>
    ''' The request flags below are written by the action event handlers while the dialog is open
    ''' and are read by ShowEOD or ShowRT after ShowDialog returns.
    ''' </summary>
    Private mbDownloadData As Boolean
    Private mbUpdateCOT As Boolean
    Private mbUpdatePortfolio As Boolean
    Private mbConfirmOrders As Boolean
    Private mbDoTests As Boolean
    Private mbDoSignals As Boolean
    Private mbDoAll As Boolean
    ''' <summary>
    ''' ShowEOD takes this from the caller and hands it back; no code here changes it.
    ''' </summary>
    Private mdDateSignals As Date
    Private mbDisplayToDoListWhenDone As Boolean
    Private mbTrain As Boolean
    Private mbRunSignals As Boolean
    ''' <summary>
    ''' Set when a save finds dirty test settings; Initialize clears it at the start of each Show
    ''' call.
    ''' </summary>
    Private mbDirtySettings As Boolean

    Public Sub ShowEOD(ByVal sProfilePath As String, ByVal sProfileName As String, ByVal oVote As CStrategyManager, ByVal oTradePeriodPC As INSTradePeriodPC, ByVal nNumBarsLoaded As Integer, ByVal nTab As Integer, ByVal dDownloadDataDate As Date, ByVal dAnalyzeDate As Date, ByVal dUpdatePortfolioDate As Date, ByVal dConfirmOrdersDate As Date, ByVal bAuthorizedForCOT As Boolean, ByVal dCOTDate As Date, ByRef bDownloadData As Boolean, ByRef bUpdateCOT As Boolean, ByRef bUpdatePortfolio As Boolean, ByRef bConfirmOrders As Boolean, ByRef bDoTests As Boolean, ByRef bDoSignals As Boolean, ByRef bDoAll As Boolean, ByRef bTrain As Boolean, ByRef dDateSignals As Date, ByRef bDisplayToDoListWhenDone As Boolean, ByRef bDirtySettings As Boolean)
        Dim sMsg As String = String.Empty

        Try

            Initialize(sProfilePath, sProfileName, oVote, oTradePeriodPC, nNumBarsLoaded, True)
            tabMain.TabPages.Remove(tabRTActions)
            If Not (tabMain.TabPages.Contains(tabEODActions)) Then tabMain.TabPages.Add(tabEODActions)
            ctlEODActions.Initialize(Trainable(), moVote.TrainingDate(), dDownloadDataDate, dAnalyzeDate, dUpdatePortfolioDate, dConfirmOrdersDate, bAuthorizedForCOT, dCOTDate)

            ' These are cleared before showing, so closing without choosing an action (OK or the
            ' window close box) returns all of them False; mbRunSignals and mbDirtySettings were
            ' already cleared by Initialize.
            mbDownloadData = False
            mbUpdateCOT = False
            mbUpdatePortfolio = False
            mbConfirmOrders = False
            mbDoTests = False
            mbDoSignals = False
            mbDoAll = False
            mbTrain = False
            mdDateSignals = dDateSignals
            mbDisplayToDoListWhenDone = False
            ' The index counts only the tabs left after removal. In EOD mode the tabs are Actions,
            ' Strategies and Test Settings, so nTab = 3 or -1 falls back to 0. In RT mode the
            ' tabs are its own Actions, Strategies and Test Settings.
            tabMain.SelectedIndex = IIf(nTab < 0 Or nTab >= tabMain.TabCount, 0, nTab)
            Me.ShowDialog()
            ' ShowDialog returns only after Close, so these values come from the last action
            ' handler that ran. If an exception skips this block, the ByRef arguments keep the
            ' values the caller passed.
            bDownloadData = mbDownloadData
            bUpdateCOT = mbUpdateCOT
            bUpdatePortfolio = mbUpdatePortfolio
            bConfirmOrders = mbConfirmOrders
            bDoTests = mbDoTests
            bDoSignals = mbDoSignals
            bDoAll = mbDoAll
            bTrain = mbTrain
            dDateSignals = mdDateSignals
            bDisplayToDoListWhenDone = mbDisplayToDoListWhenDone
            bDirtySettings = mbDirtySettings
            Exit Sub
        Catch Exception As System.Exception When FilterNativeException(IntPtr.Zero, sMsg)
            LogError(Exception, Err.Number, Err.Description, Exception.StackTrace + ControlChars.NewLine + ControlChars.NewLine + "NATIVE EXCEPTION INFO/STACK:" + ControlChars.NewLine + sMsg, False)
        End Try
    End Sub

    Public Sub ShowRT(ByVal sProfilePath As String, ByVal sProfileName As String, ByVal nTab As Integer, ByVal oVote As CStrategyManager, ByVal sTitle As String, ByVal nNumBarsLoaded As Integer, ByVal sStatusLeft As String, ByVal sStatusRight As String, ByVal oTradePeriodPC As INSTradePeriodPC, ByRef bRunSignals As Boolean, ByRef bTrain As Boolean, ByRef bDirtySettings As Boolean)
        Dim sMsg As String = String.Empty

        Try

            Initialize(sProfilePath, sProfileName, oVote, oTradePeriodPC, nNumBarsLoaded, False)
            tabMain.TabPages.Remove(tabEODActions)
            ' A prior ShowEOD on this instance removes this tab. Add appends it, so it then sits
            ' after Test Settings rather than first.
            If Not (tabMain.TabPages.Contains(tabRTActions)) Then tabMain.TabPages.Add(tabRTActions)

            ' Only mbTrain is reset for RT; the EOD request flags are neither reset nor returned
            ' on this path.
            mbTrain = False
            ctlRTActions.Initialize(sTitle, sStatusLeft, sStatusRight, Trainable(), moVote.TrainingDate())
            tabMain.SelectedIndex = IIf(nTab < 0 Or nTab >= tabMain.TabCount, 0, nTab)
            Me.ShowDialog()
            bTrain = mbTrain
            ' This is True when any save found dirty settings or the Closing handler saw strategy
            ' voting changes.
            bRunSignals = mbRunSignals
            bDirtySettings = mbDirtySettings
            Exit Sub
        Catch Exception As System.Exception When FilterNativeException(IntPtr.Zero, sMsg)
            LogError(Exception, Err.Number, Err.Description, Exception.StackTrace + ControlChars.NewLine + ControlChars.NewLine + "NATIVE EXCEPTION INFO/STACK:" + ControlChars.NewLine + sMsg, False)
        End Try
    End Sub
    ''' <summary>
    ''' Whether the strategies or their voting changed while the list showed (ShowRT hands it back
    ''' as bRunSignals; ShowEOD's caller reads it here).
    ''' </summary>
    Public ReadOnly Property RunSignals() As Boolean
        Get
            Return mbRunSignals
        End Get
    End Property
    ''' <summary>
    ''' Both Show paths share this setup, so the strategy and test settings controls are
    ''' reinitialized on every display. bEOD tells the test settings control which mode it serves.
    ''' </summary>
    Private Sub Initialize(ByVal sProfilePath As String, ByVal sProfileName As String, ByVal oVote As CStrategyManager, ByVal oTradePeriodPC As INSTradePeriodPC, ByVal nNumBarsLoaded As Integer, ByVal bEOD As Boolean)
        moVote = oVote
        msProfilePath = sProfilePath
        msProfileName = sProfileName
        mbRunSignals = False
        mbDirtySettings = False
        ctlStrategySelector.Initialize(msProfilePath, msProfileName, moVote)
        ctlTestSettings.Initialize(moVote, oTradePeriodPC, nNumBarsLoaded, bEOD)
        ' Each Initialize call attaches the handler once, so a tab switch saves dirty settings only
        ' after both controls are initialized.
        RemoveHandler tabMain.SelectedIndexChanged, AddressOf tabMain_SelectedIndexChanged
        AddHandler tabMain.SelectedIndexChanged, AddressOf tabMain_SelectedIndexChanged
    End Sub
    ''' <summary>
    ''' Each child control takes its size from the label that holds its place on the form.
    ''' </summary>
    Protected Overloads Overrides Sub InitializeNSComponents()
        ctlEODActions.SetControlSize(lblctlEODActions)
        ctlRTActions.SetControlSize(lblctlRTActions)
        ctlStrategySelector.SetControlSize(lblctlStrategySelector)
        ctlTestSettings.SetControlSize(lblctlTestSettings)
    End Sub
    ''' <summary>
    ''' Every caption goes through TL, and both Actions tabs share one caption because only one of
    ''' them is present at a time.
    ''' </summary>
    Protected Overloads Overrides Sub TranslateForm()
        Me.Text = TL("Edit Strategy Settings")
        cmdOK.Text = TL("&OK")
        tabEODActions.Text = TL("Actions")
        tabRTActions.Text = TL("Actions")
        tabStrategies.Text = TL("Strategies")
        tabTestSettings.Text = TL("Test Settings")
        lblctlEODActions.Text = TL("lblctlEODActions")
        lblctlRTActions.Text = TL("lblctlRTActions")
        lblctlStrategySelector.Text = TL("lblctlStrategySelector")
        lblctlTestSettings.Text = TL("lblctlTestSettings")
    End Sub
    ''' <summary>
    ''' Training requires both that the strategy manager reports FixedWeights or Trainable and that
    ''' at least one ARM2 authorization holds. For example, FixedWeights with no ARM2 authorization
    ''' gives False. Or and And do not short-circuit, so all three security checks always run.
    ''' </summary>
    Private Function Trainable() As Boolean
        Dim eTrain As enuAITrain = moVote.Trainable
        Trainable = (eTrain = enuAITrain.FixedWeights Or eTrain = enuAITrain.Trainable) And ARM2Authorized()
    End Function
    Private Function ARM2Authorized() As Boolean
        ARM2Authorized = goSecurity.AuthorizedARM2Stocks() Or goSecurity.AuthorizedARM2Futures() Or goSecurity.AuthorizedARM2Funds()
    End Function
    ''' <summary>
    ''' The result is False only when the test settings fail to save. The strategy selector's save
    ''' result is not checked. mbRunSignals is set before either save, so a failed save still marks
    ''' signals to rerun. When called from cmdOK the tab handler is attached, so switching to Test
    ''' Settings here re-enters SaveSettings through it.
    ''' </summary>
    Private Function SaveSettings() As Boolean
        SaveSettings = True
        If ctlStrategySelector.Dirty Then
            mbRunSignals = True
            ctlStrategySelector.SaveSettings()
        End If
        If ctlTestSettings.Dirty Then
            mbDirtySettings = True
            mbRunSignals = True
            If Not ctlTestSettings.SaveSettings() Then
                tabMain.SelectedTab = tabTestSettings
                Return False
            End If
        End If
    End Function
#Region "Event Handlers"
    ''' <summary>
    ''' The dialog closes only if SaveSettings succeeds; otherwise it stays open on the Test
    ''' Settings tab and the request flags keep their current values.
    ''' </summary>
    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        Dim sMsg As String = String.Empty

        Try

            If SaveSettings() Then Me.Close()

        Catch Exception As System.Exception When FilterNativeException(IntPtr.Zero, sMsg)
            LogError(Exception, Err.Number, Err.Description, Exception.StackTrace + ControlChars.NewLine + ControlChars.NewLine + "NATIVE EXCEPTION INFO/STACK:" + ControlChars.NewLine + sMsg, True)
        End Try
    End Sub
    ''' <summary>
    ''' The handler detaches itself during the save, so the switch to Test Settings after a failed
    ''' save does not call it again. The save result is ignored here; the user simply lands on that
    ''' tab.
    ''' </summary>
    Private Sub tabMain_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim sMsg As String = String.Empty

        Try


            RemoveHandler tabMain.SelectedIndexChanged, AddressOf tabMain_SelectedIndexChanged
            SaveSettings()
            AddHandler tabMain.SelectedIndexChanged, AddressOf tabMain_SelectedIndexChanged

        Catch Exception As System.Exception When FilterNativeException(IntPtr.Zero, sMsg)
            LogError(Exception, Err.Number, Err.Description, Exception.StackTrace + ControlChars.NewLine + ControlChars.NewLine + "NATIVE EXCEPTION INFO/STACK:" + ControlChars.NewLine + sMsg, True)
        End Try
    End Sub
    ''' <summary>
    ''' Closing fires on every close path, including the action handlers' Me.Close calls, so
    ''' strategy voting changes count even without OK. Only OK and tab switches call SaveSettings;
    ''' the action handlers close directly.
    ''' </summary>
    Private Sub frmToDoList_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        Dim sMsg As String = String.Empty

        Try

            mbRunSignals = mbRunSignals Or ctlStrategySelector.StrategyVotingDirty

        Catch Exception As System.Exception When FilterNativeException(IntPtr.Zero, sMsg)
            LogError(Exception, Err.Number, Err.Description, Exception.StackTrace + ControlChars.NewLine + ControlChars.NewLine + "NATIVE EXCEPTION INFO/STACK:" + ControlChars.NewLine + sMsg, True)
        End Try
    End Sub
    ''' <summary>
    ''' RT training sets only mbTrain, which ShowRT returns as bTrain.
    ''' </summary>
    Private Sub ctlRTActions_Train() Handles ctlRTActions.Train
        mbTrain = True
        Me.Close()
    End Sub
    ''' <summary>
    ''' Analysis requests both tests and signals, and mbDoAll carries the analyze-all choice.
    ''' mbDisplayToDoListWhenDone is True so the caller can show the list again afterward.
    ''' </summary>
    Private Sub ctlEODActions_Analyze(ByVal bAnalyzeAll As Boolean) Handles ctlEODActions.Analyze
        mbDownloadData = False
        mbUpdateCOT = False
        mbUpdatePortfolio = False
        mbConfirmOrders = False
        mbDoTests = True
        mbDoSignals = True
        mbDoAll = bAnalyzeAll
        mbTrain = False
        mbDisplayToDoListWhenDone = True
        Me.Close()
    End Sub
    ''' <summary>
    ''' Of the single-action handlers, only this one and UpdatePortfolio leave
    ''' mbDisplayToDoListWhenDone False.
    ''' </summary>
    Private Sub ctlEODActions_ConfirmOrders() Handles ctlEODActions.ConfirmOrders
        mbDownloadData = False
        mbUpdateCOT = False
        mbUpdatePortfolio = False
        mbConfirmOrders = True
        mbDoTests = False
        mbDoSignals = False
        mbDoAll = False
        mbTrain = False
        mbDisplayToDoListWhenDone = False
        Me.Close()
    End Sub
    ''' <summary>
    ''' mbDoAll is shared: here it means download all, while in Analyze it means analyze all.
    ''' </summary>
    Private Sub ctlEODActions_DownloadData(ByVal bDownloadAll As Boolean) Handles ctlEODActions.DownloadData
        mbDownloadData = True
        mbUpdateCOT = False
        mbUpdatePortfolio = False
        mbConfirmOrders = False
        mbDoTests = False
        mbDoSignals = False
        mbDoAll = bDownloadAll
        mbTrain = False
        mbDisplayToDoListWhenDone = True
        Me.Close()
    End Sub
    ''' <summary>
    ''' All other requests are cleared, so the caller sees training as the only task, with the list
    ''' to be shown again afterward.
    ''' </summary>
    Private Sub ctlEODActions_Train() Handles ctlEODActions.Train
        mbDownloadData = False
        mbUpdateCOT = False
        mbUpdatePortfolio = False
        mbConfirmOrders = False
        mbDoTests = False
        mbDoSignals = False
        mbDoAll = False
        mbTrain = True
        mbDisplayToDoListWhenDone = True
        Me.Close()
    End Sub
    ''' <summary>
    ''' The caller's bAuthorizedForCOT and dCOTDate only go to the action control; this handler does
    ''' not check them.
    ''' </summary>
    Private Sub ctlEODActions_UpdateCOT() Handles ctlEODActions.UpdateCOT
        mbDownloadData = False
        mbUpdateCOT = True
        mbUpdatePortfolio = False
        mbConfirmOrders = False
        mbDoTests = False
        mbDoSignals = False
        mbDoAll = False
        mbTrain = False
        mbDisplayToDoListWhenDone = True
        Me.Close()
    End Sub
    Private Sub ctlEODActions_UpdatePortfolio() Handles ctlEODActions.UpdatePortfolio
        mbDownloadData = False
        mbUpdateCOT = False
        mbUpdatePortfolio = True
        mbConfirmOrders = False
        mbDoTests = False
        mbDoSignals = False
        mbDoAll = False
        mbTrain = False
        mbDisplayToDoListWhenDone = False
        Me.Close()
    End Sub
    ''' <summary>
    ''' This combines several tasks in one request, and bAnalyze drives both tests and signals. For
    ''' example, RunTasks(True, False, True, False, True) sets download, tests, signals and
    ''' portfolio, leaves training and DoAll False, and never requests COT or order confirmation.
    ''' </summary>
    Private Sub ctlEODActions_RunTasks(ByVal bDownloadData As Boolean, ByVal bTrain As Boolean, ByVal bAnalyze As Boolean, ByVal bDoAll As Boolean, ByVal bUpdatePortfolio As Boolean) Handles ctlEODActions.RunTasks
        mbDownloadData = bDownloadData
        mbUpdateCOT = False
        mbUpdatePortfolio = bUpdatePortfolio
        mbConfirmOrders = False
        mbDoTests = bAnalyze
        mbDoSignals = bAnalyze
        mbDoAll = bDoAll
        mbTrain = bTrain
        mbDisplayToDoListWhenDone = False
        Me.Close()
    End Sub
#End Region

End Class
