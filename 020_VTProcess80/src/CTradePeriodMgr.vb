Option Strict Off
Option Explicit On
Imports VTBase80
Imports VTUtility80

''' <summary>
''' The trade period manager behind goTradePeriodMgr: one trade period (CTradePeriodPC) for each
''' symbol, time frame and base the program asks for, built on the sessions, trading days and
''' holidays of the symbol's exchange (the exchange manager, 040). An exchange it does not know
''' trades 9:30 to 16:00, Monday to Friday.
''' </summary>
Public Class CTradePeriodMgr
    Implements ITradePeriodMgr

    Private ReadOnly moExchangeMgr As VTExchangeMgr80.CExchangeMgr
    Private ReadOnly mcolPeriods As New Dictionary(Of String, CTradePeriodPC)(StringComparer.OrdinalIgnoreCase)
    Private msDefaultCountry As String = "US"
    Private msDefaultExchange As String = "NYSE"

    ''' <summary>
    ''' The exchanges of the program's settings database.
    ''' </summary>
    Public Sub New()
        Me.New(New VTExchangeMgr80.CExchangeMgr(IIf(goGlobals Is Nothing, "", goGlobals.ConfigDatabasePath)))
    End Sub

    Public Sub New(ByVal oExchangeMgr As VTExchangeMgr80.CExchangeMgr)
        moExchangeMgr = oExchangeMgr
    End Sub

    Public ReadOnly Property DefaultCountry() As String Implements ITradePeriodMgr.DefaultCountry
        Get
            Return msDefaultCountry
        End Get
    End Property

    Public ReadOnly Property DefaultExchange() As String Implements ITradePeriodMgr.DefaultExchange
        Get
            Return msDefaultExchange
        End Get
    End Property

    ''' <summary>
    ''' No time zones are kept: exchange time is the machine's time.
    ''' </summary>
    Public ReadOnly Property TimeZoneMgr() As INSTimeZoneMgr Implements ITradePeriodMgr.TimeZoneMgr
        Get
            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' The trade period of the default market.
    ''' </summary>
    Public Function InstancePC(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As INSTradePeriodPC Implements ITradePeriodMgr.InstancePC
        Return GetReference("", msDefaultCountry, msDefaultExchange, nPeriodicity, nCompression)
    End Function

    Public Function DefaultTP(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As INSTradePeriodPC Implements ITradePeriodMgr.DefaultTP
        Return InstancePC(nPeriodicity, nCompression)
    End Function

    Public Function GetReference(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, Optional ByVal nTimeZone As enuNSTimeZone = 0, Optional ByVal oDP As Object = Nothing) As INSTradePeriodPC Implements ITradePeriodMgr.GetReference
        Return GetReferenceEx(sSymbol, sCountry, sExchange, nPeriodicity, nCompression, nPeriodicity, nCompression, nTimeZone, 0, 0, False, oDP)
    End Function

    ''' <summary>
    ''' The trade period of a time frame built from a base time frame; nOffset shifts intraday bars
    ''' by that many minutes. A non time based period is handed its data pack (oDP).
    ''' </summary>
    Public Function GetReferenceEx(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nBasePeriodicity As enuPeriodicity, ByVal nBaseCompression As Short, Optional ByVal nTimeZone As enuNSTimeZone = 0, Optional ByVal nOffset As Integer = 0, Optional ByVal nSessionOffset As Integer = 0, Optional ByVal bAllSessions As Boolean = False, Optional ByVal oDP As Object = Nothing) As INSTradePeriodPC Implements ITradePeriodMgr.GetReferenceEx
        Dim oTP As CTradePeriodPC = Nothing
        Dim sKey As String
        Dim bTimeBased As Boolean = CPeriod.IsTimeBased(nPeriodicity)

        If Len(sCountry) = 0 Then sCountry = msDefaultCountry
        If Len(sExchange) = 0 Then sExchange = msDefaultExchange
        If nCompression <= 0 Then nCompression = 1
        If nBaseCompression <= 0 Then nBaseCompression = 1
        ' A period of its own bars (with a pack) is the symbol's; a time based one is the market's.
        sKey = IIf(bTimeBased, "", sSymbol) & "|" & sCountry & "|" & sExchange & "|" & CInt(nPeriodicity) & "|" & nCompression & "|" & CInt(nBasePeriodicity) & "|" & nBaseCompression & "|" & CInt(nTimeZone) & "|" & nOffset & "|" & bAllSessions
        SyncLock mcolPeriods
            If Not mcolPeriods.TryGetValue(sKey, oTP) Then
                oTP = New CTradePeriodPC(sSymbol, sCountry, sExchange, GetExchange(sExchange), nPeriodicity, nCompression, nBasePeriodicity, nBaseCompression, nTimeZone, nOffset, bAllSessions)
                mcolPeriods.Add(sKey, oTP)
            End If
        End SyncLock
        If Not bTimeBased AndAlso TypeOf oDP Is COTDPBase Then oTP.SetDP(oDP)
        Return oTP
    End Function

    Public Function MakeTradeDate(ByVal sCountry As String, ByVal sExchange As String, ByVal dDate As Date, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Date Implements ITradePeriodMgr.MakeTradeDate
        Return GetReference("", sCountry, sExchange, nPeriodicity, nCompression).MakeTradeDate(dDate)
    End Function

    Private Function GetExchange(ByVal sExchange As String) As VTExchangeMgr80.CExchange
        Dim oExchange As VTExchangeMgr80.CExchange = Nothing
        If moExchangeMgr IsNot Nothing Then oExchange = moExchangeMgr.Item(sExchange)
        If oExchange Is Nothing Then oExchange = New VTExchangeMgr80.CExchange(sExchange)
        Return oExchange
    End Function

End Class

''' <summary>
''' The trade period of a time frame on an exchange: which moments belong to which bar, the bars'
''' dates, and the bars' ordinals (TBO), counted in trade bars from 1/1/1970. Daily bars are dated
''' with their trade date, intraday bars with their open (counted from the session's open), weekly,
''' monthly, quarterly and yearly bars with the last trade date of their span. A period that is not
''' time based counts the bars of its data pack.
''' </summary>
Public Class CTradePeriodPC
    Implements INSTradePeriodPC

    Private Shared ReadOnly mdOrigin As Date = #1/1/1970#
    Private Shared ReadOnly mdLast As Date = #12/31/2099#

    Private ReadOnly msSymbol As String
    Private ReadOnly msCountry As String
    Private ReadOnly msExchange As String
    Private ReadOnly moExchange As VTExchangeMgr80.CExchange
    Private ReadOnly mnPeriodicity As enuPeriodicity
    Private ReadOnly mnCompression As Short
    Private ReadOnly mnBasePeriodicity As enuPeriodicity
    Private ReadOnly mnBaseCompression As Short
    Private ReadOnly mnTimeZone As enuNSTimeZone
    Private ReadOnly mnOffset As Integer
    Private ReadOnly mbAllSessions As Boolean
    Private moDP As COTDPBase

    Friend Sub New(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal oExchange As VTExchangeMgr80.CExchange, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nBasePeriodicity As enuPeriodicity, ByVal nBaseCompression As Short, ByVal nTimeZone As enuNSTimeZone, ByVal nOffset As Integer, ByVal bAllSessions As Boolean)
        msSymbol = sSymbol
        msCountry = sCountry
        msExchange = sExchange
        moExchange = oExchange
        mnPeriodicity = nPeriodicity
        mnCompression = nCompression
        mnBasePeriodicity = nBasePeriodicity
        mnBaseCompression = nBaseCompression
        mnTimeZone = nTimeZone
        mnOffset = nOffset
        mbAllSessions = bAllSessions
    End Sub

