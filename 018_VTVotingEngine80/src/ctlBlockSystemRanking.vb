' Two fields for a ranking block's order method and number of best systems. SetValues fills them
' and enables or locks the whole control, and GetValues reads them back.
Option Strict Off
Option Explicit On

Imports VTBase80

''' <summary>
''' The ranking block's settings on the strategy manager's form: what the systems are ranked by
''' and how many of the best take part in the vote (0 for all).
''' </summary>
Public Class ctlBlockSystemRanking
    Inherits System.Windows.Forms.UserControl

    Friend WithEvents cboOrder As New ComboBox
    Friend WithEvents nudNumSystems As New NumericUpDown
    Private lblOrder As New Label
    Private lblNumSystems As New Label

    Public Sub New()
        lblOrder.Text = TL("Rank by:")
        lblOrder.SetBounds(4, 6, 90, 20)
        cboOrder.DropDownStyle = ComboBoxStyle.DropDownList
        ' Item order must follow enuOrderMethod, since SetValues selects by the enum's number and
        ' GetValues casts the index back.
        cboOrder.Items.AddRange(New Object() {TL("Top score"), TL("APR"), TL("Hit rate")})
        cboOrder.SetBounds(96, 4, 150, 21)
        lblNumSystems.Text = TL("Best systems:")
        lblNumSystems.SetBounds(4, 34, 90, 20)
        nudNumSystems.SetBounds(96, 32, 60, 20)
        nudNumSystems.Maximum = 1000
        Controls.AddRange(New Control() {lblOrder, cboOrder, lblNumSystems, nudNumSystems})
        Size = New Size(250, 58)
    End Sub

    Public Sub SetValues(ByVal nOrder As CBlockSystemRanking.enuOrderMethod, ByVal nNumSystems As Integer, ByVal bEnabled As Boolean)
        ' nOrder must lie in 0 to 2; any other number makes SelectedIndex throw.
        cboOrder.SelectedIndex = CInt(nOrder)
        ' Clamped to 0 to 1000, so a count of 5000 shows and returns as 1000.
        nudNumSystems.Value = Math.Max(0, Math.Min(nNumSystems, CInt(nudNumSystems.Maximum)))
        Enabled = bEnabled
    End Sub

    Public Sub GetValues(ByRef nOrder As CBlockSystemRanking.enuOrderMethod, ByRef nNumSystems As Integer)
        ' With nothing selected the index is -1, which becomes the first method.
        nOrder = CType(Math.Max(0, cboOrder.SelectedIndex), CBlockSystemRanking.enuOrderMethod)
        nNumSystems = CInt(nudNumSystems.Value)
    End Sub

End Class
