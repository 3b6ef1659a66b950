Public Class COrderStrategy
End Class
