' Drives the options dialog's events. On load it reads a marker file and security flags to pick
' which frames and tabs show, calls LoadOptions, then moves, hides and resizes controls to close
' the gaps. On close it writes the selected tab index to the INI, and the next load reads it back.
' OK saves only after ValidateData passes. Keypress handlers limit text boxes to digits and
' control keys, and radio and check handlers keep mnVotingMethod and dependent controls in step.
' Each handler catches exceptions that FilterNativeException accepts and logs them with the text
' it puts in lsExceptionString.
Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic.Compatibility
Imports VB = Microsoft.VisualBasic
Imports VTBase80
Imports VTUtility80
Imports VTProcess80
Imports VTCore80.modMain

Partial Public Class frmOptions
    Inherits VTBase80.frmBase

	Private Sub frmOptions_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim lsExceptionString As String = String.Empty
        Try
            ' Filtering is offered only when a file named FilterOptions sits in the application
            ' folder; Chr(92) is the backslash path separator.
            mbFilteringEnabled = IO.File.Exists(modAppUtils.AppPath() & Chr(92) & "FilterOptions")

            fraOptionsSettings.Visible = True
            fraFiltering.Visible = mbFilteringEnabled

            fraOmniData.Visible = goOmniDataBatchDownload.IsOmniDataCurrentFeed

            cmbRealtimeStartup.Visible = goSecurity.AuthorizedRT
            lblRealtimeStartUp.Visible = goSecurity.AuthorizedRT

            ' Fills the controls from stored settings before the layout steps below move or hide
            ' them.
            Call LoadOptions()
            '****************************************************************************************************
            'Diable Unwanted controls and form su together
            '****************************************************************************************************
            If goSecurity.OTXpress Then
                ' Removing a page detaches it from the tab control, so every later SelectedIndex
                ' counts only the pages that remain.
                TabControlMain.TabPages.Remove(tabLabMode)
            End If

            If goSecurity.AuthorizedPRO = False Then
                TabControlMain.TabPages.Remove(tabRemote)
            End If
            ' Leading Indicator is now in Line Options
            fraSignalOptions.Visible = False

            TabControlMain.TabPages.Remove(tabToolbars)

            ' Screen Saver removed 4-6-09.
            TabControlMain.TabPages.Remove(tabScreenCapture)


            fraStartup.Controls.Remove(fraImportOption)
            tabGeneral.Controls.Add(fraImportOption)

            ' The stored index is applied after all removals, so it matches only while the same
            ' set of tabs is removed; with no stored value, 0 selects the first remaining page. A
            ' pending playback request overrides it.
            TabControlMain.SelectedIndex = goGlobals.goIni.LoadData(INI_SECT_OPTIONS, "LastTabDisplayed", 0)
            If mbStartWithPlayback Then
                TabControlMain.SelectedTab = tabPlayback
            End If

            fraChartSpeed.Visible = False
            fraCharts.Visible = False

            ' Lifts fraMisc by the distance between fraProductOptions and fraStartup, e.g. tops of
            ' 200 and 20 raise it 180 pixels.
            fraMisc.Top = fraMisc.Top - (fraProductOptions.Top - fraStartup.Top)
            fraOTRemoteSizing.Text = TL("VT Sizing")

            ' Stacks the relocated import frame under fraProductOptions at the same left and
            ' width, using its left margin as the gap, then puts fraMisc directly below it.
            fraImportOption.Width = fraProductOptions.Width
            fraImportOption.Left = fraProductOptions.Left
            fraImportOption.Top = fraProductOptions.Bottom + fraImportOption.Margin.Left
            fraMisc.Top = fraImportOption.Bottom + fraMisc.Margin.Top

            fraMTCZoom.Visible = False
            ' Shrinks the template frame by the hidden checkbox's height plus 10 so no blank band
            ' remains, e.g. 120 - 17 - 10 = 93.
            Me.fraTemplateOptions.Height = Me.fraTemplateOptions.Height - Me.chkAutomaticChartTemplate.Height - 10
            Me.chkAutomaticChartTemplate.Visible = False

            ' Without GXTrader authorization, the profile frame takes the hidden frame's left edge
            ' and widens to span from lblInformNew's left to cmbInformMeAbout's right.
            If goSecurity.AuthorizedGXTrader = False Then
                fraStartupOther.Visible = False
                fraStartupProfile.Width = cmbInformMeAbout.Right - lblInformNew.Left
                fraStartupProfile.Left = fraStartupOther.Left
            Else
                chkFoliofnStartup.Visible = False
            End If
            fraStartupProfile.Visible = True
            chkFLSeparate.Visible = False


            ' chkAskRTConnect takes the spot of the hidden chkFLSeparate, and chkConfirmClose
            ' moves up to the realtime label's row.
            chkAskRTConnect.Location = chkFLSeparate.Location
            chkConfirmClose.Top = lblRealtimeStartUp.Top
            chkBoostPriority.Visible = False
            chkUserInteractionOptimizations.Visible = False
            ' The realtime startup label and combo are hidden here whatever AuthorizedRT set
            ' above, and fraMisc drops the combo's height.
            lblRealtimeStartUp.Visible = False
            cmbRealtimeStartup.Visible = False
            fraMisc.Height = fraMisc.Height - cmbRealtimeStartup.Height

            ' Height is the bottom of the tabGroupSignal page plus the OK button, the caption
            ' height of a fixed dialog, and 25 pixels of padding.
            Me.Height = Me.TabControlMain.TabPages("tabGroupSignal").Bottom + cmdOK.Height + VTUtility80.modAppUtils.GetCaptionHeight(System.Windows.Forms.FormBorderStyle.FixedDialog) + 25

        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, lsExceptionString)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & lsExceptionString, True)
        End Try
	End Sub

	Private Sub frmOptions_Closed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Closed
        Dim lsExceptionString As String = String.Empty
        Try
            ' Saved on Closed, so the next load reopens on the same page.
            goGlobals.goIni.SaveData(INI_SECT_OPTIONS, "LastTabDisplayed", TabControlMain.SelectedIndex)

        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, lsExceptionString)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & lsExceptionString, True)
        End Try
	End Sub

	Private Sub optConsensus_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles optConsensus.CheckedChanged
        Dim lsExceptionString As String = String.Empty
        Try
            ' The consensus controls follow the radio button, and they are enabled only while it
            ' is checked.
            EnableSingalConsensusControls(optConsensus.Checked)

        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, lsExceptionString)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & lsExceptionString, True)
        End Try
	End Sub

	''' <summary>
	''' Fires for the button being cleared and for the one being set, and reads the final state each
	''' time. All wins over at-least, and majority is the fallback, including when no button is
	''' checked.
	''' </summary>
	Private Sub VotingMethod(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles optVoteMajority.CheckedChanged, optVoteAtLeast.CheckedChanged, optVoteAll.CheckedChanged
        Dim lsExceptionString As String = String.Empty
        Try
            If optVoteAll.Checked = True Then
                mnVotingMethod = enuGroupVotingMethod.GROUP_VOTE_ALL
                Exit Sub
            End If

            If optVoteAtLeast.Checked = True Then
                mnVotingMethod = enuGroupVotingMethod.GROUP_VOTE_AT_LEAST
                Exit Sub
            End If

            'Default
            mnVotingMethod = enuGroupVotingMethod.GROUP_VOTE_MAJORITY

        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, lsExceptionString)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & lsExceptionString, True)
        End Try
	End Sub

	Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        Dim lsExceptionString As String = String.Empty
        Try
            ' When validation fails the dialog stays open, nothing is saved and DialogResult is
            ' left unchanged.
            If Not ValidateData() Then Exit Sub
            Call SaveOptions()
            ' Setting DialogResult on a modal form closes it, which then raises Closed.
            Me.DialogResult = DialogResult.OK

        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, lsExceptionString)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & lsExceptionString, True)
        End Try
	End Sub

    Private Sub txtSigTolerance_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtSigTolerance.KeyPress
        Dim lsExceptionString As String = String.Empty
        Try
            ' Digits and control keys such as backspace pass through; any other typed character is
            ' discarded by marking the event handled.
            If Not Char.IsDigit(e.KeyChar) AndAlso Not Char.IsControl(e.KeyChar) Then
                e.Handled = True
            End If

        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, lsExceptionString)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & lsExceptionString, True)
        End Try
    End Sub

    Private Sub txtConnectTime_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtConnectTime.KeyPress
        Dim lsExceptionString As String = String.Empty
        Try
            ' Same digit filter as the tolerance box.
            If Not Char.IsDigit(e.KeyChar) AndAlso Not Char.IsControl(e.KeyChar) Then
                e.Handled = True
            End If

        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, lsExceptionString)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & lsExceptionString, True)
        End Try
    End Sub

    Private Sub txtZoom_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtZoom.KeyPress
        Dim lsExceptionString As String = String.Empty
        Try
            ' Same digit filter as the tolerance box.
            If Not Char.IsDigit(e.KeyChar) AndAlso Not Char.IsControl(e.KeyChar) Then
                e.Handled = True
            End If

        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, lsExceptionString)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & lsExceptionString, True)
        End Try
    End Sub

    Private Sub optMultiTimeframeCandles_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles optMultiTimeframeCandles.CheckedChanged
        Dim lsExceptionString As String = String.Empty
        Try
            ' Reads optMultiTimeframeZoom rather than the sender, so this handler and the zoom
            ' handler give the panel the same state: enabled only while the zoom option is
            ' selected.
            pnlMTCZoom.Enabled = optMultiTimeframeZoom.Checked

        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, lsExceptionString)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & lsExceptionString, True)
        End Try
    End Sub

    Private Sub optMultiTimeframeZoom_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles optMultiTimeframeZoom.CheckedChanged
        Dim lsExceptionString As String = String.Empty
        Try
            ' Enabled only while this option is checked. Its host frame fraMTCZoom is hidden on
            ' load.
            pnlMTCZoom.Enabled = optMultiTimeframeZoom.Checked

        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, lsExceptionString)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & lsExceptionString, True)
        End Try
    End Sub

    Private Sub chkMTCEnabled_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkMTCEnabled.CheckedChanged
        Dim lsExceptionString As String = String.Empty
        Try
            ' The minimum pixels-per-bar box is editable only while multi-timeframe candles are
            ' enabled.
            txtMinMTCPixelsPerBar.Enabled = chkMTCEnabled.Checked

        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, lsExceptionString)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & lsExceptionString, True)
        End Try
    End Sub

    <Obsolete("To be used only from VB6!")>
    Public Sub ShowVB6()
        Dim lsExceptionString As String = String.Empty
        Try
            ' Shows the dialog modally and discards the DialogResult, so a caller learns nothing
            ' about OK versus cancel from this method.
            ShowDialog()

        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, lsExceptionString)
            ' Passes False in the final argument, whereas the event handlers pass True.
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & lsExceptionString, False)
        End Try
    End Sub

End Class
