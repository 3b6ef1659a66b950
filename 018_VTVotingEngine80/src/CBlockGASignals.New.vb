Option Strict Off
Option Explicit On

Imports VTGeneticAlgorithmSolver80

Partial Public Class CBlockGASignals

    ''' <summary>
    ''' A block with no genes and a genetic algorithm of its default settings, until its settings
    ''' are loaded; one filter for each canned accuracy (custom, low, medium, high).
    ''' </summary>
    Public Sub New()
        MyBase.New()
        moGeneticAlgorithm = New CGeneticAlgorithm
        mcolGenes = New Collection
        ReDim matCannedSettings(3)
    End Sub

End Class