#Region " Identity "

    ''' <summary>
    ''' The pack whose bars a period that is not time based counts.
    ''' </summary>
    Public Sub SetDP(ByVal oDP As COTDPBase) Implements INSTradePeriodPC.SetDP
        moDP = oDP
    End Sub

    Public ReadOnly Property Country() As String Implements INSTradePeriodPC.Country
        Get
            Return msCountry
        End Get
    End Property

    Public ReadOnly Property Symbol() As String Implements INSTradePeriodPC.Symbol
        Get
            Return msSymbol
        End Get
    End Property

    Public ReadOnly Property Exchange() As String Implements INSTradePeriodPC.Exchange
        Get
            Return msExchange
        End Get
    End Property

    Public ReadOnly Property Periodicity() As enuPeriodicity Implements INSTradePeriodPC.Periodicity
        Get
            Return mnPeriodicity
        End Get
    End Property

    Public ReadOnly Property Compression() As Short Implements INSTradePeriodPC.Compression
        Get
            Return mnCompression
        End Get
    End Property

    Public ReadOnly Property BasePeriodicity() As enuPeriodicity Implements INSTradePeriodPC.BasePeriodicity
        Get
            Return mnBasePeriodicity
        End Get
    End Property

    Public ReadOnly Property BaseCompression() As Short Implements INSTradePeriodPC.BaseCompression
        Get
            Return mnBaseCompression
        End Get
    End Property

    Public ReadOnly Property Offset() As Integer Implements INSTradePeriodPC.Offset
        Get
            Return mnOffset
        End Get
    End Property

    Public ReadOnly Property TickSize() As Double Implements INSTradePeriodPC.TickSize
        Get
            Return 0.01
        End Get
    End Property

    ''' <summary>
    ''' Prices are kept as the feed gives them.
    ''' </summary>
    Public ReadOnly Property PriceModifier() As Double Implements INSTradePeriodPC.PriceModifier
        Get
            Return 1
        End Get
    End Property

    Public ReadOnly Property TimeZone() As enuNSTimeZone Implements INSTradePeriodPC.TimeZone
        Get
            Return mnTimeZone
        End Get
    End Property

    Public ReadOnly Property AllSessions() As Boolean Implements INSTradePeriodPC.AllSessions
        Get
            Return mbAllSessions
        End Get
    End Property

