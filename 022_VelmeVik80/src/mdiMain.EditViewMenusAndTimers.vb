' Routes the main window's menu clicks, timer ticks and symbol box keystrokes to the core object
' held in goConverted, and maps the form's cursor to and from the enuMousePointers values used
' through INSMouseForm. IVTEXE_Init stores that core object, so it has to run before any handler
' here fires; only tmrProcessSymbol_Tick checks for it being absent. Every handler with a Try
' wraps its work in the same Catch, whose filter, FilterNativeException, decides whether the
' exception is logged through LogError or left to propagate. The form also returns itself as the
' main UI, and it builds and places the DirectX windows that the core asks for.
Option Strict Off
Option Explicit On
Imports System.Runtime.InteropServices
Imports VTBase80
Imports VTUtility80
Imports VTCore80
Imports VTProcess80

Partial Public Class mdiMain
    Inherits frmDirectX
    Implements IVTEXE
    Implements INSMouseForm
    Implements IVTMDIMainUI

    ''' <summary>
    ''' Declared WithEvents so that the Handles clauses on txtSymbol_Click and txtSymbol_KeyPress
    ''' bind to it; assigning a different TextBox here moves those handlers to the new instance.
    ''' </summary>
    Public WithEvents txtSymbol As System.Windows.Forms.TextBox

    Private Sub tmrTesting_Tick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles tmrTesting.Tick
        Const sPROC As String = "tmrTesting_Tick"
        Dim sNativeInfo As String = String.Empty 'placeholder for info pulled from Err.LastDLLError, Err.LastDLLError, etc.

        Try

            ' Makes no null check, so a tick that arrives before IVTEXE_Init has stored
            ' goConverted throws NullReferenceException, which then goes through the filter below.
            goConverted.tmrTestingTimer()


        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeInfo)
            ' The When filter runs before the stack unwinds. The exception is caught and logged
            ' here only when FilterNativeException returns True; otherwise it propagates out of
            ' the handler. Inside the Catch, VB has set the Err object from the caught exception,
            ' so Err.Number and Err.Description describe it, and the native details gathered by
            ' the filter are appended after the managed stack trace.
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeInfo, True)
        End Try
    End Sub

    Public Sub mnuFileExit_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuFileExit.Click
        Const sPROC As String = "mnuFileExit_Click"
        Dim sNativeInfo As String = String.Empty 'placeholder for info pulled from Err.LastDLLError, Err.LastDLLError, etc.

        Try

            'save our current position in the registry
            goGlobals.goIni.SaveFormPosition(Me)

            ' The window position is saved first, while the form still exists, and the core's exit
            ' logic runs after it. If SaveFormPosition throws, the Try skips mnuFileExitClick, so
            ' the exit does not happen.
            goConverted.mnuFileExitClick()


        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeInfo, True)
        End Try
    End Sub

    Public Sub mnuViewCheckSpeed_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuViewCheckSpeed.Click
        Const sPROC As String = "mnuViewCheckSpeed_Click"
        Dim sNativeInfo As String = String.Empty 'placeholder for info pulled from Err.LastDLLError, Err.LastDLLError, etc.

        Try

            ' As in every menu handler here, all of the work is in the matching goConverted
            ' method; this form supplies only the event binding and the error handling.
            goConverted.mnuViewCheckSpeedClick()


        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeInfo, True)
        End Try
    End Sub

    Public Sub mnuEditDataSettings_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuEditDataSettings.Click
        Const sPROC As String = "mnuEditDataSettings_Click"
        Dim sNativeInfo As String = String.Empty 'placeholder for info pulled from Err.LastDLLError, Err.LastDLLError, ets.

        Try

            ' Same delegation pattern as above; the data settings action lives entirely in the
            ' core object.
            goConverted.mnuEditDataSettingsClick()


        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeInfo, True)
        End Try
    End Sub

    Public Sub mnuEditBackupGroupsLocation_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuEditBackupGroupsLocation.Click
        Const sPROC As String = "mnuEditBackupGroupsLocation_Click"
        Dim sNativeInfo As String = String.Empty ' placeholder for info pulled from Err.LastDLLError, Err.LastDLLError, etc.

        Try

            ' The backup, restore and reset handlers for the groups location are three separate
            ' core calls; this form keeps no state of its own between them.
            goConverted.mnuEditBackupGroupsLocationClick()


        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeInfo, True)
        End Try
    End Sub

    Public Sub mnuEditRestoreGroupsLocation_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuEditRestoreGroupsLocation.Click
        Const sPROC As String = "mnuEditRestoreGroupsLocation_Click"
        Dim sNativeInfo As String = String.Empty 'placeholder for info pulled from Err.LastDLLError, Err.LastDLLError, etc.

        Try

            goConverted.mnuEditRestoreGroupsLocationClick()


        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeInfo, True)
        End Try
    End Sub

    Public Sub mnuEditResetGroupsLocation_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuEditResetGroupsLocation.Click
        Const sPROC As String = "mnuEditResetGroupsLocation_Click"
        Dim sNativeInfo As String = String.Empty 'placeholder for info pulled from Err.LastDLLError, Err.LastDLLError, etc.

        Try

            goConverted.mnuEditResetGroupsLocationClick()


        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeInfo, True)
        End Try
    End Sub

    Public Sub mnuEditServerSettings_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuEditServerSettings.Click
        Const sPROC As String = "mnuEditServerSettings_Click"
        Dim sNativeInfo As String = String.Empty 'placeholder for info pulled from Err.LastDLLError, Err.LastDLLError, etc.

        Try

            goConverted.mnuEditServerSettingsClick()


        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeInfo, True)
        End Try
    End Sub

    Public Sub mnuViewCharts_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuViewCharts.Click
        Const sPROC As String = "mnuViewCharts_Click"
        Dim sNativeInfo As String = String.Empty 'placeholder for info pulled from Err.LastDLLError, Err.LastDLLError, etc.

        Try

            ' Switching between the chart and list views is decided by goConverted; no view state
            ' is kept on this form.
            goConverted.mnuViewChartsClick()


        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeInfo, True)
        End Try
    End Sub

    Public Sub mnuViewList_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuViewList.Click
        Const sPROC As String = "mnuViewList_Click"
        Dim sNativeInfo As String = String.Empty 'placeholder for info pulled from Err.LastDLLError, Err.LastDLLError, etc.

        Try

            goConverted.mnuViewListClick()

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeInfo, True)
        End Try
    End Sub

    Public Sub mnuViewList2_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuViewList2.Click
        Const sPROC As String = "mnuViewList2_Click"
        Dim sNativeInfo As String = String.Empty 'placeholder for info pulled from Err.LastDLLError, Err.LastDLLError, etc.

        Try

            ' This is a separate entry point from mnuViewListClick, so each list menu item can
            ' reach its own core method.
            goConverted.mnuViewList2Click()

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeInfo, True)
        End Try
    End Sub

    Public Sub mnuEditMapOptions_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuEditMapOptions.Click
        Const sPROC As String = "mnuEditMapOptions_Click"
        Dim sNativeInfo As String = String.Empty 'placeholder for info pulled from Err.LastDLLError, Err.LastDLLError, etc.

        Try

            goConverted.mnuEditMapOptionsClick()

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeInfo, True)
        End Try
    End Sub

    Public Sub mnuEditChartOptions_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuEditChartOptions.Click
        Const sPROC As String = "mnuEditChartOptions_Click"
        Dim sNativeInfo As String = String.Empty 'placeholder for info pulled from Err.LastDLLError, Err.LastDLLError, etc.

        Try

            goConverted.mnuEditChartOptionsClick()


        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeInfo, True)
        End Try
    End Sub

    Public Sub mnuEditLeadingIndicator_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuEditLeadingIndicator.Click
        Const sPROC As String = "mnuEditLeadingIndicator_Click"
        Dim sNativeInfo As String = String.Empty 'placeholder for info pulled from Err.LastDLLError, Err.LastDLLError, etc.

        Try

            ' The edit and new leading indicator items each reach their own core method; neither
            ' passes any argument from this form.
            goConverted.mnuEditLeadingIndicatorClick()


        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeInfo, True)
        End Try
    End Sub

    Private Sub mnuEditNewLeadingIndicator_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnuEditNewLeadingIndicator.Click
        Const sPROC As String = "mnuEditNewLeadingIndicator_Click"
        Dim sNativeInfo As String = String.Empty 'placeholder for info pulled from Err.LastDLLError, Err.LastDLLError, etc.

        Try

            ' This handler is Private, unlike most menu handlers here, so only its Handles binding
            ' can invoke it.
            goConverted.mnuEditNewLeadingIndicatorClick()

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeInfo, True)
        End Try
    End Sub

    Public Sub mnuViewPlaybackFeature_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuViewPlaybackFeature.Click
        Const sPROC As String = "mnuViewPlaybackFeature_Click"
        Dim sNativeInfo As String = String.Empty 'placeholder for info pulled from Err.LastDLLError, Err.LastDLLError, etc.

        Try

            goConverted.mnuViewPlaybackFeatureClick()

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeInfo, True)
        End Try
    End Sub

    Public Sub mnuViewPatternsFeature_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuViewPatternsFeature.Click
        Const sPROC As String = "mnuViewPatternsFeature_Click"
        Dim sNativeInfo As String = String.Empty 'placeholder for info pulled from Err.LastDLLError, Err.LastDLLError, etc.

        Try

            goConverted.mnuViewPatternsFeatureClick()

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeInfo, True)
        End Try
    End Sub

    Public Sub mnuViewReset_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuViewReset.Click
        Const sPROC As String = "mnuViewReset_Click"
        Dim sNativeInfo As String = String.Empty 'placeholder for info pulled from Err.LastDLLError, Err.LastDLLError, etc.

        Try

            ' Delegates the view reset to the core; any layout change it makes is applied from
            ' there, not here.
            goConverted.mnuViewResetClick()

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeInfo, True)
        End Try
    End Sub
    Private Sub txtSymbol_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtSymbol.Click
        Const sPROC As String = "txtSymbol_Click"
        Dim sNativeInfo As String = String.Empty 'placeholder for info pulled from Err.LastDLLError, Err.LastDLLError, etc.

        Try

            'select all the text if we click on it.
            txtSymbol.SelectionStart = 0
            ' Selecting the whole text on click means the next typed character replaces the
            ' current symbol instead of being inserted into it.
            txtSymbol.SelectionLength = Len(txtSymbol.Text)

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeInfo, True)
        End Try
    End Sub

    Public Sub txtSymbol_KeyPress(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyPressEventArgs) Handles txtSymbol.KeyPress
        Const sPROC As String = "txtSymbol_KeyPress"
        Dim sNativeInfo As String = String.Empty 'placeholder for info pulled from Err.LastDLLError, Err.LastDLLError, etc.

        Try

            ' The key code is taken before the character is uppercased; Enter (13) and space (32)
            ' have no case, so the tests below see the same values either way.
            Dim KeyAscii As Short = Asc(eventArgs.KeyChar) 'get the return key to use in determining when user elected a new sybmol
            ' Replacing KeyChar makes the TextBox insert the uppercase letter, so a typed "a" is
            ' stored as "A".
            eventArgs.KeyChar = Char.ToUpper(eventArgs.KeyChar) 'force the input to uppercase (not done in .net)

            'KeyAscii 13 is the enter key
            'KeyAscii 32 is the space key
            If KeyAscii = Keys.Enter Then
                'means the user pressed enter

                'Remove leading/trailing spaces from symbol prior to validating it
                txtSymbol.Text = Trim(txtSymbol.Text)

                ' The symbol is read after trimming, so " ABC " reaches the core as "ABC".
                Dim sSymbol As String = txtSymbol.Text 'fill our local symbol holder with the current symbol string on this Toolbar

                'select the entire symbol
                txtSymbol.SelectionStart = 0
                ' Selects the whole symbol again after Enter, e.g. start 0 and length 3 for "ABC",
                ' so that the next entry overwrites it.
                txtSymbol.SelectionLength = sSymbol.Length

                ' The core receives the trimmed text. The Enter key itself is not marked as
                ' handled here.
                goConverted.txtSymbolKeyPress(sSymbol)

            ElseIf KeyAscii = Keys.Space Then
                'handle the entry of the space character
                'If the there is a selection or if the cursor is at
                'the beginning of the text and the user pressed
                'the space key, disallow it.
                If txtSymbol.SelectionLength > 0 Or (txtSymbol.SelectionLength = 0 And txtSymbol.SelectionStart = 0) Then
                    ' Blocks a space when text is selected or when the caret is at position 0 with
                    ' no selection. For "AB" with the caret at 2, the space is inserted; with the
                    ' caret at 0, or with "AB" fully selected after a click, it is discarded. A
                    ' leading space, or a space that would overwrite the symbol, therefore never
                    ' enters the box.
                    eventArgs.KeyChar = Chr(0)
                    ' Setting Handled together with the null KeyChar stops the TextBox from
                    ' inserting the character.
                    eventArgs.Handled = True
                End If
            End If

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeInfo, True)
        End Try
    End Sub

    Private Sub tmrRender_Tick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles tmrRender.Tick
        Const sPROC As String = "tmrRender_Tick"
        Dim sNativeInfo As String = String.Empty 'placeholder for info pulled from Err.LastDLLError, Err.LastDLLError, etc.

        Try

            ' The render tick has no guard and relies on goConverted already being set.
            goConverted.tmrRenderTimer()

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeInfo, True)
        End Try
    End Sub

    Private Sub tmrAnimation_Tick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles tmrAnimation.Tick
        Const sPROC As String = "tmrAnimation_Tick"
        Dim sNativeInfo As String = String.Empty 'placeholder for info pulled from Err.LastDLLError, Err.LastDLLError, etc.

        Try

            ' The animation tick goes to its own core method, separate from the render tick above.
            goConverted.tmrAnimationTimer()

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeInfo, True)
        End Try
    End Sub

    Private Sub tmrProcessSymbol_Tick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles tmrProcessSymbol.Tick
        Const sPROC As String = "tmrProcessSymbol_Tick"
        Dim sNativeInfo As String = String.Empty 'placeholder for info pulled from Err.LastDLLError, Err.LastDLLError, etc.

        Try
            ' Ticks that arrive before IVTEXE_Init has stored the core object, before goGlobals
            ' exists, or after gbExit has been set return at once, so this timer can keep running
            ' through startup and shutdown.
            If goConverted Is Nothing Then Exit Sub
            If goGlobals Is Nothing Then Exit Sub
            If goGlobals.gbExit = True Then Exit Sub

            ' Reached only when all three guards pass.
            goConverted.tmrProcessSymbolTimer()

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeInfo, True)
        End Try
    End Sub

    Private Sub tmrProcessCmds_Tick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles tmrProcessCmds.Tick
        Const sPROC As String = "tmrProcessCmds_Tick"
        Dim sNativeInfo As String = String.Empty ' placeholder for info pulled from Err.LastDLLError, Err.LastDLLError, etc.

        Try

            ' Unlike tmrProcessSymbol_Tick, this tick does not check goGlobals.gbExit before
            ' calling the core.
            goConverted.tmrProcessCmdsTimer()

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeInfo, True)
        End Try
    End Sub

    Private Overloads Property MousePointer() As enuMousePointers Implements INSMouseForm.MousePointer
        Get
            ' Select Case takes the first Case that matches, so WaitCursor always reads back as
            ' enuArrowHourGlass and SizeAll as enuSizeAll. A value set as enuHourGlass or
            ' enuSizePointer therefore reads back differently from how it was set.
            Select Case Cursor
                Case Cursors.Arrow
                    Return enuMousePointers.enuArrow
                Case Cursors.WaitCursor
                    Return enuMousePointers.enuArrowHourGlass
                Case Cursors.Cross
                    Return enuMousePointers.enuCrossHair
                Case Cursors.Default
                    Return enuMousePointers.enuDefault
                Case Cursors.WaitCursor
                    Return enuMousePointers.enuHourGlass
                Case Cursors.IBeam
                    Return enuMousePointers.enuIBeam
                Case Cursors.No
                    Return enuMousePointers.enuNoDrop
                Case Cursors.SizeAll
                    Return enuMousePointers.enuSizeAll
                Case Cursors.SizeNESW
                    Return enuMousePointers.enuSizeNESW
                Case Cursors.SizeNS
                    Return enuMousePointers.enuSizeNS
                Case Cursors.SizeNWSE
                    Return enuMousePointers.enuSizeNWSE
                Case Cursors.SizeAll
                    Return enuMousePointers.enuSizePointer
                Case Cursors.SizeWE
                    Return enuMousePointers.enuSizeWE
                Case Cursors.UpArrow
                    Return enuMousePointers.enuUpArrow
                Case Else
                    ' Any cursor not in the list, such as one built from a handle by MouseIcon, is
                    ' reported as enuCustom.
                    Return enuMousePointers.enuCustom
            End Select
        End Get
        Set(ByVal Value As enuMousePointers)
            Select Case Value
                ' enuCustom and enuIconPointer leave the cursor unchanged; the assignment to
                ' Cursor.Current at the end still runs for them.
                Case enuMousePointers.enuCustom
                Case enuMousePointers.enuIconPointer
                Case enuMousePointers.enuArrow
                    Me.Cursor = Cursors.Arrow
                Case enuMousePointers.enuArrowHourGlass
                    Me.Cursor = Cursors.WaitCursor
                Case enuMousePointers.enuArrowQuestion
                    ' There is no question-mark cursor in this mapping, so enuArrowQuestion shows
                    ' a plain arrow and reads back as enuArrow.
                    Me.Cursor = Cursors.Arrow
                Case enuMousePointers.enuCrossHair
                    Me.Cursor = Cursors.Cross
                Case enuMousePointers.enuDefault
                    Me.Cursor = Cursors.Default
                Case enuMousePointers.enuHourGlass
                    Me.Cursor = Cursors.WaitCursor
                Case enuMousePointers.enuIBeam
                    Me.Cursor = Cursors.IBeam
                Case enuMousePointers.enuNoDrop
                    Me.Cursor = Cursors.No
                Case enuMousePointers.enuSizeAll
                    Me.Cursor = Cursors.SizeAll
                Case enuMousePointers.enuSizeNESW
                    Me.Cursor = Cursors.SizeNESW
                Case enuMousePointers.enuSizeNS
                    Me.Cursor = Cursors.SizeNS
                Case enuMousePointers.enuSizeNWSE
                    Me.Cursor = Cursors.SizeNWSE
                Case enuMousePointers.enuSizePointer
                    Me.Cursor = Cursors.SizeAll
                Case enuMousePointers.enuSizeWE
                    Me.Cursor = Cursors.SizeWE
                Case enuMousePointers.enuUpArrow
                    Me.Cursor = Cursors.UpArrow

            End Select
            ' Assigning Cursor.Current applies the cursor at once, rather than waiting for the
            ' mouse to move over the form.
            System.Windows.Forms.Cursor.Current = Me.Cursor
            Return
        End Set
    End Property

    Private Overloads Property MouseIcon() As stdole.IPictureDisp Implements INSMouseForm.MouseIcon
        Get
            ' The current form cursor is converted to an OLE picture by COleConvertor.
            Return COleConvertor.IPictureDispFromCursor(Me.Cursor)
        End Get
        Set(ByVal value As stdole.IPictureDisp)
            ' The OLE picture's Handle is wrapped in an IntPtr to build a Windows Forms cursor,
            ' which is then made current immediately, as in the MousePointer setter.
            Me.Cursor = New System.Windows.Forms.Cursor(New IntPtr(value.Handle))
            System.Windows.Forms.Cursor.Current = Me.Cursor
            Return
        End Set
    End Property

    ''' <summary>
    ''' Hands the form itself to the caller as its IVTMDIMainUI. The Catch can only leave the
    ''' function without a Return, in which case it yields Nothing.
    ''' </summary>
    Public Function IVTEXE_CreateMainForm() As IVTMDIMainUI Implements IVTEXE.CreateMainForm
        Const sPROC As String = "IVTEXE_CreateMainForm"
        Dim sNativeInfo As String = String.Empty 'placeholder for info pulled from Err.LastDLLError, Err.LastDLLError, etc.

        Try

            'Means THE MAIN APP WINDOW
            Return Me

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' Stores the core object that every handler in this file delegates to. Until this has run,
    ''' goConverted is unset, and only tmrProcessSymbol_Tick is guarded against that.
    ''' </summary>
    Public Sub IVTEXE_Init(ByVal oConverted As VTBase80.IVTMDIMain) Implements IVTEXE.Init
        Const sPROC As String = "IVTEXE_Init"
        Dim sNativeInfo As String = String.Empty 'placeholder for info pulled from Err.LastDLLError, Err.LastDLLError, etc.

        Try

            'connects THIS executable to the core - keeps the entry point object passed in
            goConverted = oConverted

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeInfo, False)
        End Try
    End Sub
    ''' <summary>
    ''' Has no Try, so any exception from creating, showing or positioning the window goes straight
    ''' to the caller.
    ''' </summary>
    Private Function IVTMDIMainUI_CreateDirectXForm(ByVal nWindowID As Short, ByVal sTitle As String) As IWindowInfo Implements IVTMDIMainUI.CreateDirectXForm
        'creates a Form for a DirectX chart area
        Dim frmDirectX As New frmDirectX

        'assign the window id to this window and update the control name and caption
        CType(frmDirectX, IWindowInfo).WindowID = nWindowID
        ' Each window gets a name unique to its ID; for ID 3 the name is "frmDirectX_3".
        CType(frmDirectX, Control).Name = "frmDirectX" & "_" & nWindowID
        CType(frmDirectX, Form).Text = sTitle
        'show us and make sure we're visible
        CType(frmDirectX, Control).Show()

        'get the postion of the window in the registry or assign default size
        goGlobals.goIni.RestoreFormPosition(CType(frmDirectX, Form), CType(frmDirectX, Form).Location, CType(frmDirectX, Form).Size)

        'ensure the window is not minimized
        If CType(frmDirectX, Form).WindowState = FormWindowState.Minimized Then CType(frmDirectX, Form).WindowState = FormWindowState.Normal

        ' The window is shown before its position is restored, and the form's current Location and
        ' Size are passed to RestoreFormPosition as its starting values. A window that comes up
        ' minimized is set back to Normal, so the caller always receives a visible window.
        Return frmDirectX
    End Function
End Class
