' A modal dialog that edits a plottable's parameters and line styling through an embedded settings
' control, redrawing the chart as edits happen and rolling them back if they are not kept. Before
' the dialog opens, the plottable is cloned into moCopy as a snapshot. The control's change events
' mark the form dirty and redraw through RecalcPlot. On a close without OK, the form may ask
' whether to save; otherwise it restores the snapshot through ReverseChanges. ShowForm binds a
' chart plot and picture and shows the dialog itself. The plottable overload of Initialize sets up
' a parameter-only mode without chart redraws and is followed by ShowSettingsForm.
#Region "Imports"

Imports System.Runtime.InteropServices
Imports VTProcess80
Imports VTBase80
Imports VTUtility80.modAppUtils

#End Region

<ComClass("E08034BE-09BF-4826-B594-DBCDFEE4522B", "3F2AF6DC-851E-436F-AD67-83A48DFE78E9")>
Partial Public Class frmPlottableSettings
    Inherits frmBase

#Region "Private Declarations"

    ''' <summary>
    ''' Declared WithEvents so the control's ParamChanged, SymbolChanged and DisplaySettingsChanged
    ''' events reach the handlers at the end of the class.
    ''' </summary>
    Private WithEvents ctlPlottableSettings As New ctlPlottableSettings
    ''' <summary>
    ''' Only ShowForm sets this and moPicture. In parameter-only mode both stay Nothing, which is
    ''' why RecalcPlot returns early there.
    ''' </summary>
    Private moPlot As IOTSystemPlotEx
    Private moPicture As IOTPicture
    ''' <summary>
    ''' The plottable being edited in place. After a full recalc, RecalcPlot replaces it with the
    ''' plot's current child.
    ''' </summary>
    Private moPlottable As CPlottableBase
    ''' <summary>
    ''' Snapshot of the plottable taken before any edit. ReverseChanges copies values back from it,
    ''' and it is disposed once ShowDialog returns.
    ''' </summary>
    Private moCopy As CPlottableBase
    ''' <summary>
    ''' Set by the plottable overload of Initialize. It makes RecalcPlot a no-op.
    ''' </summary>
    Private mbParamSettingOnly As Boolean
    ''' <summary>
    ''' Set by the Cancel button so that the Closing handler skips the save prompt and reverts
    ''' directly.
    ''' </summary>
    Private mbCancel As Boolean
    ''' <summary>
    ''' Set by every change event from the control. A close without OK prompts to save only when
    ''' this is True.
    ''' </summary>
    Private mbChanges As Boolean
    ''' <summary>
    ''' Once True, no shown code resets it, so every later redraw in this dialog is a full recalc.
    ''' </summary>
    Private mbRecalcAll As Boolean
    Private mbLower As Boolean

#End Region

#Region "Overrides"

    ''' <summary>
    ''' The caption includes the plottable's name when one is set, and only a generic caption
    ''' otherwise.
    ''' </summary>
    Protected Overrides Sub TranslateForm()
        cmdOK.Text = TL("&OK")
        cmdCancel.Text = TL("&Cancel")
        cmdDefaultValues.Text = TL("Restore &Defaults")

        If Not moPlottable Is Nothing Then
            Me.Text = TL("Settings for " & moPlottable.Name)
        Else
            Me.Text = TL("Settings for ")
        End If

        lblctlPlottableSettings.Text = TL("lblctlPlottableSettings")

    End Sub

#End Region

