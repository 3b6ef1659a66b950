''' <summary>
''' The new-messages notice that CWebComm.CheckForNewMessages shows: a small window at the
''' bottom right corner of the main window with the number of new messages of each kind and a
''' link to the message center page of the customer.
''' </summary>
Public Class frmMessageNotify
    Inherits System.Windows.Forms.Form

    Private WithEvents lnkMessages As System.Windows.Forms.LinkLabel
    Private WithEvents cmdClose As System.Windows.Forms.Button
    Private lblMessages As System.Windows.Forms.Label
    Private msURL As String = String.Empty

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub InitializeComponent()
        Me.lblMessages = New System.Windows.Forms.Label
        Me.lnkMessages = New System.Windows.Forms.LinkLabel
        Me.cmdClose = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'lblMessages
        '
        Me.lblMessages.Location = New System.Drawing.Point(12, 9)
        Me.lblMessages.Name = "lblMessages"
        Me.lblMessages.Size = New System.Drawing.Size(236, 84)
        '
        'lnkMessages
        '
        Me.lnkMessages.Location = New System.Drawing.Point(12, 100)
        Me.lnkMessages.Name = "lnkMessages"
        Me.lnkMessages.Size = New System.Drawing.Size(150, 20)
        Me.lnkMessages.Text = TL("Read your messages")
        '
        'cmdClose
        '
        Me.cmdClose.Location = New System.Drawing.Point(173, 96)
        Me.cmdClose.Name = "cmdClose"
        Me.cmdClose.Size = New System.Drawing.Size(75, 24)
        Me.cmdClose.Text = TL("Close")
        '
        'frmMessageNotify
        '
        Me.CancelButton = Me.cmdClose
        Me.ClientSize = New System.Drawing.Size(260, 130)
        Me.Controls.Add(Me.lblMessages)
        Me.Controls.Add(Me.lnkMessages)
        Me.Controls.Add(Me.cmdClose)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Name = "frmMessageNotify"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = TL("New Messages")
        Me.TopMost = True
        Me.ResumeLayout(False)
    End Sub

    ''' <summary>
    ''' Shows the notice with its bottom right corner at (nRight, nBottom), listing the kinds
    ''' that have new messages; the link opens sURL.
    ''' </summary>
    Public Sub ShowNotification(ByVal nBottom As Integer, ByVal nRight As Integer, ByVal nSubscription As Integer, ByVal nAdministrative As Integer, ByVal nEducation As Integer, ByVal nOffers As Integer, ByVal sURL As String)
        Dim sText As String = TL("You have new messages:")

        If nSubscription > 0 Then sText &= vbCrLf & TL("Subscriptions: %1", CStr(nSubscription))
        If nAdministrative > 0 Then sText &= vbCrLf & TL("Administrative: %1", CStr(nAdministrative))
        If nEducation > 0 Then sText &= vbCrLf & TL("Education: %1", CStr(nEducation))
        If nOffers > 0 Then sText &= vbCrLf & TL("Offers: %1", CStr(nOffers))
        lblMessages.Text = sText
        msURL = sURL

        Me.Location = New System.Drawing.Point(nRight - Me.Width, nBottom - Me.Height)
        Me.Show()
    End Sub

    Private Sub lnkMessages_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lnkMessages.LinkClicked
        Process.Start(msURL)
        Me.Close()
    End Sub

    Private Sub cmdClose_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdClose.Click
        Me.Close()
    End Sub

End Class
