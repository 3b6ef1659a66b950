''' Works the program's windows as a user does: finds their fields by label, buttons by caption,
''' and fills a dialog when it shows.
Public Class CWindow

    Public Shared Function Find(Of TControl As Control)(ByVal oParent As Control, ByVal sText As String) As TControl
        For Each oControl As Control In oParent.Controls
            If TypeOf oControl Is TControl AndAlso (sText Is Nothing OrElse oControl.Text = sText) Then Return CType(oControl, TControl)
            Dim oFound As TControl = Find(Of TControl)(oControl, sText)
            If oFound IsNot Nothing Then Return oFound
        Next
        Return Nothing
    End Function

    Public Shared Function FieldAfter(ByVal oParent As Control, ByVal sLabel As String) As Control
        Dim oLabel As Label = Find(Of Label)(oParent, sLabel)
        Return oLabel.Parent.Controls(oLabel.Parent.Controls.IndexOf(oLabel) + 1)
    End Function

    ''' The open window of that type (the one opened last: a dialog over its window).
    Public Shared Function Open(Of TForm As Form)() As TForm
        Return Application.OpenForms.OfType(Of TForm).LastOrDefault(Function(oForm) oForm.Visible)
    End Function

    ''' The next time a TForm dialog shows, fill it and press its OK button.
    Public Shared Sub WhenShown(Of TForm As Form)(ByVal fnFill As Action(Of TForm))
        Dim fnIdle As EventHandler = Nothing
        fnIdle = Sub(sender, e)
                     Dim oForm As TForm = Open(Of TForm)()
                     If oForm Is Nothing Then Exit Sub
                     RemoveHandler Application.Idle, fnIdle
                     fnFill(oForm)
                     CType(oForm.AcceptButton, Button).PerformClick()
                 End Sub
        AddHandler Application.Idle, fnIdle
    End Sub

    ''' Runs oWork; a message box that shows meanwhile (a refusal, which would wait for a user
    ''' and hang the test) is closed, and the texts of those closed are returned.
    Public Shared Function MessagesOf(ByVal oWork As Action) As List(Of String)
        Dim colTexts As New List(Of String)
        Dim fnClose As EventHandler = Sub(sender, e)
                                          Dim oBox As Form = Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(f) f.GetType().Name = "MessageBoxForm" AndAlso f.Visible)
                                          If oBox Is Nothing Then Exit Sub
                                          colTexts.Add(CStr(oBox.GetType().GetField("msgbox_text", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).GetValue(oBox)))
                                          oBox.Close()
                                      End Sub
        AddHandler Application.Idle, fnClose
        Try
            oWork()
        Finally
            RemoveHandler Application.Idle, fnClose
        End Try
        Return colTexts
    End Function

    ''' The first list of the page with that caption, its first row selected.
    Public Shared Sub SelectFirst(ByVal oForm As Form, ByVal sPage As String)
        Dim oList As ListView = Find(Of ListView)(Find(Of TabPage)(oForm, sPage), Nothing)
        oList.Items(0).Selected = True
    End Sub

End Class
