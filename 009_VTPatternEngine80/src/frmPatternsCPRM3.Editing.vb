Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices

Partial Friend Class frmPatternsCPRM3
	Inherits VTBase80.frmBase
	
	Private Structure TypePatternStatResults
		Friend mtStats As TypePatternTermStatResults
		Friend mnTerm As VTBase80.enuTerm
	End Structure
	
	Private Structure TypePatternTermStatResults
		Friend mnNumPatterns As Integer ' Number of patterns stats computed on
		Friend mfPPT As Double ' Percentage of Patterns True
		Friend mfHR As Double ' Hit Rate
		Friend mnTotBIT As Double ' Total BIT
		Friend mfAPR As Double ' Average Pattern Return
		Friend mfWDD As Double ' Worse Day Drawdown
	End Structure
	
	Private Sub cmdStrength_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdStrength.Click

        Dim lsMessageString As String = ""
		
		' The filter runs before the stack unwinds, so the exception pointers still describe the
		' native fault. The filter also fills lsMessageString. Exceptions it rejects are not
		' caught here and pass to the caller.
		Try 
			
			EditStrength ()  ' edit the strength of the patterns
			
		Catch exc As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, lsMessageString)
			' Puts the managed stack trace ahead of the native details that the filter collected.
			lsMessageString = exc.StackTrace & ControlChars.CrLf & ControlChars.CrLf & _
			"NATIVE EXCEPTION INFO/STACK:" & ControlChars.CrLf & lsMessageString
			
			VTBase80.modOTError.LogError ( exc, Err.Number, Err.Description, lsMessageString, True)
		End Try

	End Sub

	Private Sub cmdEditPattern_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdEditPattern.Click

        Dim lsMessageString As String = ""
		
		Try 
			EditPattern ()  'edit a selected pattern
		
		Catch exc As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, lsMessageString)
			lsMessageString = exc.StackTrace & ControlChars.CrLf & ControlChars.CrLf & _
			"NATIVE EXCEPTION INFO/STACK:" & ControlChars.CrLf & lsMessageString
			
			VTBase80.modOTError.LogError ( exc, Err.Number, Err.Description, lsMessageString, True)
		End Try

	End Sub

	Private Sub tdbPatterns_DoubleClick(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles tdbPatterns.DoubleClick

        Dim lsMessageString As String = ""
		
		' Only a double-click in the column named Pattern opens the editor. Double-clicks in other
		' columns do nothing.
		Try 
			
			'edit the selected pattern
			If tdbPatterns.Splits(0).DisplayColumns.Item(tdbPatterns.Col).Name.CompareTo ("Pattern") = 0 then EditPattern ()

        Catch exc As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, lsMessageString)
            lsMessageString = exc.StackTrace & ControlChars.CrLf & ControlChars.CrLf &
            "NATIVE EXCEPTION INFO/STACK:" & ControlChars.CrLf & lsMessageString

            VTBase80.modOTError.LogError(exc, Err.Number, Err.Description, lsMessageString, True)
        End Try

	End Sub

    '=========================================================================================
    ' Summary:  Allows user to edit the strength information
    '=========================================================================================
	Private Sub EditStrength()
		Dim frmStrengthDef As frmStrengthDefinition

		frmStrengthDef = New frmStrengthDefinition
		
		' When Initialize returns False the dialog is never shown, but the form is still disposed
		' below.
		If frmStrengthDef.Initialize (msSettingsPath, matPatterns, True) Then
			frmStrengthDef.ShowDialog
			If frmStrengthDef.DialogResult = System.Windows.Forms.DialogResult.OK Then
			' Changes are copied back into matPatterns only on OK. Cancel leaves the patterns as
			' they were.
			frmStrengthDef.GetValues (matPatterns)
			End If
		End If
		' A form shown with ShowDialog is not disposed when it closes, so it is released here.
		frmStrengthDef.Dispose ()
	
	End Sub

    '=========================================================================================
    ' Summary: Allows user to edit pattern
    '=========================================================================================
	Private Sub EditPattern()
		Dim lnRowIndex As Integer
		Dim lnIndex As Integer
		Dim frmDef As VTUtility80.frmPlottable
		
		' Zero or several selected rows open nothing.
		If tdbPatterns.SelectedRows.Count <> 1 Then Exit Sub
		
    
		lnRowIndex = tdbPatterns.SelectedRows.Item(0)
    
		' If user changed order of columns hopefully placing index in the
		' first column will make this numerically correct, but this will
		' assure it does even if they place it in second and move
		' something to the first column
		lnIndex = CInt(tdbPatterns.Columns("Index").CellValue(lnRowIndex))
		
		frmDef = New VTUtility80.frmPlottable
		' The Index column value, not the grid row, selects the array entry, so it must be a valid
		' index into matPatterns. The extra parentheses pass Plottable as an expression, so a
		' ByRef parameter cannot assign a new object back to it.
		frmDef.Initialize ((matPatterns(lnIndex).oPlotInfo.Plottable), False, True)
		frmDef.ShowDialog ()
		frmDef.Dispose ()
	End Sub

    '=========================================================================================
    ' Summary: Enable/Disable right edge text box 
    '=========================================================================================
    Private Sub EnableRightEdge()


        ' Enabled when any of the four options is checked. Disabled only when none is.
        txtRightEdge.Enabled = optPatternVisibilityRightEdge.Checked Or _
                                optTagVisibilityRightEdge.Checked Or _
                                optPatternVisibilityMostRecent.Checked Or _
                                optTagVisibilityMostRecent.Checked


    End Sub

End Class
