Option Strict Off
Option Explicit On

Imports VTBase80

''' <summary>
''' The signals a block hands to a stop, a condition or a system to draw or to trade: for each
''' signal its record, kind (enuSignals), the value it is drawn at, the chart zone and the
''' positions open with it. Signals are kept in the order they are added.
''' </summary>
Public Class CSignals
    Inherits CSignalsExBase

    Private mnNumSignals As Integer
    Private manRec() As Integer = {}
    Private manSignal() As enuSignals = {}
    Private mafValue() As Single = {}
    Private manZone() As enuPCDChartZone = {}
    Private maoPositions()() As CPositionInfo = {}
    Private mnAcceptable As enumAcceptableSignals = enumAcceptableSignals.enuBoth

    Public Overrides Property AcceptableSignals() As enumAcceptableSignals
        Get
            Return mnAcceptable
        End Get
        Set(ByVal Value As enumAcceptableSignals)
            mnAcceptable = Value
        End Set
    End Property

    Public Overrides Sub Reset()
        mnNumSignals = 0
    End Sub

    Public Overrides Sub AddSignal(ByVal nSignal As enuSignals, ByVal nRec As Integer)
        Add(nSignal, 0, nRec, enuPCDChartZone.enuChartZonePricePlot, Nothing)
    End Sub

    Public Overrides Sub AddSignal(ByVal nSignal As enuSignals, ByVal nRec As Integer, ByVal aoPositions() As CPositionInfo)
        Add(nSignal, 0, nRec, enuPCDChartZone.enuChartZonePricePlot, aoPositions)
    End Sub

    Public Overrides Sub AddSignal(ByVal nSignal As enuSignals, ByVal fValue As Single, ByVal nRec As Integer)
        Add(nSignal, fValue, nRec, enuPCDChartZone.enuChartZonePricePlot, Nothing)
    End Sub

    Public Overrides Sub AddSignal(ByVal nSignal As enuSignals, ByVal fValue As Single, ByVal nRec As Integer, ByVal aoPositions() As CPositionInfo)
        Add(nSignal, fValue, nRec, enuPCDChartZone.enuChartZonePricePlot, aoPositions)
    End Sub

    Public Overrides Sub AddSignalToPlot(ByVal nSignal As enuSignals, ByVal nRec As Integer, ByVal fPlotAtValue As Single, ByVal nZone As enuPCDChartZone)
        Add(nSignal, fPlotAtValue, nRec, nZone, Nothing)
    End Sub

    ' A long entry is dropped when only shorts are accepted, a short one when only longs are.
    Private Sub Add(ByVal nSignal As enuSignals, ByVal fValue As Single, ByVal nRec As Integer, ByVal nZone As enuPCDChartZone, ByVal aoPositions() As CPositionInfo)
        If mnAcceptable = enumAcceptableSignals.enuShorts AndAlso nSignal = enuSignals.enuSignalsLong Then Exit Sub
        If mnAcceptable = enumAcceptableSignals.enuLongs AndAlso nSignal = enuSignals.enuSignalsShort Then Exit Sub
        If mnNumSignals >= manRec.Length Then
            Dim nSize As Integer = Math.Max(16, manRec.Length * 2)
            ReDim Preserve manRec(nSize - 1)
            ReDim Preserve manSignal(nSize - 1)
            ReDim Preserve mafValue(nSize - 1)
            ReDim Preserve manZone(nSize - 1)
            ReDim Preserve maoPositions(nSize - 1)
        End If
        manRec(mnNumSignals) = nRec
        manSignal(mnNumSignals) = nSignal
        mafValue(mnNumSignals) = fValue
        manZone(mnNumSignals) = nZone
        maoPositions(mnNumSignals) = aoPositions
        mnNumSignals += 1
    End Sub

    Public Overrides ReadOnly Property NumberOfSignals() As Integer
        Get
            Return mnNumSignals
        End Get
    End Property

    Public Overrides ReadOnly Property ArrRecordNumbers() As Integer()
        Get
            Dim an(mnNumSignals - 1) As Integer
            Array.Copy(manRec, an, mnNumSignals)
            Return an
        End Get
    End Property

    Public Overrides ReadOnly Property ArrSignals() As enuSignals()
        Get
            Dim an(mnNumSignals - 1) As enuSignals
            Array.Copy(manSignal, an, mnNumSignals)
            Return an
        End Get
    End Property

    Public Overrides ReadOnly Property ArrPlotAtValues() As Single()
        Get
            Dim af(mnNumSignals - 1) As Single
            Array.Copy(mafValue, af, mnNumSignals)
            Return af
        End Get
    End Property

    Public Overrides ReadOnly Property ArrZone() As enuPCDChartZone()
        Get
            Dim an(mnNumSignals - 1) As enuPCDChartZone
            Array.Copy(manZone, an, mnNumSignals)
            Return an
        End Get
    End Property

    ''' <summary>The positions added with signal nIndex, or Nothing.</summary>
    Public ReadOnly Property Positions(ByVal nIndex As Integer) As CPositionInfo()
        Get
            Return maoPositions(nIndex)
        End Get
    End Property

    Public Overrides ReadOnly Property LastSignal() As enuSignals
        Get
            If mnNumSignals = 0 Then Return enuSignals.enuSignalsNone
            Return manSignal(mnNumSignals - 1)
        End Get
    End Property

    ''' <summary>
    ''' The first trade at or after nStartRec: its entry (a long or short signal) and exit (the next
    ''' exit or opposite signal after it, -1 when still open), the next entry after that exit and
    ''' the last exit seen. False when there is no entry left.
    ''' </summary>
    Public Overrides Function GetNextTradeEx(ByVal nStartRec As Integer, ByRef nEntryRec As Integer, ByRef nExitRec As Integer, ByRef nNextEntryRec As Integer, ByRef nLastExitRec As Integer, ByRef fEntryValue As Single, ByRef bLong As Boolean) As Boolean
        Dim nI As Integer
        Dim nEntry As Integer = -1

        nEntryRec = -1 : nExitRec = -1 : nNextEntryRec = -1
        For nI = 0 To mnNumSignals - 1
            If manRec(nI) >= nStartRec AndAlso IsEntry(manSignal(nI)) Then
                nEntry = nI
                Exit For
            End If
        Next nI
        If nEntry < 0 Then Return False

        nEntryRec = manRec(nEntry)
        fEntryValue = mafValue(nEntry)
        bLong = (manSignal(nEntry) = enuSignals.enuSignalsLong)
        For nI = nEntry + 1 To mnNumSignals - 1
            If manRec(nI) > nEntryRec AndAlso (manSignal(nI) = enuSignals.enuSignalsExit OrElse (IsEntry(manSignal(nI)) AndAlso (manSignal(nI) = enuSignals.enuSignalsLong) <> bLong)) Then
                nExitRec = manRec(nI)
                nLastExitRec = nExitRec
                Exit For
            End If
        Next nI
        If nExitRec >= 0 Then
            For nI = 0 To mnNumSignals - 1
                If manRec(nI) >= nExitRec AndAlso IsEntry(manSignal(nI)) Then
                    nNextEntryRec = manRec(nI)
                    Exit For
                End If
            Next nI
        End If
        Return True
    End Function

    Private Shared Function IsEntry(ByVal nSignal As enuSignals) As Boolean
        Return nSignal = enuSignals.enuSignalsLong OrElse nSignal = enuSignals.enuSignalsShort
    End Function

End Class
