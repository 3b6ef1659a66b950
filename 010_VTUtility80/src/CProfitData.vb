' Holds the per-symbol parameters used to value trades, such as margin, price factor, leverage,
' pip, spread and exchange rate, together with daily margin and exchange-rate values for currency
' pairs. GetProfitData or SetProfitData reads the static fields from the symbol and, for non-USD
' currency pairs, looks up companion pair series alongside the run series. Calculate, SetMargin or
' SetExchangeRate then fill the current margin and rate for one bar or date. Margin and
' ExchangeRate return those current values when they are positive and the defaults otherwise.
' IsValid tells the caller whether the companion series were found or a retry is needed.
Imports VTBase80


<ComClass(CProfitData.ClassId, CProfitData.InterfaceId)> _
Public Class CProfitData
	Implements System.IComparable
	Implements IProfitData

#Region "COM Interface"
	''' <summary>
	''' These are the fixed COM class and interface identifiers; changing them breaks the binding of
	''' any registered COM client.
	''' </summary>
	Public Const ClassId As String = "D8DCDC68-C74F-4955-8A98-289C62980CBA"
	Public Const InterfaceId As String = "E45A50A2-B847-4C48-88BF-B9A0D9DD8677"
#End Region

#Region "Public Interface"
	Public Property CurrencyIndicator() As enuGlobalCurrencyIndicator Implements IProfitData.CurrencyIndicator
		Get
#If CATCHEXCEPTIONS Then
			Const csFUNCTION As String = "CurrencyIndicator"
			Dim sNativeStack As String = String.Empty

			Try
#End If

				Return mnCurrencyIndicator

#If CATCHEXCEPTIONS Then
			Catch oEx As System.Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeStack)
				' If the filter accepts the exception, it is logged and swallowed, so the getter
				' falls through and returns the type's default value. The same pattern in every
				' method means a caught failure yields 0, False or Nothing.
				modOTError.LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeStack, False)
				Err.Clear()
			End Try
#End If
		End Get
		Set(ByVal Value As enuGlobalCurrencyIndicator)
			mnCurrencyIndicator = Value
		End Set
	End Property
	Public Property DefaultMargin() As Double Implements IProfitData.DefaultMargin
		Get
			Return mdDefaultMargin
		End Get
		Set(ByVal Value As Double)
			mdDefaultMargin = Value
		End Set
	End Property
	Public Property DefaultExchangeRate() As Double Implements IProfitData.DefaultExchangeRate
		Get
			Return mdDefaultExchangeRate
		End Get
		Set(ByVal Value As Double)
			mdDefaultExchangeRate = Value
		End Set
	End Property
	Public Property PriceFactor() As Double Implements IProfitData.PriceFactor
		Get
			Return mdPriceFactor
		End Get
		Set(ByVal Value As Double)
			mdPriceFactor = Value
		End Set
	End Property
	''' <summary>
	''' Stays 0 until CalculateAdjustments runs for a stock with a positive typical price and close;
	''' otherwise the power-of-ten factor it computed is kept here.
	''' </summary>
	Public ReadOnly Property PriceAdjustment() As Single Implements IProfitData.PriceAdjustment
		Get
			Return mfPriceAdjustment
		End Get
	End Property
	Public Property Leverage() As Double Implements IProfitData.Leverage
		Get
#If CATCHEXCEPTIONS Then
			Const csFUNCTION As String = "Leverage"
			Dim sNativeStack As String = String.Empty

			Try
#End If

				Return mdLeverage

#If CATCHEXCEPTIONS Then
			Catch oEx As System.Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeStack)
				modOTError.LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeStack, False)
				Err.Clear()
			End Try
