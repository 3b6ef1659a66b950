' Holds one underlying's option data: a live call/put chain keyed by contract symbol, a separate
' historical chain of contracts built for past dates, and a date-ordered array of modeled history
' records. Date lookups into the history array pick the record on or before the requested date and
' feed the volume, open interest, implied volatility and option price results. The live chain is
' filled between BeginChainUpdate and EndChainUpdate, by AddContract/UpdateContract, or from an
' XML file by Load. Sort copies it into snapshot arrays, which are grouped by expiration for
' strike-offset contract selection. History must arrive through BeginAddHistory, AddHistoryRecord
' and EndAddHistory in that order, and moCallChain, moHistCallChain and matHistory serve as the
' locks for their respective state.
Imports System.Runtime.InteropServices
Imports System.Xml
Imports VTBase80
Imports VTUtility80

Partial Public Class COptionable
    Implements VTBase80.IOptionable

    Private msSymbol As String
    Private msCountry As String
    Private msExchange As String
    Private mbSupportOptions As Boolean
    Private mbHasWeeklyOptions As Boolean
    ''' <summary>
    ''' Modeled history in ascending date order, searched with Array.BinarySearch by date; while
    ''' loading, its length can exceed mnNumRecords, and EndAddHistory trims it to the exact count.
    ''' </summary>
    Private matHistory() As VTBase80.TypeOptionableHistoryRecord
    Private mnNumRecords As Integer
    ''' <summary>
    ''' Set by EndAddHistory; until it is True, VolumeSum and OpenInterestSum ask
    ''' COptionsDataManager to load the history.
    ''' </summary>
    Private mbHistoryLoaded As Boolean
    ''' <summary>
    ''' Live calls keyed by contract symbol, so enumeration runs in symbol order; this instance is
    ''' also the lock object for all live-chain state, including the put chain, the snapshots, the
    ''' grouped views and mcolContracts.
    ''' </summary>
    Private moCallChain As SortedList(Of String, VTBase80.IOptionContract)
    Private moPutChain As SortedList(Of String, VTBase80.IOptionContract)
    Private mdUpdated As Date
    Private mdMostRecentQuoteTime As Date
    ''' <summary>
    ''' Snapshot arrays copied from the chains by Sort and then sorted in place; Sort rebuilds a
    ''' snapshot when its length no longer matches its chain.
    ''' </summary>
    Private moSortedCall() As VTBase80.IOptionContract
    Private moSortedPut() As VTBase80.IOptionContract
    ''' <summary>
    ''' Expiration-grouped views of the snapshots, built on first request by
    ''' GetSortedChainGroupedByDate and dropped only by ClearChain.
    ''' </summary>
    Private moSortedCallByDate As SortedList(Of Date, VTBase80.IOptionContract())
    Private moSortedPutByDate As SortedList(Of Date, VTBase80.IOptionContract())
    ''' <summary>
    ''' Cache for GetContractsByInTheMoney, keyed by a string made from all of its arguments;
    ''' Nothing results are stored too.
    ''' </summary>
    Private mcolContracts As Dictionary(Of String, VTBase80.IOptionContract)
    Private mnSortField As VTBase80.IOptionable.enuSortingField
    ''' <summary>
    ''' Last custom comparer passed to Sort, checked with Equals so the same comparer does not
    ''' trigger another sort.
    ''' </summary>
    Private moComparer As System.Collections.IComparer
    ''' <summary>
    ''' Raised when a snapshot was rebuilt or SortField changed, telling Sort to re-sort with the
    ''' comparer for the current SortField.
    ''' </summary>
    Private mbResort As Boolean
    ''' <summary>
    ''' Historical contracts keyed by symbol; this instance is the lock for both historical chains
    ''' and their snapshots.
    ''' </summary>
    Private moHistCallChain As SortedList(Of String, VTBase80.IOptionContract)
    Private moHistPutChain As SortedList(Of String, VTBase80.IOptionContract)
    Private moHistSortedCall() As VTBase80.IOptionContract
    Private moHistSortedPut() As VTBase80.IOptionContract

	Public Property SupportsOptions() As Boolean Implements VTBase80.IOptionable.SupportsOptions
		Get
			Dim sNativeInfo As String = String.Empty
			Try

				Return mbSupportOptions

			Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeInfo)
				LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
			End Try
		End Get
		Set(ByVal Value As Boolean)
			mbSupportOptions = Value
		End Set
	End Property


	ReadOnly Property HasWeeklyOptions() As Boolean Implements VTBase80.IOptionable.HasWeeklyOptions
		Get
			Dim sNativeInfo As String = String.Empty
			Try

				Return mbHasWeeklyOptions

			Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeInfo)
				LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
			End Try
		End Get
	End Property


	''' <summary>
	''' Returns the sorted snapshot only while its length equals the chain count; otherwise it falls
	''' back to the SortedList values, which are in symbol order, so the order callers see depends
	''' on whether Sort ran since the chain last grew or shrank.
	''' </summary>
	Public ReadOnly Property Chain(bCall As Boolean) As System.Collections.Generic.IList(Of VTBase80.IOptionContract) Implements VTBase80.IOptionable.Chain
		Get
			Dim sNativeInfo As String = String.Empty
			Try
				SyncLock moCallChain
					If bCall Then
						If Not moSortedCall Is Nothing Then
							If moSortedCall.Length = moCallChain.Count Then
								Return moSortedCall
							End If
						End If
						Return moCallChain.Values
					Else
						If Not moSortedCall Is Nothing Then
							If moSortedPut.Length = moPutChain.Count Then
								Return moSortedPut
							End If
						End If
						Return moPutChain.Values
					End If
				End SyncLock
			Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeInfo)
				LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
			End Try
		End Get
	End Property

	''' <summary>
	''' Returns one value per requested date: the call or put volume sum from the latest history
	''' record dated on or before that date, or 0 when the date precedes every record or no history
	''' exists. History is loaded on first use only when the options module authorization is held.
	''' </summary>
	Public Function VolumeSum(bCall As Boolean, adDates() As DateTime) As Single() Implements VTBase80.IOptionable.VolumeSum
		Dim sNativeInfo As String = String.Empty
		Try
			Dim adReturn() As Single
			Dim lIndex As Integer
			Dim i As Integer
			If goSecurity.AuthorizedOptionsModule2 Then
				If mbHistoryLoaded = False Then
					COptionsDataManager.LoadOptionableHistory(Me)
				End If
			End If
			SyncLock matHistory
				' The result always has one slot per requested date, even when there is no
				' history, so callers can index it in parallel with adDates.
				ReDim adReturn(adDates.Length - 1)
				If mnNumRecords = 0 Then
					Return adReturn
				End If
				For i = 0 To adDates.Length - 1
					' Array.BinarySearch compares the records against the Date value, which is why
					' matHistory must stay in ascending date order.
					lIndex = Array.BinarySearch(matHistory, adDates(i))
					If lIndex < 0 Then
						' A miss returns the complement of the next larger element's index; Xor -1
						' undoes it and -1 steps back. With records on day 2, day 5 and day 9,
						' searching day 6 returns -3, giving 2 and then 1, the day 5 record;
						' searching day 1 returns -1, giving 0 and then -1, so the result is 0.
						lIndex = (lIndex Xor -1) - 1
					End If
					If lIndex < 0 Then
						adReturn(i) = 0
					Else
						If bCall Then
							adReturn(i) = matHistory(lIndex).tParamsCalls.VolSum
						Else
							adReturn(i) = matHistory(lIndex).tParamsPuts.VolSum
						End If
					End If
				Next
				Return adReturn
			End SyncLock
		Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeInfo)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
		End Try
	End Function

	''' <summary>
	''' Same on-or-before lookup as VolumeSum, returning the call or put open interest sum for each
	''' requested date.
	''' </summary>
	Public Function OpenInterestSum(bCall As Boolean, adDates() As DateTime) As Single() Implements VTBase80.IOptionable.OpenInterestSum
		Dim sNativeInfo As String = String.Empty
		Try
			Dim adReturn() As Single
			Dim lIndex As Integer
			Dim i As Integer
			If goSecurity.AuthorizedOptionsModule2 Then
				If mbHistoryLoaded = False Then
					COptionsDataManager.LoadOptionableHistory(Me)
				End If
			End If
			SyncLock matHistory
				ReDim adReturn(adDates.Length - 1)
				If mnNumRecords = 0 Then
					Return adReturn
				End If
				For i = 0 To adDates.Length - 1
					lIndex = Array.BinarySearch(matHistory, adDates(i))
					If lIndex < 0 Then
						lIndex = (lIndex Xor -1) - 1
					End If
					If lIndex < 0 Then
						adReturn(i) = 0
					Else
						If bCall Then
							adReturn(i) = matHistory(lIndex).tParamsCalls.OISum
						Else
							adReturn(i) = matHistory(lIndex).tParamsPuts.OISum
						End If
					End If
				Next
				Return adReturn
			End SyncLock
		Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeInfo)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
		End Try
	End Function

	''' <summary>
	''' With no records it returns CDate(Nothing), the default Date value, which callers can read as
	''' the absence of history.
	''' </summary>
	Public ReadOnly Property HistoryStartDate() As Date Implements VTBase80.IOptionable.HistoryStartDate
		Get
			Dim sNativeInfo As String = String.Empty
			Try
				SyncLock matHistory
					If mnNumRecords <= 0 Then
						Return CDate(Nothing)
					End If
					Return matHistory(0).Date
				End SyncLock
			Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeInfo)
				LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
			End Try
		End Get
	End Property

	''' <summary>
	''' Setting a different field flags a re-sort for the next Sort call, while assigning the field
	''' already in use clears the flag.
	''' </summary>
	Property SortField() As VTBase80.IOptionable.enuSortingField Implements VTBase80.IOptionable.SortField
		Get
			Dim sNativeInfo As String = String.Empty
			Try

				Return mnSortField

			Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeInfo)
				LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
			End Try
		End Get
		Set(ByVal value As VTBase80.IOptionable.enuSortingField)
			If mnSortField <> value Then
				mbResort = True
			Else
				mbResort = False
			End If
			mnSortField = value
		End Set
	End Property

	''' <summary>
	''' A default (Nothing) date selects the newest record; any other date selects the record on or
	''' before it. When False is returned, tModeledData is left unchanged.
	''' </summary>
	Public Function GetModeledDataRecord(dDate As Date, ByRef tModeledData As VTBase80.TypeOptionableHistoryRecord) As Boolean Implements VTBase80.IOptionable.GetModeledDataRecord
		Dim sNativeInfo As String = String.Empty
		Try
			Dim lIndex As Integer
			SyncLock matHistory
				If dDate = Nothing Then
					lIndex = mnNumRecords - 1
				Else
					lIndex = Array.BinarySearch(matHistory, dDate)
					If lIndex < 0 Then
						lIndex = (lIndex Xor -1) - 1
					End If
				End If
				' Rejects a date before the first record (index -1) and an empty history, where
				' mnNumRecords - 1 is also -1.
				If lIndex < 0 OrElse lIndex >= mnNumRecords Then
					Return False
				Else
					tModeledData = matHistory(lIndex)
					Return True
				End If
			End SyncLock
		Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeInfo)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
		End Try
	End Function

	''' <summary>
	''' The index is a position in the symbol-ordered SortedList, not in the sorted snapshot
	''' returned by Chain; -1 means no contract matched.
	''' </summary>
	Public Function GetIndexOf(fStrike As Single, dExpDate As Date, bCall As Boolean) As Integer Implements VTBase80.IOptionable.GetIndexOf
		Dim sNativeInfo As String = String.Empty
		Try
			SyncLock moCallChain
				If bCall Then
					Return GetIndexOfInChain(moCallChain, fStrike, dExpDate, bCall)
				Else
					Return GetIndexOfInChain(moPutChain, fStrike, dExpDate, bCall)
				End If
			End SyncLock
		Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeInfo)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
		End Try
	End Function

	''' <summary>
	''' Linear scan in key order that matches the strike exactly as a Single, the call/put side, and
	''' the expiration by calendar day only, ignoring time of day.
	''' </summary>
	Private Function GetIndexOfInChain(oChain As SortedList(Of String, VTBase80.IOptionContract), fStrike As Single, dExpDate As Date, bCall As Boolean) As Integer
		Dim oCurr As VTBase80.IOptionContract
		If oChain Is Nothing Then
			Return -1
		End If
		For i As Integer = 0 To oChain.Count - 1
			oCurr = oChain(oChain.Keys(i))
			If oCurr.Contract.StrikePrice = fStrike Then
				If oCurr.Contract.Call = bCall Then
					If oCurr.Contract.ExpirationDate.Date = dExpDate.Date Then
						Return i
					End If
				End If
			End If
			oCurr = Nothing
		Next
		Return -1
	End Function

	''' <summary>
	''' Parses the symbol into side, underlying, expiration and strike, fills a new contract with a
	''' unit of 100 marked as not from the real chain, and registers it in the historical chain.
	''' Returns Nothing when the symbol cannot be parsed. AddHistContract keeps an existing entry
	''' with the same symbol, so in that case the returned object is not the stored one.
	''' </summary>
	Public Function BuildHistContractFromOptionSymbol(ByVal sOptionSymbol As String) As VTBase80.IOptionContract Implements VTBase80.IOptionable.BuildHistContractFromOptionSymbol
		Dim sNativeInfo As String = String.Empty
		Try
			Dim oContract As COptionContract
			Dim bCall As Boolean
			Dim sUnderlying As String
			Dim dExpDate As Date
			Dim fStrike As Single

			oContract = New COptionContract

			If ParseOptionSymbol(sOptionSymbol, bCall, sUnderlying, dExpDate, fStrike) Then
				With oContract.Contract
					.Call = bCall
					.Symbol = sOptionSymbol
					.StrikePrice = fStrike
					.ExpirationDate = dExpDate
					.UnderlyingSymbol = sUnderlying
					.Unit = 100
					.IsFromRealChain = False
				End With
				Me.AddHistContract(oContract)
			Else
				oContract = Nothing
			End If
			Return oContract
		Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeInfo)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
		End Try
	End Function

	''' <summary>
	''' Memoizes GetContractsByInTheMoneyEx: the first call with a given argument set computes the
	''' contract and later identical calls return the cached result under the live-chain lock.
	''' </summary>
	Private Function GetContractsByInTheMoney(fAmount As Single, bITM As Boolean, _
			nMoneyOffsetUnit As VTBase80.IOptionable.enuMoneyOffset, nOffsetToCurrentExpDate As Integer, _
			nMonthIncrement As Integer, bCall As Boolean, fStockPrice As Single, _
			dDate As Date, sUnderlyerSymbol As String, bUseWeeklyOptions As Boolean) As VTBase80.IOptionContract Implements VTBase80.IOptionable.GetContractsByInTheMoney

		Dim oContract As VTBase80.IOptionContract
		Dim s As New Text.StringBuilder(50)
		Dim sKey As String

		SyncLock moCallChain
			If Not mcolContracts Is Nothing Then
				' Caps the cache at five times the combined chain size, e.g. 40 calls and 40 puts
				' allow 400 entries before the whole cache is discarded and rebuilt.
				If mcolContracts.Count > (5 * (moPutChain.Count + moCallChain.Count)) Then
					mcolContracts = Nothing
				End If
			End If
			If mcolContracts Is Nothing Then
				mcolContracts = New Dictionary(Of String, VTBase80.IOptionContract)(StringComparer.CurrentCultureIgnoreCase)
			End If

			s.Append(bCall)
			s.Append("; ")
			s.Append(nMonthIncrement)
			s.Append("; ")
			s.Append(bITM)
			s.Append("; ")
			s.Append(fAmount)
			s.Append("; ")
			s.Append(CInt(nMoneyOffsetUnit))
			s.Append("; ")
			s.Append(nOffsetToCurrentExpDate)
			s.Append("; ")
			s.Append(fStockPrice)
			s.Append("; ")
			s.Append(dDate)
			s.Append("; ")
			' Including whether the date is already past means the same dDate gets a new key once
			' the day rolls over, because the Ex function switches from the live chain to the
			' historical path for past dates.
			s.Append(dDate.Date < Now.Date)
			s.Append("; ")
			s.Append(sUnderlyerSymbol)
			s.Append("; ")
			s.Append(bUseWeeklyOptions)

			sKey = s.ToString()

			If mcolContracts.ContainsKey(sKey) = False Then
				' A Nothing result is cached as well, so an unanswerable request is not recomputed
				' until the cache is dropped by ClearChain, ClearHistChain or the size cap.
				mcolContracts.Add(sKey, GetContractsByInTheMoneyEx(fAmount, bITM, nMoneyOffsetUnit, nOffsetToCurrentExpDate, nMonthIncrement, bCall, fStockPrice, dDate, sUnderlyerSymbol, bUseWeeklyOptions))
			End If
			oContract = mcolContracts(sKey)
		End SyncLock
		Return oContract
	End Function

	''' <summary>
	''' Picks one contract at a strike offset from the money: past dates and historical modes build
	''' a contract through BuildHistoricalContract, while live requests choose an expiration group,
	''' find the base strike nearest the stock price and step nNewContractOffsetFromBaseContract
	''' positions from it. Returns Nothing whenever a step runs off the available groups or strikes.
	''' </summary>
	Private Function GetContractsByInTheMoneyEx(fAmount As Single, bITM As Boolean, _
			nMoneyOffsetUnit As VTBase80.IOptionable.enuMoneyOffset, nOffsetToCurrentExpDate As Integer, _
			nMonthIncrement As Integer, bCall As Boolean, fStockPrice As Single, _
			dDate As Date, sUnderlyerSymbol As String, bUseWeeklyOptions As Boolean) As VTBase80.IOptionContract

		Dim bAtMoney As Boolean
		Dim aReturn As New List(Of VTBase80.IOptionContract)
		Dim nExpPeriodIndex As Integer = 0
		Dim nNewContractOffsetFromBaseContract As Integer
		If nMoneyOffsetUnit = VTBase80.IOptionable.enuMoneyOffset.Dollar Then 'only set it if we are moving in option strikes, stock price is already set
			' With Dollar units the amount is used as a count of strike positions to move,
			' positive toward in the money and negative away from it; CInt rounds a fractional
			' amount.
			nNewContractOffsetFromBaseContract = CInt(TIIf(bITM, fAmount, -fAmount))
		ElseIf nMoneyOffsetUnit = VTBase80.IOptionable.enuMoneyOffset.PercentUnderlyer OrElse nMoneyOffsetUnit = VTBase80.IOptionable.enuMoneyOffset.PerCentOption Then
			' The reference price is shifted by the rounded amount instead, then the offset is one
			' strike. Example: a call, in the money, amount 3, stock 50 gives a reference price of
			' 50 + (-1 * 3) = 47 and an offset of 1; for a put the shift is +3. Other units leave
			' the offset at 0.
			fStockPrice = fStockPrice + (TIIf(bCall, -1, 1) * CInt(TIIf(bITM, fAmount, -fAmount)))
			nNewContractOffsetFromBaseContract = TIIf(bITM, 1, -1)
		End If
		'***************Historical***************************
		If dDate.Date < Now.Date OrElse goGlobals.Mode = VTBase80.enuMode.eHistDeltaNeutral OrElse _
				goGlobals.Mode = VTBase80.enuMode.eHistRiskArb Then
			' Build contract
			Dim oContract As VTBase80.IOptionContract = New COptionContract()
			' Wrapping oContract in parentheses passes a copy of the reference, so
			' BuildHistoricalContract can fill the object but cannot replace the variable.
			If BuildHistoricalContract(bCall, bITM, nOffsetToCurrentExpDate, nNewContractOffsetFromBaseContract, _
					nMonthIncrement, fStockPrice, dDate, sUnderlyerSymbol, (oContract)) Then
				Me.AddHistContract(oContract)
				oContract.Contract.IsFromRealChain = False
				Return oContract
			Else
				Return Nothing
			End If
		End If

		'***************Current***************************
		If HasChain() = False Then Return Nothing
		' Only these two sort orders give the ascending-by-expiration strike layout the index
		' arithmetic below relies on.
		If mnSortField <> VTBase80.IOptionable.enuSortingField.ITM AndAlso mnSortField <> VTBase80.IOptionable.enuSortingField.Expiration Then
			Return Nothing
		End If

		'********* get the correct contract chain
		Dim adSorted As SortedList(Of Date, VTBase80.IOptionContract()) = GetSortedChainGroupedByDate(bCall)
		If adSorted Is Nothing OrElse adSorted.Count = 0 Then Return Nothing

		Dim adCurr() As VTBase80.IOptionContract
		Dim nBaseContractIndex As Integer

		' Finds the first expiration more than nOffsetToCurrentExpDate days away. With groups 3,
		' 10 and 38 days out and an offset of 7, the loop stops at index 1; if none qualifies the
		' loop ends at Count and the next line returns Nothing.
		For nExpPeriodIndex = 0 To adSorted.Count - 1
			If (adSorted.Keys(nExpPeriodIndex) - Now.Date).Days > nOffsetToCurrentExpDate Then Exit For
		Next
		If nExpPeriodIndex >= adSorted.Count Then Return Nothing
		' When weeklies are not wanted and the chosen group's first contract is weekly, the search
		' moves forward by exactly one group; a following weekly group is not skipped.
		If bUseWeeklyOptions = False AndAlso adSorted(adSorted.Keys(nExpPeriodIndex)).Count > 0 AndAlso adSorted(adSorted.Keys(nExpPeriodIndex))(0).Contract.IsWeekly = True Then
			nExpPeriodIndex += 1
		End If
		' nMonthIncrement counts further expiration groups, e.g. index 1 plus an increment of 1
		' selects the 38-day group in the example above.
		If nExpPeriodIndex + nMonthIncrement >= adSorted.Count Then Return Nothing
		If mnSortField = VTBase80.IOptionable.enuSortingField.Expiration AndAlso bCall = False Then
			' For puts under Expiration sorting the group is copied before reversing, so the
			' cached grouped array keeps its order while FindBaseContractIndex scans the puts in
			' reverse.
			ReDim adCurr(adSorted.Values(nExpPeriodIndex + nMonthIncrement).Length - 1)
			Array.Copy(adSorted.Values(nExpPeriodIndex + nMonthIncrement), adCurr, adCurr.Length)
			Array.Reverse(adCurr)
		Else
			adCurr = adSorted.Values(nExpPeriodIndex + nMonthIncrement)
		End If
		nBaseContractIndex = FindBaseContractIndex(adCurr, bITM, fStockPrice, bAtMoney)
		' Subtracting the offset moves toward the lower index; both an offset past either end and
		' a base index of -1 with a non-negative offset produce Nothing.
		If nBaseContractIndex - nNewContractOffsetFromBaseContract < 0 OrElse nBaseContractIndex - nNewContractOffsetFromBaseContract > adCurr.Length - 1 Then Return Nothing
		' The result is re-fetched by symbol so that, in real-time mode, the caller receives the
		' live chain entry.
		Return GetOptionContract(adCurr(nBaseContractIndex - nNewContractOffsetFromBaseContract).Contract.Symbol)
	End Function

	''' <summary>
	''' Sorts the live snapshots first if none exist, then builds and caches the expiration grouping
	''' for the requested side; the cache is reused until ClearChain, so contracts added afterwards
	''' are not in it until the next chain rebuild.
	''' </summary>
	Public Function GetSortedChainGroupedByDate(bCall As Boolean) As SortedList(Of Date, VTBase80.IOptionContract()) Implements VTBase80.IOptionable.GetSortedChainGroupedByDate
		Dim sNativeInfo As String = String.Empty
		Try
			SyncLock moCallChain
				'Ensure that the current chain is sorted
				If moSortedCall Is Nothing OrElse moSortedCall.Length = 0 Then
					' A stock price of 0 is passed, so under ITM sorting the ITM comparer is built
					' with 0; under other sort fields GetComparer gives Nothing and the snapshots
					' stay in symbol order.
					Sort(0, Nothing, True)
				End If

				If bCall Then
					If moSortedCallByDate Is Nothing Then
						moSortedCallByDate = GetSortedChainGroupedByDate(moSortedCall)
					End If
					Return moSortedCallByDate
				Else
					If moSortedPutByDate Is Nothing Then
						moSortedPutByDate = GetSortedChainGroupedByDate(moSortedPut)
					End If
					Return moSortedPutByDate
				End If
			End SyncLock
		Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeInfo)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
		End Try
	End Function

	''' <summary>
	''' Unlike the live version, this builds a fresh grouping from the historical snapshots on every
	''' call instead of caching it.
	''' </summary>
	Public Function GetSortedHistChainGroupedByDate(bCall As Boolean) As SortedList(Of Date, VTBase80.IOptionContract()) Implements VTBase80.IOptionable.GetSortedHistChainGroupedByDate
		Dim sNativeInfo As String = String.Empty
		Try
			SyncLock moHistCallChain
				'Ensure that the current chain is sorted
				If moHistSortedCall Is Nothing OrElse moHistSortedCall.Length = 0 Then
					SortHistorical()
				End If

				If bCall Then
					Return GetSortedChainGroupedByDate(moHistSortedCall)
				Else
					Return GetSortedChainGroupedByDate(moHistSortedPut)
				End If
			End SyncLock
		Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeInfo)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
		End Try
	End Function

	''' <summary>
	''' Real-time mode searches only the live call and put chains; the two historical modes go to
	''' the historical chain; any other mode returns Nothing.
	''' </summary>
	Public Function GetOptionContract(sOptionContractSymbol As String) As VTBase80.IOptionContract Implements VTBase80.IOptionable.GetOptionContract
		Dim sNativeInfo As String = String.Empty
		Try
			If goGlobals.Mode = VTBase80.enuMode.eRealTime Then
				SyncLock moCallChain
					If moCallChain.ContainsKey(sOptionContractSymbol) Then
						Return moCallChain(sOptionContractSymbol)
					ElseIf moPutChain.ContainsKey(sOptionContractSymbol) Then
						Return moPutChain(sOptionContractSymbol)
					End If
				End SyncLock
			ElseIf goGlobals.Mode = VTBase80.enuMode.eHistRiskArb OrElse goGlobals.Mode = VTBase80.enuMode.eHistDeltaNeutral Then
				Return GetHistOptionContract(sOptionContractSymbol)
			End If
			Return Nothing
		Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeInfo)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
		End Try
	End Function

	''' <summary>
	''' Returns an existing historical contract by symbol, re-marking it as not from the real chain,
	''' or builds and registers one from the symbol when it is absent.
	''' </summary>
	Public Function GetHistOptionContract(sOptionContractSymbol As String) As VTBase80.IOptionContract Implements VTBase80.IOptionable.GetHistOptionContract
		Dim sNativeInfo As String = String.Empty
		Try
			Dim oCont As VTBase80.IOptionContract = Nothing
			SyncLock moHistCallChain
				If moHistCallChain.ContainsKey(sOptionContractSymbol) Then
					oCont = moHistCallChain(sOptionContractSymbol)
					oCont.Contract.IsFromRealChain = False
					Return oCont
				ElseIf moHistPutChain.ContainsKey(sOptionContractSymbol) Then
					oCont = moHistPutChain(sOptionContractSymbol)
					oCont.Contract.IsFromRealChain = False
					Return oCont
				End If
			End SyncLock

			' Built after the lock is released; BuildHistContractFromOptionSymbol registers the
			' new contract through AddHistContract, which takes the same lock.
			oCont = BuildHistContractFromOptionSymbol(sOptionContractSymbol)
			Return oCont
		Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeInfo)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
		End Try
	End Function

	''' <summary>
	''' Keeps the live snapshot arrays in sync with the chains and sorts them either with a
	''' caller-supplied comparer or with the comparer implied by SortField. bForceSort re-sorts even
	''' when nothing changed, which matters when only fStockPrice differs.
	''' </summary>
	Public Sub Sort(fStockPrice As Single, oComparer As System.Collections.IComparer, bForceSort As Boolean) Implements VTBase80.IOptionable.Sort
		Dim sNativeInfo As String = String.Empty
		Try
			SyncLock moCallChain
				Dim i As Integer
				Dim oCur As VTBase80.IOptionContract

				' Snapshots are detected as out of date only by a count mismatch or by being
				' Nothing, which is what ClearChain leaves behind.
				If moSortedCall Is Nothing OrElse moSortedCall.Length = 0 OrElse moSortedCall.Length <> moCallChain.Count Then
					ReDim moSortedCall(moCallChain.Count - 1)
					i = 0
					For Each oCur In moCallChain.Values
						moSortedCall(i) = oCur
						i += 1
					Next
					mbResort = True
				End If

				If moSortedPut Is Nothing OrElse moSortedPut.Length = 0 OrElse moSortedPut.Length <> moPutChain.Count Then
					ReDim moSortedPut(moPutChain.Count - 1)
					i = 0
					For Each oCur In moPutChain.Values
						moSortedPut(i) = oCur
						i += 1
					Next
					mbResort = True
				End If
				'Ensure that the current chain is sorted
				'Although basic comparer are available based on IOptionable.SortField,
				'This will allow calling code to build and calculate custom sort order
				If Not oComparer Is Nothing Then
					' A custom comparer sorts the snapshots only when it differs from the one last
					' used, and is then remembered so the same comparer does not sort again.
					If moComparer.Equals(oComparer) = False Then
						Array.Sort(moSortedCall, oComparer)
						Array.Sort(moSortedPut, oComparer)
						moComparer = oComparer
						mbResort = False
					End If
				ElseIf mbResort OrElse bForceSort Then
					'Ensure that the current chain is sorted
					Dim oITMComparer As System.Collections.IComparer = GetComparer(fStockPrice)
					' Sort fields other than Expiration and ITM give no comparer, leaving the
					' snapshots in the symbol order they were copied in and mbResort still set.
					If oITMComparer Is Nothing Then
						Exit Sub
					End If
					Array.Sort(moSortedCall, oITMComparer)
					Array.Sort(moSortedPut, oITMComparer)
					mbResort = False
				End If
			End SyncLock
		Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeInfo)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
		End Try

	End Sub

	''' <summary>
	''' Builds the historical snapshot arrays from the historical chains;
	''' GetSortedHistChainGroupedByDate calls it when the call snapshot is missing or empty.
	''' </summary>
	Public Sub SortHistorical() Implements VTBase80.IOptionable.SortHistorical
		Dim sNativeInfo As String = String.Empty
		Try
			Dim bResort As Boolean
			Dim i As Integer
			Dim oCur As VTBase80.IOptionContract
			Dim oComparer As IComparer

			SyncLock moHistCallChain
				If moHistCallChain.Count > 0 Then
					' The historical snapshot is rebuilt only when ClearHistChain has dropped it or
					' the counts differ. It is always in date/strike order, whatever SortField says.
					If moHistSortedCall Is Nothing OrElse moHistSortedCall.Length = 0 OrElse moHistSortedCall.Length <> moHistCallChain.Count Then
						ReDim moHistSortedCall(moHistCallChain.Count - 1)
						i = 0
						For Each oCur In moHistCallChain.Values
							moHistSortedCall(i) = oCur
							i += 1
						Next
						bResort = True
					End If
				End If

				If moHistPutChain.Count > 0 Then
					If moHistSortedPut Is Nothing OrElse moHistSortedPut.Length = 0 OrElse moHistSortedPut.Length <> moHistPutChain.Count Then
						ReDim moHistSortedPut(moHistPutChain.Count - 1)
						i = 0
						For Each oCur In moHistPutChain.Values
							moHistSortedPut(i) = oCur
							i += 1
						Next
						bResort = True
					End If
				End If

				' bResort is True only when at least one snapshot was rebuilt, so repeated calls
				' on an unchanged historical chain do no sorting.
				If bResort Then
					oComparer = New COptionContractDateStrikeComparer()
					If oComparer Is Nothing Then
						Exit Sub
					End If
					If Not moHistSortedCall Is Nothing AndAlso moHistSortedCall.Count > 0 Then
						Array.Sort(moHistSortedCall, oComparer)
					End If
					If Not moHistSortedPut Is Nothing AndAlso moHistSortedPut.Count > 0 Then
						Array.Sort(moHistSortedPut, oComparer)
					End If
				End If
			End SyncLock
		Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeInfo)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
		End Try

	End Sub

	''' <summary>
	''' Maps SortField to a comparer: date/strike order for Expiration, ITM ordering relative to
	''' fStock for ITM, and Nothing otherwise.
	''' </summary>
	Private Function GetComparer(fStock As Single) As System.Collections.IComparer
		Select Case mnSortField
			Case VTBase80.IOptionable.enuSortingField.Expiration
				Return New COptionContractDateStrikeComparer
			Case VTBase80.IOptionable.enuSortingField.ITM
				Return New COptionContractITMComparer(fStock)
			Case Else
				Return Nothing
		End Select
	End Function

	''' <summary>
	''' Averages the IVC values of the call and put parameter sets from the record on or before the
	''' date, e.g. 0.30 and 0.20 give 0.25; a date before the first record returns 0.
	''' </summary>
	Public Function ImpliedVolatilityUnderlier(dOnDate As Date) As Single Implements VTBase80.IOptionable.ImpliedVolatilityUnderlier
		Dim sNativeInfo As String = String.Empty
		Try
			Dim lIndex As Integer

			SyncLock matHistory
				lIndex = Array.BinarySearch(matHistory, dOnDate)
				If lIndex < 0 Then
					lIndex = (lIndex Xor -1) - 1
					If lIndex < 0 Then
						Return 0
					End If
				End If
				Return (matHistory(lIndex).tParamsCalls.IVC + matHistory(lIndex).tParamsPuts.IVC) / 2.0!
			End SyncLock
		Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeInfo)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
		End Try
	End Function

	''' <summary>
	''' Returns 0 when there is no history, the expiration is not after dOnDate, or dOnDate precedes
	''' the first record; otherwise it evaluates the modeled volatility from that record.
	''' </summary>
	Public Function ImpliedVolatility(dOnDate As Date, bCall As Boolean, fStrikePrice As Single, dExpirationDate As Date, fStockPrice As Single) As Single Implements VTBase80.IOptionable.ImpliedVolatility
		Dim sNativeInfo As String = String.Empty
		Try
			Dim lIndex As Integer
			Dim lDaysToExp As Integer

			If mnNumRecords = 0 Then Return 0

			' The dates are not truncated here, so time of day counts and CInt rounds to the
			' nearest whole day (ties to even); 2.6 days becomes 3.
			lDaysToExp = CInt(dExpirationDate.Subtract(dOnDate).TotalDays)
			If lDaysToExp <= 0 Then Return 0

			SyncLock matHistory
				lIndex = Array.BinarySearch(matHistory, dOnDate)
				If lIndex < 0 Then
					lIndex = (lIndex Xor -1) - 1
					If lIndex < 0 Then
						Return 0
					End If
				End If
				Return ImpliedVolatility(bCall, fStrikePrice, lDaysToExp, fStockPrice, matHistory(lIndex))
			End SyncLock
		Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeInfo)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
		End Try
	End Function

	''' <summary>
	''' Prices the option from the modeled volatility of the on-or-before record and that record's
	''' interest rate, returning 0 whenever a step fails or the volatility comes out as 0.
	''' </summary>
	Public Function OptionPrice(dOnDate As Date, bCall As Boolean, fStrikePrice As Single, dExpirationDate As Date, fStockPrice As Single) As Single Implements VTBase80.IOptionable.OptionPrice
		Dim fPrice As Single
		Dim sNativeInfo As String = String.Empty
		Try
			' Both dates are truncated to the day so the day count is a whole number and the
			' history search matches records by calendar day.
			dExpirationDate = dExpirationDate.Date
			dOnDate = dOnDate.Date

			Dim fIV As Single
			Dim lDaysToExp As Integer
			Dim lIndex As Integer

			lDaysToExp = CInt(dExpirationDate.Subtract(dOnDate).TotalDays)
			If lDaysToExp <= 0 Then Return 0

			SyncLock matHistory
				lIndex = Array.BinarySearch(matHistory, dOnDate)
				If lIndex < 0 Then
					lIndex = (lIndex Xor -1) - 1
					If lIndex < 0 Then
						Return 0
					End If
				End If
				fIV = ImpliedVolatility(bCall, fStrikePrice, lDaysToExp, fStockPrice, matHistory(lIndex))
				If fIV = 0 Then
					Return 0
				End If
				If CalculateOptionValue(bCall, fStockPrice, fStrikePrice, matHistory(lIndex).fInterestRate, fIV, lDaysToExp, fPrice) = False Then
					Return 0
				Else
					' Math.Round uses its default midpoint rule, rounding halves to the even cent.
					Return CSng(Math.Round(fPrice, 2))
				End If
			End SyncLock
		Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeInfo)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
		End Try
	End Function

	''' <summary>
	''' Chooses the call or put parameter set from the record and hands its five coefficients and
	''' average volatility to modOptionsUtils.ImpliedVolatility.
	''' </summary>
	Private Function ImpliedVolatility(bCall As Boolean, fStrikePrice As Single, nNumDaysToExp As Integer, _
			fStockPrice As Single, tRec As VTBase80.TypeOptionableHistoryRecord) As Single
		If bCall Then
			Return modOptionsUtils.ImpliedVolatility(bCall, fStrikePrice, nNumDaysToExp, fStockPrice, tRec.tParamsCalls.IVA, _
					tRec.tParamsCalls.IVB, tRec.tParamsCalls.IVC, tRec.tParamsCalls.IVD, tRec.tParamsCalls.IVE, _
					tRec.tParamsCalls.IVAvg)
		Else
			Return modOptionsUtils.ImpliedVolatility(bCall, fStrikePrice, nNumDaysToExp, fStockPrice, tRec.tParamsPuts.IVA, _
					tRec.tParamsPuts.IVB, tRec.tParamsPuts.IVC, tRec.tParamsPuts.IVD, tRec.tParamsPuts.IVE, _
					tRec.tParamsPuts.IVAvg)
		End If
	End Function

	''' <summary>
	''' Same checks and record lookup as OptionPrice but returns the record's interest rate and the
	''' modeled volatility through ByRef; on False both outputs are left unchanged.
	''' </summary>
	Private Function GetOptionStats(dForDate As Date, bCall As Boolean, _
			fStrikePrice As Single, dExpirationDate As Date, fStockPrice As Single, _
			ByRef fInterestRate As Single, ByRef fImpliedVolatility As Single) As Boolean Implements VTBase80.IOptionable.GetOptionStats
		Dim lIndex As Integer
		Dim lDaysToExp As Integer

		If mnNumRecords = 0 Then Return False

		dExpirationDate = dExpirationDate.Date
		dForDate = dForDate.Date

		lDaysToExp = CInt(dExpirationDate.Subtract(dForDate).TotalDays)
		If lDaysToExp <= 0 Then Return False

		SyncLock matHistory
			lIndex = Array.BinarySearch(matHistory, dForDate)
			If lIndex < 0 Then
				lIndex = (lIndex Xor -1) - 1
				If lIndex < 0 Then
					Return False
				End If
			End If
			fInterestRate = matHistory(lIndex).fInterestRate
			fImpliedVolatility = ImpliedVolatility(bCall, fStrikePrice, lDaysToExp, fStockPrice, matHistory(lIndex))
		End SyncLock
		Return True
	End Function

	''' <summary>
	''' Replaces the historical chain with the given options, each wrapped in a new COptionContract.
	''' The date keys of the input lists are not used, and AddHistContract files each option by its
	''' own Call flag and keeps the first of any duplicate symbols.
	''' </summary>
	Public Sub LoadHistChain(oHistCall As SortedList(Of Date, VTBase80.IOption()), oHistPut As SortedList(Of Date, VTBase80.IOption())) Implements VTBase80.IOptionable.LoadHistChain
		Dim sNativeInfo As String = String.Empty
		Try
			Dim i As Integer
			Dim oCont As VTBase80.IOptionContract
			Dim aoOptions As VTBase80.IOption()

			' Also drops the live lookup cache, since cached results can reference historical
			' contracts that are about to be discarded.
			Me.ClearHistChain()

			For Each aoOptions In oHistCall.Values
				For i = 0 To aoOptions.Length - 1
					oCont = New COptionContract
					oCont.Contract = aoOptions(i)
					Me.AddHistContract(oCont)
				Next
			Next
			For Each aoOptions In oHistPut.Values
				For i = 0 To aoOptions.Length - 1
					oCont = New COptionContract
					oCont.Contract = aoOptions(i)
					Me.AddHistContract(oCont)
				Next
			Next

		Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeInfo)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
		End Try
	End Sub

	Public ReadOnly Property Symbol() As String
		Get
			Dim sNativeInfo As String = String.Empty
			Try

				Return msSymbol

			Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeInfo)
				LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
			End Try
		End Get
	End Property

	Public ReadOnly Property Country() As String
		Get
			Dim sNativeInfo As String = String.Empty
			Try

				Return msCountry

			Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeInfo)
				LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
			End Try
		End Get
	End Property

	Public ReadOnly Property Exchange() As String
		Get
			Dim sNativeInfo As String = String.Empty
			Try

				Return msExchange

			Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeInfo)
				LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
			End Try
		End Get
	End Property

	Property MostRecentQuoteTime() As Date Implements VTBase80.IOptionable.MostRecentQuoteTime
		Get
			Dim sNativeInfo As String = String.Empty
			Try

				Return mdMostRecentQuoteTime

			Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeInfo)
				LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
			End Try
		End Get
		Set(ByVal Value As Date)
			mdMostRecentQuoteTime = Value
		End Set
	End Property

	Public Property LastUpdated() As Date Implements VTBase80.IOptionable.LastUpdated
		Get
			Dim sNativeInfo As String = String.Empty
			Try

				Return mdUpdated

			Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeInfo)
				LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
			End Try
		End Get
		Set(ByVal value As Date)
			mdUpdated = value
		End Set
	End Property

	''' <summary>
	''' Empties both live chains and every structure derived from them; Nothing snapshots force the
	''' next Sort to rebuild, and the weekly flag restarts at False because AddContract only ever
	''' raises it.
	''' </summary>
	Public Sub ClearChain()
		Dim sNativeInfo As String = String.Empty
		Try
			SyncLock moCallChain
				moCallChain.Clear()
				moPutChain.Clear()
				moSortedCall = Nothing
				moSortedPut = Nothing
				moSortedCallByDate = Nothing
				moSortedPutByDate = Nothing
				mcolContracts = Nothing
				mbHasWeeklyOptions = False
			End SyncLock
		Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeInfo)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
		End Try
	End Sub

	Public Sub ClearHistChain() Implements VTBase80.IOptionable.ClearHistChain
		Dim sNativeInfo As String = String.Empty
		Try
			SyncLock moHistCallChain
				moHistCallChain.Clear()
				moHistPutChain.Clear()
				moHistSortedCall = Nothing
				moHistSortedPut = Nothing
			End SyncLock
			' The lookup cache is guarded by the live-chain lock, so it is reset under that lock
			' rather than the historical one.
			SyncLock moCallChain
				mcolContracts = Nothing
			End SyncLock
		Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeInfo)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
		End Try
	End Sub

	''' <summary>
	''' Inserts a contract into the call or put chain by its Call flag without touching the
	''' snapshots; Sort notices the change through the count mismatch.
	''' </summary>
	Public Sub AddContract(oContract As VTBase80.IOptionContract)
		Dim sNativeInfo As String = String.Empty
		Try
			SyncLock moCallChain
				' The weekly flag is sticky: once any weekly contract is added it stays True until
				' ClearChain.
				mbHasWeeklyOptions = CBool(If(mbHasWeeklyOptions = True OrElse oContract.Contract.IsWeekly = True, 1, 0))

				If oContract.Contract.Call Then
					' SortedList.Add throws ArgumentException when the symbol is already present;
					' UpdateContract is the path for symbols that may repeat.
					moCallChain.Add(oContract.Contract.Symbol, oContract)
				Else
					moPutChain.Add(oContract.Contract.Symbol, oContract)
				End If
			End SyncLock
		Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeInfo)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
		End Try
	End Sub

	''' <summary>
	''' Adds an unseen contract as the given object, or copies the new quote fields into the stored
	''' contract so references already held in snapshots and caches see the new values.
	''' </summary>
	Public Sub UpdateContract(oUpdatedContract As VTBase80.IOptionContract)
		Dim sNativeInfo As String = String.Empty
		Try
			Dim oContract As VTBase80.IOptionContract
			SyncLock moCallChain
				mbHasWeeklyOptions = CBool(If(mbHasWeeklyOptions = True OrElse oUpdatedContract.Contract.IsWeekly = True, 1, 0))
				' The most recent quote time is advanced before the add-or-update branch, so both
				' paths update it.
				If oUpdatedContract.Date > mdMostRecentQuoteTime Then
					mdMostRecentQuoteTime = oUpdatedContract.Date
				End If
				If oUpdatedContract.Contract.Call Then
					If moCallChain.TryGetValue(oUpdatedContract.Contract.Symbol, oContract) = False Then
						moCallChain.Add(oUpdatedContract.Contract.Symbol, oUpdatedContract)
						' Exit Sub inside SyncLock releases the lock as the method leaves.
						Exit Sub
					End If
				Else
					If moPutChain.TryGetValue(oUpdatedContract.Contract.Symbol, oContract) = False Then
						moPutChain.Add(oUpdatedContract.Contract.Symbol, oUpdatedContract)
						Exit Sub
					End If
				End If
				'I Don't like this, but The SQL assumes that we are a COption contract, not an Interface, so must typed cast and set the values
				'If this is going to get changed, the SQL must first be verified
				DirectCast(oContract, GalteRix.COptionContract).SetData(oUpdatedContract.Contract.Unit, oUpdatedContract.Bid, _
						oUpdatedContract.Ask, oUpdatedContract.Open, oUpdatedContract.High, oUpdatedContract.Low, _
						oUpdatedContract.Last, oUpdatedContract.PrevClose, oUpdatedContract.Volume, oUpdatedContract.PrevClose, _
						oUpdatedContract.OpenInterest, oUpdatedContract.IV, oUpdatedContract.Delta, oUpdatedContract.Gamma, _
						oUpdatedContract.Theta, oUpdatedContract.Vega, oUpdatedContract.Date)
			End SyncLock
		Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeInfo)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
		End Try

	End Sub

	''' <summary>
	''' Accepts an option only if it expired no more than seven days ago, its symbol parses, its
	''' parsed underlying matches this underlying case-insensitively, and it is not weekly unless
	''' the options module is authorized.
	''' </summary>
	Public Function IsValidOption(oOption As VTBase80.IOption) As Boolean
		Dim sUnderlyer As String
		Dim sNativeInfo As String = String.Empty
		Try
			' Normalizes the stored symbol the same way option symbols name their underlying, e.g.
			' "$XYZ" becomes "XYZ" and "AB.C" becomes "ABC".
			Dim sUnderlyingSymbol As String = FixUnderlyingSymbol(msSymbol)

			' Without globals the local clock is used; otherwise the application's OT_Now time.
			If goGlobals Is Nothing Then
				If oOption.ExpirationDate < Now.AddDays(-7) Then
					Return False
				End If
			ElseIf oOption.ExpirationDate < goGlobals.OT_Now().AddDays(-7) Then
				Return False
			End If
			Dim bCall As Boolean = False
			Dim dExp As Date = Nothing
			Dim fStrike As Single = 0
			If ParseOptionSymbol(oOption.Symbol, bCall, sUnderlyer, dExp, fStrike) = False Then Return False
			If String.Compare(sUnderlyingSymbol, sUnderlyer, True) <> 0 Then Return False
			If goSecurity.AuthorizedOptionsModule2 = False AndAlso oOption.IsWeekly = True Then Return False
			Return True
		Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeInfo)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
		End Try
	End Function

	''' <summary>
	''' Marks the contract as not from the real chain and files it by its Call flag; a symbol
	''' already present keeps its existing entry and the new object is not stored.
	''' </summary>
	Public Sub AddHistContract(oContract As VTBase80.IOptionContract)
		Dim sNativeInfo As String = String.Empty
		Try
			SyncLock moHistCallChain
				oContract.Contract.IsFromRealChain = False
				If oContract.Contract.Call Then
					If moHistCallChain.ContainsKey(oContract.Contract.Symbol) = False Then
						moHistCallChain.Add(oContract.Contract.Symbol, oContract)
					End If
				Else
					If moHistPutChain.ContainsKey(oContract.Contract.Symbol) = False Then
						moHistPutChain.Add(oContract.Contract.Symbol, oContract)
					End If
				End If
			End SyncLock
		Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeInfo)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
		End Try
	End Sub

	''' <summary>
	''' Searches calls first and then puts; on a miss TryGetValue leaves oContract as Nothing.
	''' </summary>
	Public Function TryGetContract(sSymbol As String, ByRef oContract As VTBase80.IOptionContract) As Boolean
		Dim sNativeInfo As String = String.Empty
		Try
			SyncLock moCallChain
				If moCallChain.TryGetValue(sSymbol, oContract) = False Then
					Return moPutChain.TryGetValue(sSymbol, oContract)
				End If
			End SyncLock
			Return True
		Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeInfo)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
		End Try
	End Function

	''' <summary>
	''' Starts a history load: the count resets and ReDim (100) allocates 101 slots, discarding any
	''' previous history.
	''' </summary>
	Public Sub BeginAddHistory()
		Dim sNativeInfo As String = String.Empty
		Try
			SyncLock matHistory
				mnNumRecords = 0
				ReDim matHistory(100)
			End SyncLock
		Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeInfo)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
		End Try
	End Sub

	Public Sub AddHistoryRecord(tRecord As VTBase80.TypeOptionableHistoryRecord)
		Dim sNativeInfo As String = String.Empty
		Try
			SyncLock matHistory
				' Grows in steps of about 100: with 101 slots full, ReDim Preserve (201) makes
				' 202; loading 250 records passes through 101, 202 and 302 slots.
				If mnNumRecords >= matHistory.Length Then
					ReDim Preserve matHistory(mnNumRecords + 100)
				End If
				' Records must be appended in ascending date order, because every lookup
				' binary-searches the array.
				matHistory(mnNumRecords) = tRecord
				mnNumRecords += 1
			End SyncLock
		Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeInfo)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
		End Try
	End Sub

	''' <summary>
	''' Trims the array to exactly mnNumRecords so binary searches never see empty padding slots;
	''' with zero records ReDim (-1) leaves an empty array.
	''' </summary>
	Public Sub EndAddHistory()
		Dim sNativeInfo As String = String.Empty
		Try
			SyncLock matHistory
				ReDim Preserve matHistory(mnNumRecords - 1)
				mbHistoryLoaded = True
			End SyncLock
		Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeInfo)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
		End Try
	End Sub

	''' <summary>
	''' Must precede refilling the chain, since ClearChain empties it along with all derived caches.
	''' </summary>
	Public Sub BeginChainUpdate()
		Dim sNativeInfo As String = String.Empty
		Try
			'Make sure that the contract is up to date
			' and clear out existing chain.

			Call ClearChain()
		Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeInfo)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
		End Try
	End Sub

	Public Sub EndChainUpdate()
		Dim sNativeInfo As String = String.Empty
		Try
			' Now update opts based on the quote time returned by the news service.
			' The last update time can't be used to time stamp the chain because it
			' might be way off.
			Dim oCur As COptionContract
			' Reset first so the result is the latest quote time among the current contracts, not
			' an older maximum; an empty chain leaves it at the default Date.
			mdMostRecentQuoteTime = Nothing
			SyncLock moCallChain
				' The loop variable is typed COptionContract, so each stored contract is cast; a
				' contract of another type would throw InvalidCastException.
				For Each oCur In moCallChain.Values
					If oCur.Date > mdMostRecentQuoteTime Then
						mdMostRecentQuoteTime = oCur.Date
					End If
				Next
				For Each oCur In moPutChain.Values
					If oCur.Date > mdMostRecentQuoteTime Then
						mdMostRecentQuoteTime = oCur.Date
					End If
				Next
			End SyncLock
		Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeInfo)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
		End Try
	End Sub

	''' <summary>
	''' True only when both the call and put chains have at least one contract.
	''' </summary>
	Public ReadOnly Property HasChain() As Boolean Implements VTBase80.IOptionable.HasChain
		Get
			Dim sNativeInfo As String = String.Empty
			Try
				SyncLock moCallChain
					Return CBool(If(moPutChain.Count > 0 AndAlso moCallChain.Count > 0, 1, 0))
				End SyncLock
			Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeInfo)
				LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
			End Try
		End Get
	End Property

	''' <summary>
	''' Replaces the destination's chain with the same contract objects, not copies, so later
	''' SetData updates on either side are visible to both.
	''' </summary>
	Public Sub CopyChainTo(oDestination As COptionable)
		Dim sNativeInfo As String = String.Empty
		Try
			Dim oCall As VTBase80.IOptionContract
			Dim oPut As VTBase80.IOptionContract

			oDestination.ClearChain()
			SyncLock moCallChain
				For Each oCall In moCallChain.Values
					oDestination.AddContract(oCall)
				Next
				For Each oPut In moPutChain.Values
					oDestination.AddContract(oPut)
				Next
				' Another instance's private field is reachable here because both objects are of
				' this class.
				oDestination.mdMostRecentQuoteTime = mdMostRecentQuoteTime
			End SyncLock
		Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeInfo)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
		End Try
	End Sub

	''' <summary>
	''' Replays the source history through the destination's Begin/Add/End sequence, so the
	''' destination ends trimmed and marked loaded; matHistory.Length equals mnNumRecords once
	''' EndAddHistory has trimmed the source.
	''' </summary>
	Public Sub CopyHistoryTo(oDestination As COptionable)
		Dim sNativeInfo As String = String.Empty
		Try
			Dim lIndex As Integer

			SyncLock matHistory
				oDestination.BeginAddHistory()
				For lIndex = 0 To matHistory.Length - 1
					oDestination.AddHistoryRecord(matHistory(lIndex))
				Next
				oDestination.EndAddHistory()
			End SyncLock
		Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeInfo)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
		End Try
	End Sub

	''' <summary>
	''' Scans in array order for the base strike: an exact match to the stock price returns its
	''' index and sets bAtMoney. Otherwise it stops at the first call strike above the price or the
	''' first put strike below it, returning that index for out of the money or the one before for
	''' in the money. Example: calls 45, 50, 55 with stock 52 stop at 55, giving 2 out of the money
	''' or 1 (strike 50) in the money. Returns -1 when no strike qualifies.
	''' </summary>
	Private Function FindBaseContractIndex(oChain() As VTBase80.IOptionContract, bITM As Boolean, fStockPrice As Single, ByRef bAtMoney As Boolean) As Integer
		Dim nBaseContractIndex As Integer = -1
		bAtMoney = False
		For i As Integer = 0 To oChain.Length - 1
			With oChain(i)
				If .Contract.StrikePrice = fStockPrice Then
					bAtMoney = True
					Return i
				Else
					If bITM Then
						If .Contract.Call AndAlso fStockPrice - .Contract.StrikePrice < 0 Then
							nBaseContractIndex = i - 1
							Exit For
						ElseIf .Contract.Call = False AndAlso fStockPrice - .Contract.StrikePrice > 0 Then
							nBaseContractIndex = i - 1
							Exit For
						End If
					Else
						If .Contract.Call AndAlso fStockPrice - .Contract.StrikePrice < 0 Then
							nBaseContractIndex = i
							Exit For
						ElseIf .Contract.Call = False AndAlso fStockPrice - .Contract.StrikePrice > 0 Then
							nBaseContractIndex = i
							Exit For
						End If
					End If
				End If
			End With
		Next
		Return nBaseContractIndex
	End Function

	''' <summary>
	''' Groups contracts by their full ExpirationDate value, time included, keeping input order
	''' within each group; keys come out ascending because SortedList orders them. Returns Nothing
	''' for an empty or missing input.
	''' </summary>
	Private Function GetSortedChainGroupedByDate(oChain() As VTBase80.IOptionContract) As SortedList(Of Date, VTBase80.IOptionContract())
		Dim aoOptions() As VTBase80.IOptionContract
		Dim i As Integer
		Dim al As ArrayList
		Dim oSortedOptions As New SortedList(Of Date, ArrayList)
		Dim oReturn As New SortedList(Of Date, VTBase80.IOptionContract())

		'Might need to check for valid chain right here
		If oChain Is Nothing OrElse oChain.Length = 0 Then Return Nothing
		For i = 0 To oChain.Length - 1
			Dim oCont As VTBase80.IOptionContract = oChain(i)
			If oSortedOptions.ContainsKey(oCont.Contract.ExpirationDate) Then
				al = oSortedOptions(oCont.Contract.ExpirationDate)
				al.Add(oChain(i))
			Else
				al = New ArrayList
				al.Add(oChain(i))
				oSortedOptions.Add(oCont.Contract.ExpirationDate, al)
			End If
			oCont = Nothing
		Next
		'May not need this check here
		If oSortedOptions.Count = 0 Then Return Nothing
		For i = 0 To oSortedOptions.Count - 1
			' ArrayList.ToArray with the interface type produces a typed array that DirectCast can
			' accept.
			aoOptions = DirectCast(oSortedOptions.Values(i).ToArray(GetType(VTBase80.IOptionContract)), VTBase80.IOptionContract())
			oReturn.Add(oSortedOptions.Keys(i), aoOptions)
		Next
		Return oReturn
	End Function


	''' <summary>
	''' Rebuilds the live chain from an XML file written by Save, keeping only contracts that load,
	''' pass IsValidOption and meet the weekly authorization rule.
	''' </summary>
	Public Sub Load(sFile As String)
		Dim sNativeInfo As String = String.Empty
		Try
			Dim oDoc As XmlDocument
			Dim oContract As COptionContract
			Dim oOptionNodeInfo As XmlNode
			Dim sVersion As String
			Dim oNodes As XmlNodeList
			Dim oNode As XmlNode


			oDoc = New XmlDocument
			' With no resolver, loading does not fetch external DTDs or entities.
			oDoc.XmlResolver = Nothing
			Try
				SyncLock moCallChain
					' The chains are emptied before the file checks, so a missing, empty or
					' outdated file leaves the chain empty.
					moPutChain.Clear()
					moCallChain.Clear()
					If IO.File.Exists(sFile) = False Then Exit Sub
					oDoc.Load(sFile)
					If oDoc.InnerXml.Length = 0 Then Exit Sub
					oOptionNodeInfo = oDoc.SelectSingleNode("/Info")
					sVersion = GetXMLValue(oOptionNodeInfo, "@Version")
					' Files without a version or below version 3 are deleted, matching the version
					' Save writes, so a fresh copy must be fetched.
					If sVersion.Length = 0 OrElse StringToIntegerUS(sVersion) < 3 Then
						'Because version information is stored in teh Info, an old version
						''means that the files needs to be updated
						'Something has been detected in the XML that is the wrong Format
						'File needs to be deleted and reloaded from the server
						IO.File.Delete(sFile)
						Exit Sub
					End If
					msSymbol = GetXMLValue(oOptionNodeInfo, "@Symbol")
					' Dates are stored in a fixed US format, so the file reads the same under any
					' current culture.
					mdMostRecentQuoteTime = DateStringToUS(GetXMLValue(oOptionNodeInfo, "@MostRecentQuoteTime"))
					mdUpdated = DateStringToUS(GetXMLValue(oOptionNodeInfo, "@LastUpdated"))

					'Read in the calls..
					oNodes = oDoc.SelectNodes("/Info/Calls/Contract")
					For Each oOptionNodeInfo In oNodes
						oContract = New COptionContract
						If oContract.Load(oOptionNodeInfo, msSymbol) Then
							If IsValidOption(oContract.Contract) = True Then
								' Weekly contracts are kept only with the options module
								' authorization; this is checked here as well as in IsValidOption.
								If goSecurity.AuthorizedOptionsModule2 = True OrElse oContract.Contract.IsWeekly = False Then
									mbHasWeeklyOptions = CBool(If(mbHasWeeklyOptions = True OrElse oContract.Contract.IsWeekly = True, 1, 0))
									moCallChain.Add(oContract.Contract.Symbol, oContract)
								End If
							End If
						End If
					Next

					'Read in the puts...
					oNodes = oDoc.SelectNodes("/Info/Puts/Contract")
					For Each oNode In oNodes
						oContract = New COptionContract
						If oContract.Load(oNode, msSymbol) Then
							If IsValidOption(oContract.Contract) = True Then
								If goSecurity.AuthorizedOptionsModule2 = True OrElse oContract.Contract.IsWeekly = False Then
									mbHasWeeklyOptions = CBool(If(mbHasWeeklyOptions = True OrElse oContract.Contract.IsWeekly = True, 1, 0))
									moPutChain.Add(oContract.Contract.Symbol, oContract)
								End If
							End If
						End If
					Next
				End SyncLock
			Catch ex As Exception
				' Any failure during parsing ends the load here, keeping the contracts read so
				' far; a symbol repeated in the file makes SortedList.Add throw and stops it at
				' that point.
				LogError(ex, Err.Number, Err.Description, True)
			End Try
		Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeInfo)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
		End Try
	End Sub

	''' <summary>
	''' Writes the live chain as XML to a temporary file and swaps it in, so a failure while writing
	''' leaves the existing file in place.
	''' </summary>
	Public Sub Save(sFile As String)
		Dim sNativeInfo As String = String.Empty
		Try


			Dim oXmlTextWriter As Xml.XmlTextWriter
			Dim sFileTemp As String
			Dim oCont As VTBase80.IOptionContract


			' The temporary name is the target path with "tmp" appended.
			sFileTemp = sFile & "tmp"
			' Nothing is written when there is neither a file nor a chain; an existing file with
			' an empty chain is overwritten with empty call and put lists.
			If System.IO.File.Exists(sFile) = False AndAlso Me.HasChain = False Then
				Exit Sub
			End If
			If System.IO.File.Exists(sFileTemp) Then
				System.IO.File.Delete(sFileTemp)
			End If

			oXmlTextWriter = New Xml.XmlTextWriter(sFileTemp, System.Text.Encoding.UTF8)
			Try
				SyncLock moCallChain
					With oXmlTextWriter
						.WriteStartDocument()
						XMLNewLine(oXmlTextWriter, 0)
						.WriteStartElement("Info")
						.WriteAttributeString("Symbol", msSymbol)
						.WriteAttributeString("MostRecentQuoteTime", DateFormatToUS(mdMostRecentQuoteTime))
						.WriteAttributeString("LastUpdated", DateFormatToUS(mdUpdated))
						'Need to specify version here
						.WriteAttributeString("Version", NumericToUS(3))    'change this from 2 to 3 if we add DateDeleted to contracts

						XMLNewLine(oXmlTextWriter, 1)
						.WriteStartElement("Calls")
						For Each oCont In moCallChain.Values
							DirectCast(oCont, GalteRix.COptionContract).Save(oXmlTextWriter)
						Next
						XMLNewLine(oXmlTextWriter, 1)
						.WriteEndElement()


						XMLNewLine(oXmlTextWriter, 1)
						XMLNewLine(oXmlTextWriter, 1)
						.WriteStartElement("Puts")
						For Each oCont In moPutChain.Values
							DirectCast(oCont, GalteRix.COptionContract).Save(oXmlTextWriter)
						Next
						XMLNewLine(oXmlTextWriter, 1)
						.WriteEndElement()

						XMLNewLine(oXmlTextWriter, 0)
						.WriteEndElement()
						.WriteEndDocument()
					End With
				End SyncLock
				' The existing file is deleted before the rename, because Rename does not
				' overwrite a target that exists.
				If System.IO.File.Exists(sFile) = True Then
					System.IO.File.Delete(sFile)
				End If
				' The writer must be closed before Rename so the temporary file is no longer held
				' open; setting it to Nothing keeps the Finally block from closing it twice.
				oXmlTextWriter.Close() : oXmlTextWriter = Nothing
				Rename(sFileTemp, sFile)
			Catch ex As Exception
				LogError(ex, Err.Number, Err.Description, True)
			Finally
				' Closes the writer when an exception left it open, so the temporary file is
				' released.
				If oXmlTextWriter IsNot Nothing Then
					oXmlTextWriter.Close()
				End If
			End Try
		Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeInfo)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
		End Try
	End Sub

	''' <summary>
	''' Strips one leading "$" and every dot; a Nothing symbol throws on StartsWith.
	''' </summary>
	Private Function FixUnderlyingSymbol(sSymbol As String) As String
		If sSymbol.StartsWith("$") Then
			FixUnderlyingSymbol = sSymbol.Substring(1)
		Else
			FixUnderlyingSymbol = sSymbol
		End If
		If FixUnderlyingSymbol.Contains(".") Then FixUnderlyingSymbol = FixUnderlyingSymbol.Replace(".", "")
	End Function

End Class
