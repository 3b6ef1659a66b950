' Forwards this window's WinForms events and popup-menu clicks to the shared goConverted object,
' passing mnWindowID so the receiver knows which window raised each one. The layout, mouse and key
' handlers forward only when goConverted and goGlobals both exist and goGlobals.gbExit is False,
' so nothing is sent once exit is flagged. Paint and the menu handlers skip that gate. The mouse
' and key handlers first turn .NET enum values into small Short button and shift codes. Each
' handler runs inside a Try whose When filter, modOTError.FilterNativeException, decides whether
' the exception is logged or propagates.
Option Strict Off
Option Explicit On

Imports VTBase80
Imports VTCore80
Imports VTProcess80
Imports VTUtility80

Partial Public Class frmDirectX
    Inherits frmBase
	Implements IVTMDIMainUIPopup


#Region "VTBase event handlers"
	
	''' <summary>
	''' Gives goConverted the native window handle as soon as it exists, so it can attach to this
	''' window before any later event is forwarded.
	''' </summary>
	Private Sub mdiMain_HandleCreated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.HandleCreated
		Dim a_sProc As String
		
		a_sProc = String.Empty

		Try
            If Not goConverted Is Nothing Then

                If Not goGlobals Is Nothing Then
                    If Not goGlobals.gbExit Then
				        ' ToInt32 narrows the handle to 32 bits. In a 64-bit process, a handle
				        ' outside the Int32 range would raise OverflowException, which then goes
				        ' to the filter.
				        goConverted.HandleCreated(mnWindowID, Me.Handle.ToInt32)
                    End If
                End If
            End If
			
		Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, a_sProc)
            ' Err.Number and Err.Description are filled from the caught exception. a_sProc starts
            ' empty and is handed to the filter, and whatever it holds here is appended after the
            ' stack trace under a native-exception heading.
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + a_sProc, True)
		End Try
		
	End Sub
	
	''' <summary>
	''' Only the window ID is forwarded on a move, not the new position.
	''' </summary>
	Private Sub mdiMain_Move(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Move
		Dim a_sProc As String
		
		a_sProc = String.Empty
		
		Try
            If Not goConverted Is Nothing Then

                If Not goGlobals Is Nothing Then
                    If Not goGlobals.gbExit Then
				        goConverted.FormMove(mnWindowID)
                    End If
                End If
            End If
			
		Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, a_sProc)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + a_sProc, True)
		End Try
		
	End Sub
	
    ''' <summary>
    ''' Keeps the window alive when the user closes it: the close is cancelled and the form is
    ''' minimized instead.
    ''' </summary>
    Private Sub frmDirectX_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Dim a_sProc As String

        a_sProc = String.Empty
        Try
            ' An mdiMain sender leaves the close untouched.
            If TypeOf sender Is mdiMain Then
                Exit Sub
            End If

            ' Only a user close is intercepted. Other reasons, such as the application exiting or
            ' the MDI parent or Windows shutting down, let the form close normally.
            If e.CloseReason = CloseReason.UserClosing Then
                e.Cancel = True

                Me.WindowState = System.Windows.Forms.FormWindowState.Minimized
            End If

        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, a_sProc)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + a_sProc, True)
        End Try
    End Sub
	
	''' <summary>
	''' Like Move, this forwards only the window ID. The handler can fire many times during a
	''' drag-resize.
	''' </summary>
	Private Sub mdiMain_Resize(ByVal sender As Object, ByVal eventArgs As System.EventArgs) Handles Me.Resize
		Dim a_sProc As String
		
		a_sProc = String.Empty
		
		Try
            If Not goConverted Is Nothing Then

                If Not goGlobals Is Nothing Then
                    If Not goGlobals.gbExit Then
				        goConverted.FormResize(mnWindowID)
                    End If
                End If
            End If
			
		Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, a_sProc)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + a_sProc, True)
		End Try
		
	End Sub
	
	''' <summary>
	''' Presents the DirectX frame on every repaint.
	''' </summary>
	Private Sub mdiMain_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
		Dim a_sProc As String
		
		a_sProc = String.Empty
		
		Try
            ' There is no goGlobals or gbExit check here, so painting still reaches goConverted
            ' while exit is flagged, as long as goConverted exists.
            If Not goConverted Is Nothing Then
                goConverted.PresentDirectX()
            End If

		Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, a_sProc)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + a_sProc, True)
		End Try
		
	End Sub

	''' <summary>
	''' Forwards a double click with no button, modifier or position data.
	''' </summary>
	Sub mdiMain_DoubleClick(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles Me.DoubleClick
        Dim a_sProc As String

        a_sProc = String.Empty

        Try
            If Not goConverted Is Nothing Then

                If Not goGlobals Is Nothing Then
                    If Not goGlobals.gbExit Then
                        goConverted.FormDblClick(mnWindowID)
                    End If
                End If
            End If

        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, a_sProc)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + a_sProc, True)
        End Try
	End Sub
	
	''' <summary>
	''' Tells goConverted the pointer has left the client area, so it can drop any hover state tied
	''' to this window.
	''' </summary>
	Private Sub mdiMain_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.MouseLeave
        Dim a_sProc As String

        a_sProc = String.Empty

        Try
            If Not goConverted Is Nothing Then

                If Not goGlobals Is Nothing Then
                    If Not goGlobals.gbExit Then
                        goConverted.FormMouseLeave(mnWindowID)
                    End If
                End If
            End If

        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, a_sProc)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + a_sProc, True)
        End Try
	End Sub
	
	''' <summary>
	''' Forwards wheel input with its own modifier bits, read from My.Computer.Keyboard rather than
	''' Control.ModifierKeys.
	''' </summary>
	Private Sub mdiMain_MouseWheel(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseWheel
		Dim a_sProc As String
		Dim a_iModifier As Short
		
		a_sProc = String.Empty
		
		Try
			a_iModifier = 0
            If Not goConverted Is Nothing Then

                If Not goGlobals Is Nothing Then
                    If Not goGlobals.gbExit Then
                        ' The modifier bits differ from the other mouse handlers: Shift is 4 and
                        ' Ctrl is 8, so Shift+Ctrl gives 12. Alt is not reported.
                        If My.Computer.Keyboard.ShiftKeyDown Then
                            a_iModifier = a_iModifier Or 4
                        End If

                        If My.Computer.Keyboard.CtrlKeyDown Then
                            a_iModifier = a_iModifier Or 8
                        End If
				        ' e.Button is passed as the raw MouseButtons value, not divided down as in
				        ' MouseDown, MouseMove and MouseUp. e.Delta is usually ±120 per wheel
				        ' notch.
				        goConverted.FormMouseWheel(mnWindowID, e.Button, a_iModifier, e.Delta, e.X, e.Y)
                    End If
                End If
            End If
		Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, a_sProc)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + a_sProc, True)
		End Try
		
	End Sub
	
	''' <summary>
	''' Converts the .NET mouse arguments into a Short button code, a Short shift code and Single
	''' client coordinates before forwarding.
	''' </summary>
	Sub mdiMain_MouseDown(ByVal eventSender As Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles Me.MouseDown
        Dim a_sProc As String

        a_sProc = String.Empty

        Dim x As Single
        Dim y As Single
        Dim Button As Short
        Dim Shift As Short

        Try
            ' MouseButtons.Left, Right and Middle are &H100000, &H200000 and &H400000, so integer
            ' division gives 1, 2 and 4. For example, Left and Right together (&H300000) gives 3.
            ' Option Strict Off allows the implicit enum-to-Short conversion.
            Button = eventArgs.Button \ &H100000
            ' Keys.Shift, Control and Alt are &H10000, &H20000 and &H40000, so dividing gives 1, 2
            ' and 4. For example, Shift+Ctrl gives 3. The value is read live from the keyboard,
            ' not from the event.
            Shift = System.Windows.Forms.Control.ModifierKeys \ &H10000
            x = eventArgs.X
            y = eventArgs.Y

            If Not goConverted Is Nothing Then

                If Not goGlobals Is Nothing Then
                    If Not goGlobals.gbExit Then
                        goConverted.FormMouseDown(mnWindowID, Button, Shift, x, y)
                    End If
                End If
            End If
        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, a_sProc)

            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + a_sProc, True)
        End Try
	End Sub
	
	''' <summary>
	''' Uses the same button and shift encoding as MouseDown. During a plain hover, Button is 0.
	''' </summary>
	Sub mdiMain_MouseMove(ByVal eventSender As Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles Me.MouseMove
        Dim a_sProc As String

        a_sProc = String.Empty

        Dim x As Single
        Dim y As Single
        Dim Button As Short
        Dim Shift As Short

        Try
            Button = eventArgs.Button \ &H100000
            Shift = System.Windows.Forms.Control.ModifierKeys \ &H10000
            x = eventArgs.X
            y = eventArgs.Y

            If Not goConverted Is Nothing Then

                If Not goGlobals Is Nothing Then
                    If Not goGlobals.gbExit Then
                        goConverted.FormMouseMove(mnWindowID, Button, Shift, x, y)
                    End If
                End If
            End If
        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, a_sProc)

            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + a_sProc, True)
        End Try
	End Sub

    ''' <summary>
    ''' Uses the same encoding as MouseDown. Button holds the released button, because MouseUp
    ''' reports the button that went up.
    ''' </summary>
    Sub mdiMain_MouseUp(ByVal eventSender As Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles Me.MouseUp
        Dim a_sProc As String

        a_sProc = String.Empty

        Dim x As Single
        Dim y As Single
        Dim Button As Short
        Dim Shift As Short

        Try
            Button = eventArgs.Button \ &H100000
            Shift = System.Windows.Forms.Control.ModifierKeys \ &H10000
            x = eventArgs.X
            y = eventArgs.Y

            If Not goConverted Is Nothing Then

                If Not goGlobals Is Nothing Then
                    If Not goGlobals.gbExit Then
                        goConverted.FormMouseUp(mnWindowID, Button, Shift, x, y)
                    End If
                End If
            End If
        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, a_sProc)

            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + a_sProc, True)
        End Try
    End Sub
	
	''' <summary>
	''' Splits KeyData into a key code and a shift code before forwarding.
	''' </summary>
	Private Sub mdiMain_KeyDown(ByVal eventSender As Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        Dim a_sProc As String

        a_sProc = String.Empty

        Dim KeyCode As Short
        Dim Shift As Short

        Try
            KeyCode = eventArgs.KeyCode
            ' The key code sits below &H10000, so integer division keeps only the modifier bits.
            ' For example, Ctrl+A is &H20041, which becomes 2, while KeyCode is 65.
            Shift = eventArgs.KeyData \ &H10000

            If Not goConverted Is Nothing Then

				If Not goGlobals Is Nothing Then
					If Not goGlobals.gbExit Then
						goConverted.FormKeyDown(mnWindowID, KeyCode, Shift)
					End If
				End If
			End If
		Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, a_sProc)
			
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + a_sProc, True)
		End Try
	End Sub
	
	''' <summary>
	''' Lets goConverted see each typed character and decide whether it reaches the form.
	''' </summary>
	Private Sub mdiMain_KeyPress(ByVal eventSender As Object, ByVal eventArgs As System.Windows.Forms.KeyPressEventArgs) Handles Me.KeyPress
        Dim a_sProc As String

        a_sProc = String.Empty

        Dim KeyAscii As Short

        Try
            ' Asc returns the character code. For characters outside ASCII, it depends on the
            ' current code page.
            KeyAscii = Asc(eventArgs.KeyChar)

			If (Not goConverted Is Nothing) AndAlso Not goGlobals Is Nothing AndAlso Not goGlobals.gbExit Then goConverted.FormKeyPress(mnWindowID, KeyAscii)
            ' The character is rebuilt from KeyAscii after the forward call, so the form processes
            ' whatever KeyAscii holds at this point.
            eventArgs.KeyChar = Chr(KeyAscii)

            ' A KeyAscii of 0 marks the key as handled, so no character is processed further.
            If KeyAscii = 0 Then
                eventArgs.Handled = True
            End If
		Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, a_sProc)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + a_sProc, True)
		End Try
	End Sub
	
	
	
