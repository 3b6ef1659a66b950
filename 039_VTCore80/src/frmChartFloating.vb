''' <summary>
''' A chart window that floats on its own beside the main window (Plot Floating in the focus
''' list's menu). The main window closes all of them with Window > Close All Charts.
''' </summary>
Public Class frmChartFloating
    Inherits VTBase80.frmBase
End Class