#End Region

#Region " Sessions "

    Public ReadOnly Property NumSessions() As Short Implements INSTradePeriodPC.NumSessions
        Get
            Return 1
        End Get
    End Property

    Public ReadOnly Property NumDailySessions() As Short Implements INSTradePeriodPC.NumDailySessions
        Get
            Return 1
        End Get
    End Property

    Default Public ReadOnly Property SessionOpen(ByVal dWeekDate As Date, ByVal nSession As Short) As Date Implements INSTradePeriodPC.SessionOpen
        Get
            Return MakeOpenDate(dWeekDate)
        End Get
    End Property

    Public ReadOnly Property SessionClose(ByVal dWeekDate As Date, ByVal nSession As Short) As Date Implements INSTradePeriodPC.SessionClose
        Get
            Return MakeCloseDate(dWeekDate)
        End Get
    End Property

    Public ReadOnly Property SessionNumber(ByVal dDate As Date) As Short Implements INSTradePeriodPC.SessionNumber
        Get
            Return IIf(InSession(dDate), 1, 0)
        End Get
    End Property

    Public Function InSession(ByVal dDate As Date) As Boolean Implements INSTradePeriodPC.InSession
        If mbAllSessions Then Return IsTradeDay(moExchange.MakeTradeDate(dDate))
        Return moExchange.InSession(dDate)
    End Function

    Public Function IsHoliday(ByVal dDate As Date) As Boolean Implements INSTradePeriodPC.IsHoliday
        Return moExchange.IsHoliday(dDate)
    End Function

    ''' <summary>
    ''' The open of the session of dDate's trade date (midnight for all sessions).
    ''' </summary>
    Public Function MakeOpenDate(ByVal dDate As Date) As Date Implements INSTradePeriodPC.MakeOpenDate
        Dim dTrade As Date = TradeDay(dDate)
        If mbAllSessions Then Return dTrade
        If moExchange.SessionClose <= moExchange.SessionOpen Then Return dTrade.AddDays(-1).Add(moExchange.SessionOpen)
        Return dTrade.Add(moExchange.SessionOpen)
    End Function

    Public Function MakeCloseDate(ByVal dDate As Date) As Date Implements INSTradePeriodPC.MakeCloseDate
        Dim dTrade As Date = TradeDay(dDate)
        If mbAllSessions Then Return dTrade.AddDays(1).AddSeconds(-1)
        Return dTrade.Add(moExchange.SessionClose)
    End Function

    ''' <summary>
    ''' The first moment of dDate's bar; for daily and longer bars the open of the trade date.
    ''' </summary>
    Public Function MakeBarOpenDate(ByVal dDate As Date) As Date Implements INSTradePeriodPC.MakeBarOpenDate
        If IsIntraday() Then Return MakeTradeDate(dDate)
        Return MakeOpenDate(MakeTradeDate(dDate))
    End Function

    ''' <summary>
    ''' The end of dDate's bar, at most the session's close.
    ''' </summary>
    Public Function MakeBarCloseDate(ByVal dDate As Date) As Date Implements INSTradePeriodPC.MakeBarCloseDate
        If Not IsIntraday() Then Return MakeCloseDate(MakeTradeDate(dDate))
        Dim dOpen As Date = MakeTradeDate(dDate)
        Dim dClose As Date = dOpen.AddMinutes(BarMinutes())
        Dim dSessionClose As Date = MakeCloseDate(dOpen)
        Return IIf(dClose > dSessionClose, dSessionClose, dClose)
    End Function

    Public ReadOnly Property NumBarsPerYear() As Integer Implements INSTradePeriodPC.NumBarsPerYear
        Get
            Dim nDays As Integer = 52 * TradingDaysPerWeek()
            Select Case CountingPeriodicity()
                Case enuPeriodicity.Minute : Return nDays * BarsPerDay()
                Case enuPeriodicity.Weekly : Return 52 \ mnCompression
                Case enuPeriodicity.Monthly : Return 12 \ mnCompression
                Case enuPeriodicity.Quarterly : Return Math.Max(1, 4 \ mnCompression)
                Case enuPeriodicity.Yearly : Return 1
            End Select
            Return nDays \ mnCompression
        End Get
    End Property

#End Region

#Region " Trade dates "

    ''' <summary>
    ''' The date of the bar that dDate belongs to (see the class summary). A moment before the
    ''' session's open belongs to the previous trade date's last bar, one after the close to the
    ''' day's last bar.
    ''' </summary>
    Public Function MakeTradeDate(ByVal dDate As Date) As Date Implements INSTradePeriodPC.MakeTradeDate
        Select Case CountingPeriodicity()
            Case enuPeriodicity.Minute
                Dim dTime As Date = dDate.AddMinutes(-mnOffset)
                Dim dDay As Date = moExchange.MakeTradeDate(dTime)
                If Not IsTradeDay(dDay) OrElse dTime < MakeOpenDate(dDay) Then
                    ' Before the open (or on a day without trading): the last bar of the trade date
                    ' before.
                    dDay = PrevTradeDay(dDay)
                    dTime = MakeCloseDate(dDay)
                ElseIf dTime > MakeCloseDate(dDay) Then
                    dTime = MakeCloseDate(dDay)
                End If
                Dim dOpen As Date = MakeOpenDate(dDay)
                Dim nBar As Integer = CInt(Math.Floor((dTime - dOpen).TotalMinutes / BarMinutes()))
                nBar = Math.Min(nBar, BarsPerDay() - 1)
                Return dOpen.AddMinutes(nBar * BarMinutes() + mnOffset)
            Case enuPeriodicity.Weekly, enuPeriodicity.Monthly, enuPeriodicity.Quarterly, enuPeriodicity.Yearly
                Return ConvertTBOToDate(ConvertDateToTBO(dDate))
        End Select
        Return TradeDay(dDate)
    End Function

    Public Function PrevTradeDate(ByVal dDate As Date) As Date Implements INSTradePeriodPC.PrevTradeDate
        Return DateBarsAfter(dDate, -1)
    End Function

    Public Function NextTradeDate(ByVal dDate As Date) As Date Implements INSTradePeriodPC.NextTradeDate
        Return DateBarsAfter(dDate, 1)
    End Function

    ''' <summary>
    ''' The date of the bar lNumBars bars after (before, when negative) dDate's bar.
    ''' </summary>
    Public Function DateBarsAfter(ByVal dDate As Date, ByVal lNumBars As Integer) As Date Implements INSTradePeriodPC.DateBarsAfter
        Return ConvertTBOToDate(ConvertDateToTBO(dDate) + lNumBars)
    End Function

    ''' <summary>
    ''' The bars from dDate1's bar to dDate2's bar (negative when dDate2 comes first).
    ''' </summary>
    Public Function NumTradeBarsBetween(ByVal dDate1 As Date, ByVal dDate2 As Date) As Integer Implements INSTradePeriodPC.NumTradeBarsBetween
        Return ConvertDateToTBO(dDate2) - ConvertDateToTBO(dDate1)
    End Function

    Public Function ConvertDateToTBO(ByVal dDate As Date) As Integer Implements INSTradePeriodPC.ConvertDateToTBO
        If dDate < mdOrigin Then dDate = mdOrigin
        If dDate > mdLast Then dDate = mdLast
        Select Case CountingPeriodicity()
            Case enuPeriodicity.Minute
                Dim dBar As Date = MakeTradeDate(dDate).AddMinutes(-mnOffset)
                Dim nBar As Integer = CInt(Math.Floor((dBar - MakeOpenDate(dBar)).TotalMinutes / BarMinutes()))
                Return (TradeDaysUpTo(TradeDay(dBar)) - 1) * BarsPerDay() + nBar + 1
            Case enuPeriodicity.Weekly
                Return CInt((Monday(dDate) - Monday(mdOrigin)).TotalDays / 7) \ mnCompression + 1
            Case enuPeriodicity.Monthly
                Return ((dDate.Year - mdOrigin.Year) * 12 + dDate.Month - 1) \ mnCompression + 1
            Case enuPeriodicity.Quarterly
                Return ((dDate.Year - mdOrigin.Year) * 4 + (dDate.Month - 1) \ 3) \ mnCompression + 1
            Case enuPeriodicity.Yearly
                Return (dDate.Year - mdOrigin.Year) \ mnCompression + 1
            Case enuPeriodicity.Undefined
                ' Bars of a pack: the ordinal of the last record at or before the date.
                Dim nRec As Integer = moDP.FindRecordByDate(dDate)
                Return IIf(nRec < 0, 0, nRec + 1)
        End Select
        Return (TradeDaysUpTo(TradeDay(dDate)) - 1) \ mnCompression + 1
    End Function

    Public Function ConvertTBOToDate(ByVal lTBO As Integer) As Date Implements INSTradePeriodPC.ConvertTBOToDate
        If lTBO < 1 Then lTBO = 1
        Select Case CountingPeriodicity()
            Case enuPeriodicity.Minute
                Dim nDay As Integer = (lTBO - 1) \ BarsPerDay() + 1
                Dim nBar As Integer = (lTBO - 1) Mod BarsPerDay()
                Return MakeOpenDate(NthTradeDay(nDay)).AddMinutes(nBar * BarMinutes() + mnOffset)
            Case enuPeriodicity.Weekly
                Return LastTradeDayBefore(Monday(mdOrigin).AddDays(7 * ((lTBO - 1) * mnCompression + mnCompression)))
            Case enuPeriodicity.Monthly
                Return LastTradeDayBefore(mdOrigin.AddMonths((lTBO - 1) * mnCompression + mnCompression))
            Case enuPeriodicity.Quarterly
                Return LastTradeDayBefore(mdOrigin.AddMonths(3 * ((lTBO - 1) * mnCompression + mnCompression)))
            Case enuPeriodicity.Yearly
                Return LastTradeDayBefore(mdOrigin.AddYears((lTBO - 1) * mnCompression + mnCompression))
            Case enuPeriodicity.Undefined
                If moDP.NumRec = 0 Then Return Nothing
                Return moDP.Date(Math.Min(lTBO, moDP.NumRec) - 1)
        End Select
        Return NthTradeDay((lTBO - 1) * mnCompression + 1)
    End Function

    ''' <summary>
    ''' dValidDate gets the date of dDate's bar and lTBO its ordinal; False when dDate is no moment
    ''' of trading.
    ''' </summary>
    Public Function ValidateDate(ByVal dDate As Date, ByVal nRec As Integer, ByRef dValidDate As Date, ByRef lTBO As Integer) As Boolean Implements INSTradePeriodPC.ValidateDate
        dValidDate = MakeTradeDate(dDate)
        lTBO = ConvertDateToTBO(dValidDate)
        Return IsValidDate(dDate)
    End Function

    ''' <summary>
    ''' A trade date, and for intraday bars a moment in the session.
    ''' </summary>
    Public Function IsValidDate(ByVal dDate As Date) As Boolean Implements INSTradePeriodPC.IsValidDate
        If IsIntraday() Then Return InSession(dDate)
        Return IsTradeDay(dDate.Date)
    End Function

    ''' <summary>
    ''' The trade date of a daily bar's moment (dAdjustDate); False when that is no trade date.
    ''' </summary>
    Public Function AdjustDailyDate(ByVal dDate As Date, ByVal bLocalTime As Boolean, ByRef dAdjustDate As Date) As Boolean Implements INSTradePeriodPC.AdjustDailyDate
        dAdjustDate = moExchange.MakeTradeDate(dDate)
        Return IsTradeDay(dAdjustDate)
    End Function

    Public Sub GetDateBounds(ByRef pdMinDate As Date, ByRef pdMaxDate As Date) Implements INSTradePeriodPC.GetDateBounds
        pdMinDate = mdOrigin
        pdMaxDate = mdLast
    End Sub

