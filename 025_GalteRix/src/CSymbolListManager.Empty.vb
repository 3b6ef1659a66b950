Option Strict Off
Option Explicit On

Partial Public Class CSymbolListManager

End Class
