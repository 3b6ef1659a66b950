''' <summary>
''' One fill of a strategy order: a step of its trade plan (entry, exit, or a leg of a spread or
''' option plan) with what was traded, when, at what price, and what it cost.
''' </summary>
Public Class COrderTradePlan
    Public sSymbol As String
    Public sCountry As String
    Public sExchange As String
    Public nSymbolType As enuSymbolType
    ' Positive to buy, negative to sell.
    Public fQuantity As Single
    Public dDate As Date
    Public nTBO As Integer
    Public fPrice As Single
    Public fUnderlyerPrice As Single
    ' What triggered the fill, as shown in reports.
    Public sCondition As String
    Public fCommissions As Single
    Public fExchangeRate As Single
    Public dMargin As Double
    Public dPriceFactor As Double
    Public nStep As Short
    Public nLegID As Short
    ' True when the fill is on the order's own symbol; otherwise oTradeOnSymbolX names it.
    Public bMainSymbol As Boolean
    Public oTradeOnSymbolX As CSymbolX

    Friend Sub ToBinary(ByVal oBin As System.IO.BinaryWriter)
        oBin.Write(If(sSymbol, ""))
        oBin.Write(If(sCountry, ""))
        oBin.Write(If(sExchange, ""))
        oBin.Write(CInt(nSymbolType))
        oBin.Write(fQuantity)
        oBin.Write(dDate.ToBinary())
        oBin.Write(nTBO)
        oBin.Write(fPrice)
        oBin.Write(fUnderlyerPrice)
        oBin.Write(If(sCondition, ""))
        oBin.Write(fCommissions)
        oBin.Write(fExchangeRate)
        oBin.Write(dMargin)
        oBin.Write(dPriceFactor)
        oBin.Write(nStep)
        oBin.Write(nLegID)
        oBin.Write(bMainSymbol)
        oBin.Write(oTradeOnSymbolX IsNot Nothing)
        If oTradeOnSymbolX IsNot Nothing Then
            oBin.Write(If(oTradeOnSymbolX.sSymbol, ""))
            oBin.Write(If(oTradeOnSymbolX.sCountry, ""))
            oBin.Write(If(oTradeOnSymbolX.sExchange, ""))
            oBin.Write(CInt(oTradeOnSymbolX.nSymbolType))
            oBin.Write(oTradeOnSymbolX.dblPriceFactor)
        End If
    End Sub

    Friend Sub FromBinary(ByVal oBin As System.IO.BinaryReader)
        sSymbol = oBin.ReadString()
        sCountry = oBin.ReadString()
        sExchange = oBin.ReadString()
        nSymbolType = CType(oBin.ReadInt32(), enuSymbolType)
        fQuantity = oBin.ReadSingle()
        dDate = Date.FromBinary(oBin.ReadInt64())
        nTBO = oBin.ReadInt32()
        fPrice = oBin.ReadSingle()
        fUnderlyerPrice = oBin.ReadSingle()
        sCondition = oBin.ReadString()
        fCommissions = oBin.ReadSingle()
        fExchangeRate = oBin.ReadSingle()
        dMargin = oBin.ReadDouble()
        dPriceFactor = oBin.ReadDouble()
        nStep = oBin.ReadInt16()
        nLegID = oBin.ReadInt16()
        bMainSymbol = oBin.ReadBoolean()
        oTradeOnSymbolX = Nothing
        If oBin.ReadBoolean() Then
            oTradeOnSymbolX = New CSymbolX
            oTradeOnSymbolX.sSymbol = oBin.ReadString()
            oTradeOnSymbolX.sCountry = oBin.ReadString()
            oTradeOnSymbolX.sExchange = oBin.ReadString()
            oTradeOnSymbolX.nSymbolType = CType(oBin.ReadInt32(), enuSymbolType)
            oTradeOnSymbolX.dblPriceFactor = oBin.ReadDouble()
        End If
    End Sub
End Class