#Region "Initialization"

    Public Overloads Sub Initialize(ByVal sSettings As String)
        Const sPROC As String = "ShowForm"  'don't translate

        Dim sPointer As String = String.Empty

        Try

        Catch excep As System.Exception When FilterNativeException(IntPtr.Zero, sPointer)
            LogError(excep, Err.Number, Err.Description, excep.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sPointer)
        End Try

    End Sub

    ''' <summary>
    ''' Prepares the form to edit a plottable without a chart. ShowSettingsForm must be called
    ''' afterwards to show it.
    ''' </summary>
    Public Overloads Sub Initialize(ByVal oPlottable As CPlottableBase, ByVal sProgId As String)

        Const sPROC As String = "ShowForm"  'don't translate

        Dim sPointer As String = String.Empty

        Try

            ' A Nothing plottable returns quietly and leaves the form unprepared.
            If oPlottable Is Nothing Then Return

            mbParamSettingOnly = True

            ctlPlottableSettings.SetControlSize(lblctlPlottableSettings)

            moPlottable = oPlottable
            ' The clone is taken before the control is bound, so the snapshot holds the values
            ' from before any edit.
            moCopy = CChartTemplate.ClonePlottable(moPlottable, sProgId)

            ctlPlottableSettings.Initialize(moPlottable, True, False)

            ' Layout: the buttons sit 4 pixels below the control, and the form height adds the
            ' caption height plus a 4 pixel margin. The form is pinned 5 pixels from the left and
            ' centred vertically. For example, with a working area at top 0 and 1000 high, a
            ' 400-high form gets Top 300.
            cmdOK.Top = ctlPlottableSettings.Top + ctlPlottableSettings.Height + 4

            cmdCancel.Top = cmdOK.Top
            cmdDefaultValues.Top = cmdOK.Top
            Me.Height = cmdOK.Top + cmdOK.Height + GetCaptionHeight(Me.FormBorderStyle) + 4
            Me.Left = 5
            Me.Top = SystemInformation.WorkingArea.Top + (SystemInformation.WorkingArea.Height - Me.Height) \ 2

            ' The Dynamic Target plottable gets no Restore Defaults button.
            If moPlottable.Name = "Dynamic Target" Then
                cmdDefaultValues.Visible = False
            End If

        Catch excep As System.Exception When FilterNativeException(IntPtr.Zero, sPointer)
            LogError(excep, Err.Number, Err.Description, excep.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sPointer)
        End Try

    End Sub

    ''' <summary>
    ''' Returns True only for an OK result. If an exception is logged, the function keeps its
    ''' default False.
    ''' </summary>
    Public Function ShowSettingsForm() As Boolean
        Const sPROC As String = "ShowSettingsForm"  'don't translate

        Dim sPointer As String = String.Empty

        Try

            Dim eDR As DialogResult = Me.ShowDialog()

            If Not moCopy Is Nothing Then moCopy.Dispose()
            ShowSettingsForm = (eDR = Windows.Forms.DialogResult.OK)

        Catch excep As System.Exception When FilterNativeException(IntPtr.Zero, sPointer)
            LogError(excep, Err.Number, Err.Description, excep.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sPointer)
        End Try

    End Function

    ''' <summary>
    ''' Binds the dialog to a chart plot and picture, lays it out and shows it modally. Returns True
    ''' only when the dialog closes with OK.
    ''' </summary>
    Public Function ShowForm(ByVal oPlot As IOTSystemPlotEx, ByVal oPicture As IOTPicture) As Boolean
        Const sPROC As String = "ShowForm"  'don't translate

        Dim sPointer As String = String.Empty

        Try

            ' Returns False before any state is set when the plot's child is not a CPlottableBase.
            If Not TypeOf oPlot.GetChild Is CPlottableBase Then Return False

            ctlPlottableSettings.SetControlSize(lblctlPlottableSettings)

            moPlot = oPlot
            moPicture = oPicture
            moPlottable = CType(oPlot.GetChild(), CPlottableBase)
            moCopy = CChartTemplate.ClonePlottable(moPlottable, oPlot.ProgID)
            Me.Text = TL("Settings for ") & CType(oPlot.GetChild(), CPlottableBase).Name

            ' The second argument is False only for the Dynamic Target plottable.
            ctlPlottableSettings.Initialize(moPlottable, moPlottable.Name <> "Dynamic Target", True)
            If moPlottable.Name = "Dynamic Target" Then
                cmdDefaultValues.Visible = False
            End If

            cmdOK.Top = ctlPlottableSettings.Top + ctlPlottableSettings.Height + 4

            cmdCancel.Top = cmdOK.Top
            cmdDefaultValues.Top = cmdOK.Top
            Me.Height = cmdOK.Top + cmdOK.Height + GetCaptionHeight(Me.FormBorderStyle) + 4
            Me.Left = 5
            Me.Top = SystemInformation.WorkingArea.Top + (SystemInformation.WorkingArea.Height - Me.Height) \ 2

            Dim eDR As DialogResult = Me.ShowDialog()

            ' By this point the Closing handler has already used the snapshot for any revert.
            moCopy.Dispose()
            ShowForm = (eDR = Windows.Forms.DialogResult.OK)

        Catch excep As System.Exception When FilterNativeException(IntPtr.Zero, sPointer)
            LogError(excep, Err.Number, Err.Description, excep.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sPointer)
        End Try

    End Function

