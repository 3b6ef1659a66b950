Option Strict On
Option Explicit On

Imports VTBase80
Imports VTUtility80
Imports VTGeneticAlgorithmSolver80

''' <summary>
''' Trains the genetic algorithm on the samples the block collected (its _Data table) and shows
''' how far it got: for each side RunFor asks for, the samples of that side and its genes are read,
''' rescaled into the GA's grid, and the population evolves for the GA's iterations, each
''' iteration's fitness and rule count saved; the grid is saved at the end. Cancel stops after the
''' iteration running.
''' </summary>
Public Class frmGARun
    Inherits VTBase80.frmBase

    Friend lblSide As New Label
    Friend lblIteration As New Label
    Friend lblRules As New Label
    Friend prgIterations As New ProgressBar
    Friend WithEvents cmdCancel As New Button

    Private moGA As CGeneticAlgorithm
    Private mbCancel As Boolean
    Private mnRulesLong As Integer
    Private mnRulesShort As Integer

    Public Sub New(ByVal oGA As CGeneticAlgorithm)
        MyBase.New()
        moGA = oGA
        FormBorderStyle = FormBorderStyle.FixedDialog
        ControlBox = False
        ShowInTaskbar = False
        StartPosition = FormStartPosition.CenterScreen
        ClientSize = New Size(360, 130)
        lblSide.SetBounds(8, 8, 344, 18)
        lblIteration.SetBounds(8, 30, 344, 18)
        lblRules.SetBounds(8, 52, 344, 18)
        prgIterations.SetBounds(8, 74, 344, 16)
        cmdCancel.SetBounds(277, 98, 75, 25)
        Controls.AddRange(New Control() {lblSide, lblIteration, lblRules, prgIterations, cmdCancel})
    End Sub

    Protected Overrides Sub TranslateForm()
        Text = TL("Genetic Algorithm")
        cmdCancel.Text = TL("Cancel")
    End Sub

    ''' <summary>The good rules found for a side by the last Run.</summary>
    Public ReadOnly Property RulesFound(ByVal bLong As Boolean) As Integer
        Get
            Return If(bLong, mnRulesLong, mnRulesShort)
        End Get
    End Property

    ''' <summary>
    ''' Trains oGA for the sides its RunFor asks for. anSignalTypes gives each gene's side by
    ''' gene number (0 both, 1 long, 2 short). With bResume a side with a knowledge base goes on
    ''' from its good rules and iteration count; otherwise the side starts anew. True when some
    ''' side was trained.
    ''' </summary>
    Public Function Run(ByVal oGA As CGeneticAlgorithm, ByVal anSignalTypes() As Integer, ByVal bResume As Boolean) As Boolean
        Dim sStack As String = String.Empty
        Dim bTrained As Boolean
        Try
            moGA = oGA
            mbCancel = False
            If anSignalTypes Is Nothing OrElse anSignalTypes.Length < 2 Then Return False
            oGA.Genes = CShort(anSignalTypes.Length - 1)

            If oGA.RunFor <> CGeneticAlgorithm.enuRunFor.rfShort Then bTrained = TrainSide(True, anSignalTypes, bResume) Or bTrained
            If oGA.RunFor <> CGeneticAlgorithm.enuRunFor.rfLong And Not mbCancel Then bTrained = TrainSide(False, anSignalTypes, bResume) Or bTrained
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sStack, False)
        End Try
        Return bTrained
    End Function

    Private Function TrainSide(ByVal bLong As Boolean, ByVal anSignalTypes() As Integer, ByVal bResume As Boolean) As Boolean
        Dim afData(,) As Single = Nothing
        Dim afProfit() As Single = Nothing, afAPR() As Single = Nothing, anBars() As Integer = Nothing
        Dim afSNR() As Single = Nothing, afExcursion() As Single = Nothing, afWildersRisk() As Single = Nothing, afVBATarget() As Single = Nothing
        Dim nGenes As Integer
        Dim nRecs As Integer
        Dim nRules As Integer
        Dim fHighest As Single
        Dim nFirst As Integer = 1
        Dim bHasLong, bHasShort, bSamples As Boolean

        nRecs = LoadSamples(moGA, bLong, anSignalTypes, afData, afProfit, afAPR, anBars, afSNR, afExcursion, afWildersRisk, afVBATarget, nGenes)
        If nRecs = 0 Or nGenes = 0 Then Return False

        lblSide.Text = TL(If(bLong, "Long rules", "Short rules")) & ": " & nRecs & " " & TL("samples")
        prgIterations.Maximum = Math.Max(1, moGA.Iterations)
        prgIterations.Value = 0
        Application.DoEvents()

        moGA.CheckKBs(bHasLong, bHasShort, bSamples)
        If bResume And If(bLong, bHasLong, bHasShort) Then
            Dim nDone As Integer
            moGA.GetNoOfIterations(bLong, nDone)
            nFirst = nDone + 1
            moGA.LoadGoodRules(bLong, nGenes)
        Else
            bResume = False
            moGA.DeleteRulesTable(bLong)
            moGA.DeleteGridTable(bLong)
            moGA.CreateInfoTable(bLong)
        End If

        If Not moGA.RescaleDataSet(nGenes, nRecs, afData, bLong) Then Return False
        moGA.InitializePopulation(Not bResume, nGenes, bLong)

        For nIter As Integer = nFirst To nFirst + moGA.Iterations - 1
            moGA.CalculateFitness(afData, afProfit, afAPR, anBars, afSNR, afExcursion, afWildersRisk, afVBATarget, nRecs, nGenes)
            Dim fFitness As Single = moGA.OrderByFitness(nRules, bLong, nGenes, fHighest)
            moGA.SaveInfo(bLong, nIter, fFitness, nRules, anSignalTypes)
            moGA.Evolve(bLong, nGenes)

            lblIteration.Text = TL("Iteration") & " " & nIter
            lblRules.Text = TL("Rules found") & ": " & nRules
            prgIterations.Value = Math.Min(prgIterations.Maximum, nIter - nFirst + 1)
            Application.DoEvents()
            If mbCancel Then Exit For
        Next nIter

        moGA.SaveGrid(nGenes, bLong)
        If bLong Then mnRulesLong = nRules Else mnRulesShort = nRules
        Return True
    End Function

    ''' <summary>
    ''' The side's samples from the GA's _Data table (those voted for the side or for both): the
    ''' side's genes by (gene, sample), and each sample's trade measures. The sample count comes
    ''' back; nGenes is the side's gene count.
    ''' </summary>
    Friend Shared Function LoadSamples(ByVal oGA As CGeneticAlgorithm, ByVal bLong As Boolean, ByVal anSignalTypes() As Integer, ByRef afData(,) As Single, _
                                       ByRef afProfit() As Single, ByRef afAPR() As Single, ByRef anBars() As Integer, ByRef afSNR() As Single, _
                                       ByRef afExcursion() As Single, ByRef afWildersRisk() As Single, ByRef afVBATarget() As Single, ByRef nGenes As Integer) As Integer
        Dim sSide As String = If(bLong, "Long", "Short")
        Dim colGenes As New List(Of Integer)
        For nGene As Integer = 1 To anSignalTypes.Length - 1
            If anSignalTypes(nGene) = 0 Or anSignalTypes(nGene) = If(bLong, 1, 2) Then colGenes.Add(nGene)
        Next nGene
        nGenes = colGenes.Count

        Dim oConn As New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Mode=Share Deny None;Data Source=" & oGA.Path)
        Dim dtSamples As DataTable
        oConn.Open()
        Try
            If Not oConn.TableExists(oGA.Name & "_Data") Then Return 0
            dtSamples = oConn.GetDataTable("SELECT * FROM [" & oGA.Name & "_Data] WHERE [SignalType] = 0 OR [SignalType] = " & If(bLong, 1, 2) & " ORDER BY [Rec] ASC", oGA.Name & "_Data")
        Finally
            oConn.Close()
            oConn.Dispose()
        End Try
        If dtSamples Is Nothing Then Return 0

        Dim nRecs As Integer = dtSamples.Rows.Count
        If nRecs = 0 Or nGenes = 0 Then Return 0
        ReDim afData(nGenes - 1, nRecs - 1)
        ReDim afProfit(nRecs - 1), afAPR(nRecs - 1), anBars(nRecs - 1), afSNR(nRecs - 1), afExcursion(nRecs - 1), afWildersRisk(nRecs - 1), afVBATarget(nRecs - 1)
        For nRec As Integer = 0 To nRecs - 1
            Dim oRow As DataRow = dtSamples.Rows(nRec)
            For nGene As Integer = 0 To nGenes - 1
                afData(nGene, nRec) = CSng(oRow("Gene" & colGenes(nGene)))
            Next nGene
            anBars(nRec) = CInt(oRow("BarsInTrade" & sSide))
            afProfit(nRec) = CSng(oRow("Profit" & sSide))
            afAPR(nRec) = CSng(oRow("APR" & sSide))
            afSNR(nRec) = CSng(oRow("SNR" & sSide))
            afExcursion(nRec) = CSng(oRow("Excursion" & sSide))
            afWildersRisk(nRec) = CSng(oRow("WildersRisk" & sSide))
            afVBATarget(nRec) = CSng(oRow("VBATarget" & sSide))
        Next nRec
        Return nRecs
    End Function

    Private Sub cmdCancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdCancel.Click
        mbCancel = True
    End Sub

End Class