#End If
		End Get
		Set(ByVal Value As Double)
			mdLeverage = Value
		End Set
	End Property
	Public Property Pip() As Double Implements IProfitData.Pip
		Get
			Return mdPip
		End Get
		Set(ByVal Value As Double)
			mdPip = Value
		End Set
	End Property
	Public Property Spread() As Double Implements IProfitData.Spread
		Get
			Return mdSpread
		End Get
		Set(ByVal Value As Double)
			mdSpread = Value
		End Set
	End Property
	Public Property SymbolType() As enuSymbolType Implements IProfitData.SymbolType
		Get
			Return mnSymbolType
		End Get
		Set(ByVal Value As enuSymbolType)
			mnSymbolType = Value
		End Set
	End Property
	Public ReadOnly Property Margin() As Double Implements IProfitData.Margin
		Get
			' A zero or negative current margin means none has been computed for the bar, so the
			' symbol's static margin is used instead.
			If mdCurrentMargin > 0 Then
				Return mdCurrentMargin
			Else
				Return mdDefaultMargin
			End If
		End Get
	End Property
	''' <summary>
	''' This only reports whether a current margin exists. SetMargin first copies the default into
	''' it, so a positive default also makes this true.
	''' </summary>
	Public ReadOnly Property IsMarginValid() As Boolean Implements IProfitData.IsMarginValid
		Get
			Return (mdCurrentMargin > 0)
		End Get
	End Property
	''' <summary>
	''' Uses the same fallback as Margin. SetExchangeRate returns False rather than leave a
	''' non-positive current rate in use.
	''' </summary>
	Public ReadOnly Property ExchangeRate() As Double Implements IProfitData.ExchangeRate
		Get
			If mdCurrentExchangeRate > 0 Then
				Return mdCurrentExchangeRate
			Else
				Return mdDefaultExchangeRate
			End If
		End Get
	End Property
	''' <summary>
	''' Builds a fresh instance and loads it from the symbol and run series; the current margin and
	''' rate stay 0 until a Calculate or SetMargin/SetExchangeRate call.
	''' </summary>
	Public Shared Function GetProfitData(ByVal oSymbol As INSSymbol, ByVal oDP As CNSDPBase) As CProfitData
		Dim oPI As CProfitData
		oPI = New CProfitData
		oPI.SetProfitData(oSymbol, oDP)
		GetProfitData = oPI
	End Function
	''' <summary>
	''' Stores the given margin and rate directly as current values, skipping the per-date lookup in
	''' the pair series. With CATCHEXCEPTIONS, a caught error returns Nothing.
	''' </summary>
	Public Shared Function GetProfitData(ByVal oSymbol As INSSymbol, ByVal oDP As CNSDPBase, ByVal dMargin As Double, ByVal dExchangeRate As Double) As CProfitData
#If CATCHEXCEPTIONS Then
		Const csFUNCTION As String = "GetProfitData"
		Dim sNativeStack As String = String.Empty

		Try
#End If

			Dim oPI As CProfitData
			oPI = GetProfitData(oSymbol, oDP)
			oPI.SetCalculatedFields(dMargin, dExchangeRate)
			GetProfitData = oPI

#If CATCHEXCEPTIONS Then
		Catch oEx As System.Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeStack)
			modOTError.LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeStack, False)
			Err.Clear()
		End Try