#End Region 'VTBase event handlers
#Region "Popup menu handlers"
	''' <summary>
	''' Runs each time the popup opens, so the three paste items always reflect the current
	''' clipboard contents.
	''' </summary>
	Private Sub mnuPopupFL_Opening(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles mnuPopupFL.Opening
		Dim a_sProc As String
		
		a_sProc = String.Empty
		
		Try
			
			Dim a_bIsPasteSymbols As Boolean

            ' The result is queried once and used for all three items, so they are always enabled
            ' or disabled together.
            a_bIsPasteSymbols = IsSymbolsClipboardContent()

            mnuPopupPasteSymbolsNewGroup.Enabled = a_bIsPasteSymbols
            mnuPopupPasteSymbolsThisGroup.Enabled = a_bIsPasteSymbols
            mnuPopupPasteSymbolsAutoGroup.Enabled = a_bIsPasteSymbols
			
			Exit Sub
		Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, a_sProc)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + a_sProc, True)
		End Try
	End Sub
	
	''' <summary>
	''' Passes the plot command straight to goConverted. There is no null or exit check, so a
	''' missing goConverted raises inside the Try.
	''' </summary>
	Private Sub mnuPopupFLPlot_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuPopupFLPlot.Click
		Dim a_sProc As String
		
		a_sProc = String.Empty
		
		Try
			goConverted.mnuPopupFLPlotClick()
			
			Exit Sub
		Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, a_sProc)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + a_sProc, True)
		End Try
	End Sub
	
	''' <summary>
	''' Same as the plot command, but for the floating variant.
	''' </summary>
	Private Sub mnuPopupFLPlotFloating_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuPopupFLPlotFloating.Click
		Dim a_sProc As String
		
		a_sProc = String.Empty
		
		Try
			goConverted.mnuPopupFLPlotFloatingClick()
			
			Exit Sub
		Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, a_sProc)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + a_sProc, True)
		End Try
	End Sub
	
	''' <summary>
	''' Public, unlike most handlers here, so it can also be called from outside the form.
	''' </summary>
	Public Sub mnuPopupAddSymbol_Click(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles mnuPopupAddSymbol.Click
		Dim a_sProc As String
		
		a_sProc = String.Empty
		
		Try
			goConverted.mnuPopupAddSymbolClick()
			
			Exit Sub
		Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, a_sProc)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + a_sProc, True)
		End Try
	End Sub
	
	''' <summary>
	''' Bound to the "this group" item but passes DefaultPasteAction. That enum value, not the item
	''' name, decides how the paste is grouped.
	''' </summary>
	Private Sub mnuPopulPasteSymbols_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuPopupPasteSymbolsThisGroup.Click
		Dim a_sProc As String

        a_sProc = String.Empty

        Try
            goConverted.mnuPopupFLPasteSymbolsClick(VTBase80.IVTMDIMain.enuPasteSymbolsAction.DefaultPasteAction)

            Exit Sub
        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, a_sProc)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + a_sProc, True)
        End Try
    End Sub
	
	
	''' <summary>
	''' Asks goConverted to paste the clipboard symbols into a new group.
	''' </summary>
	Private Sub mnuPopupPasteSymbolsNewGroup_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuPopupPasteSymbolsNewGroup.Click
		Dim a_sProc As String
		
		a_sProc = String.Empty
		
		Try
			goConverted.mnuPopupFLPasteSymbolsClick(VTBase80.IVTMDIMain.enuPasteSymbolsAction.PasteSymbolsNewGroup)
			
			Exit Sub
		Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, a_sProc)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + a_sProc, True)
		End Try
	End Sub
	
	
	''' <summary>
	''' Asks goConverted to paste with automatic grouping.
	''' </summary>
	Private Sub mnuPopupPasteSymbolsAutoGroup_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuPopupPasteSymbolsAutoGroup.Click
		Dim a_sProc As String
		
		a_sProc = String.Empty
		
		Try
			goConverted.mnuPopupFLPasteSymbolsClick(VTBase80.IVTMDIMain.enuPasteSymbolsAction.PasteSymbolsAutoGroup)
			
			Exit Sub
		Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, a_sProc)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + a_sProc, True)
		End Try
	End Sub

	''' <summary>
	''' Forwards the transform-multiplier edit command. Like the other menu handlers, it runs
	''' without checking gbExit.
	''' </summary>
	Sub mnuPopupEditTransformMultiplier_Click(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles mnuPopupEditTransformMultiplier.Click
        Dim a_sProc As String

        a_sProc = String.Empty

        Try
            goConverted.mnuPopupEditTransformMultiplierClick()
        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, a_sProc)

            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + a_sProc, True)
        End Try
	End Sub
	
	
	
	
#End Region 'Popup menu handlers
End Class
