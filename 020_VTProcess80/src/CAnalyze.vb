Option Strict Off
Option Explicit On

Imports VTBase80
Imports VTUtility80
Imports VTProcess80.modProcess80
Imports VTWeb80
Imports VTVotingEngine80
Imports VTUtility80.CUtility
Imports VTPatternEngine80.modPatternMain
Imports VTPatternEngine80.modEngine
Imports VTPatternEngine80.modPatterns
Imports VTPatternEngine80.modCandlePatterns

<ComClass("3F587535-CBBF-4453-93D6-D121679182A9", "C827E7F9-DDC5-495E-BFEB-8C4BA5B09931")> _
Partial Public Class CAnalyze
	Implements VTBase80.IOTDataNotify, VTBase80.IAnalyze, IDisposable

	#Region " Private Enums "
	Private Enum enuAnalysisProgress
		eUndefined
		eGetData
		eAnalyzeApex
		eAnalyzeSignals
		eAnalyzeEvents
		eAnalyzeStatus
		eAnalyzeEnd
	End Enum

	#End Region

	#Region "Private Data Members"
	Private msSymbol As String
	Private msCountry As String
	Private msExchange As String
	Private mnSymbolType As VTBase80.enuSymbolType

	Private mnMinPeriodicity As VTBase80.enuPeriodicity
	Private mnMinCompression As Short

	Private mdMarketDate As Date ' Date when marketdata was updated
	Private mdDateBTEnd As Date ' Last date of data saved in files

	Private mbBacktestOutOfDate As Boolean

	Private mrBenchmarkPrice As Date ' Benchmark price (modify from first result screen)

	Private mrSpread As Double ' Bid Ask spread when user trades

	' Local array of periodicities to analyze
	' Items in this array are in fact 'references' to the items in the moPCS array in CProduct class, so any changes on the properties of these variables
	' will change directly the properties of the items in the moPCS array (in CProduct class)
	Private matPCS() As TypePCRecord

	' Pointer to notifier object.

	' Events
	Public Event AnalyzeProgress(ByVal oAnalyze As VTBase80.IAnalyze, ByVal nPercentDone As Integer)
	Public Event NewSignal(ByVal oAnalyze As VTBase80.IAnalyze)

	' IndicatorValue Collection
	Private nNumberOfIndicatorValueCollections As Integer
	'soIndicatorColObjects is an array of object references which points to the actual Indicator Value Collections.
	Private moIndicatorColObjects() As Object
	' with this implementation we expect the first component of 'matPCS' array to have corresponding indicator value collection.
	' eg moIndicatorColObjects(0) corresponds to the indicator value collection for matPCS(0)
	' and so on for [1] [2] [3] [4]
	' as these will be the indicator value collections for 'Daily' [narrow,medium,wide] & 'Minutes' periodicity

	#End Region

	Public Sub Dispose() Implements IDisposable.Dispose
		Dim sLastFunction As String = String.Empty

		' The filter lets FilterNativeException decide which exceptions are logged and swallowed.
		' Any exception it rejects propagates to the caller. Destroy runs before the notifier and
		' indicator references are cleared.
		Try
			' Prepare to get a nice log
			Call Destroy()

			mcolNotify = Nothing

			Erase moIndicatorColObjects
			moSymbol = Nothing


		Catch ex As Exception When FilterNativeException(IntPtr.Zero, sLastFunction)
			' Log the error
			LogError(ex, Err.Number(), Err.Description(), ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sLastFunction, False)
		End Try
	End Sub

	''' <summary>
	''' When the filter accepts an exception, the getter falls through to Return Nothing, so the
	''' caller receives the type's default value. The other getters follow the same pattern.
	''' </summary>
	Public ReadOnly Property IAnalyze_Symbol() As String Implements VTBase80.IAnalyze.Symbol
		Get
			Dim sLastFunction As String = String.Empty

			Try
				' Prepare to get a nice log

				Return msSymbol

			Catch ex As Exception When FilterNativeException(IntPtr.Zero, sLastFunction)
				' Log the error
				LogError(ex, Err.Number(), Err.Description(), ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sLastFunction, False)
			End Try
			' Code for Exit Property Symbol

			Return Nothing

		End Get
	End Property

	Public ReadOnly Property IAnalyze_Country() As String Implements VTBase80.IAnalyze.Country
		Get
			Dim sLastFunction As String = String.Empty

			Try
				' Prepare to get a nice log

				Return msCountry

			Catch ex As Exception When FilterNativeException(IntPtr.Zero, sLastFunction)
				' Log the error
				LogError(ex, Err.Number(), Err.Description(), ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sLastFunction, False)
			End Try
			' Code for Exit Property Country

			Return Nothing

		End Get
	End Property

	Public ReadOnly Property IAnalyze_Exchange() As String Implements VTBase80.IAnalyze.Exchange
		Get
			Dim sLastFunction As String = String.Empty

			Try
				' Prepare to get a nice log

				Return msExchange

			Catch ex As Exception When FilterNativeException(IntPtr.Zero, sLastFunction)
				' Log the error
				LogError(ex, Err.Number(), Err.Description(), ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sLastFunction, False)
			End Try
			' Code for Exit Property Exchange

			Return Nothing

		End Get
	End Property

	Public ReadOnly Property IAnalyze_SymbolType() As VTBase80.enuSymbolType Implements VTBase80.IAnalyze.SymbolType
		Get
			Dim sLastFunction As String = String.Empty

			Try
				' Prepare to get a nice log

				Return mnSymbolType

			Catch ex As Exception When FilterNativeException(IntPtr.Zero, sLastFunction)
				' Log the error
				LogError(ex, Err.Number(), Err.Description(), ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sLastFunction, False)
			End Try
			' Code for Exit Property SymbolType

			Return Nothing

		End Get
	End Property

	' Old check to determine if backtest results have been updated since last market data update

	Public ReadOnly Property IAnalyze_BacktestOutOfDate() As Boolean Implements VTBase80.IAnalyze.BacktestOutOfDate
		Get
			Dim sLastFunction As String = String.Empty

			Try
				' Prepare to get a nice log

				Return mbBacktestOutOfDate

			Catch ex As Exception When FilterNativeException(IntPtr.Zero, sLastFunction)
				' Log the error
				LogError(ex, Err.Number(), Err.Description(), ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sLastFunction, False)
			End Try
			' Code for Exit Property BacktestUpdated

			Return Nothing

		End Get
	End Property

	''' <summary>
	''' Fills the signal outputs for one periodicity and compression from the best strategy's voted
	''' signals. The reset block below sets most outputs to zero or empty first, so any early exit
	''' leaves them that way. A current value is set only when the newest signal is dated on the
	''' last bar. A previous value is set only when the second-newest signal is dated on the bar
	''' before it.
	''' </summary>
	Public Sub GetSignalInfo(ByVal nPeriodicity As VTBase80.enuPeriodicity, ByVal nCompression As Short, ByRef lSignalCurrent As Integer, ByRef nCurrentAdv As Short, ByRef lBarsInTrade As Integer, ByRef lSignalPreviousBar As Integer, ByRef nPreviousAdv As Short, ByRef nSignalCurrentOP As Integer, ByRef nSignalPreviousOP As Integer, ByRef sStrategy As String, ByRef nSignalEnumCurrent As VTBase80.enuSignals, ByRef nSignalEnumPrevBar As VTBase80.enuSignals) Implements VTBase80.IAnalyze.GetSignalInfo

		Dim sLastFunction As String = String.Empty

		Try

			Dim lData() As Integer
			Dim lSignals() As Integer = Nothing
			Dim nNumSig As Integer = 0

			Dim tDP As VTBase80.CNSDPBase
			Dim nIdx As Integer

			Dim oSignals As VTBase80.CVotingSignalsBase
			Dim oSS As VTBase80.CVotingSignalsBase

			' Output variables
			lSignalCurrent = 0 ' if 0, there is no signal in the list of signals with a date = last bar date,
			' otherwise this has the last signal, or zero if last signal is a Z
			lBarsInTrade = 0 ' Regardless of there is a signal or not in the last bar, this always has the # of bars since last Z or previous signal date
			lSignalPreviousBar = 0 ' if 0, there is no signal inside the signals list with a date = one bar before the last bar
			' otherwise, it will keep the last signal prior to the last bar
			nCurrentAdv = 0 ' if lSginalCurrent = 0 then no ADV info is given. If not, this will contain the agreement level of the current signal.
			nPreviousAdv = 0 ' same but with the previous bar signal, if lSignalPrevious has a non zero value
			sStrategy = ""

			'Get the index for the product in gaa_moProduct

			nIdx = PCRecord(nPeriodicity, nCompression, False)
			' A negative index means no record for this periodicity and compression, and all
			' outputs stay at their reset values.
			If nIdx < 0 Then Exit Sub

			oSignals = matPCS(nIdx).oSignals

			If oSignals Is Nothing Then
				Exit Sub
			End If

			' Only the best strategy's signal set is used here, whatever strategy the caller may
			' be viewing.
			oSS = oSignals.GetSignals(goVote.BestStrategy)

			If (oSS Is Nothing) Then
				Exit Sub
			End If

			' get the strategy last stats
			Dim tSt As TSTATS
			oSS.VotedStatistics(nPeriodicity, nCompression, tSt)

			' set strategy name, possibly from the tstats getting a full name if the current is a short name or if need to load the strategy...
			sStrategy = tSt.sStrategy
			' The name from the statistics is cleaned only when the voting engine has not loaded a
			' strategy under that exact name.
			If (Not goVote.StrategyLoaded(sStrategy)) Then
				CleanStrategyNameEx(sStrategy)
			End If

			' Okay, we have the symbol record in hand.  Now determine is we double P or W have
			' a signal for the last bar of data.  If a signal for the last bar exists, check for
			' the previous.
			tDP = moData.DPObject(nPeriodicity, nCompression)

			' With no bars there is no last-bar date to compare against. The checks below also
			' read tDP.Date(NumRec - 1), so NumRec must be at least 1.
			If (tDP Is Nothing) OrElse (tDP.NumRec <= 0) Then
				Exit Sub
			End If

			' lSignals and lData are read as parallel arrays: entry i is a signal and the bar
			' index it falls on. Entry nNumSig - 1 is treated as the newest.
			nNumSig = oSignals.VotedSignals(nPeriodicity, nCompression, lSignals, lData, Nothing, Nothing)

			If (nNumSig <= 0) Then
				Exit Sub
			End If

			' If last signal is today (last bar date), lSignalCurrent will have the signal
			If tDP.NumRec > lData(nNumSig - 1) AndAlso tDP.Date(lData(nNumSig - 1)) = tDP.Date(tDP.NumRec - 1) Then
				' The enclosing test requires the newest signal's bar index to be below NumRec,
				' which keeps tDP.Date inside the data. It also requires that bar's date to equal
				' the last bar's date. For example, with NumRec = 250 and lData(nNumSig - 1) = 249
				' on the same date as bar 249, this is a current signal. An index of 247 leaves
				' lSignalCurrent at 0.
				nSignalEnumCurrent = ConvertSignalToSignalEnum(lSignals(nNumSig - 1), True)
				lSignalCurrent = nSignalEnumCurrent
				' Bars in trade, the OP signal and the agreement level all come from
				' VotedStatistics for the best strategy, not from the lSignals/lData arrays.
				lBarsInTrade = tSt.DaysInSig
				' eSignal.NOSignal is reported as 0, so callers test for zero rather than for the
				' enum value.
				nSignalCurrentOP = IIf(tSt.sigOP = eSignal.NOSignal, 0, tSt.sigOP)
				nCurrentAdv = tSt.adv
			End If

			' if the last before last signal is yesterday, lSinaglPreviousBar will have the signal, otherwise 0
			If (nNumSig > 1) AndAlso (tDP.NumRec > lData(nNumSig - 2)) AndAlso (tDP.Date(lData(nNumSig - 2)) = tDP.Date(tDP.NumRec - 2)) Then
				' get the strategy stat
				oSS.SignalStatistics(tDP, nPeriodicity, nCompression, tDP.Date(tDP.NumRec - 2), StrComp(sStrategy, "All Strategies", vbTextCompare) = 0, tSt)
				' The enclosing test needs at least two signals, with the second-newest on bar
				' NumRec - 2. SignalStatistics above overwrites tSt with that bar's figures. The
				' current-bar block must therefore run first, while tSt still holds the latest
				' voted statistics.
				nSignalEnumPrevBar = ConvertSignalToSignalEnum(lSignals(nNumSig - 2), False)
				lSignalPreviousBar = nSignalEnumPrevBar
				nSignalPreviousOP = IIf(tSt.sigOP = eSignal.NOSignal, 0, tSt.sigOP)
				nPreviousAdv = tSt.adv
			End If

		Catch ex As Exception When FilterNativeException(IntPtr.Zero, sLastFunction)
			' Log the error
			LogError(ex, Err.Number(), Err.Description(), ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sLastFunction, False)
		End Try

	End Sub

	Private Function IAnalyze_CurrentSignal(ByVal nPeriodicity As VTBase80.enuPeriodicity, ByVal nCompression As Short) As Integer Implements VTBase80.IAnalyze.CurrentSignal
		Return CurrentSignal(nPeriodicity, nCompression)
	End Function

	Private Sub IAnalyze_GetPatternInfo(ByVal nPeriodicity As VTBase80.enuPeriodicity, ByVal nCompression As Short, ByRef tPatternInfo() As VTBase80.TypePatternInfo) Implements VTBase80.IAnalyze.GetPatternInfo
		' This looks the record up with FindPCIndex, not PCRecord. When nothing is found,
		' tPatternInfo keeps the caller's value instead of being set to Nothing.
		Dim nIndex As Integer = FindPCIndex(nPeriodicity, nCompression)
		If nIndex < 0 Then
			Exit Sub
		End If
		If matPCS(nIndex).aoPatternsInfo Is Nothing OrElse matPCS(nIndex).aoPatternsInfo.Length = 0 Then
			tPatternInfo = Nothing
		Else
			' Only the last entry of aoPatternsInfo is returned. Earlier entries are never read
			' here.
			tPatternInfo = matPCS(nIndex).aoPatternsInfo(matPCS(nIndex).aoPatternsInfo.Length - 1).GetPatternCollection
		End If

	End Sub

	#Region "IOTDataNotify functions"
	''' <summary>
	''' This is the name the class reports through IOTDataNotify, with the symbol appended to a
	''' fixed prefix.
	''' </summary>
	ReadOnly Property Name() As String Implements VTBase80.IOTDataNotify.Name
		Get
			Return "CAnalysis: " & msSymbol
		End Get
	End Property

	ReadOnly Property IsChart() As Boolean Implements VTBase80.IOTDataNotify.IsChart
		Get
			Return False
		End Get
	End Property

	''' <summary>
	''' Real-time ticks, bars and data-change notices are accepted but ignored. The stored analysis
	''' results are not refreshed by them.
	''' </summary>
	Private Sub NotifyTick(ByVal oData As VTBase80.IOTRTData, ByVal bTrade As Boolean, ByVal bLastTick As Boolean) Implements VTBase80.IOTDataNotify.NotifyTick

	End Sub

	Private Sub NotifyBars(ByVal oData As VTBase80.IOTRTData, ByVal nPeriodicity As VTBase80.enuPeriodicity, ByVal nCompression As Short, ByVal nNumBars As Integer) Implements VTBase80.IOTDataNotify.NotifyBars
	End Sub

	Private Sub NotifyChange(ByVal oData As VTBase80.IOTRTData, ByVal nMessage As VTBase80.enuDataChangedType, ByVal nPeriodicity As VTBase80.enuPeriodicity, ByVal nCompression As Short) Implements VTBase80.IOTDataNotify.NotifyChange
	End Sub
	#End Region

	Public Property Symbol() As String
		Get
			Dim sLastFunction As String = String.Empty

			Try
				' Prepare to get a nice log

				Return msSymbol

			Catch ex As Exception When FilterNativeException(IntPtr.Zero, sLastFunction)
				' Log the error
				LogError(ex, Err.Number(), Err.Description(), ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sLastFunction, False)
			End Try
			' Code for Exit Getting Symbol

			Return Nothing

		End Get

		Set(ByVal sSymbol As String)
			msSymbol = sSymbol
		End Set
	End Property

	Public Property Country() As String
		Get
			Dim sLastFunction As String = String.Empty

			Try
				' Prepare to get a nice log

				Return msCountry

			Catch ex As Exception When FilterNativeException(IntPtr.Zero, sLastFunction)
				' Log the error
				LogError(ex, Err.Number(), Err.Description(), ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sLastFunction, False)
			End Try
			' Code for Exit Getting Country

			Return Nothing

		End Get
		Set(ByVal sCountry As String)
			msCountry = sCountry
		End Set
	End Property

	Public Property Exchange() As String
		Get
			Dim sLastFunction As String = String.Empty

			Try
				' Prepare to get a nice log

				Return msExchange

			Catch ex As Exception When FilterNativeException(IntPtr.Zero, sLastFunction)
				' Log the error
				LogError(ex, Err.Number(), Err.Description(), ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sLastFunction, False)
			End Try
			' Code for Exit Getting Exchange

			Return Nothing

		End Get
		Set(ByVal sExchange As String)
			msExchange = sExchange
		End Set

	End Property

	Public Property SymbolType() As VTBase80.enuSymbolType
		Get
			Dim sLastFunction As String = String.Empty

			Try
				' Prepare to get a nice log

				Return mnSymbolType

			Catch ex As Exception When FilterNativeException(IntPtr.Zero, sLastFunction)
				' Log the error
				LogError(ex, Err.Number(), Err.Description(), ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sLastFunction, False)
			End Try
			' Code for Exit Getting SymbolType

			Return Nothing

		End Get

		Set(ByVal nSymbolType As VTBase80.enuSymbolType)
			mnSymbolType = nSymbolType
		End Set
	End Property

	Public ReadOnly Property SignalsPC(ByVal sStrategy As String, ByVal nPeriodicity As VTBase80.enuPeriodicity, ByVal nCompression As Short) As VTBase80.CVotingSignalsBase
		Get
			Dim sLastFunction As String = String.Empty

			Try
				' Prepare to get a nice log

				Dim nIdx As Integer

				nIdx = PCRecord(nPeriodicity, nCompression, False)
				If nIdx < 0 Then
					Return Nothing
				Else
					' An empty or Nothing strategy name returns the whole signal set for this
					' periodicity. Any other name asks that set for one strategy's signals.
					If Len(sStrategy) = 0 Then
						Return matPCS(nIdx).oSignals
					Else
						If (matPCS(nIdx).oSignals IsNot Nothing) Then
							Return matPCS(nIdx).oSignals.GetStrategySignals(sStrategy)
						Else
							Return Nothing
						End If
					End If
				End If

			Catch ex As Exception When FilterNativeException(IntPtr.Zero, sLastFunction)
				' Log the error
				LogError(ex, Err.Number(), Err.Description(), ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sLastFunction, False)
			End Try

			' Code for Exit Getting SignalsPC
		End Get
	End Property

	Public Property DirtySetup(ByVal sStrategy As String, ByVal nPeriodicity As VTBase80.enuPeriodicity, ByVal nCompression As Short) As Boolean Implements VTBase80.IAnalyze.DirtySetup
		Get
			Dim sLastFunction As String = String.Empty

			Try
				' Prepare to get a nice log

				Dim nOffset As Integer
				Dim oSetupData As CAnalyze.CSetupData

				nOffset = PCRecord(nPeriodicity, nCompression, False)
				If nOffset < 0 Then
					Return False
				End If

				' A missing periodicity/compression record or an unknown strategy both read as not
				' dirty.
				If matPCS(nOffset).colSetupData.TryGetValue(sStrategy, oSetupData) = False Then
					Return False
				Else
					Return oSetupData.Dirty
				End If

			Catch ex As Exception When FilterNativeException(IntPtr.Zero, sLastFunction)
				' Log the error
				LogError(ex, Err.Number(), Err.Description(), ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sLastFunction, False)
			End Try
			' Code for Exit Getting DirtySetup

			Return Nothing

		End Get

		Set(ByVal Value As Boolean)
			Dim nOffset As Integer
			Dim oSetupData As CAnalyze.CSetupData

			nOffset = PCRecord(nPeriodicity, nCompression, False)
			If nOffset < 0 Then
				Exit Property
			End If

			' The setter has no Try block, unlike the getter, so its exceptions reach the caller.
			' It also creates an entry for an unknown strategy, so setting a flag adds a strategy
			' to colSetupData.
			If matPCS(nOffset).colSetupData.TryGetValue(sStrategy, oSetupData) = False Then
				' Does not exist yet. Add it
				oSetupData = New CSetupData(sStrategy)
				matPCS(nOffset).colSetupData.Add(sStrategy, oSetupData)
			End If

			oSetupData.Dirty = Value
		End Set
	End Property

	Public ReadOnly Property SetupData(ByVal sStrategy As String, ByVal nPeriodicity As VTBase80.enuPeriodicity, ByVal nCompression As Short) As String Implements VTBase80.IAnalyze.SetupData
		Get
			Dim sLastFunction As String = String.Empty

			Try
				' Prepare to get a nice log

				Dim nOffset As Integer
				Dim oSetupData As CAnalyze.CSetupData

				nOffset = PCRecord(nPeriodicity, nCompression, False)
				If nOffset < 0 Then
					Return ""
				End If

				' An unknown strategy or periodicity gives an empty string, so empty text cannot
				' be told apart from no entry.
				If matPCS(nOffset).colSetupData.TryGetValue(sStrategy, oSetupData) = False Then
					Return ""
				Else
					Return oSetupData.Data
				End If

			Catch ex As Exception When FilterNativeException(IntPtr.Zero, sLastFunction)
				' Log the error
				LogError(ex, Err.Number(), Err.Description(), ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sLastFunction, False)
			End Try
			' Code for Exit Getting SetupData

			Return Nothing

		End Get
	End Property

	Public Function SetSetupData(ByVal sStrategy As String, ByVal nPeriodicity As VTBase80.enuPeriodicity, ByVal nCompression As Short, ByVal sSetupData As String) As Boolean
		Dim sLastFunction As String = String.Empty

		Try
			' Prepare to get a nice log

			Dim nOffset As Integer
			Dim oSetupData As CAnalyze.CSetupData

			nOffset = PCRecord(nPeriodicity, nCompression, False)
			If nOffset < 0 Then
				Return False
			End If

			If matPCS(nOffset).colSetupData.TryGetValue(sStrategy, oSetupData) = False Then
				' Does not exist yet. Add it
				oSetupData = New CSetupData(sStrategy)
				matPCS(nOffset).colSetupData.Add(sStrategy, oSetupData)
			End If

			' Dirty is computed before Data is replaced, so it compares old against new. Storing
			' the same text again sets Dirty back to False, even if it was True. For example, with
			' Data "A", saving "A" gives False and saving "B" gives True.
			oSetupData.Dirty = (oSetupData.Data <> sSetupData)
			oSetupData.Data = sSetupData
			' The return value reports whether the stored text changed, not whether the save
			' succeeded. An unknown periodicity and compression also returns False.
			Return oSetupData.Dirty

		Catch ex As Exception When FilterNativeException(IntPtr.Zero, sLastFunction)
			' Log the error
			LogError(ex, Err.Number(), Err.Description(), ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sLastFunction, False)
		End Try
		' Code for Exit SetSetupData

		Return Nothing

	End Function

	Public ReadOnly Property MinPeriodicity() As VTBase80.enuPeriodicity
		Get
			Dim sLastFunction As String = String.Empty

			Try
				' Prepare to get a nice log

				Return mnMinPeriodicity

			Catch ex As Exception When FilterNativeException(IntPtr.Zero, sLastFunction)
				' Log the error
				LogError(ex, Err.Number(), Err.Description(), ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sLastFunction, False)
			End Try
			' Code for Exit Getting MinPeriodicity

			Return Nothing

		End Get
	End Property

	Public ReadOnly Property MinCompression() As Short
		Get
			Dim sLastFunction As String = String.Empty

			Try
				' Prepare to get a nice log

				Return mnMinCompression

			Catch ex As Exception When FilterNativeException(IntPtr.Zero, sLastFunction)
				' Log the error
				LogError(ex, Err.Number(), Err.Description(), ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sLastFunction, False)
			End Try
			' Code for Exit Getting MinCompression

			Return Nothing

		End Get
	End Property

	Public Property MarketDate() As Date
		Get
			Dim sLastFunction As String = String.Empty

			Try
				' Prepare to get a nice log

				Return mdMarketDate

			Catch ex As Exception When FilterNativeException(IntPtr.Zero, sLastFunction)
				' Log the error
				LogError(ex, Err.Number(), Err.Description(), ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sLastFunction, False)
			End Try
			' Code for Exit Getting MarketDate

			Return Nothing

		End Get

		Set(ByVal dDate As Date)
			mdMarketDate = dDate
		End Set
	End Property

	Public Function GetBacktestStartDate(ByVal nPeriodicity As VTBase80.enuPeriodicity, ByVal nCompression As Short) As Date
		Dim sLastFunction As String = String.Empty

		Try
			' Prepare to get a nice log

			Dim nIdx As Integer
			nIdx = PCRecord(nPeriodicity, nCompression, False)

			If nIdx >= 0 Then
				Return matPCS(nIdx).stats.dBTBeginDate
			Else
				' No record gives 1 Jan 1900, while the forward-test dates fall back to 1 Jan
				' 1998. Callers must check each sentinel separately.
				Return New Date(1900, 1, 1)
			End If

		Catch ex As Exception When FilterNativeException(IntPtr.Zero, sLastFunction)
			' Log the error
			LogError(ex, Err.Number(), Err.Description(), ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sLastFunction, False)
		End Try
		' Code for Exit Getting BacktestStartDate

	End Function

	''' <summary>
	''' One end date covers every periodicity, while the backtest start date is stored per record in
	''' matPCS.
	''' </summary>
	Public ReadOnly Property BacktestEndDate() As Date
		Get
			Dim sLastFunction As String = String.Empty

			Try
				' Prepare to get a nice log

				Return mdDateBTEnd

			Catch ex As Exception When FilterNativeException(IntPtr.Zero, sLastFunction)
				' Log the error
				LogError(ex, Err.Number(), Err.Description(), ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sLastFunction, False)
			End Try
			' Code for Exit Getting BacktestEndDate

			Return Nothing

		End Get
	End Property

	Public ReadOnly Property ForwardTestStart(ByVal nPeriodicity As VTBase80.enuPeriodicity, ByVal nCompression As Short) As Date
		Get
			Dim sLastFunction As String = String.Empty

			Try
				' Prepare to get a nice log

				Dim nIdx As Integer
				nIdx = PCRecord(nPeriodicity, nCompression, False)

				If (nIdx < 0) Then
					' 1 Jan 1998 is returned when this periodicity and compression has no record.
					' ForwardTestEnd uses the same value, so start and end are equal in that case.
					Return New Date(1998, 1, 1)
				End If

				Return matPCS(nIdx).dForwardTestStart

			Catch ex As Exception When FilterNativeException(IntPtr.Zero, sLastFunction)
				' Log the error
				LogError(ex, Err.Number(), Err.Description(), ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sLastFunction, False)
			End Try
			' Code for Exit Getting ForwardTestStart

			Return Nothing
		End Get
	End Property

	Public ReadOnly Property ForwardTestEnd(ByVal nPeriodicity As VTBase80.enuPeriodicity, ByVal nCompression As Short) As Date
		Get
			Dim sLastFunction As String = String.Empty

			Try
				' Prepare to get a nice log

				Dim nIdx As Integer
				nIdx = PCRecord(nPeriodicity, nCompression, False)

				If nIdx < 0 Then
					Return New Date(1998, 1, 1)
				End If

				Return matPCS(nIdx).dForwardTestEnd

			Catch ex As Exception When FilterNativeException(IntPtr.Zero, sLastFunction)
				' Log the error
				LogError(ex, Err.Number(), Err.Description(), ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sLastFunction, False)
			End Try
			' Code for Exit Getting ForwardTestEnd

			Return Nothing
		End Get
	End Property

End Class
