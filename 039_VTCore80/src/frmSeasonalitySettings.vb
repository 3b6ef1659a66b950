' Edits the seasonality settings held by the shared seasonality module object in goGlobals, in a
' modal dialog. ShowUI copies the module's colors, thresholds, statistics flag and year range into
' the controls and shows the form. Only when the form closes with OK does it write the edited
' values back and save them. The OK button sets DialogResult only after ValidateData accepts the
' fields, so ShowUI parses text that has already been checked. The color buttons route through
' EditColor, and the color dialog's custom colors are loaded from and saved to the ini through
' goGlobals.
Imports VCheck.modLocalize
Imports VTUtility80

Friend Class frmSeasonalitySettings
	Inherits VTBase80.frmBase

	''' <summary>
	''' When validation fails, DialogResult is left unset, so the dialog stays open after the
	''' message box and the user can correct the field. Exceptions accepted by the native filter are
	''' logged with the native stack text appended to the managed trace.
	''' </summary>
	Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
		Dim sNativeStack As String = String.Empty
		Try

			If ValidateData() Then
				Me.DialogResult = System.Windows.Forms.DialogResult.OK
			End If

		Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sNativeStack)
			VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, True)
		End Try
	End Sub

	''' <summary>
	''' The four color handlers differ only in the label they pass. Each label's BackColor holds the
	''' chosen color until ShowUI reads it back after OK.
	''' </summary>
	Private Sub cmdColorUpAbove_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdColorUpAbove.Click
		Dim sNativeStack As String = String.Empty
		Try

			EditColor(lblColorUpAbove)

		Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sNativeStack)
			VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, True)
		End Try
	End Sub

	Private Sub cmdColorUp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdColorUp.Click
		Dim sNativeStack As String = String.Empty
		Try

			EditColor(lblColorUp)

		Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sNativeStack)
			VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, True)
		End Try
	End Sub

	Private Sub cmdColorDown_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdColorDown.Click
		Dim sNativeStack As String = String.Empty
		Try

			EditColor(lblColorDown)

		Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sNativeStack)
			VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, True)
		End Try
	End Sub

	Private Sub cmdColorDownBelow_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdColorDownBelow.Click
		Dim sNativeStack As String = String.Empty
		Try

			EditColor(lblColorDownBelow)

		Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sNativeStack)
			VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, True)
		End Try
	End Sub

	''' <summary>
	''' Returns False on cancel, leaving the module untouched and bReloadData as the caller passed
	''' it. On OK it writes every edited value back to the module, sets bReloadData when the year
	''' range needs a reload, and saves.
	''' </summary>
	Public Function ShowUI(ByRef bReloadData As Boolean) As Boolean
		Dim temp As Single
		Dim ooAnother As CSeasonalityModule

		ooAnother = goGlobals.goSeasonalityModule

		lblColorUpAbove.BackColor = ooAnother.ColorUpAbove
		lblColorUp.BackColor = ooAnother.ColorUp
		lblColorDown.BackColor = ooAnother.ColorDown
		lblColorDownBelow.BackColor = ooAnother.ColorDownBelow

		' Thresholds are stored as fractions and shown as percentages, e.g. 0.025 shows as "2.5".
		' The directional value is shown with up to four decimals.
		txtThresholdAvg.Text = Format(ooAnother.ThresholdAvg * 100, "0.0")
		txtThresholdDirectional.Text = Format(ooAnother.ThresholdDirectional * 100, "0.####")
		goGlobals.goIni.LoadColorDialogCustomColors(ColorDialog1)

		chkStats.Checked = ooAnother.ShowStats

		' Years are listed newest first, from the current year down to 1990. ValidateData checks
		' the entered text against 1971 and the current year on its own, so this list does not
		' bound the accepted range.
		For i As Integer = Now.Year To 1990 Step -1
			cmbYearStart.Items.Add(i)
			cmbYearEnd.Items.Add(i)
		Next
		cmbYearStart.Text = ooAnother.YearStart.ToString
		cmbYearEnd.Text = ooAnother.YearEnd.ToString

		If Me.ShowDialog() <> Windows.Forms.DialogResult.OK Then
			Return False
		End If

		ooAnother.ColorUpAbove = lblColorUpAbove.BackColor
		ooAnother.ColorUp = lblColorUp.BackColor
		ooAnother.ColorDown = lblColorDown.BackColor
		ooAnother.ColorDownBelow = lblColorDownBelow.BackColor

		' The input is divided by 100 to reverse the percentage display; for example, "2.5" is
		' stored as 0.025. ValidateData has already confirmed the text is numeric.
		temp = CSng(txtThresholdAvg.Text)
		ooAnother.ThresholdAvg = temp / 100

		temp = CSng(txtThresholdDirectional.Text)
		ooAnother.ThresholdDirectional = temp / 100

		ooAnother.ShowStats = chkStats.Checked

		' The years are compared with the stored ones before SetYearRange is called, so a changed
		' range sets the flag whatever that call returns.
		bReloadData = (ooAnother.YearStart <> CInt(cmbYearStart.Text)) OrElse (ooAnother.YearEnd <> CInt(cmbYearEnd.Text))

		' Or, rather than OrElse, evaluates both sides, so SetYearRange always runs even when the
		' flag is already True.
		bReloadData = bReloadData Or ooAnother.SetYearRange(CInt(cmbYearStart.Text), CInt(cmbYearEnd.Text))

		ooAnother.SaveSettings()

		Return True
	End Function

	''' <summary>
	''' Checks the fields in order and stops at the first failure, showing one localized message.
	''' Both threshold fields are trimmed in place, so the trimmed text is what ShowUI later parses.
	''' </summary>
	Private Function ValidateData() As Boolean
		txtThresholdAvg.Text = txtThresholdAvg.Text.Trim
		If IsNumeric(txtThresholdAvg.Text) = False Then
			MsgBox(TL("The 'Threshold for Average' value needs to be numeric!"), MsgBoxStyle.Exclamation, TL("Invalid Threshold value"))
			Return False
		End If

		txtThresholdDirectional.Text = txtThresholdDirectional.Text.Trim
		If IsNumeric(txtThresholdDirectional.Text) = False Then
			MsgBox(TL("The 'Threshold for Directional' value needs to be numeric!"), MsgBoxStyle.Exclamation, TL("Invalid Threshold value"))
			Return False
		End If

		If IsNumeric(cmbYearStart.Text) = False Then
			MsgBox(TL("The 'Start Year' value needs to be numeric!"), MsgBoxStyle.Exclamation, TL("Invalid Start Year"))
			Return False
		End If

		If IsNumeric(cmbYearEnd.Text) = False Then
			MsgBox(TL("The 'End Year' value needs to be numeric!"), MsgBoxStyle.Exclamation, TL("Invalid End Year"))
			Return False
		End If

		' Only an end year before the start year is rejected, so equal years such as 2005 to 2005
		' pass.
		If CInt(cmbYearEnd.Text) < CInt(cmbYearStart.Text) Then
			MsgBox(TL("The 'Start Year' Needs to be less than 'End Year'!"), MsgBoxStyle.Exclamation, TL("Invalid Start-End Year range"))
			Return False
		End If

		If CInt(cmbYearStart.Text) < 1971 Then
			MsgBox(TL("'Start Year' cannot be before 1971!"), MsgBoxStyle.Exclamation, TL("Invalid Start Year"))
			Return False
		End If

		If CInt(cmbYearEnd.Text) > Now.Year Then
			MsgBox(TL("'End Year' cannot be into the future!"), MsgBoxStyle.Exclamation, TL("Invalid End Year"))
			Return False
		End If

		Return True
	End Function

	''' <summary>
	''' Opens the dialog on the label's current color, and a cancelled dialog leaves the label
	''' unchanged. The custom colors are saved after each accepted pick, even if the settings dialog
	''' itself is later cancelled.
	''' </summary>
	Private Sub EditColor(ByVal oLabel As Label)
		ColorDialog1.Color = oLabel.BackColor
		If ColorDialog1.ShowDialog() = Windows.Forms.DialogResult.OK Then
			oLabel.BackColor = ColorDialog1.Color
			oLabel.Refresh()
			goGlobals.goIni.SaveColorDialogCustomColors(ColorDialog1)
		End If
	End Sub

	''' <summary>
	''' Sets the form's captions and tooltips through TL so that they appear in the localized
	''' language.
	''' </summary>
	Protected Overrides Sub TranslateForm()
		Me.Text = TL("Seasonality Settings")
		fraThreshold.Text = TL("Threshold Settings")
		lblThresholdAvg.Text = TL("Average Threshold value:")
		lblThresholdDirectional.Text = TL("Directional Threshold value:")

		fraColorSettings.Text = TL("Color Settings")
		lblUp.Text = TL("Up:")
		lblDown.Text = TL("Down:")
		lblBelow.Text = TL("Below Threshold")
		lblAbove.Text = TL("Above Threshold")

		cmdOK.Text = TL("&OK")
		cmdCancel.Text = TL("&Cancel")

		fraRange.Text = TL("Analysis Range")
		lblYearStart.Text = TL("From:")
		lblYearEnd.Text = TL("To:")

		fraStatistics.Text = TL("Statistics")
		chkStats.Text = TL("Display Statistics")
		ToolTip1.SetToolTip(txtThresholdAvg, TL("Enter a threshold value, to be used to determine the color for monthly/quarterly averages."))
		ToolTip1.SetToolTip(txtThresholdDirectional, TL("Enter a threshold value, to be used to determine the color for monthly/quarterly direction."))
		ToolTip1.SetToolTip(cmdColorUpAbove, TL("Select the color to use for positive values, exceeding the specified threshold value."))
		ToolTip1.SetToolTip(cmdColorUp, TL("Select the color to use for positive values."))
		ToolTip1.SetToolTip(cmdColorDown, TL("Select the color to use for negative values."))
		ToolTip1.SetToolTip(cmdColorDownBelow, TL("Select the color to use for negative values, exceeding the specified threshold value."))
		ToolTip1.SetToolTip(cmbYearStart, TL("Specify the starting year of the seasonality analysis."))
		ToolTip1.SetToolTip(cmbYearEnd, TL("Specify the ending year of the seasonality analysis."))
		ToolTip1.SetToolTip(chkStats, TL("Select whether statistics are displayed in the grid."))
		ToolTip1.SetToolTip(cmdOK, TL("Accept the changes."))
		ToolTip1.SetToolTip(cmdCancel, TL("Cancel the changes."))
	End Sub
End Class
