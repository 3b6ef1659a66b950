Public Class CPNFBox
End Class
