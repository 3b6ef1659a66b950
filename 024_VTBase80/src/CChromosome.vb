''' <summary>
''' One individual of the genetic algorithm: a rule whose genes hold a bin per input (-1 = don't
''' care), with the scores it earned on the samples it matched.
''' </summary>
<Serializable()> _
Public Class CChromosome

    ''' <summary>
    ''' Reset never touches this array; Initialize replaces it with a clone of the source's array,
    ''' and Genes exposes the stored array itself.
    ''' </summary>
    Private manGenes() As Integer
    ''' <summary>
    ''' Fitness and the scores below are only stored here; they are filled from outside and cleared
    ''' together by Reset.
    ''' </summary>
    Private mfFitness As Double
    Private mfProfit As Double
    Private mfAPR As Double
    Private mfSignalToNoiseRatio As Double
    Private mfExcursion As Double
    Private mfWildersRisk As Double
    Private mfStandardDeviation As Double
    Private mfHitRate As Single
    Private mfAvgBarsInTrade As Single
    Private mnHits As Integer
    ''' <summary>
    ''' Not derived from manGenes: setting Genes leaves it unchanged and Reset zeroes it while the
    ''' genes stay, so it has to be set again after either.
    ''' </summary>
    Private mnNumActiveGenes As Integer
    ''' <summary>
    ''' Kept by Reset and copied by Initialize, so a copy carries the source's rule ID.
    ''' </summary>
    Private mnRuleNumber As Integer

    ''' <summary>
    ''' The getter returns the stored array and the setter keeps the array passed in, not a copy, so
    ''' element changes made through either reach this chromosome and any other holding the same
    ''' array.
    ''' </summary>
    Public Property Genes() As Integer()
        Get
            Return manGenes
        End Get
        Set(ByVal Value As Integer())
            manGenes = Value
        End Set
    End Property

    Public Property Fitness() As Double
        Get
            Return mfFitness
        End Get
        Set(ByVal Value As Double)
            mfFitness = Value
        End Set
    End Property

    Public Property Profit() As Double
        Get
            Return mfProfit
        End Get
        Set(ByVal Value As Double)
            mfProfit = Value
        End Set
    End Property

    Public Property APR() As Double
        Get
            Return mfAPR
        End Get
        Set(ByVal Value As Double)
            mfAPR = Value
        End Set
    End Property

    Public Property SignalToNoiseRatio() As Double
        Get
            Return mfSignalToNoiseRatio
        End Get
        Set(ByVal Value As Double)
            mfSignalToNoiseRatio = Value
        End Set
    End Property

    Public Property Excursion() As Double
        Get
            Return mfExcursion
        End Get
        Set(ByVal Value As Double)
            mfExcursion = Value
        End Set
    End Property

    Public Property WildersRisk() As Double
        Get
            Return mfWildersRisk
        End Get
        Set(ByVal Value As Double)
            mfWildersRisk = Value
        End Set
    End Property

    Public Property StandardDeviation() As Double
        Get
            Return mfStandardDeviation
        End Get
        Set(ByVal Value As Double)
            mfStandardDeviation = Value
        End Set
    End Property

    ''' <summary>Percentage of the hits that made the minimum profit.</summary>
    Public Property HitRate() As Single
        Get
            Return mfHitRate
        End Get
        Set(ByVal Value As Single)
            mfHitRate = Value
        End Set
    End Property

    Public Property AvgBarsInTrade() As Single
        Get
            Return mfAvgBarsInTrade
        End Get
        Set(ByVal Value As Single)
            mfAvgBarsInTrade = Value
        End Set
    End Property

    Public Property Hits() As Integer
        Get
            Return mnHits
        End Get
        Set(ByVal Value As Integer)
            mnHits = Value
        End Set
    End Property

    Public Property NumActiveGenes() As Integer
        Get
            Return mnNumActiveGenes
        End Get
        Set(ByVal Value As Integer)
            mnNumActiveGenes = Value
        End Set
    End Property

    ''' <summary>The rule's ID in its rules table.</summary>
    Public Property RuleNumber() As Integer
        Get
            Return mnRuleNumber
        End Get
        Set(ByVal Value As Integer)
            mnRuleNumber = Value
        End Set
    End Property

    ''' <summary>
    ''' Clears the scores (after the genes changed or before they are scored again); the genes
    ''' and the rule number stay.
    ''' </summary>
    Public Sub Reset()
        mfFitness = 0
        mfProfit = 0
        mfAPR = 0
        mfSignalToNoiseRatio = 0
        mfExcursion = 0
        mfWildersRisk = 0
        mfStandardDeviation = 0
        mfHitRate = 0
        mfAvgBarsInTrade = 0
        mnHits = 0
        mnNumActiveGenes = 0
    End Sub

    ''' <summary>True when both chromosomes hold the same genes.</summary>
    Public Function CompareTo(ByVal oOther As CChromosome) As Boolean
        ' Any missing side gives False, so two chromosomes without gene arrays are never equal;
        ' despite the name, the result is equality, not an ordering.
        If oOther Is Nothing OrElse manGenes Is Nothing OrElse oOther.Genes Is Nothing Then Return False
        ' Checked first so the loop below stays inside both arrays.
        If manGenes.Length <> oOther.Genes.Length Then Return False
        For i As Integer = 0 To manGenes.Length - 1
            ' Position by position: {2, -1, 0} against {2, -1, 3} matches at 0 and 1 and returns
            ' False at index 2; only genes are compared, never the scores or RuleNumber.
            If manGenes(i) <> oOther.Genes(i) Then Return False
        Next
        Return True
    End Function

    ''' <summary>Makes this chromosome a copy of oSource: its own gene array and the same scores.</summary>
    Public Sub Initialize(ByVal oSource As CChromosome)
        ' oSource must not be Nothing, as its members are read at once; Clone gives this
        ' chromosome its own gene array, so later element changes in either don't reach the other,
        ' while a Nothing gene array stays Nothing.
        If oSource.Genes Is Nothing Then manGenes = Nothing Else manGenes = CType(oSource.Genes.Clone, Integer())
        mfFitness = oSource.Fitness
        mfProfit = oSource.Profit
        mfAPR = oSource.APR
        mfSignalToNoiseRatio = oSource.SignalToNoiseRatio
        mfExcursion = oSource.Excursion
        mfWildersRisk = oSource.WildersRisk
        mfStandardDeviation = oSource.StandardDeviation
        mfHitRate = oSource.HitRate
        mfAvgBarsInTrade = oSource.AvgBarsInTrade
        mnHits = oSource.Hits
        mnNumActiveGenes = oSource.NumActiveGenes
        mnRuleNumber = oSource.RuleNumber
    End Sub
End Class