#End If
	End Function
	''' <summary>
	''' Returns False only for non-USD currency pairs whose default margin or default exchange rate
	''' is 0 and whose matching pair series is missing or empty. Callers are expected to rebuild the
	''' object later in that case.
	''' </summary>
	Public Function IsValid() As Boolean Implements IProfitData.IsValid
#If CATCHEXCEPTIONS Then
		Const csFUNCTION As String = "IsValid"
		Dim sNativeStack As String = String.Empty

		Try
#End If

			'For currency profit data, margin and exchange rate data points are loaded on demand
			'as they are relatively rare. Therefore, at the time this profit data object is set up
			'it is possible that the data point is not available. In this case, we return false
			'indicating that we need to retry.
			If mnSymbolType = enuSymbolType.CURRENCY AndAlso mnCurrencyIndicator = enuGlobalCurrencyIndicator.GLOBAL_CURRENCY_INDICATOR_NOT_USD Then
				' Non-short-circuit And is used, but both sides are plain reads, so the result
				' matches AndAlso.
				If mdDefaultMargin = 0 And (moDPMargin Is Nothing OrElse moDPMargin.NumRec = 0) Then
					Return False
				End If
				If mdDefaultExchangeRate = 0 And (moDPExchangeRate Is Nothing OrElse moDPExchangeRate.NumRec = 0) Then
					Return False
				End If
			End If

			Return True

#If CATCHEXCEPTIONS Then
		Catch oEx As System.Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeStack)
			modOTError.LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeStack, False)
			Err.Clear()
		End Try
#End If
	End Function
	Public Sub SetProfitData(ByVal oSymbol As INSSymbol, ByVal oDP As CNSDPBase)
#If CATCHEXCEPTIONS Then
		Const csFUNCTION As String = "SetProfitData"
		Dim sNativeStack As String = String.Empty

		Try
#End If

		'Set run data point
		moDPRun = oDP

		'Clear all current data points
		moDPExchangeRate = Nothing
		' Clearing both series first means a later early exit never leaves series from a previous
		' symbol attached.
		moDPMargin = Nothing

		'Reset
		mnSymbolType = oSymbol.SymbolType
		' Resets every static field to a neutral value (factor 1, rate 1, leverage 1, the rest 0)
		' so the early exits below leave a consistent object.
		mdPriceFactor = 1
		mdDefaultMargin = 0
		mdSpread = 0
		mdDefaultExchangeRate = 1
		mdPip = 0
		mnCurrencyIndicator = 0
		mdLeverage = 1
		mfPriceAdjustment = 0
		mfTypicalPrice = 0


		'Only applicable for futures, indexes, currencies, and CFDs
		If (mnSymbolType <> enuSymbolType.SYMBOLTYPE_STOCKS) And (mnSymbolType <> enuSymbolType.SYMBOLTYPE_INDEXES) And (mnSymbolType <> enuSymbolType.CURRENCY) Then
			' Only stocks, indexes and currencies get any symbol fields; every other type keeps
			' the reset values.
			Exit Sub
		End If

		'Get margin
		mdDefaultMargin = oSymbol.Margin

		' A stock with zero margin stops here. Currencies and indexes continue even when the
		' margin is 0.
		If (mnSymbolType <> enuSymbolType.CURRENCY) AndAlso (mnSymbolType <> enuSymbolType.SYMBOLTYPE_INDEXES) AndAlso (mdDefaultMargin = 0) Then
			Exit Sub
		End If

		'Get price factor
		mdPriceFactor = oSymbol.PriceFactor
		' A zero price factor is replaced by 1, and the method ends before the typical price or
		' currency fields are read. Indexes keep a 0 factor and continue.
		If (mdPriceFactor = 0) AndAlso (mnSymbolType <> enuSymbolType.SYMBOLTYPE_INDEXES) Then
			mdPriceFactor = 1
			Exit Sub
		End If

		'Get typical price for adjustment factor for stocks and cfds
		mfTypicalPrice = oSymbol.TypicalPrice

		'Extra fields for currencies
		If mnSymbolType = enuSymbolType.CURRENCY Then
			' Currency pairs never reach the typical-price adjustment at the end, because this
			' branch always exits.
			mnCurrencyIndicator = oSymbol.GlobalCurrencyIndicator
			mdSpread = oSymbol.Spread
			mdDefaultExchangeRate = oSymbol.CurrencyRate
			If mdDefaultExchangeRate = 0 Then
				mdDefaultExchangeRate = 1
			End If

			mdPip = oSymbol.Pip

			mdLeverage = oSymbol.Leverage
			' A missing or non-positive leverage defaults to 100, which is the divisor in the
			' margin formula.
			If mdLeverage <= 0 Then mdLeverage = 100


			If mnCurrencyIndicator = enuGlobalCurrencyIndicator.GLOBAL_CURRENCY_INDICATOR_NOT_USD Then
				' Splits the commodity code into its first three and next three characters. For
				' example, "EURGBP" looks up margin series "EURUSD" (fallback "USDEUR") and
				' exchange series "GBPUSD" (fallback "USDGBP").
				If oSymbol.Commodity.Length >= 6 Then
					Dim symbol As String = oSymbol.Commodity
					Dim s As String

					s = symbol.Substring(0, 3) & "USD"
					' The pair series is requested with the run series' country, exchange, symbol
					' type, periodicity and compression, so its records can be matched by the run
					' series' bar dates.
					moDPMargin = oDP.GetDPEx(s, oDP.Country, oDP.Exchange, oDP.SymbolType, oDP.Periodicity, oDP.Compression)

					'For USD Based Exchanges, the USD rate very rare, so try the inverse
					If moDPMargin Is Nothing Then
						s = "USD" & symbol.Substring(0, 3)
						moDPMargin = oDP.GetDPEx(s, oDP.Country, oDP.Exchange, oDP.SymbolType, oDP.Periodicity, oDP.Compression)

						' This flag is set even when the fallback lookup also returns Nothing;
						' SetMarginInternal then returns False at its Nothing check, so the flag
						' is not used.
						mbDPMarginUSDBase = True
					Else
						mbDPMarginUSDBase = False
					End If

					s = symbol.Substring(3, 3) & "USD"
					moDPExchangeRate = oDP.GetDPEx(s, oDP.Country, oDP.Exchange, oDP.SymbolType, oDP.Periodicity, oDP.Compression)

					'For USD Based Exchanges, the USD rate very rare, so try the inverse
					If moDPExchangeRate Is Nothing Then
						s = "USD" & symbol.Substring(3, 3)
						moDPExchangeRate = oDP.GetDPEx(s, oDP.Country, oDP.Exchange, oDP.SymbolType, oDP.Periodicity, oDP.Compression)

						mbDPExchangeRateUSDBase = True
					Else
						mbDPExchangeRateUSDBase = False
					End If
				Else
					moDPMargin = Nothing
					moDPExchangeRate = Nothing
				End If
			Else
				moDPMargin = Nothing
				moDPExchangeRate = Nothing
			End If

			'Don't need to do any more for currencies
			Exit Sub
		End If

		' This is reached only by stocks and indexes. The last bar's close drives the adjustment,
		' and CalculateAdjustments ignores indexes.
		If oDP.NumRec > 0 Then
			CalculateAdjustments(oDP.Close(oDP.NumRec - 1))
		End If

#If CATCHEXCEPTIONS Then
		Catch oEx As System.Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeStack)
			modOTError.LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeStack, False)
			Err.Clear()
		End Try
#End If
	End Sub
	''' <summary>
	''' Overwrites the current values directly. Passing 0 for either one makes Margin or
	''' ExchangeRate fall back to its default.
	''' </summary>
	Public Sub SetCalculatedFields(ByVal dMargin As Double, ByVal dExchangeRate As Double) Implements IProfitData.SetCalculatedFields
#If CATCHEXCEPTIONS Then
		Const csFUNCTION As String = "SetCalculatedFields"
		Dim sNativeStack As String = String.Empty

		Try
#End If

			mdCurrentMargin = dMargin
			mdCurrentExchangeRate = dExchangeRate

#If CATCHEXCEPTIONS Then
		Catch oEx As System.Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeStack)
			modOTError.LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeStack, False)
			Err.Clear()
		End Try
#End If
	End Sub
	''' <summary>
	''' Runs margin, then exchange rate, for the same bar; the Boolean results of both are
	''' discarded.
	''' </summary>
	Public Sub Calculate(ByVal nMarginRecord As Integer, ByVal dMarginPrice As Double, ByVal nExchangeRateRecord As Integer, ByVal dExchangeRatePrice As Double) Implements IProfitData.Calculate
#If CATCHEXCEPTIONS Then
		Const csFUNCTION As String = "Calculate"
		Dim sNativeStack As String = String.Empty

		Try
#End If

			SetMargin(nMarginRecord, dMarginPrice)
			SetExchangeRate(nExchangeRateRecord, dExchangeRatePrice)

#If CATCHEXCEPTIONS Then
		Catch oEx As System.Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeStack)
			modOTError.LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeStack, False)
			Err.Clear()
		End Try
#End If
	End Sub
	''' <summary>
	''' nRecord is a bar index into the run series whose date is looked up in the margin series.
	''' dExchangeRate is used as the margin multiplier only for USD-indicator pairs.
	''' </summary>
	Public Function SetMargin(ByVal nRecord As Integer, ByVal dExchangeRate As Double) As Boolean Implements IProfitData.SetMargin
#If CATCHEXCEPTIONS Then
		Const csFUNCTION As String = "SetMargin"
		Dim sNativeStack As String = String.Empty

		Try
#End If

			Return SetMarginInternal(nRecord, Nothing, dExchangeRate)

#If CATCHEXCEPTIONS Then
		Catch oEx As System.Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeStack)
			modOTError.LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeStack, False)
			Err.Clear()
		End Try
#End If
	End Function
	''' <summary>
	''' Passes -1 as the record so SetMarginInternal uses the date instead of a run-series bar.
	''' </summary>
	Public Function SetMargin(ByVal dDate As Date, ByVal dExchangeRate As Double) As Boolean Implements IProfitData.SetMargin
