''' <summary>
''' FIX tag numbers and field values the broker clients read and write, as text, the way they
''' stand in a message ("tag=value" fields split by Chr(1)).
''' </summary>
Public Module modFIXConstants

    Public Const cFIXClOrdID As String = "11"
    Public Const cFIXOrigClOrdID As String = "41"
    Public Const cFIXSymbol As String = "55"
    Public Const cFIXSecurityType As String = "167"
    Public Const cFIXOrderQty As String = "38"
    Public Const cFIXOrdType As String = "40"
    Public Const cFIXTimeInForce As String = "59"
    Public Const cFIXExpireDate As String = "432"
    Public Const cFIXPrice As String = "44"
    Public Const cFIXStopPrice As String = "99"
    ''' <summary>
    ''' ExDestination, the route the order goes to.
    ''' </summary>
    Public Const cFIXExecBroker As String = "76"
    Public Const cFIXTransactTime As String = "60"
    Public Const cFIXMaturityMonthYear As String = "200"
    Public Const cFIXPutOrCall As String = "201"
    Public Const cFIXStrikePrice As String = "202"
    Public Const cFIXMaturityDay As String = "205"
    Public Const cFIXSide As String = "54"
    Public Const cFIXPositionEffect As String = "77"

    ' Values of PutOrCall (201).
    Public Const cFIXCall As String = "1"

    ' Values of Side (54).
    Public Const cFIXBuy As String = "1"
    Public Const cFIXSellLong As String = "2"
    Public Const cFIXSellShort As String = "5"

    ' Values of PositionEffect (77).
    Public Const cFIXPositionEffectClosing As String = "C"

End Module
