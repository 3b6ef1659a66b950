' A dialog that edits a trained GA block's gene disable flags and accuracy settings, handing them
' back through GetValues only after OK. The constructor splits the genes into two check lists, one
' per side, and records each item's gene number in manLongGenes and manShortGenes. GetValues uses
' those numbers to map the ticks back onto the genes in their original order. Accuracy editing is
' left to ctlGAAccuracy, which works on a cloned array until OK.
Option Strict On
Option Explicit On

Imports VTBase80
Imports VTUtility80
Imports VTGeneticAlgorithmSolver80

''' <summary>
''' Edits how a trained GA block's knowledge base is read: which genes each side's rules ignore
''' (the genes tab, when the fitness allows it) and the accuracy the rules must reach (the canned
''' levels and their limits, ctlGAAccuracy). GetValues gives the genes with their disabled flags
''' and the accuracy settings; Cancel gives them back unchanged.
''' </summary>
Friend Class frmBlockGAKBEditor
    Inherits VTBase80.frmBase

    Friend tabKB As New TabControl
    Friend tabAccuracy As New TabPage
    Friend tabGenes As New TabPage
    Friend ctlGAAccuracy1 As New ctlGAAccuracy
    Friend lstLong As New CheckedListBox
    Friend lstShort As New CheckedListBox
    Friend lblLong As New Label
    Friend lblShort As New Label
    Friend lblInfo As New Label
    Friend cmdOK As New Button
    Friend cmdCancel As New Button

    ''' <summary>
    ''' The genes as given; GetValues builds a new collection from them with the ticked flags.
    ''' </summary>
    Private mcolGenes As Collection
    Private mnCannedSetting As CBlockGASignals.enuCannedAccuracy
    Private matCannedSettings() As CGeneticAlgorithm.TypeGALookup
    ''' <summary>
    ''' Item i of lstLong shows gene number manLongGenes(i), 1-based. Example: a long-only, a
    ''' short-only and a both-sides gene give long [1, 3] and short [2, 3].
    ''' </summary>
    Private ReadOnly manLongGenes As New List(Of Integer)
    Private ReadOnly manShortGenes As New List(Of Integer)

    Public Sub New(ByVal colGenes As Collection, ByVal sPath As String, ByVal sUniqueID As String, ByVal bMayHaveTrainingData As Boolean, ByVal sVBABaseName As String, _
                   ByVal nDiscretization As Short, ByVal nMinActiveGenes As Integer, ByVal nCannedSetting As CBlockGASignals.enuCannedAccuracy, _
                   ByVal atCannedSettings() As CGeneticAlgorithm.TypeGALookup, ByVal bEnableDisableGenesTab As Boolean)
        MyBase.New()
        mcolGenes = colGenes
        mnCannedSetting = nCannedSetting
        ' The control writes into the array it is given, so it gets a copy until OK.
        matCannedSettings = CType(atCannedSettings.Clone, CGeneticAlgorithm.TypeGALookup())

        FormBorderStyle = FormBorderStyle.FixedDialog
        MaximizeBox = False
        MinimizeBox = False
        ShowInTaskbar = False
        StartPosition = FormStartPosition.CenterParent
        ClientSize = New Size(480, 400)
        tabKB.SetBounds(8, 8, 464, 330)
        tabKB.TabPages.AddRange(New TabPage() {tabAccuracy, tabGenes})
        ctlGAAccuracy1.SetBounds(4, 4, 448, 292)
        tabAccuracy.Controls.Add(ctlGAAccuracy1)
        ctlGAAccuracy1.Initialize(nCannedSetting, matCannedSettings)

        lblLong.SetBounds(4, 4, 220, 18)
        lstLong.SetBounds(4, 24, 220, 270)
        lblShort.SetBounds(232, 4, 220, 18)
        lstShort.SetBounds(232, 24, 220, 270)
        lstLong.CheckOnClick = True
        lstShort.CheckOnClick = True
        tabGenes.Controls.AddRange(New Control() {lblLong, lstLong, lblShort, lstShort})
        ' A disabled tab still shows the ticks but they can't change, so GetValues returns the
        ' flags as given.
        tabGenes.Enabled = bEnableDisableGenesTab

        Dim nGene As Integer
        ' colGenes must not be Nothing here.
        For Each tInput As TypeInput In colGenes
            nGene += 1
            Dim sText As String = nGene & ": " & tInput.sFormula
            ' A gene for both sides passes both tests and appears in both lists.
            If tInput.nSignal <> enuAISignalType.aiShort Then
                manLongGenes.Add(nGene)
                ' A ticked item means the gene is disabled for that side.
                lstLong.Items.Add(sText, tInput.bDisabledLong)
            End If
            If tInput.nSignal <> enuAISignalType.aiLong Then
                manShortGenes.Add(nGene)
                lstShort.Items.Add(sText, tInput.bDisabledShort)
            End If
        Next tInput

        lblInfo.SetBounds(8, 344, 300, 48)
        lblInfo.Text = TL("Bins per value: %1. Genes a rule must use: %2.", CStr(nDiscretization), CStr(nMinActiveGenes)) & _
                       If(bMayHaveTrainingData, "", vbCrLf & TL("The GA has not been trained yet."))
        cmdOK.SetBounds(316, 366, 75, 25)
        cmdOK.DialogResult = DialogResult.OK
        cmdCancel.SetBounds(397, 366, 75, 25)
        cmdCancel.DialogResult = DialogResult.Cancel
        AcceptButton = cmdOK
        CancelButton = cmdCancel
        Controls.AddRange(New Control() {tabKB, lblInfo, cmdOK, cmdCancel})
    End Sub

    Protected Overrides Sub TranslateForm()
        Text = TL("Knowledge Base")
        tabAccuracy.Text = TL("Accuracy")
        tabGenes.Text = TL("Disable Genes")
        lblLong.Text = TL("Ignored by the long rules:")
        lblShort.Text = TL("Ignored by the short rules:")
        cmdOK.Text = TL("OK")
        cmdCancel.Text = TL("Cancel")
    End Sub

    ''' <summary>
    ''' After OK: the genes with the disabled flags ticked, and the accuracy settings. Otherwise
    ''' nothing changes.
    ''' </summary>
    Public Sub GetValues(ByRef colGenes As Collection, ByRef nCannedSetting As CBlockGASignals.enuCannedAccuracy, ByRef atCannedSettings() As CGeneticAlgorithm.TypeGALookup)
        ' Cancel or closing leaves all three ByRef arguments as the caller had them.
        If DialogResult <> DialogResult.OK Then Exit Sub
        ' The control writes into the copies held here, which are then handed to the caller.
        ctlGAAccuracy1.GetValues(mnCannedSetting, matCannedSettings)
        nCannedSetting = mnCannedSetting
        atCannedSettings = matCannedSettings

        Dim colNew As New Collection
        Dim nGene As Integer
        ' Genes are counted in the same order as in the constructor, so nGene matches the numbers
        ' stored there.
        For Each tInput As TypeInput In mcolGenes
            nGene += 1
            ' IndexOf -1 means the gene is not in that side's list, so its flag keeps its old
            ' value.
            Dim nLong As Integer = manLongGenes.IndexOf(nGene)
            Dim nShort As Integer = manShortGenes.IndexOf(nGene)
            If nLong >= 0 Then tInput.bDisabledLong = lstLong.GetItemChecked(nLong)
            If nShort >= 0 Then tInput.bDisabledShort = lstShort.GetItemChecked(nShort)
            colNew.Add(tInput)
        Next tInput
        colGenes = colNew
    End Sub

End Class
