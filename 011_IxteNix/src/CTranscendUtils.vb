Option Explicit On

''' <summary>
''' The program's order values in the FIX terms of the GXTrader server and back: security types
''' (CS, OPT), sides (BUY, SELL, SHORT, COVER), order types (tag 40), times in force (tag 59) and
''' order statuses (tag 39).
''' </summary>
Public NotInheritable Class CTranscendUtils

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Options are OPT; everything else goes as a common stock, CS.
    ''' </summary>
    Public Shared Function SymbolTypeToString(ByVal nSymbolType As enuSymbolType) As String
        If nSymbolType = enuSymbolType.enuOption Then Return "OPT"
        Return "CS"
    End Function

    Public Shared Function SymbolTypeFromString(ByVal sSecurityType As String) As enuSymbolType
        If StrComp(sSecurityType, "OPT", CompareMethod.Text) = 0 Then Return enuSymbolType.enuOption
        Return enuSymbolType.enuStock
    End Function

    Public Shared Function OrderActionToString(ByVal nOrderAction As IOrder.enuOrderAction) As String
        Select Case nOrderAction
            Case IOrder.enuOrderAction.enuBuy : Return "BUY"
            Case IOrder.enuOrderAction.enuSell : Return "SELL"
            Case IOrder.enuOrderAction.enuSellShort : Return "SHORT"
            Case IOrder.enuOrderAction.enuCover : Return "COVER"
            Case Else : Return ""
        End Select
    End Function

    Public Shared Function OrderActionFromString(ByVal sOrderDirection As String) As IOrder.enuOrderAction
        Select Case UCase(sOrderDirection)
            Case "BUY" : Return IOrder.enuOrderAction.enuBuy
            Case "SELL" : Return IOrder.enuOrderAction.enuSell
            Case "SHORT" : Return IOrder.enuOrderAction.enuSellShort
            Case "COVER" : Return IOrder.enuOrderAction.enuCover
            Case Else : Return IOrder.enuOrderAction.enuNoAction
        End Select
    End Function

    ''' <summary>
    ''' Market 1, limit 2 (bid and offer orders are limit orders at the price given), stop 3, stop
    ''' limit 4, market on close 5, limit on close B. Market and limit on the open go as Z and Y,
    ''' which CMessageD_OrderSingle.CreateMsg sends as market and limit at the opening.
    ''' </summary>
    Public Shared Function OrderTypeToChar(ByVal nOrderType As IOrder.enuOrderType) As Char
        Select Case nOrderType
            Case IOrder.enuOrderType.enuMarket : Return "1"c
            Case IOrder.enuOrderType.enuLimit : Return "2"c
            Case IOrder.enuOrderType.enuStopMarket : Return "3"c
            Case IOrder.enuOrderType.enuStopLimit : Return "4"c
            Case IOrder.enuOrderType.enuMarketClose : Return "5"c
            Case IOrder.enuOrderType.enuLimitClose : Return "B"c
            Case IOrder.enuOrderType.enuMarketOpen : Return "Z"c
            Case IOrder.enuOrderType.enuLimitOpen : Return "Y"c
            Case Else : Return "?"c
        End Select
    End Function

    Public Shared Function OrderTypeFromChar(ByVal cOrderType As Char) As IOrder.enuOrderType
        Select Case cOrderType
            Case "1"c : Return IOrder.enuOrderType.enuMarket
            Case "2"c : Return IOrder.enuOrderType.enuLimit
            Case "3"c : Return IOrder.enuOrderType.enuStopMarket
            Case "4"c : Return IOrder.enuOrderType.enuStopLimit
            Case "5"c : Return IOrder.enuOrderType.enuMarketClose
            Case "B"c : Return IOrder.enuOrderType.enuLimitClose
            Case Else : Return IOrder.enuOrderType.enuNoOrder
        End Select
    End Function

    ''' <summary>
    ''' Day 0, GTC 1, at the opening 2, IOC 3, fill or kill 4, at the close 7.
    ''' </summary>
    Public Shared Function OrderTIFToChar(ByVal nTimeInForce As IOrder.enuTimeInForce) As Char
        Select Case nTimeInForce
            Case IOrder.enuTimeInForce.enuDay : Return "0"c
            Case IOrder.enuTimeInForce.enuGTC : Return "1"c
            Case IOrder.enuTimeInForce.enuOPG : Return "2"c
            Case IOrder.enuTimeInForce.enuIOC : Return "3"c
            Case IOrder.enuTimeInForce.FillOrKill : Return "4"c
            Case IOrder.enuTimeInForce.enuOnClose : Return "7"c
            Case Else : Return "0"c
        End Select
    End Function

    Public Shared Function OrderTIFFromChar(ByVal cTimeInForce As Char) As IOrder.enuTimeInForce
        Select Case cTimeInForce
            Case "0"c : Return IOrder.enuTimeInForce.enuDay
            Case "1"c : Return IOrder.enuTimeInForce.enuGTC
            Case "2"c : Return IOrder.enuTimeInForce.enuOPG
            Case "3"c : Return IOrder.enuTimeInForce.enuIOC
            Case "4"c : Return IOrder.enuTimeInForce.FillOrKill
            Case "7"c : Return IOrder.enuTimeInForce.enuOnClose
            Case Else : Return IOrder.enuTimeInForce.enuNone
        End Select
    End Function

    ''' <summary>
    ''' The FIX order status: new (0), replaced (5) and stopped (7) are accepted, 1 partly filled, 2 filled,
    ''' 4 cancelled, 6 cancelling, E replacing, A submitted; done for the day (3), rejected (8) and
    ''' expired (C) are done; suspended (9) waits for review. Anything else counts as submitted.
    ''' </summary>
    Public Shared Function OrderEventFromString(ByVal sOrderStatus As String) As IOrder.enuOrderEvent
        Select Case UCase(Trim(sOrderStatus))
            Case "0", "5", "7" : Return IOrder.enuOrderEvent.enuAccepted
            Case "1" : Return IOrder.enuOrderEvent.enuPartFilled
            Case "2" : Return IOrder.enuOrderEvent.enuFilled
            Case "3", "8", "C" : Return IOrder.enuOrderEvent.enuDone
            Case "4" : Return IOrder.enuOrderEvent.enuCancelled
            Case "6" : Return IOrder.enuOrderEvent.enuCancelling
            Case "9" : Return IOrder.enuOrderEvent.enuComplianceHold
            Case "E" : Return IOrder.enuOrderEvent.enuReplacing
            Case Else : Return IOrder.enuOrderEvent.enuSubmitted
        End Select
    End Function

End Class
