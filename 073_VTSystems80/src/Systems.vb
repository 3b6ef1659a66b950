''' <summary>
''' The library object of the program's systems; the loader hands it to each system.
''' </summary>
Public Class CSystemsLibrary
    Inherits CLibraryBase

    Public Overrides ReadOnly Property Name() As String
        Get
            Return "VTSystems80"
        End Get
    End Property

End Class

''' <summary>
''' What the systems' signals are built from: a long signal where a series crosses above a level,
''' a short one where it crosses below, over the records lStartRec to lEndRec.
''' </summary>
Public Module modTradeUtil

    ''' <summary>
    ''' Each record is compared with the one before it, so the loop starts at 1 at the earliest, and
    ''' both arrays need entries up to lEndRec. A long needs the series at or below the level on the
    ''' previous record and strictly above it now: series 9 then 11 against level 10 then 10 gives a
    ''' long at the second record, while 10 then 10 gives nothing.
    ''' </summary>
    Public Sub CrossSignals(ByVal afSeries() As Single, ByVal afLevel() As Single, ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal oSignals As IOTSignals)
        For nRec As Integer = Math.Max(1, lStartRec) To lEndRec
            If afSeries(nRec - 1) <= afLevel(nRec - 1) AndAlso afSeries(nRec) > afLevel(nRec) Then
                oSignals.AddSignal(enuSignals.enuSignalsLong, nRec)
            ElseIf afSeries(nRec - 1) >= afLevel(nRec - 1) AndAlso afSeries(nRec) < afLevel(nRec) Then
                oSignals.AddSignal(enuSignals.enuSignalsShort, nRec)
            End If
        Next nRec
    End Sub

    ''' <summary>
    ''' Keeps a running sum of the last nPeriods values and divides it by how many values it holds,
    ''' so early records average the bars so far. With values 2, 4, 6 and nPeriods 2 the results are
    ''' 2, 3 and 5. Callers pass nPeriods of at least 1.
    ''' </summary>
    Public Function SimpleAverage(ByVal afValues() As Single, ByVal nNumRec As Integer, ByVal nPeriods As Integer) As Single()
        Dim afResult(nNumRec - 1) As Single
        Dim dSum As Double
        For nRec As Integer = 0 To nNumRec - 1
            dSum += afValues(nRec)
            ' Drops the value that has just left the window, so the sum holds exactly nPeriods
            ' values.
            If nRec >= nPeriods Then dSum -= afValues(nRec - nPeriods)
            afResult(nRec) = CSng(dSum / Math.Min(nRec + 1, nPeriods))
        Next nRec
        Return afResult
    End Function

End Module

''' <summary>
''' The system base of the program's systems: it has no measurements of its own and draws its
''' lines (LineSeries) over the data pack.
''' </summary>
Public MustInherit Class CSystemEx
    Inherits CSystemBase
    Implements IOTSystem

    Public MustOverride ReadOnly Property SystemClass() As enuSystemClass Implements IOTSystem.Class
    Public MustOverride Sub CreateSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal oDP As INSDP, ByVal oSignals As IOTSignals, ByVal oIndicators As INSIndicatorLib) Implements IOTSystem.CreateSignals
    ''' <summary>The lines the system is drawn with.</summary>
    Protected MustOverride Function LineSeries(ByVal oDP As INSDP) As Single()()

    ''' <summary>
    ''' Overridable; by default the advisor shows the system's name.
    ''' </summary>
    Public Overridable ReadOnly Property AdvisorText() As String Implements IOTSystem.AdvisorText
        Get
            Return Name
        End Get
    End Property

    Public ReadOnly Property NumMeasurements() As Integer Implements IOTSystem.NumMeasurements
        Get
            Return 0
        End Get
    End Property

    ''' <summary>
    ''' No measurements exist, since NumMeasurements is 0, so any nIndex gets an empty array.
    ''' </summary>
    Public Sub CalculateSystemMeasurements(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal oDP As INSDP, ByVal oSignals As IOTSignals, ByVal oIndicators As INSIndicatorLib, ByVal nIndex As Integer, ByRef afMeasurement() As Single) Implements IOTSystem.CalculateSystemMeasurements
        afMeasurement = New Single() {}
    End Sub

    ''' <summary>
    ''' Each line is drawn as segments that join consecutive records, which is why the inner loop
    ''' starts at 1. A line without its own color takes the last one. Every segment is solid and one
    ''' pixel wide, whatever the line style and width settings say.
    ''' </summary>
    Public Sub CreatePlot(ByVal oDP As INSDP, ByVal oSignals As IOTSignals, ByVal oIndicators As INSIndicatorLib, ByVal oPlot As IOTSystemPlot) Implements IOTSystem.CreatePlot
        Dim aafLines()() As Single = LineSeries(oDP)
        For nLine As Integer = 0 To aafLines.Length - 1
            For nRec As Integer = 1 To aafLines(nLine).Length - 1
                oPlot.PlotPriceLine(nRec - 1, aafLines(nLine)(nRec - 1), nRec, aafLines(nLine)(nRec), LineColor(Math.Min(nLine, NumLines - 1)).ToArgb, enuLineStyle.enuLineStyleSolid, 1)
            Next nRec
        Next nLine
    End Sub

