''' <summary>
''' A cash transaction of a paper account (deposit, withdrawal, fee): its date, type, amount and
''' memo. The opening transaction is always a deposit.
''' </summary>
Public Class frmCash
    Inherits Form

    Private dtpDate As New DateTimePicker
    ''' <summary>
    ''' The list holds every value of the transaction-type enum in drop-down-list style, so only
    ''' those values can be chosen; Initialize selects them by enum value.
    ''' </summary>
    Private cboType As ComboBox = EnumCombo([Enum].GetValues(GetType(IAccount.enuTransactionType)))
    Private txtAmount As New TextBox
    Private txtMemo As New TextBox
    Private lblCash As New Label

    Public Sub New()
        AddField(Me, 0, TL("Date:"), dtpDate)
        AddField(Me, 1, TL("Type:"), cboType)
        AddField(Me, 2, TL("Amount:"), txtAmount)
        AddField(Me, 3, TL("Memo:"), txtMemo)
        AddField(Me, 4, TL("Current cash:"), lblCash)
        MakeDialog(Me, TL("Cash Transaction"), 5)
    End Sub

    ''' <summary>
    ''' Shows tTrans (bEdit) or a new transaction on dDefaultDate.
    ''' </summary>
    Public Sub Initialize(ByVal tTrans As IAccount.TypeAccountTransaction, ByVal dCurrentCash As Double, ByVal bEdit As Boolean, ByVal bOpenTrans As Boolean, ByVal dDefaultDate As Date)
        ' The current cash is shown for reference only; GetValues never reads it back.
        lblCash.Text = dCurrentCash.ToString("N2")
        If bEdit Then
            ' Assigning a date earlier than the picker's MinDate to Value throws, so an unset or
            ' too-old stored date falls back to dDefaultDate.
            dtpDate.Value = If(tTrans.dTransDate < dtpDate.MinDate, dDefaultDate, tTrans.dTransDate)
            cboType.SelectedItem = tTrans.nTransType
            txtAmount.Text = tTrans.dAmount.ToString()
            txtMemo.Text = tTrans.sMemo
        Else
            dtpDate.Value = dDefaultDate
            cboType.SelectedItem = IAccount.enuTransactionType.enuDeposit
        End If
        ' An opening transaction is forced to a deposit even when editing, and the type is locked
        ' so the user cannot change it.
        If bOpenTrans Then
            cboType.SelectedItem = IAccount.enuTransactionType.enuDeposit
            cboType.Enabled = False
        End If
        ' If the stored type matched no item, the selection stays empty, so the first value is
        ' chosen; GetValues can then always cast a selected item.
        If cboType.SelectedIndex < 0 Then cboType.SelectedIndex = 0
    End Sub

    ''' <summary>
    ''' tTrans is passed ByRef so the assignments reach the caller's variable; its other fields keep
    ''' their values.
    ''' </summary>
    Public Sub GetValues(ByRef tTrans As IAccount.TypeAccountTransaction)
        tTrans.dTransDate = dtpDate.Value
        tTrans.nTransType = CType(cboType.SelectedItem, IAccount.enuTransactionType)
        ' Text that does not parse as a number becomes 0; for example, "abc" stores an amount of
        ' 0.
        tTrans.dAmount = NumberOf(txtAmount, 0)
        tTrans.sMemo = txtMemo.Text
    End Sub

End Class
