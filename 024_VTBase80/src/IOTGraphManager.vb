' Declares the contract, fixed for COM by its Guid, for an object that takes graphs into chart
' zones, builds and removes system plots from a data provider, and exposes the selected graph, the
' drawing surface and a graph mode. Keyboard, double-click and mouse input come in through
' functions, and each one returns a Boolean to its caller.
Option Explicit On

Imports System
Imports System.Runtime.InteropServices
Imports System.ComponentModel
Imports Microsoft.VisualBasic

<Guid("0D938FE4-CC25-4B49-BDBD-EA023EB76DFE")> _
Public Interface IOTGraphManager
    Sub AddGraph(ByVal oGraph As IOTGraph, _
                    ByVal nChartZone As enuPCDChartZone)
    ''' <summary>
    ''' DeleteGraph takes its graph ByRef and typed as Object, so the implementation can replace the
    ''' caller's variable, whereas AddGraph takes an IOTGraph ByVal.
    ''' </summary>
    Sub DeleteGraph(ByRef oGraph As Object)
    Function CreateSystemPlot(ByVal oDP As IOTDP, _
                    ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, _
                    ByVal sCaption As String, _
                    ByVal sName As String, _
                    ByVal nPlotType As enuPlotType, _
                    ByVal sProgId As String, _
                    ByVal oChild As Object) As IOTSystemPlotEx
    Sub DeleteSystemPlot(ByVal oSystemPlot As IOTSystemPlotEx)
    ReadOnly Property SelectedGraph() As IOTGraph
    ReadOnly Property OTPicture() As IOTPicture
    Property GraphMode() As enuPCDGraphMode
    Function KeyDown(ByVal nKeyCode As Short, ByVal nShift As enuKeyMasks) As Boolean
    Function DoubleClick(ByVal fX As Single, ByVal fY As Single) As Boolean
    Function MouseDown(ByVal nButton As enuMouseButtons, ByVal nShift As enuKeyMasks, ByVal fX As Single, ByVal fY As Single) As Boolean
    Function MouseMove(ByVal nButton As enuMouseButtons, ByVal nShift As enuKeyMasks, ByVal fX As Single, ByVal fY As Single) As Boolean
    Function MouseUp(ByVal nButton As enuMouseButtons, ByVal nShift As enuKeyMasks, ByVal fX As Single, ByVal fY As Single) As Boolean
End Interface
