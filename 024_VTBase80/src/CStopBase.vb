''' <summary>
''' Base of the stop plug-ins. A stop works out, bar by bar after an entry, where a trade exits
''' (CalculateExit) and draws its levels (Plot). The block that uses it sets how the levels are
''' measured (Unit, UseClosePrice, EntryCalcOption, Term) and whether it is on (Enabled).
''' </summary>
Public MustInherit Class CStopBase
    Inherits CPlottableBase

    Private mbEnabled As Boolean
    Private mnUnit As enuPriceUnit
    Private mbUseClosePrice As Boolean
    Private mnEntryCalcOption As INSStops.enuEntryCalcOptions
    Private mnTerm As enuTerm

    ' Advances tExitInfo from its exit bar for a trade entered at nEntryRec for fEntryValue.
    Public MustOverride Sub CalculateExit(ByVal bLong As Boolean, ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal nEntryRec As Integer, ByVal fEntryValue As Single, ByVal bCloseThruStop As Boolean, ByRef anLongAdvisor() As Short, ByRef anShortAdvisor() As Short, ByRef tExitInfo As INSStops.TypeExitInfo)
    Public MustOverride Sub Plot(ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase, ByRef anLongAdvisor() As Short, ByRef anShortAdvisor() As Short)
    ' True for a loss stop, False for a profit stop.
    Public MustOverride ReadOnly Property StopLossType() As Boolean

    ' True for a stop on the whole position rather than on each entry.
    Public Overridable ReadOnly Property PositionBased() As Boolean
        Get
            Return False
        End Get
    End Property

    Public Property Enabled() As Boolean
        Get
            Return mbEnabled
        End Get
        Set(ByVal bValue As Boolean)
            mbEnabled = bValue
        End Set
    End Property

    Public Property Unit() As enuPriceUnit
        Get
            Return mnUnit
        End Get
        Set(ByVal nValue As enuPriceUnit)
            mnUnit = nValue
        End Set
    End Property

    Public Property UseClosePrice() As Boolean
        Get
            Return mbUseClosePrice
        End Get
        Set(ByVal bValue As Boolean)
            mbUseClosePrice = bValue
        End Set
    End Property

    Public Property EntryCalcOption() As INSStops.enuEntryCalcOptions
        Get
            Return mnEntryCalcOption
        End Get
        Set(ByVal nValue As INSStops.enuEntryCalcOptions)
            mnEntryCalcOption = nValue
        End Set
    End Property

    Public Property Term() As enuTerm
        Get
            Return mnTerm
        End Get
        Set(ByVal nValue As enuTerm)
            mnTerm = nValue
        End Set
    End Property

End Class
