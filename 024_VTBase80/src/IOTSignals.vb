Option Explicit On

Imports System.Runtime.InteropServices
Imports System
Imports System.Windows.Forms

''' <summary>
''' COM clients find this interface by its Guid, and early-bound clients call its members by
''' position. Keep both the Guid and the member order as they are. AddSignal only records a signal.
''' AddSignalToPlot also carries the Y value and the chart zone it is drawn at. Reset clears every
''' signal. If it is skipped before a system processes again, signals from the earlier run stay
''' mixed in with the new ones.
''' </summary>
<Guid("C8F01D55-9D4C-4A38-A7B9-8EA3D9E398C8")> _
Public Interface IOTSignals

  ''' <summary>
  ''' Returns both entry and eventual exit signal record numbers. Plus the detail on the entry
  ''' </summary>
  ''' <param name="lStartRec">Index to start looking from</param>
  ''' <param name="lEntryRec">Returns Index of the entry signal</param>
  ''' <param name="lExitRec">Returns index of the exit signal</param>
  ''' <param name="nNextEntryRec">Returns Index of the next entry signal</param>
  ''' <param name="nLastExitRec">Returns Index of the last exit signal</param>
  ''' <param name="fEntryValue">Returns value used in the chart for the entry signal</param>
  ''' <param name="bLong">false if short position</param>
  ''' <returns>false if no exit signals are found</returns>
  ''' <remarks></remarks>
  Function GetNextTradeEx(ByVal lStartRec As Integer, ByRef lEntryRec As Integer, ByRef lExitRec As Integer, ByRef nNextEntryRec As Integer, ByRef nLastExitRec As Integer, ByRef fEntryValue As Single, ByRef bLong As Boolean) As Boolean

  ''' <summary>
  ''' A system can add a signal in a record. If a special signal is set (enuSignals) it shows up on a chart
  ''' </summary>
  ''' <param name="nSignal">Signal to be added. If set to enuSignals.enuSignalTypeUndefined then it can only be retrieved via- IOTSignals.tSignals() and the user is responsible for any charting of that signal record</param>
  ''' <param name="lRec">Record number where to add the signal</param>
  ''' <remarks></remarks>
  Sub AddSignal(ByVal nSignal As enuSignals, ByVal lRec As Integer)
  ''' <summary>
  ''' A system can tell the system to plot the signal on the indicator chart.
  ''' This allows multiplee systems/indicators using the same plot
  ''' </summary>
  ''' <param name="nSignal">Signal to be added</param>
  ''' <param name="lRec">Record number where to add the signal</param>
  ''' <param name="fPlotAtValue">Y Value at which the signal should be drawn</param>
  ''' <param name="nZone">Zone of the particular plot. Default is enuIndicator zone</param>
  ''' <remarks></remarks>
  Sub AddSignalToPlot(ByVal nSignal As enuSignals, ByVal lRec As Integer, ByVal fPlotAtValue As Single, ByVal nZone As enuPCDChartZone)
  ''' <summary>
  ''' Get rid of all of the signals, so the next time a system is processing it is back to original state
  ''' </summary>
  ''' <remarks></remarks>
  Sub Reset()

End Interface

''' <summary>
''' This interface does not inherit IOTSignals; it only declares the same members again. An object
''' can be used through both only if it implements both. An IOTSignalsEx reference also cannot be
''' passed where IOTSignals is required, as in IOTSystem.CreateSignals or
''' IOTSystemPlot.PlotVolumeSignals.
''' </summary>
<Guid("63CA0CC5-6C3E-4535-96D2-8FF5E8886B5C")> _
Public Interface IOTSignalsEx

   ''' <summary>
   ''' The signature is the same as IOTSignals.AddSignal, so one method can implement both with a
   ''' single Implements clause that names both members.
   ''' </summary>
   Sub AddSignal(ByVal nSignal As enuSignals, ByVal lRec As Integer)
   ''' <summary>
   ''' The four arguments match in type the element types of ArrSignals, ArrRecordNumbers,
   ''' ArrPlotAtValues and ArrZone below.
   ''' </summary>
   Sub AddSignalToPlot(ByVal nSignal As enuSignals, ByVal lRec As Integer, ByVal fPlotAtValue As Single, ByVal nZone As enuPCDChartZone)
   Sub Reset()

   ''' <summary>
   ''' Last signal created/added to the .ArrSignal property
   ''' </summary>
   ''' <value></value>
   ''' <returns></returns>
   ''' <remarks></remarks>
   ReadOnly Property LastSignal() As enuSignals

   ''' <summary>
   ''' The signature is the same as IOTSignals.GetNextTradeEx. lStartRec is the only input; the
   ''' other six arguments are ByRef outputs.
   ''' </summary>
   Function GetNextTradeEx(ByVal lStartRec As Integer, ByRef lEntryRec As Integer, ByRef lExitRec As Integer, ByRef nNextEntryRec As Integer, ByRef nLastExitRec As Integer, ByRef fEntryValue As Single, ByRef bLong As Boolean) As Boolean

   ''' <summary>
   ''' Returns number of entries
   ''' </summary>
   ''' <value></value>
   ''' <returns></returns>
   ''' <remarks></remarks>
   ReadOnly Property NumberOfSignals() As Integer

   ''' <summary>
   ''' This is an direct access to the internal signals array.
   ''' System should NOT modify this data, only read it.
   ''' Read order is start from index 0. When NumberOfSignals has been reached, this indicates last available data in the arr
   ''' </summary>
   ''' <value></value>
   ''' <returns></returns>
   ''' <remarks>Only ever read First NumberOfSignals. Remainder of the array has garbage values</remarks>
   ReadOnly Property ArrSignals() As enuSignals()
   ''' <summary>
   ''' This is an direct access to the internal signals array.
   ''' System should NOT modify this data, only read it.
   ''' Read order is start from index 0. When NumberOfSignals has been reached, this indicates last available data in the arr
   ''' </summary>
   ''' <value></value>
   ''' <returns></returns>
   ''' <remarks>Only ever read First NumberOfSignals. Remainder of the array has garbage values</remarks>
   ReadOnly Property ArrRecordNumbers() As Integer()
   ''' <summary>
   ''' This is an direct access to the internal signals array.
   ''' System should NOT modify this data, only read it.
   ''' Read order is start from index 0. When NumberOfSignals has been reached, this indicates last available data in the arr
   ''' </summary>
   ''' <value></value>
   ''' <returns></returns>
   ''' <remarks>Only ever read First NumberOfSignals. Remainder of the array has garbage values</remarks>
   ReadOnly Property ArrPlotAtValues() As Single()
   ''' <summary>
   ''' This is an direct access to the internal signals array.
   ''' System should NOT modify this data, only read it.
   ''' Read order is start from index 0. When NumberOfSignals has been reached, this indicates last available data in the arr
   ''' </summary>
   ''' <value></value>
   ''' <returns></returns>
   ''' <remarks>Only ever read First NumberOfSignals. Remainder of the array has garbage values</remarks>
   ReadOnly Property ArrZone() As enuPCDChartZone()
End Interface
