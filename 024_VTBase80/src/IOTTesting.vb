' Defines a test harness. RunTests reports a results text and a failure count, and the other
' members build synthetic data sets, profiles and plots. CreatePlot turns a data pack and a graph
' manager into an IOTSystemPlotEx.
Option Explicit On

Imports System.Runtime.InteropServices
Imports System

<Guid("1445217D-6FFD-4EC9-A5E6-422F9D0664ED")> _
Public Interface IOTTesting

   ''' <summary>
   ''' Results come back through the ByRef sResults and nFailedTests, alongside the Boolean return.
   ''' </summary>
   Function RunTests(ByRef sResults As String, ByRef nFailedTests As Integer) As Boolean
   Sub CreateDataSet(ByVal nDataSet As Integer, ByVal oDP As IOTDP, ByVal nNumRec As Integer, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal bZZ As Boolean)
   Sub DumpData(ByVal oDP As IOTDP, ByVal sSymbol As String)
   Sub GetFocusListData(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef aoDP() As IOTDP, ByRef nNumSymbols As Integer)
   Sub CreateStandardProfile(ByVal sProfileName As String, ByVal bFutures As Boolean, ByVal sImportList As String, ByVal nNumBarsToLoad As Integer)
   ''' <summary>
   ''' Reports its reason through the ByRef sError, next to the Boolean result.
   ''' </summary>
   Function CheckMinBars(ByVal nNumBars As Integer, ByRef sError As String) As Boolean
   Function CreatePlot(ByVal sPlotName As String, ByVal oDP As IOTDP, ByVal oGraphMgr As IOTGraphManager) As IOTSystemPlotEx

   ReadOnly Property GetDP() As IOTDP
   ReadOnly Property GetGraphManager() As IOTGraphManager
   Property Testing() As Boolean
   Function FLRandomSymbol(ByRef sSymbol As String, ByRef sCountry As String, ByRef sExchange As String, ByRef nType As enuSymbolType) As Boolean
End Interface
