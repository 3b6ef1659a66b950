Imports VTBase80

''' <summary>
''' Values of a position made of stock and option legs.
''' </summary>
Public Class CTradeStats

	''' <summary>
	''' What the position is worth on dDate when the underlying trades at fUnderlyingPrice: stock
	''' legs at that price, option legs at their intrinsic value (call max(0, S - K), put
	''' max(0, K - S)), each times its quantity.
	''' </summary>
	Public Shared Function PositionValue(ByVal colPositions As List(Of CPositionInfo), ByVal oDP As CNSDPBase, ByVal dDate As Date, ByVal fUnderlyingPrice As Single) As Single
		Dim fValue As Single
		Dim fLeg As Single

		If colPositions Is Nothing Then Return 0
		For Each oPosition As CPositionInfo In colPositions
			If oPosition.SymbolType = enuSymbolType.Option AndAlso Not (oPosition.Contract Is Nothing) Then
				If oPosition.Contract.Call Then
					fLeg = Math.Max(0, fUnderlyingPrice - oPosition.Contract.StrikePrice)
				Else
					fLeg = Math.Max(0, oPosition.Contract.StrikePrice - fUnderlyingPrice)
				End If
			Else
				fLeg = fUnderlyingPrice
			End If
			fValue += fLeg * oPosition.Quantity
		Next
		Return fValue
	End Function

	''' <summary>
	''' What the position cost when it was entered: each leg's entry price times its quantity.
	''' </summary>
	Public Shared Function PositionValueAtEntry(ByVal colPositions As List(Of CPositionInfo)) As Single
		Dim fValue As Single

		If colPositions Is Nothing Then Return 0
		For Each oPosition As CPositionInfo In colPositions
			fValue += oPosition.EntryPrice * oPosition.Quantity
		Next
		Return fValue
	End Function

End Class
