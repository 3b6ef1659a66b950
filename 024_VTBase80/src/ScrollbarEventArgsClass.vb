''' <summary>
''' Event data for scrollbar events; it adds no members to EventArgs.
''' </summary>
Public Class ScrollbarEventArgs
    Inherits EventArgs
End Class
