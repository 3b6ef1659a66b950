''' <summary>
''' The same developing output as the first Money Zone library's, under this library's name.
''' </summary>
Public Class CDevelopingValueLine
    Inherits VTMoneyZone80.CDevelopingValueLine
End Class
