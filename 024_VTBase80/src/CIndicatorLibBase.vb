Public MustInherit Class CIndicatorLibBase
    Implements INSIndicatorLib
End Class
