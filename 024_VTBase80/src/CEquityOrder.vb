''' <summary>
''' Declares the equity order type; this declaration adds no members to it.
''' </summary>
Public Class CEquityOrder
End Class
