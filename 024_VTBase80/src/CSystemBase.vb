''' <summary>
''' Base of the trading-system plug-ins that the voting engine loads from its Dlls, Plugins and
''' SDK folders; they are registered under their ShortName.
''' </summary>
Public MustInherit Class CSystemBase
    Inherits CPlottableBase
End Class
