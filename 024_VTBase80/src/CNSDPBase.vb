Public MustInherit Class CNSDPBase
End Class
