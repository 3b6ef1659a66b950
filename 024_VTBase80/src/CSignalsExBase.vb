' Abstract signal collection that extends CSignalsBase with a signal count, the last signal, and
' arrays of plot values, record numbers, signal kinds and chart zones. The IOTSignalsEx add, plot,
' reset and trade-lookup members are implemented privately and only forward to the members
' inherited from CSignalsBase. A subclass therefore implements each behaviour once, and callers
' reach the same code through either interface.
Imports VTBase80.General
Public MustInherit Class CSignalsExBase
    Inherits CSignalsBase
    Implements IOTSignalsEx

#Region "Attributes"
    Public MustOverride ReadOnly Property NumberOfSignals() As Integer Implements VTBase80.IOTSignalsEx.NumberOfSignals
#End Region

#Region "Properties"

    Public MustOverride ReadOnly Property ArrPlotAtValues() As Single() Implements VTBase80.IOTSignalsEx.ArrPlotAtValues

    Public MustOverride ReadOnly Property ArrRecordNumbers() As Integer() Implements VTBase80.IOTSignalsEx.ArrRecordNumbers

    Public MustOverride ReadOnly Property ArrSignals() As VTBase80.enuSignals() Implements VTBase80.IOTSignalsEx.ArrSignals

    Public MustOverride ReadOnly Property ArrZone() As VTBase80.enuPCDChartZone() Implements VTBase80.IOTSignalsEx.ArrZone

#End Region


#Region "Methods"

    ''' <summary>
    ''' Goes to the two-argument AddSignal overload, which also implements IOTSignals.AddSignal, so
    ''' both interfaces add signals the same way.
    ''' </summary>
    Private Sub IOTSignalsEx_AddSignal(ByVal nSignal As VTBase80.enuSignals, ByVal nRec As Integer) Implements VTBase80.IOTSignalsEx.AddSignal
        AddSignal(nSignal, nRec)
    End Sub
    Private Sub IOTSignalsEx_AddSignalToPlot(ByVal nSignal As VTBase80.enuSignals, ByVal nRec As Integer, ByVal fPlotAtValue As Single, ByVal nZone As VTBase80.enuPCDChartZone) Implements VTBase80.IOTSignalsEx.AddSignalToPlot
        AddSignalToPlot(nSignal, nRec, fPlotAtValue, nZone)
    End Sub
    Private Function IOTSignalsEx_GetNextTradeEx(ByVal nStartRec As Integer, _
    ByRef nEntryRec As Integer, ByRef nExitRec As Integer, ByRef nNextEntryRec As Integer, _
    ByRef nLastExitRec As Integer, ByRef fEntryValue As Single, ByRef bLong As Boolean) As Boolean Implements VTBase80.IOTSignalsEx.GetNextTradeEx


        ' Calls GetNextTradeEx directly, not the GetNextTrade wrapper, so an exception raised here
        ' is not caught and logged by that wrapper's Try block.
        IOTSignalsEx_GetNextTradeEx = GetNextTradeEx(nStartRec, nEntryRec, nExitRec, nNextEntryRec, nLastExitRec, fEntryValue, bLong)

    End Function
    Public MustOverride ReadOnly Property LastSignal() As VTBase80.enuSignals Implements VTBase80.IOTSignalsEx.LastSignal

    Private Sub IOTSignalsEx_Reset() Implements VTBase80.IOTSignalsEx.Reset
        Reset()
    End Sub

#End Region

End Class
