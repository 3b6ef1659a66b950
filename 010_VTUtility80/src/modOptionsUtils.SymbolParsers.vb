' Parses two option symbol formats into a call/put flag, an underlying, an expiration date and a
' strike. Each parser checks the symbol's layout, the date fields and the strike text before
' writing any ByRef output, and returns False as soon as a check fails.
Imports VTBase80

Partial Public Module modOptionsUtils

	''' <summary>
	''' Reads an OSI symbol (BuildOptionSymbolOSI): root padded to 6, YYMMDD, C or P, then the
	''' strike times 1000 in 8 digits, e.g. "MSFT  050101C00025000". False when it is not one.
	''' </summary>
	Public Function ParseOptionSymbolOSI(ByVal sSymbol As String, _
			ByRef bCall As Boolean, _
			ByRef sUnderlyingSymbol As String, _
			ByRef dExpirationDate As Date, _
			ByRef fStrikePrice As Single) As Boolean
		Dim nYear As Integer
		Dim nMonth As Integer
		Dim nDay As Integer
		Dim nStrike As Integer
		Dim sType As String

		' The OSI layout is fixed: root in characters 0-5, YYMMDD in 6-11, C or P at 12, strike in
		' 13-20.
		If sSymbol Is Nothing OrElse sSymbol.Length <> 21 Then Return False
		sType = sSymbol.Substring(12, 1).ToUpper
		If sType <> "C" AndAlso sType <> "P" Then Return False
		If Not Integer.TryParse(sSymbol.Substring(6, 2), nYear) OrElse Not Integer.TryParse(sSymbol.Substring(8, 2), nMonth) _
				OrElse Not Integer.TryParse(sSymbol.Substring(10, 2), nDay) OrElse Not Integer.TryParse(sSymbol.Substring(13, 8), nStrike) Then
			Return False
		End If
		' Checking the day against the month's length keeps New Date from throwing: 30 Feb fails
		' here. The year is 2000 + YY, so 05 gives 2005.
		If nMonth < 1 OrElse nMonth > 12 OrElse nDay < 1 OrElse nDay > Date.DaysInMonth(2000 + nYear, nMonth) Then Return False

		sUnderlyingSymbol = sSymbol.Substring(0, 6).Trim
		dExpirationDate = New Date(2000 + nYear, nMonth, nDay)
		bCall = (sType = "C")
		' The strike is stored in thousandths: 00025000 gives 25.
		fStrikePrice = CSng(nStrike / 1000.0)
		' A root of only spaces trims to empty and gives False, though the outputs are already
		' written.
		Return sUnderlyingSymbol.Length > 0
	End Function

	''' <summary>
	''' Reads a Dalriza symbol (BuildOptionSymbolDalriza): UNDERLYING/MMDDYY, C or P, then the
	''' strike, e.g. "IBM/011915C47.5". False when it is not one.
	''' </summary>
	Public Function ParseOptionSymbolDalriza(ByVal sSymbol As String, _
			ByRef bCall As Boolean, _
			ByRef sUnderlyingSymbol As String, _
			ByRef dExpirationDate As Date, _
			ByRef fStrikePrice As Single) As Boolean
		Dim nSlash As Integer
		Dim sRest As String
		Dim nYear As Integer
		Dim nMonth As Integer
		Dim nDay As Integer
		Dim sType As String
		Dim fStrike As Single

		If sSymbol Is Nothing Then Return False
		' The last slash splits the symbol, so an underlying that holds a slash stays whole. A
		' value of 0 or below rejects a missing slash or an empty underlying.
		nSlash = sSymbol.LastIndexOf("/"c)
		If nSlash <= 0 Then Return False
		sRest = sSymbol.Substring(nSlash + 1)
		If sRest.Length < 8 Then Return False
		sType = sRest.Substring(6, 1).ToUpper
		If sType <> "C" AndAlso sType <> "P" Then Return False
		If Not Integer.TryParse(sRest.Substring(0, 2), nMonth) OrElse Not Integer.TryParse(sRest.Substring(2, 2), nDay) _
				OrElse Not Integer.TryParse(sRest.Substring(4, 2), nYear) Then
			Return False
		End If
		' The invariant culture reads "47.5" with a dot in any locale. "011915C47.5" gives 19 Jan
		' 2015, a call, strike 47.5.
		If Not Single.TryParse(sRest.Substring(7), Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, fStrike) Then Return False
		If nMonth < 1 OrElse nMonth > 12 OrElse nDay < 1 OrElse nDay > Date.DaysInMonth(2000 + nYear, nMonth) Then Return False

		sUnderlyingSymbol = sSymbol.Substring(0, nSlash)
		dExpirationDate = New Date(2000 + nYear, nMonth, nDay)
		bCall = (sType = "C")
		fStrikePrice = fStrike
		Return True
	End Function

End Module
