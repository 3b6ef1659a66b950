Option Explicit On

Imports VTBase80

''' <summary>
''' The plot context of a script run (the system plot and the plottable the script draws for),
''' pushed and popped by _modMain together with the data and signal contexts; one stack a thread.
''' </summary>
Friend Module modPlotStack

  Private Structure TypePlotData
    Public oPlot As CSystemPlotBase
    Public oPlotBase As CPlottableBase
  End Structure

  <ThreadStatic()> Private mcolPlots As Stack(Of TypePlotData)

  Friend Sub PushPlotObject(ByVal oPlot As CSystemPlotBase, ByVal oPlotBase As CPlottableBase)
    Dim tData As TypePlotData
    tData.oPlot = oPlot
    tData.oPlotBase = oPlotBase

    If mcolPlots Is Nothing Then mcolPlots = New Stack(Of TypePlotData)
    mcolPlots.Push(tData)
  End Sub

  Friend Sub PopPlotObject()
    mcolPlots.Pop()
  End Sub

End Module
