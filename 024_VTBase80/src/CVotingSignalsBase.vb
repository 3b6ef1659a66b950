Public MustInherit Class CVotingSignalsBase
End Class
