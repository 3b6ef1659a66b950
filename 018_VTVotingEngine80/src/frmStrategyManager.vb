' A dialog for the strategy manager's own settings, with a ranking control and a voting control in
' group boxes and two check boxes for reversing and reinforcing signals. SetValues fills the check
' boxes before the dialog is shown, and GetValues reads them back afterwards. Neither touches the
' ranking or voting control.
Option Strict Off
Option Explicit On

Imports VTBase80

''' <summary>
''' The settings of the strategy manager itself: how the strategies are ranked and voted, and
''' whether reversing signals exit and reinforcing signals count.
''' </summary>
Public Class frmStrategyManager
    Inherits VTBase80.frmBase

    ''' <summary>
    ''' Friend fields, so code in the same assembly can reach the controls' settings, which
    ''' SetValues and GetValues leave alone.
    ''' </summary>
    Friend ctlBlockSystemRanking1 As New ctlBlockSystemRanking
    Friend ctlBlockVoting1 As New ctlBlockVoting
    Friend WithEvents chkExitOnReversingSignals As New CheckBox
    Friend WithEvents chkUseReinforcingSignals As New CheckBox
    Friend WithEvents fraRanking As New GroupBox
    Friend WithEvents fraVoting As New GroupBox
    Friend WithEvents cmdOK As New Button
    Friend WithEvents cmdCancel As New Button

    Public Sub New()
        MyBase.New()
        FormBorderStyle = FormBorderStyle.FixedDialog
        MaximizeBox = False
        MinimizeBox = False
        StartPosition = FormStartPosition.CenterParent
        ClientSize = New Size(280, 300)
        fraRanking.SetBounds(8, 8, 264, 80)
        ' Placed at (6, 16) so the control sits below the group box's caption; the voting control
        ' is placed the same way.
        ctlBlockSystemRanking1.Location = New Point(6, 16)
        fraRanking.Controls.Add(ctlBlockSystemRanking1)
        fraVoting.SetBounds(8, 92, 264, 106)
        ctlBlockVoting1.Location = New Point(6, 16)
        fraVoting.Controls.Add(ctlBlockVoting1)
        chkExitOnReversingSignals.SetBounds(12, 204, 260, 20)
        chkUseReinforcingSignals.SetBounds(12, 228, 260, 20)
        cmdOK.SetBounds(110, 264, 75, 25)
        ' With these results the buttons close the dialog without click handlers, and Enter and
        ' Esc map to them through AcceptButton and CancelButton.
        cmdOK.DialogResult = DialogResult.OK
        cmdCancel.SetBounds(194, 264, 75, 25)
        cmdCancel.DialogResult = DialogResult.Cancel
        AcceptButton = cmdOK
        CancelButton = cmdCancel
        Controls.AddRange(New Control() {fraRanking, fraVoting, chkExitOnReversingSignals, chkUseReinforcingSignals, cmdOK, cmdCancel})
    End Sub

    Protected Overrides Sub TranslateForm()
        Text = TL("Strategy Manager")
        fraRanking.Text = TL("Ranking")
        fraVoting.Text = TL("Voting")
        chkExitOnReversingSignals.Text = TL("Exit on reversing signals")
        chkUseReinforcingSignals.Text = TL("Use reinforcing signals")
        cmdOK.Text = TL("OK")
        cmdCancel.Text = TL("Cancel")
    End Sub

    ''' <summary>
    ''' Call before ShowDialog so the boxes start from the current settings.
    ''' </summary>
    Public Sub SetValues(ByVal bExitOnReversingSignals As Boolean, ByVal bUseReinforcingSignals As Boolean)
        chkExitOnReversingSignals.Checked = bExitOnReversingSignals
        chkUseReinforcingSignals.Checked = bUseReinforcingSignals
    End Sub

    ''' <summary>
    ''' Returns the boxes' state whichever button closed the dialog, so check for OK before using
    ''' it.
    ''' </summary>
    Public Sub GetValues(ByRef bExitOnReversingSignals As Boolean, ByRef bUseReinforcingSignals As Boolean)
        bExitOnReversingSignals = chkExitOnReversingSignals.Checked
        bUseReinforcingSignals = chkUseReinforcingSignals.Checked
    End Sub

End Class
