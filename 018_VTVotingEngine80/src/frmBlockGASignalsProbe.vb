' Formats what a GA probe found on one bar into a fixed-width text report and shows it with Report
' and Close buttons. The constructor keeps the probe and the signal type array for the Report
' button, then fills the box from the shared ProbeText. ProbeText writes the rule's statistics,
' the parameters of the two optional stops and one row per gene of the side that signalled. Report
' hands the probe's rule and side, with the kept signal types, to DisplayRuleInfo on the
' GeneticAlgorithm property. That property has to be set by the caller before the button is
' clicked, because nothing in this form sets it.
Option Strict On
Option Explicit On

Imports VTBase80
Imports VTUtility80
Imports VTGeneticAlgorithmSolver80

''' <summary>
''' The GA block's probe on one bar: the rule that signalled there (its side, number, hit rate,
''' fitness, profit, APR, hits, deviation) and, for each gene of that side, its value on the bar,
''' the bin it falls in and the bin the rule asks for (any, when the rule ignores the gene). Report
''' shows the rule's report: the samples of the GA's data that the rule selects (the GA solver's
''' DisplayRuleInfo, on the block's GA).
''' </summary>
Public Class frmBlockGASignalsProbe
    Inherits VTBase80.frmBase

    Friend txtProbe As New TextBox
    Friend cmdClose As New Button
    Friend WithEvents cmdReport As New Button

    Private moProbe As CAIProbe
    Private manSignalType() As Integer

    ''' <summary>
    ''' The block's GA, whose rule the probe found.
    ''' </summary>
    Public Property GeneticAlgorithm As CGeneticAlgorithm

    Public Sub New(ByVal colGenes As Collection, ByVal oProbe As CAIProbe, ByVal nFitness As CGeneticAlgorithm.enuFitnessType, ByVal sPath As String, ByVal sUniqueID As String, _
                   ByVal oStopNBar As CStopBase, ByVal oStopNPP As CStopBase, ByVal anSignalType() As Integer)
        MyBase.New()
        StartPosition = FormStartPosition.CenterParent
        ShowInTaskbar = False
        MinimizeBox = False
        ClientSize = New Size(480, 360)
        txtProbe.Multiline = True
        txtProbe.ReadOnly = True
        txtProbe.ScrollBars = ScrollBars.Both
        ' Wrap is off and the font is monospaced so the padded labels and the gene columns line
        ' up.
        txtProbe.WordWrap = False
        txtProbe.Font = New Font(FontFamily.GenericMonospace, 9)
        txtProbe.SetBounds(8, 8, 464, 310)
        txtProbe.Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right
        cmdClose.SetBounds(397, 327, 75, 25)
        cmdClose.Anchor = AnchorStyles.Bottom Or AnchorStyles.Right
        cmdClose.DialogResult = DialogResult.Cancel
        CancelButton = cmdClose
        cmdReport.SetBounds(316, 327, 75, 25)
        cmdReport.Anchor = AnchorStyles.Bottom Or AnchorStyles.Right
        Controls.AddRange(New Control() {txtProbe, cmdReport, cmdClose})
        moProbe = oProbe
        manSignalType = anSignalType
        txtProbe.Text = ProbeText(colGenes, oProbe, nFitness, oStopNBar, oStopNPP)
        txtProbe.Select(0, 0)
    End Sub

    Protected Overrides Sub TranslateForm()
        Text = TL("Genetic Algorithm Probe")
        cmdClose.Text = TL("Close")
        cmdReport.Text = TL("&Report")
    End Sub

    Private Sub cmdReport_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdReport.Click
        GeneticAlgorithm.DisplayRuleInfo(moProbe.Rule, moProbe.LongSig, manSignalType)
    End Sub

    Public ReadOnly Property ProbeResult() As String
        Get
            Return txtProbe.Text
        End Get
    End Property

    Friend Shared Function ProbeText(ByVal colGenes As Collection, ByVal oProbe As CAIProbe, ByVal nFitness As CGeneticAlgorithm.enuFitnessType, _
                                     ByVal oStopNBar As CStopBase, ByVal oStopNPP As CStopBase) As String
        Dim oText As New System.Text.StringBuilder
        ' Labels are padded to 16 characters. PadRight never truncates, so a longer label, such as
        ' a fitness name or a stop parameter, pushes its value further right.
        oText.AppendLine("Bar:".PadRight(16) & oProbe.Rec)
        oText.AppendLine("Signal:".PadRight(16) & If(oProbe.LongSig, "Long", "Short"))
        oText.AppendLine("Rule:".PadRight(16) & oProbe.Rule)
        oText.AppendLine("Hit rate:".PadRight(16) & oProbe.HitRate)
        oText.AppendLine(("Fitness (" & nFitness.ToString & "):").PadRight(16) & oProbe.Fitness)
        oText.AppendLine("Profit/trade:".PadRight(16) & oProbe.ProfitPerTrade)
        oText.AppendLine("APR:".PadRight(16) & oProbe.APR)
        oText.AppendLine("Hits:".PadRight(16) & oProbe.Hits)
        oText.AppendLine("Std. deviation:".PadRight(16) & oProbe.StdDev)
        ' Either stop may be Nothing. The N-bar stop's parameters come before the NPP stop's.
        For Each oStop As CStopBase In New CStopBase() {oStopNBar, oStopNPP}
            If Not oStop Is Nothing Then
                For nParam As Integer = 0 To oStop.NumParameters - 1
                    oText.AppendLine((oStop.Name & " " & oStop.ParameterName(nParam) & ":").PadRight(16) & oStop.ParameterValue(nParam))
                Next nParam
            End If
        Next oStop
        oText.AppendLine()
        ' The header widths of 28, 12 and 6 match the padding of each gene row below.
        oText.AppendLine("Gene".PadRight(28) & "Value".PadRight(12) & "Bin".PadRight(6) & "Rule")

        ' nGene counts only the genes that are shown, so it is the gene's position within the
        ' probed side, which is how AIResults and RuleReqBin are indexed.
        Dim nGene As Integer
        For Each tInput As TypeInput In colGenes
            ' A gene is kept unless it belongs only to the other side. For a long probe over genes
            ' that are long-only, short-only and both, the first and third are shown as positions
            ' 0 and 1. The short-only gene neither prints nor advances nGene.
            If (oProbe.LongSig And tInput.nSignal <> enuAISignalType.aiShort) Or (Not oProbe.LongSig And tInput.nSignal <> enuAISignalType.aiLong) Then
                Dim sValue As String = "", sBin As String = "", sRule As String = ""
                ' When the probe holds fewer results or required bins than there are genes, the
                ' missing columns are left blank instead of failing. A required bin of -1 prints
                ' as any.
                If nGene < oProbe.AIResults.Count Then
                    sValue = oProbe.AIResults(nGene).Value.ToString
                    sBin = oProbe.AIResults(nGene).Bin.ToString
                End If
                If Not oProbe.RuleReqBin Is Nothing AndAlso nGene < oProbe.RuleReqBin.Length Then
                    sRule = If(oProbe.RuleReqBin(nGene) = -1, "any", oProbe.RuleReqBin(nGene).ToString)
                End If
                oText.AppendLine((tInput.nNumber & ": " & tInput.sFormula).PadRight(28) & sValue.PadRight(12) & sBin.PadRight(6) & sRule)
                nGene += 1
            End If
        Next tInput
        Return oText.ToString
    End Function

End Class
