Partial Class frmDirectX
    Inherits VTBase80.frmBase

End Class
