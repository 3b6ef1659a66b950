''' <summary>
''' Drives a modal dialog as a user would: while it is shown, a timer runs the steps one after
''' another (each a click or typing on the dialog); a message box that opens meanwhile is read
''' (caption and text) and answered with its first button (or the one asked for).
''' </summary>
Public Class CDialogDriver
    Private ReadOnly moSteps As New Queue(Of Action)
    Public ReadOnly Messages As New List(Of String)
    Public Property Answer As String = ""
    Private moError As Exception

    Public Sub New(ByVal ParamArray aoSteps() As Action)
        For Each oStep As Action In aoSteps
            moSteps.Enqueue(oStep)
        Next
    End Sub

    ''' <summary>
    ''' The caption and text of a message box (Mono's message box paints its text itself, so it is
    ''' read from the form's fields).
    ''' </summary>
    Public Shared Function MessageText(ByVal oBox As Form) As String
        Dim colText As New List(Of String) From {oBox.Text}
        For Each oControl As Control In oBox.Controls
            If TypeOf oControl IsNot Button AndAlso oControl.Text.Length > 0 Then colText.Add(oControl.Text)
        Next
        Dim oType As Type = oBox.GetType()
        Do While oType IsNot Nothing AndAlso oType IsNot GetType(Form)
            For Each oField As Reflection.FieldInfo In oType.GetFields(Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Public Or Reflection.BindingFlags.DeclaredOnly)
                If oField.FieldType Is GetType(String) Then
                    Dim sValue As String = CStr(oField.GetValue(oBox))
                    If Not String.IsNullOrEmpty(sValue) Then colText.Add(sValue)
                End If
            Next
            oType = oType.BaseType
        Loop
        Return String.Join(" | ", colText.Distinct())
    End Function

    ''' <summary>
    ''' Shows the dialog (through fnShow, which returns when it closes) while the steps run.
    ''' </summary>
    Public Sub Run(ByVal oDialog As Form, ByVal fnShow As Action)
        Dim nTicks As Integer
        Dim oTimer As New Timer With {.Interval = 150}
        AddHandler oTimer.Tick,
            Sub()
                nTicks += 1
                Dim oBox As Form = Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(f) f IsNot oDialog AndAlso f.Visible AndAlso f.Modal AndAlso f.Owner IsNot Nothing OrElse (f IsNot oDialog AndAlso f.Visible AndAlso f.GetType().Name.Contains("MessageBox")))
                If oBox IsNot Nothing Then
                    Messages.Add(MessageText(oBox))
                    Dim oButton As Button = oBox.Controls.OfType(Of Button)().FirstOrDefault(Function(b) Answer.Length > 0 AndAlso b.Text.Replace("&", "") = Answer)
                    If oButton Is Nothing Then oButton = oBox.Controls.OfType(Of Button)().FirstOrDefault()
                    If oButton IsNot Nothing Then oButton.PerformClick() Else oBox.Close()
                ElseIf moSteps.Count > 0 Then
                    ' A step runs after the tick (a message box it opens is answered by later ticks).
                    If oDialog.Visible Then
                        Dim oStep As Action = moSteps.Dequeue()
                        oDialog.BeginInvoke(New MethodInvoker(
                            Sub()
                                Try
                                    oStep()
                                Catch ex As Exception
                                    If moError Is Nothing Then moError = ex
                                    moSteps.Clear()
                                    oDialog.Close()
                                End Try
                            End Sub))
                    End If
                ElseIf nTicks > 200 AndAlso oDialog.Visible Then
                    oDialog.Close()
                End If
            End Sub
        oTimer.Start()
        Try
            fnShow()
        Finally
            oTimer.Stop()
            oTimer.Dispose()
        End Try
        If moError IsNot Nothing Then Throw New Exception("A step failed: " & moError.Message, moError)
    End Sub
    ''' <summary>
    ''' Types a value into a grid cell as the user does: the cell becomes current, goes into edit,
    ''' takes the text and is left (the grid checks the edit then, BeforeColUpdate).
    ''' </summary>
    Public Shared Sub EditCell(ByVal oGrid As C1.Win.C1TrueDBGrid.C1TrueDBGrid, ByVal nRow As Integer, ByVal sColumn As String, ByVal sText As String)
        Dim oView As DataGridView = oGrid.Controls.OfType(Of DataGridView)().First()
        Dim oCell As DataGridViewCell = oView.Rows(nRow).Cells.Cast(Of DataGridViewCell)().First(Function(c) String.Equals(oView.Columns(c.ColumnIndex).DataPropertyName, sColumn, StringComparison.OrdinalIgnoreCase))
        oView.CurrentCell = oCell
        oView.BeginEdit(True)
        oView.EditingControl.Text = sText
        oView.NotifyCurrentCellDirty(True)
        oView.CurrentCell = Nothing
    End Sub

    ''' <summary>
    ''' The text a grid shows in a cell.
    ''' </summary>
    Public Shared Function CellText(ByVal oGrid As C1.Win.C1TrueDBGrid.C1TrueDBGrid, ByVal nRow As Integer, ByVal sColumn As String) As String
        Return oGrid.Columns(sColumn).CellText(nRow)
    End Function
End Class
