Public MustInherit Class CStrategyBlockBase
    Public Delegate Sub DelegateAddStrategyFinderParameter()
    Public Delegate Sub DelegateAddStrategyMakerBlock()
End Class
