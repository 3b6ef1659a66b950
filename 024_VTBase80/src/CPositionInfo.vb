Public Class CPositionInfo
End Class
