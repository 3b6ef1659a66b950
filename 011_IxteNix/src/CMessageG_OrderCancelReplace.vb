' Models a FIX order cancel/replace request on top of CMessage. It is either built from individual
' order values for sending, or wrapped around an existing raw message string. Building reuses the
' new-order body from CMessageD_OrderSingle.CreateMsg and appends the original order's client id,
' so both message kinds share one field layout. Every reader property pulls its field through the
' base GetField and converts it on each call, with nothing cached. The overridden flags return
' constants: the type letter, a display name, and True for resend storage, possible-duplicate
' reprocessing, main-account logging and OATS logging. Each member wraps its body in the same
' filtered Try block; a caught exception is logged through LogError and the member then ends
' without a Return, so the caller receives the type's default value.
Option Strict On
Option Explicit On

Imports System.Runtime.InteropServices
Imports VTTradePlanEngine80
Imports Microsoft.VisualBasic
Imports VTBase80
Imports VTBrokerageUtility80.modFIXConstants
Imports VTUtility80.modUtility
Imports VTUtility80.modTimeStamps

Public Class CMessageG_OrderCancelReplace : Inherits CMessage

	''' <summary>
	''' A replace to send; the body is the one CreateMsg makes of the same values.
	''' </summary>
	Public Sub New(ByVal nSendToType As enuSendTo, ByVal sSendTo As String, ByVal sCustomerAccount As String, ByVal sOrderID As String, ByVal sOrderIDToCancel As String,
			ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal sSecurityType As String,
			ByVal dOptFutExpirationDate As Date, ByVal bOptCall As Boolean, ByVal dOptStrikePrice As Double, ByVal nOrderQuantity As Integer,
			ByVal sOrderDirection As String, ByVal sOrderType As Char, ByVal sTIF As Char, ByVal dGoodTillDate As Date,
			ByVal dLimitPrice As Double, ByVal dStopPrice As Double, ByVal sOrderRoute As String,
			ByVal sExecInstructions As String, ByVal bHidden As Boolean, ByVal dUTCTransactionTime As Date)
		' CreateMsg runs while the arguments for the base constructor are evaluated, so the full
		' body string exists before any base initialisation. If CreateMsg catches and logs a
		' failure, it returns Nothing and that is what the base receives.
		MyBase.New(nSendToType, sSendTo, CreateMsg(sCustomerAccount, sOrderID, sOrderIDToCancel, sSymbol, sCountry, sExchange, sSecurityType,
			dOptFutExpirationDate, bOptCall, dOptStrikePrice, nOrderQuantity, sOrderDirection, sOrderType, sTIF, dGoodTillDate,
			dLimitPrice, dStopPrice, sOrderRoute, sExecInstructions, bHidden, dUTCTransactionTime))
	End Sub

	''' <summary>
	''' Wraps an already formatted message string instead of building one. bReceived is passed
	''' straight to the base. Every reader below then takes its values from this string.
	''' </summary>
	Friend Sub New(ByVal sMessage As String, ByVal bReceived As Boolean)
		MyBase.New(sMessage, bReceived)
	End Sub

	''' <summary>
	''' AKA Replace
	''' </summary>
	Public Overrides ReadOnly Property MsgType() As String
		Get
			Dim sStackTrace As String = String.Empty

			Try

				' G is the FIX MsgType value for an order cancel/replace request, and it is also
				' the first segment of UniquePossibleDupeKey.
				Return "G"

			Catch exAny As Exception When FilterNativeException(IntPtr.Zero, sStackTrace)
				'/* logs exception with native exception info and stack */
				LogError(exAny, Err.Number, Err.Description, exAny.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sStackTrace, False)
			End Try

		End Get
	End Property

	Public Overrides ReadOnly Property Name() As String
		Get
			Dim sStackTrace As String = String.Empty

			Try

				Return "G-OrderCancelReplace"

			Catch exAny As Exception When FilterNativeException(IntPtr.Zero, sStackTrace)
				'/* logs exception with native exception info and stack */
				LogError(exAny, Err.Number, Err.Description, exAny.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sStackTrace, False)
			End Try

		End Get
	End Property

	Public Overrides ReadOnly Property StoreForResend() As Boolean
		Get
			Dim sStackTrace As String = String.Empty

			Try

				' True puts replaces among the messages the base keeps for resending.
				Return True

			Catch exAny As Exception When FilterNativeException(IntPtr.Zero, sStackTrace)
				'/* logs exception with native exception info and stack */
				LogError(exAny, Err.Number, Err.Description, exAny.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sStackTrace, False)
			End Try

		End Get
	End Property

	Public Overrides ReadOnly Property ReProcessPossibleDupes() As Boolean
		Get
			Dim sStackTrace As String = String.Empty

			Try

				'/* when the gateway gets a retransmission of a replace, need to respond to client */
				Return True

			Catch exAny As Exception When FilterNativeException(IntPtr.Zero, sStackTrace)
				'/* logs exception with native exception info and stack */
				LogError(exAny, Err.Number, Err.Description, exAny.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sStackTrace, False)
			End Try

		End Get
	End Property

	''' <summary>
	''' Identifies a possible-duplicate replace by both its new id and the id it replaces, so two
	''' replaces of the same order with different new ids get different keys.
	''' </summary>
	Public Overrides Function UniquePossibleDupeKey() As String
		Dim sStackTrace As String = String.Empty

		Try

			' For example, account ACC, symbol XYZ, new id 2 and original id 1 give
			' "G-ACC-XYZ-2-1". For options, Symbol may be the built option symbol rather than the
			' raw field.
			Return Me.MsgType & "-" & Me.Account & "-" & Me.Symbol & "-" & Me.OrderID & "-" & Me.OrderIDToCancel

		Catch exAny As Exception When FilterNativeException(IntPtr.Zero, sStackTrace)
			'/* logs exception with native exception info and stack */
			LogError(exAny, Err.Number, Err.Description, exAny.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sStackTrace, False)
		End Try

	End Function

	Public Overrides ReadOnly Property LogInMainAccountFile() As Boolean
		Get
			Dim sStackTrace As String = String.Empty

			Try

				'/* lots of inquiry on why this G's are not in main account log file or even confirm price log file */
				Return True

			Catch exAny As Exception When FilterNativeException(IntPtr.Zero, sStackTrace)
				'/* logs exception with native exception info and stack */
				LogError(exAny, Err.Number, Err.Description, exAny.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sStackTrace, False)
			End Try

		End Get
	End Property

	Public Overrides ReadOnly Property LogForOATS() As Boolean
		Get
			Dim sStackTrace As String = String.Empty

			Try

				Return True

			Catch exAny As Exception When FilterNativeException(IntPtr.Zero, sStackTrace)
				'/* logs exception with native exception info and stack */
				LogError(exAny, Err.Number, Err.Description, exAny.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sStackTrace, False)
			End Try

		End Get
	End Property

	''' <summary>
	''' Produces the log form: the account field, the original order id field and the
	''' ToStringConfirm summary, all passed through ToStringBase. Side and order type are mapped
	''' again inside ToStringConfirm.
	''' </summary>
	Public Overrides Function ToString() As String
		Dim sStackTrace As String = String.Empty

		Try

			Dim sOrderDirection As String = "???"
			Dim sOrderType As String
			'-----
			Select Case GetField("54")

				Case "2"
					sOrderDirection = "SELL"
				Case "5"
					sOrderDirection = "SHORT"
				Case "1"
					' A buy whose position effect field is C is shown as COVER; any other position
					' effect value leaves it as BUY.
					If GetField("77") <> "C" Then
						sOrderDirection = "BUY"
					Else
						sOrderDirection = "COVER"
					End If

			End Select
			'-----
			Select Case GetField("40")
				Case "1" : sOrderType = "Market"
				Case "2" : sOrderType = "Limit"
				Case "3" : sOrderType = "Stop"
				Case "4" : sOrderType = "Stop Limit"
				Case "5" : sOrderType = "Market on Close"
				Case "B" : sOrderType = "Limit on Close"
				Case Else : sOrderType = "unknown (" & GetField("40") & ")"
			End Select
			'-----
			Return ToStringBase("Account: " & GetField("1") & ", OrigOrderID: " & GetField("41") & ": " & Me.ToStringConfirm())

		Catch exAny As Exception When FilterNativeException(IntPtr.Zero, sStackTrace)
			'/* logs exception with native exception info and stack */
			LogError(exAny, Err.Number, Err.Description, exAny.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sStackTrace, False)
		End Try

	End Function

	''' <summary>
	''' The viewer text is the confirm summary; verbose mode appends a new line followed by the new
	''' order id.
	''' </summary>
	Public Overrides Function ToStringFixViewer(ByVal bVerbose As Boolean) As String
		Dim sStackTrace As String = String.Empty

		Try

			Return ToStringBase(Me.ToStringConfirm & TIIf(bVerbose, vbNewLine & OrderID, ""))

		Catch exAny As Exception When FilterNativeException(IntPtr.Zero, sStackTrace)
			'/* logs exception with native exception info and stack */
			LogError(exAny, Err.Number, Err.Description, exAny.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sStackTrace, False)
		End Try

	End Function

	''' <summary>
	''' Get contents of confirmation message
	''' </summary>
	Public Function ToStringConfirm() As String
		Dim sStackTrace As String = String.Empty

		Try

			' Maps the side code to a word. Codes not listed, for example 6, leave the placeholder
			' "???".
			Dim ordDirection As String = "???"
			Select Case GetField("54")

				Case "2"
					ordDirection = "SELL"
				Case "5"
					ordDirection = "SHORT"
				Case "1"
					If GetField("77") <> "C" Then
						ordDirection = "BUY"
					Else
						ordDirection = "COVER"
					End If

			End Select
			'-----
			Dim sOrderType As String
			' Prices are added only for the order types that carry them, and LimitPrice and
			' StopPrice return 0 for any other type. An unlisted type code is echoed in the text,
			' so type X gives "unknown (X)".
			Select Case GetField("40")
				Case "1" : sOrderType = "Market"
				' Format with "c" uses the current culture's currency format, so 10.5 under en-US
				' becomes "$10.50".
				Case "2" : sOrderType = "Limit at " & Format(LimitPrice, "c")
				Case "3" : sOrderType = "Stop at " & Format(StopPrice, "c")
				Case "4" : sOrderType = "Stop " & Format(StopPrice, "c") & " Limit " & Format(LimitPrice, "c")
				Case "5" : sOrderType = "Market on Close"
				Case "B" : sOrderType = "Limit on Close at " & Format(LimitPrice, "c")
				Case Else : sOrderType = "unknown (" & GetField("40") & ")"
			End Select
			'-----
			Dim sTIF As String
			' Maps the FIX TimeInForce codes 0 to 7 to short labels; any other code, including an
			' empty field, is echoed as "unknown (...)".
			Select Case GetField("59")
				Case "0" : sTIF = "DAY"
				Case "1" : sTIF = "GTC"
				Case "2" : sTIF = "At the Opening"
				Case "3" : sTIF = "IOC"
				Case "4" : sTIF = "FOK"
				Case "5" : sTIF = "GT Crossing"
				Case "6" : sTIF = "GT Date"
				Case "7" : sTIF = "At the Closing"
				Case Else : sTIF = "unknown (" & GetField("59") & ")"
			End Select
			'-----
			Dim sQuantityType As String
			' Only security type CS is counted in shares; every other type, including options, is
			' counted in contracts.
			If SecurityType = "CS" Then
				' The plural is used only above 1, so a quantity of 1 or 0 reads "share".
				sQuantityType = CStr(IIf(Quantity > 1, "shares", "share"))
			Else
				sQuantityType = CStr(IIf(Quantity > 1, "contracts", "contract"))
			End If

			' For side 1, position effect C, 200 shares of XYZ at limit 10.5, day order, the
			' result reads "COVER 200 shares of XYZ, Limit at $10.50 DAY" followed by the route.
			Return ordDirection & " " & Quantity & " " & sQuantityType & " of " & Me.Symbol & ", " & sOrderType & " " & sTIF & " " & Me.OrderRoute

		Catch exAny As Exception When FilterNativeException(IntPtr.Zero, sStackTrace)
			'/* logs exception with native exception info and stack */
			LogError(exAny, Err.Number, Err.Description, exAny.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sStackTrace, False)
		End Try

	End Function

