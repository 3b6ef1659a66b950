Public MustInherit Class CGraphBase
End Class
