''' <summary>
''' A daily market that trades every weekday, one session a day, no holidays (in the program the
''' exchange manager's trade period): a bar's offset (TBO) is its weekday count from 1 Jan 1990.
''' </summary>
Public Class CWeekdayTradePeriod
    Implements INSTradePeriodPC

    ''' <summary>
    ''' The origin of bar offsets and the lower date bound. ConvertTBOToDate(0) returns it, and each
    ''' later weekday adds 1.
    ''' </summary>
    Private Shared ReadOnly mdBase As New Date(1990, 1, 1)

    ''' <summary>
    ''' Only the day of the week decides, so the time of day is ignored and no date is ever a
    ''' holiday.
    ''' </summary>
    Private Shared Function IsWeekday(ByVal dDate As Date) As Boolean
        Return dDate.DayOfWeek <> DayOfWeek.Saturday And dDate.DayOfWeek <> DayOfWeek.Sunday
    End Function

    ''' <summary>
    ''' The data provider is not kept; nothing here depends on it.
    ''' </summary>
    Public Sub SetDP(ByVal oDP As COTDPBase) Implements INSTradePeriodPC.SetDP
    End Sub

    Public ReadOnly Property Country As String = "US" Implements INSTradePeriodPC.Country
    Public ReadOnly Property Symbol As String = "" Implements INSTradePeriodPC.Symbol
    Public ReadOnly Property Exchange As String = "" Implements INSTradePeriodPC.Exchange
    Public ReadOnly Property Periodicity As enuPeriodicity = enuPeriodicity.enuPeriodDaily Implements INSTradePeriodPC.Periodicity
    Public ReadOnly Property Compression As Short = 1 Implements INSTradePeriodPC.Compression
    Public ReadOnly Property BasePeriodicity As enuPeriodicity = enuPeriodicity.enuPeriodDaily Implements INSTradePeriodPC.BasePeriodicity
    Public ReadOnly Property BaseCompression As Short = 1 Implements INSTradePeriodPC.BaseCompression
    ''' <summary>
    ''' Offset has no initializer and stays 0; TimeZone likewise keeps its enum's default value.
    ''' </summary>
    Public ReadOnly Property Offset As Integer Implements INSTradePeriodPC.Offset
    Public ReadOnly Property TickSize As Double = 0.01 Implements INSTradePeriodPC.TickSize
    Public ReadOnly Property PriceModifier As Double = 1 Implements INSTradePeriodPC.PriceModifier
    Public ReadOnly Property NumSessions As Short = 1 Implements INSTradePeriodPC.NumSessions
    Public ReadOnly Property NumDailySessions As Short = 1 Implements INSTradePeriodPC.NumDailySessions

    ''' <summary>
    ''' Any date and any session number give 09:30 on that calendar date. The input's time is
    ''' dropped by .Date first.
    ''' </summary>
    Default Public ReadOnly Property SessionOpen(ByVal dWeekDate As Date, ByVal nSession As Short) As Date Implements INSTradePeriodPC.SessionOpen
        Get
            Return dWeekDate.Date.AddHours(9.5)
        End Get
    End Property
    ''' <summary>
    ''' Closes at 16:00 on the given date, whatever the session number.
    ''' </summary>
    Public ReadOnly Property SessionClose(ByVal dWeekDate As Date, ByVal nSession As Short) As Date Implements INSTradePeriodPC.SessionClose
        Get
            Return dWeekDate.Date.AddHours(16)
        End Get
    End Property
    ''' <summary>
    ''' Always 0, the single session's index.
    ''' </summary>
    Public ReadOnly Property SessionNumber(ByVal dDate As Date) As Short Implements INSTradePeriodPC.SessionNumber
        Get
            Return 0
        End Get
    End Property

    Public ReadOnly Property AllSessions As Boolean = True Implements INSTradePeriodPC.AllSessions
    ''' <summary>
    ''' A fixed figure, not counted from the weekday calendar this class uses.
    ''' </summary>
    Public ReadOnly Property NumBarsPerYear As Integer = 252 Implements INSTradePeriodPC.NumBarsPerYear
    Public ReadOnly Property TimeZone As enuNSTimeZone Implements INSTradePeriodPC.TimeZone

    ''' <summary>
    ''' Truncates to midnight without moving weekend dates to a trading day.
    ''' </summary>
    Public Function MakeTradeDate(ByVal dDate As Date) As Date Implements INSTradePeriodPC.MakeTradeDate
        Return dDate.Date
    End Function
    ''' <summary>
    ''' Walks lTBO weekdays from the base. For example, 1 gives 2 Jan 1990 and 5 gives 8 Jan 1990,
    ''' because the weekend of 6–7 Jan is skipped.
    ''' </summary>
    Public Function ConvertTBOToDate(ByVal lTBO As Integer) As Date Implements INSTradePeriodPC.ConvertTBOToDate
        Return DateBarsAfter(mdBase, lTBO)
    End Function
    ''' <summary>
    ''' Counts the weekdays after the base up to the date, so a weekday converted back through
    ''' ConvertTBOToDate returns itself. A Saturday gets its Friday's offset, and dates before the
    ''' base give 0.
    ''' </summary>
    Public Function ConvertDateToTBO(ByVal dDate As Date) As Integer Implements INSTradePeriodPC.ConvertDateToTBO
        Return NumTradeBarsBetween(mdBase, dDate)
    End Function
    ''' <summary>
    ''' Moves one calendar day at a time in the sign's direction, stepping until each counted bar
    ''' lands on a weekday. Friday +1 gives Monday, and Saturday −1 gives Friday. With 0 bars the
    ''' date is only truncated, even on a weekend. The cost grows with the bar count.
    ''' </summary>
    Public Function DateBarsAfter(ByVal dDate As Date, ByVal lNumBars As Integer) As Date Implements INSTradePeriodPC.DateBarsAfter
        Dim dResult As Date = dDate.Date
        Dim nStep As Integer = If(lNumBars < 0, -1, 1)
        For n As Integer = 1 To Math.Abs(lNumBars)
            Do
                dResult = dResult.AddDays(nStep)
            Loop Until IsWeekday(dResult)
        Next
        Return dResult
    End Function
    ''' <summary>
    ''' Previous and next trade dates are one bar back or forward through DateBarsAfter, so both
    ''' skip weekends.
    ''' </summary>
    Public Function PrevTradeDate(ByVal dDate As Date) As Date Implements INSTradePeriodPC.PrevTradeDate
        Return DateBarsAfter(dDate, -1)
    End Function
    Public Function NextTradeDate(ByVal dDate As Date) As Date Implements INSTradePeriodPC.NextTradeDate
        Return DateBarsAfter(dDate, 1)
    End Function
    ''' <summary>
    ''' Counts the weekdays in (dDate1, dDate2], going forward only, so a dDate2 at or before dDate1
    ''' gives 0, never a negative number. Friday to the next Monday gives 1; Saturday to Sunday
    ''' gives 0.
    ''' </summary>
    Public Function NumTradeBarsBetween(ByVal dDate1 As Date, ByVal dDate2 As Date) As Integer Implements INSTradePeriodPC.NumTradeBarsBetween
        Dim nCount As Integer
        Dim d As Date = dDate1.Date
        Do While d < dDate2.Date
            d = d.AddDays(1)
            If IsWeekday(d) Then nCount += 1
        Loop
        Return nCount
    End Function
    ''' <summary>
    ''' A weekend date returns False and leaves both ByRef outputs untouched. nRec is not used.
    ''' </summary>
    Public Function ValidateDate(ByVal dDate As Date, ByVal nRec As Integer, ByRef dValidDate As Date, ByRef lTBO As Integer) As Boolean Implements INSTradePeriodPC.ValidateDate
        If Not IsWeekday(dDate) Then Return False
        dValidDate = dDate.Date
        lTBO = ConvertDateToTBO(dDate)
        Return True
    End Function
    ''' <summary>
    ''' Any moment of a weekday counts as in session, even outside 09:30–16:00.
    ''' </summary>
    Public Function InSession(ByVal dDate As Date) As Boolean Implements INSTradePeriodPC.InSession
        Return IsWeekday(dDate)
    End Function
    ''' <summary>
    ''' Day and bar open/close dates are the same single session's open and close.
    ''' </summary>
    Public Function MakeOpenDate(ByVal dDate As Date) As Date Implements INSTradePeriodPC.MakeOpenDate
        Return SessionOpen(dDate, 0)
    End Function
    Public Function MakeCloseDate(ByVal dDate As Date) As Date Implements INSTradePeriodPC.MakeCloseDate
        Return SessionClose(dDate, 0)
    End Function
    Public Function MakeBarOpenDate(ByVal dDate As Date) As Date Implements INSTradePeriodPC.MakeBarOpenDate
        Return SessionOpen(dDate, 0)
    End Function
    Public Function MakeBarCloseDate(ByVal dDate As Date) As Date Implements INSTradePeriodPC.MakeBarCloseDate
        Return SessionClose(dDate, 0)
    End Function
    ''' <summary>
    ''' There are no time zones or daylight saving: both conversions, and AdjustDateDST, return the
    ''' date unchanged.
    ''' </summary>
    Public Function DateTZLocalToExchange(ByVal dDate As Date, ByVal bUseDST As Boolean) As Date Implements INSTradePeriodPC.DateTZLocalToExchange
        Return dDate
    End Function
    Public Function DateTZExchangeToLocal(ByVal dDate As Date, ByVal bUseDST As Boolean) As Date Implements INSTradePeriodPC.DateTZExchangeToLocal
        Return dDate
    End Function
    Public Function IsDuringDST(ByVal dDate As Date) As Boolean Implements INSTradePeriodPC.IsDuringDST
        Return False
    End Function
    ''' <summary>
    ''' dAdjustDate is set even when False is returned for a weekend.
    ''' </summary>
    Public Function AdjustDailyDate(ByVal dDate As Date, ByVal bLocalTime As Boolean, ByRef dAdjustDate As Date) As Boolean Implements INSTradePeriodPC.AdjustDailyDate
        dAdjustDate = dDate.Date
        Return IsWeekday(dDate)
    End Function
    Public Function IsValidDate(ByVal dDate As Date) As Boolean Implements INSTradePeriodPC.IsValidDate
        Return IsWeekday(dDate)
    End Function
    Public Function IsHoliday(ByVal dDate As Date) As Boolean Implements INSTradePeriodPC.IsHoliday
        Return False
    End Function
    ''' <summary>
    ''' Dates run from the TBO base to 1 Jan 2100.
    ''' </summary>
    Public Sub GetDateBounds(ByRef pdMinDate As Date, ByRef pdMaxDate As Date) Implements INSTradePeriodPC.GetDateBounds
        pdMinDate = mdBase
        pdMaxDate = New Date(2100, 1, 1)
    End Sub
    Public Function AdjustDateDST(ByVal dDate As Date, ByVal bReverse As Boolean) As Date Implements INSTradePeriodPC.AdjustDateDST
        Return dDate
    End Function

End Class