#Region "Message Specific Reader Properties"
	'/* adds message-specific properties on top of what is already in CMessage class */

	Public ReadOnly Property OrderIDToCancel() As String
		Get
			Dim sStackTrace As String = String.Empty

			Try

				' Client id of the order that this replace targets. CreateMsg writes it as the
				' last field of the body.
				Return GetField(cFIXOrigClOrdID)


			Catch exAny As Exception When FilterNativeException(IntPtr.Zero, sStackTrace)
				'/* logs exception with native exception info and stack */
				LogError(exAny, Err.Number, Err.Description, exAny.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sStackTrace, False)
			End Try

		End Get
	End Property

	Public ReadOnly Property OrderID() As String
		Get
			Dim sStackTrace As String = String.Empty

			Try

				' New client id carried by this replace, as opposed to OrderIDToCancel.
				Return GetField(cFIXClOrdID)


			Catch exAny As Exception When FilterNativeException(IntPtr.Zero, sStackTrace)
				'/* logs exception with native exception info and stack */
				LogError(exAny, Err.Number, Err.Description, exAny.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sStackTrace, False)
			End Try

		End Get
	End Property

	Public ReadOnly Property Symbol() As String
		Get
			Dim sStackTrace As String = String.Empty

			Try
				Dim sSymbol As String = GetField(cFIXSymbol)
				' An option symbol field shorter than 21 characters is treated as a bare root and
				' expanded. A field of 21 or more characters, and any non-option symbol, is
				' returned unchanged.
				If SecurityType = "OPT" Then
					If sSymbol.Length < 21 Then
						' Builds the option symbol from call/put, root, expiry and strike. The
						' strike is narrowed to Single on the way, so a strike with more precision
						' than Single holds is rounded first.
						Return VTUtility80.modOptionsUtils.BuildOptionSymbolOSI(OptCall, sSymbol, OptFutExpiration, CSng(OptStrikePrice))
					End If
				End If
				Return sSymbol

			Catch exAny As Exception When FilterNativeException(IntPtr.Zero, sStackTrace)
				'/* logs exception with native exception info and stack */
				LogError(exAny, Err.Number, Err.Description, exAny.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sStackTrace, False)
			End Try

		End Get
	End Property

	Public ReadOnly Property SecurityType() As String
		Get
			Dim sStackTrace As String = String.Empty

			Try

				Return GetField(cFIXSecurityType)


			Catch exAny As Exception When FilterNativeException(IntPtr.Zero, sStackTrace)
				'/* logs exception with native exception info and stack */
				LogError(exAny, Err.Number, Err.Description, exAny.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sStackTrace, False)
			End Try

		End Get
	End Property

	Public ReadOnly Property Country() As String
		Get
			Dim sStackTrace As String = String.Empty

			Try

				' Custom tag read as a raw string with no conversion; Exchange below works the
				' same way with its own tag.
				Return GetField("9755")

			Catch exAny As Exception When FilterNativeException(IntPtr.Zero, sStackTrace)
				'/* logs exception with native exception info and stack */
				LogError(exAny, Err.Number, Err.Description, exAny.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sStackTrace, False)
			End Try

		End Get
	End Property

	Public ReadOnly Property Exchange() As String
		Get
			Dim sStackTrace As String = String.Empty

			Try

				Return GetField("9756")

			Catch exAny As Exception When FilterNativeException(IntPtr.Zero, sStackTrace)
				'/* logs exception with native exception info and stack */
				LogError(exAny, Err.Number, Err.Description, exAny.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sStackTrace, False)
			End Try

		End Get
	End Property

	Public ReadOnly Property Quantity() As Integer
		Get
			Dim sStackTrace As String = String.Empty

			Try

				' CInt on the raw field throws for an empty or non-numeric value, which sends
				' control into the filtered catch.
				Return CInt(GetField(cFIXOrderQty))


			Catch exAny As Exception When FilterNativeException(IntPtr.Zero, sStackTrace)
				'/* logs exception with native exception info and stack */
				LogError(exAny, Err.Number, Err.Description, exAny.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sStackTrace, False)
			End Try

		End Get
	End Property

	Public ReadOnly Property OrderType() As Char
		Get
			Dim sStackTrace As String = String.Empty

			Try

				' CChar keeps only the first character of the order type field.
				Return CChar(GetField(cFIXOrdType))


			Catch exAny As Exception When FilterNativeException(IntPtr.Zero, sStackTrace)
				'/* logs exception with native exception info and stack */
				LogError(exAny, Err.Number, Err.Description, exAny.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sStackTrace, False)
			End Try

		End Get
	End Property

	Public ReadOnly Property TIF() As Char
		Get
			Dim sStackTrace As String = String.Empty

			Try

				' Like OrderType, only the first character of the time-in-force field is returned.
				Return CChar(GetField(cFIXTimeInForce))


			Catch exAny As Exception When FilterNativeException(IntPtr.Zero, sStackTrace)
				'/* logs exception with native exception info and stack */
				LogError(exAny, Err.Number, Err.Description, exAny.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sStackTrace, False)
			End Try

		End Get
	End Property

	Public ReadOnly Property GoodTillDate() As Date
		Get
			Dim sStackTrace As String = String.Empty

			Try
				Dim sGTD As String = GetField(cFIXExpireDate)

				Dim dParsed As Date
				' Tries the FIX date form yyyyMMdd first, parsed with the invariant culture so the
				' result does not depend on machine settings.
				If Date.TryParseExact(sGTD, "yyyyMMdd", System.Globalization.CultureInfo.InvariantCulture, System.Globalization.DateTimeStyles.None, dParsed) Then
					Return dParsed
				ElseIf IsDate(sGTD) Then
					Return CDate(sGTD)
				Else
					' A field that neither parse accepts, including an empty one, yields this
					' fixed fallback date instead of an error.
					Return #1/1/1970#
				End If

			Catch exAny As Exception When FilterNativeException(IntPtr.Zero, sStackTrace)
				'/* logs exception with native exception info and stack */
				LogError(exAny, Err.Number, Err.Description, exAny.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sStackTrace, False)
			End Try

		End Get
	End Property

	Public ReadOnly Property LimitPrice() As Double
		Get
			Dim sStackTrace As String = String.Empty

			Try
				' A price is read only for limit, stop limit and limit-on-close types (2, 4, B).
				' Every other type returns 0, even if a price field is present.
				Select Case CStr(OrderType)
					Case "2", "4", "B"
						Return CDbl(GetField(cFIXPrice))
					Case Else
						Return 0
				End Select

			Catch exAny As Exception When FilterNativeException(IntPtr.Zero, sStackTrace)
				'/* logs exception with native exception info and stack */
				LogError(exAny, Err.Number, Err.Description, exAny.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sStackTrace, False)
			End Try

		End Get
	End Property

	Public ReadOnly Property StopPrice() As Double
		Get
			Dim sStackTrace As String = String.Empty

			Try
				' Stop limit (4) appears here and in LimitPrice, so such an order reports both
				' prices.
				Select Case CStr(OrderType)
					Case "3", "4"
						Return CDbl(GetField(cFIXStopPrice))
					Case Else
						Return 0
				End Select

			Catch exAny As Exception When FilterNativeException(IntPtr.Zero, sStackTrace)
				'/* logs exception with native exception info and stack */
				LogError(exAny, Err.Number, Err.Description, exAny.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sStackTrace, False)
			End Try

		End Get
	End Property

	Public ReadOnly Property OrderRoute() As String
		Get
			Dim sStackTrace As String = String.Empty

			Try

				Return GetField(cFIXExecBroker)


			Catch exAny As Exception When FilterNativeException(IntPtr.Zero, sStackTrace)
				'/* logs exception with native exception info and stack */
				LogError(exAny, Err.Number, Err.Description, exAny.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sStackTrace, False)
			End Try

		End Get
	End Property

	Public ReadOnly Property UTCTransactionTime() As String
		Get
			Dim sStackTrace As String = String.Empty

			Try

				' Returned as the raw field string, although the public constructor takes this
				' value as a Date.
				Return GetField(cFIXTransactTime)

			Catch exAny As Exception When FilterNativeException(IntPtr.Zero, sStackTrace)
				'/* logs exception with native exception info and stack */
				LogError(exAny, Err.Number, Err.Description, exAny.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sStackTrace, False)
			End Try

		End Get
	End Property

	Public ReadOnly Property OptCall() As Boolean
		Get
			Dim sStackTrace As String = String.Empty

			Try

				' True only when the field equals the call constant, so a put, or any other value,
				' reads as False.
				Return GetField(cFIXPutOrCall) = cFIXCall

			Catch exAny As Exception When FilterNativeException(IntPtr.Zero, sStackTrace)
				'/* logs exception with native exception info and stack */
				LogError(exAny, Err.Number, Err.Description, exAny.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sStackTrace, False)
			End Try

		End Get
	End Property

	Public ReadOnly Property OptStrikePrice() As Double
		Get
			Dim sStackTrace As String = String.Empty

			Try

				' Non-option messages report a strike of 0 without reading the field. An option
				' with an empty or non-numeric strike makes CDbl throw.
				If SecurityType = "OPT" Then
					Return CDbl(GetField(cFIXStrikePrice))
				Else
					Return 0
				End If

			Catch exAny As Exception When FilterNativeException(IntPtr.Zero, sStackTrace)
				'/* logs exception with native exception info and stack */
				LogError(exAny, Err.Number, Err.Description, exAny.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sStackTrace, False)
			End Try

		End Get
	End Property

	Public ReadOnly Property OptFutExpiration() As Date
		Get
			Dim sStackTrace As String = String.Empty

			Try

				' The option expiry is built from the maturity month-year field followed by the
				' day field, which must together give eight characters in yyyyMMdd order.
				If SecurityType = "OPT" Then
					'/* this is not a bug, the broker does use cFIXMaturityMonthYear for our cFIXExpireMonthYear tag */
					Dim sExpiry As String = GetField(cFIXMaturityMonthYear) & GetField(cFIXMaturityDay)
					'-----
					sExpiry = sExpiry.Substring(4, 2) & "/" & sExpiry.Substring(6, 2) & "/" & sExpiry.Substring(0, 4)

					' The pieces are reordered into MM/dd/yyyy before CDate, so a yyyyMMdd input
					' comes out as MM/dd/yyyy. CDate follows the current culture, and fewer than
					' eight characters make Substring throw.
					Return CDate(sExpiry)

				Else
					' Non-option messages get the same fixed fallback date that GoodTillDate uses.
					Return #1/1/1970#
				End If


			Catch exAny As Exception When FilterNativeException(IntPtr.Zero, sStackTrace)
				'/* logs exception with native exception info and stack */
				LogError(exAny, Err.Number, Err.Description, exAny.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sStackTrace, False)
			End Try

		End Get
	End Property

