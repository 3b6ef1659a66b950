Imports VTBase80

''' <summary>
''' Futures contracts of a commodity: the contract of a date, and the dates that the symbols
''' database's rules (Commodities: LastTrading, RolloverRule, FirstNotice) give a contract. A
''' contract is its commodity, its month code and the last digit of its year: ESZ5 is the December
''' 2025 contract of ES.
''' </summary>
Public Module modFuturesUtils
    Private Const MONTH_CODES As String = "FGHJKMNQUVXZ"
    Private ReadOnly masOrdinals() As String = {"First", "Second", "Third", "Fourth", "Fifth"}

    ''' <summary>
    ''' The contract whose month is the first of sTradingMonths (month codes, e.g. "HMUZ") at or
    ''' after the month of dDate; dDate becomes the first day of that month. For example ES, "HMUZ"
    ''' and 10 Oct 2025 give ESZ5 and 1 Dec 2025.
    ''' </summary>
    Public Function FutureSymbol(ByVal sCommodity As String, ByVal sTradingMonths As String, ByRef dDate As Date) As String
        Dim nYear As Integer = dDate.Year
        Dim nMonth As Integer = dDate.Month
        Dim nTried As Integer

        Do While sTradingMonths.ToUpperInvariant().IndexOf(MONTH_CODES.Chars(nMonth - 1)) < 0
            nTried += 1
            If nTried >= 12 Then Throw New ArgumentException("No month codes in """ & sTradingMonths & """.")
            nMonth += 1
            If nMonth > 12 Then
                nMonth = 1
                nYear += 1
            End If
        Loop
        dDate = New Date(nYear, nMonth, 1)
        Return sCommodity & MONTH_CODES.Chars(nMonth - 1) & (nYear Mod 10).ToString()
    End Function

    ''' <summary>
    ''' The date of a rule for the contract of the month of dContractMonth. A rule is
    ''' "ordinal day [Previous|Next]": the ordinal is First to Fifth, Last or a number; the day is
    ''' Day (a trading day: a weekday the trade period, if given, does not keep as a holiday) or a
    ''' weekday's name; Previous and Next take the month before or after the contract's. "Last Day
    ''' Previous" is the last trading day of the month before the contract's, "Third Friday" the
    ''' contract month's third Friday. An empty rule gives no date (Date.MinValue).
    ''' </summary>
    Public Function CalcDateByRule(ByVal sRule As String, ByVal dContractMonth As Date, ByVal oTP As INSTradePeriodPC) As Date
        Dim asWords() As String = sRule.Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)
        Dim dMonth As Date = New Date(dContractMonth.Year, dContractMonth.Month, 1)
        Dim nOrdinal As Integer
        Dim bLast As Boolean
        Dim nWeekday As Integer = -1
        Dim dDate As Date
        Dim nFound As Integer

        If asWords.Length = 0 Then Return Date.MinValue
        If asWords.Length > 3 OrElse asWords.Length < 2 Then Throw New ArgumentException("Unknown rule """ & sRule & """.")

        If asWords.Length = 3 Then
            If String.Equals(asWords(2), "Previous", StringComparison.OrdinalIgnoreCase) Then
                dMonth = dMonth.AddMonths(-1)
            ElseIf String.Equals(asWords(2), "Next", StringComparison.OrdinalIgnoreCase) Then
                dMonth = dMonth.AddMonths(1)
            Else
                Throw New ArgumentException("Unknown rule """ & sRule & """.")
            End If
        End If

        If String.Equals(asWords(0), "Last", StringComparison.OrdinalIgnoreCase) Then
            bLast = True
            nOrdinal = 1
        ElseIf Not Integer.TryParse(asWords(0), nOrdinal) Then
            nOrdinal = Array.FindIndex(masOrdinals, Function(s) String.Equals(s, asWords(0), StringComparison.OrdinalIgnoreCase)) + 1
        End If
        If Not String.Equals(asWords(1), "Day", StringComparison.OrdinalIgnoreCase) Then
            For nDay As Integer = 0 To 6
                If String.Equals(CType(nDay, DayOfWeek).ToString(), asWords(1), StringComparison.OrdinalIgnoreCase) Then nWeekday = nDay
            Next
            If nWeekday < 0 Then Throw New ArgumentException("Unknown rule """ & sRule & """.")
        End If
        If nOrdinal < 1 Then Throw New ArgumentException("Unknown rule """ & sRule & """.")

        ' Count the days that fit from the month's first day forwards, or from its last backwards.
        dDate = If(bLast, dMonth.AddMonths(1).AddDays(-1), dMonth)
        Do While dDate.Month = dMonth.Month
            If FitsRule(dDate, nWeekday, oTP) Then
                nFound += 1
                If nFound = nOrdinal Then Return dDate
            End If
            dDate = dDate.AddDays(If(bLast, -1, 1))
        Loop
        Throw New ArgumentException("Rule """ & sRule & """ gives no day in " & dMonth.ToString("MMM yyyy") & ".")
    End Function

    Private Function FitsRule(ByVal dDate As Date, ByVal nWeekday As Integer, ByVal oTP As INSTradePeriodPC) As Boolean
        If nWeekday >= 0 Then Return dDate.DayOfWeek = CType(nWeekday, DayOfWeek)
        If dDate.DayOfWeek = DayOfWeek.Saturday OrElse dDate.DayOfWeek = DayOfWeek.Sunday Then Return False
        Return oTP Is Nothing OrElse Not oTP.IsHoliday(dDate)
    End Function
End Module
