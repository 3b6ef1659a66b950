' Edits the accuracy thresholds used to filter knowledge base rules, keeping one threshold record
' per canned level (Custom, Low, Medium, High) in an array indexed by the level enum. Initialize
' stores the level and array, then InitFilter checks the matching radio button and fills the ten
' text boxes from that level's record. When the user picks another radio button, the handler saves
' the text boxes into the old level's slot, switches the level, reloads the boxes from the new
' slot and raises DisplayRuleInfo. GetValues saves the boxes into the current slot and returns the
' level and array. mbSemaphore keeps InitFilter's own radio changes from re-entering the handler.
Imports VTBase80

'''<exclude/>
Partial Friend Class ctlGAAccuracy
    Inherits VTBase80.ctlBase

#Region " Windows Form Designer generated code "

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

#End Region

#Region " Member variables "

    ''' <summary>
    ''' Raised after a radio switch has reloaded the text boxes, so the host can refresh what it
    ''' shows for the newly selected level.
    ''' </summary>
    Public Event DisplayRuleInfo()

    ''' <summary>
    ''' Currently selected level; it is also the index into matCannedSettings, so every enum value
    ''' used must be a valid index of that array.
    ''' </summary>
    Private mnCannedSetting As CBlockGASignals.enuCannedAccuracy
    ''' <summary>
    ''' Holds the caller's array reference from Initialize, so slot writes made here also land in
    ''' the caller's array.
    ''' </summary>
    Private matCannedSettings() As VTGeneticAlgorithmSolver80.CGeneticAlgorithm.TypeGALookup
    ''' <summary>
    ''' True while InitFilter sets radio buttons, so CannedSettingChanged ignores those changes
    ''' instead of saving and reloading partway through loading.
    ''' </summary>
    Private mbSemaphore As Boolean

#End Region

#Region " User controls code "

#Region " Form data methods "

    Protected Overloads Overrides Sub TranslateForm()
        fraLookup.Text = TL("Knowledge Base Lookup")
        fraCannedSettings.Text = TL("Canned Settings")
        lblMinValues.Text = TL("Minimum Requirements:")
        lblProfitPerTrade.Text = TL("Profit per Trade:")
        lblHitRate.Text = TL("Hit Rate:")
        lblAPR.Text = TL("APR:")
        lblHits.Text = TL("Hits:")
        lblStdDeviation.Text = TL("Max Std. Deviation:")
        lblSNR.Text = TL("Signal to Noise Ratio:")
        lblExcursion.Text = TL("Profit vs. Excursion:")
        lblWildersRisk.Text = TL("Signal vs. Wilders Risk:")
        lblBarsInTrade.Text = TL("Max Bars in Trade:")
        lblActiveGenes.Text = TL("Active Genes:")
        optCannedHigh.Text = TL("High")
        optCannedMedium.Text = TL("Medium")
        optCannedLow.Text = TL("Low")
        optCannedCustom.Text = TL("Custom")
        lbltargetAccuracy.Text = TL("Target Accuracy")

        ToolTip1.SetToolTip(Me.txtAPR, TL("Enter the minimum APR to consider a KB rule."))
        ToolTip1.SetToolTip(Me.txtHitRate, TL("Enter the minimum HitRate to consider a KB rule."))
        ToolTip1.SetToolTip(Me.txtHits, TL("Enter the minimum Number of Hist to consider a KB rule."))
        ToolTip1.SetToolTip(Me.txtProfitPerTrade, TL("Enter the minimum Profit per Trade to consider a KB rule."))
        ToolTip1.SetToolTip(Me.txtStdDeviation, TL("Enter the maximum standard deviation to consider a KB rule."))

        ToolTip1.SetToolTip(Me.optCannedHigh, TL("Canned settings producing the lowest number of signals with the highest profit/accuracy."))
        ToolTip1.SetToolTip(Me.optCannedMedium, TL("Canned settings producing a medium number of signals with a high profit/accuracy."))
        ToolTip1.SetToolTip(Me.optCannedLow, TL("Canned settings producing the highest number of signals with a high profit/accuracy."))
        ToolTip1.SetToolTip(Me.optCannedCustom, TL("Custom settings"))
    End Sub

#End Region

    ''' <summary>
    ''' Must run before GetValues or any radio switch, because both index matCannedSettings, which
    ''' stays Nothing until this call.
    ''' </summary>
    Friend Sub Initialize(ByVal nCannedSetting As CBlockGASignals.enuCannedAccuracy, ByVal atCannedSettings() As VTGeneticAlgorithmSolver80.CGeneticAlgorithm.TypeGALookup)
        mnCannedSetting = nCannedSetting
        matCannedSettings = atCannedSettings
        InitFilter()
    End Sub

    ''' <summary>
    ''' Only the selected level's slot is rebuilt from the text boxes; the other levels keep
    ''' whatever was saved during earlier radio switches. ValidateInput is not called here.
    ''' </summary>
    Friend Sub GetValues(ByRef nCannedSetting As CBlockGASignals.enuCannedAccuracy, ByRef atCannedSettings() As VTGeneticAlgorithmSolver80.CGeneticAlgorithm.TypeGALookup)
        GetCannedValue()
        ' A fresh record is filled and then replaces the slot, rather than the slot's old record
        ' being updated in place.
        Dim tCurrentSettings As New VTGeneticAlgorithmSolver80.CGeneticAlgorithm.TypeGALookup
        GetFilterValues(tCurrentSettings, False)
        matCannedSettings(mnCannedSetting) = tCurrentSettings
        nCannedSetting = mnCannedSetting
        atCannedSettings = matCannedSettings
    End Sub

    ''' <summary>
    ''' A threshold whose Enable flag is off is shown as a blank box, which ValidateInput accepts.
    ''' </summary>
    Private Sub InitFilter()
        Try
            ' Setting Checked below raises CheckedChanged synchronously; without this flag the
            ' handler would save the half-loaded boxes into a slot and call InitFilter again.
            mbSemaphore = True
            'canned setting
            Select Case mnCannedSetting
                Case CBlockGASignals.enuCannedAccuracy.enuCustom
                    optCannedCustom.Checked = True
                Case CBlockGASignals.enuCannedAccuracy.enuLow
                    optCannedLow.Checked = True
                Case CBlockGASignals.enuCannedAccuracy.enuMedium
                    optCannedMedium.Checked = True
                Case CBlockGASignals.enuCannedAccuracy.enuHigh
                    optCannedHigh.Checked = True
                ' Unknown values show the Custom button, but the lookups below still index with
                ' the unchanged mnCannedSetting.
                Case Else
                    optCannedCustom.Checked = True
            End Select

            If matCannedSettings(mnCannedSetting).EnableMinAPR Then
                txtAPR.Text = matCannedSettings(mnCannedSetting).MinAPR.ToString
            Else
                txtAPR.Text = TL("")
            End If

            If matCannedSettings(mnCannedSetting).EnableMinHitRate Then
                txtHitRate.Text = matCannedSettings(mnCannedSetting).MinHitRate.ToString
            Else
                txtHitRate.Text = TL("")
            End If

            If matCannedSettings(mnCannedSetting).EnableMinHits Then
                txtHits.Text = matCannedSettings(mnCannedSetting).MinHits.ToString
            Else
                txtHits.Text = TL("")
            End If

            If matCannedSettings(mnCannedSetting).EnableMinPPT Then
                txtProfitPerTrade.Text = matCannedSettings(mnCannedSetting).MinPPT.ToString
            Else
                txtProfitPerTrade.Text = TL("")
            End If

            If matCannedSettings(mnCannedSetting).EnableMaxDeviation Then
                txtStdDeviation.Text = matCannedSettings(mnCannedSetting).MaxDeviation.ToString
            Else
                txtStdDeviation.Text = TL("")
            End If

            If matCannedSettings(mnCannedSetting).EnableMinSNR Then
                txtSNR.Text = matCannedSettings(mnCannedSetting).MinSNR.ToString
            Else
                txtSNR.Text = TL("")
            End If

            If matCannedSettings(mnCannedSetting).EnableMinExcursion Then
                txtExcursion.Text = matCannedSettings(mnCannedSetting).MinExcursion.ToString
            Else
                txtExcursion.Text = TL("")
            End If

            If matCannedSettings(mnCannedSetting).EnableMinWildersRisk Then
                txtWildersRisk.Text = matCannedSettings(mnCannedSetting).MinWildersRisk.ToString
            Else
                txtWildersRisk.Text = TL("")
            End If

            If matCannedSettings(mnCannedSetting).EnableMaxBarsInTrade Then
                txtBarsInTrade.Text = matCannedSettings(mnCannedSetting).MaxBarsInTrade.ToString
            Else
                txtBarsInTrade.Text = TL("")
            End If

            If matCannedSettings(mnCannedSetting).EnableMinNumActiveGenes Then
                txtActiveGenes.Text = matCannedSettings(mnCannedSetting).MinNumActiveGenes.ToString
            Else
                txtActiveGenes.Text = TL("")
            End If

        Finally
            ' Cleared in Finally so a failed lookup cannot leave the radio handler disabled for
            ' good.
            mbSemaphore = False
        End Try
    End Sub

    ''' <summary>
    ''' The first checked button in the order Custom, Low, Medium, High decides the level; if none
    ''' is checked, the level falls back to Custom.
    ''' </summary>
    Private Sub GetCannedValue()
        Select Case True
            Case optCannedCustom.Checked
                mnCannedSetting = CBlockGASignals.enuCannedAccuracy.enuCustom

            Case optCannedLow.Checked
                mnCannedSetting = CBlockGASignals.enuCannedAccuracy.enuLow

            Case optCannedMedium.Checked
                mnCannedSetting = CBlockGASignals.enuCannedAccuracy.enuMedium

            Case optCannedHigh.Checked
                mnCannedSetting = CBlockGASignals.enuCannedAccuracy.enuHigh

            Case Else
                mnCannedSetting = CBlockGASignals.enuCannedAccuracy.enuCustom

        End Select
    End Sub

    ''' <summary>
    ''' Blank or whitespace-only boxes are skipped because of Trim. The first failing box shows a
    ''' message and exits, leaving the default False result, so True comes only when every non-blank
    ''' box passes.
    ''' </summary>
    Public Function ValidateInput() As Boolean
        If Len(Trim(txtProfitPerTrade.Text)) > 0 Then
            If Not IsNumeric(Trim(txtProfitPerTrade.Text)) Then
                MsgBox(TL("The minimum profit per trade needs to be a numeric value!"), MsgBoxStyle.Exclamation)
                Exit Function
            End If
        End If

        If Len(Trim(txtHitRate.Text)) > 0 Then
            If Not IsNumeric(Trim(txtHitRate.Text)) Then
                MsgBox(TL("The minimum hitrate needs to be a numeric value!"), MsgBoxStyle.Exclamation)
                Exit Function
            Else
                ' The value is rounded, so "100.4" passes as 100 while "100.6" becomes 101 and is rejected.
                Dim nHitRate As Double = Math.Round(CDbl(Trim(txtHitRate.Text)))
                If nHitRate < 0 Or nHitRate > 100 Then
                    MsgBox(TL("The minimum hitrate needs to be between 0 and 100!"), MsgBoxStyle.Exclamation)
                    Exit Function
                End If
            End If
        End If

        If Len(Trim(txtAPR.Text)) > 0 Then
            If Not IsNumeric(Trim(txtAPR.Text)) Then
                MsgBox(TL("The minimum APR needs to be a numeric value!"), MsgBoxStyle.Exclamation)
                Exit Function
            End If
        End If

        If Len(Trim(txtHits.Text)) > 0 Then
            If Not IsNumeric(Trim(txtHits.Text)) Then
                MsgBox(TL("The minimum number of hits needs to be a numeric value!"), MsgBoxStyle.Exclamation)
                Exit Function
            Else
                ' Rounded like the hit rate, so "-0.4" becomes 0 and passes while "-0.6" becomes
                ' -1 and is rejected.
                Dim m_nHits As Double = Math.Round(CDbl(Trim(txtHits.Text)))
                If m_nHits < 0 Then
                    MsgBox(TL("The minimum number of hits cannot be negative!"), MsgBoxStyle.Exclamation)
                    Exit Function
                ElseIf m_nHits > Integer.MaxValue Then
                    MsgBox(TL("The minimum number of hits is too large!"), MsgBoxStyle.Exclamation)
                    Exit Function
                End If
            End If
        End If

        If Len(Trim(txtStdDeviation.Text)) > 0 Then
            If Not IsNumeric(Trim(txtStdDeviation.Text)) Then
                MsgBox(TL("The maximum standard deviation needs to be a numeric value!"), MsgBoxStyle.Exclamation)
                Exit Function
            End If
        End If

        If Len(Trim(txtSNR.Text)) > 0 Then
            If Not IsNumeric(Trim(txtSNR.Text)) Then
                MsgBox(TL("The minimum signal to noise ratio needs to be a numeric value!"), MsgBoxStyle.Exclamation)
                Exit Function
            End If
        End If

        If Len(Trim(txtExcursion.Text)) > 0 Then
            If Not IsNumeric(Trim(txtExcursion.Text)) Then
                MsgBox(TL("The minimum profit vs. excursion needs to be a numeric value!"), MsgBoxStyle.Exclamation)
                Exit Function
            End If
        End If

        If Len(Trim(txtWildersRisk.Text)) > 0 Then
            If Not IsNumeric(Trim(txtWildersRisk.Text)) Then
                MsgBox(TL("The minimum signal vs. Wilders risk needs to be a numeric value!"), MsgBoxStyle.Exclamation)
                Exit Function
            End If
        End If

        If Len(Trim(txtActiveGenes.Text)) > 0 Then
            If Not IsNumeric(Trim(txtActiveGenes.Text)) Then
                MsgBox(TL("The minimum number of active genes needs to be a numeric value!"), MsgBoxStyle.Exclamation)
                Exit Function
            End If
        End If

        If Len(Trim(txtBarsInTrade.Text)) > 0 Then
            If Not IsNumeric(Trim(txtBarsInTrade.Text)) Then
                MsgBox(TL("The minimum average numbers of bars in trade needs to be a numeric value!"), MsgBoxStyle.Exclamation)
                Exit Function
            End If
        End If
        ValidateInput = True
    End Function

#Region " Control events "

    ''' <summary>
    ''' A switch raises CheckedChanged twice, once for the button being unchecked and once for the
    ''' button being checked; only the newly checked one passes the Checked test. At that moment
    ''' mnCannedSetting still holds the old level.
    ''' </summary>
    Private Sub CannedSettingChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles optCannedCustom.CheckedChanged, optCannedLow.CheckedChanged, optCannedMedium.CheckedChanged, optCannedHigh.CheckedChanged
        Dim sErrorDescription As String = String.Empty
        Try
            Dim rdoButton As RadioButton = CType(sender, RadioButton)

            ' Placed before any other work so programmatic changes made by InitFilter do nothing
            ' here.
            If mbSemaphore Then Exit Sub
            If rdoButton.Checked Then
                'need to get old values before updating!
                GetFilterValues(matCannedSettings(mnCannedSetting), True)

                GetCannedValue()
                InitFilter()
                RaiseEvent DisplayRuleInfo()
            End If

        Catch ex As System.Exception When FilterNativeException(IntPtr.Zero, sErrorDescription)
            Call LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbNewLine + vbNewLine + "NATIVE EXCEPTION INFO/STACK:" + vbNewLine + sErrorDescription, True)
        End Try
    End Sub

#End Region

#End Region

End Class