#End Region

#Region "Private Functions"

    ''' <summary>
    ''' Restores every parameter, choosing the string or numeric accessor by parameter type, plus
    ''' each line's color, style and width from the snapshot, then redraws. Any double parameter
    ''' forces a full recalc. The loops rely on the clone having the same parameter and line counts
    ''' as the live plottable.
    ''' </summary>
    Private Sub ReverseChanges()

        If moPlottable Is Nothing Then Return

        Dim i As Integer
        For i = 0 To moPlottable.NumParameters - 1
            If moPlottable.ParameterType(i) = enuParamType.eParamDouble Then
                mbRecalcAll = True
            End If

            If moPlottable.ParameterType(i) = enuParamType.eParamString Then
                moPlottable.ParameterValueString(i) = moCopy.ParameterValueString(i)
            Else
                moPlottable.ParameterValue(i) = moCopy.ParameterValue(i)
            End If
        Next

        For i = 0 To moPlottable.NumLines - 1
            moPlottable.LineColor(i) = moCopy.LineColor(i)
            moPlottable.LineStyle(i) = moCopy.LineStyle(i)
            moPlottable.LineWidth(i) = moCopy.LineWidth(i)
        Next

        RecalcPlot(mbRecalcAll)

    End Sub

    ''' <summary>
    ''' Does nothing in parameter-only mode. A full recalc recalculates the axis and independent
    ''' plots, while otherwise only dependent plots are recalculated.
    ''' </summary>
    Private Sub RecalcPlot(ByVal bRecalcAll As Boolean)

        If mbParamSettingOnly Then Return

        If bRecalcAll Then
            moPicture.RecalcChart(enuRecalcChart.eRecalcAxisAndIndependentPlots, moPlot)
            ' After a full recalc the plot's child is read again, and the control is pointed at
            ' it. Later edits and reverts then act on the object the chart now holds.
            moPlottable = CType(moPlot.GetChild, CPlottableBase)
            ctlPlottableSettings.Plottable = moPlottable
        Else
            moPicture.RecalcChart(enuRecalcChart.eRecalcDependentPlotsOnly, moPlot)
        End If
    End Sub

#End Region

#Region "Public Functions"

    Public Function GetIndicatorInfo(ByRef sSettings As String) As Boolean
        Const sPROC As String = "GetIndicatorInfo"  'don't translate

        Dim sPointer As String = String.Empty

        Try


            GetIndicatorInfo = False 'not valid upon cancel, or we calc values here and return True
        Catch excep As System.Exception When FilterNativeException(IntPtr.Zero, sPointer)
            LogError(excep, Err.Number, Err.Description, excep.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sPointer)
        End Try

    End Function

#End Region

