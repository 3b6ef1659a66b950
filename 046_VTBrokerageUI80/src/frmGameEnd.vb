''' <summary>
''' The results of a finished game: the symbol played, starting and ending cash, the gain and the
''' share of winning trades.
''' </summary>
Public Class frmGameEnd
    Inherits Form

    Private lblSymbol As New Label
    Private lblStart As New Label
    Private lblEnd As New Label
    Private lblGain As New Label
    Private lblWins As New Label
    Private WithEvents cmdClose As New Button

    Public Sub New()
        AddField(Me, 0, TL("Symbol:"), lblSymbol)
        AddField(Me, 1, TL("Starting balance:"), lblStart)
        AddField(Me, 2, TL("Cash at end:"), lblEnd)
        AddField(Me, 3, TL("Gain:"), lblGain)
        AddField(Me, 4, TL("Winning trades:"), lblWins)
        cmdClose.Text = TL("Close")
        cmdClose.SetBounds(255, 150, 80, 26)
        Controls.Add(cmdClose)
        ClientSize = New Size(30 + LABEL_WIDTH + FIELD_WIDTH, 186)
        Text = TL("Game Results")
        FormBorderStyle = FormBorderStyle.FixedDialog
        StartPosition = FormStartPosition.CenterScreen
    End Sub

    ''' <summary>
    ''' Fills in the results and shows them.
    ''' </summary>
    Public Sub ShowResults(ByVal sSymbol As String, ByVal dStartBalance As Double, ByVal dCashAtEnd As Double, ByVal dCashGain As Double, ByVal fWinPercent As Single)
        lblSymbol.Text = sSymbol
        lblStart.Text = dStartBalance.ToString("N2")
        lblEnd.Text = dCashAtEnd.ToString("N2")
        lblGain.Text = dCashGain.ToString("N2")
        lblWins.Text = fWinPercent.ToString("0") & "%"
        Show()
    End Sub

    Private Sub cmdClose_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdClose.Click
        Close()
    End Sub

End Class
