Option Explicit On

Imports System.Runtime.InteropServices
Imports System
Imports System.Windows.Forms

''' <summary>
''' Class is a reserved word in Visual Basic, so it needs the brackets. CreateSignals, CreatePlot
''' and CalculateSystemMeasurements all receive the data pack, the signals object and the indicator
''' library. CreatePlot alone gets no record range. afMeasurement is passed ByRef, so the
''' implementer may ReDim it. If NumMeasurements is 0, the system offers no measurement for nIndex
''' to select.
''' </summary>
<Guid("DDAE10A9-8D94-40E5-9A5E-C586E91B733A")>
Public Interface IOTSystem

   ''' <summary>
   ''' Signals when a system has a particular direction.
   ''' Await to fire, short to fire etc
   ''' </summary>
   ''' <value>prtLong- Long, prtShort-for short, prtDual has both long and short signal</value>
   ''' <returns>Indicates when a system has a long signal, short signal or both long and short signals</returns>
   ''' <remarks></remarks>
   ReadOnly Property [Class]() As enuSystemClass

  ''' <summary>
  ''' Returns system details-Human readable text of system criteria
  ''' </summary>
  ''' <value></value>
  ''' <returns></returns>
  ''' <remarks></remarks>
  ReadOnly Property AdvisorText() As String

   ''' <summary>
   ''' Returns the number of measurements for this particular system (Termed Rule Based). Returns 0 (Zero) if the systems does not provide Measurements
   ''' </summary>
   ''' <value></value>
   ''' <returns></returns>
   ''' <remarks>Could possiblly be increased to add other data too</remarks>
   ReadOnly Property NumMeasurements() As Integer

  ''' <summary>
  ''' Returns a collection of all the signals
  ''' </summary>
  ''' <param name="lStartRec">Start record of the data</param>
  ''' <param name="lEndRec">End record of the data</param>
  ''' <param name="oDP">Data pack used to collect the data for this system</param>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Sub CreateSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal oDP As INSDP, ByVal oSignals As IOTSignals, ByVal oIndicators As INSIndicatorLib)


  ''' <summary>
  ''' Creates a plot of the indicator
  ''' </summary>
  ''' <param name="oDP">(INSDP) Data pack used to collect the data for this system</param>
  ''' <param name="oPlot">(IOTGraph) Plot object in which the indicator should be drawn</param>
  ''' <remarks>If PlotXXX functions are used then Plot positions are relative, else the plot function will have to use the ScaleMin and Scale Max functions </remarks>
  Sub CreatePlot(ByVal oDP As INSDP, ByVal osignals As IOTSignals, ByVal oIndicators As INSIndicatorLib, ByVal oPlot As IOTSystemPlot)

  ''' <summary>
  ''' Used by the calculator to retrieve value(s) for the condition of the market- an electronic report card
  ''' </summary>
  ''' <param name="lStartRec">Start record of the data</param>
  ''' <param name="lEndRec">End record of the data</param>
  ''' <param name="oDP">Data pack used to collect the data for this system</param>
  ''' <param name="nIndex">Index into afMeasurement to return the required measurement value(s)</param>
  ''' <remarks>It is expected that the system will be providing pre calculated measurement value. These values can provide an electronic report card on the system.
  ''' </remarks>
  Sub CalculateSystemMeasurements(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal oDP As INSDP, ByVal oSignals As IOTSignals, ByVal oIndicators As INSIndicatorLib, ByVal nIndex As Integer, ByRef afMeasurement() As Single)


End Interface