#Region "Form Events"

    ''' <summary>
    ''' mbCancel is set before Close so that the Closing handler reverts without asking to save.
    ''' </summary>
    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Const sPROC As String = "cmdCancel_Click"  'don't translate

        Dim sPointer As String = String.Empty

        Try

            mbCancel = True

            Me.Close()

        Catch excep As System.Exception When FilterNativeException(IntPtr.Zero, sPointer)
            LogError(excep, Err.Number, Err.Description, excep.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sPointer, True)
        End Try

    End Sub

    Private Sub cmdDefaultValues_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdDefaultValues.Click
        Const sPROC As String = "cmdDefaultValues_Click"   'don't translate

        Dim sPointer As String = String.Empty

        Try


            ' Defaults are restored through the control, and the chart is then redrawn using the
            ' current recalc flag.
            ctlPlottableSettings.RestoreDefaultValues(Nothing)

            RecalcPlot(mbRecalcAll)

        Catch excep As System.Exception When FilterNativeException(IntPtr.Zero, sPointer)
            LogError(excep, Err.Number, Err.Description, excep.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sPointer, True)
        End Try

    End Sub

    ''' <summary>
    ''' With an OK result, a close is refused while the control reports errors. Without OK, unsaved
    ''' changes prompt Yes/No/Cancel. Yes keeps the edits, unless errors block the close. Cancel
    ''' keeps the dialog open. No falls through to the revert, as do a button cancel and an
    ''' unchanged form.
    ''' </summary>
    Private Sub frmPlottableSettings_Closing(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        Const sPROC As String = "frmPlottableSettings_Closing"   'don't translate

        Dim sPointer As String = String.Empty

        Try

            If Me.DialogResult = DialogResult.OK Then
                If ctlPlottableSettings.HasErrors Then
                    MsgBox(TL("Current settings cannot be saved. Please fix the errors first."), MsgBoxStyle.Exclamation, "Invalid Settings for " & moPlottable.Name)
                    e.Cancel = True
                    Return
                End If
            Else
                If mbChanges And Not mbCancel Then
                    mbCancel = False

                    Dim eResult As MsgBoxResult
                    eResult = MsgBox("Do you want to save the changes?", MsgBoxStyle.YesNoCancel, "Save Changes?")
                    If eResult = MsgBoxResult.Yes Then
                        If ctlPlottableSettings.HasErrors Then
                            MsgBox(TL("Current settings cannot be saved. Please fix the errors first."), MsgBoxStyle.Exclamation, "Invalid Settings for " & moPlottable.Name)
                            e.Cancel = True
                        End If
                        Return
                    ElseIf eResult = MsgBoxResult.Cancel Then
                        e.Cancel = True
                        Return
                    End If
                End If

                ReverseChanges()
            End If

        Catch excep As System.Exception When FilterNativeException(IntPtr.Zero, sPointer)
            LogError(excep, Err.Number, Err.Description, excep.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sPointer, True)
        End Try

    End Sub

    ''' <summary>
    ''' A negative index skips the type check but still redraws and marks the form changed.
    ''' </summary>
    Private Sub ctlPlottableSettings_ParamChanged(ByVal nParam As Integer) Handles ctlPlottableSettings.ParamChanged
        Const sPROC As String = "ctlPlottableSettings_ParamChanged"   'don't translate

        Dim sPointer As String = String.Empty

        Try

            If nParam >= 0 Then
                ' Editing a double or string parameter switches on full recalcs. For example,
                ' after a double parameter changes, later symbol or display changes also trigger
                ' full recalcs.
                mbRecalcAll = mbRecalcAll Or moPlottable.ParameterType(nParam) = enuParamType.eParamDouble Or moPlottable.ParameterType(nParam) = enuParamType.eParamString
            End If

            RecalcPlot(mbRecalcAll)

            mbChanges = True

        Catch excep As System.Exception When FilterNativeException(IntPtr.Zero, sPointer)
            LogError(excep, Err.Number, Err.Description, excep.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sPointer, True)
        End Try

    End Sub

    ''' <summary>
    ''' Redraws with the current recalc flag and marks the form changed, so closing without OK will
    ''' prompt.
    ''' </summary>
    Private Sub ctlPlottableSettings_SymbolChanged() Handles ctlPlottableSettings.SymbolChanged
        Const sPROC As String = "ctlPlottableSettings_SymbolChanged"   'don't translate

        Dim sPointer As String = String.Empty

        Try

            RecalcPlot(mbRecalcAll)

            mbChanges = True


        Catch excep As System.Exception When FilterNativeException(IntPtr.Zero, sPointer)
            LogError(excep, Err.Number, Err.Description, excep.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sPointer, True)
        End Try

    End Sub

    ''' <summary>
    ''' Redraws with the current recalc flag and marks the form changed, as the symbol handler does.
    ''' </summary>
    Private Sub ctlPlottableSettings_DisplaySettingsChanged() Handles ctlPlottableSettings.DisplaySettingsChanged
        Const sPROC As String = "ctlPlottableSettings_DisplaySettingsChanged"   'don't translate

        Dim sPointer As String = String.Empty

        Try

            RecalcPlot(mbRecalcAll)

            mbChanges = True


        Catch excep As System.Exception When FilterNativeException(IntPtr.Zero, sPointer)
            LogError(excep, Err.Number, Err.Description, excep.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sPointer, True)
        End Try

    End Sub

#End Region


End Class
