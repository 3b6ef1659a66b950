''' <summary>
''' The same developing output as the first Money Zone library's, under this library's name.
''' </summary>
Public Class CDevelopingMoneyZone
    Inherits VTMoneyZone80.CDevelopingMoneyZone
End Class
