Public MustInherit Class CStopBase
    Implements INSPlottable
End Class
