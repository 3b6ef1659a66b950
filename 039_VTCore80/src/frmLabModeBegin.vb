' Modal dialog that lets the caller choose between continuing and starting new. Call Initialize to
' set up the choice, show the form with ShowVB6, then read the outcome with GetValues.
Imports VTBase80

<Microsoft.VisualBasic.ComClass("8ABAD075-2111-42F7-8644-DA174AA3ECA3", "19273FD7-48B0-4101-AD76-55C81B63D942")> _
Public Class frmLabModeBegin


    <Obsolete("Only to be called from VB6")> _
    Public Sub ShowVB6()
        Dim sTrace As String = String.Empty

        Try
            Me.ShowDialog()
        Catch eX As Exception When FilterNativeException(IntPtr.Zero, sTrace)
            LogError(eX, Err.Number, Err.Description, eX.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sTrace, False)
        End Try
    End Sub


    Public Sub Initialize(ByVal bContinueEnabled As Boolean, ByVal sContinueText As String)
        Dim sTrace As String = String.Empty

        Try
            lblContinue.Text = sContinueText
            optContinue.Enabled = bContinueEnabled
            ' A disabled continue option forces optNew to be selected, so Initialize(False, text)
            ' leads GetValues to return bContinue = False.
            If bContinueEnabled Then
                optContinue.Checked = True
            Else
                optNew.Checked = True
            End If
        Catch eX As Exception When FilterNativeException(IntPtr.Zero, sTrace)
            LogError(eX, Err.Number, Err.Description, eX.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sTrace, False)
        End Try
    End Sub


    Public Sub GetValues(ByRef bCancel As Boolean, ByRef bContinue As Boolean)
        Dim sTrace As String = String.Empty

        Try
            ' bCancel is True only when the dialog closed with Cancel, so this reads meaningfully
            ' only after ShowDialog has returned.
            bCancel = Me.DialogResult = Windows.Forms.DialogResult.Cancel
            ' bContinue is set from the radio button even when bCancel is True.
            bContinue = optContinue.Checked
        Catch eX As Exception When FilterNativeException(IntPtr.Zero, sTrace)
            LogError(eX, Err.Number, Err.Description, eX.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sTrace, False)
        End Try
    End Sub


    Protected Overrides Sub TranslateForm()
        ' Captions go through TL; the ampersand in each button caption marks its keyboard access
        ' key.
        Me.Text = TL("Start Simulator")

        cmdOK.Text = TL("&OK")
        cmdCancel.Text = TL("&Cancel")
    End Sub
End Class
