' Turns one Order XML element into a fixed snapshot: the Friend constructor reads every field once
' through the XmlText, XmlNumber and XmlDate helpers, and nothing afterwards changes them. Each
' ExecutionReports/ExecutionReport child becomes one entry of a private list, kept in document
' order and read back by position through the indexed ExecutionReport properties, valid from 0 to
' NumExecutionReports minus 1. CGXTPosition creates one of these for each Orders/Order child of a
' Position element and keys them by OrderID. The transaction time is kept as raw text and is
' parsed only when UTCTransactionTimeToDate is called.
Option Explicit On

Imports System.Xml

''' <summary>
''' An order as the server keeps it (an Order element): what was asked, its FIX status and the
''' execution reports of its fills. Fill quantities are signed, bought above zero and sold below.
''' </summary>
Public Class CGXTOrder

    ''' <summary>
    ''' One fill as read from an ExecutionReport element; fQuantity keeps the sign, so a sale shows
    ''' below zero.
    ''' </summary>
    Private Structure TExecutionReport
        Dim dDateUTC As Date
        Dim dPrice As Double
        Dim fQuantity As Single
        Dim dCommissions As Double
        Dim dFees As Double
    End Structure

    Private ReadOnly msOrderID As String
    Private ReadOnly msAccountNumber As String
    Private ReadOnly msSymbol As String
    Private ReadOnly msSecurityType As String
    Private ReadOnly msOrderDirection As String
    Private ReadOnly mcOrderType As Char
    Private ReadOnly mcTIF As Char
    Private ReadOnly mnQuantity As Integer
    Private ReadOnly mdLimitPrice As Double
    Private ReadOnly mdStopPrice As Double
    Private ReadOnly msOrderStatus As String
    Private ReadOnly msOrderMsg As String
    Private ReadOnly mdCommission As Double
    Private ReadOnly mdExecutionDate As Date
    Private ReadOnly msUTCTransactionTime As String
    Private ReadOnly msPositionHistoricalID As String
    ''' <summary>
    ''' Filled only by the constructor, in the order SelectNodes returns the report elements; it is
    ''' empty when the order has none.
    ''' </summary>
    Private ReadOnly matExecutionReports As New List(Of TExecutionReport)

    Friend Sub New(ByVal oNode As XmlNode)
        ' Reused for every report: a Structure is a value type, so List.Add stores a copy, and
        ' overwriting the fields on the next pass leaves the earlier entries untouched.
        Dim tReport As TExecutionReport

        msOrderID = XmlText(oNode, "OrderID")
        msAccountNumber = XmlText(oNode, "AccountID")
        msSymbol = XmlText(oNode, "Symbol")
        msSecurityType = XmlText(oNode, "SecurityType")
        msOrderDirection = XmlText(oNode, "OrderDirection")
        ' CChar keeps only the first character; the appended space makes an empty text give a
        ' space, while a value such as "2" becomes "2 " and gives '2'.
        mcOrderType = CChar(XmlText(oNode, "OrderType") & " ")
        mcTIF = CChar(XmlText(oNode, "TIF") & " ")
        ' CInt rounds to the nearest integer with halves going to even, so 100.5 gives 100 and
        ' 101.5 gives 102; a value outside the Integer range throws OverflowException.
        mnQuantity = CInt(XmlNumber(oNode, "Quantity"))
        mdLimitPrice = XmlNumber(oNode, "LimitPrice")
        mdStopPrice = XmlNumber(oNode, "StopPrice")
        msOrderStatus = XmlText(oNode, "OrderStatus")
        msOrderMsg = XmlText(oNode, "OrderMsg")
        mdCommission = XmlNumber(oNode, "Commission")
        mdExecutionDate = XmlDate(oNode, "ExecutionDate")
        msUTCTransactionTime = XmlText(oNode, "UTCTransactionTime")
        msPositionHistoricalID = XmlText(oNode, "PositionHistoricalID")
        ' The relative path looks only at ExecutionReport elements inside this order's own
        ' ExecutionReports child; with none, the loop runs zero times.
        For Each oReport As XmlNode In oNode.SelectNodes("ExecutionReports/ExecutionReport")
            tReport.dDateUTC = XmlDate(oReport, "DateUTC")
            tReport.dPrice = XmlNumber(oReport, "Price")
            ' CSng narrows to single precision, which holds whole quantities exactly only up to
            ' 16,777,216.
            tReport.fQuantity = CSng(XmlNumber(oReport, "Quantity"))
            tReport.dCommissions = XmlNumber(oReport, "Commissions")
            tReport.dFees = XmlNumber(oReport, "Fees")
            matExecutionReports.Add(tReport)
        Next
    End Sub

    Public ReadOnly Property OrderID() As String
        Get
            Return msOrderID
        End Get
    End Property

    Public ReadOnly Property AccountNumber() As String
        Get
            Return msAccountNumber
        End Get
    End Property

    Public ReadOnly Property Symbol() As String
        Get
            Return msSymbol
        End Get
    End Property

    ''' <summary>
    ''' CS for a stock, OPT for an option.
    ''' </summary>
    Public ReadOnly Property SecurityType() As String
        Get
            Return msSecurityType
        End Get
    End Property

    ''' <summary>
    ''' BUY, SELL, SHORT or COVER.
    ''' </summary>
    Public ReadOnly Property OrderDirection() As String
        Get
            Return msOrderDirection
        End Get
    End Property

    ''' <summary>
    ''' The FIX order type (tag 40).
    ''' </summary>
    Public ReadOnly Property OrderType() As Char
        Get
            Return mcOrderType
        End Get
    End Property

    ''' <summary>
    ''' The FIX time in force (tag 59).
    ''' </summary>
    Public ReadOnly Property TIF() As Char
        Get
            Return mcTIF
        End Get
    End Property

    Public ReadOnly Property Quantity() As Integer
        Get
            Return mnQuantity
        End Get
    End Property

    Public ReadOnly Property LimitPrice() As Double
        Get
            Return mdLimitPrice
        End Get
    End Property

    Public ReadOnly Property StopPrice() As Double
        Get
            Return mdStopPrice
        End Get
    End Property

    ''' <summary>
    ''' The FIX order status (tag 39).
    ''' </summary>
    Public ReadOnly Property OrderStatus() As String
        Get
            Return msOrderStatus
        End Get
    End Property

    Public ReadOnly Property OrderMsg() As String
        Get
            Return msOrderMsg
        End Get
    End Property

    Public ReadOnly Property Commission() As Double
        Get
            Return mdCommission
        End Get
    End Property

    Public ReadOnly Property ExecutionDate() As Date
        Get
            Return mdExecutionDate
        End Get
    End Property

    ''' <summary>
    ''' The position (its historical ID) the order's fills went to.
    ''' </summary>
    Public ReadOnly Property PositionHistoricalID() As String
        Get
            Return msPositionHistoricalID
        End Get
    End Property

    ''' <summary>
    ''' When the order was made, from its UTC transaction time (yyyyMMdd-HH:mm:ss, milliseconds
    ''' optional), in local time.
    ''' </summary>
    Public Function UTCTransactionTimeToDate() As Date
        Dim dTime As Date
        ' The two exact formats are tried in turn, and the first needs exactly three millisecond
        ' digits; AssumeUniversal with AdjustToUniversal makes the parsed value a UTC Date, so
        ' ToLocalTime then shifts it by the machine's offset.
        If Date.TryParseExact(msUTCTransactionTime, New String() {"yyyyMMdd-HH:mm:ss.fff", "yyyyMMdd-HH:mm:ss"}, Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.AssumeUniversal Or Globalization.DateTimeStyles.AdjustToUniversal, dTime) Then
            Return dTime.ToLocalTime()
        End If
        ' Text that is empty or in any other shape ends here, and Nothing for a Date is
        ' Date.MinValue, so callers get that value rather than an error.
        Return Nothing
    End Function

    Public ReadOnly Property NumExecutionReports() As Integer
        Get
            Return matExecutionReports.Count
        End Get
    End Property

    ''' <summary>
    ''' The index goes straight to the list, so a value below 0, or at or beyond
    ''' NumExecutionReports, throws ArgumentOutOfRangeException; the same holds for the other
    ''' ExecutionReport properties.
    ''' </summary>
    Public ReadOnly Property ExecutionReportDateUTC(ByVal nIndex As Integer) As Date
        Get
            Return matExecutionReports(nIndex).dDateUTC
        End Get
    End Property

    Public ReadOnly Property ExecutionReportPrice(ByVal nIndex As Integer) As Double
        Get
            Return matExecutionReports(nIndex).dPrice
        End Get
    End Property

    Public ReadOnly Property ExecutionReportQuantity(ByVal nIndex As Integer) As Single
        Get
            Return matExecutionReports(nIndex).fQuantity
        End Get
    End Property

    Public ReadOnly Property ExecutionReportCommissions(ByVal nIndex As Integer) As Double
        Get
            Return matExecutionReports(nIndex).dCommissions
        End Get
    End Property

    Public ReadOnly Property ExecutionReportFees(ByVal nIndex As Integer) As Double
        Get
            Return matExecutionReports(nIndex).dFees
        End Get
    End Property

End Class
