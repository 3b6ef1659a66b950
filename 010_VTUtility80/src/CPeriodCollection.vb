' CPeriod holds a chart timeframe as a periodicity plus a compression, a separate base pair, a
' parameter string and two analysis flags. It converts that timeframe to and from several text
' forms: display descriptions in six formats, loosely typed descriptions, field-name prefixes, a
' numeric key, a packed compression and a "|" parameter string. Comparison turns time-based
' periods into equivalent daily bar counts, using the shared trade period manager. The Periodicity
' and Compression setters also overwrite the base pair, so a different base must be assigned after
' them. Most members catch only the exceptions that FilterNativeException accepts, log them, and
' then return their type's default value.
Imports System.Runtime.InteropServices
Imports VTBase80

''' <summary>
''' Base class for defining a time period to be associated with an intertodayt user object (e.g. plot).
''' </summary>
<Guid("4E4B2ADA-AA33-4E54-923C-63180FBA5AFF")> _
<ClassInterface(ClassInterfaceType.None)> _
Partial Public Class CPeriod
    Implements IPeriod
    Implements IComparer
    Implements IComparer(Of CPeriod)
    Implements IComparable


    ''' <summary>
    ''' Untyped comparer entry point. Both arguments must be CPeriod instances. The ordering uses
    ''' only Periodicity and Compression, so the base pair, Parameters and the analysis flags never
    ''' affect the order.
    ''' </summary>
    Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare
        Dim sNativeInfo As String = String.Empty
        Try

            ' A non-CPeriod argument raises an ArgumentException that is built from both
            ' arguments' ToString. The catch clause below then handles it like any other
            ' exception.
            If Not (TypeOf x Is CPeriod) Or Not (TypeOf y Is CPeriod) Then
                Throw New ArgumentException("Invalid object type (!=CPeriod).", x.ToString & "; " & y.ToString)
            End If

            Dim oX As CPeriod = CType(x, CPeriod)
            Dim oY As CPeriod = CType(y, CPeriod)

            ' Compare1 and CompareTo both route through this line, so all three comparer entry
            ' points give the same order.
            Return ComparePC(oX.Periodicity, oX.Compression, oY.Periodicity, oY.Compression)

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeInfo)
            ' Every catch block in this class follows this pattern. LogError runs only when
            ' FilterNativeException returns True, and the native details end up appended to the
            ' stack trace. Otherwise the exception propagates to the caller. After logging, the
            ' function falls off its end and returns its type's default: 0 here, Nothing for
            ' strings and False for Booleans.
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' Returns a negative, zero or positive value, ordering periodicities by their real span. Equal
    ''' periodicities are ordered by compression. Pairs that involve enumeration values at or below
    ''' Minute are ordered by calculated status and then by enumeration value. All other pairs are
    ''' converted to daily-bar equivalents.
    ''' </summary>
    Private Function ComparePC(ByVal nPeriodicityX As enuPeriodicity, ByVal nCompressionX As Short, ByVal nPeriodicityY As enuPeriodicity, ByVal nCompressionY As Short) As Integer
        ' A fixed date literal anchors the calendar lookups below. For a given trade period setup,
        ' the computed bar count is therefore identical on every call, and the order does not
        ' drift with the current date.
        Dim dToday As DateTime = #11/22/2009#

        ' Same periodicity: the result is the raw compression difference. For example, Minute 5
        ' against Minute 15 gives -10, and Daily 3 against Daily 1 gives 2.
        If nPeriodicityX = nPeriodicityY Then
            Return nCompressionX - nCompressionY
        End If

        ' If either side sits at or below Minute in the enumeration, no bar conversion is done. A
        ' calculated periodicity always sorts after a non-calculated one. When both sides share
        ' the same calculated status, the enumeration difference decides.
        If nPeriodicityX <= enuPeriodicity.Minute OrElse nPeriodicityY <= enuPeriodicity.Minute Then
            If IsCalculated(nPeriodicityX) = IsCalculated(nPeriodicityY) Then
                Return nPeriodicityX - nPeriodicityY
            End If
            ' Exactly one side is calculated here, because the equal-status case has already
            ' returned.
            If IsCalculated(nPeriodicityX) Then
                Return 1
            End If
            Return -1
        End If

        ' Gets manager instances for Daily 1 and Weekly 1 from the global goTradePeriodMgr. The
        ' Daily one counts bars and the Weekly one steps back one trade date.
        Dim oTradeMarketTick As INSTradePeriodPC = goTradePeriodMgr.InstancePC(enuPeriodicity.Daily, 1)
        Dim oTradeMarketDayL As INSTradePeriodPC = goTradePeriodMgr.InstancePC(enuPeriodicity.Weekly, 1)
        Dim dYesterDay As DateTime = oTradeMarketDayL.PrevTradeDate(oTradeMarketDayL.MakeTradeDate(dToday))
        ' Counts the daily bars between the fixed date's weekly trade date and the weekly trade
        ' date before it. Math.Abs makes the count positive whichever way the manager measures the
        ' interval. Every Weekly, Monthly, Quarterly and Yearly conversion below scales from this
        ' number.
        Dim nNumTradeBarsToday As Integer = Math.Abs(oTradeMarketTick.NumTradeBarsBetween(oTradeMarketDayL.MakeTradeDate(dToday), dYesterDay))

        ' Determine real equivalent timeframe bars so that periods are being compared in equivalently.
        Dim nEquivalentTimeframeBarsX As Integer     ' bars in terms of the base periodicity 
        Dim nEquivalentTimeframeBarsY As Integer     ' bars in terms of the base periodicity
        ' Daily compression counts as bars directly; the other periodicities multiply the weekly
        ' bar count. With a weekly count of 5, Weekly 2 gives 10 and Monthly 1 gives Round(22.0) *
        ' 1 = 22. Quarterly 1 gives 65 and Yearly 1 gives 260. Any periodicity not listed leaves
        ' the variable at 0.
        If nPeriodicityX = enuPeriodicity.Daily Then
            nEquivalentTimeframeBarsX = nCompressionX
        ElseIf nPeriodicityX = enuPeriodicity.Weekly Then
            nEquivalentTimeframeBarsX = nNumTradeBarsToday * nCompressionX
        ElseIf nPeriodicityX = enuPeriodicity.Monthly Then
            nEquivalentTimeframeBarsX = CInt(Math.Round(nNumTradeBarsToday * 4.4) * nCompressionX)
        ElseIf nPeriodicityX = enuPeriodicity.Quarterly Then
            nEquivalentTimeframeBarsX = nNumTradeBarsToday * 13 * nCompressionX
        ElseIf nPeriodicityX = enuPeriodicity.Yearly Then
            nEquivalentTimeframeBarsX = nNumTradeBarsToday * 52 * nCompressionX
        End If

        ' Same mapping as for X, applied to the second period. With a weekly count of 5, Daily 30
        ' gives 30 bars.
        If nPeriodicityY = enuPeriodicity.Daily Then
            nEquivalentTimeframeBarsY = nCompressionY
        ElseIf nPeriodicityY = enuPeriodicity.Weekly Then
            nEquivalentTimeframeBarsY = nNumTradeBarsToday * nCompressionY
        ElseIf nPeriodicityY = enuPeriodicity.Monthly Then
            nEquivalentTimeframeBarsY = CInt(Math.Round(nNumTradeBarsToday * 4.4) * nCompressionY)
        ElseIf nPeriodicityY = enuPeriodicity.Quarterly Then
            nEquivalentTimeframeBarsY = nNumTradeBarsToday * 13 * nCompressionY
        ElseIf nPeriodicityY = enuPeriodicity.Yearly Then
            nEquivalentTimeframeBarsY = nNumTradeBarsToday * 52 * nCompressionY
        End If

        ' The larger bar equivalent sorts later. Continuing the example, Daily 30 (30 bars)
        ' against Monthly 1 (22 bars) returns 1. When the bar counts tie, such as Daily 5 against
        ' Weekly 1 with a weekly count of 5, the enumeration difference breaks the tie.
        If nEquivalentTimeframeBarsX > nEquivalentTimeframeBarsY Then
            Return 1
        ElseIf nEquivalentTimeframeBarsX = nEquivalentTimeframeBarsY Then
            Return nPeriodicityX - nPeriodicityY
        Else
            Return -1
        End If
    End Function

    ''' <summary>
    ''' Typed IComparer(Of CPeriod) implementation. It forwards to the untyped Compare, so a list of
    ''' CPeriod can be sorted with either comparer and get the same result.
    ''' </summary>
    Public Function Compare1(ByVal x As CPeriod, ByVal y As CPeriod) As Integer Implements IComparer(Of CPeriod).Compare
        Dim sNativeInfo As String = String.Empty
        Try
            Return Compare(x, y)
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' IComparable implementation. It compares this instance against obj, so a non-CPeriod obj ends
    ''' up in Compare's argument check.
    ''' </summary>
    Public Function CompareTo(ByVal obj As Object) As Integer Implements IComparable.CompareTo
        Dim sNativeInfo As String = String.Empty
        Try
            Return Compare(Me, obj)
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' Convenience overload that reads Periodicity and Compression from the instance. A Nothing
    ''' oPeriod raises here and is handled by the catch filter.
    ''' </summary>
    Public Shared Function GetDescription(ByVal oPeriod As CPeriod, ByVal nFormat As enuCPeriodDescription) As String
        Dim sNativeInfo As String = String.Empty
        Try
            Return GetDescription(oPeriod.Periodicity, oPeriod.Compression, nFormat)
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' Returns the description of the given periodicity and compression
    ''' in the specified format.
    ''' </summary>
    Public Shared Function GetDescription(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nFormat As enuCPeriodDescription) As String
        ' Holds the current culture's currency symbol. It is assigned and prefixed only in the
        ' Range branches of every format.
        Dim sCID As String
        Dim sNativeInfo As String = String.Empty
        Try
            ' A new CultureInfo is built from the current culture's name. Range descriptions
            ' therefore begin with that culture's currency symbol, and the text differs between
            ' machines with different regional settings.
            If nPeriodicity = enuPeriodicity.Range Then
                Dim oForeignCultureInfo As New System.Globalization.CultureInfo(System.Globalization.CultureInfo.CurrentCulture.Name)
                sCID = oForeignCultureInfo.NumberFormat.CurrencySymbol
            End If

            ' Every format follows the same rule. A compression of 1 or less gives the bare word,
            ' such as "DAILY" or "TICK". Larger compressions give the number followed by the
            ' plural word, such as "5 DAYS". Range and Shares always show the number, and AllData
            ' ignores the compression.
            Select Case nFormat
                Case enuCPeriodDescription.enuRegular
                    Select Case nPeriodicity
                        Case enuPeriodicity.Range : Return sCID & Format(nCompression) & " RANGE"
                        Case enuPeriodicity.Shares : Return Format(nCompression) & " SHARES"
                        Case enuPeriodicity.Tick : Return TIIf(nCompression <= 1, "TICK", Format(nCompression) & " TICKS")
                        Case enuPeriodicity.Minute : Return TIIf(nCompression <= 1, "1 MINUTE", Format(nCompression) & " MINUTES")
                        Case enuPeriodicity.Daily : Return TIIf(nCompression <= 1, "DAILY", Format(nCompression) & " DAYS")
                        Case enuPeriodicity.Weekly : Return TIIf(nCompression <= 1, "WEEKLY", Format(nCompression) & " WEEKS")
                        Case enuPeriodicity.Monthly : Return TIIf(nCompression <= 1, "MONTHLY", Format(nCompression) & " MONTHS")
                        Case enuPeriodicity.Quarterly : Return TIIf(nCompression <= 1, "QUARTERLY", Format(nCompression) & " QUARTERS")
                        Case enuPeriodicity.Yearly : Return TIIf(nCompression <= 1, "YEARLY", Format(nCompression) & " YEARS")
                        Case enuPeriodicity.AllData : Return "ALL"
                        Case Else : Return "UNKNOWN"
                    End Select
                ' This format has the same structure as enuRegular, but each text goes through TL.
                ' The counted forms pass the compression as a second argument with a %1
                ' placeholder in the text. The "UNKNOWN" fallback does not go through TL.
                Case enuCPeriodDescription.enuRegularTL
                    Select Case nPeriodicity
                        Case enuPeriodicity.Range : Return sCID & TL("%1 RANGE", nCompression)
                        Case enuPeriodicity.Shares : Return TL("%1 SHARES", nCompression)
                        Case enuPeriodicity.Tick : Return TIIf(nCompression <= 1, TL("TICK"), TL("%1 TICKS", nCompression))
                        Case enuPeriodicity.Minute : Return TIIf(nCompression <= 1, TL("1 MINUTE"), TL("%1 MINUTES", nCompression))
                        Case enuPeriodicity.Daily : Return TIIf(nCompression <= 1, TL("DAILY"), TL("%1 DAYS", nCompression))
                        Case enuPeriodicity.Weekly : Return TIIf(nCompression <= 1, TL("WEEKLY"), TL("%1 WEEKS", nCompression))
                        Case enuPeriodicity.Monthly : Return TIIf(nCompression <= 1, TL("MONTHLY"), TL("%1 MONTHS", nCompression))
                        Case enuPeriodicity.Quarterly : Return TIIf(nCompression <= 1, TL("QUARTERLY"), TL("%1 QUARTERS", nCompression))
                        Case enuPeriodicity.Yearly : Return TIIf(nCompression <= 1, TL("YEARLY"), TL("%1 YEARS", nCompression))
                        Case enuPeriodicity.AllData : Return TL("ALL")
                        Case Else : Return "UNKNOWN"
                    End Select
                ' Mixed-case counterpart of enuRegular, for example "Weekly" or "3 Weeks". Its
                ' unknown fallback is also mixed case, "Unknown".
                Case enuCPeriodDescription.enuNiceCase
                    Select Case nPeriodicity
                        Case enuPeriodicity.Range : Return sCID + Format(nCompression) + " Range"
                        Case enuPeriodicity.Shares : Return Format(nCompression) + " Shares"
                        Case enuPeriodicity.Tick : Return TIIf(nCompression <= 1, "Tick", Format(nCompression) + " Ticks")
                        Case enuPeriodicity.Minute : Return TIIf(nCompression <= 1, "1 Minute", Format(nCompression) + " Minutes")
                        Case enuPeriodicity.Daily : Return TIIf(nCompression <= 1, "Daily", Format(nCompression) + " Days")
                        Case enuPeriodicity.Weekly : Return TIIf(nCompression <= 1, "Weekly", Format(nCompression) + " Weeks")
                        Case enuPeriodicity.Monthly : Return TIIf(nCompression <= 1, "Monthly", Format(nCompression) + " Months")
                        Case enuPeriodicity.Quarterly : Return TIIf(nCompression <= 1, "Quarterly", Format(nCompression) + " Quarters")
                        Case enuPeriodicity.Yearly : Return TIIf(nCompression <= 1, "Yearly", Format(nCompression) + " Years")
                        Case enuPeriodicity.AllData : Return "All"
                        Case Else : Return "Unknown"
                    End Select
                Case enuCPeriodDescription.enuNiceCaseTL
                    Select Case nPeriodicity
                        Case enuPeriodicity.Range : Return sCID + TL("%1 Range", nCompression)
                        Case enuPeriodicity.Shares : Return TL("%1 Shares", nCompression)
                        Case enuPeriodicity.Tick : Return TIIf(nCompression <= 1, TL("Tick"), TL("%1 Ticks", nCompression))
                        Case enuPeriodicity.Minute : Return TIIf(nCompression <= 1, TL("1 Minute"), TL("%1 Minutes", nCompression))
                        Case enuPeriodicity.Daily : Return TIIf(nCompression <= 1, TL("Daily"), TL("%1 Days", nCompression))
                        Case enuPeriodicity.Weekly : Return TIIf(nCompression <= 1, TL("Weekly"), TL("%1 Weeks", nCompression))
                        Case enuPeriodicity.Monthly : Return TIIf(nCompression <= 1, TL("Monthly"), TL("%1 Months", nCompression))
                        Case enuPeriodicity.Quarterly : Return TIIf(nCompression <= 1, TL("Quarterly"), TL("%1 Quarters", nCompression))
                        Case enuPeriodicity.Yearly : Return TIIf(nCompression <= 1, TL("Yearly"), TL("%1 Years", nCompression))
                        Case enuPeriodicity.AllData : Return TL("All")
                        Case Else : Return "UNKNOWN"
                    End Select
                ' Abbreviated forms, for example "DAY", "2 DAYS", "WK" and "4 WK". Tick and Minute
                ' use "T" and "M" with the count.
                Case enuCPeriodDescription.enuShort
                    Select Case nPeriodicity
                        Case enuPeriodicity.Range : Return sCID + Format(nCompression) + " RN"
                        Case enuPeriodicity.Shares : Return Format(nCompression) + " SH"
                        Case enuPeriodicity.Tick : Return TIIf(nCompression <= 1, "T", Format(nCompression) + " T")
                        Case enuPeriodicity.Minute : Return TIIf(nCompression <= 1, "1 M", Format(nCompression) + " M")
                        Case enuPeriodicity.Daily : Return TIIf(nCompression <= 1, "DAY", Format(nCompression) + " DAYS")
                        Case enuPeriodicity.Weekly : Return TIIf(nCompression <= 1, "WK", Format(nCompression) + " WK")
                        Case enuPeriodicity.Monthly : Return TIIf(nCompression <= 1, "MN", Format(nCompression) + " MN")
                        Case enuPeriodicity.Quarterly : Return TIIf(nCompression <= 1, "QT", Format(nCompression) + " QT")
                        Case enuPeriodicity.Yearly : Return TIIf(nCompression <= 1, "YR", Format(nCompression) + " YR")
                        Case enuPeriodicity.AllData : Return "ALL"
                        Case Else : Return "UNKNOWN"
                    End Select
                Case enuCPeriodDescription.enuShortTL
                    Select Case nPeriodicity
                        Case enuPeriodicity.Range : Return sCID + TL("%1 RN", nCompression)
                        Case enuPeriodicity.Shares : Return TL("%1 SH", nCompression)
                        Case enuPeriodicity.Tick : Return TIIf(nCompression <= 1, TL("T"), TL("%1 T", nCompression))
                        Case enuPeriodicity.Minute : Return TIIf(nCompression <= 1, TL("1 M"), TL("%1 M", nCompression))
                        Case enuPeriodicity.Daily : Return TIIf(nCompression <= 1, TL("DAY"), TL("%1 DAYS", nCompression))
                        Case enuPeriodicity.Weekly : Return TIIf(nCompression <= 1, TL("WK"), TL("%1 WK", nCompression))
                        Case enuPeriodicity.Monthly : Return TIIf(nCompression <= 1, TL("MN"), TL("%1 MN", nCompression))
                        Case enuPeriodicity.Quarterly : Return TIIf(nCompression <= 1, TL("QT"), TL("%1 QT", nCompression))
                        Case enuPeriodicity.Yearly : Return TIIf(nCompression <= 1, TL("YR"), TL("%1 YR", nCompression))
                        Case enuPeriodicity.AllData : Return TL("ALL")
                        Case Else : Return "UNKNOWN"
                    End Select
                ' Shortest forms. Most periodicities use one letter, for example "D", "3 D", "W"
                ' or "Q". Monthly keeps "MN", and AllData becomes "A".
                Case enuCPeriodDescription.enuXShort
                    Select Case nPeriodicity
                        Case enuPeriodicity.Range : Return sCID + Format(nCompression) + " R"
                        Case enuPeriodicity.Shares : Return Format(nCompression) + " S"
                        Case enuPeriodicity.Tick : Return TIIf(nCompression <= 1, "T", Format(nCompression) + " T")
                        Case enuPeriodicity.Minute : Return TIIf(nCompression <= 1, "1 M", Format(nCompression) + " M")
                        Case enuPeriodicity.Daily : Return TIIf(nCompression <= 1, "D", Format(nCompression) + " D")
                        Case enuPeriodicity.Weekly : Return TIIf(nCompression <= 1, "W", Format(nCompression) + " W")
                        Case enuPeriodicity.Monthly : Return TIIf(nCompression <= 1, "MN", Format(nCompression) + " MN")
                        Case enuPeriodicity.Quarterly : Return TIIf(nCompression <= 1, "Q", Format(nCompression) + " Q")
                        Case enuPeriodicity.Yearly : Return TIIf(nCompression <= 1, "Y", Format(nCompression) + " Y")
                        Case enuPeriodicity.AllData : Return "A"
                        Case Else : Return "UNKNOWN"
                    End Select
                Case enuCPeriodDescription.enuXShortTL
                    Select Case nPeriodicity
                        Case enuPeriodicity.Range : Return sCID + TL("%1 R", nCompression)
                        Case enuPeriodicity.Shares : Return TL("%1 S", nCompression)
                        Case enuPeriodicity.Tick : Return TIIf(nCompression <= 1, TL("T"), TL("%1 T", nCompression))
                        Case enuPeriodicity.Minute : Return TIIf(nCompression <= 1, TL("1 M"), TL("%1 M", nCompression))
                        Case enuPeriodicity.Daily : Return TIIf(nCompression <= 1, TL("D"), TL("%1 D", nCompression))
                        Case enuPeriodicity.Weekly : Return TIIf(nCompression <= 1, TL("W"), TL("%1 W", nCompression))
                        Case enuPeriodicity.Monthly : Return TIIf(nCompression <= 1, TL("MN"), TL("%1 MN", nCompression))
                        Case enuPeriodicity.Quarterly : Return TIIf(nCompression <= 1, TL("Q"), TL("%1 Q", nCompression))
                        Case enuPeriodicity.Yearly : Return TIIf(nCompression <= 1, TL("Y"), TL("%1 Y", nCompression))
                        Case enuPeriodicity.AllData : Return TL("A")
                        Case Else : Return "UNKNOWN"
                    End Select
                ' A format value outside the listed ones gives "UNKNOWN" for any periodicity.
                Case Else
                    Return "UNKNOWN"
            End Select
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' Inverse of GetDescription for an exact, non-fuzzy description. It reads a leading number as
    ''' the compression, regenerates the description of each candidate periodicity with that
    ''' compression in nFormat, and compares the texts case-insensitively. The first candidate that
    ''' matches sets nPeriodicity.
    ''' </summary>
    Public Shared Sub GetTimeframe(ByVal sDescription As String, ByVal nFormat As enuCPeriodDescription, ByRef nPeriodicity As enuPeriodicity, ByRef nCompression As Short)
        Dim sNativeInfo As String = String.Empty
        Try
            ' Outputs start at Undefined and 1. If no candidate matches, the caller receives
            ' Undefined with the parsed compression.
            nPeriodicity = enuPeriodicity.Undefined
            nCompression = 1

            ' Each pair of spaces becomes one, so a doubled space between the number and the word
            ' still matches the single-spaced generated text.
            sDescription = sDescription.Replace("  ", " ")
            ' The longest numeric prefix of up to five characters wins. For "15 MINUTES", "1"
            ' gives 1, then "15" gives 15, and the longer prefixes that contain letters are not
            ' numeric. A five-digit prefix above the Short range raises an overflow, which goes to
            ' the catch filter.
            If IsNumeric(Left(sDescription, 1)) Then nCompression = CShort(Left(sDescription, 1))
            If IsNumeric(Left(sDescription, 2)) Then nCompression = CShort(Left(sDescription, 2))
            If IsNumeric(Left(sDescription, 3)) Then nCompression = CShort(Left(sDescription, 3))
            If IsNumeric(Left(sDescription, 4)) Then nCompression = CShort(Left(sDescription, 4))
            If IsNumeric(Left(sDescription, 5)) Then nCompression = CShort(Left(sDescription, 5))
            ' Zero or negative prefixes become 1, matching the singular wording that
            ' GetDescription uses for compressions of 1 or less.
            If nCompression <= 0 Then nCompression = 1

            ' Select Case True runs the tests in order and stops at the first match. For "3
            ' weeks", the Minute and Daily tests fail, and "3 WEEKS" then matches Weekly with a
            ' text comparison that ignores case.
            Select Case True
                Case StrComp(GetDescription(enuPeriodicity.Minute, nCompression, nFormat), sDescription, CompareMethod.Text) = 0 : nPeriodicity = enuPeriodicity.Minute
                Case StrComp(GetDescription(enuPeriodicity.Daily, nCompression, nFormat), sDescription, CompareMethod.Text) = 0 : nPeriodicity = enuPeriodicity.Daily
                Case StrComp(GetDescription(enuPeriodicity.Weekly, nCompression, nFormat), sDescription, CompareMethod.Text) = 0 : nPeriodicity = enuPeriodicity.Weekly
                Case StrComp(GetDescription(enuPeriodicity.Monthly, nCompression, nFormat), sDescription, CompareMethod.Text) = 0 : nPeriodicity = enuPeriodicity.Monthly
                Case StrComp(GetDescription(enuPeriodicity.Quarterly, nCompression, nFormat), sDescription, CompareMethod.Text) = 0 : nPeriodicity = enuPeriodicity.Quarterly
                Case StrComp(GetDescription(enuPeriodicity.Yearly, nCompression, nFormat), sDescription, CompareMethod.Text) = 0 : nPeriodicity = enuPeriodicity.Yearly
                Case StrComp(GetDescription(enuPeriodicity.Tick, nCompression, nFormat), sDescription, CompareMethod.Text) = 0 : nPeriodicity = enuPeriodicity.Tick
                Case StrComp(GetDescription(enuPeriodicity.Shares, nCompression, nFormat), sDescription, CompareMethod.Text) = 0 : nPeriodicity = enuPeriodicity.Shares
                Case StrComp(GetDescription(enuPeriodicity.Range, nCompression, nFormat), sDescription, CompareMethod.Text) = 0 : nPeriodicity = enuPeriodicity.Range
                Case StrComp(GetDescription(enuPeriodicity.AllData, nCompression, nFormat), sDescription, CompareMethod.Text) = 0 : nPeriodicity = enuPeriodicity.AllData
                ' Tested last: GetDescription returns the format's unknown text for Undefined, so
                ' a description that reads "UNKNOWN" maps back to Undefined.
                Case StrComp(GetDescription(enuPeriodicity.Undefined, nCompression, nFormat), sDescription, CompareMethod.Text) = 0 : nPeriodicity = enuPeriodicity.Undefined
            End Select
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    ''' <summary>
    ''' Returns true if the current periodicity is intraday or timebased.
    ''' This property reduces code length and increases code clarity.
    ''' </summary>
    Public ReadOnly Property Intraday() As Boolean
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                ' Instance form of IsIntradayPeriodicity. It tests the current periodicity, not
                ' the base periodicity.
                Return IsIntradayPeriodicity(mnPeriodicity)
            Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    Public ReadOnly Property TimeBased() As Boolean
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                ' Uses the current periodicity. Tick is not included, so a Tick period reports
                ' Intraday = True but TimeBased = False.
                Return IsTimeBased(mnPeriodicity)
            Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    Public ReadOnly Property Calculated() As Boolean
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                ' True for the calculated periodicities listed in IsCalculated, based on the
                ' current periodicity.
                Return IsCalculated(mnPeriodicity)
            Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Returns true if a specific periodicity is intraday or timebased.
    ''' This function reduces code length and increases code clarity.
    ''' </summary>
    ''' <param name="nPeriodicity">Periodicity.</param>
    Public Shared Function IsIntradayPeriodicity(ByVal nPeriodicity As enuPeriodicity) As Boolean
        Dim sNativeInfo As String = String.Empty
        Try
            ' Only Minute and Tick count as intraday. Shares and Range are excluded even though
            ' they are built from intraday data.
            Return nPeriodicity = enuPeriodicity.Minute Or nPeriodicity = enuPeriodicity.Tick
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' Returns true if a specific periodicity is time-based (intraday or timebased).
    ''' This function reduces code length and increases code clarity.
    ''' </summary>
    ''' <param name="nPeriodicity">Periodicity.</param>
    Public Shared Function IsTimeBased(ByVal nPeriodicity As enuPeriodicity) As Boolean
        Dim sNativeInfo As String = String.Empty
        Try
            ' Minute through Yearly are time-based. Tick, AllData, Undefined and the calculated
            ' periodicities are not.
            Return nPeriodicity = enuPeriodicity.Minute Or nPeriodicity = enuPeriodicity.Daily _
                Or nPeriodicity = enuPeriodicity.Weekly Or nPeriodicity = enuPeriodicity.Monthly Or nPeriodicity = enuPeriodicity.Quarterly _
                Or nPeriodicity = enuPeriodicity.Yearly
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    Public Shared Function IsCalculated(ByVal nPeriodicity As enuPeriodicity) As Boolean
        Dim sNativeInfo As String = String.Empty
        Try
            ' Calculated set: Candle, MonthlyDW, Point, Renko, Shares and Range. ComparePC uses
            ' this set to push calculated periods after plain ones.
            Return nPeriodicity = enuPeriodicity.Candle Or nPeriodicity = enuPeriodicity.MonthlyDW Or nPeriodicity = enuPeriodicity.Point _
                Or nPeriodicity = enuPeriodicity.Renko Or nPeriodicity = enuPeriodicity.Shares Or nPeriodicity = enuPeriodicity.Range
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    Public Shared Function HasParameters(ByVal nPeriodicity As enuPeriodicity) As Boolean
        Dim sNativeInfo As String = String.Empty
        Try
            ' The same set as IsCalculated without Candle. A Candle period is calculated but takes
            ' no parameters.
            Return nPeriodicity = enuPeriodicity.MonthlyDW Or nPeriodicity = enuPeriodicity.Renko Or nPeriodicity = enuPeriodicity.Range _
                    Or nPeriodicity = enuPeriodicity.Shares Or nPeriodicity = enuPeriodicity.Point
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' Returns true if a specific periodicity is non time based (intraday, daily, weekly, monthly, quarterly, >> yearly)
    ''' (usually dependent on volume or price composition).
    ''' </summary>
    ''' <param name="nPeriodicity">Periodicity.</param>
    Public Shared Function IsNonTimeBased(ByVal nPeriodicity As enuPeriodicity) As Boolean
        Dim sNativeInfo As String = String.Empty
        Try
            ' Tick plus every periodicity of the calculated set. SetPCFromFuzzyDescription uses
            ' this test to decide whether the 1000 compression cap applies.
            Return nPeriodicity = enuPeriodicity.Tick Or nPeriodicity = enuPeriodicity.Shares Or nPeriodicity = enuPeriodicity.Range _
                Or nPeriodicity = enuPeriodicity.MonthlyDW Or nPeriodicity = enuPeriodicity.Point Or nPeriodicity = enuPeriodicity.Renko _
                Or nPeriodicity = enuPeriodicity.Candle
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' Sets the current and base pairs to the same values in one step. This is the same effect as
    ''' assigning Periodicity and then Compression.
    ''' </summary>
    Public Sub Initialize(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short)
        Dim sNativeInfo As String = String.Empty
        Try
            mnPeriodicity = nPeriodicity
            mnCompression = nCompression
            mnBasePeriodicity = nPeriodicity
            mnBaseCompression = nCompression
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    '
    ' Local variables used in properties
    '
    Private mbAnalyzeStrategies As Boolean
    Private mbAnalyzePatterns As Boolean
    ''' <summary>
    ''' Stored only; how many latest bars to load is decided by the callers that read LastBars.
    ''' </summary>
    Private mnLastBars As Integer
    ''' <summary>
    ''' Stored only; this class does not check MinRecs against any record count.
    ''' </summary>
    Private mnMinRecs As Integer
    ''' <summary>
    ''' Current periodicity and compression. The comparison, description, key and prefix members all
    ''' read this pair.
    ''' </summary>
    Private mnPeriodicity As enuPeriodicity
    Private mnCompression As Short
    ''' <summary>
    ''' Base pair. Initialize and the Periodicity and Compression setters overwrite it, so only the
    ''' Base setters can make it differ from the current pair.
    ''' </summary>
    Private mnBasePeriodicity As enuPeriodicity
    Private mnBaseCompression As Short
    ''' <summary>
    ''' Parameters of a calculated period. ParsePeriodParams reads the "|" format that
    ''' BuildPeriodParamsString writes.
    ''' </summary>
    Private msParameters As String

    ''' <summary>
    ''' When set to true, it indicates that the current chart will be used for strategy analysis.
    ''' </summary>
    ''' <value>True/false.</value>
    Public Property AnalyzeStrategies() As Boolean
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Return mbAnalyzeStrategies
            Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal bAnalyzeStrategies As Boolean)
            ' The setters in this class have no catch block, so an exception from an assignment
            ' would reach the caller directly.
            mbAnalyzeStrategies = bAnalyzeStrategies
        End Set
    End Property

    ''' <summary>
    ''' When set to true, it indicates that the current chart will be used for pattern analysis.
    ''' </summary>
    ''' <value>True/false.</value>
    Public Property AnalyzePatterns() As Boolean
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Return mbAnalyzePatterns
            Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal bAnalyzePatterns As Boolean)
            mbAnalyzePatterns = bAnalyzePatterns
        End Set
    End Property

    Property Analyze() As Boolean
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                ' Read side: true if either analysis flag is set.
                Return mbAnalyzeStrategies Or mbAnalyzePatterns
            Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal bAnalyze As Boolean)
            ' Write side: assigns the same value to both flags, so setting Analyze = False clears
            ' strategy and pattern analysis together.
            mbAnalyzeStrategies = bAnalyze
            mbAnalyzePatterns = bAnalyze
        End Set
    End Property

    ''' <summary>
    ''' If greater than 0, indicates how many of the latest bars to include in loading historical data.
    ''' True/false.
    ''' It is intended to be used for faster initial loading of a certain number of bars while loading
    ''' the rest of the data in a lazy way.
    ''' </summary>
    Public Property LastBars() As Integer
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Return mnLastBars
            Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal nLastBars As Integer)
            ' The value is stored as given. Zero or negative values are not rejected here.
            mnLastBars = nLastBars
        End Set
    End Property

    ''' <summary>
    ''' Returns / sets the miunum number of needed records in the recordset.
    ''' This property was added for usage by classes that deal with mass data analysis (e.g. Patterns and Strategies).
    ''' </summary>
    ''' <value>A positive integer.</value>
    Public Property MinRecs() As Integer
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Return mnMinRecs
            Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal nMinRecs As Integer)
            mnMinRecs = nMinRecs
        End Set
    End Property

    ''' <summary>
    ''' Returns / sets the periodicity or the current chart.
    ''' </summary>
    ''' <value>Bar periodicity or undefined if undefined.</value>
    Public Property Periodicity() As enuPeriodicity
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Return mnPeriodicity
            Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal nPeriodicity As enuPeriodicity)
            ' Also resets the base periodicity. To give a period a different base, assign
            ' BasePeriodicity after Periodicity, or the base value is lost.
            mnPeriodicity = nPeriodicity
            mnBasePeriodicity = nPeriodicity
        End Set
    End Property

    ''' <summary>
    ''' Returns / sets the compression of the current chart.
    ''' </summary>
    ''' <value>Bar compression or 0 if undefined.</value>
    Public Property Compression() As Short
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Return mnCompression
            Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal nCompression As Short)
            ' Also resets the base compression, so BaseCompression must be assigned after
            ' Compression.
            mnCompression = nCompression
            mnBaseCompression = nCompression
        End Set
    End Property

    ''' <summary>
    ''' Returns / sets the base periodicity of the current chart.
    ''' </summary>
    ''' <value>Bar base periodicity or NONE if undefined.</value>
    Public Property BasePeriodicity() As enuPeriodicity
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Return mnBasePeriodicity
            Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal nBasePeriodicity As enuPeriodicity)
            ' Changes only the base value. This is the only way, besides the fuzzy setters and
            ' Initialize, to make the base differ from the current periodicity.
            mnBasePeriodicity = nBasePeriodicity
        End Set
    End Property

    ''' <summary>
    ''' Returns / sets the base compression of the current chart.
    ''' </summary>
    ''' <value>Bar base compression or 0 if undefined.</value>
    Public Property BaseCompression() As Short
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Return mnBaseCompression
            Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal nBaseCompression As Short)
            mnBaseCompression = nBaseCompression
        End Set
    End Property

    ''' <summary>
    ''' Explicit, read-only IPeriod members. They return the fields directly, without the catch
    ''' wrapper of the public properties.
    ''' </summary>
    Private ReadOnly Property IPeriod_Periodicity() As enuPeriodicity Implements IPeriod.Periodicity
        Get
            Return mnPeriodicity
        End Get
    End Property

    Private ReadOnly Property IPeriod_Compression() As Short Implements IPeriod.Compression
        Get
            Return mnCompression
        End Get
    End Property

    Private ReadOnly Property IPeriod_BasePeriodicity() As enuPeriodicity Implements IPeriod.BasePeriodicity
        Get
            Return mnBasePeriodicity
        End Get
    End Property

    Private ReadOnly Property IPeriod_BaseCompression() As Short Implements IPeriod.BaseCompression
        Get
            Return mnBaseCompression
        End Get
    End Property

    ''' <summary>
    ''' Returns / sets the calculated periodicity parameters.
    ''' </summary>
    ''' <value>String.</value>
    Public Property Parameters() As String
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Return msParameters
            Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal Value As String)
            msParameters = Value
        End Set
    End Property

    ''' <summary>
    ''' Returns / sets the period description.
    ''' </summary>
    ''' <value>String.</value>
    Public Property Description() As String
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                ' Regular uppercase description, for example "5 MINUTES" or "DAILY".
                Return GetDescription(mnPeriodicity, mnCompression, enuCPeriodDescription.enuRegular)
            Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal sDescription As String)
            ' Parses through GetTimeframe into the current fields only. Unlike the Periodicity and
            ' Compression setters, this leaves the base pair unchanged. Text that matches no
            ' candidate leaves the period Undefined.
            GetTimeframe(sDescription, enuCPeriodDescription.enuRegular, mnPeriodicity, mnCompression)
        End Set
    End Property
    Public Property DescriptionTL() As String
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Return GetDescription(mnPeriodicity, mnCompression, enuCPeriodDescription.enuRegularTL)
            Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal sDescription As String)
            ' The same behaviour as the Description setter, for each of the other formats. Each
            ' setter must receive text in its own format to match.
            GetTimeframe(sDescription, enuCPeriodDescription.enuRegularTL, mnPeriodicity, mnCompression)
        End Set
    End Property
    Public Property DescriptionNiceCase() As String
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Return GetDescription(mnPeriodicity, mnCompression, enuCPeriodDescription.enuNiceCase)
            Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal sDescription As String)
            GetTimeframe(sDescription, enuCPeriodDescription.enuNiceCase, mnPeriodicity, mnCompression)
        End Set
    End Property
    Public Property DescriptionNiceCaseTL() As String
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Return GetDescription(mnPeriodicity, mnCompression, enuCPeriodDescription.enuNiceCaseTL)
            Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal sDescription As String)
            GetTimeframe(sDescription, enuCPeriodDescription.enuNiceCaseTL, mnPeriodicity, mnCompression)
        End Set
    End Property
    Public Property ShortDescription() As String
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Return GetDescription(mnPeriodicity, mnCompression, enuCPeriodDescription.enuShort)
            Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal sDescription As String)
            GetTimeframe(sDescription, enuCPeriodDescription.enuShort, mnPeriodicity, mnCompression)
        End Set
    End Property
    Public Property ShortDescriptionTL() As String
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Return GetDescription(mnPeriodicity, mnCompression, enuCPeriodDescription.enuShortTL)
            Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal sDescription As String)
            GetTimeframe(sDescription, enuCPeriodDescription.enuShortTL, mnPeriodicity, mnCompression)
        End Set
    End Property
    Public Property XShortDescription() As String
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Return GetDescription(mnPeriodicity, mnCompression, enuCPeriodDescription.enuXShort)
            Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal sDescription As String)
            GetTimeframe(sDescription, enuCPeriodDescription.enuXShort, mnPeriodicity, mnCompression)
        End Set
    End Property
    Public Property XShortDescriptionTL() As String
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Return GetDescription(mnPeriodicity, mnCompression, enuCPeriodDescription.enuXShortTL)
            Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal sDescription As String)
            GetTimeframe(sDescription, enuCPeriodDescription.enuXShortTL, mnPeriodicity, mnCompression)
        End Set
    End Property

    ''' <summary>
    ''' Debugger and string conversions show the ShortDescriptionTL text, for example "2 WK" when TL
    ''' leaves the text unchanged.
    ''' </summary>
    Public Overrides Function ToString() As String
        Dim sNativeInfo As String = String.Empty
        Try
            Return ShortDescriptionTL
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function


    ''' <summary>
    ''' Runs the fuzzy parser and then applies bounds to its result before writing the current and
    ''' base pairs. A non-positive compression becomes 1. A time-based compression is capped at
    ''' 1000. Only Minute keeps a compression above 1.
    ''' </summary>
    Public Sub SetPCFromFuzzyDescription(ByVal sDescription As String)
        Dim sNativeInfo As String = String.Empty
        Try
            SetPCFromFuzzyDescriptionUnSafe(sDescription)

            ' Check and sanitize periodicity and compression values:
            Dim nPeriodicity As enuPeriodicity = mnPeriodicity
            Dim nCompression As Short = mnCompression
            ' Example: "1200M" parses as Minute 1200 in the unsafe step. Minute is time-based, so
            ' the compression is capped to 1000 below.
            If nCompression <= 0 Then
                nCompression = 1
            End If
            If Not IsNonTimeBased(nPeriodicity) Then
                If nCompression > 1000 Then
                    nCompression = 1000
                End If
            End If
            ' Any periodicity other than Minute ends with compression 1. "5 DAYS" therefore yields
            ' Daily 1, not Daily 5.
            Select Case nPeriodicity
                Case enuPeriodicity.Minute
                Case Else : nCompression = 1
            End Select
            ' - Assign final values to object variables:
            mnPeriodicity = nPeriodicity
            mnCompression = nCompression
            mnBasePeriodicity = nPeriodicity
            mnBaseCompression = nCompression
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    ''' <summary>
    ''' Sets the periodicity and the compression factor based based on the
    ''' given (often fuzzy) description. (Still considered unsafe as it may
    ''' set the compression to higher than 32.)
    ''' </summary>
    Public Sub SetPCFromFuzzyDescriptionUnSafe(ByVal sDescription As String)
        ' Guesses a timeframe from loose text by looking for key letters near the start. It writes
        ' the result to both the current and base pairs without the 1000 cap. Text with no
        ' recognised letter in range gives Undefined with compression 1.
        Dim sNativeInfo As String = String.Empty
        Dim nCompression As Short
        Try
            Dim nPeriodicity As enuPeriodicity = enuPeriodicity.Undefined
            ' The periodicity tests run in a fixed order: D, W, MN, MO, Q and Y must start within
            ' the first four characters, and plain M within the first five. Once one has matched,
            ' the later tests are skipped. "1 DAY" becomes Daily before its Y is tested, and "1
            ' MONTH" reaches MO before the final M test could claim it as Minute.
            Dim nPos As Integer

            ' - Resolve periodicity:
            nPos = InStr(sDescription, "D", CompareMethod.Text) : If nPos >= 1 And nPos <= 4 Then nPeriodicity = enuPeriodicity.Daily
            nPos = InStr(sDescription, "W", CompareMethod.Text) : If nPeriodicity = enuPeriodicity.Undefined And nPos >= 1 And nPos <= 4 Then nPeriodicity = enuPeriodicity.Weekly
            nPos = InStr(sDescription, "MN", CompareMethod.Text) : If nPeriodicity = enuPeriodicity.Undefined And nPos >= 1 And nPos <= 4 Then nPeriodicity = enuPeriodicity.Monthly
            nPos = InStr(sDescription, "MO", CompareMethod.Text) : If nPeriodicity = enuPeriodicity.Undefined And nPos >= 1 And nPos <= 4 Then nPeriodicity = enuPeriodicity.Monthly
            nPos = InStr(sDescription, "Q", CompareMethod.Text) : If nPeriodicity = enuPeriodicity.Undefined And nPos >= 1 And nPos <= 4 Then nPeriodicity = enuPeriodicity.Quarterly
            nPos = InStr(sDescription, "Y", CompareMethod.Text) : If nPeriodicity = enuPeriodicity.Undefined And nPos >= 1 And nPos <= 4 Then nPeriodicity = enuPeriodicity.Yearly
            ' M is tested last, so only text without an earlier key letter becomes Minute. For "90
            ' MIN" the M sits at position 4, so the result is Minute. InStr returns 0 for a
            ' missing letter, which the >= 1 test rejects.
            nPos = InStr(sDescription, "M", CompareMethod.Text) : If nPeriodicity = enuPeriodicity.Undefined And nPos >= 1 And nPos <= 5 Then nPeriodicity = enuPeriodicity.Minute

            ' - Resolve compression:
            If IsNumeric(Left(sDescription, 1)) Then nCompression = CShort(Left(sDescription, 1))
            ' The longest numeric prefix of up to five characters sets the compression. For "90
            ' MIN" the prefixes "9" and "90" are numeric, so the compression becomes 90. With no
            ' numeric prefix it stays at 0 and becomes 1 below.
            If IsNumeric(Left(sDescription, 2)) Then nCompression = CShort(Left(sDescription, 2))
            If IsNumeric(Left(sDescription, 3)) Then nCompression = CShort(Left(sDescription, 3))
            If IsNumeric(Left(sDescription, 4)) Then nCompression = CShort(Left(sDescription, 4))
            If IsNumeric(Left(sDescription, 5)) Then nCompression = CShort(Left(sDescription, 5))

            ' Check and sanitize compression value (not that critical here):
            If nCompression <= 0 Then nCompression = 1
            ' Minute keeps its parsed compression, and every other periodicity is set to 1. "90
            ' MIN" keeps 90, while "2 W" becomes Weekly 1.
            Select Case nPeriodicity
                Case enuPeriodicity.Minute
                Case Else : nCompression = 1
            End Select
            ' - Assign final values to object variables:
            mnPeriodicity = nPeriodicity
            mnCompression = nCompression
            mnBasePeriodicity = nPeriodicity
            mnBaseCompression = nCompression
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the periodicity/compression key of the current chart,
    ''' i.e. "MMM_CCC".
    ''' </summary>
    Public Function Key() As String
        Dim sNativeInfo As String = String.Empty
        Try
            ' Three-digit, zero-padded numbers joined by an underscore. Periodicity value 3 with
            ' compression 5 gives "003_005". Values above 999 produce longer parts, so the key is
            ' not fixed-width for them.
            Return Format(CInt(mnPeriodicity), "000") & "_" & Format(CInt(mnCompression), "000")
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' Returns the field prefix for the given timeframe.
    ''' Prefixes are 5-chracters long. For example: FC_d1_ 
    ''' </summary>
    ''' <param name="nPeriodicity">Period periodicity.</param>
    ''' <param name="nCompression">Period compression.</param>
    Public Function FieldPrefixVB60(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As String
        Dim sNativeInfo As String = String.Empty
        Try
            ' Instance wrapper around the shared FieldPrefix. The current fields are not used;
            ' only the arguments are.
            Return FieldPrefix(nPeriodicity, nCompression)
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' Returns the field prefix of the current timeframe.
    ''' Prefixes are 5-chracters long. For example: FC_d1_ 
    ''' </summary>
    Public Function FieldPrefix() As String
        Dim sNativeInfo As String = String.Empty
        Try
            ' Prefix for this instance's current periodicity and compression, not its base pair.
            Return FieldPrefix(mnPeriodicity, mnCompression)
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' Returns the field prefix for the given timeframe.
    ''' Prefixes are 5-chracters long. For example: FC_d1_ 
    ''' </summary>
    ''' <param name="nPeriodicity">Period periodicity.</param>
    ''' <param name="nCompression">Period compression.</param>
    Public Shared Function FieldPrefix(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As String
        ' Builds a field-name prefix: one letter for the periodicity, an optional compression and
        ' an underscore. DeductPrefix parses this layout back, so the two must change together.
        Dim sNativeInfo As String = String.Empty
        Try
            Dim sPrefix As String = ""

            ' Periodicities without a letter, such as AllData or Undefined, leave the prefix
            ' empty, giving "_" or a bare number before the underscore.
            Select Case nPeriodicity
                Case enuPeriodicity.Yearly : sPrefix = "y"
                Case enuPeriodicity.Quarterly : sPrefix = "q"
                Case enuPeriodicity.Monthly : sPrefix = "o"
                Case enuPeriodicity.Weekly : sPrefix = "w"
                Case enuPeriodicity.Daily : sPrefix = "d"
                Case enuPeriodicity.Minute : sPrefix = "m"
                Case enuPeriodicity.Tick : sPrefix = "t"
                Case enuPeriodicity.Shares : sPrefix = "s"
                Case enuPeriodicity.Range : sPrefix = "r"
                Case enuPeriodicity.Candle : sPrefix = "p"
                Case enuPeriodicity.Point : sPrefix = "e"
                Case enuPeriodicity.Renko : sPrefix = "x"
            End Select

            ' The compression is appended only when it exceeds 1 or the periodicity is Minute or
            ' Tick. So Daily 1 gives "d_", Daily 5 gives "d5_", and Minute 1 gives "m1_".
            ' DeductPrefix reads a missing number as compression 1, so both forms round-trip.
            If nCompression > 1 Or IsIntradayPeriodicity(nPeriodicity) Then
                sPrefix += Format(nCompression)
            End If
            sPrefix += "_"

            Return sPrefix

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' Tries to extract a timeframe object from a field name with a given prefix in end edited. The field prefix is removed.
    ''' Prefixes are 5-chracters long. For example: FC_d1_ 
    ''' </summary>
    ''' <param name="sFieldName">Period periodicity.</param>
    ''' <param name="nPeriodicity">Period periodicity.</param>
    ''' <param name="nCompression">Period compression.</param>
    ''' <param name="sCleanFieldName">Field name after the prefix (if any) is removed.</param>
    Public Function DeductPrefixVB60(ByVal sFieldName As String, ByRef nPeriodicity As enuPeriodicity, ByRef nCompression As Short, ByRef sCleanFieldName As String) As Boolean
        Dim sNativeInfo As String = String.Empty
        Try
            Return CPeriod.DeductPrefix(sFieldName, nPeriodicity, nCompression, sCleanFieldName)
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' Tries to extract a timeframe object from a field name with a given prefix in end edited. The field prefix is removed.
    ''' Prefixes are 5-chracters long. For example: FC_d1_ 
    ''' </summary>
    ''' <param name="sFieldName">Full field name including period and timeframe prefix.</param>
    ''' <param name="nPeriodicity">Period periodicity.</param>
    ''' <param name="nCompression">Period compression.</param>
    ''' <param name="sCleanFieldName">Field name after the prefix (if any) is removed.</param>
    Public Shared Function DeductPrefix(ByVal sFieldName As String, ByRef nPeriodicity As enuPeriodicity, ByRef nCompression As Short, ByRef sCleanFieldName As String) As Boolean
        ' Splits a field name into its timeframe and the remaining name. It returns True only when
        ' the first letter is a known periodicity and an underscore follows the optional
        ' one-to-three-digit compression. On failure, the outputs are Tick, 0 and the unchanged
        ' name.
        Dim sNativeInfo As String = String.Empty
        Try
            ' Names shorter than three characters cannot hold a letter, an underscore and a name,
            ' so they are returned unchanged with False. nPeriodicity and nCompression keep the
            ' caller's values in this case.
            If Len(sFieldName) < 3 Then
                sCleanFieldName = sFieldName
                Return False
            End If

            Dim bRes As Boolean = False

            ' This letter table mirrors FieldPrefix, so the two must change together. The bRes
            ' set here is combined below with where the underscore sits. An unknown first
            ' letter yields False.
            Select Case LCase(Left(sFieldName, 1))
                Case "y" : nPeriodicity = enuPeriodicity.Yearly : bRes = True
                Case "q" : nPeriodicity = enuPeriodicity.Quarterly : bRes = True
                Case "o" : nPeriodicity = enuPeriodicity.Monthly : bRes = True
                Case "w" : nPeriodicity = enuPeriodicity.Weekly : bRes = True
                Case "d" : nPeriodicity = enuPeriodicity.Daily : bRes = True
                Case "m" : nPeriodicity = enuPeriodicity.Minute : bRes = True
                Case "t" : nPeriodicity = enuPeriodicity.Tick : bRes = True
                Case "s" : nPeriodicity = enuPeriodicity.Shares : bRes = True
                Case "r" : nPeriodicity = enuPeriodicity.Range : bRes = True
                Case "p" : nPeriodicity = enuPeriodicity.Candle : bRes = True
                Case "e" : nPeriodicity = enuPeriodicity.Point : bRes = True
                Case "x" : nPeriodicity = enuPeriodicity.Renko : bRes = True
            End Select

            ' Check if it has 3-digit compression.
            ' Check for 3 digit compresion:
            nCompression = 1
            ' The longest digit run is tried first. The underscore must then sit right after it.
            ' "m15_Vol": "15_" is not numeric, "15" is, so the result is Minute 15 with clean name
            ' "Vol". A compression of four digits or more, as FieldPrefix can produce, fails the
            ' underscore test and does not round-trip.
            If IsNumeric(Mid$(sFieldName, 2, 3)) Then
                nCompression = CShort(Mid$(sFieldName, 2, 3))
                sCleanFieldName = Right$(sFieldName, Len(sFieldName) - 5)
                bRes = bRes AndAlso Mid$(sFieldName, 5, 1) = "_"
            ElseIf IsNumeric(Mid$(sFieldName, 2, 2)) Then
                nCompression = CShort(Mid$(sFieldName, 2, 2))
                sCleanFieldName = Right$(sFieldName, Len(sFieldName) - 4)
                bRes = bRes AndAlso Mid$(sFieldName, 4, 1) = "_"
            ElseIf IsNumeric(Mid$(sFieldName, 2, 1)) Then
                ' Single digit: "d5_Close" gives Daily 5, the clean name "Close", and an
                ' underscore at position 3.
                nCompression = CShort(Mid$(sFieldName, 2, 1))
                sCleanFieldName = Right$(sFieldName, Len(sFieldName) - 3)
                bRes = bRes AndAlso Mid$(sFieldName, 3, 1) = "_"
            Else
                ' No digits: "d_Close" gives Daily 1 with clean name "Close". The underscore must
                ' be the second character.
                nCompression = 1
                sCleanFieldName = Right$(sFieldName, Len(sFieldName) - 2)
                bRes = bRes AndAlso Mid$(sFieldName, 2, 1) = "_"
            End If

            ' Any failed test, whether an unknown letter or a misplaced underscore, replaces the
            ' outputs with a fixed failure set. This discards the partial results computed above.
            If Not bRes Then
                nPeriodicity = enuPeriodicity.Tick
                nCompression = 0
                sCleanFieldName = sFieldName
            End If

            Return bRes

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function


    ''' <summary>
    ''' Builds periodicity parameter display string.
    ''' </summary>
    ''' <param name="fValue">Value of parameter.</param>
    ''' <param name="nUnit">Unit code.</param>
    ''' <param name="nATRPeriods">Number or ATR periods.</param>
    ''' <param name="fUserParam1">User parameter.</param>
    Public Shared Function BuildPeriodParamsString(ByVal fValue As Single, ByVal nUnit As enuPriceUnit, ByVal nATRPeriods As Integer, ByVal fUserParam1 As Single) As String
        ' Joins value, unit code, ATR periods and user parameter with "|", in the order
        ' ParsePeriodParams reads them. The unit is written as its integer value and the numbers
        ' go through NumericToUS.
        Dim sNativeInfo As String = String.Empty
        Try
            Return _
            NumericToUS(fValue) & "|" & _
            CInt(nUnit) & "|" & _
            NumericToUS(nATRPeriods) & "|" & _
            NumericToUS(fUserParam1)
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    Public Shared Function CodeCompression(ByVal nParamUnit As enuPriceUnit, ByVal fParamValue As Single) As Short
        Dim sNativeInfo As String = String.Empty
        Try
            ' Packs a unit code and a value into one Short. The unit is shifted into bits 13 and
            ' up, and the value goes in the low 13 bits as tenths. Unit 1 with value 2.5 gives
            ' 8192 + 25 = 8217. The sum fits in a Short only while unit * 8192 + tenths stays at
            ' 32767 or below; beyond that, CShort raises an overflow.
            Return CShort((CInt(nParamUnit) << 13) + CShort(fParamValue / 0.1))
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function
    Public Shared Function DecodeCompression(ByVal nCompression As Short, ByRef nParamUnit As enuPriceUnit, ByRef fParamValue As Single) As Boolean
        Dim sNativeInfo As String = String.Empty
        Try
            ' Reverses CodeCompression's shift. For 8217, shifting right by 13 leaves unit 1.
            nParamUnit = CType(nCompression >> 13, enuPriceUnit)
            ' Masking with &H1FFF drops the unit bits and keeps all 13 value bits, so tenths
            ' 0 to 8191 come back as encoded. Example: 8217 And &H1FFF = 25, so the value is
            ' 2.5.
            fParamValue = CSng((CInt(nCompression) And &H1FFF) * 0.1)
            ' Success is reported whenever no exception occurred. A caught exception makes the
            ' function return False by default.
            Return True
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function


    ''' <summary>
    ''' Extracts periodicity parameters from input string.
    ''' </summary>
    ''' <param name="sParams">Parameters string e.g. "1.5|2|14|0".</param>
    ''' <param name="nParamType">Parameter unit.</param>
    ''' <param name="fParamValue">Parameter value.</param>
    ''' <param name="nATRPeriods">Periods if ATR unit specified.</param>
    ''' <param name="fUserParam1">User-defined parameter 1.</param>
    Public Shared Sub ParsePeriodParams(ByVal sParams As String, ByRef nParamType As enuPriceUnit, ByRef fParamValue As Single, ByRef nATRPeriods As Integer, ByRef fUserParam1 As Single)
        ' Reads the "|" string written by BuildPeriodParamsString. The first token is the value,
        ' the second the unit code, the third the ATR periods and the fourth the user parameter.
        ' Missing trailing tokens fall back to Shares, 0 and 0.
        Dim sNativeInfo As String = String.Empty
        Try
            If sParams IsNot Nothing Then sParams = sParams.Trim
            ' Whitespace-only or Nothing input raises ApplicationException, which goes to the
            ' catch filter. In that case the ByRef outputs are not changed.
            If sParams Is Nothing OrElse sParams = String.Empty Then
                Throw New ApplicationException("No parameters specified for calculated period.")
            End If

            ' "1.5|2|14|0" gives the value 1.5, the unit whose integer value is 2, ATR periods 14
            ' and user parameter 0. The value is parsed before the defaults are assigned, so a bad
            ' first token leaves every output unchanged.
            Dim oTokens() As String = sParams.Split(New Char() {"|"c})
            fParamValue = CSng(StringToDecimalUS(oTokens(0)))
            nParamType = enuPriceUnit.Shares
            nATRPeriods = 0
            fUserParam1 = 0
            ' The unit is read only when there are at least three tokens. A two-token string such
            ' as "1.5|2" keeps the Shares default and ignores its second token.
            If oTokens.Length >= 3 Then
                nParamType = CType(StringToIntegerUS(oTokens(1)), enuPriceUnit)
                nATRPeriods = StringToIntegerUS(oTokens(2))
                If oTokens.Length >= 4 Then
                    fUserParam1 = CSng(StringToDecimalUS(oTokens(3)))
                End If
            End If
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub


    ''' <summary>
    ''' Returns true if a specific periodicity is non time based (intraday, daily, weekly, monthly, quarterly, >> yearly)
    ''' (usually dependent on volume or price composition).
    ''' </summary>
    ''' <param name="nPeriodicity">Periodicity.</param>
    <Obsolete("Use static period of CPeriod directly. This method is only used from VB60!")> _
    Public Function IsNonTimeBasedVB60(ByVal nPeriodicity As enuPeriodicity) As Boolean
        ' Instance wrapper for callers that cannot reach shared members. It only forwards to
        ' IsNonTimeBased.
        Dim sNativeInfo As String = String.Empty
        Try
            Return IsNonTimeBased(nPeriodicity)
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' Returns true if a specific periodicity is intraday or timebased.
    ''' This function reduces code length and increases code clarity.
    ''' </summary>
    ''' <param name="nPeriodicity">Periodicity.</param>
    <Obsolete("Use static period of CPeriod directly. This method is only used from VB60!")> _
    Public Function IsIntradayPeriodicityVB60(ByVal nPeriodicity As enuPeriodicity) As Boolean
        Dim sNativeInfo As String = String.Empty
        Try
            ' Instance wrapper that forwards to IsIntradayPeriodicity.
            Return IsIntradayPeriodicity(nPeriodicity)
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' Runs the description round-trip self-test for each listed periodicity. The counters are
    ''' added to, not reset, so the caller must set them to zero first.
    ''' </summary>
    Public Sub Test(ByRef nNumTests As Integer, ByRef nNumFailed As Integer)
        Dim sNativeInfo As String = String.Empty
        Try
            ' Undefined and AllData are included even though their descriptions carry no
            ' compression. TestPC relaxes the compression check for these two.
            TestPC(enuPeriodicity.Undefined, nNumTests, nNumFailed)

            ' NonTimeBased:
            TestPC(enuPeriodicity.Tick, nNumTests, nNumFailed)
            TestPC(enuPeriodicity.Shares, nNumTests, nNumFailed)
            TestPC(enuPeriodicity.Range, nNumTests, nNumFailed)
            TestPC(enuPeriodicity.Candle, nNumTests, nNumFailed)

            ' NonTimeBased Timed:
            TestPC(enuPeriodicity.Minute, nNumTests, nNumFailed)
            TestPC(enuPeriodicity.Daily, nNumTests, nNumFailed)
            TestPC(enuPeriodicity.Weekly, nNumTests, nNumFailed)
            TestPC(enuPeriodicity.Monthly, nNumTests, nNumFailed)
            TestPC(enuPeriodicity.Quarterly, nNumTests, nNumFailed)
            TestPC(enuPeriodicity.Yearly, nNumTests, nNumFailed)

            TestPC(enuPeriodicity.AllData, nNumTests, nNumFailed)
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    ''' <summary>
    ''' For one periodicity, generates each description and parses it back with GetTimeframe,
    ''' counting mismatches. nNumTests grows by one per call, while nNumFailed grows by one per
    ''' failing format and compression pair.
    ''' </summary>
    Private Shared Sub TestPC(ByVal nPeriodicity As enuPeriodicity, ByRef nNumTests As Integer, ByRef nNumFailed As Integer)
        Dim nCompression2 As Short
        Dim nCompression As Short
        Dim nPeriodicity2 As enuPeriodicity
        Dim sDescription As String

        nNumTests += 1

        ' Covers every format value from enuRegular through enuXShort in enumeration order, with
        ' compressions 1 to 15 for each.
        For nFormat As enuCPeriodDescription = enuCPeriodDescription.enuRegular To enuCPeriodDescription.enuXShort
            nCompression = 1
            For nCompression = 1 To 15
                sDescription = GetDescription(nPeriodicity, nCompression, nFormat)
                nPeriodicity2 = enuPeriodicity.Undefined
                nCompression2 = -5
                ' The description is lowercased before parsing, which exercises GetTimeframe's
                ' comparison that ignores case.
                GetTimeframe(LCase(sDescription), nFormat, nPeriodicity2, nCompression2)
                ' The periodicity must always match. The compression must also match, except for
                ' Undefined and AllData, whose texts do not encode it.
                If Not (nPeriodicity = nPeriodicity2 And (nCompression = nCompression2 Or _
                    nPeriodicity = enuPeriodicity.Undefined Or nPeriodicity = enuPeriodicity.AllData)) Then
                    nNumFailed += 1
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' Caps compression per periodicity. Weekly values above 15 fall back to 1. Monthly, Quarterly,
    ''' Yearly and any unlisted periodicity always become 1. The other listed periodicities keep the
    ''' value they were given.
    ''' </summary>
    Private Shared Function LimitCompression(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Short
        Select Case nPeriodicity
            Case enuPeriodicity.Tick
            Case enuPeriodicity.Minute
            Case enuPeriodicity.Shares
            Case enuPeriodicity.Range
            Case enuPeriodicity.Candle
            Case enuPeriodicity.Point, enuPeriodicity.Renko
            Case enuPeriodicity.MonthlyDW
            Case enuPeriodicity.Daily
            Case enuPeriodicity.Weekly
                ' Weekly 16 becomes 1, not 15. The value is reset rather than clamped.
                If nCompression > 15 Then
                    nCompression = 1
                End If
            Case Else : nCompression = 1
        End Select
        Return nCompression
    End Function

    ''' <summary>
    ''' Splits a descriptor of the form "main - calc[ / base]" into main and base text and, where it
    ''' can, a parameter string. This routine has no catch block, so malformed input, such as an "A"
    ''' unit without parentheses, raises to the caller.
    ''' </summary>
    Private Shared Sub ParseTimeframe _
        ( _
        ByVal sDescription As String, _
        ByRef sMainDescription As String, _
        ByRef sBaseDescription As String, _
        ByRef sParameters As String, _
        ByRef nParamUnit As enuPriceUnit, _
        ByRef fParamValue As Single _
        )
        ' What we are looking as a general formats of timeframe descriptors:
        ' 1M - 1.57%A(5);2    (1.57% price where ATR period is 5 and user param is 2)
        ' 1M - 1.57%;2        (1.57% price and a user param of 2 (no ATR period is specified))
        ' 1M - 1.57%A(5)      (1.57% price where ATR period is 5)
        ' 1M - 1.57%          (1.57% price)
        ' 1M - 2?             (calculate 2?)
        ' 1M - 2? / 5M        (calculate 2? and use 5M as base)

        Const ANoATRPeriods As Integer = 14
        ' Defaults used by the slash form: the ATR period is 14 unless "A(n)" supplies one, and
        ' the user parameter is 0 unless a ";" follows.
        Const ANoUserParam1 As Single = 0

        Dim sNum As String
        Dim fUserParam1 As Single
        Dim nATRPeriods As Integer = ANoATRPeriods
        Dim nFirstBracket As Integer
        Dim nCloseBracket As Integer
        Dim i As Integer
        Dim nSemicolon As Integer
        Dim sATRPeriods As String

        ' 1) Find base period seperator if any ("-").
        '    Also, the format of the descriptor is "<timeframe> - <timeframe>[ / <timeframe>]"
        ' 2) Extract base timeframe description.
        ' 3) Extract period value (optional).
        ' 4) Extract parameter unit type (optional).
        ' 5) Extract ATR period or calculation second user parameter if any (optional).

        i = sDescription.IndexOf("-")
        ' The dash must come after the first character. A dash at index 0, or no dash at all, goes
        ' to the final Else branch.
        If i > 0 Then
            ' With a slash, only the first slash-separated piece after the dash is parsed as the
            ' calculation. Any later pieces after the second are ignored.
            If sDescription.Contains("/") Then
                ' Extract base descriptor's parameters and timeframe if any,
                '  ignore any other base timeframe specified in the formula.
                Dim src() As String = sDescription.Substring(i + 1).Trim.Split(New Char() {"/"c})
                ' For "1M - 2? / 5M", the text after the dash is trimmed and split, giving calc
                ' "2? " and base " 5M". The main description becomes "1M - 2? ".
                Dim sCalcDescription As String = src(0)

                ' Extract main descriptor's calculation method paramaters.
                sMainDescription = sDescription.Substring(0, i).Trim & " - " & sCalcDescription
                ' With no slash piece after the calculation, the base description is set to "NA".
                If src.Length > 1 Then
                    sBaseDescription = src(1)
                Else
                    sBaseDescription = "NA"
                End If

                ' Extract main descriptor's calculation method paramaters.
                i = 0
                ' Collects the leading number until it meets a "%", a letter or whitespace. For
                ' "2A(5);3" this collects "2" and stops at "A".
                While i < sCalcDescription.Length AndAlso sCalcDescription(i) <> "%"c _
                    AndAlso Not Char.IsLetter(sCalcDescription(i)) AndAlso Not Char.IsWhiteSpace(sCalcDescription(i))
                    sNum &= sCalcDescription(i)
                    i += 1
                End While

                If i < sCalcDescription.Length Then
                    ' Only the one character that ended the number decides the unit. P and S mean
                    ' Shares, A means ATR, % means Percent, and anything else defaults to Shares.
                    Select Case sCalcDescription(i)
                        Case "P"c, "p"c, "S"c, "s"c
                            nParamUnit = enuPriceUnit.Shares
                            i += 1
                        ' Reads the ATR period from the first parentheses after the letter. For
                        ' "2A(5);3" the brackets are at 2 and 4, so the period is 5, and i is
                        ' moved to the closing bracket.
                        Case "A"c, "a"c
                            nParamUnit = enuPriceUnit.ATR
                            nFirstBracket = sCalcDescription.IndexOf("(", i + 1)
                            nCloseBracket = sCalcDescription.IndexOf(")", nFirstBracket + 1)
                            nATRPeriods = CInt(sCalcDescription.Substring(nFirstBracket + 1, nCloseBracket - nFirstBracket - 1))
                            i = nCloseBracket
                        Case "%"c
                            nParamUnit = enuPriceUnit.Percent
                            i += 1
                        Case Else
                            nParamUnit = enuPriceUnit.Shares
                            i += 1
                    End Select
                Else
                    ' Percent sign or letter/"A"(14) at end of description?
                    ' This kind of descriptor doesn't make any sense... 
                    ' We assume it's a incomplete percentage descriptor here!
                    sNum = String.Empty
                End If

                ' Extract parameters if there was a differentiating numeric value thus far:
                If sNum IsNot Nothing AndAlso sNum.Length > 0 AndAlso IsNumeric(sNum) Then
                    ' A usable number was found. For "1.57%;2" the value is 1.57, the unit is
                    ' Percent, and i points at the ";".
                    fParamValue = CSng(sNum)

                    ' Extract user defined parameters (optional):
                    nSemicolon = sCalcDescription.IndexOf(";", i)
                    ' The semicolon is searched for only from i onwards. In "2A(5);3" it is found
                    ' at 5, and the text after it gives user parameter 3. The parameters become 2,
                    ' ATR, 5 and 3.
                    If nSemicolon >= i Then
                        nSemicolon += 1
                        If Char.IsLetter(sCalcDescription(nSemicolon)) Then nSemicolon += 1 ' Skip 0 special user parameter.
                        fUserParam1 = CSng(sCalcDescription.Substring(nSemicolon))
                    Else
                        fUserParam1 = ANoUserParam1
                    End If

                    ' Compile descriptor's parameters string:
                    sParameters = BuildPeriodParamsString(fParamValue, nParamUnit, nATRPeriods, fUserParam1)
                Else
                    sParameters = ""
                End If
            Else   ' IF Not sDescription.Contains("/") Then
                ' Default to Shares if BasePeriodicity is not specified to solve compatability with older
                sMainDescription = sDescription.Substring(0, i).Trim
                ' Without a slash, the text on each side of the dash is trimmed and used directly
                ' as the main and base descriptions.
                sBaseDescription = sDescription.Substring(i + 1).Trim

                ' Extract main descriptor's calculation method paramaters.
                i = 0
                nParamUnit = enuPriceUnit.Shares
                ' This branch parses from the start of the whole description. A leading non-digit
                ' is consumed as a unit marker: A means ATR and % means Percent. Any other leading
                ' character keeps Shares.
                If Not Char.IsDigit(sDescription(0)) Then
                    i += 1
                    Select Case sDescription(0)
                        Case "A"c, "a"c
                            nParamUnit = enuPriceUnit.ATR
                        Case "%"c
                            nParamUnit = enuPriceUnit.Percent
                    End Select
                End If
                ' Collects characters until a letter or whitespace. "%2 - 5M" yields "2" with
                ' Percent, and "15M - D" yields 15 with Shares.
                While i < sDescription.Length AndAlso Not Char.IsLetter(sDescription(i)) AndAlso Not Char.IsWhiteSpace(sDescription(i))
                    sNum &= sDescription(i)
                    i += 1
                End While
                If sNum IsNot Nothing AndAlso sNum.Length > 0 AndAlso IsNumeric(sNum) Then
                    fParamValue = CSng(sNum)
                    ' This form never carries ATR periods or a user parameter, so both are written
                    ' as 0 rather than the defaults of 14 and 0 used by the slash form.
                    sParameters = BuildPeriodParamsString(fParamValue, nParamUnit, 0, 0)
                Else
                    sParameters = ""
                End If
            End If
        Else
            ' With no usable dash, the whole text serves as both main and base. sParameters,
            ' nParamUnit and fParamValue are not assigned and keep the caller's values.
            sMainDescription = sDescription
            sBaseDescription = sDescription
            sATRPeriods = ""
        End If
    End Sub

End Class
