' A progress window that a caller drives by first calling Initialize with a title and an optional
' abort callback, then the status and progress setters, each of which repaints a visible window at
' once so the new text and bars show without waiting for the message loop. Cancel either records
' the cancellation and calls the callback with False or, once the auto-close timer is on, closes
' the window. Closing the window any other way calls the callback with True, unless Terminate or
' an earlier cancel came first. Terminate disposes the form, so an instance serves one run.
Option Strict Off
Option Explicit On

''' <summary>
''' The progress window of the data updates: a status line and a minor one, the progress of the
''' file and of the whole update, and Cancel, which calls the owner's abort procedure. With the
''' auto-close timer on, it closes itself a few seconds after the last message.
''' </summary>
Friend Class frmBatchDownload
    Inherits VTBase80.frmBase

    ''' <summary>
    ''' The Boolean tells the callback whether the abort came from the window being closed (True) or
    ''' from the Cancel button (False).
    ''' </summary>
    Friend Delegate Sub DelegateAbort(ByVal bFormClosed As Boolean)

    Private ReadOnly lblStatus As New Label With {.Left = 12, .Top = 12, .Width = 380, .Height = 20}
    Private ReadOnly lblStatusMinor As New Label With {.Left = 12, .Top = 34, .Width = 380, .Height = 20}
    Private ReadOnly prgFile As New ProgressBar With {.Left = 12, .Top = 60, .Width = 380, .Height = 16, .Maximum = 100}
    Private ReadOnly prgOverall As New ProgressBar With {.Left = 12, .Top = 84, .Width = 380, .Height = 16, .Maximum = 100}
    Private WithEvents cmdCancel As New Button With {.Left = 317, .Top = 110, .Width = 75}
    Private WithEvents tmrAutoClose As New Timer With {.Interval = 5000}

    Private moAbort As DelegateAbort
    ''' <summary>
    ''' Set by the Cancel button or by an unrequested close; it keeps the abort callback from being
    ''' called twice.
    ''' </summary>
    Private mbCancelled As Boolean
    ''' <summary>
    ''' Set by Terminate before it closes the window, so OnFormClosing treats that close as normal
    ''' rather than as an abort.
    ''' </summary>
    Private mbTerminated As Boolean

    Public Sub New()
        Text = "OmniData"
        FormBorderStyle = FormBorderStyle.FixedDialog
        MaximizeBox = False
        MinimizeBox = False
        ShowInTaskbar = False
        ClientSize = New Size(404, 145)
        cmdCancel.Text = TL("Cancel")
        Controls.AddRange(New Control() {lblStatus, lblStatusMinor, prgFile, prgOverall, cmdCancel})
    End Sub

    ''' <summary>True in a silent update (no window shown).</summary>
    Public Property Silent() As Boolean

    ''' <summary>
    ''' With no callback, Cancel only sets Cancelled, which the caller must poll.
    ''' </summary>
    Public Sub Initialize(ByVal sTitle As String, Optional ByVal oAbort As DelegateAbort = Nothing)
        Text = sTitle
        moAbort = oAbort
    End Sub

    Public ReadOnly Property Cancelled() As Boolean
        Get
            Return mbCancelled
        End Get
    End Property

    Public Property ProgressFileEnabled() As Boolean
        Get
            Return prgFile.Visible
        End Get
        Set(ByVal Value As Boolean)
            prgFile.Visible = Value
        End Set
    End Property

    Public ReadOnly Property ProgressOverall() As Integer
        Get
            Return prgOverall.Value
        End Get
    End Property

    Public Sub SetCancelable(ByVal bCancelable As Boolean)
        cmdCancel.Enabled = bCancelable
    End Sub

    Public Sub SetCancelVisible(ByVal bVisible As Boolean)
        cmdCancel.Visible = bVisible
    End Sub

    Public Sub SetStatusMessage(ByVal sMessage As String)
        lblStatus.Text = sMessage
        ' Setting the main status clears the minor line, so a minor message always belongs to the
        ' status shown above it.
        lblStatusMinor.Text = ""
        Pump()
    End Sub

    Public Sub SetStatusMessageMinor(ByVal sMessage As String)
        lblStatusMinor.Text = sMessage
        Pump()
    End Sub

    Public Sub SetProgressFile(ByVal nProgress As Integer)
        ' ProgressBar.Value throws outside its range, so the value is clamped to 0 to 100: 130
        ' shows as 100 and -5 as 0.
        prgFile.Value = Math.Max(0, Math.Min(100, nProgress))
        Pump()
    End Sub

    Public Sub SetProgressOverall(ByVal nProgress As Integer)
        prgOverall.Value = Math.Max(0, Math.Min(100, nProgress))
        Pump()
    End Sub

    ''' <summary>With bEnable the window closes itself five seconds from now (Cancel becomes Close).</summary>
    Public Sub EnableAutoCloseTimer(ByVal bEnable As Boolean)
        cmdCancel.Text = If(bEnable, TL("Close"), TL("Cancel"))
        ' Re-enabled because SetCancelable(False) or an earlier Cancel click may have disabled the
        ' button, which now has to work as Close.
        cmdCancel.Enabled = True
        tmrAutoClose.Enabled = bEnable
    End Sub

    ''' <summary>Closes and disposes the window.</summary>
    Public Sub Terminate()
        mbTerminated = True
        ' Stopped before Dispose so a pending tick cannot call Terminate on a disposed form.
        tmrAutoClose.Enabled = False
        Close()
        Dispose()
    End Sub

    Private Sub Pump()
        ' A hidden window skips the repaint.
        If Visible Then Refresh()
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdCancel.Click
        ' While auto-close runs the button reads Close, so a click ends the window without
        ' reporting an abort.
        If tmrAutoClose.Enabled Then
            Terminate()
            Exit Sub
        End If
        mbCancelled = True
        ' Disabled so a second click cannot call the abort callback again.
        cmdCancel.Enabled = False
        If moAbort IsNot Nothing Then moAbort(False)
    End Sub

    Private Sub tmrAutoClose_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles tmrAutoClose.Tick
        Terminate()
    End Sub

    Protected Overrides Sub OnFormClosing(ByVal e As FormClosingEventArgs)
        ' Covers the title-bar close and any other close not made by Terminate; mbCancelled is set
        ' before the callback so it runs at most once.
        If Not mbTerminated AndAlso Not mbCancelled AndAlso moAbort IsNot Nothing Then
            mbCancelled = True
            moAbort(True)
        End If
        MyBase.OnFormClosing(e)
    End Sub

End Class
