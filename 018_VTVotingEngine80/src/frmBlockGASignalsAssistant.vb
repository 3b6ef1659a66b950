' Builds a read-only text summary of one genetic algorithm block and shows it in a small dialog
' with a Close button. The shared AssistantText does all the work. It opens the block's GA from
' the strategy file path and id, and asks it which knowledge bases exist. It then writes the
' sample counts and, for long then short, either the rule, signal and iteration counts or a
' not-trained line. The constructor lays out the controls, puts that text in the box and clears
' the selection so nothing starts highlighted.
Option Strict On
Option Explicit On

Imports VTBase80
Imports VTUtility80
Imports VTGeneticAlgorithmSolver80

''' <summary>
''' What a GA block knows: whether it has samples and rules, how many good rules and signals each
''' side has, and each side's training history (iterations, last fitness), read from the block's
''' tables in the strategy file.
''' </summary>
Public Class frmBlockGASignalsAssistant
    Inherits VTBase80.frmBase

    Friend txtAssistant As New TextBox
    Friend cmdClose As New Button

    Public Sub New(ByVal sPath As String, ByVal sUniqueID As String)
        MyBase.New()
        StartPosition = FormStartPosition.CenterParent
        ShowInTaskbar = False
        MinimizeBox = False
        ClientSize = New Size(440, 320)
        txtAssistant.Multiline = True
        txtAssistant.ReadOnly = True
        txtAssistant.ScrollBars = ScrollBars.Vertical
        txtAssistant.SetBounds(8, 8, 424, 270)
        txtAssistant.Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right
        cmdClose.SetBounds(357, 287, 75, 25)
        cmdClose.Anchor = AnchorStyles.Bottom Or AnchorStyles.Right
        cmdClose.DialogResult = DialogResult.Cancel
        CancelButton = cmdClose
        Controls.AddRange(New Control() {txtAssistant, cmdClose})
        ' TranslateForm only sets the Close caption, so the title that carries the block id is set
        ' once here.
        Text = TL("Assistant for %1", sUniqueID)
        txtAssistant.Text = AssistantText(sPath, sUniqueID)
        txtAssistant.Select(0, 0)
    End Sub

    Protected Overrides Sub TranslateForm()
        cmdClose.Text = TL("Close")
    End Sub

    Public ReadOnly Property AssistantResult() As String
        Get
            Return txtAssistant.Text
        End Get
    End Property

    Friend Shared Function AssistantText(ByVal sPath As String, ByVal sUniqueID As String) As String
        Dim oText As New System.Text.StringBuilder
        Dim oGA As New CGeneticAlgorithm(sUniqueID, 0, sPath)
        Dim bLong, bShort, bSamples As Boolean

        ' CheckKBs fills the three flags. Sample counts are read only when bSamples is set, and a
        ' side's counts only when that side's flag is set.
        oGA.CheckKBs(bLong, bShort, bSamples)
        oText.AppendLine(TL("Genetic algorithm block %1", sUniqueID))
        oText.AppendLine()
        If bSamples Then
            oText.AppendLine(TL("Samples: %1 long, %2 short", CStr(oGA.GetDataSetSize(CGeneticAlgorithm.enuRunFor.rfLong)), CStr(oGA.GetDataSetSize(CGeneticAlgorithm.enuRunFor.rfShort))))
        Else
            oText.AppendLine(TL("No samples collected."))
        End If
        ' True is long and comes first, so the long line always precedes the short one.
        For Each bSide As Boolean In New Boolean() {True, False}
            Dim sSide As String = If(bSide, TL("Long"), TL("Short"))
            If If(bSide, bLong, bShort) Then
                Dim nIterations As Integer
                oGA.GetNoOfIterations(bSide, nIterations)
                oText.AppendLine(sSide & ": " & TL("%1 rules, %2 signals, %3 iterations", CStr(oGA.CountRules(bSide)), CStr(oGA.CountSignals(bSide)), CStr(nIterations)))
            Else
                oText.AppendLine(sSide & ": " & TL("not trained"))
            End If
        Next bSide
        Return oText.ToString
    End Function

End Class
