''' <summary>
''' Closing a position by hand: when and at what price it was closed.
''' </summary>
Public Class frmClosePosition
    Inherits Form

    Private lblSymbol As New Label
    Private lblQuantity As New Label
    Private dtpExitDate As New DateTimePicker
    Private txtExitPrice As New TextBox

    Public Sub New()
        dtpExitDate.Format = DateTimePickerFormat.Custom
        dtpExitDate.CustomFormat = "yyyy-MM-dd HH:mm"
        AddField(Me, 0, TL("Symbol:"), lblSymbol)
        AddField(Me, 1, TL("Quantity:"), lblQuantity)
        AddField(Me, 2, TL("Exit date:"), dtpExitDate)
        AddField(Me, 3, TL("Exit price:"), txtExitPrice)
        MakeDialog(Me, TL("Close Position"), 4)
    End Sub

    ''' <summary>
    ''' Proposes dNow and the position's last price.
    ''' </summary>
    Public Sub Initialize(ByVal oPosition As IPosition, ByVal dNow As Date)
        lblSymbol.Text = oPosition.Symbol
        lblQuantity.Text = oPosition.AggregateQuantity.ToString()
        dtpExitDate.Value = dNow
        txtExitPrice.Text = oPosition.LastPrice.ToString()
    End Sub

    Public Sub GetValues(ByVal oPosition As IPosition)
        oPosition.ExitDate = dtpExitDate.Value
        oPosition.ExitPrice = NumberOf(txtExitPrice, oPosition.LastPrice)
    End Sub

End Class