#If CATCHEXCEPTIONS Then
		Const csFUNCTION As String = "SetMargin"
		Dim sNativeStack As String = String.Empty

		Try
#End If

			Return SetMarginInternal(-1, dDate, dExchangeRate)

#If CATCHEXCEPTIONS Then
		Catch oEx As System.Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeStack)
			modOTError.LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeStack, False)
			Err.Clear()
		End Try
#End If
	End Function
	Public Function SetExchangeRate(ByVal nRecord As Integer, ByVal dExchangeRate As Double) As Boolean Implements IProfitData.SetExchangeRate
#If CATCHEXCEPTIONS Then
		Const csFUNCTION As String = "SetExchangeRate"
		Dim sNativeStack As String = String.Empty

		Try
#End If

			Return SetExchangeRateInternal(nRecord, Nothing, dExchangeRate)

#If CATCHEXCEPTIONS Then
		Catch oEx As System.Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeStack)
			modOTError.LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeStack, False)
			Err.Clear()
		End Try
#End If
	End Function
	Public Function SetExchangeRate(ByVal dDate As Date, ByVal dExchangeRate As Double) As Boolean Implements IProfitData.SetExchangeRate
#If CATCHEXCEPTIONS Then
		Const csFUNCTION As String = "SetExchangeRate"
		Dim sNativeStack As String = String.Empty

		Try
