''' <summary>
''' Base of the indicator plug-ins that the voting engine loads from its Dlls, Plugins and SDK
''' folders and that scripts and strategies compute by name.
''' </summary>
Public MustInherit Class CIndicatorBase
    Inherits CPlottableBase

    ''' <summary>
    ''' Computes the indicator on the data pack's records: the series for long entries and the one
    ''' for short entries (bSeperateArrays says whether they differ). False when it can't.
    ''' </summary>
    Public MustOverride Function GetEntryFilterData(ByVal oDP As CNSDPBase, _
                                                    ByVal oIndicators As CIndicatorLibBase, _
                                                    ByRef afLongIndicator() As Single, _
                                                    ByRef afShortIndicator() As Single, _
                                                    ByRef bSeperateArrays As Boolean) As Boolean

End Class
