' Shows a modal dialog that asks for a name for a new strategy and the template file to base it
' on. GetNewStrategy clears the two result fields, fills the combo from the .ots files in the
' template folder, shows the form, then copies the fields into its ByRef arguments. The OK button
' and the Enter key both run CreateStrategy, which sets the fields and closes the form only when
' every name check passes. Cancel closes the form with the fields still empty, so the caller gets
' False.
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices
Imports VTBase80
Imports VTUtility80
<ComClass("2D7DE315-5877-4911-963C-6E7C4E135358", "3C4A2B70-593A-4BCD-8B4C-171C6D15AA28")> _
Public Class frmStrategyNew
	Inherits VTBase80.frmBase
	'
	Private msTemplatePath As String
	''' <summary>
	''' These two fields are the dialog's result. They stay empty unless CreateStrategy accepts a
	''' name.
	''' </summary>
	Private msStrategyName As String
	'

	Protected Overrides Sub TranslateForm()
        ' Translate - Form caption
        Me.Text = VCheck.modLocalize.TL("New Strategy")

        ' Translate - Buttons
        Me.cmdOK.Text = VCheck.modLocalize.TL("&OK")
        Me.cmdCancel.Text = VCheck.modLocalize.TL("&Cancel")

        ' Translate - Labels
        Me.lblBaseStrategy.Text = VCheck.modLocalize.TL("Base the strategy on:")
        Me.lblStrategyName.Text = VCheck.modLocalize.TL("Strategy Name:")
    End Sub


    Public Function GetNewStrategy(ByRef sTemplatePath As String, ByRef sStrategyName As String) As Boolean

        Dim sEN As String = ""

        Try

            ' Clearing the fields here stops a later call on the same form instance from returning
            ' the previous result.
            msTemplatePath = ""
            msStrategyName = ""

            txtStrategyName.MaxLength = 34

            ' Initialize the combo with defaults

            InitializeComboBox()

            ' Show modal
            Me.ShowDialog()

            ' Process results
            sTemplatePath = msTemplatePath
            sStrategyName = msStrategyName

            ' A cancelled dialog leaves the name empty, so the result is False. If an exception is
            ' caught and logged, the function keeps its default result of False.
            GetNewStrategy = (Len(sStrategyName) > 0)

        Catch ex As System.Exception When FilterNativeException(IntPtr.Zero, sEN)

            Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sEN, False)

        End Try

    End Function

    Private Sub InitializeComboBox()

        ' Clear the base strategy combo box, then load it from the .ots files
        ' that are available in the "Strategies\Template" directory

        Dim sName As String

        Dim sMask As String
        Dim sFileName As String


        cmbStrategyBase.Items.Clear()

        ' Only the Template subfolder is listed, while CreateStrategy checks for duplicates one
        ' folder up.
        sMask = AppPath() & "\Strategies\Template\*.ots"

        ' Dir with the mask starts the listing, and Dir() with no arguments returns the next
        ' match. The loop ends when Dir returns an empty string.
        sFileName = Dir(sMask)

        Do While Len(sFileName) > 0

            sName = System.IO.Path.GetFileNameWithoutExtension(sFileName)

            ' Keeps only files whose extension is exactly .ots, compared without regard to case.
            ' The wildcard match alone is not relied on.
            If StrComp(System.IO.Path.GetExtension(sFileName), ".ots", CompareMethod.Text) = 0 Then

                ' add to list
                cmbStrategyBase.Items.Add(sName)

                ' The template named Classic OT is preselected wherever it falls in the list.
                If StrComp(sName, "Classic OT", vbTextCompare) = 0 Then
                    cmbStrategyBase.SelectedIndex = cmbStrategyBase.Items.Count - 1
                End If

            End If

            ' Find next strategy
            sFileName = Dir()

        Loop

        ' If the default strategy was not found, select the first one

        If cmbStrategyBase.Items.Count > 0 And cmbStrategyBase.SelectedIndex = -1 Then
            cmbStrategyBase.SelectedIndex = 0
        End If

    End Sub

    Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click
        Dim sEN As String = ""
        Try
            ' Closing without setting the fields makes GetNewStrategy return False.
            Me.Close()
        Catch ex As System.Exception When FilterNativeException(IntPtr.Zero, sEN)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sEN, True)
        End Try
    End Sub

    Private Sub cmdOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click
        Dim sEN As String = ""
        Try
            Call CreateStrategy()
        Catch ex As System.Exception When FilterNativeException(IntPtr.Zero, sEN)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sEN, True)
        End Try
    End Sub

    Private Sub txtStrategyName_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles txtStrategyName.KeyDown
        Dim sEN As String = ""
        Try

            ' Key value 13 is Enter. It submits the name the same way the OK button does.
            If eventArgs.KeyValue = 13 Then
                Call CreateStrategy()
                eventArgs.Handled = True
            End If

        Catch ex As System.Exception When FilterNativeException(IntPtr.Zero, sEN)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sEN, True)
        End Try
    End Sub

    Private Sub CreateStrategy()

        Dim sStrategyName As String
        Dim sStrategyFile As String
        Dim sName As String

        ' The name is trimmed, so "  Foo " becomes "Foo", and a name of only spaces counts as
        ' empty.
        sStrategyName = Trim(txtStrategyName.Text)

        If Len(sStrategyName) = 0 Then
            MsgBox("Enter a name for the new strategy.")
            Exit Sub
        End If

        ' Sanity check that the Filename has no invalid characters

        sName = FileNameFixup(sStrategyName)

        ' FileNameFixup changing the text means the name holds characters a file name can't use.
        ' For example, "a/b" no longer matches itself and is rejected.
        If sName <> sStrategyName Then
            MsgBox(TL("'%1' is an invalid filename! Filenames cannot include the characters \/:?*""<>|", sStrategyName),
                   MsgBoxStyle.Exclamation, TL("Invalid filename"))
            Exit Sub
        End If

        ' Sanity check that the Tablename has no invalid characters

        sName = SafeTableName(sStrategyName)

        ' A second check, this time against the characters a table name can't use. Because it only
        ' passes when nothing changed, sName still equals the trimmed input.
        If sName <> sStrategyName Then
            MsgBox(TL("'%1' is an invalid name! Strategies cannot include the characters '""[]|`.!;", sStrategyName),
                   MsgBoxStyle.Exclamation, TL("Invalid filename"))
            Exit Sub
        End If

        sStrategyFile = AppPath() & "\Strategies\" & sName & ".ots"

        If FileExists(sStrategyFile) Then
            MsgBox(TL("The strategy '%1' already exists!", sName),
                   MsgBoxStyle.Exclamation, TL("Duplicate strategy name"))
            Exit Sub
        End If

        ' The comparison ignores case, so "all strategies" is also rejected.
        If StrComp(sName, "All Strategies", CompareMethod.Text) = 0 Then
            MsgBox(TL("The name '%1' is reserved and cannot be used as a strategy name!", "All Strategies"),
                   MsgBoxStyle.Exclamation, TL("Invalid strategy name"))
            Exit Sub
        End If

        ' The template path comes from the combo's current text, which is the file name without
        ' its extension.
        msTemplatePath = AppPath() & "\Strategies\Template\" & cmbStrategyBase.Text & ".ots"

        msStrategyName = Trim(txtStrategyName.Text)

        ' Closing the form ends ShowDialog, and control returns to GetNewStrategy with both fields
        ' set.
        Me.Close()

    End Sub


End Class