#End Region

#Region " Time zones (none are kept: exchange time is local time) "

    Public Function DateTZLocalToExchange(ByVal dDate As Date, ByVal bUseDST As Boolean) As Date Implements INSTradePeriodPC.DateTZLocalToExchange
        Return dDate
    End Function

    Public Function DateTZExchangeToLocal(ByVal dDate As Date, ByVal bUseDST As Boolean) As Date Implements INSTradePeriodPC.DateTZExchangeToLocal
        Return dDate
    End Function

    Public Function IsDuringDST(ByVal dDate As Date) As Boolean Implements INSTradePeriodPC.IsDuringDST
        Return TimeZoneInfo.Local.IsDaylightSavingTime(dDate)
    End Function

    Public Function AdjustDateDST(ByVal dDate As Date, ByVal bReverse As Boolean) As Date Implements INSTradePeriodPC.AdjustDateDST
        Return dDate
    End Function

#End Region

#Region " Counting "

    ' Ticks and minutes are counted in minutes; a period that is not time based counts its pack's
    ' bars when it has one, else its base's bars.
    Private Function CountingPeriodicity() As enuPeriodicity
        Select Case mnPeriodicity
            Case enuPeriodicity.Tick, enuPeriodicity.Minute : Return enuPeriodicity.Minute
            Case enuPeriodicity.Daily, enuPeriodicity.Weekly, enuPeriodicity.Monthly, enuPeriodicity.Quarterly, enuPeriodicity.Yearly : Return mnPeriodicity
        End Select
        If moDP IsNot Nothing Then Return enuPeriodicity.Undefined
        If CPeriod.IsIntradayPeriodicity(mnBasePeriodicity) Then Return enuPeriodicity.Minute
        Return enuPeriodicity.Daily
    End Function

    Private Function IsIntraday() As Boolean
        Return CountingPeriodicity() = enuPeriodicity.Minute
    End Function

    Private Function BarMinutes() As Integer
        If mnPeriodicity = enuPeriodicity.Minute Then Return mnCompression
        If mnBasePeriodicity = enuPeriodicity.Minute AndAlso Not CPeriod.IsTimeBased(mnPeriodicity) Then Return mnBaseCompression
        Return 1
    End Function

    Private Function SessionMinutes() As Double
        If mbAllSessions Then Return 24 * 60
        Dim tLength As TimeSpan = moExchange.SessionClose - moExchange.SessionOpen
        If tLength <= TimeSpan.Zero Then tLength = tLength.Add(TimeSpan.FromDays(1))
        Return tLength.TotalMinutes
    End Function

    Private Function BarsPerDay() As Integer
        Return Math.Max(1, CInt(Math.Ceiling(SessionMinutes() / BarMinutes())))
    End Function

    Private Function TradingDaysPerWeek() As Integer
        Dim nDays As Integer = 0
        For nDay As Integer = 0 To 6
            If moExchange.TradesOn(CType(nDay, DayOfWeek)) Then nDays += 1
        Next
        Return Math.Max(1, nDays)
    End Function

    Private Function IsTradeDay(ByVal dDate As Date) As Boolean
        Return moExchange.IsTradeDate(dDate.Date)
    End Function

    ' The trade date of a moment, or the trade date before it when that day does not trade.
    Private Function TradeDay(ByVal dDate As Date) As Date
        Dim dDay As Date = moExchange.MakeTradeDate(dDate)
        If IsTradeDay(dDay) Then Return dDay
        Return PrevTradeDay(dDay)
    End Function

    Private Function PrevTradeDay(ByVal dDate As Date) As Date
        Dim dDay As Date = dDate.Date.AddDays(-1)
        Dim nGuard As Integer = 0
        Do While Not IsTradeDay(dDay) AndAlso nGuard < 366
            dDay = dDay.AddDays(-1)
            nGuard += 1
        Loop
        Return dDay
    End Function

    Private Function LastTradeDayBefore(ByVal dDate As Date) As Date
        Return PrevTradeDay(dDate)
    End Function

    Private Shared Function Monday(ByVal dDate As Date) As Date
        Return dDate.Date.AddDays(-((CInt(dDate.DayOfWeek) + 6) Mod 7))
    End Function

    ' The number of trade dates from 1/1/1970 up to and including dDate.
    Private Function TradeDaysUpTo(ByVal dDate As Date) As Integer
        Dim nDays As Integer = CInt((dDate.Date - mdOrigin).TotalDays) + 1
        Dim nWeeks As Integer = nDays \ 7
        Dim nCount As Integer = nWeeks * TradingDaysPerWeek()
        Dim dDay As Date = mdOrigin.AddDays(nWeeks * 7)
        Do While dDay <= dDate.Date
            If moExchange.TradesOn(dDay.DayOfWeek) Then nCount += 1
            dDay = dDay.AddDays(1)
        Loop
        For Each dHoliday As Date In moExchange.Holidays.Keys
            If dHoliday >= mdOrigin AndAlso dHoliday <= dDate.Date AndAlso moExchange.TradesOn(dHoliday.DayOfWeek) Then nCount -= 1
        Next
        Return nCount
    End Function

    ' The nth trade date from 1/1/1970 (the first is 1).
    Private Function NthTradeDay(ByVal nDay As Integer) As Date
        Dim dDay As Date = mdOrigin.AddDays(Math.Max(0, CInt(Math.Floor((nDay - 1) * 7.0 / TradingDaysPerWeek())) - 7))
        Dim nCount As Integer = TradeDaysUpTo(dDay)
        Do While nCount < nDay OrElse Not IsTradeDay(dDay)
            dDay = dDay.AddDays(1)
            If IsTradeDay(dDay) Then nCount += 1
        Loop
        Do While nCount > nDay
            dDay = PrevTradeDay(dDay)
            nCount -= 1
        Loop
        Return dDay
    End Function

#End Region

End Class
