Namespace Global.VTUtility80

    ''' <summary>
    ''' Form helpers the program calls as VTUtility80.CFormUtils; they stand here with the broker
    ''' dialogs.
    ''' </summary>
    Public Class CFormUtils

        Private Sub New()
        End Sub

        ''' <summary>
        ''' A message box that stays above every window, also when the program has no window in
        ''' front yet (as at startup).
        ''' </summary>
        Public Shared Function TopMostMessageBox(ByVal sMessage As String, ByVal sTitle As String, ByVal nButtons As MessageBoxButtons) As DialogResult
            Using oOwner As New Form
                oOwner.TopMost = True
                oOwner.ShowInTaskbar = False
                oOwner.StartPosition = FormStartPosition.CenterScreen
                oOwner.Size = New Size(1, 1)
                oOwner.Show()
                Return MessageBox.Show(oOwner, sMessage, sTitle, nButtons)
            End Using
        End Function

    End Class

End Namespace
