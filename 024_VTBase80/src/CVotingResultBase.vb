Public MustInherit Class CVotingResultBase
End Class