#End Region

#Region "Instance Methods"

	''' <summary>
	''' Used for both FIX show message and quote response message
	''' </summary>
	Public Function OrderDirection() As String
		Dim sStackTrace As String = String.Empty

		Try

			' Same mapping as ToStringConfirm but through the FIX constants, and an unlisted side
			' returns "Unknown_Order_Direction" instead of "???".
			Select Case GetField(cFIXSide)

				Case cFIXSellLong
					Return "SELL"
				Case cFIXSellShort
					Return "SHORT"
				Case cFIXBuy
					' A buy whose position effect is the closing constant is reported as COVER.
					If GetField(cFIXPositionEffect) <> cFIXPositionEffectClosing Then
						Return "BUY"
					Else
						Return "COVER"
					End If
				Case Else
					Return "Unknown_Order_Direction"
			End Select


		Catch exAny As Exception When FilterNativeException(IntPtr.Zero, sStackTrace)
			'/* logs exception with native exception info and stack */
			LogError(exAny, Err.Number, Err.Description, exAny.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sStackTrace, False)
		End Try

	End Function

#End Region

#Region "Module Level Methods"

	''' <summary>
	''' Shadows the base CreateMsg with the replace signature and returns the body string later
	''' handed to the base constructor. Arguments pass straight through to the new-order builder,
	''' apart from sOrderIDToCancel.
	''' </summary>
	Public Shared Shadows Function CreateMsg(ByVal sCustomerAccount As String, ByVal sOrderID As String, ByVal sOrderIDToCancel As String,
			ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal sSecurityType As String,
			ByVal dOptFutExpirationDate As Date, ByVal bOptCall As Boolean, ByVal dOptSdtrikePrice As Double, ByVal nOrderQuantity As Integer,
			ByVal sOrderDirection As String, ByVal sOrderType As Char, ByVal sTIF As Char, ByVal dGoodTillDate As Date,
			ByVal dLimitPrice As Double, ByVal dStopPrice As Double, ByVal sOrderRoute As String,
			ByVal sExecInstructions As String, ByVal bHidden As Boolean, ByVal dUTCTransactionTime As Date) As String

		Dim sStackTrace As String = String.Empty

		Try

			' The body is exactly the new-order body for the same values, with the original-order
			' id field and an SOH delimiter (Chr(1)) appended at the end. Any change to the
			' new-order layout therefore changes replaces as well.
			Dim sReplace As String = CMessageD_OrderSingle.CreateMsg(sCustomerAccount, sOrderID, sSymbol, sCountry, sExchange,
					sSecurityType, dOptFutExpirationDate, bOptCall, dOptSdtrikePrice, nOrderQuantity, sOrderDirection, sOrderType, sTIF,
					dGoodTillDate, dLimitPrice, dStopPrice, sOrderRoute, sExecInstructions, bHidden, dUTCTransactionTime) & cFIXOrigClOrdID & "=" & sOrderIDToCancel & Chr(1)

			Return sReplace

		Catch exAny As Exception When FilterNativeException(IntPtr.Zero, sStackTrace)
			'/* logs exception with native exception info and stack */
			LogError(exAny, Err.Number, Err.Description, exAny.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sStackTrace, False)
		End Try

	End Function

#End Region

End Class