#End If

			Return SetExchangeRateInternal(-1, dDate, dExchangeRate)

#If CATCHEXCEPTIONS Then
		Catch oEx As System.Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeStack)
			modOTError.LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeStack, False)
			Err.Clear()
		End Try
#End If
	End Function
	''' <summary>
	''' Each call multiplies mdPriceFactor by a new factor, so calling it twice compounds the
	''' adjustment. SetProfitData calls it once, after resetting the factor.
	''' </summary>
	Public Sub CalculateAdjustments(ByVal fClose As Single) Implements IProfitData.CalculateAdjustments
#If CATCHEXCEPTIONS Then
		Const csFUNCTION As String = "CalculateAdjustments"
		Dim sNativeStack As String = String.Empty

		Try
#End If

			If mnSymbolType = enuSymbolType.SYMBOLTYPE_STOCKS Then
				' Only stocks with a positive typical price are adjusted; all other types and
				' stocks without a typical price leave the factor unchanged.
				If mfTypicalPrice <= 0 Then
					Exit Sub
				End If
			Else
				Exit Sub
			End If

			If fClose <= 0 Then
				Exit Sub
			End If

			'Calculate adjustment factor
			mfPriceAdjustment = CalculatePriceAdjustment(mfTypicalPrice, fClose)
			mdPriceFactor = mdPriceFactor * mfPriceAdjustment

#If CATCHEXCEPTIONS Then
		Catch oEx As System.Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeStack)
			modOTError.LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeStack, False)
			Err.Clear()
		End Try
