' Option utilities: OSI and Dalriza symbol parsing and building, expiry-date rules, synthetic
' historical option chains, Black-Scholes pricing and Greeks, implied-volatility estimates, and a
' search for the underlying price at which a set of positions reaches a target value. Every
' generated expiry comes from MakeMonthThirdSaturday, so BuildHistoricalContract,
' NeedToBuildHistorialChain and the keys of the lists built by BuildHistoricalOptionChain all land
' on the same monthly dates. Generated strikes come from CalculateBaseStrikeAndIncrement and the
' mafChainIncrement table. GetGenericTradePlanSettings builds and loads such a chain when the data
' source has none. The Greeks share OptionCalculateParameterD1 and NormDist, and count time as
' days over 360. Public methods pass exceptions through the FilterNativeException filter; a caught
' one is logged, and the method then returns its type's default, such as False, Nothing or 0.
Imports VTBase80

Partial Public Module modOptionsUtils
	''' <summary>
	''' Used as the standard normal density factor in vega and theta, multiplied by exp(-d1²/2).
	''' </summary>
	Private Const ONEOVERTWOPI As Single = 0.3989422917366028 '1/(2pi)^1/2
	''' <summary>
	''' Gamma divides by this instead of multiplying by ONEOVERTWOPI; both forms give the same
	''' density scale.
	''' </summary>
	Private Const SQRT2Pi As Single = 2.5066282749176025 '(2Pi)^.5

	''' <summary>
	''' Fixed English month abbreviations indexed by Month - 1 in GetOptionExpDateInMonthYear, so
	''' that text does not follow the current culture, unlike the "MMM" formats used by
	''' BuildOptionName and OptionContractDescriptionShort.
	''' </summary>
	Private masMonths() As String = {"Jan", "Feb", "Mar", "Apr", "May", "Jun", "Jul", "Aug", "Sep", "Oct", "Nov", "Dec"}

	''' <summary>
	''' Candidate strike spacings in ascending order. CalculateBaseStrikeAndIncrement picks the
	''' entry nearest 5% of the stock price. On a tie the earlier, smaller spacing wins because the
	''' comparison is strict. Index 0 is also the slot that triggers the very-cheap-stock fallback.
	''' </summary>
	Private mafChainIncrement() As Single = New Single() {0.1, 0.25, 0.5, 1, 2.5, 5, 10}

	''' <summary>
	''' Routes a symbol to one of two parsers and returns that parser's result, with the ByRef
	''' outputs filled by it. A leading '.' is removed first. Exactly 21 characters with no '/'
	''' means OSI: six padded root characters, six date digits, one C/P letter and eight strike
	''' digits, as BuildOptionSymbolOSI produces. Anything else, including a slash form or an OSI
	''' string with a root longer than six, goes to the Dalriza parser.
	''' </summary>
	Public Function ParseOptionSymbol(ByVal sSymbol As String, _
			ByRef bCall As Boolean, _
			ByRef sUnderlyingSymbol As String, _
			ByRef dExpirationDate As Date, _
			ByRef fStrikePrice As Single) As Boolean

		Dim sNativeErrorInfo As String = String.Empty
		Try
			' Stripping the dot before the length test lets a 22-character ".ROOT..." OSI string
			' still qualify.
			If sSymbol.StartsWith(".") Then
				sSymbol = sSymbol.Substring(1)
			End If

			If sSymbol.Length = 21 AndAlso sSymbol.IndexOf("/"c) < 0 Then
				'If optionsymbol has '/' - then it's Dalriza symbol - otherwise - OSI
				Return ParseOptionSymbolOSI(sSymbol, bCall, sUnderlyingSymbol, dExpirationDate, fStrikePrice)
			Else
				Return ParseOptionSymbolDalriza(sSymbol, bCall, sUnderlyingSymbol, dExpirationDate, fStrikePrice)
			End If
		Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeErrorInfo)
			Call LogError(ex, Err.Number, Err.Description, (ex.StackTrace & (vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf) & sNativeErrorInfo), False)
		End Try
	End Function

	''' <summary>
	''' True when the Dalriza parser accepts the symbol; the parsed parts are discarded.
	''' </summary>
	Public Function IsOptionSymbolDalrizaFormat(ByVal sSymbol As String) As Boolean
		Dim sNativeErrorInfo As String = String.Empty
		Try
			Dim bCall As Boolean = Nothing
			Dim sUnderlyingSymbol As String = Nothing
			Dim dExpirationDate As System.DateTime = Nothing
			Dim fStrikePrice As Single = Nothing
			' Unlike ParseOptionSymbol, no dot stripping or length test happens here, so even a
			' 21-character OSI string is handed straight to the Dalriza parser and the result is
			' whatever it decides.
			Return ParseOptionSymbolDalriza(sSymbol, bCall, sUnderlyingSymbol, dExpirationDate, fStrikePrice)

		Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeErrorInfo)
			Call LogError(ex, Err.Number, Err.Description, (ex.StackTrace & (vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf) & sNativeErrorInfo), False)
		End Try
	End Function


	''' <summary>
	''' Decides whether the option positions look direction-neutral. It finds the earliest
	''' expiration and the lowest and highest strikes among option positions. It then widens that
	''' range to half the lowest and 1.5 times the highest strike, values the whole list at both
	''' ends on that expiration, and compares each with the value at entry. Returns True when both
	''' ends fall on the same side of the entry value. Returns False when one end is above and the
	''' other is not, when the list is Nothing, or when it holds no options.
	''' </summary>
	Public Function IsNeutralPosition(ByVal colPositions As List(Of CPositionInfo), _
			ByVal oDP As CNSDPBase) As Boolean
		Dim sNativeErrorInfo As String = String.Empty
		Try
			' 1970-01-01 marks "no option seen yet"; it is replaced by the first option's
			' expiration, then by any earlier one.
			Dim dContractExpirationDate As Date = New Date(1970, 1, 1)
			Dim fMaxStrikePrice As Single
			Dim fMinStrikePrice As Single
			If colPositions Is Nothing Then Return False
			For nPositionCount As Integer = 0 To colPositions.Count - 1
				' Non-option positions are skipped when gathering bounds but are still part of the
				' full list handed to the valuation calls below.
				If colPositions.Item(nPositionCount).SymbolType = enuSymbolType.Option Then
					If dContractExpirationDate = New Date(1970, 1, 1) OrElse colPositions(nPositionCount).Contract.ExpirationDate < dContractExpirationDate Then
						dContractExpirationDate = colPositions(nPositionCount).Contract.ExpirationDate
					End If
					' Zero doubles as the "unset" marker for both strike bounds.
					If fMinStrikePrice = 0 OrElse colPositions(nPositionCount).Contract.StrikePrice < fMinStrikePrice Then
						fMinStrikePrice = colPositions(nPositionCount).Contract.StrikePrice
					End If
					If fMaxStrikePrice = 0 OrElse colPositions(nPositionCount).Contract.StrikePrice > fMaxStrikePrice Then
						fMaxStrikePrice = colPositions(nPositionCount).Contract.StrikePrice
					End If
				End If
			Next

			If dContractExpirationDate = New Date(1970, 1, 1) Then
				Return False
			End If

			' Example: strikes 90 and 110 give test prices 45 and 165.
			fMinStrikePrice = fMinStrikePrice * 0.5F
			fMaxStrikePrice = fMaxStrikePrice * 1.5F
			Dim fLowerBound As Single = CTradeStats.PositionValue(colPositions, oDP, dContractExpirationDate, fMinStrikePrice)
			Dim fUpperBound As Single = CTradeStats.PositionValue(colPositions, oDP, dContractExpirationDate, fMaxStrikePrice)
			Dim fCurrentPosValue As Single = CTradeStats.PositionValueAtEntry(colPositions)
			' Example: entry value 100, value 180 at the low price and 40 at the high price puts
			' one side above entry and one not, so False is returned. Values 60 and 70, both below
			' entry, return True.
			If (fLowerBound > fCurrentPosValue) <> (fUpperBound > fCurrentPosValue) Then
				Return False
			Else
				Return True
			End If
		Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeErrorInfo)
			Call LogError(ex, Err.Number, Err.Description, (ex.StackTrace & (vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf) & sNativeErrorInfo), False)
		End Try
	End Function

	''' <summary>
	''' Builds the slash form: upper-cased underlying, '/', two-digit month, day and year (year
	''' minus 2000), C or P, then the strike in default number format. Example: "xyz", a call
	''' expiring on day 22 of month 1, strike 7.5, gives "XYZ/0122yyC7.5", where yy is the year
	''' minus 2000.
	''' </summary>
	Public Function BuildOptionSymbolDalriza(ByVal bCall As Boolean, _
			ByVal sUnderlyingSymbol As String, _
			ByVal dExpirationDate As Date, _
			ByVal fStrikePrice As Single) As String
		Dim sNativeErrorInfo As String = String.Empty
		Try
			Return String.Format("{0:S}/{1:00}{2:00}{3:00}{4}{5}", sUnderlyingSymbol.ToUpper, dExpirationDate.Month, dExpirationDate.Day, dExpirationDate.Year - 2000, CStr(IIf(bCall, "C", "P")), fStrikePrice)
		Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeErrorInfo)
			Call LogError(ex, Err.Number, Err.Description, (ex.StackTrace & (vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf) & sNativeErrorInfo), False)
		End Try
	End Function

	''' <summary>
	''' Builds a display name "ROOT Mon DD|YYYY strike Call|Put". Weekly status comes from
	''' IsWeeklyOptionFromExpirationDate: a weekly expiry shows the day of month, otherwise the
	''' year. {2:00} pads only to two digits, so the year prints in full. Example: "abc", a monthly
	''' January expiry, strike 25, call gives "ABC Jan yyyy 25 Call". The month text follows the
	''' current culture's "MMM".
	''' </summary>
	Public Function BuildOptionName(ByVal bCall As Boolean, _
			ByVal sUnderlyingSymbol As String, _
			ByVal dExpirationDate As Date, _
			ByVal fStrikePrice As Single) As String
		Dim sNativeErrorInfo As String = String.Empty
		Try
			Dim bWeekly As Boolean = IsWeeklyOptionFromExpirationDate(dExpirationDate)
			'1st - underlying symbol, 2nd Expiration month, 3rd Expiration date or year(if monthly), 4th strike, 5th - call/put
			Return String.Format("{0:S} {1:MMM} {2:00} {3} {4}", sUnderlyingSymbol.ToUpper, dExpirationDate, CInt(IIf(bWeekly, dExpirationDate.Day, dExpirationDate.Year)), fStrikePrice, CStr(IIf(bCall, "Call", "Put")))
		Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeErrorInfo)
			Call LogError(ex, Err.Number, Err.Description, (ex.StackTrace & (vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf) & sNativeErrorInfo), False)
		End Try
	End Function
	''' <summary>
	''' '.' and '$' are removed from the root before padding. A root longer than six is kept whole,
	''' so the result is then longer than 21 characters. Year digits come from year minus 2000. The
	''' custom "00000000" pattern rounds strike x 1000 to a whole number, so a strike of 12.3456
	''' becomes "00012346". Example: root "X.Y", put, strike 7.5 gives "XY    yymmddP00007500".
	''' </summary>
	Public Function BuildOptionSymbolOSI(ByVal bCall As Boolean, _
			ByVal sUnderlyingSymbol As String, _
			ByVal dExpirationDate As Date, _
			ByVal fStrikePrice As Single) As String
		Dim sNativeErrorInfo As String = String.Empty
		Try
			'Rules:
			'Symbol is right padded with spaces to 6 characters
			'Expiration date 6 digits in the format YYMMDD and
			'Option type with 1 character (either "C" for call or "P" for put) and
			'Strike Price is an 8 digit value derived as follows:
			'1 - Multiply the strike price by 1000.
			'2 - Left pad the result with zeros down to 8 digits.  
			'So for a strike price of $470 the string “00470000” would represent 470.000 and a strike price of $7.5 would translate to “00007500”,
			'which is 7.500.
			'MSFT 050101C00025000 ---example
			Return String.Format("{0:S}{1:00}{2:00}{3:00}{4}{5:00000000}", sUnderlyingSymbol.Replace(".", "").Replace("$", "").PadRight(6, CChar(" ")), dExpirationDate.Year - 2000, dExpirationDate.Month, dExpirationDate.Day, CStr(IIf(bCall, "C", "P")), fStrikePrice * 1000)
		Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeErrorInfo)
			Call LogError(ex, Err.Number, Err.Description, (ex.StackTrace & (vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf) & sNativeErrorInfo), False)
		End Try
	End Function

	''' <summary>
	''' Classifies an expiration date. The checks run in order and the first match wins: the third
	''' Saturday of its month is Monthly, the last weekday of its quarter is Quarterly, any other
	''' Friday is Weekly, a Wednesday is Monthly, and every other day is NONE. Because the quarter
	''' test precedes the Friday test, a quarter-ending Friday is Quarterly, not Weekly. The first
	''' two tests compare date parts only, so time of day does not matter.
	''' </summary>
	Public Function DetermineOptionType(ByVal dExpirationDate As Date) As enuOptionType
		Dim sNativeErrorInfo As String = String.Empty
		Try
			'Added check for quarterly options:
			If dExpirationDate.Date = MakeMonthThirdSaturday(dExpirationDate).Date Then Return enuOptionType.Monthly
			If dExpirationDate.Date = MakeQuarterLastTradingDay(dExpirationDate).Date Then Return enuOptionType.Quarterly
			If dExpirationDate.DayOfWeek = System.DayOfWeek.Friday Then Return enuOptionType.Weekly
			If dExpirationDate.DayOfWeek = System.DayOfWeek.Wednesday Then Return enuOptionType.Monthly
			Return enuOptionType.NONE
		Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeErrorInfo)
			Call LogError(ex, Err.Number, Err.Description, (ex.StackTrace & (vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf) & sNativeErrorInfo), False)
		End Try
	End Function

	''' <summary>
	''' Returns the Saturday after the third Friday of dDate's month, with time of day zero. Only
	''' Year and Month of the input are used, so any day of the month gives the same answer. The
	''' walk goes a day at a time to the first Friday, then a week at a time. Example: if the 1st is
	''' a Wednesday, Fridays fall on the 3rd, 10th and 17th, and the result is the 18th. The third
	''' Friday lies between the 15th and the 21st, so the result stays in the same month.
	''' </summary>
	Public Function MakeMonthThirdSaturday(ByVal dDate As Date) As Date
		Dim sNativeErrorInfo As String = String.Empty
		Try
			Dim nCountFriday As Integer = 0
			Dim dCurrentDate As Date
			dCurrentDate = New Date(dDate.Year, dDate.Month, 1)
			Do
				If dCurrentDate.DayOfWeek = DayOfWeek.Friday Then
					nCountFriday += 1
					If nCountFriday >= 3 Then Exit Do
					dCurrentDate = dCurrentDate.AddDays(7)
					' Continue skips the single-day step below, so after the first Friday only
					' Fridays are visited and counted.
					Continue Do
				End If
				dCurrentDate = dCurrentDate.AddDays(1)
			Loop
			Return dCurrentDate.AddDays(1)
		Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeErrorInfo)
			Call LogError(ex, Err.Number, Err.Description, (ex.StackTrace & (vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf) & sNativeErrorInfo), False)
		End Try
	End Function

	''' <summary>
	''' Returns the last weekday of the calendar quarter holding dDate. Quarters are indexed 0 to 3,
	''' with months 1-3 giving 0. It walks forward a day at a time until the quarter index changes,
	''' landing on the first day of the next quarter. It then steps back at least one day and on
	''' past any Saturday or Sunday. Example: if the quarter's last day is a Sunday, the result is
	''' the Friday two days before. Only weekends are skipped, and the input's time of day is
	''' carried into the result.
	''' </summary>
	Public Function MakeQuarterLastTradingDay(ByVal dDate As Date) As Date
		Dim sNativeErrorInfo As String = String.Empty
		Try
			Dim dCurrentDate As Date = dDate
			Dim nCurrentQuarter As Integer
			' VB's / is floating division, so Math.Floor is what turns month 3 into quarter 0
			' rather than letting the Integer conversion round 0.67 up to 1.
			Dim nBaseQuarter As Integer = Math.Floor((dDate.Month - 1) / 3)

			nCurrentQuarter = nBaseQuarter
			' The year rollover is covered, since December's quarter 3 moving to January's quarter
			' 0 still counts as a change.
			Do While nCurrentQuarter = nBaseQuarter
				dCurrentDate = dCurrentDate.AddDays(1)
				nCurrentQuarter = Math.Floor((dCurrentDate.Month - 1) / 3)
			Loop
			Do
				dCurrentDate = dCurrentDate.AddDays(-1)
			Loop Until dCurrentDate.DayOfWeek <> System.DayOfWeek.Saturday AndAlso dCurrentDate.DayOfWeek <> System.DayOfWeek.Sunday
			Return dCurrentDate
		Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeErrorInfo)
			Call LogError(ex, Err.Number, Err.Description, (ex.StackTrace & (vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf) & sNativeErrorInfo), False)
		End Try
	End Function

	''' <summary>
	''' Case-insensitive. Any character outside A-L returns False, including the put letters M-X, so
	''' this alone cannot tell a put letter from an invalid one.
	''' </summary>
	Public Function IsCallLetterCode(ByVal letter As Char) As Boolean
		Dim sNativeErrorInfo As String = String.Empty
		Try
			' For calls, A-L = Jan through Dec
			' For puts,  M-X = Jan through Dec

			Return ("ABCDEFGHIJKL").Contains(Char.ToUpper(letter))

		Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeErrorInfo)
			Call LogError(ex, Err.Number, Err.Description, (ex.StackTrace & (vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf) & sNativeErrorInfo), False)
		End Try
	End Function

	''' <summary>
	''' Maps a 1-12 month to its code letter by position in the call or put alphabet. Example: month
	''' 3 gives 'C' for a call and 'O' for a put. A month outside 1-12 indexes past the string and
	''' raises an exception, which goes to the logging filter.
	''' </summary>
	Public Function MonthCode(ByVal [call] As Boolean, ByVal nCalendarMonth As Integer) As Char
		Dim sNativeErrorInfo As String = String.Empty
		Try
			If [call] Then
				Return ("ABCDEFGHIJKL")(nCalendarMonth - 1)
			Else
				Return ("MNOPQRSTUVWX")(nCalendarMonth - 1)
			End If

		Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeErrorInfo)
			Call LogError(ex, Err.Number, Err.Description, (ex.StackTrace & (vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf) & sNativeErrorInfo), False)
		End Try
	End Function

	''' <summary>
	''' Inverse of MonthCode, case-insensitive. IndexOf returns -1 for a letter not in the chosen
	''' set, so the result is then 0, and the [call] flag must match the letter's range. Example:
	''' call 'c' gives 3 and put 'O' gives 3, but put 'C' gives 0.
	''' </summary>
	Public Function ExpirationMonth(ByVal [call] As Boolean, ByVal expireCode As Char) As Integer
		Dim sNativeErrorInfo As String = String.Empty
		Try
			If [call] Then
				Return ("ABCDEFGHIJKL").IndexOf(Char.ToUpper(expireCode)) + 1
			Else
				Return ("MNOPQRSTUVWX").IndexOf(Char.ToUpper(expireCode)) + 1
			End If

		Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeErrorInfo)
			Call LogError(ex, Err.Number, Err.Description, (ex.StackTrace & (vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf) & sNativeErrorInfo), False)
		End Try
	End Function

	''' <summary>
	''' Expiry for a letter code and year: the third-Saturday rule applied to the coded month. A
	''' letter outside the chosen range gives month 0, and constructing that Date raises an
	''' exception, which the filter handles.
	''' </summary>
	Public Function ExpirationDate(ByVal [call] As Boolean, ByVal expireCode As Char, ByVal year As Integer) As Date
		Dim sNativeErrorInfo As String = String.Empty
		Try
			Dim dDate As Date = New Date(year, ExpirationMonth([call], expireCode), 1)
			Return MakeMonthThirdSaturday(dDate)

		Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeErrorInfo)
			Call LogError(ex, Err.Number, Err.Description, (ex.StackTrace & (vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf) & sNativeErrorInfo), False)
		End Try
	End Function

	''' <summary>
	''' Returns False only when dExpDate equals its month's third Saturday, found as the first
	''' Friday plus 15 days. Every other date counts as weekly, including the third Friday itself.
	''' The comparison includes time of day, so a third-Saturday value with a nonzero time also
	''' counts as weekly. Example: if the 1st is a Saturday, the first Friday is the 7th and only
	''' the 22nd returns False.
	''' </summary>
	Public Function IsWeeklyOptionFromExpirationDate(ByVal dExpDate As Date) As Boolean
		Dim sNativeErrorInfo As String = String.Empty
		Try
			Dim dExpDateOfMonth As Date
			dExpDateOfMonth = New Date(dExpDate.Year, dExpDate.Month, 1)
			Do Until dExpDateOfMonth.DayOfWeek = System.DayOfWeek.Friday
				dExpDateOfMonth = dExpDateOfMonth.AddDays(1)
			Loop
			dExpDateOfMonth = dExpDateOfMonth.AddDays(15)
			If dExpDate = dExpDateOfMonth Then
				Return False
			End If
			Return True
		Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeErrorInfo)
			Call LogError(ex, Err.Number, Err.Description, (ex.StackTrace & (vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf) & sNativeErrorInfo), False)
		End Try
	End Function

	''' <summary>
	''' Picks an expiry and strike for a synthetic contract and stores it in oContract.Contract, so
	''' the caller must pass an existing holder. The expiry starts at this month's third Saturday,
	''' or next month's if that has passed. It rolls forward a month at a time until it is more than
	''' nOffsetToCurrentMonth days away, then moves nMonthIncrement more months. Returns False with
	''' oContract untouched when the strike works out to zero or below.
	''' </summary>
	Public Function BuildHistoricalContract(ByVal bCall As Boolean, _
		ByVal bITM As Boolean, _
		ByVal nOffsetToCurrentMonth As Integer, _
		ByVal nInTheMoney As Integer, _
		ByVal nMonthIncrement As Integer, _
		ByVal fStockPrice As Single, _
		ByVal dDate As Date, _
		ByVal sUnderlerSymbol As String, _
		ByRef oContract As IOptionContract) As Boolean
		Dim sNativeErrorInfo As String = String.Empty
		Try
			' Dropping time of day makes an expiry on dDate itself count as not yet passed in the
			' test below.
			dDate = dDate.Date
			Dim dExpirationDateHistoricalContract As Date = MakeMonthThirdSaturday(dDate)
			If dExpirationDateHistoricalContract < dDate Then
				'if strike of Nov options placed in Oct
				dExpirationDateHistoricalContract = MakeMonthThirdSaturday(dDate.AddMonths(1))
			End If

			' Counts whole days, and a difference equal to the offset still rolls forward.
			' Example: on the 10th, with this month's expiry on the 18th and an offset of 10, 8
			' days is too close, so next month's expiry becomes the base.
			Do Until (dExpirationDateHistoricalContract - dDate).Days > nOffsetToCurrentMonth
				dExpirationDateHistoricalContract = MakeMonthThirdSaturday(dExpirationDateHistoricalContract.AddMonths(1))
			Loop


			' AddMonths on a third Saturday lands somewhere in the target month, and
			' MakeMonthThirdSaturday re-snaps it to that month's third Saturday; a negative
			' increment moves back.
			dExpirationDateHistoricalContract = MakeMonthThirdSaturday(dExpirationDateHistoricalContract.AddMonths(nMonthIncrement))

			' The strike depends on fStockPrice alone; the chosen expiry does not affect it.
			Dim fStrike As Single = CalculateStrike(bCall, bITM, fStockPrice, nInTheMoney)
			If fStrike <= 0 Then
				Return False
			End If
			oContract.Contract = BuildHistoricalContract(bCall, fStrike, dExpirationDateHistoricalContract, sUnderlerSymbol)
			Return True
		Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeErrorInfo)
			Call LogError(ex, Err.Number, Err.Description, (ex.StackTrace & (vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf) & sNativeErrorInfo), False)
		End Try
	End Function

	''' <summary>
	''' Creates a COption with the given side, strike and expiry and a unit of 100. Its OSI symbol
	''' is built from the same values, so Symbol and the separate fields describe the same contract.
	''' </summary>
	Private Function BuildHistoricalContract(ByVal bCall As Boolean, ByVal fStrike As Single, ByVal dExpDate As Date, ByVal sUnderlying As String) As IOption
		Dim oContract As IOption = New COption
		With oContract
			.Call = bCall
			.ExpirationDate = dExpDate
			.StrikePrice = fStrike
			.Unit = 100
			.Symbol = BuildOptionSymbolOSI(bCall, sUnderlying, dExpDate, fStrike)
			.UnderlyingSymbol = sUnderlying
		End With
		Return oContract
	End Function

	''' <summary>
	''' Replaces both ByRef lists with new ones and fills them with generated contracts for every
	''' monthly expiry from the record's date up to, but not including, today. Each expiry's calls
	''' and puts are built around the same close at nRec, nITM strike steps in the money and nOTM
	''' out. Keys are successive third Saturdays, so Add never meets a duplicate. When the first
	''' expiry is already today or later, both lists stay empty.
	''' </summary>
	Public Sub BuildHistoricalOptionChain(ByVal oDp As CNSDPBase, ByVal nRec As Integer, _
			ByVal nITM As Integer, _
			ByVal nOTM As Integer, _
			ByRef oCallList As SortedList(Of Date, IOption()), _
			ByRef oPutList As SortedList(Of Date, IOption()))
		Dim sNativeErrorInfo As String = String.Empty
		Try
			Dim oCallContracts() As IOption = Nothing, oPutContracts() As IOption = Nothing

			oCallList = New SortedList(Of Date, IOption())
			oPutList = New SortedList(Of Date, IOption())

			Dim dExpDate As System.DateTime = MakeMonthThirdSaturday(oDp.Date(nRec))
			' A record dated after its month's expiry starts the chain at next month's.
			If dExpDate < oDp.Date(nRec) Then
				dExpDate = MakeMonthThirdSaturday(dExpDate.AddMonths(1))
			End If


			' Now.Date makes the loop stop at the first expiry on or after today, so only
			' expirations already past are generated.
			Do Until dExpDate >= Now.Date
				AddHistoricalContractsToChain(dExpDate, oDp.Symbol, nITM, nOTM, oDp.Close(nRec), oCallContracts, oPutContracts)

				' Empty arrays, where every strike was at or below zero, are left out instead of
				' being stored.
				If Not oCallContracts Is Nothing AndAlso oCallContracts.Length > 0 Then
					oCallList.Add(dExpDate, oCallContracts)
				End If

				If Not oPutContracts Is Nothing AndAlso oPutContracts.Length > 0 Then
					oPutList.Add(dExpDate, oPutContracts)
				End If

				dExpDate = MakeMonthThirdSaturday(dExpDate.AddMonths(1))
			Loop

		Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeErrorInfo)
			Call LogError(ex, Err.Number, Err.Description, (ex.StackTrace & (vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf) & sNativeErrorInfo), False)
		End Try
	End Sub

	''' <summary>
	''' Fills call and put arrays for one expiry, each in ascending strike order. Calls start from
	''' the base strike at or below the stock (floor) and run from nITM increments below it to nOTM
	''' above. Puts start from the base at or above the stock (ceiling) and run from nOTM below to
	''' nITM above. Strikes at or below zero are skipped, and the arrays are trimmed to the filled
	''' count. Example: stock 47.3 gives increment 2.5, call base 45 and put base 47.5. With nITM =
	''' nOTM = 2, the calls run 40 to 50 and the puts 42.5 to 52.5.
	''' </summary>
	Private Sub AddHistoricalContractsToChain(ByVal dExpDate As Date, _
			ByVal sUnderlying As String, _
			ByVal nITM As Integer, _
			ByVal nOTM As Integer, _
			ByVal fStock As Single, _
			ByRef oCallContracts() As IOption, _
			ByRef oPutContracts() As IOption)
		Dim fCallStrike As Single
		Dim fPutStrike As Single
		' ReDim takes the upper bound, so each array has nITM + nOTM + 1 slots, one per offset in
		' the loops below.
		ReDim oCallContracts(nITM + nOTM)
		ReDim oPutContracts(nITM + nOTM)

		Dim fStrike As Single, fIncrement As Single
		CalculateBaseStrikeAndIncrement(fStock, True, True, fStrike, fIncrement)
		Dim nCallContractLimit As Integer = 0, nPutContractLimit As Integer = 0
		For nStrikeOffset As Integer = nITM To -nOTM Step -1
			fCallStrike = fStrike - fIncrement * nStrikeOffset
			If fCallStrike <= 0 Then
				Continue For
			End If
			oCallContracts(nCallContractLimit) = BuildHistoricalContract(True, fCallStrike, dExpDate, sUnderlying)
			nCallContractLimit += 1
		Next

		CalculateBaseStrikeAndIncrement(fStock, False, True, fStrike, fIncrement)
		For nStrikeOffset As Integer = -nOTM To nITM
			fPutStrike = fStrike + fIncrement * nStrikeOffset
			If fPutStrike <= 0 Then
				Continue For
			End If
			oPutContracts(nPutContractLimit) = BuildHistoricalContract(False, fPutStrike, dExpDate, sUnderlying)
			nPutContractLimit += 1
		Next

		' When every strike was skipped the count is 0, and the array is resized to upper bound
		' -1, an empty array, which BuildHistoricalOptionChain then leaves out.
		If nCallContractLimit < oCallContracts.Length Then
			ReDim Preserve oCallContracts(nCallContractLimit - 1)
		End If

		If nPutContractLimit < oPutContracts.Length Then
			ReDim Preserve oPutContracts(nPutContractLimit - 1)
		End If
	End Sub


	''' <summary>
	''' Moves nInTheMoney increments deeper into the money from the base strike: lower for a call,
	''' higher for a put. A negative count moves out of the money. Example: stock 47.3 with an
	''' in-the-money call and a count of 1 gives base 45 minus 2.5, which is 42.5. With a
	''' non-positive stock, base and increment are both 0, so the result is 0, which
	''' BuildHistoricalContract rejects.
	''' </summary>
	Private Function CalculateStrike(ByVal bCall As Boolean, _
			ByVal bITM As Boolean, _
			ByVal fStock As Single, _
			ByVal nInTheMoney As Integer) As Single

		Dim fIncrement As Single
		Dim fStrike As Single

		CalculateBaseStrikeAndIncrement(fStock, bCall, bITM, fStrike, fIncrement)

		If bCall Then
			CalculateStrike = fStrike - fIncrement * nInTheMoney
		Else
			CalculateStrike = fStrike + fIncrement * nInTheMoney
		End If
	End Function


	''' <summary>
	''' Chooses a strike spacing and a starting strike for a stock price. The spacing is the
	''' mafChainIncrement entry nearest to 5% of the stock. A price that is a whole multiple of the
	''' spacing is its own base. Otherwise an in-the-money call or out-of-the-money put rounds down
	''' to a multiple, and an in-the-money put or out-of-the-money call rounds up. Example: stock 30
	''' gives 5% = 1.5 and nearest spacing 1 (0.5 away, versus 1.0 for 2.5), so the base is 30.
	''' </summary>
	Private Sub CalculateBaseStrikeAndIncrement(ByVal fStock As Single, _
		ByVal bCall As Boolean, _
		ByVal bITM As Boolean, _
		ByRef fBaseStrike As Single, _
		ByRef fIncrement As Single)

		Dim fDelta As Single
		Dim nIncrementIndex As Integer = 0
		Dim fMinDelta As Single = 99
		Dim nTick As Integer

		' Zero outputs make every strike derived from them zero, which callers skip or reject.
		If fStock <= 0 Then
			fBaseStrike = 0
			fIncrement = 0
			Exit Sub
		End If

		fDelta = CSng(fStock * 0.05)

		For nTick = 0 To mafChainIncrement.Length - 1
			If Math.Abs(fDelta - mafChainIncrement(nTick)) < fMinDelta Then
				fMinDelta = Math.Abs(fDelta - mafChainIncrement(nTick))
				nIncrementIndex = nTick
			End If
		Next

		fIncrement = mafChainIncrement(nIncrementIndex)
		' When the smallest spacing wins and even that exceeds the stock, the spacing becomes 5%
		' of the stock, e.g. 0.0025 for a stock of 0.05.
		If (nIncrementIndex = 0) AndAlso (fStock < fIncrement) Then
			fIncrement = fDelta
		End If

		' Mod works on Singles here; exact multiples such as 60 with spacing 2.5 take this branch.
		If fStock Mod fIncrement = 0 Then
			fBaseStrike = fStock

		ElseIf bITM Then
			If bCall Then
				fBaseStrike = CSng(Math.Floor(CDbl(fStock / fIncrement)) * fIncrement)
			Else
				fBaseStrike = CSng(Math.Ceiling(CDbl(fStock / fIncrement)) * fIncrement)
			End If

		Else
			If bCall Then
				fBaseStrike = CSng(Math.Ceiling(CDbl(fStock / fIncrement)) * fIncrement)
			Else
				fBaseStrike = CSng(Math.Floor(CDbl(fStock / fIncrement)) * fIncrement)
			End If
		End If

	End Sub


	''' <summary>
	''' Works out whether the expiry a plan would target lies before dFirstDateInChain, and returns
	''' True if so. Otherwise it counts monthly steps back from that expiry to dFirstDateInChain,
	''' adds them to nNewMonthIncrement (increased, not set), and returns False. The target follows
	''' BuildHistoricalContract's start rule, but adds only one extra month when this month's expiry
	''' is within nOffsetToCurrentMonth days. The back-stepping ends only on an exact match, so
	''' dFirstDateInChain must be a third-Saturday expiry at or before the target.
	''' </summary>
	Public Function NeedToBuildHistorialChain(ByVal dDate As Date, _
			ByVal nOffsetToCurrentMonth As Integer, _
			ByVal nMonthIncrement As Integer, _
			ByVal dFirstDateInChain As Date, _
			ByRef nNewMonthIncrement As Integer) As Boolean

		Dim dExpirationDateHistoricalContract As Date
		Dim nNewMonthIncrement1 As Integer
		Dim sNativeErrorInfo As String = String.Empty
		Try
			dDate = dDate.Date
			dExpirationDateHistoricalContract = MakeMonthThirdSaturday(dDate)

			If dExpirationDateHistoricalContract < dDate Then
				'Weekly-> new rule - add next month options created in the month prior to expiration month
				dExpirationDateHistoricalContract = MakeMonthThirdSaturday(dDate.AddMonths(1))
			End If

			' Example: on the 10th, with the expiry on the 18th and an offset of 10, the 8 days
			' are within the offset, so one month is added to nMonthIncrement.
			If (dExpirationDateHistoricalContract - dDate).Days <= nOffsetToCurrentMonth Then
				'get to the 1st option
				nNewMonthIncrement1 = 1 + nMonthIncrement
			Else
				nNewMonthIncrement1 = nMonthIncrement
			End If
			dExpirationDateHistoricalContract = MakeMonthThirdSaturday(dExpirationDateHistoricalContract.AddMonths(nNewMonthIncrement1))

			If dExpirationDateHistoricalContract < dFirstDateInChain.Date Then
				Return True
			End If
			' Each pass moves one expiry earlier; if the target is two months after
			' dFirstDateInChain, nNewMonthIncrement grows by 2.
			Do Until dExpirationDateHistoricalContract = dFirstDateInChain.Date
				dExpirationDateHistoricalContract = MakeMonthThirdSaturday(dExpirationDateHistoricalContract.AddMonths(-1))
				nNewMonthIncrement += 1
			Loop
		Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeErrorInfo)
			Call LogError(ex, Err.Number, Err.Description, (ex.StackTrace & (vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf) & sNativeErrorInfo), False)
		End Try
	End Function

	''' <summary>
	''' Builds a short label for an OSI symbol: optional underlying and a space, C or P, the strike,
	''' two spaces, then the expiry. The expiry is "MMM dd" for a weekly one, otherwise
	''' GetOptionExpDateInMonthYear's "Mon yy". A symbol the OSI parser rejects yields an empty
	''' string. Only the OSI parser is tried, with no dot stripping.
	''' </summary>
	Public Function OptionContractDescriptionShort(ByVal sContractSymbol As String, ByVal bIncludeUnderlyingSymbol As Boolean) As String
		Dim sNativeErrorInfo As String = String.Empty
		Try
			Dim sShort As String = ""
			Dim bCall As Boolean, bWeekly As Boolean
			Dim dExpDate As DateTime
			Dim fStrike As Single, sUnderlying As String

			If ParseOptionSymbolOSI(sContractSymbol, bCall, sUnderlying, dExpDate, fStrike) Then
				bWeekly = IsWeeklyOptionFromExpirationDate(dExpDate)
				sShort = TIIf(bIncludeUnderlyingSymbol, sUnderlying & " ", "") & TIIf(bCall, "C", "P") & " " & fStrike.ToString() & "  " & TIIf(bWeekly, dExpDate.ToString("MMM dd"), GetOptionExpDateInMonthYear(dExpDate))
			End If
			Return sShort
		Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeErrorInfo)
			Call LogError(ex, Err.Number, Err.Description, (ex.StackTrace & (vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf) & sNativeErrorInfo), False)
		End Try
	End Function

	''' <summary>
	''' Runs the same search as the overload below, discarding the direction output.
	''' </summary>
	Public Function PositionValueToPrice(ByVal fTargetPositionValue As Single, _
		ByVal colPositions As List(Of CPositionInfo), _
		ByVal oDailyDP As CNSDPBase, ByVal nDailyRec As Integer, _
		ByVal fPZero As Single, _
		ByVal bExact As Boolean, _
		ByRef fPrice As Single) As Boolean
		Dim sNativeErrorInfo As String = String.Empty
		Try
			Return PositionValueToPrice(fTargetPositionValue, colPositions, oDailyDP, nDailyRec, fPZero, bExact, fPrice, Nothing)
		Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeErrorInfo)
			Call LogError(ex, Err.Number, Err.Description, (ex.StackTrace & (vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf) & sNativeErrorInfo), False)
		End Try
	End Function


	''' <summary>
	''' Finds the underlying price at which the positions' value equals fTargetPositionValue,
	''' searching outward from fPZero on the daily record matching oDP's bar. First it brackets the
	''' target: one price where the value is at or above the target (the "high value" side) and one
	''' where it is at or below (the "low value" side), each kept as close to fPZero as found. Then
	''' it bisects between them. fPrice gets the last midpoint, and bDirection is True when the
	''' high-value price lies above the low-value price. Returns False, with fPrice 0, when no
	''' bracket is found and no fallback matches.
	''' </summary>
	Public Function PositionValueToPrice(ByVal fTargetPositionValue As Single, _
		ByVal colPositions As List(Of CPositionInfo), _
		ByVal oDP As CNSDPBase, ByVal nRec As Integer, _
		ByVal fPZero As Single, _
		ByVal bExact As Boolean, _
		ByRef fPrice As Single, _
		ByRef bDirection As Boolean) As Boolean
		Dim sNativeErrorInfo As String = String.Empty
		Try
			'False - risking strike or underlying price down;  True risking underlying price up

			Dim fPriceLowValue As Double
			Dim fPriceHighValue As Double
			Dim pp As Single = 0.1
			Dim bLowFound As Boolean
			Dim bHighFound As Boolean
			Dim dPositionValueHigh As Double
			Dim dPositionValueLow As Double
			Dim fPriceOfHighValue As Single
			Dim fPriceOfLowValue As Single
			Dim fPp As Single
			Dim fBestHighStrike As Single
			Dim fBestLowStrike As Single
			Dim nCounter As Integer = 0

			Dim oDailyDP As CNSDPBase
			Dim nDailyRec As Integer
			' The search runs on daily bars of compression 1. Other periodicities fetch that
			' series and locate the same date, and a date missing there ends the search with
			' False.
			If oDP.Periodicity = enuPeriodicity.Daily AndAlso oDP.Compression = 1 Then
				oDailyDP = oDP
				nDailyRec = nRec
			Else
				oDailyDP = oDP.GetDP(enuDPConfirmation.Current, enuPeriodicity.Daily, 1)
				nDailyRec = oDailyDP.FindRecordByDate(oDP.Date(nRec))
				If nDailyRec < 0 Then
					Return False
				End If
			End If
			' The day's ATR sets the step size for the bracketing search and, when there is no
			' tick size, the stopping width of the bisection.
			Dim fP As Single = oDailyDP.ATR(nDailyRec)

			' Each round widens the offset by a doubling share of the ATR: 0.1, 0.2, 0.4 and so
			' on. The cumulative offset is thus 0.1, 0.3, 0.7, 1.5 up to 102.3 ATRs after ten
			' rounds. fPZero plus and minus the offset are both offered to SelectPrice, the lower
			' one clamped at 0. Example: ATR 2 and fPZero 100 test 100.2 and 99.8, then 100.6 and
			' 99.4. The loop also stops once the offset reaches fPZero itself.
			Do
				fPp += fP * pp
				pp *= 2
				fBestHighStrike = fPZero + fPp
				fBestLowStrike = fPZero - fPp
				If fBestLowStrike < 0 Then fBestLowStrike = 0
				nCounter += 1
				fPriceHighValue = CTradeStats.PositionValue(colPositions, oDailyDP, oDailyDP.Date(nDailyRec), fBestHighStrike)
				fPriceLowValue = CTradeStats.PositionValue(colPositions, oDailyDP, oDailyDP.Date(nDailyRec), fBestLowStrike)
				SelectPrice(fTargetPositionValue, colPositions, oDailyDP, nDailyRec, fPZero, fBestHighStrike, bHighFound, fPriceOfHighValue, dPositionValueHigh, bLowFound, fPriceOfLowValue, dPositionValueLow)
				SelectPrice(fTargetPositionValue, colPositions, oDailyDP, nDailyRec, fPZero, fBestLowStrike, bHighFound, fPriceOfHighValue, dPositionValueHigh, bLowFound, fPriceOfLowValue, dPositionValueLow)
				If bLowFound = True Then
					If bHighFound = True Then
						Exit Do
					End If
				End If
			Loop Until fPp >= fPZero OrElse nCounter >= 10


			' First fallback: each option position's strike is offered as a candidate price.
			If Not bLowFound OrElse Not bHighFound Then
				'check strikes
				For n As Integer = 0 To colPositions.Count - 1
					If colPositions(n).SymbolType = enuSymbolType.Option Then
						fBestHighStrike = colPositions(n).Contract.StrikePrice
						fPriceHighValue = CTradeStats.PositionValue(colPositions, oDailyDP, oDailyDP.Date(nDailyRec), fBestHighStrike)
						SelectPrice(fTargetPositionValue, colPositions, oDailyDP, nDailyRec, fPZero, fBestHighStrike, bHighFound, fPriceOfHighValue, dPositionValueHigh, bLowFound, fPriceOfLowValue, dPositionValueLow)
					End If
				Next
			End If

			' Second fallback: prices from 10% to 100% above and below fPZero in 10% steps, the
			' last low one being 0.
			If Not bLowFound OrElse Not bHighFound Then
				For n As Integer = 1 To 10
					fBestHighStrike = fPZero * (1 + (n / 10.0F))
					fPriceHighValue = CTradeStats.PositionValue(colPositions, oDailyDP, oDailyDP.Date(nDailyRec), fBestHighStrike)
					SelectPrice(fTargetPositionValue, colPositions, oDailyDP, nDailyRec, fPZero, fBestHighStrike, bHighFound, fPriceOfHighValue, dPositionValueHigh, bLowFound, fPriceOfLowValue, dPositionValueLow)
					fBestHighStrike = fPZero * (1 - (n / 10.0F))
					fPriceHighValue = CTradeStats.PositionValue(colPositions, oDailyDP, oDailyDP.Date(nDailyRec), fBestHighStrike)
					SelectPrice(fTargetPositionValue, colPositions, oDailyDP, nDailyRec, fPZero, fBestHighStrike, bHighFound, fPriceOfHighValue, dPositionValueHigh, bLowFound, fPriceOfLowValue, dPositionValueLow)
				Next
			End If

			' When bExact is False, 2 x fPZero or 0 is accepted if its value is within 0.1% of the
			' target. A zero target skips this test, avoiding a division by zero. bDirection here
			' compares against the value stored for the opposite side, which is 0 if that side was
			' never found.
			If Not bLowFound OrElse Not bHighFound Then
				If bExact = False Then
					'check 2ATR & 0
					fPriceHighValue = CTradeStats.PositionValue(colPositions, oDailyDP, oDailyDP.Date(nDailyRec), 2 * fPZero)
					If fTargetPositionValue <> 0 AndAlso
							Math.Abs(fPriceHighValue - fTargetPositionValue) / fTargetPositionValue < 0.001 Then
						fPrice = 2 * fPZero
						bDirection = (fPriceHighValue > dPositionValueLow)
						Return True
					End If
					fPriceLowValue = CTradeStats.PositionValue(colPositions, oDailyDP, oDailyDP.Date(nDailyRec), 0)
					If fTargetPositionValue <> 0 AndAlso
							Math.Abs(fPriceLowValue - fTargetPositionValue) / fTargetPositionValue < 0.001 Then
						fPrice = 0
						bDirection = (fPriceLowValue < dPositionValueHigh)
						Return True
					End If
				End If
				fPrice = 0
				Return False
			End If

			' Bisection stops when the bracket is narrower than half a tick, or than one ATR when
			' no tick size is known, or after 20 halvings.
			Dim fSensitivity As Single
			If oDailyDP.TickSize > 0 Then
				fSensitivity = CSng(oDailyDP.TickSize / 2)
			Else
				fSensitivity = fP
			End If

			Dim fPriceMid As Single
			Dim fPositionValue0 As Double
			Dim nCount As Integer

			Do
				nCount += 1
				fPriceMid = (fPriceOfHighValue - fPriceOfLowValue) / 2 + fPriceOfLowValue
				fPositionValue0 = CTradeStats.PositionValue(colPositions, oDailyDP, oDailyDP.Date(nDailyRec), fPriceMid)
				' The value at the midpoint decides which end moves, so the two prices keep
				' bracketing the target whichever way value changes with price. Example:
				' high-value price 105 and low-value price 95 give midpoint 100. A value there
				' below the target makes 100 the new low-value price and the next midpoint 102.5.
				If fTargetPositionValue >= fPositionValue0 Then
					fPriceOfLowValue = fPriceMid
				Else
					fPriceOfHighValue = fPriceMid
				End If
			Loop Until Math.Abs(fPriceOfHighValue - fPriceOfLowValue) < fSensitivity OrElse nCount >= 20
			fPrice = fPriceMid
			bDirection = (fPriceOfHighValue > fPriceOfLowValue)
			Return True

		Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeErrorInfo)
			Call LogError(ex, Err.Number, Err.Description, (ex.StackTrace & (vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf) & sNativeErrorInfo), False)
		End Try
	End Function


	''' <summary>
	''' Values the positions at fPrice on record nRec's date and offers the price to one side of the
	''' bracket. A value at or above the target replaces the high side when none is held or when
	''' fPrice is closer to fPZero, and then returns. If that does not happen, a value at or below
	''' the target can replace the low side on the same closeness rule. A value exactly equal to the
	''' target therefore reaches the low side only when the high side keeps its closer price.
	''' </summary>
	Private Sub SelectPrice(ByVal fTargetPositionValue As Single, _
			ByVal colPositions As List(Of CPositionInfo), _
			ByVal oDP As CNSDPBase, ByVal nRec As Integer, _
			ByVal fPZero As Single, _
			ByVal fPrice As Single, _
			ByRef bHighFound As Boolean, _
			ByRef fPriceOfHighValue As Single, _
			ByRef dPositionValueHigh As Double, _
			ByRef bLowFound As Boolean, _
			ByRef fPriceOfLowValue As Single, _
			ByRef dPositionValueLow As Double)

		Dim fPositionValue As Double

		fPositionValue = CTradeStats.PositionValue(colPositions, oDP, oDP.Date(nRec), fPrice)

		If fPositionValue >= fTargetPositionValue Then
			If Not bHighFound OrElse
					Math.Abs(fPrice - fPZero) < Math.Abs(fPriceOfHighValue - fPZero) Then
				fPriceOfHighValue = fPrice
				dPositionValueHigh = fPositionValue
				bHighFound = True
				Exit Sub
			End If
		End If

		If fPositionValue <= fTargetPositionValue Then
			If Not bLowFound OrElse
					Math.Abs(fPrice - fPZero) < Math.Abs(fPriceOfLowValue - fPZero) Then
				fPriceOfLowValue = fPrice
				dPositionValueLow = fPositionValue
				bLowFound = True
			End If
		End If
	End Sub

	''' <summary>
	''' Converts two dates to whole calendar days, dropping time of day, and delegates to the
	''' day-count overload.
	''' </summary>
	Public Function OptionCalculateParameterD1(ByVal bCall As Boolean, _
			ByVal fStockPrice As Single, _
			ByVal fStrikePrice As Single, _
			ByVal fInterestRate As Single, _
			ByVal fVolatility As Double, _
			ByVal dExpiration As Date, _
			ByVal dStartDate As Date, _
			ByRef d1 As Double) As Boolean
		Dim sNativeErrorInfo As String = String.Empty
		Try
			Dim nDaystoExp As Integer = CInt((dExpiration.Date - dStartDate.Date).TotalDays)
			Return OptionCalculateParameterD1(bCall, fStockPrice, fStrikePrice, fInterestRate, fVolatility, nDaystoExp, d1)
		Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeErrorInfo)
			Call LogError(ex, Err.Number, Err.Description, (ex.StackTrace & (vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf) & sNativeErrorInfo), False)
		End Try
	End Function

	''' <summary>
	''' Computes Black-Scholes d1 with time as days / 360. The ratio check returns False for a zero
	''' stock price or when stock and strike have opposite signs, keeping Math.Log's argument
	''' positive. Example: stock 100, strike 100, rate 0.05, volatility 0.2 and 180 days give T =
	''' 0.5 and d1 = (0 + 0.07 x 0.5) / (0.2 x 0.7071), about 0.2475.
	''' </summary>
	Public Function OptionCalculateParameterD1(ByVal bCall As Boolean, _
		ByVal fStockPrice As Single, _
		ByVal fStrikePrice As Single, _
		ByVal fInterestRate As Single, _
		ByVal fVolatility As Double, _
		ByVal nNumDaysToExp As Integer, _
		ByRef d1 As Double) As Boolean
		Dim sNativeErrorInfo As String = String.Empty
		Try
			Dim fTime As Double
			If fStockPrice / fStrikePrice <= 0 Then Return False

			fTime = nNumDaysToExp / 360 ' Expressed in years
			d1 = (Math.Log(fStockPrice / fStrikePrice) + (fInterestRate + 0.5 * fVolatility * fVolatility) * fTime) / (fVolatility * Math.Sqrt(fTime))
			Return True
		Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeErrorInfo)
			Call LogError(ex, Err.Number, Err.Description, (ex.StackTrace & (vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf) & sNativeErrorInfo), False)
		End Try
	End Function

	''' <summary>
	''' Date overload: whole calendar days between the two dates, then the day-count overload.
	''' </summary>
	Public Function CalculateOptionValue(ByVal bCall As Boolean, _
		ByVal fStockPrice As Single, _
		ByVal fStrikePrice As Single, _
		ByVal fInterestRate As Single, _
		ByVal fVolatility As Double, _
		ByVal dStartDate As Date, _
		ByVal dExpirationDate As Date, _
		ByRef fOptionValue As Single) As Boolean
		Dim sNativeErrorInfo As String = String.Empty
		Try
			Dim nDaystoExp As Integer = CInt(dExpirationDate.Date.Subtract(dStartDate.Date()).TotalDays)
			Return CalculateOptionValue(bCall, fStockPrice, fStrikePrice, fInterestRate, fVolatility, nDaystoExp, fOptionValue)
		Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeErrorInfo)
			Call LogError(ex, Err.Number, Err.Description, (ex.StackTrace & (vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf) & sNativeErrorInfo), False)
		End Try
	End Function

	''' <summary>
	''' Converts days to years on a 360-day year, so 180 days become 0.5.
	''' </summary>
	Public Function CalculateOptionValue(ByVal bCall As Boolean, _
		ByVal fStockPrice As Single, _
		ByVal fStrikePrice As Single, _
		ByVal fInterestRate As Single, _
		ByVal fVolatility As Double, _
		ByVal nNumDaystoExp As Integer, _
		ByRef fOptionValue As Single) As Boolean
		Dim sNativeErrorInfo As String = String.Empty
		Try
			Return CalculateOptionValueYearsToExp(bCall, fStockPrice, fStrikePrice, fInterestRate, fVolatility, nNumDaystoExp / 360.0F, fOptionValue)
		Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeErrorInfo)
			Call LogError(ex, Err.Number, Err.Description, (ex.StackTrace & (vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf) & sNativeErrorInfo), False)
		End Try
	End Function


	''' <summary>
	''' Black-Scholes value of a call or put. Zero time gives intrinsic value, which can be negative
	''' before the floor below. A non-positive stock leaves the value at 0, and negative time makes
	''' the square root NaN and sets the value to 0. Every path that returns True floors the result
	''' at 0.0000001, so callers never get zero or a negative value. Example: stock 100, strike 100,
	''' rate 0.05, volatility 0.2 and T 0.5 give d1 0.2475 and d2 0.1061, so the call is about 6.89
	''' and the put about 4.42.
	''' </summary>
	Public Function CalculateOptionValueYearsToExp(ByVal bCall As Boolean, _
		ByVal fStockPrice As Single, _
		ByVal fStrikePrice As Single, _
		ByVal fInterestRate As Single, _
		ByVal fVolatility As Double, _
		ByVal fYearsToExp As Single, _
		ByRef fOptionValue As Single) As Boolean
		Dim sNativeErrorInfo As String = String.Empty
		Try
			Dim fD1 As Double, fD2 As Double
			fOptionValue = 0

			If fYearsToExp = 0 Then
				' Intrinsic value only
				fOptionValue = IIf(bCall, fStockPrice - fStrikePrice, fStrikePrice - fStockPrice)
			ElseIf fStockPrice > 0 Then

				' Good data
				' Do the Black Scholes formula
				fD1 = (Math.Log(fStockPrice / fStrikePrice) + (fInterestRate + 0.5 * fVolatility * fVolatility) *
					   fYearsToExp) / (fVolatility * Math.Sqrt(fYearsToExp))
				Dim fSqRtTime As Double = Math.Sqrt(fYearsToExp)
				If Not Double.IsNaN(fSqRtTime) Then
					fD2 = fD1 - fVolatility * fSqRtTime

					Try
						If bCall Then
							fOptionValue = fStockPrice * NormDist(fD1) _
										   - Math.Exp(-fInterestRate * fYearsToExp) * fStrikePrice * NormDist(fD2)
						Else
							fOptionValue = Math.Exp(-fInterestRate * fYearsToExp) * fStrikePrice * NormDist(-fD2) _
										   - fStockPrice * NormDist(-fD1)
						End If
					Catch Ex As Exception
						fOptionValue = 0
						Return False
					End Try
				Else
					fOptionValue = 0
				End If

			Else
				'no stock price
			End If

			If fOptionValue < 0.0000001 Then
				fOptionValue = 0.0000001
			End If

			Return True

		Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeErrorInfo)
			Call LogError(ex, Err.Number, Err.Description, (ex.StackTrace & (vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf) & sNativeErrorInfo), False)
		End Try
	End Function

	''' <summary>
	''' Payoff at expiry: the in-the-money amount, never below 0. Example: stock 105 and strike 100
	''' give 5 for a call and 0 for a put.
	''' </summary>
	Public Function OptionValueatExpiration(ByVal bCall As Boolean, _
		ByVal fStockPrice As Single, _
		ByVal fStrikePrice As Single, _
		ByRef fOptionValue As Single) As Boolean

		Dim sNativeErrorInfo As String = String.Empty
		Try

			If bCall Then
				fOptionValue = Math.Max(fStockPrice - fStrikePrice, 0)
			Else
				fOptionValue = Math.Max(fStrikePrice - fStockPrice, 0)
			End If

			Return True

		Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeErrorInfo)
			Call LogError(ex, Err.Number, Err.Description, (ex.StackTrace & (vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf) & sNativeErrorInfo), False)
		End Try
	End Function

	''' <summary>
	''' Date overload of delta on whole calendar days.
	''' </summary>
	Public Function OptionCalculateDelta(ByVal bCall As Boolean, _
			ByVal fStockPrice As Single, _
			ByVal fStrikePrice As Single, _
			ByVal fInterestRate As Single, _
			ByVal fVolatility As Double, _
			ByVal dExpirationDate As Date, _
			ByVal dStartDate As Date, _
			ByRef dDelta As Double) As Boolean
		Dim sNativeErrorInfo As String = String.Empty
		Try
			Dim nDaystoExp As Integer = CInt(dExpirationDate.Date.Subtract(dStartDate.Date()).TotalDays)
			Return OptionCalculateDelta(bCall, fStockPrice, fStrikePrice, fInterestRate, fVolatility, nDaystoExp, dDelta)
		Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeErrorInfo)
			Call LogError(ex, Err.Number, Err.Description, (ex.StackTrace & (vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf) & sNativeErrorInfo), False)
		End Try
	End Function
	''' <summary>
	''' Delta from d1: N(d1) for a call, and -N(-d1), equal to N(d1) - 1, for a put. Example: d1
	''' 0.2475 gives about 0.598 for a call and -0.402 for a put. Returns False when d1 cannot be
	''' computed.
	''' </summary>
	Public Function OptionCalculateDelta(ByVal bCall As Boolean, _
			ByVal fStockPrice As Single, _
			ByVal fStrikePrice As Single, _
			ByVal fInterestRate As Single, _
			ByVal fVolatility As Double, _
			ByVal nNumDaysToExp As Integer, _
			ByRef dDelta As Double) As Boolean

		Dim sNativeErrorInfo As String = String.Empty
		Try
			Dim d1 As Double

			If Not OptionCalculateParameterD1(bCall, fStockPrice, fStrikePrice, fInterestRate, fVolatility, nNumDaysToExp, d1) Then
				Return False
			End If

			If bCall Then
				dDelta = NormDist(d1)
			Else
				dDelta = -NormDist(-d1)
			End If

			Return True
		Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeErrorInfo)
			Call LogError(ex, Err.Number, Err.Description, (ex.StackTrace & (vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf) & sNativeErrorInfo), False)
		End Try
	End Function

	''' <summary>
	''' Date overload of vega on whole calendar days.
	''' </summary>
	Public Function OptionCalculateVega(ByVal bCall As Boolean, _
			ByVal fStockPrice As Single, _
			ByVal fStrikePrice As Single, _
			ByVal fInterestRate As Single, _
			ByVal fVolatility As Double, _
			ByVal dExpirationDate As Date, _
			ByVal dStartDate As Date, _
			ByRef fVega As Single) As Boolean
		Dim sNativeErrorInfo As String = String.Empty
		Try
			Dim nDaystoExp As Integer = CInt(dExpirationDate.Date.Subtract(dStartDate.Date()).TotalDays)
			Return OptionCalculateVega(bCall, fStockPrice, fStrikePrice, fInterestRate, fVolatility, nDaystoExp, fVega)
		Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeErrorInfo)
			Call LogError(ex, Err.Number, Err.Description, (ex.StackTrace & (vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf) & sNativeErrorInfo), False)
		End Try
	End Function

	''' <summary>
	''' Vega is stock x sqrt(T) x the normal density of d1, per 1.00 change in volatility; no
	''' rescaling to a percentage point is applied. Example: stock 100, T 0.5 and d1 0.2475 give a
	''' density of about 0.387 and vega about 27.4.
	''' </summary>
	Public Function OptionCalculateVega(ByVal bCall As Boolean, _
			ByVal fStockPrice As Single, _
			ByVal fStrikePrice As Single, _
			ByVal fInterestRate As Single, _
			ByVal fVolatility As Double, _
			ByVal nNumDaysToExp As Integer, _
			ByRef fVega As Single) As Boolean
		Dim sNativeErrorInfo As String = String.Empty
		Try
			Dim fTime As Double
			Dim d1 As Double

			fTime = nNumDaysToExp / 360 ' Expressed in years

			If Not OptionCalculateParameterD1(bCall, fStockPrice, fStrikePrice, fInterestRate, fVolatility, nNumDaysToExp, d1) Then Return False
			fVega = CSng(fStockPrice * Math.Sqrt(fTime) * Math.Exp(-0.5 * d1 * d1) * ONEOVERTWOPI)
			Return True
		Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeErrorInfo)
			Call LogError(ex, Err.Number, Err.Description, (ex.StackTrace & (vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf) & sNativeErrorInfo), False)
		End Try
	End Function

	''' <summary>
	''' Date overload of theta on whole calendar days.
	''' </summary>
	Public Function OptionCalculateTheta(ByVal bCall As Boolean, _
			ByVal fStockPrice As Single, _
			ByVal fStrikePrice As Single, _
			ByVal fInterestRate As Single, _
			ByVal fVolatility As Double, _
			ByVal dExpirationDate As Date, _
			ByVal dStartDate As Date, _
			ByRef fTheta As Single) As Boolean
		Dim sNativeErrorInfo As String = String.Empty
		Try
			Dim nDaystoExp As Integer = CInt(dExpirationDate.Date.Subtract(dStartDate.Date()).TotalDays)
			Return OptionCalculateTheta(bCall, fStockPrice, fStrikePrice, fInterestRate, fVolatility, nDaystoExp, fTheta)
		Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeErrorInfo)
			Call LogError(ex, Err.Number, Err.Description, (ex.StackTrace & (vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf) & sNativeErrorInfo), False)
		End Try
	End Function

	''' <summary>
	''' Computes yearly theta from the Black-Scholes formula, then divides by 360 for a per-day
	''' figure. The put adds the interest term with N(-d2), where the call subtracts it with N(d2).
	''' Example: stock 100, strike 100, rate 0.05, volatility 0.2 and T 0.5 give a call theta of
	''' about -8.1 per year, or -0.0225 per day.
	''' </summary>
	Public Function OptionCalculateTheta(ByVal bCall As Boolean, _
			ByVal fStockPrice As Single, _
			ByVal fStrikePrice As Single, _
			ByVal fInterestRate As Single, _
			ByVal fVolatility As Double, _
			ByVal nNumDaysToExp As Integer, _
			ByRef fTheta As Single) As Boolean
		Dim sNativeErrorInfo As String = String.Empty
		Try
			Dim fTime As Double
			Dim d2 As Double
			Dim d1 As Double

			fTime = nNumDaysToExp / 360 ' Expressed in years
			If Not OptionCalculateParameterD1(bCall, fStockPrice, fStrikePrice, fInterestRate, fVolatility, nNumDaysToExp, d1) Then
				Return False
			End If
			d2 = d1 - fVolatility * Math.Sqrt(fTime)

			If bCall Then
				fTheta = CSng(-0.5 * fStockPrice * fVolatility * Math.Exp(-0.5 * d1 * d1) * ONEOVERTWOPI / Math.Sqrt(fTime) _
							   - fInterestRate * fStrikePrice * Math.Exp(-fInterestRate * fTime) * NormDist(d2))
			Else
				fTheta = CSng(-0.5 * fStockPrice * fVolatility * Math.Exp(-0.5 * d1 * d1) * ONEOVERTWOPI / Math.Sqrt(fTime) _
							   + fInterestRate * fStrikePrice * Math.Exp(-fInterestRate * fTime) * NormDist(-d2))
			End If
			fTheta = fTheta / 360
			Return True
		Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeErrorInfo)
			Call LogError(ex, Err.Number, Err.Description, (ex.StackTrace & (vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf) & sNativeErrorInfo), False)
		End Try
	End Function

	''' <summary>
	''' Date overload using TimeSpan.Days on date-only values, the same whole-day count the other
	''' overloads use.
	''' </summary>
	Public Function OptionCalculateDeltaGammaTheta(ByVal bCall As Boolean, _
		ByVal fStockPrice As Single, _
		ByVal fStrikePrice As Single, _
		ByVal fInterestRate As Single, _
		ByVal fVolatility As Double, _
		ByVal dStartDate As Date, _
		ByVal dEndDate As Date, _
		ByRef fDelta As Single, _
		ByRef fGamma As Single, _
		ByRef fTheta As Single) As Boolean
		Dim sNativeErrorInfo As String = String.Empty
		Try
			Dim nDaystoExp As Integer = (dEndDate.Date - dStartDate.Date).Days
			Return OptionCalculateDeltaGammaTheta(bCall, fStockPrice, fStrikePrice, fInterestRate, fVolatility, nDaystoExp, fDelta, fGamma, fTheta)
		Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeErrorInfo)
			Call LogError(ex, Err.Number, Err.Description, (ex.StackTrace & (vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf) & sNativeErrorInfo), False)
		End Try
	End Function

	''' <summary>
	''' Delta, gamma and theta from one d1. Delta and theta use the same formulas as
	''' OptionCalculateDelta and OptionCalculateTheta; gamma is the density of d1 over stock x
	''' volatility x sqrt(T). Time is held as a Single here. Example: stock 100, volatility 0.2, T
	''' 0.5 and d1 0.2475 give gamma about 0.0274. Returns False, with the outputs untouched, when
	''' d1 cannot be computed.
	''' </summary>
	Public Function OptionCalculateDeltaGammaTheta(ByVal bCall As Boolean, _
		ByVal fStockPrice As Single, _
		ByVal fStrikePrice As Single, _
		ByVal fInterestRate As Single, _
		ByVal fVolatility As Double, _
		ByVal nNumDaysToExp As Integer, _
		ByRef fDelta As Single, _
		ByRef fGamma As Single, _
		ByRef fTheta As Single) As Boolean
		Dim sNativeErrorInfo As String = String.Empty
		Try
			Dim d1 As Double
			Dim d2 As Double
			Dim fTime As Single

			fTime = CSng(nNumDaysToExp / 360)
			If Not OptionCalculateParameterD1(bCall, fStockPrice, fStrikePrice, fInterestRate, fVolatility, nNumDaysToExp, d1) Then
				Return False
			End If
			d2 = d1 - fVolatility * Math.Sqrt(fTime)

			If bCall Then
				fDelta = CSng(NormDist(d1))
				fTheta = CSng(-0.5 * fStockPrice * fVolatility * Math.Exp(-0.5 * d1 * d1) * ONEOVERTWOPI / Math.Sqrt(fTime) _
							   - fInterestRate * fStrikePrice * Math.Exp(-fInterestRate * fTime) * NormDist(d2))
			Else
				fDelta = CSng(-NormDist(-d1))
				fTheta = CSng(-0.5 * fStockPrice * fVolatility * Math.Exp(-0.5 * d1 * d1) * ONEOVERTWOPI / Math.Sqrt(fTime) _
							   + fInterestRate * fStrikePrice * Math.Exp(-fInterestRate * fTime) * NormDist(-d2))
			End If

			fGamma = CSng(Math.Exp(-0.5 * d1 * d1) / (fStockPrice * fVolatility * SQRT2Pi * Math.Sqrt(fTime)))
			fTheta = fTheta / 360
			Return True
		Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeErrorInfo)
			Call LogError(ex, Err.Number, Err.Description, (ex.StackTrace & (vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf) & sNativeErrorInfo), False)
		End Try
	End Function


	''' <summary>
	''' Gamma with its own checks instead of OptionCalculateParameterD1: a non-positive stock or a
	''' negative day count returns False. d1 is computed inline with the same formula.
	''' </summary>
	Public Function OptionCalculateGamma(ByVal bCall As Boolean, _
		ByVal fStockPrice As Single, _
		ByVal fStrikePrice As Single, _
		ByVal fInterestRate As Single, _
		ByVal fVol As Double, _
		ByVal nNumDaysToExp As Integer, _
		ByRef fGamma As Single) As Boolean

		Dim sNativeErrorInfo As String = String.Empty
		Try
			Dim fTime As Single
			Dim d1 As Double

			If fStockPrice <= 0 Then
				Return False
			End If

			fTime = CSng(nNumDaysToExp / 360) ' Expressed in years
			If fTime < 0 Then
				Return False
			End If

			d1 = (Math.Log(fStockPrice / fStrikePrice) + (fInterestRate + 0.5 * fVol * fVol) * fTime) / (fVol * Math.Sqrt(fTime))
			fGamma = CSng(Math.Exp(-0.5 * d1 * d1) / (fStockPrice * fVol * SQRT2Pi * Math.Sqrt(fTime)))
			Return True

		Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeErrorInfo)
			Call LogError(ex, Err.Number, Err.Description, (ex.StackTrace & (vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf) & sNativeErrorInfo), False)
		End Try
	End Function

	''' <summary>
	''' Date overload of gamma on whole calendar days.
	''' </summary>
	Public Function OptionCalculateGamma(ByVal bCall As Boolean, _
		ByVal fStockPrice As Single, _
		ByVal fStrikePrice As Single, _
		ByVal fInterestRate As Single, _
		ByVal fVol As Double, _
		ByVal dExpDate As Date, _
		ByVal dStartDate As Date,
		ByRef fGamma As Single) As Boolean
		Dim sNativeErrorInfo As String = String.Empty
		Try
			Dim nNumDaysToExp As Integer = CInt((dExpDate.Date - dStartDate.Date).TotalDays)
			Return OptionCalculateGamma(bCall, fStockPrice, fStrikePrice, fInterestRate, fVol, nNumDaysToExp, fGamma)
		Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeErrorInfo)
			Call LogError(ex, Err.Number, Err.Description, (ex.StackTrace & (vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf) & sNativeErrorInfo), False)
		End Try
	End Function


