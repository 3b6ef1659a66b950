''' <summary>
''' The same developing output as the first Money Zone library's, under this library's name.
''' </summary>
Public Class CDevelopingVolumeAtPrice
    Inherits VTMoneyZone80.CDevelopingVolumeAtPrice
End Class
