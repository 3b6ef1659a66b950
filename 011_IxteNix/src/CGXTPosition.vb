Option Explicit On

Imports System.Xml

''' <summary>
''' A position as the server keeps it (a Position element): one symbol in one account from the
''' fill that opened it to the one that closed it, under its historical ID. The quantity is signed,
''' short below zero. The orders are those whose fills went to it, by order ID.
''' </summary>
Public Class CGXTPosition

    Private ReadOnly msOfficeCode As String
    Private ReadOnly msCorrespondentCode As String
    Private ReadOnly msAccount As String
    Private ReadOnly msAccountType As String
    Private ReadOnly msCurrencyCode As String
    Private ReadOnly msSymbol As String
    Private ReadOnly msSecurityType As String
    Private ReadOnly msHistoricalID As String
    Private mdMultiplier As Double
    Private mnQuantity As Integer
    Private mdEntryDate As Date
    Private mdEntryPrice As Double
    Private mdExitDate As Date
    Private mdExitPrice As Double
    Private mnPendingBuyQuantity As Integer
    Private mnPendingSellQuantity As Integer
    Private mdLastPrice As Double
    Private mdLastPriceRT As Double
    Private mdRealizedPL As Double
    Private mdCommissions As Double
    Private ReadOnly mcolOrders As New Dictionary(Of String, CGXTOrder)

    ''' <summary>
    ''' A new, flat position. An option's multiplier is 100, any other's 1.
    ''' </summary>
    Public Sub New(ByVal sOfficeCode As String, ByVal sCorrespondentCode As String, ByVal sAccount As String, ByVal sAccountType As String, ByVal sCurrencyCode As String, ByVal sSymbol As String, ByVal sSecurityType As String, ByVal sHistoricalID As String)
        msOfficeCode = sOfficeCode
        msCorrespondentCode = sCorrespondentCode
        msAccount = sAccount
        msAccountType = sAccountType
        msCurrencyCode = sCurrencyCode
        msSymbol = sSymbol
        msSecurityType = sSecurityType
        msHistoricalID = sHistoricalID
        mdMultiplier = If(sSecurityType = "OPT", 100, 1)
    End Sub

    Friend Sub New(ByVal oNode As XmlNode, ByVal sOfficeCode As String, ByVal sCorrespondentCode As String, ByVal sCurrencyCode As String)
        Me.New(sOfficeCode, sCorrespondentCode, XmlText(oNode, "AccountID"), "", sCurrencyCode, XmlText(oNode, "Symbol"), XmlText(oNode, "SecurityType"), XmlText(oNode, "HistoricalID"))
        Dim oOrder As CGXTOrder

        If XmlText(oNode, "Multiplier").Length > 0 Then mdMultiplier = XmlNumber(oNode, "Multiplier")
        mnQuantity = CInt(XmlNumber(oNode, "Quantity"))
        mdEntryDate = XmlDate(oNode, "EntryDate")
        mdEntryPrice = XmlNumber(oNode, "EntryPrice")
        mdExitDate = XmlDate(oNode, "ExitDate")
        mdExitPrice = XmlNumber(oNode, "ExitPrice")
        mnPendingBuyQuantity = CInt(XmlNumber(oNode, "PendingBuyQuantity"))
        mnPendingSellQuantity = CInt(XmlNumber(oNode, "PendingSellQuantity"))
        mdLastPrice = XmlNumber(oNode, "LastPrice")
        mdLastPriceRT = XmlNumber(oNode, "LastPriceRT")
        mdRealizedPL = XmlNumber(oNode, "RealizedProfitLoss")
        mdCommissions = XmlNumber(oNode, "Commissions")
        For Each oOrderNode As XmlNode In oNode.SelectNodes("Orders/Order")
            oOrder = New CGXTOrder(oOrderNode)
            mcolOrders(oOrder.OrderID) = oOrder
        Next
    End Sub

    Public ReadOnly Property Account() As String
        Get
            Return msAccount
        End Get
    End Property

    Public ReadOnly Property Symbol() As String
        Get
            Return msSymbol
        End Get
    End Property

    Public ReadOnly Property SecurityType() As String
        Get
            Return msSecurityType
        End Get
    End Property

    Public ReadOnly Property HistoricalID() As String
        Get
            Return msHistoricalID
        End Get
    End Property

    ''' <summary>
    ''' What one unit of the quantity stands for in value: 100 shares for an option contract.
    ''' </summary>
    Public Function Multiplier() As Double
        Return mdMultiplier
    End Function

    Public ReadOnly Property Quantity() As Integer
        Get
            Return mnQuantity
        End Get
    End Property

    Public ReadOnly Property EntryDate() As Date
        Get
            Return mdEntryDate
        End Get
    End Property

    Public ReadOnly Property EntryPrice() As Double
        Get
            Return mdEntryPrice
        End Get
    End Property

    Public ReadOnly Property ExitDate() As Date
        Get
            Return mdExitDate
        End Get
    End Property

    Public ReadOnly Property ExitPrice() As Double
        Get
            Return mdExitPrice
        End Get
    End Property

    ''' <summary>
    ''' The quantity still to fill on the live buy (and cover) orders.
    ''' </summary>
    Public ReadOnly Property PendingBuyQuantity() As Integer
        Get
            Return mnPendingBuyQuantity
        End Get
    End Property

    Public ReadOnly Property PendingSellQuantity() As Integer
        Get
            Return mnPendingSellQuantity
        End Get
    End Property

    ''' <summary>
    ''' The real-time last price.
    ''' </summary>
    Public ReadOnly Property LastPriceRT() As Double
        Get
            Return mdLastPriceRT
        End Get
    End Property

    ''' <summary>
    ''' The open quantity's gain at the real-time last price (bRealTime) or at the last price of
    ''' the server's snapshot.
    ''' </summary>
    Public Function UnrealizedProfitLoss(ByVal bRealTime As Boolean) As Double
        Return (If(bRealTime, mdLastPriceRT, mdLastPrice) - mdEntryPrice) * mnQuantity * mdMultiplier
    End Function

    ''' <summary>
    ''' The gain of the closed quantity, less the commissions when bNet.
    ''' </summary>
    Public Function RealizedPL(ByVal bNet As Boolean) As Double
        Return mdRealizedPL - If(bNet, mdCommissions, 0)
    End Function

    ''' <summary>
    ''' Value at the real-time (bRealTime) or snapshot last price; short positions count below
    ''' zero.
    ''' </summary>
    Friend Function Value(ByVal bRealTime As Boolean) As Double
        Return If(bRealTime, mdLastPriceRT, mdLastPrice) * mnQuantity * mdMultiplier
    End Function

    ''' <summary>
    ''' Open while it holds a quantity or has orders still to fill.
    ''' </summary>
    Friend Function IsOpen() As Boolean
        Return mnQuantity <> 0 OrElse mnPendingBuyQuantity <> 0 OrElse mnPendingSellQuantity <> 0
    End Function

    Public ReadOnly Property Orders() As Dictionary(Of String, CGXTOrder)
        Get
            Return mcolOrders
        End Get
    End Property

    Public Function OrderExists(ByVal sOrderID As String) As Boolean
        Return mcolOrders.ContainsKey(sOrderID)
    End Function

End Class
