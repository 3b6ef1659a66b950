''' <summary>
''' Stores the last bar date and the last analysis time recorded for one pattern, identified by a
''' name fixed at construction. Both dates can be replaced later through their properties, while the
''' name stays read-only. The class adds no logic beyond holding these three values.
''' </summary>
Friend Class CPatternStatistic
    Private msPatternName As String
    Private mdLastBarDate As Date
    Private mdLastAnalyzed As Date

    Public Sub New(ByVal sPatternName As String, ByVal dLastBarDate As Date, ByVal dLastAnalyzed As Date)
        Me.msPatternName = sPatternName
        Me.mdLastBarDate = dLastBarDate
        Me.mdLastAnalyzed = dLastAnalyzed
    End Sub

    Public ReadOnly Property PatternName() As String
        Get
            PatternName = msPatternName
        End Get
    End Property

    Public Property LastBarDate() As Date
        Get
            LastBarDate = mdLastBarDate
        End Get
        Set(ByVal Value As Date)
            mdLastBarDate = Value
        End Set
    End Property

    Public Property LastAnalyzed() As Date
        Get
            LastAnalyzed = mdLastAnalyzed
        End Get
        Set(ByVal Value As Date)
            mdLastAnalyzed = Value
        End Set
    End Property
End Class