End Class

''' <summary>Long when the close crosses above its moving average, short when it crosses below.</summary>
Public Class CSystemPriceMACrossover
    Inherits CSystemEx

    ''' <summary>
    ''' One parameter, and one color, style and width each, to match the single line that LineSeries
    ''' returns.
    ''' </summary>
    Public Sub New()
        msName = "Price Moving Average Crossover"
        msShortName = "MA Crossover"
        AddParameter("Periods", enuParamType.enuParamTypeInteger, 20)
        manLineColor = New Integer() {System.Drawing.Color.Blue.ToArgb}
        manLineStyle = New enuLineStyle() {enuLineStyle.enuLineStyleSolid}
        manLineWidth = New Short() {1}
    End Sub

    Public Overrides ReadOnly Property SystemClass() As enuSystemClass
        Get
            Return enuSystemClass.enuSystemClassMovingAverage
        End Get
    End Property

    Protected Overrides Function LineSeries(ByVal oDP As INSDP) As Single()()
        ' The period is clamped to at least 1, and oDP must be a CNSDPBase to give its record
        ' count.
        Return New Single()() {SimpleAverage(oDP.ArrClose, CType(oDP, CNSDPBase).NumRec, Math.Max(1, CInt(ParameterValue(0))))}
    End Function

    Public Overrides Sub CreateSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal oDP As INSDP, ByVal oSignals As IOTSignals, ByVal oIndicators As INSIndicatorLib)
        ' The average is worked out over all records, so the value before lStartRec is ready for
        ' the crossing test. The end is clamped to the last record, so CrossSignals never reads
        ' past the arrays.
        Dim nNumRec As Integer = CType(oDP, CNSDPBase).NumRec
        Dim afAverage() As Single = SimpleAverage(oDP.ArrClose, nNumRec, Math.Max(1, CInt(ParameterValue(0))))
        CrossSignals(oDP.ArrClose, afAverage, lStartRec, Math.Min(lEndRec, nNumRec - 1), oSignals)
    End Sub

End Class

''' <summary>Long when a fast moving average crosses above a slow one, short when below.</summary>
Public Class CSystemDualMACrossover
    Inherits CSystemEx

    ''' <summary>
    ''' Parameter 0 is the fast period and parameter 1 the slow. The colors follow the order of the
    ''' lines from LineSeries: green for fast, red for slow.
    ''' </summary>
    Public Sub New()
        msName = "Dual Moving Average Crossover"
        msShortName = "Dual MA"
        AddParameter("Fast Periods", enuParamType.enuParamTypeInteger, 5)
        AddParameter("Slow Periods", enuParamType.enuParamTypeInteger, 20)
        manLineColor = New Integer() {System.Drawing.Color.Green.ToArgb, System.Drawing.Color.Red.ToArgb}
        manLineStyle = New enuLineStyle() {enuLineStyle.enuLineStyleSolid, enuLineStyle.enuLineStyleSolid}
        manLineWidth = New Short() {1, 1}
    End Sub

    Public Overrides ReadOnly Property SystemClass() As enuSystemClass
        Get
            Return enuSystemClass.enuSystemClassMovingAverage
        End Get
    End Property

    Protected Overrides Function LineSeries(ByVal oDP As INSDP) As Single()()
        Dim nNumRec As Integer = CType(oDP, CNSDPBase).NumRec
        Return New Single()() {SimpleAverage(oDP.ArrClose, nNumRec, Math.Max(1, CInt(ParameterValue(0)))), SimpleAverage(oDP.ArrClose, nNumRec, Math.Max(1, CInt(ParameterValue(1))))}
    End Function

    Public Overrides Sub CreateSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal oDP As INSDP, ByVal oSignals As IOTSignals, ByVal oIndicators As INSIndicatorLib)
        Dim nNumRec As Integer = CType(oDP, CNSDPBase).NumRec
        Dim afFast() As Single = SimpleAverage(oDP.ArrClose, nNumRec, Math.Max(1, CInt(ParameterValue(0))))
        Dim afSlow() As Single = SimpleAverage(oDP.ArrClose, nNumRec, Math.Max(1, CInt(ParameterValue(1))))
        ' The fast average is the series and the slow one the level, so a long comes when the fast
        ' average rises through the slow.
        CrossSignals(afFast, afSlow, lStartRec, Math.Min(lEndRec, nNumRec - 1), oSignals)
    End Sub

End Class