#End If
	End Sub
	''' <summary>
	''' Compares orders of magnitude of the typical price and the close. For example, typical 300
	''' and close 2 give log10 values 2.477 and 0.301, a difference of 2.176, then floor 2, so 100.
	''' Typical 0.5 and close 50 give -2, so 0.01.
	''' </summary>
	Public Function CalculatePriceAdjustment(ByVal fTypicalPrice As Single, ByVal fClose As Single) As Single
#If CATCHEXCEPTIONS Then
		Const csFUNCTION As String = "CalculatePriceAdjustment"
		Dim sNativeStack As String = String.Empty

		Try
#End If

			Dim dResult As Double
			Dim dOrigAdj As Double
			Dim dAdjustment As Double
			Dim dCheckAdj As Double

			' Logarithms need positive inputs, so 0 is returned, and CalculateAdjustments would
			' then multiply the factor by 0.
			If (fTypicalPrice <= 0) OrElse (fClose <= 0) Then
				CalculatePriceAdjustment = 0
				Exit Function
			End If

			dOrigAdj = Math.Log10(fTypicalPrice)
			dCheckAdj = (Math.Log10(fClose))
			dAdjustment = dOrigAdj - dCheckAdj

			'Adjust on 10's
			If dAdjustment > 1 Then
				dResult = Math.Pow(10, Math.Floor(dAdjustment))
			ElseIf dAdjustment < -1 Then
				dResult = Math.Pow(10, Math.Ceiling(dAdjustment))
			Else
				dResult = 1
			End If

			' Rounding to five places removes floating-point noise from the power of ten before
			' narrowing to Single.
			CalculatePriceAdjustment = CSng(Math.Round(dResult, 5))

#If CATCHEXCEPTIONS Then
		Catch oEx As System.Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeStack)
			modOTError.LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeStack, False)
			Err.Clear()
		End Try
#End If
	End Function
#End Region

	Private mnCurrencyIndicator As enuGlobalCurrencyIndicator
	Private mdDefaultMargin As Double
	Private mdDefaultExchangeRate As Double
	Private mdPriceFactor As Double
	Private mdLeverage As Double
	Private mfPriceAdjustment As Single
	Private mnSymbolType As enuSymbolType
	Private mdPip As Double
	Private mdSpread As Double

	''' <summary>
	''' Per-bar values from SetMargin/SetExchangeRate or SetCalculatedFields; 0 means not yet
	''' computed.
	''' </summary>
	Private mdCurrentMargin As Double
	Private mdCurrentExchangeRate As Double

	Private mfTypicalPrice As Single

	''' <summary>
	''' The run series' bar dates are the keys used to find matching records in the margin and
	''' exchange-rate pair series.
	''' </summary>
	Private moDPRun As CNSDPBase
	Private moDPMargin As CNSDPBase
	''' <summary>
	''' True when the margin series was found under the USD-first name, which makes
	''' SetMarginInternal invert its close.
	''' </summary>
	Private mbDPMarginUSDBase As Boolean
	Private moDPExchangeRate As CNSDPBase
	Private mbDPExchangeRateUSDBase As Boolean

	''' <summary>
	''' Starts from the default margin, and non-currency symbols stop there. Currencies choose a
	''' multiplier by indicator: the passed rate for USD, 1 for OTHER, or the pair-series close on
	''' the matching date otherwise. The result is rounded (multiplier × price factor) ÷ leverage.
	''' For example, 1.1 × 100000 ÷ 100 gives 1100.
	''' </summary>
	Private Function SetMarginInternal(ByVal nRecord As Integer, ByVal dDate As Date, ByVal dExchangeRate As Double) As Boolean
		Dim dMargin As Double
		Dim nIndex As Integer

		'Set computed to default
		mdCurrentMargin = mdDefaultMargin

		If mnSymbolType <> enuSymbolType.CURRENCY Then
			'Already set to default, nothing more to do
			Return True
		End If

		'Selectively Calculated
		If mnCurrencyIndicator = enuGlobalCurrencyIndicator.GLOBAL_CURRENCY_INDICATOR_USD Then
			'For USD Collateral, use the intraday daily exchange rate from Interactive Brokers
			dMargin = dExchangeRate
		ElseIf mnCurrencyIndicator = enuGlobalCurrencyIndicator.GLOBAL_CURRENCY_INDICATOR_OTHER Then
			'For non-USD Exchanges, there is no conversion for margin
			dMargin = 1
		Else
			'For US Currencies, use the dynamically loaded margin data point
			'to determine daily margin multiplier
			If moDPMargin Is Nothing Then
				Return False
			End If
			' A non-negative record takes precedence over the date, which is why the date
			' overloads pass -1.
			If nRecord >= 0 Then
				If moDPRun Is Nothing Then
					Return False
				End If
				nIndex = moDPMargin.FindRecordByDate(moDPRun.Date(nRecord))
			Else
				nIndex = moDPMargin.FindRecordByDate(dDate)
			End If
			' A missing date leaves mdCurrentMargin at the default set above, and the caller gets
			' False.
			If nIndex < 0 Then
				'No matching record, try again later
				Return False
			Else
				'If pair is USD Based then need to use the 1/Multiplier given
				'in the data provider series. This happens for symbols like
				'USD/SGD, USD/ILS, and USD/JPY
				If mbDPMarginUSDBase Then
					' For the USD-first series, a close of 1.25 gives a multiplier of 0.8.
					dMargin = 1 / moDPMargin.Close(nIndex)
				Else
					dMargin = moDPMargin.Close(nIndex)
				End If
			End If
		End If

		'Calculate final margin value
		'Note that this has to be done on the day
		mdCurrentMargin = Math.Round((dMargin * mdPriceFactor) / mdLeverage, 0)

		Return True
	End Function
	''' <summary>
	''' Mirrors SetMarginInternal, but the USD indicator fixes the rate at 1 and OTHER uses the
	''' passed rate. Pair-series closes are inverted the opposite way from margin: the USD-first
	''' series is used as is, and the other is inverted. Non-positive results return False.
	''' </summary>
	Private Function SetExchangeRateInternal(ByVal nRecord As Integer, ByVal dDate As Date, ByVal dExchangeRate As Double) As Boolean
		Dim nIndex As Integer

		'Set computed to default
		mdCurrentExchangeRate = mdDefaultExchangeRate

		If mnSymbolType <> enuSymbolType.CURRENCY Then
			'Already set to default, nothing more to do
			Return True
		End If

		'Selectively Calculated
		If mnCurrencyIndicator = enuGlobalCurrencyIndicator.GLOBAL_CURRENCY_INDICATOR_USD Then
			'For USD Collateral, exchange rate is 1. Since IB only tracks USD
			'all other currencies should have no impact
			mdCurrentExchangeRate = 1
		ElseIf mnCurrencyIndicator = enuGlobalCurrencyIndicator.GLOBAL_CURRENCY_INDICATOR_OTHER Then
			'For non-USD Exchanges, use the intraday daily exchange rate from Interactive Brokers
			mdCurrentExchangeRate = dExchangeRate
		Else
			'For US Currencies, use the dynamically loaded exchange rate data point
			'to determine daily exchange rate
			If moDPExchangeRate Is Nothing Then
				Return False
			End If
			If nRecord >= 0 Then
				If moDPRun Is Nothing Then
					Return False
				End If
				nIndex = moDPExchangeRate.FindRecordByDate(moDPRun.Date(nRecord))
			Else
				nIndex = moDPExchangeRate.FindRecordByDate(dDate)
			End If
			If nIndex < 0 Then
				'No matching record, try again later
				Return False
			Else
				'If pair is USD Based then need to use the 1/Multiplier given
				'in the data provider series. This happens for symbols like
				'USD/SGD, USD/ILS, and USD/JPY
				If mbDPExchangeRateUSDBase Then
					mdCurrentExchangeRate = moDPExchangeRate.Close(nIndex)
				Else
					' A close of 1.25 here gives a rate of 0.8.
					mdCurrentExchangeRate = 1 / moDPExchangeRate.Close(nIndex)
				End If
			End If
		End If

		'Make sure > 0
		If mdCurrentExchangeRate <= 0 Then
			' This can happen when the passed rate for OTHER is 0 or negative, or when a series
			' close is not positive.
			Return False
		End If

		Return True
	End Function

	''' <summary>
	''' Orders by symbol type, then price factor, default and current margin, default and current
	''' exchange rate, spread and pip. Leverage, the currency indicator and the price adjustment do
	''' not affect the result.
	''' </summary>
	Public Function CompareTo(ByVal obj As Object) As Integer Implements System.IComparable.CompareTo
#If CATCHEXCEPTIONS Then
		Const csFUNCTION As String = "CompareTo"
		Dim sNativeStack As String = String.Empty

		Try
#End If

			Dim nRet As Integer
			Dim oRC2 As CProfitData

			' CType throws if obj is not a CProfitData; only the CATCHEXCEPTIONS handler would
			' turn that into a logged 0.
			oRC2 = CType(obj, CProfitData)

			nRet = mnSymbolType.CompareTo(oRC2.mnSymbolType)
			If nRet <> 0 Then
				CompareTo = nRet
				Exit Function
			End If

			nRet = mdPriceFactor.CompareTo(oRC2.mdPriceFactor)
			If nRet <> 0 Then
				CompareTo = nRet
				Exit Function
			End If

			nRet = mdDefaultMargin.CompareTo(oRC2.mdDefaultMargin)
			If nRet <> 0 Then
				CompareTo = nRet
				Exit Function
			End If

			nRet = mdCurrentMargin.CompareTo(oRC2.mdCurrentMargin)
			If nRet <> 0 Then
				CompareTo = nRet
				Exit Function
			End If

			nRet = mdDefaultExchangeRate.CompareTo(oRC2.mdDefaultExchangeRate)
			If nRet <> 0 Then
				CompareTo = nRet
				Exit Function
			End If

			nRet = mdCurrentExchangeRate.CompareTo(oRC2.mdCurrentExchangeRate)
			If nRet <> 0 Then
				CompareTo = nRet
				Exit Function
			End If

			nRet = mdSpread.CompareTo(oRC2.mdSpread)
			If nRet <> 0 Then
				CompareTo = nRet
				Exit Function
			End If

			nRet = mdPip.CompareTo(oRC2.mdPip)
			If nRet <> 0 Then
				CompareTo = nRet
				Exit Function
			End If

			CompareTo = 0

#If CATCHEXCEPTIONS Then
		Catch oEx As System.Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeStack)
			modOTError.LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeStack, False)
			Err.Clear()
		End Try
#End If
	End Function
End Class
