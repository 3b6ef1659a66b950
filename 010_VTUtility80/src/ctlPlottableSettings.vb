''' <summary>
''' The settings of a plottable (indicator, system, stop): a row a parameter (its value, checked
''' against its range) and a row a line (colour, style, width). Every change goes straight into the
''' plottable and is told: ParamChanged with the parameter's index, SymbolChanged for a symbol
''' parameter, DisplaySettingsChanged for a line. HasErrors is True while a value is not valid.
''' </summary>
Public Class ctlPlottableSettings
    Inherits VTBase80.ctlBase

    ''' <summary>
    ''' nParam is the index of the parameter that changed. RestoreDefaultValues raises it with -1,
    ''' meaning any parameter may have changed.
    ''' </summary>
    Public Event ParamChanged(ByVal nParam As Integer)
    Public Event SymbolChanged()
    Public Event DisplaySettingsChanged()

    Private moPlottable As VTBase80.CPlottableBase
    Private mbShowParameters As Boolean
    Private mbShowLines As Boolean
    ''' <summary>
    ''' True while ShowValues rebuilds the rows. The change handlers return at once while it is set,
    ''' so building the rows writes nothing into the plottable and raises no events.
    ''' </summary>
    Private mbLoading As Boolean
    ''' <summary>
    ''' Four columns: a line's label, colour, style and width. A parameter's box spans the last
    ''' three columns, so each parameter and each line takes a row of its own.
    ''' </summary>
    Private ReadOnly moTable As New TableLayoutPanel With {.Dock = DockStyle.Fill, .AutoScroll = True, .ColumnCount = 4}
    Private ReadOnly moErrors As New ErrorProvider
    ''' <summary>
    ''' The parameter boxes of the current rows, which HasErrors checks. They are replaced on each
    ''' rebuild.
    ''' </summary>
    Private ReadOnly mcolParamBoxes As New List(Of TextBox)

    Public Sub New()
        Controls.Add(moTable)
    End Sub

    ''' <summary>
    ''' Shows a plottable's parameters (bShowParameters) and its lines (bShowLines).
    ''' </summary>
    Public Sub Initialize(ByVal oPlottable As VTBase80.CPlottableBase, ByVal bShowParameters As Boolean, ByVal bShowLines As Boolean)
        ' The flags are set before Plottable, because its setter calls ShowValues, which reads
        ' them.
        mbShowParameters = bShowParameters
        mbShowLines = bShowLines
        Plottable = oPlottable
    End Sub

    ''' <summary>
    ''' The plottable the settings are of; setting it shows its values.
    ''' </summary>
    Public Property Plottable() As VTBase80.CPlottableBase
        Get
            Return moPlottable
        End Get
        Set(ByVal Value As VTBase80.CPlottableBase)
            moPlottable = Value
            ShowValues()
        End Set
    End Property

    ''' <summary>
    ''' True while a parameter's text is not a valid value.
    ''' </summary>
    Public ReadOnly Property HasErrors() As Boolean
        Get
            For Each oBox As TextBox In mcolParamBoxes
                ' GetError gives "" for a box with no error set, so only a marked box counts.
                If moErrors.GetError(oBox).Length > 0 Then Return True
            Next
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Gives the plottable (oDefaults, or a new one of its class) the default parameters and
    ''' line styles back.
    ''' </summary>
    Public Sub RestoreDefaultValues(ByVal oDefaults As VTBase80.CPlottableBase)
        If moPlottable Is Nothing Then Exit Sub
        ' A default instance is made through the parameterless constructor of the plottable's own
        ' class.
        If oDefaults Is Nothing Then oDefaults = CType(Activator.CreateInstance(moPlottable.GetType()), VTBase80.CPlottableBase)
        ' Only the parameters both plottables have are copied. For example, 5 against 3 copies the
        ' first 3.
        For i As Integer = 0 To Math.Min(moPlottable.NumParameters, oDefaults.NumParameters) - 1
            If moPlottable.ParameterType(i) = VTBase80.enuParamType.enuParamTypeString Then
                moPlottable.ParameterValueString(i) = oDefaults.ParameterValueString(i)
            Else
                moPlottable.ParameterValue(i) = oDefaults.ParameterValue(i)
            End If
        Next
        For i As Integer = 0 To moPlottable.NumLines - 1
            ' Line colours and styles come from moPlottable's own defaults, not from oDefaults;
            ' line widths are left as they are.
            moPlottable.LineColor(i) = moPlottable.LineColorDefault(i)
            moPlottable.LineStyle(i) = moPlottable.LineStyleDefault(i)
        Next
        ShowValues()
        RaiseEvent ParamChanged(-1)
    End Sub

    Private Sub ShowValues()
        mbLoading = True
        ' Everything is cleared, including error marks, because the boxes they belonged to are
        ' discarded.
        moTable.Controls.Clear()
        moTable.RowStyles.Clear()
        mcolParamBoxes.Clear()
        moErrors.Clear()
        If moPlottable Is Nothing Then
            mbLoading = False
            Exit Sub
        End If

        If mbShowParameters Then
            For i As Integer = 0 To moPlottable.NumParameters - 1
                ' Each control's Tag holds its index, and the handlers read it back to know which
                ' parameter or line to write.
                Dim nParam As Integer = i
                Dim oBox As New TextBox With {.Width = 120, .Tag = nParam}
                If moPlottable.ParameterType(i) = VTBase80.enuParamType.enuParamTypeString Then
                    oBox.Text = moPlottable.ParameterValueString(i)
                Else
                    oBox.Text = moPlottable.ParameterValue(i).ToString()
                End If
                ' A parameter the plottable marks as not editable is shown in a disabled box.
                oBox.Enabled = moPlottable.ParameterEditable(i)
                AddHandler oBox.TextChanged, AddressOf ParamBox_TextChanged
                mcolParamBoxes.Add(oBox)
                moTable.Controls.Add(New Label With {.Text = moPlottable.ParameterName(i), .AutoSize = True})
                moTable.Controls.Add(oBox)
                moTable.SetColumnSpan(oBox, 3)
            Next
        End If

        If mbShowLines Then
            For i As Integer = 0 To moPlottable.NumLines - 1
                Dim nLine As Integer = i
                Dim oColor As New Button With {.Width = 40, .BackColor = moPlottable.LineColor(i), .Tag = nLine}
                Dim oStyle As New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList, .Width = 90, .Tag = nLine}
                oStyle.Items.AddRange(New Object() {"Solid", "Dash", "Dot", "Dash Dot", "Dash Dot Dot"})
                ' The list's position is the style's enum value, so the five entries must stay in
                ' the enum's order.
                oStyle.SelectedIndex = CInt(moPlottable.LineStyle(i))
                ' A width under 1 is shown as 1.
                Dim oWidth As New NumericUpDown With {.Minimum = 1, .Maximum = 10, .Width = 50, .Value = Math.Max(1, CInt(moPlottable.LineWidth(i))), .Tag = nLine}
                AddHandler oColor.Click, AddressOf LineColor_Click
                AddHandler oStyle.SelectedIndexChanged, AddressOf LineStyle_Changed
                AddHandler oWidth.ValueChanged, AddressOf LineWidth_Changed
                moTable.Controls.Add(New Label With {.Text = VCheck.modLocalize.TL("Line %1", i + 1), .AutoSize = True})
                moTable.Controls.Add(oColor)
                moTable.Controls.Add(oStyle)
                moTable.Controls.Add(oWidth)
            Next
        End If
        mbLoading = False
    End Sub

    ''' <summary>
    ''' A valid value goes into the plottable; an empty or bad one is marked and kept out.
    ''' </summary>
    Private Sub ParamBox_TextChanged(ByVal sender As Object, ByVal e As EventArgs)
        ' mbLoading is tested before the plottable is used, so rows built for a Nothing plottable
        ' never reach here.
        If mbLoading Then Exit Sub
        Dim oBox As TextBox = CType(sender, TextBox)
        Dim nParam As Integer = CInt(oBox.Tag)
        Dim fValue As Single

        ' A string parameter accepts any text, clears its mark and raises SymbolChanged instead of
        ' ParamChanged.
        If moPlottable.ParameterType(nParam) = VTBase80.enuParamType.enuParamTypeString Then
            moErrors.SetError(oBox, "")
            moPlottable.ParameterValueString(nParam) = oBox.Text
            RaiseEvent SymbolChanged()
            Exit Sub
        End If

        ' The text is parsed by the current culture's rules. A mark is left and the plottable
        ' keeps its previous value.
        If Not Single.TryParse(oBox.Text, fValue) Then
            moErrors.SetError(oBox, VCheck.modLocalize.TL("Please enter a number."))
            Exit Sub
        End If
        ' The range is enforced only when the minimum is below the maximum; equal bounds mean no
        ' range. For example, with 1 to 100, "150" is marked and not stored, while "50" is stored.
        If moPlottable.ParameterMinValue(nParam) < moPlottable.ParameterMaxValue(nParam) AndAlso (fValue < moPlottable.ParameterMinValue(nParam) Or fValue > moPlottable.ParameterMaxValue(nParam)) Then
            moErrors.SetError(oBox, VCheck.modLocalize.TL("The value must be from %1 to %2.", moPlottable.ParameterMinValue(nParam), moPlottable.ParameterMaxValue(nParam)))
            Exit Sub
        End If
        moErrors.SetError(oBox, "")
        moPlottable.ParameterValue(nParam) = fValue
        RaiseEvent ParamChanged(nParam)
    End Sub

    Private Sub LineColor_Click(ByVal sender As Object, ByVal e As EventArgs)
        Dim oButton As Button = CType(sender, Button)
        ' The dialog is disposed by Using. A cancelled choice exits before DisplaySettingsChanged,
        ' changing nothing.
        Using oDialog As New ColorDialog With {.Color = oButton.BackColor}
            If oDialog.ShowDialog(Me) <> DialogResult.OK Then Exit Sub
            oButton.BackColor = oDialog.Color
            moPlottable.LineColor(CInt(oButton.Tag)) = oDialog.Color
        End Using
        RaiseEvent DisplaySettingsChanged()
    End Sub

    Private Sub LineStyle_Changed(ByVal sender As Object, ByVal e As EventArgs)
        If mbLoading Then Exit Sub
        Dim oStyle As ComboBox = CType(sender, ComboBox)
        moPlottable.LineStyle(CInt(oStyle.Tag)) = CType(oStyle.SelectedIndex, VTBase80.enuLineStyle)
        RaiseEvent DisplaySettingsChanged()
    End Sub

    Private Sub LineWidth_Changed(ByVal sender As Object, ByVal e As EventArgs)
        If mbLoading Then Exit Sub
        Dim oWidth As NumericUpDown = CType(sender, NumericUpDown)
        ' The box keeps its value between 1 and 10, so CShort cannot overflow.
        moPlottable.LineWidth(CInt(oWidth.Tag)) = CShort(oWidth.Value)
        RaiseEvent DisplaySettingsChanged()
    End Sub

End Class
