''' <summary>
''' One exchange: its trading session (open and close in the exchange's own time, on the days of
''' the week it trades) and its holidays. A session whose close is not after its open runs over
''' midnight and belongs to the trade date of the day it closes.
''' </summary>
Public Class CExchange

    Private msName As String
    Private msDescription As String = String.Empty
    Private msCountry As String = String.Empty
    Private mtSessionOpen As TimeSpan = New TimeSpan(9, 30, 0)
    Private mtSessionClose As TimeSpan = New TimeSpan(16, 0, 0)
    ' One bit for each DayOfWeek (bit 0 Sunday ... bit 6 Saturday): Monday to Friday.
    Private mnTradingDays As Integer = &H3E
    Private ReadOnly moHolidays As New SortedList(Of Date, String)

    Public Sub New(ByVal sName As String)
        msName = sName
    End Sub

    Public Property Name() As String
        Get
            Return msName
        End Get
        Friend Set(ByVal Value As String)
            msName = Value
        End Set
    End Property

    Public Property Description() As String
        Get
            Return msDescription
        End Get
        Set(ByVal Value As String)
            msDescription = Value
        End Set
    End Property

    Public Property Country() As String
        Get
            Return msCountry
        End Get
        Set(ByVal Value As String)
            msCountry = Value
        End Set
    End Property

    ''' <summary>
    ''' The time of day the session opens, in the exchange's time.
    ''' </summary>
    Public Property SessionOpen() As TimeSpan
        Get
            Return mtSessionOpen
        End Get
        Set(ByVal Value As TimeSpan)
            mtSessionOpen = Value
        End Set
    End Property

    Public Property SessionClose() As TimeSpan
        Get
            Return mtSessionClose
        End Get
        Set(ByVal Value As TimeSpan)
            mtSessionClose = Value
        End Set
    End Property

    Public Property TradingDays() As Integer
        Get
            Return mnTradingDays
        End Get
        Set(ByVal Value As Integer)
            mnTradingDays = Value
        End Set
    End Property

    Public Property TradesOn(ByVal nDay As DayOfWeek) As Boolean
        Get
            Return (mnTradingDays And (1 << nDay)) <> 0
        End Get
        Set(ByVal Value As Boolean)
            If Value Then
                mnTradingDays = mnTradingDays Or (1 << nDay)
            Else
                mnTradingDays = mnTradingDays And Not (1 << nDay)
            End If
        End Set
    End Property

    ''' <summary>
    ''' The holidays by date (the time of day dropped), each with its description.
    ''' </summary>
    Public ReadOnly Property Holidays() As SortedList(Of Date, String)
        Get
            Return moHolidays
        End Get
    End Property

    Public Sub AddHoliday(ByVal dDate As Date, ByVal sDescription As String)
        moHolidays(dDate.Date) = sDescription
    End Sub

    Public Sub RemoveHoliday(ByVal dDate As Date)
        moHolidays.Remove(dDate.Date)
    End Sub

    Public Function IsHoliday(ByVal dDate As Date) As Boolean
        Return moHolidays.ContainsKey(dDate.Date)
    End Function

    ''' <summary>
    ''' The trade date that a moment belongs to: its own date, or the next day's from the open of a
    ''' session that runs over midnight.
    ''' </summary>
    Public Function MakeTradeDate(ByVal dDate As Date) As Date
        If mtSessionClose <= mtSessionOpen AndAlso dDate.TimeOfDay >= mtSessionOpen Then
            Return dDate.Date.AddDays(1)
        End If
        Return dDate.Date
    End Function

    ''' <summary>
    ''' True when the exchange trades on that date: a trading day of the week and no holiday.
    ''' </summary>
    Public Function IsTradeDate(ByVal dDate As Date) As Boolean
        Return TradesOn(dDate.DayOfWeek) AndAlso Not IsHoliday(dDate)
    End Function

    ''' <summary>
    ''' True when dDate (exchange time) falls within the session, open and close included, of a
    ''' trade date.
    ''' </summary>
    Public Function InSession(ByVal dDate As Date) As Boolean
        Dim tTime As TimeSpan = dDate.TimeOfDay
        Dim bInHours As Boolean

        If mtSessionClose > mtSessionOpen Then
            bInHours = tTime >= mtSessionOpen AndAlso tTime <= mtSessionClose
        Else
            bInHours = tTime >= mtSessionOpen OrElse tTime <= mtSessionClose
        End If

        Return bInHours AndAlso IsTradeDate(MakeTradeDate(dDate))
    End Function

    Public Overrides Function ToString() As String
        Return msName
    End Function

End Class
