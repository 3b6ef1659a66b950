' Tests frmGAReset with a WinForms timer that runs inside ShowDialog's modal loop and plays the
' user. While no other visible form is open, it presses OK. When the confirmation box shows, it
' presses the next answer from the list. The answers run No then Yes, so OK is pressed twice and
' only the second closes the dialog.
Imports VTGeneticAlgorithmSolver80

Public Class GAResetDialogTests
    ''' The user ticks "Delete Knowledge Bases", presses OK and answers the confirmation: No keeps
    ''' the dialog open, Yes closes it with OK and the choice is handed back.
    <Fact>
    Public Sub ResetAsksForConfirmationAndReturnsTheChoice()
        Dim oForm As New frmGAReset
        ' With these arguments the samples box is disabled, as the next assertion checks.
        oForm.Initialize(True, False)
        Dim chkKBs As CheckBox = CType(oForm.Controls("chkResetKBs"), CheckBox)
        Assert.False(CType(oForm.Controls("chkResetSamples"), CheckBox).Enabled)
        chkKBs.Checked = True

        Dim asAnswers() As String = {"No", "Yes"}
        Dim nAsked As Integer
        Dim sQuestion As String = ""
        Dim oTimer As New Timer With {.Interval = 200}
        AddHandler oTimer.Tick,
            Sub()
                ' Any visible form other than oForm is taken to be the confirmation box.
                Dim oBox As Form = Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(f) f IsNot oForm AndAlso f.Visible)
                If oBox Is Nothing Then
                    ' BeginInvoke posts the click so Tick returns before OK's handler opens its
                    ' modal box; once both answers are used, OK is no longer pressed.
                    If oForm.Visible And nAsked < asAnswers.Length Then oForm.BeginInvoke(New MethodInvoker(AddressOf oForm.cmdOK.PerformClick))
                Else
                    sQuestion = String.Join(" ", oBox.Controls.Cast(Of Control)().Select(Function(c) c.Text))
                    ' Access-key ampersands are stripped so "&Yes" matches "Yes".
                    Dim oAnswer As Button = oBox.Controls.OfType(Of Button)().First(Function(b) b.Text.Replace("&", "") = asAnswers(nAsked))
                    nAsked += 1
                    oAnswer.PerformClick()
                End If
            End Sub
        oTimer.Start()
        Dim nResult As DialogResult = oForm.ShowDialog()
        oTimer.Stop()

        Assert.Equal(DialogResult.OK, nResult)
        Assert.Equal(2, nAsked)
        Dim bDeleteKBs, bDeleteSamples As Boolean
        oForm.GetValues(bDeleteKBs, bDeleteSamples)
        Assert.True(bDeleteKBs)
        Assert.False(bDeleteSamples)
        oForm.Dispose()
    End Sub
End Class
