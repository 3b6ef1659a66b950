' A dialog for a GA block's genes, genetic-algorithm run settings and the parameters of its two
' stops. Initialize keeps the GA and stop objects given, then fills the gene editor, the numeric
' fields and a stops table from them. GetValues writes the edits back into those same objects and
' returns them with the genes. Reset deletes data through the GA at once, and Cancel does not
' bring it back. BlockReadOnly locks every editable field and the gene editor.
Option Strict On
Option Explicit On

Imports VTBase80
Imports VTUtility80
Imports VTGeneticAlgorithmSolver80

''' <summary>
''' The settings of a GA block: its genes (ctlAIEditor), how the genetic algorithm runs
''' (population, survivors, iterations, mutation rate, bins, which sides, what fitness, don't-care
''' genes, retraining) and the two stops that end the trades it learns from (their parameters).
''' The GA and stops given are edited on copies; GetValues hands the edits back after OK. Reset
''' deletes the GA's knowledge bases and/or data samples at once, as chosen in frmGAReset (005).
''' </summary>
Public Class frmBlockGASignals
    Inherits VTBase80.frmBase

    Friend tabSettings As New TabControl
    Friend tabGenes As New TabPage
    Friend tabGA As New TabPage
    Friend tabStops As New TabPage
    Friend ctlAIEditor1 As New ctlAIEditor
    Friend nudPopulation As New NumericUpDown
    Friend nudSurvivors As New NumericUpDown
    Friend nudIterations As New NumericUpDown
    Friend nudMutation As New NumericUpDown
    Friend nudDiscretization As New NumericUpDown
    Friend cboRunFor As New ComboBox
    Friend cboFitness As New ComboBox
    Friend chkDontCare As New CheckBox
    Friend chkReRun As New CheckBox
    Friend grdStops As New DataGridView
    Friend cmdOK As New Button
    Friend cmdCancel As New Button
    Friend WithEvents cmdReset As New Button

    Private mbBlockReadOnly As Boolean
    Private msPath As String = ""
    Private msUniqueID As String = ""
    Private msVBABaseName As String = ""
    ''' <summary>
    ''' Stored by Initialize and passed back unchanged by GetValues.
    ''' </summary>
    Private msVBATargetLong As String = ""
    Private msVBATargetShort As String = ""
    ''' <summary>
    ''' Changed in place by GetValues; the caller receives this same object back.
    ''' </summary>
    Private moGA As CGeneticAlgorithm
    Private moStopNBar As CStopBase
    Private moStopNPP As CStopBase
    ''' <summary>
    ''' One row per stop parameter: stop name, parameter name, value, and the parameter's index
    ''' within its stop. Only Value can be edited.
    ''' </summary>
    Private mdtStops As DataTable

    Public Sub New()
        MyBase.New()
        FormBorderStyle = FormBorderStyle.Sizable
        MinimizeBox = False
        ShowInTaskbar = False
        StartPosition = FormStartPosition.CenterParent
        ClientSize = New Size(520, 380)

        tabSettings.SetBounds(8, 8, 504, 330)
        tabSettings.Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right
        tabSettings.TabPages.AddRange(New TabPage() {tabGenes, tabGA, tabStops})

        ctlAIEditor1.SetBounds(4, 4, 488, 292)
        ctlAIEditor1.Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right
        tabGenes.Controls.Add(ctlAIEditor1)

        ' Fields sit 28 pixels apart by row number. The limits bound both what SetValue shows and
        ' what can be typed, e.g. population 10 to 30000.
        AddField(tabGA, nudPopulation, 0, 10, 30000)
        AddField(tabGA, nudSurvivors, 1, 1, 10000)
        AddField(tabGA, nudIterations, 2, 1, 1000000)
        AddField(tabGA, nudMutation, 3, 0, 100)
        AddField(tabGA, nudDiscretization, 4, 2, 50)
        ' Combo boxes get no range; AddField applies min and max only to NumericUpDown.
        AddField(tabGA, cboRunFor, 5, 0, 0)
        cboRunFor.DropDownStyle = ComboBoxStyle.DropDownList
        ' Item order must follow CGeneticAlgorithm.enuRunFor, since Initialize selects by its
        ' number and GetValues casts the index back.
        cboRunFor.Items.AddRange(New Object() {"Both", "Long", "Short"})
        AddField(tabGA, cboFitness, 6, 0, 0)
        cboFitness.DropDownStyle = ComboBoxStyle.DropDownList
        ' Item order must follow CGeneticAlgorithm.enuFitnessType, for the same reason.
        cboFitness.Items.AddRange(New Object() {"Profit per Trade", "APR", "Hit Rate", "Signal to Noise Ratio", "Profit vs. Excursion", "Signal vs. Wilders Risk", "OmniLanguage Formula"})
        ' The check boxes go below the seven field rows, in rows 7 and 8.
        chkDontCare.SetBounds(8, 8 + 7 * 28, 300, 20)
        chkReRun.SetBounds(8, 8 + 8 * 28, 300, 20)
        tabGA.Controls.AddRange(New Control() {chkDontCare, chkReRun})

        grdStops.SetBounds(4, 4, 488, 292)
        grdStops.Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right
        grdStops.AllowUserToAddRows = False
        grdStops.AllowUserToDeleteRows = False
        grdStops.RowHeadersVisible = False
        tabStops.Controls.Add(grdStops)

        cmdOK.SetBounds(356, 346, 75, 25)
        cmdOK.Anchor = AnchorStyles.Bottom Or AnchorStyles.Right
        cmdOK.DialogResult = DialogResult.OK
        cmdCancel.SetBounds(437, 346, 75, 25)
        cmdCancel.Anchor = AnchorStyles.Bottom Or AnchorStyles.Right
        cmdCancel.DialogResult = DialogResult.Cancel
        AcceptButton = cmdOK
        CancelButton = cmdCancel
        cmdReset.SetBounds(8, 346, 75, 25)
        cmdReset.Anchor = AnchorStyles.Bottom Or AnchorStyles.Left
        Controls.AddRange(New Control() {tabSettings, cmdOK, cmdCancel, cmdReset})
    End Sub

    Private Shared Sub AddField(ByVal oPage As TabPage, ByVal oField As Control, ByVal nRow As Integer, ByVal nMin As Integer, ByVal nMax As Integer)
        Dim lbl As New Label
        ' The label sits 4 pixels below its field's top so that the texts line up.
        lbl.SetBounds(8, 12 + nRow * 28, 160, 20)
        oField.SetBounds(170, 8 + nRow * 28, 180, 21)
        If TypeOf oField Is NumericUpDown Then
            CType(oField, NumericUpDown).Minimum = nMin
            CType(oField, NumericUpDown).Maximum = nMax
        End If
        ' The label is kept in Tag so that TranslateForm can set its text later.
        oField.Tag = lbl
        oPage.Controls.Add(lbl)
        oPage.Controls.Add(oField)
    End Sub

    Protected Overrides Sub TranslateForm()
        Text = TL("Genetic Algorithm Settings")
        tabGenes.Text = TL("Genes")
        tabGA.Text = TL("Genetic Algorithm")
        tabStops.Text = TL("Stops")
        CType(nudPopulation.Tag, Label).Text = TL("Population size:")
        CType(nudSurvivors.Tag, Label).Text = TL("Survivors (rules kept):")
        CType(nudIterations.Tag, Label).Text = TL("Iterations:")
        CType(nudMutation.Tag, Label).Text = TL("Mutation rate (%):")
        CType(nudDiscretization.Tag, Label).Text = TL("Bins per value:")
        CType(cboRunFor.Tag, Label).Text = TL("Train for:")
        CType(cboFitness.Tag, Label).Text = TL("Fitness:")
        chkDontCare.Text = TL("Genes may be left out of a rule (don't care)")
        chkReRun.Text = TL("Train again on the next analysis")
        cmdOK.Text = TL("OK")
        cmdCancel.Text = TL("Cancel")
        cmdReset.Text = TL("&Reset...")
    End Sub

    ''' <summary>True shows the settings without letting them change (OK then cancels).</summary>
    Public Property BlockReadOnly() As Boolean
        Get
            Return mbBlockReadOnly
        End Get
        Set(ByVal value As Boolean)
            mbBlockReadOnly = value
            ' cmdReset is included because Reset deletes data at once.
            For Each oControl As Control In New Control() {nudPopulation, nudSurvivors, nudIterations, nudMutation, nudDiscretization, cboRunFor, cboFitness, chkDontCare, chkReRun, cmdReset}
                oControl.Enabled = Not value
            Next oControl
            grdStops.ReadOnly = value
            ctlAIEditor1.EditorReadOnly = value
            If value Then cmdOK.DialogResult = DialogResult.Cancel
        End Set
    End Property

    Public Sub Initialize(ByVal sPath As String, ByVal sUniqueID As String, ByVal colGenes As Collection, ByVal oStopNBar As CStopBase, ByVal oStopNPP As CStopBase, _
                          ByVal oGA As CGeneticAlgorithm, ByVal sVBABaseName As String, ByVal sVBATargetLong As String, ByVal sVBATargetShort As String)
        msPath = sPath
        msUniqueID = sUniqueID
        msVBABaseName = If(sVBABaseName, "")
        msVBATargetLong = If(sVBATargetLong, "")
        msVBATargetShort = If(sVBATargetShort, "")
        moGA = oGA
        moStopNBar = oStopNBar
        moStopNPP = oStopNPP

        ' The editor's editability follows mbBlockReadOnly as it stands now, and a later
        ' BlockReadOnly still reaches the editor through EditorReadOnly, so either call order
        ' works. Gene names are rooted at the VBA base name plus "Gene".
        ctlAIEditor1.Initialize(colGenes, IO.Path.GetFileNameWithoutExtension(sPath), msVBABaseName & "Gene", Not mbBlockReadOnly, enuAIType.aiBPNeuralNetwork, False, True, False, Nothing)

        ' SetValue clamps each GA value into its field's range, so a population of 5 shows as 10,
        ' and GetValues would then store 10.
        SetValue(nudPopulation, oGA.PopulationSize)
        SetValue(nudSurvivors, oGA.NoOfRules)
        SetValue(nudIterations, oGA.Iterations)
        SetValue(nudMutation, oGA.MutationRate)
        SetValue(nudDiscretization, oGA.Discretization)
        ' Out-of-range enum values select the nearest end of the list.
        cboRunFor.SelectedIndex = Math.Max(0, Math.Min(2, CInt(oGA.RunFor)))
        cboFitness.SelectedIndex = Math.Max(0, Math.Min(cboFitness.Items.Count - 1, CInt(oGA.FitnessType)))
        chkDontCare.Checked = oGA.DontCare
        chkReRun.Checked = oGA.ReRun

        mdtStops = New DataTable("Stops")
        ' The read-only table columns can't be changed, which leaves only Value editable in the
        ' grid.
        mdtStops.Columns.Add("Stop", GetType(String)).ReadOnly = True
        mdtStops.Columns.Add("Parameter", GetType(String)).ReadOnly = True
        mdtStops.Columns.Add("Value", GetType(Single))
        mdtStops.Columns.Add("Index", GetType(Integer)).ReadOnly = True
        ' Either stop may be Nothing, and then it adds no rows.
        For Each oStop As CStopBase In New CStopBase() {oStopNBar, oStopNPP}
            If Not oStop Is Nothing Then
                For nParam As Integer = 0 To oStop.NumParameters - 1
                    mdtStops.Rows.Add(oStop.Name, oStop.ParameterName(nParam), oStop.ParameterValue(nParam), nParam)
                Next nParam
            End If
        Next oStop
        grdStops.DataSource = mdtStops
        ' Index is needed by GetValues but is hidden from view; the column exists because the grid
        ' generates its columns from the table.
        If grdStops.Columns.Contains("Index") Then grdStops.Columns("Index").Visible = False
    End Sub

    ''' <summary>
    ''' The user picks what to delete of what the GA has (its rules tables, its samples table) and
    ''' confirms it; the tables go from the strategy database at once. The block sees missing
    ''' samples when its dialog closes.
    ''' </summary>
    Private Sub cmdReset_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdReset.Click
        Dim bLong, bShort, bSamples As Boolean
        Dim bDeleteKBs, bDeleteSamples As Boolean

        ' Fills the three flags with whether the GA has long rules, short rules and samples.
        moGA.CheckKBs(bLong, bShort, bSamples)
        Using fc As New frmGAReset
            fc.Initialize(bLong Or bShort, bSamples)
            ' Cancelling the reset dialog deletes nothing.
            If fc.ShowDialog() <> DialogResult.OK Then Exit Sub
            fc.GetValues(bDeleteKBs, bDeleteSamples)
        End Using
        ' Deletion happens now, whether this form then ends with OK or Cancel.
        If bDeleteKBs Then moGA.DeleteKBs()
        If bDeleteSamples Then moGA.DeleteSamples()
    End Sub

    Private Shared Sub SetValue(ByVal nud As NumericUpDown, ByVal nValue As Decimal)
        nud.Value = Math.Max(nud.Minimum, Math.Min(nud.Maximum, nValue))
    End Sub

    ''' <summary>
    ''' The genes, stops and GA as edited. The GA given to Initialize gets the new settings (and
    ''' the gene count); the stops their new parameters.
    ''' </summary>
    Public Sub GetValues(ByRef colGenes As Collection, ByRef oStopNBar As CStopBase, ByRef oStopNPP As CStopBase, ByRef oGA As CGeneticAlgorithm, _
                         ByRef sVBATargetLong As String, ByRef sVBATargetShort As String)
        ' Makes a field still being typed in commit its value before it is read.
        Validate()
        ' Commits a stop value still being edited.
        grdStops.EndEdit()
        colGenes = ctlAIEditor1.GetGenes

        moGA.PopulationSize = CShort(nudPopulation.Value)
        moGA.NoOfRules = CShort(nudSurvivors.Value)
        moGA.Iterations = CInt(nudIterations.Value)
        moGA.MutationRate = CShort(nudMutation.Value)
        moGA.Discretization = CShort(nudDiscretization.Value)
        moGA.RunFor = CType(Math.Max(0, cboRunFor.SelectedIndex), CGeneticAlgorithm.enuRunFor)
        moGA.FitnessType = CType(Math.Max(0, cboFitness.SelectedIndex), CGeneticAlgorithm.enuFitnessType)
        moGA.DontCare = chkDontCare.Checked
        moGA.ReRun = chkReRun.Checked
        ' The gene count follows the edited gene list.
        moGA.Genes = CShort(colGenes.Count)
        oGA = moGA

        For Each oRow As DataRow In mdtStops.Rows
            ' A row goes to the N-bar stop when its Stop text equals that stop's name, and to the
            ' other stop otherwise.
            Dim oStop As CStopBase = If(Not moStopNBar Is Nothing AndAlso CStr(oRow("Stop")) = moStopNBar.Name, moStopNBar, moStopNPP)
            ' The stored Index is the parameter's position within its stop. An emptied Value cell
            ' leaves that parameter as it was.
            If Not oStop Is Nothing AndAlso Not IsDBNull(oRow("Value")) Then oStop.ParameterValue(CInt(oRow("Index"))) = CSng(oRow("Value"))
        Next oRow
        ' The stops returned are the objects given to Initialize, now changed.
        oStopNBar = moStopNBar
        oStopNPP = moStopNPP
        ' Both targets go back as Initialize received them.
        sVBATargetLong = msVBATargetLong
        sVBATargetShort = msVBATargetShort
    End Sub

End Class
