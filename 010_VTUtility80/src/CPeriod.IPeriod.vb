Imports VTBase80

''' <summary>
''' The description formats of CPeriod and its IPeriod members that forward to the public ones.
''' </summary>
Partial Public Class CPeriod

    ''' <summary>
    ''' The label styles of GetDescription: full words, nice case, short and extra short, each also
    ''' passed through TL.
    ''' </summary>
    Public Enum enuCPeriodDescription
        enuRegular = 0
        enuRegularTL = 1
        enuNiceCase = 2
        enuNiceCaseTL = 3
        enuShort = 4
        enuShortTL = 5
        enuXShort = 6
        enuXShortTL = 7
        ' The names the chart core (039) uses for these values:
        Full = enuNiceCaseTL
    End Enum

    ''' <summary>
    ''' A copy of another period: periodicity, compression, base and parameters.
    ''' </summary>
    Public Sub New(ByVal oPeriod As IPeriod)
        Periodicity = oPeriod.Periodicity
        Compression = oPeriod.Compression
        BasePeriodicity = oPeriod.BasePeriodicity
        BaseCompression = oPeriod.BaseCompression
        Parameters = oPeriod.Parameters
    End Sub

    Private ReadOnly Property IPeriod_Intraday() As Boolean Implements IPeriod.Intraday
        Get
            Return Intraday
        End Get
    End Property

    Private ReadOnly Property IPeriod_TimeBased() As Boolean Implements IPeriod.TimeBased
        Get
            Return TimeBased
        End Get
    End Property

    Private ReadOnly Property IPeriod_Calculated() As Boolean Implements IPeriod.Calculated
        Get
            Return Calculated
        End Get
    End Property

    Private Property IPeriod_Description() As String Implements IPeriod.Description
        Get
            Return Description
        End Get
        Set(ByVal Value As String)
            Description = Value
        End Set
    End Property

    Private Property IPeriod_DescriptionTL() As String Implements IPeriod.DescriptionTL
        Get
            Return DescriptionTL
        End Get
        Set(ByVal Value As String)
            DescriptionTL = Value
        End Set
    End Property

    Private Property IPeriod_ShortDescription() As String Implements IPeriod.ShortDescription
        Get
            Return ShortDescription
        End Get
        Set(ByVal Value As String)
            ShortDescription = Value
        End Set
    End Property

    Private Property IPeriod_ShortDescriptionTL() As String Implements IPeriod.ShortDescriptionTL
        Get
            Return ShortDescriptionTL
        End Get
        Set(ByVal Value As String)
            ShortDescriptionTL = Value
        End Set
    End Property

    Private Property IPeriod_XShortDescription() As String Implements IPeriod.XShortDescription
        Get
            Return XShortDescription
        End Get
        Set(ByVal Value As String)
            XShortDescription = Value
        End Set
    End Property

    Private Property IPeriod_XShortDescriptionTL() As String Implements IPeriod.XShortDescriptionTL
        Get
            Return XShortDescriptionTL
        End Get
        Set(ByVal Value As String)
            XShortDescriptionTL = Value
        End Set
    End Property

    ''' <summary>
    ''' The number of latest bars a historical request loads: the same setting as LastBars.
    ''' </summary>
    Private Property IPeriod_NumBarsToLoad() As Integer Implements IPeriod.NumBarsToLoad
        Get
            Return LastBars
        End Get
        Set(ByVal Value As Integer)
            LastBars = Value
        End Set
    End Property

    Private Property IPeriod_Parameters() As String Implements IPeriod.Parameters
        Get
            Return Parameters
        End Get
        Set(ByVal Value As String)
            Parameters = Value
        End Set
    End Property

End Class
