' Three fields for a voting block's vote method, tolerance in bars and ignore-reinforced flag.
' SetValues fills them, hides the tolerance and the checkbox when asked, and enables or locks the
' whole control. GetValues reads all three back.
Option Strict Off
Option Explicit On

Imports VTBase80

''' <summary>
''' The voting block's settings on the strategy manager's form: the vote method, the tolerance in
''' bars and whether reinforcing signals are ignored.
''' </summary>
Public Class ctlBlockVoting
    Inherits System.Windows.Forms.UserControl

    Friend WithEvents cboMethod As New ComboBox
    Friend WithEvents nudTolerance As New NumericUpDown
    Friend WithEvents chkIgnoreReinforced As New CheckBox
    Private lblMethod As New Label
    Private lblTolerance As New Label

    Public Sub New()
        lblMethod.Text = TL("Vote:")
        lblMethod.SetBounds(4, 6, 90, 20)
        cboMethod.DropDownStyle = ComboBoxStyle.DropDownList
        ' Item order must follow enuVoteMethod: SetValues selects by the enum's number and
        ' GetValues casts the index back.
        cboMethod.Items.AddRange(New Object() {TL("Best ranked"), TL("Majority"), TL("Consensus")})
        cboMethod.SetBounds(96, 4, 150, 21)
        lblTolerance.Text = TL("Tolerance (bars):")
        lblTolerance.SetBounds(4, 34, 90, 20)
        nudTolerance.SetBounds(96, 32, 60, 20)
        nudTolerance.Maximum = 1000
        chkIgnoreReinforced.Text = TL("Ignore reinforcing signals")
        chkIgnoreReinforced.SetBounds(4, 60, 240, 20)
        Controls.AddRange(New Control() {lblMethod, cboMethod, lblTolerance, nudTolerance, chkIgnoreReinforced})
        Size = New Size(250, 84)
    End Sub

    Public Sub SetValues(ByVal nMethod As CBlockVoting.enuVoteMethod, ByVal nTolerance As Integer, ByVal bIgnoreReinforced As Boolean, ByVal bEnabled As Boolean, ByVal bShowTolerance As Boolean, ByVal bShowReinforced As Boolean)
        ' nMethod must lie in 0 to 2; any other number makes SelectedIndex throw.
        cboMethod.SelectedIndex = CInt(nMethod)
        ' Clamped to 0 to 1000, so a tolerance of -3 shows as 0.
        nudTolerance.Value = Math.Max(0, Math.Min(nTolerance, CInt(nudTolerance.Maximum)))
        chkIgnoreReinforced.Checked = bIgnoreReinforced
        ' Hidden fields keep their values, and GetValues still returns them.
        lblTolerance.Visible = bShowTolerance
        nudTolerance.Visible = bShowTolerance
        chkIgnoreReinforced.Visible = bShowReinforced
        Enabled = bEnabled
    End Sub

    Public Sub GetValues(ByRef nMethod As CBlockVoting.enuVoteMethod, ByRef nTolerance As Integer, ByRef bIgnoreReinforced As Boolean)
        ' With nothing selected the index is -1, which becomes the first method.
        nMethod = CType(Math.Max(0, cboMethod.SelectedIndex), CBlockVoting.enuVoteMethod)
        nTolerance = CInt(nudTolerance.Value)
        bIgnoreReinforced = chkIgnoreReinforced.Checked
    End Sub

End Class
