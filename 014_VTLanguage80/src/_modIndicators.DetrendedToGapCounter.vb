' Exposes technical indicators to the scripting language as module functions, and each one is a
' thin wrapper over a routine on the shared moIndicators object. Most indicators come as a pair of
' overloads. One takes only parameters, reads the current symbol's price arrays from SymbolData
' and forwards them. The other takes the arrays, calls the routine over the bar range nStart to
' nEnd, checks the output with CleanData and returns it. When the routine reports failure, the
' array overload flags it through _SetVBAFailure and returns a zero-filled array as long as its
' first input, so callers still get one value per bar; an exception accepted by
' FilterNativeException is logged with native stack text and the function then returns Nothing.
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices
Imports VTBase80.modOTError
Imports VTBase80
Imports VTEditor80
Imports VTIndi80.CIndicatorLib
Imports VTUtility80
Imports VTLanguage80._modMain

Partial Public Module _modIndicators
	

	'********************************************************************************************
	'      CommoditySelectionIndex
	'
	' Parameters:
	'       afHigh() = high data array
	'       afLow() = low data array
	'       afClose() = closing data array
	'       nPeriods = averaging period
	'
	' Returns: Array of CSI indicator values
	'
	'********************************************************************************************/
	
	<Editor.COTLanguageFunctions(), Editor.CProperty("CSI", "VTIndi80.CCommoditySelectionIndex", "Indicator", "", "", "H,L,C", Editor.CProperty.enuLongsShorts.eLongsOnly)> _
	Public Function CommoditySelectionIndex(ByVal afHigh() As Single, ByVal afLow() As Single, ByVal afClose() As Single, ByVal nPeriods As Integer, ByVal fCommission As Single) As Single()
		' oSym is declared outside the Try so the Catch block can reach it. It stays Nothing until
		' GetSymbolObject returns, which is why the Catch tests it before disposing.
		Dim oSym As INSSymbol = Nothing
		
		' Handed to the exception filter, and whatever text it holds afterwards is appended to the
		' logged stack trace under the native header.
		Dim sNativeStack As String = ""
		
		Try
			
			
			Dim fltFactor As Single
			Dim fltMargin As Single
			Dim nStart, nEnd As Integer
			Dim xData() As Single
			
			
			' The bar range passed to the routine starts at the first bar and uses the array
			' length, not the last index, as the end: with 250 bars the call receives 0 and 250.
			nStart = 0
			nEnd = afHigh.Length
			
			' The symbol object supplies the contract's price factor and margin, which this
			' indicator passes to its routine alongside the bar data and the commission.
			Dim oSymbolData As IOTDP
			oSymbolData = SymbolData
			oSym = oSymbolData.GetSymbolObject
			fltFactor = oSym.PriceFactor
			fltMargin = oSym.Margin
			
			' Only futures symbols are computed. For any other symbol type the function flags
			' failure and returns all zeros, so a non-future with 100 bars yields 100 zero values.
			If (SymbolData.SymbolType = enuSymbolType.enuSymbolTypeFuture) Then
				' xData is filled only by this call, and a True return means the routine
				' succeeded; margin, factor, period and commission are passed through without any
				' checks in this wrapper.
				If (moIndicators.indCommoditySelectionIndex(nStart, nEnd, afHigh, afLow, afClose, fltMargin, fltFactor, nPeriods, fCommission, xData)) Then
					' A False from CleanData flags failure, but xData is still returned, so the
					' script receives the array even when the check does not pass.
					If (Not CleanData(xData)) Then
						Call _SetVBAFailure(True)
					End If
				Else
					Call _SetVBAFailure(True)
					' ReDim allocates indices 0 to Length - 1, giving one zero per input bar. An
					' empty afHigh gives ReDim xData(-1), which yields a zero-length array rather
					' than an error.
					ReDim xData(afHigh.Length - 1)
				End If
			Else
				Call _SetVBAFailure(True)
				ReDim xData(afHigh.Length - 1)
			End If
			
			' Disposed on the normal path before the result is assigned; the Catch block handles
			' disposal when an exception is caught.
			oSym.Dispose()
			
			
			' The function result is set only here, so when a caught exception skips this line,
			' the function returns Nothing after logging.
			CommoditySelectionIndex = xData
			Exit Function
			
		Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeStack)
			' Inside a VB Catch block, Err reflects the caught exception, so its number and
			' description accompany the managed stack trace and the native stack text in a single
			' log entry.
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
			' The Nothing test covers an exception raised before GetSymbolObject returned, when
			' there is no symbol object to release.
			If oSym IsNot Nothing Then oSym.Dispose()
		End Try
	End Function
	
	
	'********************************************************************************************
	'      DetrendedPriceOscillator
	'
	' Parameters:
	'       afData() = data array.
	'       nPeriods = num periods in the avg'ing period.
	'
	' Returns: Detrended Price Oscillator
	'
	'********************************************************************************************
	
	<Editor.CProperty("DPO", "VTIndi80.CDetrendedPriceOscillator", "Indicator", "", "", "C", Editor.CProperty.enuLongsShorts.eLongsOnly), Editor.COTLanguageFunctions()> _
	Public Function DetrendedPriceOscillator(ByVal nPeriods As Integer) As Single()
		
		Dim sNativeStack As String = ""
		
		Try
			' Resolves to the two-argument overload below rather than recursing, because ArrClose
			' is an array. This lets a call supply only the period and use the current symbol's
			' closes.
			DetrendedPriceOscillator = DetrendedPriceOscillator(SymbolData.ArrClose, nPeriods)
			
		Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeStack)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
		End Try
	End Function
	
	
	''' <summary>
	''' Carries the same short name, class and "C" input list as the parameter-only overload, so
	''' both forms are registered under one indicator.
	''' </summary>
	<Editor.CProperty("DPO", "VTIndi80.CDetrendedPriceOscillator", "Indicator", "", "", "C", Editor.CProperty.enuLongsShorts.eLongsOnly), Editor.COTLanguageFunctions()> _
	Public Function DetrendedPriceOscillator(ByVal afData() As Single, ByVal nPeriods As Integer) As Single()
		
		Dim sNativeStack As String = ""
		
		Try
			
			Dim nStart, nEnd As Integer
			Dim xData() As Single
			
			
			nStart = 0
			' As in CommoditySelectionIndex, the end bound is the array length, not the last
			' index.
			nEnd = afData.Length
			
			' A False here means the routine itself reported failure; thrown exceptions go to the
			' Catch instead and do not reach the zero-filled fallback.
			If (moIndicators.indDetrendedPriceOscillator(nStart, nEnd, afData, nPeriods, xData)) Then
				
				If (Not CleanData(xData)) Then
					Call _SetVBAFailure(True)
				End If
			Else
				Call _SetVBAFailure(True)
				' The fallback length comes from afData, so 30 closes give 30 zeros.
				ReDim xData(afData.Length - 1)
			End If
			
			DetrendedPriceOscillator = xData
			
		Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeStack)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
		End Try
	End Function
	
	
	'********************************************************************************************
	'      DirectionalIndexMinus
	' Parameters:
	'       afHigh() = high data array
	'       afLow() = low data array
	'       afClose() = closing price array
	'       nPeriods = avg'ing period
	'******************************************************************************************/
	
	<Editor.CProperty("DI_MINUS", "VTIndi80.CDirectionalIndexMinus", "Indicator", "", "", "H,L,C", Editor.CProperty.enuLongsShorts.eLongsOnly), Editor.COTLanguageFunctions()> _
	Public Function DirectionalIndexMinus(ByVal nPeriods As Integer) As Single()
		
		Dim sNativeStack As String = ""
		
		Try
			' High, low and close are read from SymbolData together, but the array overload sizes
			' its fallback from afHigh alone.
			DirectionalIndexMinus = DirectionalIndexMinus(SymbolData.ArrHigh, SymbolData.ArrLow, SymbolData.ArrClose, nPeriods)
			
		Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeStack)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
		End Try
	End Function
	
	
	<Editor.COTLanguageFunctions(), Editor.CProperty("DI_MINUS", "VTIndi80.CDirectionalIndexMinus", "Indicator", "", "", "H,L,C", Editor.CProperty.enuLongsShorts.eLongsOnly)> _
	Public Function DirectionalIndexMinus(ByVal afHigh() As Single, ByVal afLow() As Single, ByVal afClose() As Single, ByVal nPeriods As Integer) As Single()
		
		Dim sNativeStack As String = ""
		
		Try
			
			Dim nStart, nEnd As Integer
			Dim xData() As Single
			
			nStart = 0
			' This routine receives the last index rather than the length: with 250 bars it gets
			' nStart 0 and nEnd 249.
			nEnd = afHigh.Length - 1
			
			' In this routine the period comes before the price arrays, unlike most routines in
			' this module, which take it after them.
			If (moIndicators.indDirectionalIndexMinus(nStart, nEnd, nPeriods, afHigh, afLow, afClose, xData)) Then
				If (Not CleanData(xData)) Then
					Call _SetVBAFailure(True)
				End If
			Else
				Call _SetVBAFailure(True)
				' One zero per high bar, so the result has the same length as the input even when
				' the routine fails.
				ReDim xData(afHigh.Length - 1)
			End If
			
			DirectionalIndexMinus = xData
			
		Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeStack)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
		End Try
	End Function
	
	
	'********************************************************************************************
	'      DirectionalIndexPlus
	' Parameters:
	'       afHigh() = high data array
	'       afLow() = low data array
	'       afClose() = closing price array
	'       nPeriods = avg'ing period
	'******************************************************************************************/
	
	<Editor.CProperty("DI_PLUS", "VTIndi80.CDirectionalIndexPlus", "Indicator", "", "", "H,L,C", Editor.CProperty.enuLongsShorts.eLongsOnly), Editor.COTLanguageFunctions()> _
	Public Function DirectionalIndexPlus(ByVal nPeriods As Integer) As Single()
		
		Dim sNativeStack As String = ""
		
		Try
			' Forwards the same three SymbolData series in the same order as
			' DirectionalIndexMinus, so both DI lines are computed from identical data.
			DirectionalIndexPlus = DirectionalIndexPlus(SymbolData.ArrHigh, SymbolData.ArrLow, SymbolData.ArrClose, nPeriods)
			
		Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeStack)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
		End Try
	End Function
	
	
	<Editor.CProperty("DI_PLUS", "VTIndi80.CDirectionalIndexPlus", "Indicator", "", "", "H,L,C", Editor.CProperty.enuLongsShorts.eLongsOnly), Editor.COTLanguageFunctions()> _
	Public Function DirectionalIndexPlus(ByVal afHigh() As Single, ByVal afLow() As Single, ByVal afClose() As Single, ByVal nPeriods As Integer) As Single()
		
		Dim sNativeStack As String = ""
		
		Try
			
			Dim nStart, nEnd As Integer
			Dim xData() As Single
			
			nStart = 0
			' Last index again, matching DirectionalIndexMinus; the two DI routines share one
			' argument layout.
			nEnd = afHigh.Length - 1
			
			If (moIndicators.indDirectionalIndexPlus(nStart, nEnd, nPeriods, afHigh, afLow, afClose, xData)) Then
				If (Not CleanData(xData)) Then
					Call _SetVBAFailure(True)
				End If
			Else
				Call _SetVBAFailure(True)
				ReDim xData(afHigh.Length - 1)
			End If
			
			DirectionalIndexPlus = xData
			
		Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeStack)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
		End Try
	End Function
	
	
	'********************************************************************************************
	'      DonchianChannels
	'
	' Parameters:
	'       afHigh() = high data array.
	'       afLow() = low data array.
	'       nPeriods = bars back not including the current bar.
	'       nOffset = offset from the current bar.
	'
	'********************************************************************************************
	
	<Editor.CProperty("DC_UPPER", "VTIndi80.CDonchianChannels", "Indicator", "", "", "H,L", Editor.CProperty.enuLongsShorts.eNone), Editor.COTLanguageFunctions()> _
	Public Function DonchianChannelUpper(ByVal nPeriods As Integer, ByVal nOffset As Integer) As Single()
		
		Dim sNativeStack As String = ""
		
		Try
			' Only high and low are needed for the channel, so close and volume are not read.
			DonchianChannelUpper = DonchianChannelUpper(SymbolData.ArrHigh, SymbolData.ArrLow, nPeriods, nOffset)
			
		Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeStack)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
		End Try
	End Function
	
	
	<Editor.COTLanguageFunctions(), Editor.CProperty("DC_UPPER", "VTIndi80.CDonchianChannels", "Indicator", "", "", "H,L", Editor.CProperty.enuLongsShorts.eNone)> _
	Public Function DonchianChannelUpper(ByVal afHigh() As Single, ByVal afLow() As Single, ByVal nPeriods As Integer, ByVal nOffset As Integer) As Single()
		
		Dim sNativeStack As String = ""
		
		Try
			
			Dim nStart, nEnd As Integer
			' The single routine call produces both channel arrays, so xLower must be supplied
			' even though only the upper channel is returned and xLower is discarded.
			Dim xUpper() As Single
			Dim xLower() As Single
			
			nStart = 0
			nEnd = afHigh.Length
			
			' nPeriods and nOffset go straight to the routine, and this wrapper checks neither
			' value; the routine's return value alone decides between the result and the zero
			' fallback.
			If (moIndicators.indDonchianChannels(nStart, nEnd, afHigh, afLow, nPeriods, nOffset, xUpper, xLower)) Then
				If (Not CleanData(xUpper)) Then
					Call _SetVBAFailure(True)
				End If
			Else
				Call _SetVBAFailure(True)
				ReDim xUpper(afHigh.Length - 1)
			End If
			
			DonchianChannelUpper = xUpper
			
		Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeStack)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
		End Try
	End Function
	
	
	''' <summary>
	''' Registered with eEither, while DC_UPPER uses eNone, even though both name the same indicator
	''' class.
	''' </summary>
	<Editor.COTLanguageFunctions(), Editor.CProperty("DC_LOWER", "VTIndi80.CDonchianChannels", "Indicator", "", "", "H,L", Editor.CProperty.enuLongsShorts.eEither)> _
	Public Function DonchianChannelLower(ByVal nPeriods As Integer, ByVal nOffset As Integer) As Single()
		
		Dim sNativeStack As String = ""
		
		Try
			DonchianChannelLower = DonchianChannelLower(SymbolData.ArrHigh, SymbolData.ArrLow, nPeriods, nOffset)
			
		Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeStack)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
		End Try
	End Function
	
	
	<Editor.COTLanguageFunctions(), Editor.CProperty("DC_LOWER", "VTIndi80.CDonchianChannels", "Indicator", "", "", "H,L", Editor.CProperty.enuLongsShorts.eEither)> _
	Public Function DonchianChannelLower(ByVal afHigh() As Single, ByVal afLow() As Single, ByVal nPeriods As Integer, ByVal nOffset As Integer) As Single()
		
		Dim sNativeStack As String = ""
		
		Try
			
			Dim nStart, nEnd As Integer
			Dim xLower() As Single
			Dim xUpper() As Single
			
			nStart = 0
			nEnd = afHigh.Length
			
			' Same call with the same arguments as DonchianChannelUpper, so a script that asks for
			' both channels runs the routine twice and keeps a different output each time.
			If (moIndicators.indDonchianChannels(nStart, nEnd, afHigh, afLow, nPeriods, nOffset, xUpper, xLower)) Then
				If (Not CleanData(xLower)) Then
					Call _SetVBAFailure(True)
				End If
			Else
				Call _SetVBAFailure(True)
				' The fallback is sized from afHigh, matching the upper channel, so both channels
				' always have equal lengths.
				ReDim xLower(afHigh.Length - 1)
			End If
			
			DonchianChannelLower = xLower
			
		Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeStack)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
		End Try
	End Function
	
	
	'********************************************************************************************
	'      EaseOfMovement
	' Parameters:
	'       afHigh() = high data array
	'       afLow() = low data array
	'       afVolume() = volume data array
	'       nPeriods = avg'ing period
	'******************************************************************************************/
	
	<Editor.COTLanguageFunctions(), Editor.CProperty("EOM", "VTIndi80.CEaseofMovement", "Indicator", "", "", "H,L,V", Editor.CProperty.enuLongsShorts.eLongsOnly)> _
	Public Function EaseOfMovement(ByVal nPeriods As Integer) As Single()
		
		Dim sNativeStack As String = ""
		
		Try
			' Volume joins high and low as the third input; the "H,L,V" list in the attribute
			' names the same three series.
			EaseOfMovement = EaseOfMovement(SymbolData.ArrHigh, SymbolData.ArrLow, SymbolData.ArrVolume, nPeriods)
			
		Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeStack)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
		End Try
	End Function
	
	
	<Editor.COTLanguageFunctions(), Editor.CProperty("EOM", "VTIndi80.CEaseofMovement", "Indicator", "", "", "H,L,V", Editor.CProperty.enuLongsShorts.eLongsOnly)> _
	Public Function EaseOfMovement(ByVal afHigh() As Single, ByVal afLow() As Single, ByVal afVolume() As Single, ByVal nPeriods As Integer) As Single()
		
		Dim sNativeStack As String = ""
		
		Try
			
			Dim nStart, nEnd As Integer
			Dim xData() As Single
			
			
			nStart = 0
			nEnd = afHigh.Length
			
			' The volume array is passed as the third input, and its length is not compared with
			' afHigh before the call.
			If (moIndicators.indEaseOfMovement(nStart, nEnd, afHigh, afLow, afVolume, nPeriods, xData)) Then
				
				If (Not CleanData(xData)) Then
					Call _SetVBAFailure(True)
				End If
			Else
				Call _SetVBAFailure(True)
				' The fallback length follows afHigh, not afVolume.
				ReDim xData(afHigh.Length - 1)
			End If
			
			EaseOfMovement = xData
			
		Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeStack)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
		End Try
	End Function
	
	
	'********************************************************************************************
	'      ForceIndex
	' Parameters:
	'       afClose() = closing data array
	'       afVolume() = volume data array.
	'******************************************************************************************/
	
	<Editor.CProperty("FORCE", "VTIndi80.CForceIndex", "Indicator", "", "", "C,V", Editor.CProperty.enuLongsShorts.eLongsOnly), Editor.COTLanguageFunctions()> _
	Public Function ForceIndex() As Single()
		
		Dim sNativeStack As String = ""
		
		Try
			' Takes no period; the routine receives only the close and volume series.
			ForceIndex = ForceIndex(SymbolData.ArrClose, SymbolData.ArrVolume)
			
		Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeStack)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
		End Try
	End Function
	
	
	<Editor.CProperty("FORCE", "VTIndi80.CForceIndex", "Indicator", "", "", "C,V", Editor.CProperty.enuLongsShorts.eLongsOnly), Editor.COTLanguageFunctions()> _
	Public Function ForceIndex(ByVal afClose() As Single, ByVal afVolume() As Single) As Single()
		
		Dim sNativeStack As String = ""
		
		Try
			
			Dim nStart, nEnd As Integer
			Dim xData() As Single
			
			
			nStart = 0
			' Bounds and fallback length both come from afClose, so with 120 closes the routine
			' gets 0 and 120, and a failure returns 120 zeros.
			nEnd = afClose.Length
			
			If (moIndicators.indForceIndex(nStart, nEnd, afClose, afVolume, xData)) Then
				
				If (Not CleanData(xData)) Then
					Call _SetVBAFailure(True)
				End If
			Else
				Call _SetVBAFailure(True)
				ReDim xData(afClose.Length - 1)
			End If
			
			ForceIndex = xData
			
		Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeStack)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
		End Try
	End Function
	
	
	'********************************************************************************************
	'      ForecastOscillator
	' Parameters:
	'       afClose() = data array
	'       nPeriods1 = trailing product' period
	'       nPeriods2 = trailing product' period
	'******************************************************************************************/
	
	<Editor.CProperty("FOSC", "VTIndi80.CForecastOscillator", "Indicator", "", "", "C", Editor.CProperty.enuLongsShorts.eLongsOnly), Editor.COTLanguageFunctions()> _
	Public Function ForecastOscillator(ByVal nPeriods1 As Integer, ByVal nPeriods2 As Integer) As Single()
		
		Dim sNativeStack As String = ""
		
		Try
			' Both periods are forwarded unchanged to the array overload together with the current
			' closes.
			ForecastOscillator = ForecastOscillator(SymbolData.ArrClose, nPeriods1, nPeriods2)
			
		Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeStack)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
		End Try
	End Function
	
	
	<Editor.COTLanguageFunctions(), Editor.CProperty("FOSC", "VTIndi80.CForecastOscillator", "Indicator", "", "", "C", Editor.CProperty.enuLongsShorts.eLongsOnly)> _
	Public Function ForecastOscillator(ByVal afData() As Single, ByVal nPeriods1 As Integer, ByVal nPeriods2 As Integer) As Single()
		
		Dim sNativeStack As String = ""
		
		Try
			
			Dim nStart, nEnd As Integer
			' xAvg receives the routine's second output. This overload discards it and returns
			' only the oscillator.
			Dim xOsc() As Single
			Dim xAvg() As Single
			
			nStart = 0
			' The last index is passed here, as in the directional index wrappers, so 250 closes
			' give nEnd 249.
			nEnd = afData.Length - 1

			' Both periods go to one routine call, which produces the oscillator and its companion
			' average together.
			If (moIndicators.indForecastOscillator(nStart, nEnd, nPeriods1, nPeriods2, afData, xOsc, xAvg)) Then
				If (Not CleanData(xOsc)) Then
					Call _SetVBAFailure(True)
				End If
			Else
				Call _SetVBAFailure(True)
				ReDim xOsc(afData.Length - 1)
			End If
			
			ForecastOscillator = xOsc
			
		Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeStack)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
		End Try
	End Function
	
	
	''' <summary>
	''' Registered with eShortsOnly, while FOSC uses eLongsOnly, although both name the same
	''' indicator class.
	''' </summary>
	<Editor.CProperty("FOSC_TRIGGER", "VTIndi80.CForecastOscillator", "Indicator", "", "", "C", Editor.CProperty.enuLongsShorts.eShortsOnly), Editor.COTLanguageFunctions()> _
	Public Function ForecastOscillatorTrigger(ByVal nPeriods1 As Integer, ByVal nPeriods2 As Integer) As Single()
		
		Dim sNativeStack As String = ""
		
		Try
			ForecastOscillatorTrigger = ForecastOscillatorTrigger(SymbolData.ArrClose, nPeriods1, nPeriods2)
			
		Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeStack)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
		End Try
	End Function
	
	
	<Editor.COTLanguageFunctions(), Editor.CProperty("FOSC_TRIGGER", "VTIndi80.CForecastOscillator", "Indicator", "", "", "C", Editor.CProperty.enuLongsShorts.eShortsOnly)> _
	Public Function ForecastOscillatorTrigger(ByVal afData() As Single, ByVal nPeriods1 As Integer, ByVal nPeriods2 As Integer) As Single()
		
		Dim sNativeStack As String = ""
		
		Try
			
			Dim nStart, nEnd As Integer
			Dim xOsc() As Single
			Dim xAvg() As Single
			
			nStart = 0
			nEnd = afData.Length - 1
			
			' Same call as ForecastOscillator. Here the second output, xAvg, is checked and
			' returned, so the trigger line and the oscillator come from identical inputs and
			' periods.
			If (moIndicators.indForecastOscillator(nStart, nEnd, nPeriods1, nPeriods2, afData, xOsc, xAvg)) Then
				If (Not CleanData(xAvg)) Then
					Call _SetVBAFailure(True)
				End If
			Else
				Call _SetVBAFailure(True)
				' The fallback replaces xAvg, the array this function returns, and leaves xOsc
				' untouched.
				ReDim xAvg(afData.Length - 1)
			End If
			
			ForecastOscillatorTrigger = xAvg
			
		Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeStack)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
		End Try
	End Function
	
	
	'********************************************************************************************
	'      GapCounter
	'******************************************************************************************/
	
	<Editor.CProperty("GAP", "", "Indicator", "50,2,3,14", "", "O,H,L,C", Editor.CProperty.enuLongsShorts.eLongsOnly), Editor.COTLanguageFunctions()> _
	Public Function GapCounter(ByVal nPeriods As Integer, ByVal fValue As Single, ByVal enuUnits As enuPriceUnit, ByVal nATRPeriods As Integer) As Single()
		
		Dim sNativeStack As String = ""
		
		Try
			' Reads all four price series, which matches the "O,H,L,C" input list in the
			' attribute.
			GapCounter = GapCounter(SymbolData.ArrOpen, SymbolData.ArrHigh, SymbolData.ArrLow, SymbolData.ArrClose, nPeriods, fValue, enuUnits, nATRPeriods)
			
		Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeStack)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
		End Try
	End Function
	
	
	''' <summary>
	''' The default-value string lists four comma-separated values, one for each scalar parameter,
	''' and the class name is empty, unlike the other indicators here.
	''' </summary>
	<Editor.COTLanguageFunctions(), Editor.CProperty("GAP", "", "Indicator", "50,2,3,14", "", "O,H,L,C", Editor.CProperty.enuLongsShorts.eLongsOnly)> _
	Public Function GapCounter(ByVal afOpen() As Single, ByVal afHigh() As Single, ByVal afLow() As Single, ByVal afClose() As Single, ByVal nPeriods As Integer, ByVal fValue As Single, ByVal enuUnits As enuPriceUnit, ByVal nATRPeriods As Integer) As Single()
		
		Dim sNativeStack As String = ""
		
		Try
			
			Dim nStart, nEnd As Integer
			Dim xData() As Single
			Dim bAbove As Boolean
			Dim bPercent As Boolean
			
			
			nStart = 0
			nEnd = afOpen.Length
			' Neither flag is exposed as a parameter, so every call passes True for both, and only
			' the four scalar arguments vary between calls.
			bAbove = True
			bPercent = True
			
			' enuUnits and nATRPeriods are passed through unchanged; this wrapper does not
			' interpret the unit choice or check the period.
			If (moIndicators.indGapCounter(nStart, nEnd, afOpen, afHigh, afLow, afClose, nPeriods, fValue, enuUnits, nATRPeriods, bAbove, bPercent, xData)) Then
				
				If (Not CleanData(xData)) Then
					Call _SetVBAFailure(True)
				End If
			Else
				Call _SetVBAFailure(True)
				' Sized from afOpen, the first series, which also sets the end bound passed to the
				' routine.
				ReDim xData(afOpen.Length - 1)
			End If
			
			GapCounter = xData
			
		Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeStack)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
		End Try
	End Function
End Module
