''' <summary>
''' The dialog of a plottable's parameters and line styles (ctlPlottableSettings), or of the
''' fulcrum plot's lines. OK keeps the changes; Cancel gives back the values it started with.
''' </summary>
Public Class frmPlottable
    Inherits VTBase80.frmBase

    Private WithEvents moSettings As ctlPlottableSettings
    Private WithEvents cmdOK As Button
    Private WithEvents cmdCancel As Button
    Private moPlottable As VTBase80.CPlottableBase
    Private mafStartValues() As Single
    Private masStartStrings() As String
    Private maoStartColors() As Color
    Private manStartStyles() As VTBase80.enuLineStyle
    Private manStartWidths() As Short
    Private matFulcrum() As VTBase80.CPlottableBase.TypeFulcrumPlotInfo
    Private matFulcrumStart() As VTBase80.CPlottableBase.TypeFulcrumPlotInfo

    Public Sub New()
        FormBorderStyle = FormBorderStyle.FixedDialog
        MaximizeBox = False
        MinimizeBox = False
        StartPosition = FormStartPosition.CenterParent
        ClientSize = New Size(360, 300)
        cmdOK = New Button With {.Text = VCheck.modLocalize.TL("&OK"), .DialogResult = DialogResult.OK, .Anchor = AnchorStyles.Bottom Or AnchorStyles.Right, .Location = New Point(196, 268)}
        cmdCancel = New Button With {.Text = VCheck.modLocalize.TL("&Cancel"), .DialogResult = DialogResult.Cancel, .Anchor = AnchorStyles.Bottom Or AnchorStyles.Right, .Location = New Point(278, 268)}
        moSettings = New ctlPlottableSettings With {.Location = New Point(4, 4), .Size = New Size(352, 258), .Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right Or AnchorStyles.Bottom}
        Controls.AddRange(New Control() {moSettings, cmdOK, cmdCancel})
        AcceptButton = cmdOK
        CancelButton = cmdCancel
    End Sub

    ''' <summary>
    ''' Edits a plottable: its parameters (bShowParameters) and its lines (bShowLines).
    ''' </summary>
    Public Sub Initialize(ByVal oPlottable As VTBase80.CPlottableBase, ByVal bShowParameters As Boolean, ByVal bShowLines As Boolean)
        moPlottable = oPlottable
        Text = VCheck.modLocalize.TL("Settings for %1", oPlottable.Name)
        ReDim mafStartValues(oPlottable.NumParameters - 1), masStartStrings(oPlottable.NumParameters - 1)
        For i As Integer = 0 To oPlottable.NumParameters - 1
            mafStartValues(i) = oPlottable.ParameterValue(i)
            masStartStrings(i) = oPlottable.ParameterValueString(i)
        Next
        ReDim maoStartColors(oPlottable.NumLines - 1), manStartStyles(oPlottable.NumLines - 1), manStartWidths(oPlottable.NumLines - 1)
        For i As Integer = 0 To oPlottable.NumLines - 1
            maoStartColors(i) = oPlottable.LineColor(i)
            manStartStyles(i) = oPlottable.LineStyle(i)
            manStartWidths(i) = oPlottable.LineWidth(i)
        Next
        moSettings.Initialize(oPlottable, bShowParameters, bShowLines)
    End Sub

    ''' <summary>
    ''' Edits the lines of the fulcrum plot (their colours, widths and styles, in atInfo itself).
    ''' </summary>
    Public Sub InitializeFulcrum(ByVal atInfo() As VTBase80.CPlottableBase.TypeFulcrumPlotInfo)
        matFulcrum = atInfo
        matFulcrumStart = CType(atInfo.Clone(), VTBase80.CPlottableBase.TypeFulcrumPlotInfo())
        Text = VCheck.modLocalize.TL("Fulcrum Plot")
        moSettings.Visible = False
        Dim oTable As New TableLayoutPanel With {.Location = moSettings.Location, .Size = moSettings.Size, .Anchor = moSettings.Anchor, .ColumnCount = 4, .AutoScroll = True}
        For i As Integer = 0 To atInfo.Length - 1
            Dim nLine As Integer = i
            Dim oColor As New Button With {.Width = 40, .BackColor = ColorTranslator.FromOle(atInfo(i).nColor)}
            Dim oStyle As New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList, .Width = 90}
            oStyle.Items.AddRange(New Object() {"Solid", "Dash", "Dot", "Dash Dot", "Dash Dot Dot"})
            oStyle.SelectedIndex = CInt(atInfo(i).nStyle)
            Dim oWidth As New NumericUpDown With {.Minimum = 1, .Maximum = 10, .Width = 50, .Value = Math.Max(1, CInt(atInfo(i).nWidth))}
            AddHandler oColor.Click, Sub()
                                         Using oDialog As New ColorDialog With {.Color = oColor.BackColor}
                                             If oDialog.ShowDialog(Me) = DialogResult.OK Then
                                                 oColor.BackColor = oDialog.Color
                                                 matFulcrum(nLine).nColor = ColorTranslator.ToOle(oDialog.Color)
                                             End If
                                         End Using
                                     End Sub
            AddHandler oStyle.SelectedIndexChanged, Sub() matFulcrum(nLine).nStyle = CType(oStyle.SelectedIndex, VTBase80.enuLineStyle)
            AddHandler oWidth.ValueChanged, Sub() matFulcrum(nLine).nWidth = CShort(oWidth.Value)
            oTable.Controls.Add(New Label With {.Text = atInfo(i).sName, .AutoSize = True})
            oTable.Controls.Add(oColor)
            oTable.Controls.Add(oStyle)
            oTable.Controls.Add(oWidth)
        Next
        Controls.Add(oTable)
    End Sub

    ''' <summary>
    ''' OK with a value that is not valid keeps the dialog open.
    ''' </summary>
    Private Sub cmdOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdOK.Click
        If moPlottable IsNot Nothing AndAlso moSettings.HasErrors Then
            MsgBox(VCheck.modLocalize.TL("Current settings cannot be saved. Please fix the errors first."), MsgBoxStyle.Exclamation, Text)
            DialogResult = DialogResult.None
        End If
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdCancel.Click
        If moPlottable IsNot Nothing Then
            For i As Integer = 0 To mafStartValues.Length - 1
                moPlottable.ParameterValue(i) = mafStartValues(i)
                If masStartStrings(i) IsNot Nothing Then moPlottable.ParameterValueString(i) = masStartStrings(i)
            Next
            For i As Integer = 0 To maoStartColors.Length - 1
                moPlottable.LineColor(i) = maoStartColors(i)
                moPlottable.LineStyle(i) = manStartStyles(i)
                moPlottable.LineWidth(i) = manStartWidths(i)
            Next
        End If
        If matFulcrum IsNot Nothing Then Array.Copy(matFulcrumStart, matFulcrum, matFulcrum.Length)
    End Sub

End Class
