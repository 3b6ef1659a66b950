Option Explicit On

Imports System.Xml

''' <summary>
''' An account as the server sends it (an Account element): its balances and its positions of the
''' day, open and closed, by historical ID.
''' </summary>
Public Class CGXTAccount

    Private ReadOnly msAccountNumber As String
    Private ReadOnly msOfficeCode As String
    Private ReadOnly msCorrespondentCode As String
    Private ReadOnly msCurrencyCode As String
    Private ReadOnly mdDayTradeMultiplier As Double
    Private ReadOnly mdTotalEquity As Double
    Private ReadOnly mdBuyingPowerDayTradingBeginning As Double
    Private ReadOnly mdBuyingPowerDayTradingCurrent As Double
    Private ReadOnly mdCurrentCash As Double
    Private ReadOnly mcolPositions As New Dictionary(Of String, CGXTPosition)

    Friend Sub New(ByVal oNode As XmlNode)
        msAccountNumber = XmlText(oNode, "AccountID")
        msOfficeCode = XmlText(oNode, "OfficeCode")
        msCorrespondentCode = XmlText(oNode, "CorrespondentCode")
        msCurrencyCode = XmlText(oNode, "CurrencyCode")
        mdDayTradeMultiplier = XmlNumber(oNode, "DayTradeMultiplier")
        mdTotalEquity = XmlNumber(oNode, "TotalEquity")
        mdBuyingPowerDayTradingBeginning = XmlNumber(oNode, "BuyingPowerDayTradingBeginning")
        mdBuyingPowerDayTradingCurrent = XmlNumber(oNode, "BuyingPowerDayTradingCurrent")
        mdCurrentCash = XmlNumber(oNode, "CurrentCash")
        For Each oPositionNode As XmlNode In oNode.SelectNodes("Positions/Position")
            AddPosition(New CGXTPosition(oPositionNode, msOfficeCode, msCorrespondentCode, msCurrencyCode))
        Next
    End Sub

    Public ReadOnly Property AccountNumber() As String
        Get
            Return msAccountNumber
        End Get
    End Property

    Public ReadOnly Property OfficeCode() As String
        Get
            Return msOfficeCode
        End Get
    End Property

    Public ReadOnly Property CorrespondentCode() As String
        Get
            Return msCorrespondentCode
        End Get
    End Property

    Public ReadOnly Property CurrencyCode() As String
        Get
            Return msCurrencyCode
        End Get
    End Property

    ''' <summary>
    ''' How many times the equity may be traded within the day, 4 for a pattern day trader.
    ''' </summary>
    Public ReadOnly Property DayTradeMultiplier() As Double
        Get
            Return mdDayTradeMultiplier
        End Get
    End Property

    Public ReadOnly Property TotalEquity() As Double
        Get
            Return mdTotalEquity
        End Get
    End Property

    Public ReadOnly Property BuyingPowerDayTradingBeginning() As Double
        Get
            Return mdBuyingPowerDayTradingBeginning
        End Get
    End Property

    Public ReadOnly Property BuyingPowerDayTradingCurrent() As Double
        Get
            Return mdBuyingPowerDayTradingCurrent
        End Get
    End Property

    Public ReadOnly Property CurrentCash() As Double
        Get
            Return mdCurrentCash
        End Get
    End Property

    Public ReadOnly Property Positions() As Dictionary(Of String, CGXTPosition)
        Get
            Return mcolPositions
        End Get
    End Property

    Public Sub AddPosition(ByVal oPosition As CGXTPosition)
        mcolPositions(oPosition.HistoricalID) = oPosition
    End Sub

    ''' <summary>
    ''' Whether the symbol has a position that is still open.
    ''' </summary>
    Public Function PositionExists(ByVal sSymbol As String) As Boolean
        Return Position(sSymbol) IsNot Nothing
    End Function

    ''' <summary>
    ''' The symbol's open position (the last one added if there were several), or Nothing.
    ''' </summary>
    Public Function Position(ByVal sSymbol As String) As CGXTPosition
        Dim oFound As CGXTPosition = Nothing
        For Each oPosition As CGXTPosition In mcolPositions.Values
            If oPosition.Symbol = sSymbol AndAlso oPosition.IsOpen() Then oFound = oPosition
        Next
        Return oFound
    End Function

    ''' <summary>
    ''' Splits the positions into the open ones and the closed ones, by historical ID.
    ''' </summary>
    Public Sub GetOpenClosedPositions(ByRef colOpenPositions As Dictionary(Of String, CGXTPosition), ByRef colClosedPositions As Dictionary(Of String, CGXTPosition))
        colOpenPositions = New Dictionary(Of String, CGXTPosition)
        colClosedPositions = New Dictionary(Of String, CGXTPosition)
        For Each oPosition As CGXTPosition In mcolPositions.Values
            If oPosition.IsOpen() Then
                colOpenPositions.Add(oPosition.HistoricalID, oPosition)
            Else
                colClosedPositions.Add(oPosition.HistoricalID, oPosition)
            End If
        Next
    End Sub

    Public Function TotalLongPositionValue(ByVal bRealTime As Boolean) As Double
        For Each oPosition As CGXTPosition In mcolPositions.Values
            If oPosition.Quantity > 0 Then TotalLongPositionValue += oPosition.Value(bRealTime)
        Next
    End Function

    ''' <summary>
    ''' The value of the short positions, as a positive amount.
    ''' </summary>
    Public Function TotalShortPositionValue(ByVal bRealTime As Boolean) As Double
        For Each oPosition As CGXTPosition In mcolPositions.Values
            If oPosition.Quantity < 0 Then TotalShortPositionValue -= oPosition.Value(bRealTime)
        Next
    End Function

    ''' <summary>
    ''' The day's realized gain over all positions, net of commissions.
    ''' </summary>
    Public Function RealizedProfitLossCalculated() As Double
        For Each oPosition As CGXTPosition In mcolPositions.Values
            RealizedProfitLossCalculated += oPosition.RealizedPL(True)
        Next
    End Function

    Public Function UnrealizedProfitLossCalculated(ByVal bRealTime As Boolean) As Double
        For Each oPosition As CGXTPosition In mcolPositions.Values
            UnrealizedProfitLossCalculated += oPosition.UnrealizedProfitLoss(bRealTime)
        Next
    End Function

End Class