#Region "Private Members"

	''' <summary>
	''' Builds a "Mon yy" label from masMonths and the year string minus its first two characters;
	''' month 3 gives "Mar" followed by the year's last two digits.
	''' </summary>
	Public Function GetOptionExpDateInMonthYear(ByVal dExpDate As Date) As String
		Dim sNativeErrorInfo As String = String.Empty
		Try
			Dim s As String = ""
			s = masMonths(dExpDate.Month - 1) & " " & dExpDate.Year.ToString.Substring(2)

			Return s
		Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeErrorInfo)
			Call LogError(ex, Err.Number, Err.Description, (ex.StackTrace & (vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf) & sNativeErrorInfo), False)
		End Try
	End Function

	''' <summary>
	''' Estimates volatility from a fitted surface. Beyond 360 days the average fIVAvg is returned
	''' as is. Otherwise z is the log of stock over strike divided by sqrt(T), sign-flipped for
	''' puts, and the surface is A z² + B z + C + D T + E z T. The result is capped at 1.5 x C, any
	''' non-positive value is then raised to 0.01, and it is finally blended with the average in
	''' proportion to T. Example: at the money (z 0), 90 days (T 0.25), C 0.3, D 0.04 and average
	''' 0.25 give 0.31 from the surface, blended to 0.295.
	''' </summary>
	Public Function ImpliedVolatility(ByVal bCall As Boolean, _
			ByVal fStrikePrice As Single, _
			ByVal nNumDaysToExp As Integer, _
			ByVal fStockPrice As Single, _
			ByVal fIVA As Single, _
			ByVal fIVB As Single, _
			ByVal fIVC As Single, _
			ByVal fIVD As Single, _
			ByVal fIVE As Single, _
			ByVal fIVAvg As Single) As Single
		Dim sNativeErrorInfo As String = String.Empty
		Try
			If nNumDaysToExp > 360 Then
				Return fIVAvg
			End If

			Dim fTime As Single
			Dim fIV As Double
			Dim z As Double

			fTime = CSng(nNumDaysToExp / 360)
			z = Math.Log(fStockPrice / fStrikePrice)
			z = z / Math.Sqrt(fTime)
			If Not bCall Then z = -1 * z

			fIV = fIVA * z * z
			fIV += fIVB * z
			fIV += fIVC
			fIV += fIVD * fTime
			fIV += fIVE * z * fTime

			If fIV > 1.5 * fIVC Then
				fIV = 1.5 * fIVC
			End If
			If fIV <= 0 Then
				fIV = 0.01
			End If

			' T near one year leans on the average, and short expiries lean on the surface value.
			Dim fIVT As Double = fTime * fIVAvg
			fIVT += (1 - fTime) * fIV
			Return CSng(fIVT)
		Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeErrorInfo)
			Call LogError(ex, Err.Number, Err.Description, (ex.StackTrace & (vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf) & sNativeErrorInfo), False)
		End Try
	End Function


	''' <summary>
	''' Standard normal cumulative distribution from a polynomial in k = 1 / (1 + dNumer x |x|),
	''' times the normal density; dDenom matches ONEOVERTWOPI. For x &gt;= 0 the result is 1 minus
	''' that tail. For negative x the tail itself is returned, using N(-x) = 1 - N(x). At x = 0, k
	''' is 1, the five coefficients sum to about 1.2533, and the result is about 0.5.
	''' </summary>
	Private Function NormDist(ByVal dValue As Double) As Double
		'Black-Scholes Function
		Dim dK As Double
		Dim a1 As Double = 0.31938153
		Dim a2 As Double = -0.356563782
		Dim a3 As Double = 1.781477937
		Dim a4 As Double = -1.821255978
		Dim a5 As Double = 1.3302744290000001
		Dim dNumer As Double = 0.2316419
		Dim dDenom As Double = 0.39894228

		Dim dNormalDist As Double

		If dValue >= 0 Then
			dK = 1 / (1 + dNumer * dValue)
			dNormalDist = 1 - dDenom * Math.Exp(-dValue * dValue / 2) _
						* dK * (dK * (dK * (dK * (dK * a5 + a4) + a3) + a2) + a1)
		Else
			dK = 1 / (1 - dNumer * dValue)
			dNormalDist = dDenom * Math.Exp(-dValue * dValue / 2) _
						* dK * (dK * (dK * (dK * (dK * a5 + a4) + a3) + a2) + a1)
		End If
		Return dNormalDist
	End Function
