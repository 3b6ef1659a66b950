' Shows a modal, always-on-top prompt that offers to run an updater for a given release, and
' reports the choice back through a return value and a ByRef day count. UpdateRelease sets up the
' text and defaults, then blocks in ShowDialog. While the dialog is open, the button handlers
' record the user's choice in the two fields, and UpdateRelease reads those fields after the
' dialog closes.
Option Strict Off
Option Explicit On

Imports VTUtility80.CUtility
Imports VCheck.modLocalize
Imports VTBase80.modOTError
Imports System.Runtime.InteropServices

<ComClass(frmUpdateReleaseClassID, frmUpdateReleaseInterfaceID)> _
Public Class frmUpdateRelease
    Inherits VTBase80.frmBase

    ''' <summary>
    ''' cmdUpdate_Click sets this to True, and UpdateRelease resets it to False before each display.
    ''' </summary>
    Private mbUpdateNow As Boolean
    ''' <summary>
    ''' This is never reset between calls. If the dialog closes without cmdRemindMeLater being
    ''' clicked, the index from an earlier call (0 on the first call) is used.
    ''' </summary>
    Private mnListIndex As Integer

    Public Function UpdateRelease(sRelease As String, bPreRelease As Boolean, ByRef nNumDays As Integer) As Boolean

        Dim sMsg As String = String.Empty

        Try

            Text = TL("Update to %1?", sRelease)
            lblReleaseInfo.Text = TL("A new %1 is available. " & vbCrLf & "Would you like to run the updater to get '%2'?", IIf(bPreRelease, "pre-release", "release"), sRelease)

            mbUpdateNow = False
            ' Index 1 is preselected, so clicking the remind button without changing the selection
            ' gives 7 days.
            cmbRemindMeLater.SelectedIndex = 1

            MakeWindowStayOnTop(Me.Handle, True)
            ' ShowDialog blocks until the form closes, so the fields read below already hold what
            ' the click handlers stored.
            ShowDialog()
            UpdateRelease = mbUpdateNow
            ' For an index outside 0 to 3, such as -1, nNumDays keeps whatever value the caller
            ' passed in. For example, index 2 sets it to 14.
            Select Case mnListIndex
                Case 0 '"next time"
                    nNumDays = 0
                Case 1 '"in 1 week"
                    '--- set to 7 days from today
                    nNumDays = 7
                Case 2 '"in 2 weeks"
                    nNumDays = 14
                Case 3 '"in 1 month"
                    nNumDays = 30
            End Select

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sMsg)

            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & _
                     "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sMsg, False)

        End Try

    End Function

    Private Sub cmdUpdate_Click(sender As System.Object, e As System.EventArgs) Handles cmdUpdate.Click

        Dim sMsg As String = String.Empty

        Try

            mbUpdateNow = True
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sMsg)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & _
                     "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sMsg, True)
        End Try

    End Sub

    Private Sub cmdRemindMeLater_Click(sender As System.Object, e As System.EventArgs) Handles cmdRemindMeLater.Click

        Dim sMsg As String = String.Empty

        Try

            ' The combo box selection is copied into this field, so UpdateRelease can still read
            ' it after the dialog has closed.
            mnListIndex = cmbRemindMeLater.SelectedIndex

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sMsg)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & _
                     "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sMsg, True)
        End Try

    End Sub

    Protected Overrides Sub TranslateForm()

    End Sub

End Class
