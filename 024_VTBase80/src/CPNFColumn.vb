Public Class CPNFColumn
End Class
