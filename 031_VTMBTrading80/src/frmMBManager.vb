''' <summary>
''' The MB Trading manager window: it is shown beside the program's main window, and its Save
''' Preferences button asks the client to have the desktop keep its preferences.
''' </summary>
Public Class frmMBManager
    Inherits Form

    Public Event OnSavePrefs()

    Private WithEvents cmdSavePrefs As New Button
    Private lblInfo As New Label

    Public Sub New()
        Text = TL("MB Trading Manager")
        ClientSize = New Drawing.Size(360, 120)
        ShowInTaskbar = False
        lblInfo.Text = TL("The MB Trading desktop manages your accounts, orders and positions.")
        lblInfo.SetBounds(12, 12, 336, 40)
        cmdSavePrefs.Text = TL("Save Preferences")
        cmdSavePrefs.SetBounds(12, 70, 140, 28)
        Controls.Add(lblInfo)
        Controls.Add(cmdSavePrefs)
    End Sub

    ''' <summary>
    ''' Shows the window at the main window's top left (when its details are given); the program
    ''' mode is shown in the caption.
    ''' </summary>
    Public Sub ShowManager(ByVal nMode As enuMode, ByVal oMainWindowDetails As IWindowInfo)
        Text = TL("MB Trading Manager") & " (" & nMode.ToString() & ")"
        If oMainWindowDetails IsNot Nothing Then
            StartPosition = FormStartPosition.Manual
            Location = New Drawing.Point(oMainWindowDetails.Left, oMainWindowDetails.Top)
        End If
        Show()
    End Sub

    Private Sub cmdSavePrefs_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdSavePrefs.Click
        RaiseEvent OnSavePrefs()
    End Sub

    ''' <summary>
    ''' Closing by the user only hides the window; the client closes it when it disconnects.
    ''' </summary>
    Protected Overrides Sub OnFormClosing(ByVal e As FormClosingEventArgs)
        If e.CloseReason = CloseReason.UserClosing Then
            e.Cancel = True
            Hide()
        End If
        MyBase.OnFormClosing(e)
    End Sub

End Class
