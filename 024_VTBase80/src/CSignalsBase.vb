Imports System.Runtime.InteropServices
Imports VTBase80.General
''' <summary>
''' Only Reset, the two-argument AddSignal, AddSignalToPlot and GetNextTradeEx are bound to
''' IOTSignals; the other overloads reach callers only through this base type.
''' </summary>
Public MustInherit Class CSignalsBase
    Implements IOTSignals

    ''' <summary>
    ''' COM callers see the numeric values 0, 1 and 2, so keep them fixed when adding members.
    ''' </summary>
    <Guid("24C298FB-856A-422B-9810-1EF844B55891")> _
    Enum enumAcceptableSignals
        enuLongs = 0
        enuShorts = 1
        enuBoth = 2
    End Enum

#Region "Attributes"


#End Region

#Region "Properties"

    Public MustOverride Property AcceptableSignals() As enumAcceptableSignals

#End Region

#Region "Methods"

    'Reset all recordnumbers before optimization to -1
    Public MustOverride Sub Reset() Implements IOTSignals.Reset
    'Roughly the same thing as adding a signal, but also stores the current positions.
    Public MustOverride Sub AddSignal(ByVal nSignal As VTBase80.enuSignals, ByVal nRec As Integer, ByVal aoPositions() As CPositionInfo)
    'Adds a signal, one of the enuSignals from version 7, lLongEntry, lShortExit, lShortEntry, lLongExit
    Public MustOverride Sub AddSignal(ByVal nSignal As VTBase80.enuSignals, ByVal nRec As Integer) Implements IOTSignals.AddSignal
    Public MustOverride Sub AddSignal(ByVal nSignal As VTBase80.enuSignals, ByVal fValue As Single, ByVal nRec As Integer, ByVal aoPositions() As CPositionInfo)
    'This allows you to have a value on which you can optimize
    Public MustOverride Sub AddSignal(ByVal nSignal As VTBase80.enuSignals, ByVal fValue As Single, ByVal nRec As Integer)
    Public MustOverride Sub AddSignalToPlot(ByVal nSignal As VTBase80.enuSignals, ByVal nRec As Integer, ByVal fPlotAtValue As Single, ByVal nZone As VTBase80.enuPCDChartZone) Implements IOTSignals.AddSignalToPlot
    Overridable Function GetNextTrade(ByVal nStartRec As Integer, ByRef nEntryRec As Integer, ByRef nExitRec As Integer, ByRef nNextEntryRec As Integer, ByRef nLastExitRec As Integer, ByRef fEntryValue As Single, ByRef bLong As Boolean, ByRef aoPositions() As CPositionInfo) As Boolean
        Dim sNativeStack As String = String.Empty

        ' If the filter accepts an exception, it is logged and the function returns False, which
        ' callers read the same as no more trades.
        Try
            GetNextTrade = GetNextTradeEx(nStartRec, nEntryRec, nExitRec, nNextEntryRec, nLastExitRec, fEntryValue, bLong)
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
        End Try

    End Function
    'Returns next trade after nstartrec
    'if no more trades, returns false
    'if next trade is open, nentryrec > 0, nexitrec = -1
    'if open long,  blong = true
    'if not, blong = false
    Public MustOverride Function GetNextTradeEx(ByVal nStartRec As Integer, ByRef nEntryRec As Integer, ByRef nExitRec As Integer, ByRef nNextEntryRec As Integer, ByRef nLastExitRec As Integer, ByRef fEntryValue As Single, ByRef bLong As Boolean) As Boolean Implements IOTSignals.GetNextTradeEx

#End Region
End Class
