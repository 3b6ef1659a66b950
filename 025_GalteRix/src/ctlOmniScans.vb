Option Strict Off
Option Explicit On

''' <summary>
''' The symbol lists window's control (Edit > Symbol List): the folders and their lists as a
''' tree, the symbols of the selected list, and the commands on them.
''' </summary>
Public Class ctlOmniScans
    Inherits UserControl

    Public Sub Reload()
    End Sub

    Public Sub ReloadMySymbols()
    End Sub

End Class
