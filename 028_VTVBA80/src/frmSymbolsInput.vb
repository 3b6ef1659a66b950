''' <summary>
''' Asks the user for a symbol (the scans' anchor symbol, for one): a text box that starts with
''' the symbol given, OK and Cancel.
''' </summary>
Public Class frmSymbolsInput
    Inherits Form

    Private ReadOnly txtSymbol As New TextBox With {.Left = 12, .Top = 30, .Width = 220, .CharacterCasing = CharacterCasing.Upper}

    Public Sub New(ByVal sStartSymbol As String)
        Dim lblSymbol As New Label With {.Text = TL("Symbol:"), .Left = 12, .Top = 10, .Width = 220}
        Dim cmdOK As New Button With {.Text = TL("OK"), .DialogResult = DialogResult.OK, .Left = 76, .Top = 62, .Width = 75}
        Dim cmdCancel As New Button With {.Text = TL("Cancel"), .DialogResult = DialogResult.Cancel, .Left = 157, .Top = 62, .Width = 75}
        Text = TL("Symbol")
        FormBorderStyle = FormBorderStyle.FixedDialog
        MaximizeBox = False
        MinimizeBox = False
        StartPosition = FormStartPosition.CenterParent
        ClientSize = New Size(244, 97)
        txtSymbol.Text = If(sStartSymbol, "")
        Controls.AddRange(New Control() {lblSymbol, txtSymbol, cmdOK, cmdCancel})
        AcceptButton = cmdOK
        CancelButton = cmdCancel
    End Sub

    ''' <summary>The symbol the user typed.</summary>
    Public ReadOnly Property Symbol() As String
        Get
            Return txtSymbol.Text.Trim
        End Get
    End Property

End Class
