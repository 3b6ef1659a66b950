Option Strict Off
Option Explicit On

''' <summary>A message the data service's administrators send at logon, shown until OK.</summary>
Friend Class frmAdminMessage
    Inherits VTBase80.frmBase

    Private ReadOnly txtMessage As New TextBox With {.Multiline = True, .ReadOnly = True, .ScrollBars = ScrollBars.Vertical, .Left = 12, .Top = 12, .Width = 400, .Height = 200}
    Private ReadOnly cmdOK As New Button With {.Left = 337, .Top = 222, .Width = 75, .DialogResult = DialogResult.OK}

    Public Sub New()
        FormBorderStyle = FormBorderStyle.FixedDialog
        MaximizeBox = False
        MinimizeBox = False
        ClientSize = New Size(424, 257)
        cmdOK.Text = TL("OK")
        AcceptButton = cmdOK
        Controls.AddRange(New Control() {txtMessage, cmdOK})
    End Sub

    ''' <summary>Shows the message (modal); under automated testing it is only logged.</summary>
    Public Sub DisplayMessage(ByVal sTitle As String, ByVal sText As String)
        Text = sTitle
        txtMessage.Text = sText
        If goGlobals IsNot Nothing AndAlso goGlobals.AutoTesting Then
            Log("[Admin message] {0}: {1}", sTitle, sText)
            Exit Sub
        End If
        ShowDialog()
    End Sub

End Class
