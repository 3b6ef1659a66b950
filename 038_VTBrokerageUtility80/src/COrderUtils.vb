' Shared helpers for orders: they sort order types into families, turn order enums into labels,
' convert between stored price offsets and absolute prices on bar data, decide when a submitted
' order should be replaced, and model fill prices from a bar's open, high, low and close. The
' family predicates drive the price code: SetOrderLevel and GetOrderLevels choose which offset to
' read or write through IsLimitOrder, IsStopOrder, IsTrailingOrder and IsMarketOrder, and both
' snap prices to the tick grid through RoundPrice. SetOrderLevel goes from a price to an offset
' through CalculateOffset, GetOrderLevels goes from an offset back to prices through
' GetPriceFromOffset, and ReplaceOrder compares those prices with what was submitted. No state is
' kept between calls. Every member wraps its body in a Try whose filtered Catch logs the error and
' then lets the member return its type's default value, such as False, Nothing or 0.
Imports System.Runtime.InteropServices
Imports VTBase80
Imports VTUtility80

Public Class COrderUtils

	''' <summary>
	''' Private and empty, so code outside the class cannot create an instance; every member shown
	''' is Shared and is reached through the class name.
	''' </summary>
	Private Sub New()
	End Sub

	''' <summary>
	''' Six types count as market here, BOO among them. GetOrderLevels uses this set to decide when
	''' a positive StopOffset becomes the stop price, and GetBaseOrderSupport uses it to choose the
	''' types registered for BC and BD.
	''' </summary>
	Public Shared Function IsMarketOrder(ByVal nOrderType As IOrder.enuOrderType) As Boolean
		Dim sNativeErrInfo As String = String.Empty

		Try
			Return (nOrderType = IOrder.enuOrderType.ORDTYP_MARKET Or nOrderType = IOrder.enuOrderType.ORDTYP_MARKETONCLOSE Or nOrderType = IOrder.enuOrderType.ORDTYP_MARKETONOPEN Or nOrderType = IOrder.enuOrderType.ORDTYP_MARKETTRAIL Or nOrderType = IOrder.enuOrderType.ORDTYP_MARKETTTO Or nOrderType = IOrder.enuOrderType.ORDTYP_BOO)
		Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeErrInfo)
			' The When filter runs before the Catch body and receives sNativeErrInfo, whose text
			' is appended to the logged stack trace; exceptions the filter rejects are not caught
			' here and reach the caller. After logging, the function ends without a Return, so its
			' result is the default False. The same pattern closes every member below.
			modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeErrInfo, False)
		End Try
	End Function

	Public Shared Function IsLimitOrder(ByVal nOrderType As IOrder.enuOrderType) As Boolean
		Dim sNativeErrInfo As String = String.Empty

		Try
			' Besides the five limit variants, STOPLIMIT is included, and so are the discretionary
			' and reserve families through the two helpers. STOPLIMIT is therefore both a limit
			' and a stop order, because IsStopOrder also accepts it. This is why SetOrderLevel
			' tests it before the generic limit and stop cases, and why GetOrderLevels fills both
			' the limit and the stop price for it.
			Return ((nOrderType = IOrder.enuOrderType.ORDTYP_LIMIT Or nOrderType = IOrder.enuOrderType.ORDTYP_LIMITONCLOSE Or nOrderType = IOrder.enuOrderType.ORDTYP_LIMITONOPEN Or nOrderType = IOrder.enuOrderType.ORDTYP_LIMITTRAIL Or nOrderType = IOrder.enuOrderType.ORDTYP_LIMITTTO Or nOrderType = IOrder.enuOrderType.ORDTYP_STOPLIMIT) OrElse IsDiscretionaryOrder(nOrderType) OrElse IsReserveOrder(nOrderType))
		Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeErrInfo)
			modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeErrInfo, False)
		End Try
	End Function

	Public Shared Function IsTTOOrder(ByVal nOrderType As IOrder.enuOrderType) As Boolean
		Dim sNativeErrInfo As String = String.Empty

		Try
			' Five types: the limit, market, stop and reserve TTO variants plus TIMETOORDER
			' itself.
			Return (nOrderType = IOrder.enuOrderType.ORDTYP_LIMITTTO Or nOrderType = IOrder.enuOrderType.ORDTYP_MARKETTTO Or nOrderType = IOrder.enuOrderType.ORDTYP_STOPTTO Or nOrderType = IOrder.enuOrderType.ORDTYP_TIMETOORDER Or nOrderType = IOrder.enuOrderType.ORDTYP_RESERVETTO)
		Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeErrInfo)
			modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeErrInfo, False)
		End Try
	End Function

	Public Shared Function IsStopOrder(ByVal nOrderType As IOrder.enuOrderType) As Boolean
		Dim sNativeErrInfo As String = String.Empty

		Try
			' Only three stop types. TRAILINGSTOP and STOPTRAIL are not in this set, so the
			' stop-price branches elsewhere in this class skip them; TRAILINGSTOP is handled
			' through IsTrailingOrder instead.
			Return (nOrderType = IOrder.enuOrderType.ORDTYP_STOPLIMIT Or nOrderType = IOrder.enuOrderType.ORDTYP_STOPMARKET Or nOrderType = IOrder.enuOrderType.ORDTYP_STOPTTO)
		Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeErrInfo)
			modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeErrInfo, False)
		End Try
	End Function

	Public Shared Function IsDiscretionaryOrder(ByVal nOrderType As IOrder.enuOrderType) As Boolean
		Dim sNativeErrInfo As String = String.Empty

		Try
			' RD belongs to this set and to IsReserveOrder, so IsLimitOrder accepts it through
			' either helper.
			Return (nOrderType = IOrder.enuOrderType.ORDTYP_DS Or nOrderType = IOrder.enuOrderType.ORDTYP_RD)
		Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeErrInfo)
			modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeErrInfo, False)
		End Try
	End Function

	Public Shared Function IsReserveOrder(ByVal nOrderType As IOrder.enuOrderType) As Boolean
		Dim sNativeErrInfo As String = String.Empty

		Try
			' RESERVETTO is also a TTO type, so it answers True here and in IsTTOOrder.
			Return (nOrderType = IOrder.enuOrderType.ORDTYP_RESERVE Or nOrderType = IOrder.enuOrderType.ORDTYP_RD Or nOrderType = IOrder.enuOrderType.ORDTYP_RESERVETTO)
		Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeErrInfo)
			modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeErrInfo, False)
		End Try
	End Function

	Public Shared Function IsTrailingOrder(ByVal nOrderType As IOrder.enuOrderType) As Boolean
		Dim sNativeErrInfo As String = String.Empty

		Try
			' Only TRAILINGSTOP; STOPTRAIL, LIMITTRAIL and MARKETTRAIL all return False here.
			Return (nOrderType = IOrder.enuOrderType.ORDTYP_TRAILINGSTOP)
		Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeErrInfo)
			modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeErrInfo, False)
		End Try
	End Function

	Public Shared Function SupportsTimeTrigger(ByVal nOrderType As IOrder.enuOrderType) As Boolean
		Dim sNativeErrInfo As String = String.Empty

		Try
			' Only plain LIMIT and MARKET qualify; their on-open, on-close and TTO variants do
			' not.
			Return (nOrderType = IOrder.enuOrderType.ORDTYP_LIMIT Or nOrderType = IOrder.enuOrderType.ORDTYP_MARKET)
		Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeErrInfo)
			modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeErrInfo, False)
		End Try
	End Function

	Public Shared Function IsAdjustable(ByVal nOrderType As IOrder.enuOrderType) As Boolean
		Dim sNativeErrInfo As String = String.Empty

		Try
			' This set must match the cases in ReplaceOrder's Select. Every type accepted here has
			' a branch there that computes dPriceDiff. A type added here without a branch there
			' would be compared with a price difference of zero and never replaced.
			Return (nOrderType = IOrder.enuOrderType.ORDTYP_LIMIT Or nOrderType = IOrder.enuOrderType.ORDTYP_LIMITONOPEN Or nOrderType = IOrder.enuOrderType.ORDTYP_STOPMARKET Or nOrderType = IOrder.enuOrderType.ORDTYP_TRAILINGSTOP Or nOrderType = IOrder.enuOrderType.ORDTYP_STOPLIMIT)
		Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeErrInfo)
			modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeErrInfo, False)
		End Try
	End Function

	Public Shared Function IsVirtualDependentAllowed(ByVal nOrderType As IOrder.enuOrderType) As Boolean
		Dim sNativeErrInfo As String = String.Empty

		Try
			' Only plain LIMIT and STOPMARKET are accepted.
			Return (nOrderType = IOrder.enuOrderType.ORDTYP_LIMIT Or nOrderType = IOrder.enuOrderType.ORDTYP_STOPMARKET)
		Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeErrInfo)
			modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeErrInfo, False)
		End Try
	End Function

	''' <summary>
	''' Scans the orders of a virtual condition for one whose price offset is expressed as a Level.
	''' A stop order is checked on its stop unit and a limit order on its limit unit; a STOPLIMIT is
	''' checked on both, and a match on either side is enough. Non-virtual conditions and lists with
	''' no match leave the default False. A Nothing condition raises on the first member access and
	''' is handled only if the Catch filter accepts it.
	''' </summary>
	Public Shared Function HasVirtualDependent(ByVal oCondition As ITradeCondition) As Boolean
		Dim sNativeErrInfo As String = String.Empty
		Dim oPlanOrder As ITradePlanOrder

		Try
			If oCondition.ConditionType = ITradeCondition.enuConditionType.enuVirtual Then
				' The first match ends the function, so the remaining orders are not visited.
				For Each oPlanOrder In oCondition.Orders
					If IsStopOrder(oPlanOrder.OrderType) Then
						If oPlanOrder.StopOffsetUnit = IOrder.enuOffsetUnit.Level Then
							HasVirtualDependent = True
							Exit Function
						End If
					End If

					If IsLimitOrder(oPlanOrder.OrderType) Then
						If oPlanOrder.LimitOffsetUnit = IOrder.enuOffsetUnit.Level Then
							HasVirtualDependent = True
							Exit Function
						End If
					End If
				Next
			End If
		Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeErrInfo)
			modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeErrInfo, False)
		End Try
	End Function

	''' <summary>
	''' Runs the same scan, limited to orders whose LegID equals nLegID. bStopLoss chooses which
	''' side may match: True accepts only a stop whose stop unit is Level, and False accepts only a
	''' limit whose limit unit is Level. Example: a STOPLIMIT leg with stop unit Level and limit
	''' unit Points gives True for bStopLoss True and False for bStopLoss False.
	''' </summary>
	Public Shared Function HasVirtualDependent(ByVal oCondition As ITradeCondition, ByVal nLegID As Integer, ByVal bStopLoss As Boolean) As Boolean
		Dim sNativeErrInfo As String = String.Empty
		Dim oPlanOrder As ITradePlanOrder

		Try
			If oCondition.ConditionType = ITradeCondition.enuConditionType.enuVirtual Then
				For Each oPlanOrder In oCondition.Orders
					If oPlanOrder.LegID = nLegID Then

						If IsStopOrder(oPlanOrder.OrderType) Then
							If oPlanOrder.StopOffsetUnit = IOrder.enuOffsetUnit.Level Then
								If bStopLoss Then
									HasVirtualDependent = True
									Exit Function
								End If
							End If
						End If

						If IsLimitOrder(oPlanOrder.OrderType) Then
							If oPlanOrder.LimitOffsetUnit = IOrder.enuOffsetUnit.Level Then
								If Not bStopLoss Then
									HasVirtualDependent = True
									Exit Function
								End If
							End If
						End If
					End If
				Next
			End If

			' Reached when no leg matched or the condition is not virtual; the one-argument
			' overload relies on the default False for the same outcome.
			HasVirtualDependent = False
		Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeErrInfo)
			modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeErrInfo, False)
		End Try
	End Function

	''' <summary>
	''' Decides from the order's own offset units. The stop test runs first and exits, so for a
	''' STOPLIMIT, which passes both tests, only StopOffsetUnit decides and the limit unit is never
	''' read. Types that are neither stop nor limit, such as plain MARKET or TRAILINGSTOP, return
	''' the default False.
	''' </summary>
	Public Shared Function IsVirtualDependent(ByVal oTPOrder As ITradePlanOrder) As Boolean
		Dim sNativeErrInfo As String = String.Empty

		Try
			If IsStopOrder(oTPOrder.OrderType) Then
				IsVirtualDependent = (oTPOrder.StopOffsetUnit = IOrder.enuOffsetUnit.Level)
				Exit Function
			End If

			If IsLimitOrder(oTPOrder.OrderType) Then
				IsVirtualDependent = (oTPOrder.LimitOffsetUnit = IOrder.enuOffsetUnit.Level)
				Exit Function
			End If
		Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeErrInfo)
			modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeErrInfo, False)
		End Try
	End Function

	''' <summary>
	''' Returns fixed short codes without passing them through TL, unlike most converters here. Any
	''' class not listed, including values outside the enum, gives "UNK".
	''' </summary>
	Public Shared Function OrderClassToString(ByVal nOrderClass As IOrder.enuOrderClass) As String
		Dim sNativeErrInfo As String = String.Empty

		Try
			Select Case nOrderClass
				Case IOrder.enuOrderClass.Equity : Return "SYM"
				Case IOrder.enuOrderClass.CallOption : Return "CALL"
				Case IOrder.enuOrderClass.PutOption : Return "PUT"
				Case IOrder.enuOrderClass.Spread : Return "SPREAD"
				Case IOrder.enuOrderClass.SpreadA : Return "SPREAD A"
				Case IOrder.enuOrderClass.SpreadB : Return "SPREAD B"
				Case Else : Return "UNK"
			End Select
		Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeErrInfo)
			modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeErrInfo, False)
		End Try
	End Function

	''' <summary>
	''' Labels go through TL. None maps to the dash label, and any other unlisted value maps to an
	''' empty string.
	''' </summary>
	Public Shared Function OrderActionToString(ByVal nOrderAction As IOrder.enuOrderAction) As String
		Dim sNativeErrInfo As String = String.Empty

		Try
			Select Case nOrderAction
				Case IOrder.enuOrderAction.Buy : Return TL("Buy")
				Case IOrder.enuOrderAction.Cover : Return TL("Cover")
				Case IOrder.enuOrderAction.Sell : Return TL("Sell")
				Case IOrder.enuOrderAction.Short : Return TL("Short")
				Case IOrder.enuOrderAction.None : Return TL("-")
				Case Else : Return ""
			End Select
		Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeErrInfo)
			modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeErrInfo, False)
		End Try
	End Function

	''' <summary>
	''' Gives one TL label per listed type. Unlisted values give an empty string, which differs from
	''' the "No Order" label of NOORDER, so the two cases stay distinguishable.
	''' </summary>
	Public Shared Function OrderTypeToString(ByVal nOrderType As IOrder.enuOrderType) As String
		Dim sNativeErrInfo As String = String.Empty

		Try
			Select Case nOrderType
				Case IOrder.enuOrderType.ORDTYP_AON : Return TL("All or Nothing")
				Case IOrder.enuOrderType.ORDTYP_BOO : Return TL("Bar on Open")
				Case IOrder.enuOrderType.ORDTYP_LIMITCLOSE : Return TL("Conditional Limit")
				Case IOrder.enuOrderType.ORDTYP_MARKETCLOSE : Return TL("Conditional Market")
				Case IOrder.enuOrderType.ORDTYP_DS : Return TL("Descretionary")
				Case IOrder.enuOrderType.ORDTYP_HIDDEN : Return TL("Hidden")
				Case IOrder.enuOrderType.ORDTYP_LIMIT : Return TL("Limit")
				Case IOrder.enuOrderType.ORDTYP_LIMITONCLOSE : Return TL("Limit on Close")
				Case IOrder.enuOrderType.ORDTYP_LIMITONOPEN : Return TL("Limit on Open")
				Case IOrder.enuOrderType.ORDTYP_LIMITTRAIL : Return TL("Limit Trail")
				Case IOrder.enuOrderType.ORDTYP_LIMITTTO : Return TL("Limit TTO")
				Case IOrder.enuOrderType.ORDTYP_MARKET : Return TL("Market")
				Case IOrder.enuOrderType.ORDTYP_MARKETONCLOSE : Return TL("Market on Close")
				Case IOrder.enuOrderType.ORDTYP_MARKETONOPEN : Return TL("Market on Open")
				Case IOrder.enuOrderType.ORDTYP_MARKETTRAIL : Return TL("Market Trail")
				Case IOrder.enuOrderType.ORDTYP_MARKETTTO : Return TL("Market TTO")
				Case IOrder.enuOrderType.ORDTYP_NOORDER : Return TL("No Order")
				Case IOrder.enuOrderType.ORDTYP_NORMAL : Return TL("Normal")
				Case IOrder.enuOrderType.ORDTYP_NOW : Return TL("NOW")
				Case IOrder.enuOrderType.ORDTYP_PARTIAL : Return TL("Partial")
				Case IOrder.enuOrderType.ORDTYP_PEGGEDTONASDAQ : Return TL("PNP")
				Case IOrder.enuOrderType.ORDTYP_RESERVE : Return TL("Reserve")
				Case IOrder.enuOrderType.ORDTYP_RD : Return TL("Disc. Reserve")
				Case IOrder.enuOrderType.ORDTYP_RP : Return TL("Reserve PEG")
				Case IOrder.enuOrderType.ORDTYP_RESERVETTO : Return TL("Reserve TTO")
				Case IOrder.enuOrderType.ORDTYP_STOPLIMIT : Return TL("Stop Limit")
				Case IOrder.enuOrderType.ORDTYP_STOPMARKET : Return TL("Stop Market")
				Case IOrder.enuOrderType.ORDTYP_STOPTRAIL : Return TL("Stop Trailing")
				Case IOrder.enuOrderType.ORDTYP_STOPTTO : Return TL("Stop TTO")
				Case IOrder.enuOrderType.ORDTYP_THRU : Return TL("Thru")
				Case IOrder.enuOrderType.ORDTYP_TRAILINGSTOP : Return TL("Trailing Stop")
				Case IOrder.enuOrderType.ORDTYP_TIMETOORDER : Return TL("TTO")
				Case Else : Return ""
			End Select
		Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeErrInfo)
			modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeErrInfo, False)
		End Try
	End Function

	''' <summary>
	''' Each of the seven listed time-in-force values maps to a TL label; anything else yields an
	''' empty string.
	''' </summary>
	Public Shared Function OrderTIFToString(ByVal nOrderTIF As IOrder.enuTimeInForce) As String
		Dim sNativeErrInfo As String = String.Empty

		Try
			Select Case nOrderTIF
				Case IOrder.enuTimeInForce.Day : Return TL("Day")
				Case IOrder.enuTimeInForce.DayNB : Return TL("Day NB")
				Case IOrder.enuTimeInForce.Day_plus : Return TL("Day+")
				Case IOrder.enuTimeInForce.GTC : Return TL("GTC")
				Case IOrder.enuTimeInForce.IOC : Return TL("IOC")
				Case IOrder.enuTimeInForce.OPG : Return TL("OPG")
				Case IOrder.enuTimeInForce.None : Return TL("None")
				Case Else : Return ""
			End Select
		Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeErrInfo)
			modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeErrInfo, False)
		End Try
	End Function

	''' <summary>
	''' Gives two-letter codes, one per type, passed through TL. NOORDER is passed through TL as an
	''' empty code, while unlisted types return an empty string directly.
	''' </summary>
	Public Shared Function OrderAbbreviation(ByVal nOrderType As IOrder.enuOrderType) As String
		Dim sNativeErrInfo As String = String.Empty

		Try
			Select Case nOrderType
				Case IOrder.enuOrderType.ORDTYP_AON : Return TL("AN")
				Case IOrder.enuOrderType.ORDTYP_BOO : Return TL("BO")
				Case IOrder.enuOrderType.ORDTYP_LIMITCLOSE : Return TL("CL")
				Case IOrder.enuOrderType.ORDTYP_MARKETCLOSE : Return TL("CM")
				Case IOrder.enuOrderType.ORDTYP_DS : Return TL("DS")
				Case IOrder.enuOrderType.ORDTYP_HIDDEN : Return TL("HD")
				Case IOrder.enuOrderType.ORDTYP_LIMIT : Return TL("LI")
				Case IOrder.enuOrderType.ORDTYP_LIMITONCLOSE : Return TL("LC")
				Case IOrder.enuOrderType.ORDTYP_LIMITONOPEN : Return TL("LO")
				Case IOrder.enuOrderType.ORDTYP_LIMITTRAIL : Return TL("LR")
				Case IOrder.enuOrderType.ORDTYP_LIMITTTO : Return TL("LT")
				Case IOrder.enuOrderType.ORDTYP_MARKET : Return TL("MA")
				Case IOrder.enuOrderType.ORDTYP_MARKETONCLOSE : Return TL("MC")
				Case IOrder.enuOrderType.ORDTYP_MARKETONOPEN : Return TL("MO")
				Case IOrder.enuOrderType.ORDTYP_MARKETTRAIL : Return TL("MR")
				Case IOrder.enuOrderType.ORDTYP_MARKETTTO : Return TL("MT")
				Case IOrder.enuOrderType.ORDTYP_NORMAL : Return TL("NM")
				Case IOrder.enuOrderType.ORDTYP_NOW : Return TL("NW")
				Case IOrder.enuOrderType.ORDTYP_PARTIAL : Return TL("PT")
				Case IOrder.enuOrderType.ORDTYP_PEGGEDTONASDAQ : Return TL("PN")
				Case IOrder.enuOrderType.ORDTYP_RESERVE : Return TL("RV")
				Case IOrder.enuOrderType.ORDTYP_RD : Return TL("RD")
				Case IOrder.enuOrderType.ORDTYP_RP : Return TL("RP")
				Case IOrder.enuOrderType.ORDTYP_RESERVETTO : Return TL("RT")
				Case IOrder.enuOrderType.ORDTYP_STOPLIMIT : Return TL("SL")
				Case IOrder.enuOrderType.ORDTYP_STOPMARKET : Return TL("SM")
				Case IOrder.enuOrderType.ORDTYP_STOPTRAIL : Return TL("SR")
				Case IOrder.enuOrderType.ORDTYP_STOPTTO : Return TL("ST")
				Case IOrder.enuOrderType.ORDTYP_THRU : Return TL("TH")
				Case IOrder.enuOrderType.ORDTYP_TRAILINGSTOP : Return TL("TS")
				Case IOrder.enuOrderType.ORDTYP_TIMETOORDER : Return TL("TT")
				Case IOrder.enuOrderType.ORDTYP_NOORDER : Return TL("")
				Case Else : Return ""
			End Select
		Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeErrInfo)
			modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeErrInfo, False)
		End Try
	End Function

	''' <summary>
	''' Event names are returned as plain literals, not through TL. FILLED reads "Executed".
	''' Unlisted events, OENTEVT_NONE among them, give an empty string.
	''' </summary>
	Public Shared Function OrderEventToString(ByVal nOrderEvent As IOrder.enuOrderEvent) As String
		Dim sNativeErrInfo As String = String.Empty

		Try
			Select Case nOrderEvent
				Case IOrder.enuOrderEvent.OENTEVT_ACKED : Return "Acknowledged"
				Case IOrder.enuOrderEvent.OENTEVT_CANCELD : Return "Canceled"
				Case IOrder.enuOrderEvent.OENTEVT_FILLED : Return "Executed"
				Case IOrder.enuOrderEvent.OENTEVT_LIVE : Return "Live"
				Case IOrder.enuOrderEvent.OENTEVT_REJECTED : Return "Rejected"
				Case IOrder.enuOrderEvent.OENTEVT_ENTER : Return "Enter"
				Case IOrder.enuOrderEvent.OENTEVT_CNR : Return "Cancel Rejected"
				Case IOrder.enuOrderEvent.OENTEVT_RPLP : Return "Replace Placed"
				Case IOrder.enuOrderEvent.OENTEVT_RPLR : Return "Replace Rejected"
				Case IOrder.enuOrderEvent.OENTEVT_REMOVE : Return "Removed"
				Case IOrder.enuOrderEvent.OENTEVT_STOPPED : Return "Stopped"
				Case IOrder.enuOrderEvent.OENTEVT_SUBMIT : Return "Submitted"
				Case IOrder.enuOrderEvent.OENTEVT_PENDCANCEL : Return "Pending Cancel"
				Case Else : Return ""
			End Select
		Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeErrInfo)
			modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeErrInfo, False)
		End Try
	End Function

	''' <summary>
	''' Gives twelve directions, each naming the price the offset is measured from. The labels agree
	''' with the basis prices chosen in CalculateOffset and GetPriceFromOffset; for example, BH uses
	''' the bar's Low and BO uses the bar's Open.
	''' </summary>
	Public Shared Function OffsetDirectionToString(ByVal nDirection As IOrder.enuOffsetDirection) As String
		Dim sNativeErrInfo As String = String.Empty

		Try
			Select Case nDirection
				Case IOrder.enuOffsetDirection.AL : Return TL("Above Last")
				Case IOrder.enuOffsetDirection.AH : Return TL("Above High")
				Case IOrder.enuOffsetDirection.BL : Return TL("Below Last")
				Case IOrder.enuOffsetDirection.BH : Return TL("Below Low")
				Case IOrder.enuOffsetDirection.AFP : Return TL("Above Prior Fill")
				Case IOrder.enuOffsetDirection.BFP : Return TL("Below Prior Fill")
				Case IOrder.enuOffsetDirection.ACPB : Return TL("Above Close Prior Bar")
				Case IOrder.enuOffsetDirection.AHPB : Return TL("Above High Prior Bar")
				Case IOrder.enuOffsetDirection.BCPB : Return TL("Below Close Prior Bar")
				Case IOrder.enuOffsetDirection.BLPB : Return TL("Below Low Prior Bar")
				Case IOrder.enuOffsetDirection.BO : Return TL("Below Open")
				Case IOrder.enuOffsetDirection.AO : Return TL("Above Open")
				Case Else : Return ""
			End Select
		Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeErrInfo)
			modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeErrInfo, False)
		End Try
	End Function

	''' <summary>
	''' Level is labelled as a virtual level. In the price routines below it stores an absolute
	''' price, like ActualValue, rather than a distance.
	''' </summary>
	Public Shared Function OffsetUnitToString(ByVal nUnit As IOrder.enuOffsetUnit) As String
		Dim sNativeErrInfo As String = String.Empty

		Try
			Select Case nUnit
				Case IOrder.enuOffsetUnit.ActualValue : Return TL("Actual Value")
				Case IOrder.enuOffsetUnit.ATR : Return TL("ATRs")
				Case IOrder.enuOffsetUnit.Percent : Return TL("Percent")
				Case IOrder.enuOffsetUnit.Points : Return TL("Points")
				Case IOrder.enuOffsetUnit.Level : Return TL("Virtual Level")
				Case Else : Return ""
			End Select
		Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeErrInfo)
			modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeErrInfo, False)
		End Try
	End Function

	''' <summary>
	''' Constant fallback of 100, returned as a Single on every call.
	''' </summary>
	Public Shared ReadOnly Property DefaultQuantity() As Single
		Get
			Dim sNativeErrInfo As String = String.Empty

			Try
				Return 100
			Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeErrInfo)
				modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeErrInfo, False)
			End Try
		End Get
	End Property

	''' <summary>
	''' Fallback period count of 14. SetOrderLevel, GetOrderLevels and both GetPriceFromOffset
	''' overloads substitute it whenever the order's own ATRPeriods is zero or negative.
	''' </summary>
	Public Shared ReadOnly Property DefaultATRPeriods() As Integer
		Get
			Dim sNativeErrInfo As String = String.Empty

			Try
				Return 14
			Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeErrInfo)
				modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeErrInfo, False)
			End Try
		End Get
	End Property

	''' <summary>
	''' Constant 100, returned as a Single on every call.
	''' </summary>
	Public Shared ReadOnly Property DefaultQuantityPercent() As Single
		Get
			Dim sNativeErrInfo As String = String.Empty

			Try
				Return 100
			Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeErrInfo)
				modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeErrInfo, False)
			End Try
		End Get
	End Property

	''' <summary>
	''' Route name that GetBaseOrderSupport uses both as the only entry in its route list and as the
	''' support object's default route.
	''' </summary>
	Public Shared ReadOnly Property DefaultRoute() As String
		Get
			Dim sNativeErrInfo As String = String.Empty

			Try
				Return "Default"
			Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeErrInfo)
				modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeErrInfo, False)
			End Try
		End Get
	End Property

	''' <summary>
	''' Returns True only when a submitted, unfilled order's price has moved by at least one tick
	''' from what was sent. tOrderDetails carries the newly computed prices, which are compared with
	''' the order's submitted prices. The guards below each return False before any price is
	''' compared.
	''' </summary>
	Public Shared Function ReplaceOrder(ByVal oTradePlanOrder As ITradePlanOrder, ByVal tOrderDetails As IBrokerClient.TypePlaceOrderDetails, ByVal dTickSize As Double, ByVal dCurrentClose As Double) As Boolean
		Dim sNativeErrInfo As String = String.Empty

		Dim dPriceDiff As Double
		Try
			' An order whose last event is a placed replace is never replaced again here.
			If oTradePlanOrder.OrderEvent = IOrder.enuOrderEvent.OENTEVT_RPLP Then
				ReplaceOrder = False
				Exit Function
			End If

			' Not binds tighter than Or, so this reads (Not submitted) Or filled. Both properties
			' are read every time because Or does not short-circuit.
			If Not oTradePlanOrder.OrderSubmitted Or oTradePlanOrder.OrderFilled Then
				ReplaceOrder = False
				Exit Function
			End If

			' OrderNumber and OrderToken must each be non-Nothing and non-empty; OrElse keeps
			' Length from being read on a Nothing reference.
			If (oTradePlanOrder.OrderNumber Is Nothing OrElse oTradePlanOrder.OrderNumber.Length = 0) Or (oTradePlanOrder.OrderToken Is Nothing OrElse oTradePlanOrder.OrderToken.Length = 0) Then
				ReplaceOrder = False
				Exit Function
			End If

			If Not IsAdjustable(oTradePlanOrder.OrderType) Then
				ReplaceOrder = False
				Exit Function
			End If

			' A zero or negative tick size falls back to 0.01, so the rounding and the one-tick
			' threshold below still have a positive step.
			If dTickSize <= 0 Then
				dTickSize = 0.01
			End If

			' Each branch measures the absolute distance between the submitted price and the new
			' price, snapped to the tick grid. Example with tick 0.01: a LIMIT submitted at 10.00
			' with a new limit of 10.004 is 0.4 ticks away, which RoundPrice turns into 0, so
			' there is no replace. A new limit of 10.006 rounds to 0.01 and qualifies.
			Select Case oTradePlanOrder.OrderType
				Case IOrder.enuOrderType.ORDTYP_STOPMARKET
					dPriceDiff = RoundPrice(Math.Abs(oTradePlanOrder.SubmittedPrice - tOrderDetails.dStopPrice), dTickSize)

				Case IOrder.enuOrderType.ORDTYP_LIMIT
					dPriceDiff = RoundPrice(Math.Abs(oTradePlanOrder.SubmittedPrice - tOrderDetails.dLimitPrice), dTickSize)

				Case IOrder.enuOrderType.ORDTYP_LIMITONOPEN
					dPriceDiff = RoundPrice(Math.Abs(oTradePlanOrder.SubmittedPrice - tOrderDetails.dLimitPrice), dTickSize)

				' STOPLIMIT compares the limit first. Only when the limit moved by less than a
				' tick is the stop price compared instead, so a move of one tick on either price
				' is enough.
				Case IOrder.enuOrderType.ORDTYP_STOPLIMIT
					dPriceDiff = RoundPrice(Math.Abs(oTradePlanOrder.SubmittedPrice - tOrderDetails.dLimitPrice), dTickSize)

					If CompareDoubles(dPriceDiff, dTickSize, 0.00001) < 0 Then
						dPriceDiff = RoundPrice(Math.Abs(oTradePlanOrder.SubmittedStopPrice - tOrderDetails.dStopPrice), dTickSize)
					End If

				' For TRAILINGSTOP, the stored submitted stop price is compared with the new
				' dTrailOffset, the distance that GetOrderLevels writes for trailing orders.
				Case IOrder.enuOrderType.ORDTYP_TRAILINGSTOP
					dPriceDiff = RoundPrice(Math.Abs(oTradePlanOrder.SubmittedStopPrice - tOrderDetails.dTrailOffset), dTickSize)
			End Select

			' CompareDoubles with tolerance 0.00001 is used here as a greater-or-equal test
			' against one tick, so a difference of exactly one tick triggers a replace despite
			' floating-point noise.
			ReplaceOrder = (CompareDoubles(dPriceDiff, dTickSize, 0.00001) >= 0)
		Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeErrInfo)
			modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeErrInfo, False)
		End Try
	End Function

	''' <summary>
	''' Works as the inverse of GetPriceFromOffset. It takes an absolute price dLevel and stores on
	''' the order the offset that would reproduce it, in the order's own direction and unit.
	''' dRecentOrderLevel is the basis for the prior-fill directions AFP and BFP. A Nothing order, a
	''' Nothing data set or an empty data set makes it return without changes.
	''' </summary>
	Public Shared Sub SetOrderLevel(ByVal oTPOrder As ITradePlanOrder, ByVal oDP As CNSDPBase, ByVal dRecentOrderLevel As Double, ByVal nRec As Integer, ByVal dLevel As Double, ByVal bRoundToTick As Boolean, ByVal bStopPrice As Boolean)
		Dim sNativeErrInfo As String = String.Empty

		Try
			If oTPOrder Is Nothing Then
				Exit Sub
			End If

			If oDP Is Nothing OrElse oDP.NumRec <= 0 Then
				Exit Sub
			End If

			' A negative nRec means the most recent record; with 250 records, for example, it
			' becomes 249.
			If nRec < 0 Then
				nRec = oDP.NumRec - 1
			End If

			With oTPOrder
				' The fallback is written back to the order, so the caller sees ATRPeriods changed
				' after the call.
				If .ATRPeriods <= 0 Then .ATRPeriods = DefaultATRPeriods

				' Select Case True runs only the first case whose expression is True. STOPLIMIT
				' must come first because IsLimitOrder and IsStopOrder both accept it; there,
				' bStopPrice picks which offset is written. Types that match no case, such as
				' plain MARKET, leave both offsets untouched.
				Select Case True
					Case .OrderType = IOrder.enuOrderType.ORDTYP_STOPLIMIT

						If bStopPrice Then
							.StopOffset = COrderUtils.CalculateOffset(oDP, nRec, .StopOffsetDirection, .StopOffsetUnit, .ATRPeriods, dRecentOrderLevel, dLevel, oDP.TickSize, bRoundToTick)
						Else
							.LimitOffset = COrderUtils.CalculateOffset(oDP, nRec, .LimitOffsetDirection, .LimitOffsetUnit, .ATRPeriods, dRecentOrderLevel, dLevel, oDP.TickSize, bRoundToTick)
						End If

					Case IsLimitOrder(.OrderType)
						.LimitOffset = COrderUtils.CalculateOffset(oDP, nRec, .LimitOffsetDirection, .LimitOffsetUnit, .ATRPeriods, dRecentOrderLevel, dLevel, oDP.TickSize, bRoundToTick)

					Case IsStopOrder(.OrderType)
						.StopOffset = COrderUtils.CalculateOffset(oDP, nRec, .StopOffsetDirection, .StopOffsetUnit, .ATRPeriods, dRecentOrderLevel, dLevel, oDP.TickSize, bRoundToTick)

					' Trailing stops also keep their distance in StopOffset, computed with the
					' stop direction and stop unit.
					Case IsTrailingOrder(.OrderType)
						.StopOffset = COrderUtils.CalculateOffset(oDP, nRec, .StopOffsetDirection, .StopOffsetUnit, .ATRPeriods, dRecentOrderLevel, dLevel, oDP.TickSize, bRoundToTick)
				End Select
			End With
		Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeErrInfo)
			modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeErrInfo, False)
		End Try
	End Sub

	''' <summary>
	''' Works in two steps: it picks a basis price from the direction, then expresses dLevel
	''' relative to that basis in the requested unit. Example with BL and a close of 50.00 and a
	''' level of 48.50: Points gives 1.50, Percent gives (50 - 48.5) / 50 * 100 = 3, and ATR with an
	''' ATR of 0.75 gives 2. ActualValue and Level ignore the basis and return dLevel itself.
	''' </summary>
	Public Shared Function CalculateOffset(ByVal oDP As CNSDPBase, ByVal nRec As Integer, ByVal nDirection As IOrder.enuOffsetDirection, ByVal nUnit As IOrder.enuOffsetUnit, ByVal nATRPeriods As Integer, ByVal dEntry As Double, ByVal dLevel As Double, ByVal dTickSize As Double, ByVal bRoundToTick As Boolean) As Double
		Dim sNativeErrInfo As String = String.Empty

		Dim dBasis As Double
		Dim dOffset As Double
		Try
			' The prior-bar directions (ACPB, BCPB, AHPB, BLPB) read record nRec - 1, so nRec must
			' be at least 1 for them. dEntry is the basis for AFP and BFP. An unlisted direction
			' leaves dBasis at 0.
			Select Case nDirection
				Case IOrder.enuOffsetDirection.AL : dBasis = oDP.Close(nRec)
				Case IOrder.enuOffsetDirection.AH : dBasis = oDP.High(nRec)
				Case IOrder.enuOffsetDirection.BL : dBasis = oDP.Close(nRec)
				Case IOrder.enuOffsetDirection.BH : dBasis = oDP.Low(nRec)
				Case IOrder.enuOffsetDirection.AFP : dBasis = dEntry
				Case IOrder.enuOffsetDirection.BFP : dBasis = dEntry
				Case IOrder.enuOffsetDirection.ACPB : dBasis = oDP.Close(nRec - 1)
				Case IOrder.enuOffsetDirection.BCPB : dBasis = oDP.Close(nRec - 1)
				Case IOrder.enuOffsetDirection.AHPB : dBasis = oDP.High(nRec - 1)
				Case IOrder.enuOffsetDirection.BLPB : dBasis = oDP.Low(nRec - 1)
				Case IOrder.enuOffsetDirection.BO : dBasis = oDP.Open(nRec)
				Case IOrder.enuOffsetDirection.AO : dBasis = oDP.Open(nRec)
			End Select

			' Rounding both the basis and the level first makes a Points offset an exact number of
			' ticks. For example, with tick 0.01 the values 50.004 and 48.497 become 50.00 and
			' 48.50, which gives 1.50.
			If bRoundToTick Then
				dBasis = RoundPrice(dBasis, dTickSize)
				dLevel = RoundPrice(dLevel, dTickSize)
			End If

			Select Case nUnit
				Case IOrder.enuOffsetUnit.ATR
					' The ATR comes from the bar before nRec. This matches GetPriceFromOffset,
					' which multiplies by the same ATREx value at index n - 1 when it turns the
					' offset back into a price.
					dOffset = COrderUtils.CalculateATROffset(nDirection, oDP.ATREx(nRec - 1, nATRPeriods), dLevel, dBasis)
				Case IOrder.enuOffsetUnit.Percent
					dOffset = COrderUtils.CalculatePercentOffset(nDirection, dLevel, dBasis)
				Case IOrder.enuOffsetUnit.Points
					dOffset = COrderUtils.CalculatePointsOffset(nDirection, dLevel, dBasis)
				Case IOrder.enuOffsetUnit.ActualValue, IOrder.enuOffsetUnit.Level
					dOffset = dLevel
			End Select

			' The final rounding applies to every unit, so Percent and ATR counts are also snapped
			' to the tick grid. For example, 2.0037 ATRs with tick 0.01 becomes 2.00.
			If bRoundToTick Then dOffset = RoundPrice(dOffset, dTickSize)

			CalculateOffset = dOffset
		Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeErrInfo)
			modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeErrInfo, False)
		End Try
	End Function

	''' <summary>
	''' Above directions return (level - basis) / ATR and below directions return (basis - level) /
	''' ATR, so a level on the named side of the basis gives a positive count. Example: AH with a
	''' high of 20, a level of 21.5 and an ATR of 0.5 gives 3. dATR is widened to Double, so an ATR
	''' of 0 gives infinity or NaN rather than an exception. An unlisted direction returns 0.
	''' </summary>
	Public Shared Function CalculateATROffset(ByVal nDirection As IOrder.enuOffsetDirection, ByVal dATR As Single, ByVal dLevel As Double, ByVal dBasis As Double) As Double
		Dim sNativeErrInfo As String = String.Empty

		Try
			Select Case nDirection
				Case IOrder.enuOffsetDirection.AL : CalculateATROffset = (dLevel - dBasis) / dATR
				Case IOrder.enuOffsetDirection.ACPB : CalculateATROffset = (dLevel - dBasis) / dATR
				Case IOrder.enuOffsetDirection.AH : CalculateATROffset = (dLevel - dBasis) / dATR
				Case IOrder.enuOffsetDirection.AHPB : CalculateATROffset = (dLevel - dBasis) / dATR
				Case IOrder.enuOffsetDirection.BL : CalculateATROffset = (dBasis - dLevel) / dATR
				Case IOrder.enuOffsetDirection.BCPB : CalculateATROffset = (dBasis - dLevel) / dATR
				Case IOrder.enuOffsetDirection.BH : CalculateATROffset = (dBasis - dLevel) / dATR
				Case IOrder.enuOffsetDirection.BLPB : CalculateATROffset = (dBasis - dLevel) / dATR
				Case IOrder.enuOffsetDirection.AFP : CalculateATROffset = (dLevel - dBasis) / dATR
				Case IOrder.enuOffsetDirection.BFP : CalculateATROffset = (dBasis - dLevel) / dATR
				Case IOrder.enuOffsetDirection.BO : CalculateATROffset = (dBasis - dLevel) / dATR
				Case IOrder.enuOffsetDirection.AO : CalculateATROffset = (dLevel - dBasis) / dATR
			End Select
		Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeErrInfo)
			modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeErrInfo, False)
		End Try
	End Function

	''' <summary>
	''' Uses the same sign rule as the ATR version, expressed as a percentage of the basis. For
	''' example, BL with a close of 40 and a level of 39 gives (40 - 39) / 40 * 100 = 2.5. A zero
	''' basis, such as the one an unlisted direction leaves in CalculateOffset, divides by zero and
	''' yields infinity or NaN.
	''' </summary>
	Public Shared Function CalculatePercentOffset(ByVal nDirection As IOrder.enuOffsetDirection, ByVal dLevel As Double, ByVal dBasis As Double) As Double
		Dim sNativeErrInfo As String = String.Empty

		Try
			Select Case nDirection
				Case IOrder.enuOffsetDirection.AL : CalculatePercentOffset = ((dLevel - dBasis) / dBasis) * 100
				Case IOrder.enuOffsetDirection.ACPB : CalculatePercentOffset = ((dLevel - dBasis) / dBasis) * 100
				Case IOrder.enuOffsetDirection.AH : CalculatePercentOffset = ((dLevel - dBasis) / dBasis) * 100
				Case IOrder.enuOffsetDirection.AHPB : CalculatePercentOffset = ((dLevel - dBasis) / dBasis) * 100
				Case IOrder.enuOffsetDirection.BL : CalculatePercentOffset = ((dBasis - dLevel) / dBasis) * 100
				Case IOrder.enuOffsetDirection.BCPB : CalculatePercentOffset = ((dBasis - dLevel) / dBasis) * 100
				Case IOrder.enuOffsetDirection.BH : CalculatePercentOffset = ((dBasis - dLevel) / dBasis) * 100
				Case IOrder.enuOffsetDirection.BLPB : CalculatePercentOffset = ((dBasis - dLevel) / dBasis) * 100
				Case IOrder.enuOffsetDirection.AFP : CalculatePercentOffset = ((dLevel - dBasis) / dBasis) * 100
				Case IOrder.enuOffsetDirection.BFP : CalculatePercentOffset = ((dBasis - dLevel) / dBasis) * 100
				Case IOrder.enuOffsetDirection.BO : CalculatePercentOffset = ((dBasis - dLevel) / dBasis) * 100
				Case IOrder.enuOffsetDirection.AO : CalculatePercentOffset = ((dLevel - dBasis) / dBasis) * 100
			End Select
		Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeErrInfo)
			modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeErrInfo, False)
		End Try
	End Function

	''' <summary>
	''' Gives the plain price distance with the same sign rule. For example, AO with an open of
	''' 12.00 and a level of 12.75 gives 0.75, and BO with the same values gives -0.75.
	''' </summary>
	Public Shared Function CalculatePointsOffset(ByVal nDirection As IOrder.enuOffsetDirection, ByVal dLevel As Double, ByVal dBasis As Double) As Double
		Dim sNativeErrInfo As String = String.Empty

		Try
			Select Case nDirection
				Case IOrder.enuOffsetDirection.AL : CalculatePointsOffset = (dLevel - dBasis)
				Case IOrder.enuOffsetDirection.ACPB : CalculatePointsOffset = (dLevel - dBasis)
				Case IOrder.enuOffsetDirection.AH : CalculatePointsOffset = (dLevel - dBasis)
				Case IOrder.enuOffsetDirection.AHPB : CalculatePointsOffset = (dLevel - dBasis)
				Case IOrder.enuOffsetDirection.BL : CalculatePointsOffset = (dBasis - dLevel)
				Case IOrder.enuOffsetDirection.BCPB : CalculatePointsOffset = (dBasis - dLevel)
				Case IOrder.enuOffsetDirection.BH : CalculatePointsOffset = (dBasis - dLevel)
				Case IOrder.enuOffsetDirection.BLPB : CalculatePointsOffset = (dBasis - dLevel)
				Case IOrder.enuOffsetDirection.AFP : CalculatePointsOffset = (dLevel - dBasis)
				Case IOrder.enuOffsetDirection.BFP : CalculatePointsOffset = (dBasis - dLevel)
				Case IOrder.enuOffsetDirection.BO : CalculatePointsOffset = (dBasis - dLevel)
				Case IOrder.enuOffsetDirection.AO : CalculatePointsOffset = (dLevel - dBasis)
			End Select
		Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeErrInfo)
			modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeErrInfo, False)
		End Try
	End Function

	''' <summary>
	''' Fills the prices of tOrderDetails from the order's stored offsets, evaluated at record
	''' nCalcRec. It uses the option contract's bars when GetOptionContract returns one and oDP's
	''' bars otherwise. It is the forward direction of SetOrderLevel. Fields for sides the order
	''' type does not use keep the values the caller passed in.
	''' </summary>
	Public Shared Sub GetOrderLevels(ByVal oTPOrder As ITradePlanOrder, ByVal oDP As CNSDPBase, ByVal nCalcRec As Integer, ByVal dRecentOrderLevel As Double, ByVal dCurrentClose As Double, ByRef tOrderDetails As IBrokerClient.TypePlaceOrderDetails)
		Dim sNativeErrInfo As String = String.Empty

		Dim dLevel As Double
		Try
			If oDP Is Nothing OrElse oDP.NumRec <= 0 Then
				Exit Sub
			End If

			' With nCalcRec at 2 or more, the prior-bar reads at nCalcRec - 1 stay at record 1 or
			' later. On this exit and on the earlier one, tOrderDetails stays unchanged,
			' dLastPrice included.
			If nCalcRec <= 1 Then Exit Sub

			With oTPOrder
				' As in SetOrderLevel, the default ATR period count is written back onto the
				' order.
				If .ATRPeriods <= 0 Then .ATRPeriods = DefaultATRPeriods

				' For a STOPLIMIT, this line and the stop block both run, since the type passes
				' both tests. dRecentOrderLevel is the basis for the prior-fill directions.
				If IsLimitOrder(.OrderType) Then tOrderDetails.dLimitPrice = GetPriceFromOffset(oDP, oTPOrder.GetOptionContract(oDP, nCalcRec), nCalcRec, .ATRPeriods, .LimitOffset, .LimitOffsetDirection, .LimitOffsetUnit, dRecentOrderLevel, True)
				If IsStopOrder(.OrderType) Then
					tOrderDetails.dStopPrice = GetPriceFromOffset(oDP, oTPOrder.GetOptionContract(oDP, nCalcRec), nCalcRec, .ATRPeriods, .StopOffset, .StopOffsetDirection, .StopOffsetUnit, dRecentOrderLevel, True)
				End If

				' For market types, a positive StopOffset is taken as an absolute stop price and
				' only rounded to the tick, not converted through a direction or unit.
				If IsMarketOrder(.OrderType) And .StopOffset > 0 Then tOrderDetails.dStopPrice = COrderUtils.RoundPrice(.StopOffset, oDP.TickSize)

				' A trailing order's stop offset is turned into a price level, and the trail
				' offset sent is that level's distance from the close at nCalcRec. Example: a
				' close of 50.00 and a level of 48.75 give a trail offset of 1.25.
				If IsTrailingOrder(.OrderType) Then
					dLevel = GetPriceFromOffset(oDP, oTPOrder.GetOptionContract(oDP, nCalcRec), nCalcRec, .ATRPeriods, .StopOffset, .StopOffsetDirection, .StopOffsetUnit, dRecentOrderLevel, True)
					tOrderDetails.dTrailOffset = RoundPrice(Math.Abs(oDP.Close(nCalcRec) - dLevel), oDP.TickSize)
				End If
			End With

			' Set whenever the early exits were passed, even if no price field changed.
			tOrderDetails.dLastPrice = dCurrentClose
		Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeErrInfo)
			modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeErrInfo, False)
		End Try
	End Sub

	''' <summary>
	''' Turns a stored offset into an absolute price on oDP's own bars. The unit first gives a
	''' price-sized distance: ATR multiplies by the prior bar's ATR, Percent takes that share of the
	''' prior close, Points uses the offset as is, and ActualValue or Level make the offset itself
	''' the price. Example: an ATR offset of 2 with an ATR of 0.75 gives 1.5, and BL with a close of
	''' 50 then gives 48.5.
	''' </summary>
	Public Shared Function GetPriceFromOffset(ByVal oDP As CNSDPBase, ByVal nCalcRec As Integer, ByVal nATRPeriods As Integer, ByVal dOffset As Double, ByVal nDirection As IOrder.enuOffsetDirection, ByVal nUnit As IOrder.enuOffsetUnit, ByVal dEntry As Double, ByVal bRound As Boolean) As Double
		Dim sNativeErrInfo As String = String.Empty

		Dim dBasis As Double
		' Declared as Single, so the distance is narrowed to single precision before it is added
		' to the Double basis.
		Dim dOffsetBasis As Single
		Try
			If nATRPeriods <= 0 Then nATRPeriods = DefaultATRPeriods

			Select Case nUnit
				Case IOrder.enuOffsetUnit.ATR : dOffsetBasis = dOffset * oDP.ATREx(nCalcRec - 1, nATRPeriods)
				' Percent is always taken of the prior bar's close, whatever the direction. For
				' example, 3 percent of a prior close of 50 is 1.5.
				Case IOrder.enuOffsetUnit.Percent : dOffsetBasis = (dOffset / 100) * oDP.Close(nCalcRec - 1)
				Case IOrder.enuOffsetUnit.Points : dOffsetBasis = dOffset
				Case IOrder.enuOffsetUnit.ActualValue, IOrder.enuOffsetUnit.Level : dBasis = dOffset
			End Select

			' The absolute units already set dBasis above and must skip this block. Otherwise the
			' direction would overwrite that price with a bar value plus a zero distance.
			If nUnit <> IOrder.enuOffsetUnit.Level And nUnit <> IOrder.enuOffsetUnit.ActualValue Then
				' An unlisted direction leaves dBasis at 0, and RoundPrice returns 0 unchanged.
				Select Case nDirection
					Case IOrder.enuOffsetDirection.AL : dBasis = oDP.Close(nCalcRec) + dOffsetBasis
					Case IOrder.enuOffsetDirection.AH : dBasis = oDP.High(nCalcRec) + dOffsetBasis
					Case IOrder.enuOffsetDirection.BL : dBasis = oDP.Close(nCalcRec) - dOffsetBasis
					Case IOrder.enuOffsetDirection.BH : dBasis = oDP.Low(nCalcRec) - dOffsetBasis
					Case IOrder.enuOffsetDirection.AFP : dBasis = dEntry + dOffsetBasis
					Case IOrder.enuOffsetDirection.BFP : dBasis = dEntry - dOffsetBasis
					Case IOrder.enuOffsetDirection.ACPB : dBasis = oDP.Close(nCalcRec - 1) + dOffsetBasis
					Case IOrder.enuOffsetDirection.AHPB : dBasis = oDP.High(nCalcRec - 1) + dOffsetBasis
					Case IOrder.enuOffsetDirection.BCPB : dBasis = oDP.Close(nCalcRec - 1) - dOffsetBasis
					Case IOrder.enuOffsetDirection.BLPB : dBasis = oDP.Low(nCalcRec - 1) - dOffsetBasis
					Case IOrder.enuOffsetDirection.BO : dBasis = oDP.Open(nCalcRec) - dOffsetBasis
					Case IOrder.enuOffsetDirection.AO : dBasis = oDP.Open(nCalcRec) + dOffsetBasis
				End Select
			End If

			If bRound Then
				GetPriceFromOffset = RoundPrice(dBasis, oDP.TickSize)
			Else
				GetPriceFromOffset = dBasis
			End If
		Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeErrInfo)
			modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeErrInfo, False)
		End Try
	End Function

	''' <summary>
	''' Does the same conversion as the overload above, but takes the bar values from an option
	''' contract when oOption is given. The contract is looked up by symbol in oDP's option data; if
	''' none is found, the function exits and returns 0.
	''' </summary>
	Public Shared Function GetPriceFromOffset(ByVal oDP As CNSDPBase, ByVal oOption As IOption, ByVal nCalcRec As Integer, ByVal nATRPeriods As Integer, ByVal dOffset As Double, ByVal nDirection As IOrder.enuOffsetDirection, ByVal nUnit As IOrder.enuOffsetUnit, ByVal dEntry As Double, ByVal bRound As Boolean) As Double
		Dim sNativeErrInfo As String = String.Empty

		Dim dBasis As Double
		Dim dOffsetBasis As Single
		Try
			If nATRPeriods <= 0 Then nATRPeriods = DefaultATRPeriods

			Dim lDate As Date
			Dim fOpen As Single
			Dim fHigh As Single
			Dim fLow As Single
			Dim fClose As Single
			Dim fPrevLow As Single
			Dim fPrevHigh As Single
			Dim fPrevClose As Single
			Dim oOC As IOptionContract

			If Not oOption Is Nothing Then
				oOC = oDP.OptionData.GetOptionContract(oOption.Symbol)

				If oOC Is Nothing Then Exit Function

				' For a contract from a real chain whose quote date matches the bar at nCalcRec,
				' the current quote fields (Open, High, Low, Last, PrevClose) are used, and the
				' GoTo skips the historical reads. The prior-bar high and low still come from
				' history.
				If oOC.Contract.IsFromRealChain Then
					lDate = oOC.Date
					If lDate.Date = oDP.Date(nCalcRec) Then
						fOpen = oOC.Open
						fHigh = oOC.High
						fLow = oOC.Low
						fClose = oOC.Last
						fPrevLow = oOC.HistLow(oDP, nCalcRec - 1)
						fPrevHigh = oOC.HistHigh(oDP, nCalcRec - 1)
						fPrevClose = oOC.PrevClose
						GoTo ContinueAfterOCLookup
					End If
				End If

				' Otherwise, including when the dates differ, all seven values come from the
				' contract's history at nCalcRec and nCalcRec - 1.
				fOpen = oOC.HistOpen(oDP, nCalcRec)
				fHigh = oOC.HistHigh(oDP, nCalcRec)
				fLow = oOC.HistLow(oDP, nCalcRec)
				fClose = oOC.HistClose(oDP, nCalcRec)
				fPrevLow = oOC.HistLow(oDP, nCalcRec - 1)
				fPrevHigh = oOC.HistHigh(oDP, nCalcRec - 1)
				fPrevClose = oOC.HistClose(oDP, nCalcRec - 1)
			Else
				' Without an option, the values are oDP's underlying bars, which the first
				' overload reads directly; here they are held as Single.
				fOpen = oDP.Open(nCalcRec)
				fHigh = oDP.High(nCalcRec)
				fLow = oDP.Low(nCalcRec)
				fClose = oDP.Close(nCalcRec)
				fPrevLow = oDP.Low(nCalcRec - 1)
				fPrevHigh = oDP.High(nCalcRec - 1)
				fPrevClose = oDP.Close(nCalcRec - 1)
			End If
' Both paths meet here. From this point the logic mirrors the first overload, using the gathered
' values.
ContinueAfterOCLookup:

			Select Case nUnit
				' ATR is still read from oDP's series even when the other values come from the
				' option contract. Percent uses fPrevClose, which is the option's previous close
				' when an option is given.
				Case IOrder.enuOffsetUnit.ATR : dOffsetBasis = dOffset * oDP.ATREx(nCalcRec - 1, nATRPeriods)
				Case IOrder.enuOffsetUnit.Percent : dOffsetBasis = (dOffset / 100) * fPrevClose
				Case IOrder.enuOffsetUnit.Points : dOffsetBasis = dOffset
				Case IOrder.enuOffsetUnit.ActualValue, IOrder.enuOffsetUnit.Level : dBasis = dOffset
			End Select

			If nUnit <> IOrder.enuOffsetUnit.Level And nUnit <> IOrder.enuOffsetUnit.ActualValue Then
				Select Case nDirection
					Case IOrder.enuOffsetDirection.AL : dBasis = fClose + dOffsetBasis
					Case IOrder.enuOffsetDirection.AH : dBasis = fHigh + dOffsetBasis
					Case IOrder.enuOffsetDirection.BL : dBasis = fClose - dOffsetBasis
					Case IOrder.enuOffsetDirection.BH : dBasis = fLow - dOffsetBasis
					Case IOrder.enuOffsetDirection.AFP : dBasis = dEntry + dOffsetBasis
					Case IOrder.enuOffsetDirection.BFP : dBasis = dEntry - dOffsetBasis
					Case IOrder.enuOffsetDirection.ACPB : dBasis = fPrevClose + dOffsetBasis
					Case IOrder.enuOffsetDirection.AHPB : dBasis = fPrevHigh + dOffsetBasis
					Case IOrder.enuOffsetDirection.BCPB : dBasis = fPrevClose - dOffsetBasis
					Case IOrder.enuOffsetDirection.BLPB : dBasis = fPrevLow - dOffsetBasis
					Case IOrder.enuOffsetDirection.BO : dBasis = fOpen - dOffsetBasis
					Case IOrder.enuOffsetDirection.AO : dBasis = fOpen + dOffsetBasis
				End Select
			End If

			' The rounding step uses oDP's tick size whether the prices came from the option or
			' from the underlying.
			If bRound Then
				GetPriceFromOffset = RoundPrice(dBasis, oDP.TickSize)
			Else
				GetPriceFromOffset = dBasis
			End If
		Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeErrInfo)
			modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeErrInfo, False)
		End Try
	End Function

	''' <summary>
	''' Snaps dLevel to the nearest multiple of dTickSize. A zero level or a non-positive tick size
	''' comes back unchanged. An OverflowException during the conversion also returns dLevel
	''' unchanged. The inner Try catches only OverflowException; any other exception reaches the
	''' outer filtered Catch.
	''' </summary>
	Public Shared Function RoundPrice(ByVal dLevel As Double, ByVal dTickSize As Double) As Double
		Dim sNativeErrInfo As String = String.Empty

		Dim nDecimalPlaces As Integer
		Dim lResult As Long
		Try
			Try
				If dLevel = 0 Then
					RoundPrice = dLevel
					Exit Function
				End If

				If dTickSize <= 0 Then
					RoundPrice = dLevel
					Exit Function
				End If

				' Decimal places are counted from the characters after the '.' in the tick size's
				' text: 0.01 gives 2 and 0.05 gives 2. For text without a '.', such as 1, IndexOf
				' returns -1 and the whole text length is used, which is 1 here. The count only
				' trims floating-point noise in the final product.
				nDecimalPlaces = dTickSize.ToString().Substring(dTickSize.ToString().IndexOf(".") + 1).Length

				' Assigning the Double quotient to a Long rounds it to the nearest whole number,
				' with halves going to even. Example: 10.237 with tick 0.05 gives 204.74, then
				' 205, so 10.25. Another: 10.125 with tick 0.25 gives exactly 40.5, which becomes
				' 40, so 10.00. A quotient beyond the Long range throws OverflowException.
				lResult = dLevel / dTickSize
				RoundPrice = Math.Round(lResult * dTickSize, nDecimalPlaces)
			Catch exOverflow As OverflowException
				RoundPrice = dLevel
			End Try
		Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeErrInfo)
			modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeErrInfo, False)
		End Try
	End Function

	''' <summary>
	''' Wraps oDP.FindRecordByDate. Empty data gives -1. A date that is not found but falls on or
	''' before the first record's date is clamped to record 0, provided it is later than the cutoff
	''' date written in the condition. A missing date later than the first record keeps the negative
	''' value the lookup returned.
	''' </summary>
	Public Shared Function FindRecordByDate(ByVal oDP As CNSDPBase, ByVal dDate As Date) As Integer
		Dim sNativeErrInfo As String = String.Empty

		Dim nRec As Integer
		Try
			If oDP.NumRec <= 0 Then
				FindRecordByDate = -1
				Exit Function
			End If

			nRec = oDP.FindRecordByDate(dDate)
			' And evaluates all three tests, so Date(0) is read even when the lookup succeeded;
			' the NumRec check above guarantees that record 0 exists.
			If nRec < 0 And dDate > #1/1/1970# And oDP.Date(0) >= dDate Then
				nRec = 0
			End If

			FindRecordByDate = nRec
		Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeErrInfo)
			modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeErrInfo, False)
		End Try
	End Function

	''' <summary>
	''' Builds the order support for a paper-based client: four actions, seven order types, the
	''' single default route, and the Day and GTC time-in-force values. Every type is registered for
	''' EQ, OP, CX, IX, FU and FX. BC and BD receive only the types that IsMarketOrder accepts,
	''' which among these seven are BOO, MARKET, MARKETONOPEN and MARKETONCLOSE.
	''' </summary>
	Public Shared Function GetBaseOrderSupport() As IOrderSupport
		Dim sNativeErrInfo As String = String.Empty

		Try
			' VB array bounds are upper indexes: tActions(3) holds four entries, tRoutes(0) one,
			' tTIFs(1) two, and ReDim tOrderType(6) seven.
			Dim tActions(3) As IOrder.enuOrderAction
			Dim tOrderType() As IOrder.enuOrderType
			Dim tRoutes(0) As String
			Dim tTIFs(1) As IOrder.enuTimeInForce
			Dim oOrderSupport As IOrderSupport
			ReDim tOrderType(6)

			tActions(0) = IOrder.enuOrderAction.Buy
			tActions(1) = IOrder.enuOrderAction.Sell
			tActions(2) = IOrder.enuOrderAction.Short
			tActions(3) = IOrder.enuOrderAction.Cover

			tOrderType(0) = IOrder.enuOrderType.ORDTYP_BOO
			tOrderType(1) = IOrder.enuOrderType.ORDTYP_LIMIT
			tOrderType(2) = IOrder.enuOrderType.ORDTYP_MARKET
			tOrderType(3) = IOrder.enuOrderType.ORDTYP_MARKETONOPEN
			tOrderType(4) = IOrder.enuOrderType.ORDTYP_MARKETONCLOSE
			tOrderType(5) = IOrder.enuOrderType.ORDTYP_STOPLIMIT
			tOrderType(6) = IOrder.enuOrderType.ORDTYP_STOPMARKET

			tRoutes(0) = COrderUtils.DefaultRoute

			tTIFs(0) = IOrder.enuTimeInForce.Day
			tTIFs(1) = IOrder.enuTimeInForce.GTC

			Dim nType As IOrder.enuOrderType
			oOrderSupport = New COrderSupport("Paper")

			oOrderSupport.PaperBased = True

			oOrderSupport.DefaultRoute = COrderUtils.DefaultRoute
			oOrderSupport.AllorNone = False

			For Each nType In tOrderType
				oOrderSupport.AddOrderTypeSupport(enuSymbolType.EQ, nType, tActions, tRoutes, tTIFs, False)
				oOrderSupport.AddOrderTypeSupport(enuSymbolType.OP, nType, tActions, tRoutes, tTIFs, False)
				oOrderSupport.AddOrderTypeSupport(enuSymbolType.CX, nType, tActions, tRoutes, tTIFs, False)
				oOrderSupport.AddOrderTypeSupport(enuSymbolType.IX, nType, tActions, tRoutes, tTIFs, False)
				oOrderSupport.AddOrderTypeSupport(enuSymbolType.FU, nType, tActions, tRoutes, tTIFs, False)
				oOrderSupport.AddOrderTypeSupport(enuSymbolType.FX, nType, tActions, tRoutes, tTIFs, False)
				' Only four of the seven types pass this test, so limit and stop types are never
				' registered for BC and BD.
				If IsMarketOrder(nType) OrElse nType = IOrder.enuOrderType.ORDTYP_BOO Then
					oOrderSupport.AddOrderTypeSupport(enuSymbolType.BC, nType, tActions, tRoutes, tTIFs, False)
					oOrderSupport.AddOrderTypeSupport(enuSymbolType.BD, nType, tActions, tRoutes, tTIFs, False)
				End If
			Next

			GetBaseOrderSupport = oOrderSupport
		Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeErrInfo)
			modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeErrInfo, False)
		End Try
	End Function

	''' <summary>
	''' Prices a fill on oDP's bar at nRec through the core overload. An nRec past the last record
	''' exits with the default 0.
	''' </summary>
	Public Shared Function GetFillPrice(ByVal oDP As CNSDPBase, ByVal nRec As Integer, ByVal nOrderType As IOrder.enuOrderType, ByVal nOrderAction As IOrder.enuOrderAction, ByVal bProfitStop As Boolean, ByVal dStopPrice As Double, ByVal dLimitPrice As Double, ByVal fCloseableQuantity As Single, ByVal bStrategy As Boolean) As Double
		Dim sNativeErrInfo As String = String.Empty

		Dim dFillPrice As Double
		Try
			If nRec > oDP.NumRec - 1 Then Exit Function

			dFillPrice = GetFillPrice(nOrderType, nOrderAction, bProfitStop, dStopPrice, dLimitPrice, fCloseableQuantity, oDP.Open(nRec), oDP.High(nRec), oDP.Low(nRec), oDP.Close(nRec), bStrategy)

			GetFillPrice = dFillPrice
		Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeErrInfo)
			modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeErrInfo, False)
		End Try
	End Function

	''' <summary>
	''' Converts each of the underlying bar's open, high, low and close into an option price for the
	''' bar's date, the call flag, the strike and the expiry. It then prices the fill from those
	''' four values with the core overload. oOption must not be Nothing, as its members are read
	''' directly.
	''' </summary>
	Public Shared Function GetFillPrice(ByVal oDP As CNSDPBase, ByVal oOption As IOption, ByVal nRec As Integer, ByVal nOrderType As IOrder.enuOrderType, ByVal nOrderAction As IOrder.enuOrderAction, ByVal bProfitStop As Boolean, ByVal dStopPrice As Double, ByVal dLimitPrice As Double, ByVal fCloseableQuantity As Single, ByVal bStrategy As Boolean) As Double
		Dim sNativeErrInfo As String = String.Empty

		Dim dOpen As Double
		Dim dHigh As Double
		Dim dLow As Double
		Dim dClose As Double
		Dim dFillPrice As Double

		Try
			If nRec > oDP.NumRec - 1 Then Exit Function

			dOpen = oDP.OptionData.OptionPrice(oDP.Date(nRec), oOption.Call, oOption.StrikePrice, oOption.ExpirationDate, oDP.Open(nRec))
			dHigh = oDP.OptionData.OptionPrice(oDP.Date(nRec), oOption.Call, oOption.StrikePrice, oOption.ExpirationDate, oDP.High(nRec))
			dLow = oDP.OptionData.OptionPrice(oDP.Date(nRec), oOption.Call, oOption.StrikePrice, oOption.ExpirationDate, oDP.Low(nRec))
			dClose = oDP.OptionData.OptionPrice(oDP.Date(nRec), oOption.Call, oOption.StrikePrice, oOption.ExpirationDate, oDP.Close(nRec))

			dFillPrice = GetFillPrice(nOrderType, nOrderAction, bProfitStop, dStopPrice, dLimitPrice, fCloseableQuantity, dOpen, dHigh, dLow, dClose, bStrategy)

			GetFillPrice = dFillPrice
		Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeErrInfo)
			modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeErrInfo, False)
		End Try
	End Function

	''' <summary>
	''' Core fill model: for an order that has triggered on a bar, it picks the fill price from the
	''' bar's open, high, low and close. Types without a case, such as STOPLIMIT and trailing stops,
	''' return 0; STOPLIMIT is priced only by the overload that takes an order class.
	''' </summary>
	Public Shared Function GetFillPrice(ByVal nOrderType As IOrder.enuOrderType, ByVal nOrderAction As IOrder.enuOrderAction, ByVal bProfitStop As Boolean, ByVal dStopPrice As Double, ByVal dLimitPrice As Double, ByVal fCloseableQuantity As Single, ByVal dOpenPrice As Double, ByVal dHighPrice As Double, ByVal dLowPrice As Double, ByVal dClosePrice As Double, ByVal bStrategy As Boolean) As Double
		Dim sNativeErrInfo As String = String.Empty

		Dim dFillPrice As Double
		Dim bIsLongOrder As Boolean
		Try
			Select Case nOrderType
				Case IOrder.enuOrderType.ORDTYP_MARKET
					' With no stop price, a plain market order fills at the open for strategy runs
					' and at the close otherwise.
					If dStopPrice = 0 Then
						If bStrategy Then
							dFillPrice = dOpenPrice
						Else
							dFillPrice = dClosePrice
						End If
					Else
						' With a stop price and an open position, the sign of fCloseableQuantity
						' gives the side; positive means long. For a loss stop (bProfitStop
						' False), a long fills at the stop when the bar opens at or above it and
						' its low reaches it, and a short fills at the stop when the bar opens at
						' or below it and its high reaches it. Any other case, such as a gap
						' through the stop, fills at the open. Example: long with stop 48, open 49
						' and low 47.5 fills at 48; an open of 47 fills at 47.
						If fCloseableQuantity <> 0 Then
							bIsLongOrder = fCloseableQuantity > 0
							If Not bProfitStop Then
								If CompareDoubles(dOpenPrice, dStopPrice, 0.00001) <= 0 And CompareDoubles(dHighPrice, dStopPrice, 0.00001) >= 0 And Not bIsLongOrder Then
									dFillPrice = dStopPrice
								ElseIf CompareDoubles(dOpenPrice, dStopPrice, 0.00001) >= 0 And CompareDoubles(dLowPrice, dStopPrice, 0.00001) <= 0 And bIsLongOrder Then
									dFillPrice = dStopPrice
								Else
									dFillPrice = dOpenPrice
								End If
							Else
								' A profit stop swaps the sides: a long fills at the stop when the
								' bar opens at or below it and its high reaches it, and a short
								' fills at the stop when the bar opens at or above it and its low
								' reaches it.
								If CompareDoubles(dOpenPrice, dStopPrice, 0.00001) <= 0 And CompareDoubles(dHighPrice, dStopPrice, 0.00001) >= 0 And bIsLongOrder Then
									dFillPrice = dStopPrice
								ElseIf CompareDoubles(dOpenPrice, dStopPrice, 0.00001) >= 0 And CompareDoubles(dLowPrice, dStopPrice, 0.00001) <= 0 And Not bIsLongOrder Then
									dFillPrice = dStopPrice
								Else
									dFillPrice = dOpenPrice
								End If
							End If
						Else
							' With no position, the stop acts like a stop-market. Sell and Short
							' take the open if it is at or below the stop, and every other action
							' takes the open if it is at or above the stop. Example: a sell with
							' stop 48 fills at 47 when the open is 47, and at 48 when the open is
							' 49.
							dFillPrice = dStopPrice
							If nOrderAction = IOrder.enuOrderAction.Sell Or nOrderAction = IOrder.enuOrderAction.Short Then
								If CompareDoubles(dOpenPrice, dFillPrice, 0.00001) <= 0 Then dFillPrice = dOpenPrice
							Else
								If CompareDoubles(dOpenPrice, dFillPrice, 0.00001) >= 0 Then dFillPrice = dOpenPrice
							End If
						End If
					End If

				' On-open and bar-on-open types fill at the open, and on-close fills at the close,
				' with no price check.
				Case IOrder.enuOrderType.ORDTYP_MARKETONOPEN
					dFillPrice = dOpenPrice

				Case IOrder.enuOrderType.ORDTYP_BOO
					dFillPrice = dOpenPrice

				Case IOrder.enuOrderType.ORDTYP_MARKETONCLOSE
					dFillPrice = dClosePrice

				' Uses the same gap rule as the flat-position stop above: the fill is whichever of
				' the stop and the open is worse for the order's side.
				Case IOrder.enuOrderType.ORDTYP_STOPMARKET
					dFillPrice = dStopPrice
					If nOrderAction = IOrder.enuOrderAction.Sell Or nOrderAction = IOrder.enuOrderAction.Short Then
						If CompareDoubles(dOpenPrice, dFillPrice, 0.00001) <= 0 Then dFillPrice = dOpenPrice
					Else
						If CompareDoubles(dOpenPrice, dFillPrice, 0.00001) >= 0 Then dFillPrice = dOpenPrice
					End If

				' Without a stop price, Buy and Cover fill at the open when it is at or below the
				' limit, and Sell and Short fill at the open when it is at or above the limit;
				' otherwise the fill is at the limit. Example: a buy limit of 20 fills at 19.5
				' when the open is 19.5, and at 20 when the open is 20.5. Whether the bar reached
				' the limit is not tested here.
				Case IOrder.enuOrderType.ORDTYP_LIMIT
					If dStopPrice <= 0 Then
						If (nOrderAction = IOrder.enuOrderAction.Buy Or nOrderAction = IOrder.enuOrderAction.Cover) And CompareDoubles(dOpenPrice, dLimitPrice, 0.00001) <= 0 Then
							dFillPrice = dOpenPrice
						ElseIf (nOrderAction = IOrder.enuOrderAction.Sell Or nOrderAction = IOrder.enuOrderAction.Short) And CompareDoubles(dOpenPrice, dLimitPrice, 0.00001) >= 0 Then
							dFillPrice = dOpenPrice
						Else
							dFillPrice = dLimitPrice
						End If
					Else
						' With a positive stop price, a Buy or Cover fills at the stop only when
						' the limit is at or above it, and any other action fills at the stop only
						' when the limit is at or below it; otherwise dFillPrice stays 0. Example:
						' a buy with limit 21 and stop 20.5 gives 20.5, while a limit of 20 gives
						' 0.
						If (nOrderAction = IOrder.enuOrderAction.Buy Or nOrderAction = IOrder.enuOrderAction.Cover) Then
							If CompareDoubles(dLimitPrice, dStopPrice, 0.00001) >= 0 Then
								dFillPrice = dStopPrice
							End If
						Else
							If CompareDoubles(dLimitPrice, dStopPrice, 0.00001) <= 0 Then
								dFillPrice = dStopPrice
							End If
						End If
					End If

				Case IOrder.enuOrderType.ORDTYP_LIMITONOPEN
					' Follows the same rules as LIMIT, except that the stop test is a tolerant
					' comparison with zero rather than a plain <= 0.
					If CompareDoubles(dStopPrice, 0, 0.00001) <= 0 Then
						If (nOrderAction = IOrder.enuOrderAction.Buy Or nOrderAction = IOrder.enuOrderAction.Cover) And CompareDoubles(dOpenPrice, dLimitPrice, 0.00001) <= 0 Then
							dFillPrice = dOpenPrice
						ElseIf (nOrderAction = IOrder.enuOrderAction.Sell Or nOrderAction = IOrder.enuOrderAction.Short) And CompareDoubles(dOpenPrice, dLimitPrice, 0.00001) >= 0 Then
							dFillPrice = dOpenPrice
						Else
							dFillPrice = dLimitPrice
						End If
					Else
						If (nOrderAction = IOrder.enuOrderAction.Buy Or nOrderAction = IOrder.enuOrderAction.Cover) Then
							If CompareDoubles(dLimitPrice, dStopPrice, 0.00001) >= 0 Then
								dFillPrice = dStopPrice
							End If
						Else
							If CompareDoubles(dLimitPrice, dStopPrice, 0.00001) <= 0 Then
								dFillPrice = dStopPrice
							End If
						End If
					End If

			End Select

			GetFillPrice = dFillPrice
		Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeErrInfo)
			modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeErrInfo, False)
		End Try
	End Function

	''' <summary>
	''' Extended fill model that takes the order class and three stop flags. It matches the overload
	''' above except in two places: how a market order with a stop and an open position chooses
	''' between the loss and profit rules, and an added STOPLIMIT case. Here bLossStop True
	''' corresponds to bProfitStop False there.
	''' </summary>
	Public Shared Function GetFillPrice(ByVal nOrderClass As IOrder.enuOrderClass, ByVal nOrderType As IOrder.enuOrderType, ByVal nOrderAction As IOrder.enuOrderAction, ByVal bLossStop As Boolean, ByVal bPositionStop As Boolean, ByVal bDirection As Boolean, ByVal dStopPrice As Double, ByVal dLimitPrice As Double, ByVal fCloseableQuantity As Single, ByVal dOpenPrice As Double, ByVal dHighPrice As Double, ByVal dLowPrice As Double, ByVal dClosePrice As Double, ByVal bStrategy As Boolean) As Double
		Dim sNativeErrInfo As String = String.Empty

		Dim dFillPrice As Double
		Dim bIsLongOrder As Boolean
		Try
			Select Case nOrderType
				Case IOrder.enuOrderType.ORDTYP_MARKET
					If dStopPrice = 0 Then
						If bStrategy Then
							dFillPrice = dOpenPrice
						Else
							dFillPrice = dClosePrice
						End If
					Else
						If fCloseableQuantity <> 0 Then
							bIsLongOrder = fCloseableQuantity > 0
							Dim bEquityOrCall As Boolean
							' True for the Equity and CallOption classes, False for puts, spreads
							' and any other class.
							bEquityOrCall = (nOrderClass = IOrder.enuOrderClass.Equity Or nOrderClass = IOrder.enuOrderClass.CallOption)
							' When bPositionStop is False, control falls to the ElseIf below,
							' where bLossStop alone chooses the rule; only position stops consult
							' bDirection and the order class.
							If bPositionStop Then
								' The eight alternatives hold exactly when an even number of
								' bIsLongOrder, bDirection, bLossStop and bEquityOrCall are
								' True, that is, when their Xor is False. In that case the
								' loss-stop price rule below is used, otherwise the
								' profit-stop rule. Example: a long position with bDirection
								' True, a loss stop and Equity class has four Trues and takes
								' the loss rule. A put in the same setup has three Trues and
								' takes the profit rule.
								If (bIsLongOrder = True AndAlso bDirection = True AndAlso bLossStop = True AndAlso bEquityOrCall = True) OrElse (bIsLongOrder = True AndAlso bDirection = True AndAlso bLossStop = False AndAlso bEquityOrCall = False) OrElse (bIsLongOrder = True AndAlso bDirection = False AndAlso bLossStop = True AndAlso bEquityOrCall = False) OrElse (bIsLongOrder = True AndAlso bDirection = False AndAlso bLossStop = False AndAlso bEquityOrCall = True) OrElse (bIsLongOrder = False AndAlso bDirection = True AndAlso bLossStop = True AndAlso bEquityOrCall = False) OrElse (bIsLongOrder = False AndAlso bDirection = True AndAlso bLossStop = False AndAlso bEquityOrCall = True) OrElse (bIsLongOrder = False AndAlso bDirection = False AndAlso bLossStop = True AndAlso bEquityOrCall = True) OrElse (bIsLongOrder = False AndAlso bDirection = False AndAlso bLossStop = False AndAlso bEquityOrCall = False) Then
									' This branch is the loss rule, identical to the bProfitStop
									' False branch of the overload above.
									If CompareDoubles(dOpenPrice, dStopPrice, 0.00001) <= 0 And CompareDoubles(dHighPrice, dStopPrice, 0.00001) >= 0 And Not bIsLongOrder Then
										dFillPrice = dStopPrice
									ElseIf CompareDoubles(dOpenPrice, dStopPrice, 0.00001) >= 0 And CompareDoubles(dLowPrice, dStopPrice, 0.00001) <= 0 And bIsLongOrder Then
										dFillPrice = dStopPrice
									Else
										dFillPrice = dOpenPrice
									End If
								Else
									' Profit rule: the sides are swapped relative to the loss
									' rule.
									If CompareDoubles(dOpenPrice, dStopPrice, 0.00001) <= 0 And CompareDoubles(dHighPrice, dStopPrice, 0.00001) >= 0 And bIsLongOrder Then
										dFillPrice = dStopPrice
									ElseIf CompareDoubles(dOpenPrice, dStopPrice, 0.00001) >= 0 And CompareDoubles(dLowPrice, dStopPrice, 0.00001) <= 0 And Not bIsLongOrder Then
										dFillPrice = dStopPrice
									Else
										dFillPrice = dOpenPrice
									End If
								End If
							ElseIf bLossStop Then
								' For stops that are not position stops, the loss rule applies
								' when bLossStop is True and the profit rule otherwise, regardless
								' of bDirection or nOrderClass.
								If CompareDoubles(dOpenPrice, dStopPrice, 0.00001) <= 0 And CompareDoubles(dHighPrice, dStopPrice, 0.00001) >= 0 And Not bIsLongOrder Then
									dFillPrice = dStopPrice
								ElseIf CompareDoubles(dOpenPrice, dStopPrice, 0.00001) >= 0 And CompareDoubles(dLowPrice, dStopPrice, 0.00001) <= 0 And bIsLongOrder Then
									dFillPrice = dStopPrice
								Else
									dFillPrice = dOpenPrice
								End If
							Else
								If CompareDoubles(dOpenPrice, dStopPrice, 0.00001) <= 0 And CompareDoubles(dHighPrice, dStopPrice, 0.00001) >= 0 And bIsLongOrder Then
									dFillPrice = dStopPrice
								ElseIf CompareDoubles(dOpenPrice, dStopPrice, 0.00001) >= 0 And CompareDoubles(dLowPrice, dStopPrice, 0.00001) <= 0 And Not bIsLongOrder Then
									dFillPrice = dStopPrice
								Else
									dFillPrice = dOpenPrice
								End If
							End If
						Else
							' Flat position: uses the same stop-market rule as the overload above.
							dFillPrice = dStopPrice
							If nOrderAction = IOrder.enuOrderAction.Sell Or nOrderAction = IOrder.enuOrderAction.Short Then
								If CompareDoubles(dOpenPrice, dFillPrice, 0.00001) <= 0 Then dFillPrice = dOpenPrice
							Else
								If CompareDoubles(dOpenPrice, dFillPrice, 0.00001) >= 0 Then dFillPrice = dOpenPrice
							End If
						End If
					End If

				Case IOrder.enuOrderType.ORDTYP_MARKETONOPEN
					dFillPrice = dOpenPrice

				Case IOrder.enuOrderType.ORDTYP_BOO
					dFillPrice = dOpenPrice

				Case IOrder.enuOrderType.ORDTYP_MARKETONCLOSE
					dFillPrice = dClosePrice

				Case IOrder.enuOrderType.ORDTYP_STOPMARKET
					dFillPrice = dStopPrice
					If nOrderAction = IOrder.enuOrderAction.Sell Or nOrderAction = IOrder.enuOrderAction.Short Then
						If CompareDoubles(dOpenPrice, dFillPrice, 0.00001) <= 0 Then dFillPrice = dOpenPrice
					Else
						If CompareDoubles(dOpenPrice, dFillPrice, 0.00001) >= 0 Then dFillPrice = dOpenPrice
					End If

				Case IOrder.enuOrderType.ORDTYP_LIMIT
					If dStopPrice <= 0 Then
						If (nOrderAction = IOrder.enuOrderAction.Buy Or nOrderAction = IOrder.enuOrderAction.Cover) And CompareDoubles(dOpenPrice, dLimitPrice, 0.00001) <= 0 Then
							dFillPrice = dOpenPrice
						ElseIf (nOrderAction = IOrder.enuOrderAction.Sell Or nOrderAction = IOrder.enuOrderAction.Short) And CompareDoubles(dOpenPrice, dLimitPrice, 0.00001) >= 0 Then
							dFillPrice = dOpenPrice
						Else
							dFillPrice = dLimitPrice
						End If
					Else
						If (nOrderAction = IOrder.enuOrderAction.Buy Or nOrderAction = IOrder.enuOrderAction.Cover) Then
							If CompareDoubles(dLimitPrice, dStopPrice, 0.00001) >= 0 Then
								dFillPrice = dStopPrice
							End If
						Else
							If CompareDoubles(dLimitPrice, dStopPrice, 0.00001) <= 0 Then
								dFillPrice = dStopPrice
							End If
						End If
					End If

				Case IOrder.enuOrderType.ORDTYP_LIMITONOPEN
					If CompareDoubles(dStopPrice, 0, 0.00001) <= 0 Then
						If (nOrderAction = IOrder.enuOrderAction.Buy Or nOrderAction = IOrder.enuOrderAction.Cover) And CompareDoubles(dOpenPrice, dLimitPrice, 0.00001) <= 0 Then
							dFillPrice = dOpenPrice
						ElseIf (nOrderAction = IOrder.enuOrderAction.Sell Or nOrderAction = IOrder.enuOrderAction.Short) And CompareDoubles(dOpenPrice, dLimitPrice, 0.00001) >= 0 Then
							dFillPrice = dOpenPrice
						Else
							dFillPrice = dLimitPrice
						End If
					Else
						If (nOrderAction = IOrder.enuOrderAction.Buy Or nOrderAction = IOrder.enuOrderAction.Cover) Then
							If CompareDoubles(dLimitPrice, dStopPrice, 0.00001) >= 0 Then
								dFillPrice = dStopPrice
							End If
						Else
							If CompareDoubles(dLimitPrice, dStopPrice, 0.00001) <= 0 Then
								dFillPrice = dStopPrice
							End If
						End If
					End If

				' Here STOPLIMIT is priced like a limit without a stop, and dStopPrice is not
				' used. Buy and Cover take the open when it is at or below the limit, Sell and
				' Short take the open when it is at or above the limit, and otherwise the fill is
				' at the limit. Example: a sell with limit 30 fills at 30.4 when the open is 30.4.
				Case IOrder.enuOrderType.ORDTYP_STOPLIMIT
					If (nOrderAction = IOrder.enuOrderAction.Buy Or nOrderAction = IOrder.enuOrderAction.Cover) And CompareDoubles(dOpenPrice, dLimitPrice, 0.00001) <= 0 Then
						dFillPrice = dOpenPrice
					ElseIf (nOrderAction = IOrder.enuOrderAction.Sell Or nOrderAction = IOrder.enuOrderAction.Short) And CompareDoubles(dOpenPrice, dLimitPrice, 0.00001) >= 0 Then
						dFillPrice = dOpenPrice
					Else
						dFillPrice = dLimitPrice
					End If

			End Select

			GetFillPrice = dFillPrice
		Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeErrInfo)
			modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeErrInfo, False)
		End Try
	End Function

	''' <summary>
	''' These seven events mean not live: NONE, RPLP, CANCELD, REJECTED, CNR, RPLR and FILLED. Every
	''' other event, such as ACKED, LIVE, ENTER, SUBMIT, STOPPED, REMOVE and PENDCANCEL, counts as
	''' live.
	''' </summary>
	Public Shared Function IsOrderLive(ByVal nOrderEvent As IOrder.enuOrderEvent) As Boolean
		Dim sNativeErrInfo As String = String.Empty

		Try
			Select Case nOrderEvent
				Case IOrder.enuOrderEvent.OENTEVT_NONE, IOrder.enuOrderEvent.OENTEVT_RPLP, IOrder.enuOrderEvent.OENTEVT_CANCELD, IOrder.enuOrderEvent.OENTEVT_REJECTED, _
				  IOrder.enuOrderEvent.OENTEVT_CNR, IOrder.enuOrderEvent.OENTEVT_RPLR, IOrder.enuOrderEvent.OENTEVT_FILLED
					IsOrderLive = False
				Case Else
					IsOrderLive = True
			End Select
		Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeErrInfo)
			modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeErrInfo, False)
		End Try
	End Function

	''' <summary>
	''' Uses the same not-live list as IsOrderLive plus ENTER and SUBMIT, so an order in ENTER or
	''' SUBMIT counts as live but not replaceable. ACKED, LIVE, STOPPED, REMOVE and PENDCANCEL count
	''' as replaceable.
	''' </summary>
	Public Shared Function IsOrderReplaceable(ByVal nOrderEvent As IOrder.enuOrderEvent) As Boolean
		Dim sNativeErrInfo As String = String.Empty

		Try
			Select Case nOrderEvent
				Case IOrder.enuOrderEvent.OENTEVT_ENTER, IOrder.enuOrderEvent.OENTEVT_SUBMIT, IOrder.enuOrderEvent.OENTEVT_RPLP, IOrder.enuOrderEvent.OENTEVT_CANCELD, IOrder.enuOrderEvent.OENTEVT_REJECTED, _
				  IOrder.enuOrderEvent.OENTEVT_CNR, IOrder.enuOrderEvent.OENTEVT_RPLR, IOrder.enuOrderEvent.OENTEVT_FILLED, IOrder.enuOrderEvent.OENTEVT_NONE
					IsOrderReplaceable = False
				Case Else
					IsOrderReplaceable = True
			End Select
		Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeErrInfo)
			modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeErrInfo, False)
		End Try
	End Function

	''' <summary>
	''' Fits a straight line through (dDate1, fPrice1) and (dDate2, fPrice2) and evaluates it at
	''' dCalcDate into fFulcrumLevel. The dates are first converted to positions by the trade period
	''' for oDP's periodicity and compression. Returns True on success; on any failed check,
	''' fFulcrumLevel keeps the value the caller passed. Example: positions 100 and 110 with prices
	''' 20 and 25 give a slope of 0.5 per period, so position 114 gives 0.5 * 14 + 20 = 27.
	''' </summary>
	Public Shared Function CalculateFulcrumLevel(ByVal oDP As CNSDPBase, ByVal dDate1 As Date, ByVal dDate2 As Date, ByVal fPrice1 As Single, ByVal fPrice2 As Single, ByVal dCalcDate As Date, ByRef fFulcrumLevel As Single) As Boolean
		Dim sNativeErrInfo As String = String.Empty

		Dim TPC As INSTradePeriodPC
		Dim lDate1 As Long
		Dim lDate2 As Long
		Dim lCalcDate As Long
		Dim fPeriodSlope As Single
		Try
			If oDP Is Nothing OrElse oDP.NumRec <= 0 Then
				CalculateFulcrumLevel = False
				Exit Function
			End If

			If oDP.Periodicity = enuPeriodicity.None Then
				CalculateFulcrumLevel = False
				Exit Function
			End If

			' A Nothing trade period from oDP ends the function with False before any date is
			' converted.
			TPC = oDP.TradePeriod(oDP.Periodicity, oDP.Compression)
			If TPC Is Nothing Then
				CalculateFulcrumLevel = False
				Exit Function
			End If

			lDate1 = TPC.ConvertDateToTBO(dDate1)
			lDate2 = TPC.ConvertDateToTBO(dDate2)
			lCalcDate = TPC.ConvertDateToTBO(dCalcDate)

			' Equal positions would divide by zero, and a converted position of zero or less is
			' rejected for each of the three dates. Or evaluates every test.
			If lDate2 - lDate1 = 0 Or lDate1 <= 0 Or lDate2 <= 0 Or lCalcDate <= 0 Then
				CalculateFulcrumLevel = False
				Exit Function
			End If

			' A Single divided by a Long gives a Single slope, so the result has single precision.
			' A dCalcDate outside the two dates extends the line beyond them.
			fPeriodSlope = (fPrice2 - fPrice1) / (lDate2 - lDate1)
			fFulcrumLevel = fPeriodSlope * (lCalcDate - lDate1) + fPrice1

			CalculateFulcrumLevel = True
		Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeErrInfo)
			modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeErrInfo, False)
		End Try
	End Function

End Class
