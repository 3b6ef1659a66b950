Imports System.IO
Imports VTBase80

''' <summary>
''' The stored orders of one symbol for a strategy (one row of Orders_&lt;strategy&gt;): the
''' symbol's keys and price factor, its backtest and forward-test lengths in bars, its bars per
''' year and statistics, and its trades.
''' </summary>
Public Class COrderData
    Public sSymbol As String
    Public sCountry As String
    Public sExchange As String
    Public nSymbolType As enuSymbolType
    Public nCurrencyIndicator As enuGlobalCurrencyIndicator
    Public dPriceFactor As Double
    Public nBTLength As Integer
    Public nFTLength As Integer
    Public nNumBarsPerYear As Integer
    ''' <summary>
    ''' The statistics the voting signals worked out for the symbol; kept in memory, not stored.
    ''' </summary>
    Public tBTStats As TSTATS
    Public aoOrders() As COrderRecord

    Public Sub SetBTStats(ByVal tStats As TSTATS)
        tBTStats = tStats
    End Sub

    ''' <summary>
    ''' Bars in trade of all its trades.
    ''' </summary>
    Public Function BarsInTrade() As Integer
        Dim nBars As Integer

        If aoOrders Is Nothing Then Return 0
        For Each oRecord As COrderRecord In aoOrders
            If Not oRecord Is Nothing Then nBars += oRecord.BarsInTrade()
        Next
        Return nBars
    End Function

    ''' <summary>
    ''' A copy with its own trades array (the records in it are shared), so filters can drop
    ''' trades from the copy only.
    ''' </summary>
    Public Function Clone() As COrderData
        Dim oCopy As COrderData = CType(MemberwiseClone(), COrderData)

        If Not aoOrders Is Nothing Then oCopy.aoOrders = CType(aoOrders.Clone(), COrderRecord())
        Return oCopy
    End Function

    Friend Sub ToBinary(ByVal oBin As BinaryWriter, ByVal oConditionMgr As CConditionManager)
        oBin.Write(If(sSymbol, ""))
        oBin.Write(If(sCountry, ""))
        oBin.Write(If(sExchange, ""))
        oBin.Write(CInt(nSymbolType))
        oBin.Write(CInt(nCurrencyIndicator))
        oBin.Write(dPriceFactor)
        oBin.Write(nBTLength)
        oBin.Write(nFTLength)
        oBin.Write(nNumBarsPerYear)
        oBin.Write(If(aoOrders Is Nothing, 0, aoOrders.Length))
        If aoOrders Is Nothing Then Exit Sub
        For Each oRecord As COrderRecord In aoOrders
            oRecord.ToBinary(oBin, oConditionMgr)
        Next
    End Sub

    Friend Sub FromBinary(ByVal oBin As BinaryReader, ByVal oConditionMgr As CConditionManager)
        Dim nCount As Integer

        sSymbol = oBin.ReadString()
        sCountry = oBin.ReadString()
        sExchange = oBin.ReadString()
        nSymbolType = CType(oBin.ReadInt32(), enuSymbolType)
        nCurrencyIndicator = CType(oBin.ReadInt32(), enuGlobalCurrencyIndicator)
        dPriceFactor = oBin.ReadDouble()
        nBTLength = oBin.ReadInt32()
        nFTLength = oBin.ReadInt32()
        nNumBarsPerYear = oBin.ReadInt32()
        nCount = oBin.ReadInt32()
        ReDim aoOrders(nCount - 1)
        For nIndex As Integer = 0 To nCount - 1
            aoOrders(nIndex) = New COrderRecord
            aoOrders(nIndex).FromBinary(oBin, oConditionMgr)
        Next
    End Sub
End Class
