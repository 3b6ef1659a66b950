''' <summary>
''' Supplies the trace text file name as a public string constant.
''' </summary>
Module modGeneral

    Public Const VBTRACETXTFILE As String = "RTStocksStrategy.txt"

End Module