#End Region

	''' <summary>
	''' Derives trade-plan settings from an existing option: expiries out, whether it is in the
	''' money, its strike offset from the money, and whether it is weekly. The expiry group comes
	''' from the live chain when the option is from a real chain and that chain has its expiry.
	''' Otherwise it comes from the historical chain, which is generated from record nRec with 10
	''' strikes each side, then loaded and sorted, when none exists yet. Returns True only when a
	''' contract at exactly the option's strike is found in that expiry's group.
	''' </summary>
	Public Function GetGenericTradePlanSettings(ByVal oOption As IOption, _
		  ByVal oDP As CNSDPBase, _
		  ByVal nRec As Integer, _
			  ByRef bITM As Boolean, _
			  ByRef nNumMonthOut As Integer, _
			  ByRef nITM As Integer, _
			  ByRef bUseWeeklyOptions As Boolean) As Boolean

		Dim nContract As Integer
		Dim oContracts As IOptionContract()
		Dim bLoadHistData As Boolean
		Dim oHistCallList As SortedList(Of Date, IOption())
		Dim oHistPutList As SortedList(Of Date, IOption())
		Dim sNativeErrorInfo As String = String.Empty
		Try
			If oDP Is Nothing OrElse oDP.NumRec = 0 OrElse oOption Is Nothing Then
				Return False
			End If

			With oOption
				Dim oChainGroup As SortedList(Of Date, IOptionContract())
				If .IsFromRealChain Then
					oChainGroup = oDP.OptionData.GetSortedChainGroupedByDate(.Call)
					If Not oChainGroup Is Nothing AndAlso oChainGroup.ContainsKey(.ExpirationDate) Then
						' bLoadHistData is Boolean, so 0 and 1 become False and True; True means
						' the live chain lacks this expiry and the historical chain is tried
						' below.
						bLoadHistData = 0
					Else
						bLoadHistData = 1
					End If

				End If
				If Not .IsFromRealChain OrElse Not bLoadHistData = 0 Then
					'no active chains - need to test strikes for created contract
					oChainGroup = oDP.OptionData.GetSortedHistChainGroupedByDate(.Call)
					If oChainGroup Is Nothing Then
						' The freshly built lists are loaded and sorted before the grouped
						' historical chain is fetched again, since the first fetch found none.
						BuildHistoricalOptionChain(oDP, nRec, 10, 10, oHistCallList, oHistPutList)
						oDP.OptionData.LoadHistChain(oHistCallList, oHistPutList)
						oDP.OptionData.SortHistorical()
						oChainGroup = oDP.OptionData.GetSortedHistChainGroupedByDate(.Call)
					End If
				End If

				If oChainGroup Is Nothing Then
					Return False
				Else
					If Not oChainGroup.ContainsKey(.ExpirationDate) Then Return False
					oContracts = oChainGroup(.ExpirationDate)
				End If

				If oContracts Is Nothing Then Return False 'no chain
				For nContract = 0 To oContracts.Length - 1
					' Strikes are compared as exact Single values.
					If oContracts(nContract).Contract.StrikePrice = oOption.StrikePrice Then
						Dim dCurrentDate As Date, nCurDateRec As Integer
						If .IsFromRealChain AndAlso Not oDP.OptionData Is Nothing AndAlso Not oDP.OptionData.GetSortedChainGroupedByDate(.Call) Is Nothing Then
							' For live chains, months out is the expiry's position in the sorted
							' group, 0 for the nearest.
							nNumMonthOut = oDP.OptionData.GetSortedChainGroupedByDate(.Call).IndexOfKey(.ExpirationDate)
						Else
							' For historical chains it is the expiry's position minus that of the
							' current month's third Saturday; IndexOfKey gives -1 for a missing
							' key.
							dCurrentDate = MakeMonthThirdSaturday(oDP.Date(nRec))
							nCurDateRec = oDP.OptionData.GetSortedHistChainGroupedByDate(.Call).IndexOfKey(dCurrentDate)
							nNumMonthOut = oDP.OptionData.GetSortedHistChainGroupedByDate(.Call).IndexOfKey(.ExpirationDate) - nCurDateRec
						End If

						If .Call Then
							' In the money means a strike at or below the close for a call, and at
							' or above it for a put; a strike equal to the close counts as in the
							' money for both.
							bITM = (.StrikePrice <= oDP.Close(nRec))
						Else
							bITM = (.StrikePrice >= oDP.Close(nRec))
						End If
						nITM = GetITMOffset(bITM, oContracts, nContract, oContracts(nContract).Contract, oDP, nRec)
						bUseWeeklyOptions = oContracts(nContract).Contract.IsWeekly
						Return True
					End If
				Next
			End With
			Return False
		Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeErrorInfo)
			Call LogError(ex, Err.Number, Err.Description, (ex.StackTrace & (vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf) & sNativeErrorInfo), False)
		End Try
	End Function

	''' <summary>
	''' Counts how many neighbouring contracts stay on the same side of the close, moving from
	''' nCurContract toward the close; higher indexes are treated as higher strikes. An in-the-money
	''' call or out-of-the-money put walks up while strikes are at or below the close. An
	''' in-the-money put or out-of-the-money call walks down while strikes are at or above it. The
	''' walk stops at the first strike past the close. Example: close 50 and strikes 40, 42.5, 45,
	''' 47.5, 50, 52.5 with an in-the-money call at 42.5 count 45, 47.5 and 50, giving 3.
	''' </summary>
	Public Function GetITMOffset(ByVal bITM As Boolean,
			ByVal oContracts() As IOptionContract,
			ByVal nCurContract As Integer,
			ByVal oOption As IOption,
			ByVal oDp As CNSDPBase, ByVal nRec As Integer) As Integer
		Dim nContract, nITM As Integer
		Dim oContractTested As IOptionContract
		Dim sNativeErrorInfo As String = String.Empty
		Try
			If bITM Then
				If oOption.Call Then
					For nContract = nCurContract + 1 To oContracts.Length - 1
						oContractTested = oContracts(nContract)
						If Not oContractTested.Contract.StrikePrice <= oDp.Close(nRec) Then
							Exit For
						Else
							nITM += 1
						End If
					Next
				Else
					For nContract = nCurContract - 1 To 0 Step -1
						oContractTested = oContracts(nContract)
						If Not oContractTested.Contract.StrikePrice >= oDp.Close(nRec) Then
							Exit For
						Else
							nITM += 1
						End If
					Next

				End If

			Else
				If Not oOption.Call Then
					For nContract = nCurContract + 1 To oContracts.Length - 1
						oContractTested = oContracts(nContract)
						If Not oContractTested.Contract.StrikePrice <= oDp.Close(nRec) Then
							Exit For
						Else
							nITM += 1
						End If
					Next
				Else

					For nContract = nCurContract - 1 To 0 Step -1
						oContractTested = oContracts(nContract)
						If Not oContractTested.Contract.StrikePrice >= oDp.Close(nRec) Then
							Exit For
						Else
							nITM += 1
						End If
					Next
				End If

			End If
			Return nITM
		Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeErrorInfo)
			Call LogError(ex, Err.Number, Err.Description, (ex.StackTrace & (vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf) & sNativeErrorInfo), False)
		End Try
	End Function
	''' <summary>
	''' Holds a contract together with open, high, low and close arrays; in a new value each array
	''' is Nothing until assigned.
	''' </summary>
	Public Structure tOptionData
		Dim oContract As IOption
		Dim Close() As Single
		Dim Open() As Single
		Dim High() As Single
		Dim Low() As Single

	End Structure


End Module
