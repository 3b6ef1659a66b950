Option Strict Off
Option Explicit On

Imports VTBase80
Imports VTIndi80
Imports Editor

Imports System.Runtime.InteropServices

Partial Public Module _modIndicators

   ''' <summary>
   ''' Returns the midpoint of the closing prices over a specified period.
   ''' </summary>
   ''' <param name="nPeriods">The period</param>
   ''' <returns>Array of numeric data (floating pt.)</returns>
   <COTLanguageFunctions(), CProperty("MID", "", "Math", "", "", "", CProperty.enuLongsShorts.rSuffix)> _
  Function MidPoint(ByVal nPeriods As Integer) As Single()
      Dim sProcName As String = String.Empty

      Try
         ' With no array given, the closing prices of the current symbol are used. Any failure is
         ' then flagged or logged inside the array overload.
         Return MidPoint(SymbolData.ArrClose, nPeriods)

      Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sProcName)
         ' When this catch runs, the Return above never completed, so the function returns
         ' Nothing.
         modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcName, False)
      End Try
   End Function

   ''' <summary>
   ''' Returns the midpoint of data over a specified period.
   ''' </summary>
   ''' <param name="afData">An array of numeric data (floating pt.)</param>
   ''' <param name="nPeriods">The period</param>
   ''' <returns>Array of numeric data (floating pt.)</returns>
   <COTLanguageFunctions(), CProperty("MID", "", "Math", "", "", "", CProperty.enuLongsShorts.rSuffix)> _
  Function MidPoint(ByVal afData As Single(), ByVal nPeriods As Integer) As Single()
      ' This is handed to the exception filter and then appended to the logged stack text under
      ' the native exception heading.
      Dim sProcName As String = String.Empty

      Try
         Dim lStart As Integer = 0
         ' An empty input gives lEnd = -1. If afData is Nothing, reading Length throws before the
         ' library is called, and the filter below decides whether that is logged or passed on.
         Dim lEnd As Integer = afData.Length - 1
         Dim adblOutData() As Single

         ' The library reports success only through its Boolean result. On success the function
         ' returns whatever array the call leaves in adblOutData, so this code never sizes or
         ' checks it on that path.
         If moIndicators.indMidPoint(lStart, lEnd, nPeriods, afData, adblOutData) Then
            ' A CleanData failure only raises the failure flag. The data is still returned as it
            ' stands rather than replaced by zeros.
            If Not VTIndi80.CIndicatorLib.CleanData(adblOutData) Then
               _SetVBAFailure(True)
            End If
         Else
            _SetVBAFailure(True)
            ' On failure the caller still gets an all-zero array the same length as the input, so
            ' it lines up bar for bar with afData. An empty input gives an empty array, since
            ' ReDim to -1 creates zero elements.
            ReDim adblOutData(afData.Length - 1)
         End If

         MidPoint = adblOutData

      Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sProcName)
         ' Marshal.GetExceptionPointers only has meaning while the filter runs, before the stack
         ' unwinds, so the check has to sit in the When clause and not in the Catch body.
         ' Exceptions the filter rejects go on to the caller. When one is caught, nothing has been
         ' assigned, so the function returns Nothing rather than an empty array.
         modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcName, False)
      End Try
   End Function

   ''' <summary>
   ''' Produces a new mode indicator array based on the closing prices.
   ''' </summary>
   ''' <param name="nPeriods">An integer period</param>
   ''' <param name="nType">The mode type</param>
   ''' <returns>A new mode indicator array based on the closing prices and period</returns>
   <COTLanguageFunctions(), CProperty("MODE", "", "Math", "", "", "", CProperty.enuLongsShorts.rSuffix)> _
  Function Mode(ByVal nPeriods As Integer, ByVal nType As Integer) As Single()
      Dim sProcName As String = String.Empty

      Try
         ' Uses the closing prices of the current symbol. nType is passed through unchanged.
         Return Mode(SymbolData.ArrClose, nPeriods, nType)

      Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sProcName)
         modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcName, False)
      End Try
   End Function

   ''' <summary>
   ''' Produces a new mode indicator array based on the inputted array.
   ''' </summary>
   ''' <param name="afData">An array of numeric data</param>
   ''' <param name="nPeriods">An integer period</param>
   ''' <param name="nType">The mode type</param>
   ''' <returns>A new mode indicator array based on the inputted array and period</returns>
   <CProperty("MODE", "", "Math", "", "", "", CProperty.enuLongsShorts.rSuffix), COTLanguageFunctions()> _
  Function Mode(ByVal afData() As Single, _
                ByVal nPeriods As Integer, _
                ByVal nType As Integer) As Single()

      Dim sProcName As String = String.Empty

      Try
         Dim lStart As Integer = 0
         Dim lEnd As Integer = afData.Length - 1
         Dim adblOutData() As Single

         ' Same steps as MidPoint: flag on failure, clean on success, and fall back to a
         ' zero-filled array the same length as the input.
         If moIndicators.indMode(lStart, lEnd, nPeriods, nType, afData, adblOutData) Then
            If Not VTIndi80.CIndicatorLib.CleanData(adblOutData) Then
               _SetVBAFailure(True)
            End If
         Else
            _SetVBAFailure(True)
            ReDim adblOutData(afData.Length - 1)
         End If

         Mode = adblOutData

      Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sProcName)
         modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcName, False)
      End Try
   End Function

   ''' <summary>
   ''' Returns values of data elements raised to a given power.
   ''' </summary>
   ''' <param name="afData">Array of numeric data (floating pt.)</param>
   ''' <param name="dblExponent">numeric constant for power</param>
   ''' <returns>Array of numeric data (floating pt.)</returns>
   <COTLanguageFunctions(), CProperty("POWER", "", "Math", "", "", "", CProperty.enuLongsShorts.rSuffix)> _
  Function Power(ByVal afData() As Single, _
                 ByVal dblExponent As Double) As Single()
      Dim sProcName As String = String.Empty

      Try
         Dim lStart As Integer = 0
         Dim lEnd As Integer = afData.Length - 1
         Dim adblOutData() As Single

         ' The exponent stays Double while the data and the result are Single.
         If moIndicators.indRaiseToPower(lStart, lEnd, dblExponent, afData, adblOutData) Then
            If Not VTIndi80.CIndicatorLib.CleanData(adblOutData) Then
               _SetVBAFailure(True)
            End If
         Else
            _SetVBAFailure(True)
            ' The fallback keeps the input length, so a failed power call still yields one value
            ' per bar.
            ReDim adblOutData(afData.Length - 1)
         End If

         Power = adblOutData

      Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sProcName)
         modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcName, False)
      End Try
   End Function

   ''' <summary>
   ''' Rounds the entire array to the nearest whole number.
   ''' </summary>
   ''' <param name="afData">An array of numeric data</param>
   ''' <returns>A new array of data</returns>
   <COTLanguageFunctions(), CProperty("ROUND", "", "Math", "", "", "", CProperty.enuLongsShorts.rSuffix)> _
  Function Round(ByVal afData() As Single) As Single()
      Dim sProcName As String = String.Empty

      Try
         Dim lStart As Integer = 0
         Dim lEnd As Integer = afData.Length - 1
         Dim adblOutData() As Single

         ' Same success, clean and fallback steps as MidPoint. How halves are rounded is left to
         ' the library.
         If moIndicators.indRoundTheArray(lStart, lEnd, afData, adblOutData) Then
            If Not VTIndi80.CIndicatorLib.CleanData(adblOutData) Then
               _SetVBAFailure(True)
            End If
         Else
            _SetVBAFailure(True)
            ReDim adblOutData(afData.Length - 1)
         End If

         Round = adblOutData

      Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sProcName)
         modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcName, False)
      End Try
   End Function

   ''' <summary>
   ''' Produces a new indicator array which contains the sine values for each element in an inputted array
   ''' </summary>
   ''' <param name="afData">An array of numeric data</param>
   ''' <returns>A new sine indicator array based on the inputted array</returns>
   <COTLanguageFunctions(), CProperty("SIN", "", "Math", "", "", "", CProperty.enuLongsShorts.rSuffix)> _
  Function [Sine](ByVal afData() As Single) As Single()
      Dim sProcName As String = String.Empty

      Try
         Dim lStart As Integer = 0
         Dim lEnd As Integer = afData.Length - 1
         Dim adblOutData() As Single

         ' Same pattern as MidPoint. The input values go to the library as they are.
         If moIndicators.indSine(lStart, lEnd, afData, adblOutData) Then
            If Not VTIndi80.CIndicatorLib.CleanData(adblOutData) Then
               _SetVBAFailure(True)
            End If
         Else
            _SetVBAFailure(True)
            ReDim adblOutData(afData.Length - 1)
         End If

         [Sine] = adblOutData

      Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sProcName)
         modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcName, False)
      End Try
   End Function

   ''' <summary>
   ''' Produces a new indicator array which contains the sineh values for each element in an inputted array
   ''' </summary>
   ''' <param name="afData">An array of numeric data</param>
   ''' <returns>A new sineh indicator array based on the inputted array</returns>
   <COTLanguageFunctions(), CProperty("SINH", "", "Math", "", "", "", CProperty.enuLongsShorts.rSuffix)> _
  Function [SineH](ByVal afData() As Single) As Single()
      Dim sProcName As String = String.Empty

      Try
         Dim lStart As Integer = 0
         Dim lEnd As Integer = afData.Length - 1
         Dim adblOutData() As Single

         ' Same pattern as MidPoint; only the library routine differs.
         If moIndicators.indSineH(lStart, lEnd, afData, adblOutData) Then
            If Not VTIndi80.CIndicatorLib.CleanData(adblOutData) Then
               _SetVBAFailure(True)
            End If
         Else
            _SetVBAFailure(True)
            ReDim adblOutData(afData.Length - 1)
         End If

         [SineH] = adblOutData

      Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sProcName)
         modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcName, False)
      End Try
   End Function

   ''' <summary>
   ''' Returns the square root of a constant or variable of numeric data
   ''' </summary>
   ''' <param name="afData">An array of numeric data, Array 1 - all data in the array to be indexed to.</param>
   ''' <returns>Returns the square root of a constant or variable of numeric data.</returns>
   <COTLanguageFunctions(), CProperty("SQRT", "", "Math", "", "", "", CProperty.enuLongsShorts.rSuffix)> _
  Function SquareRoot(ByVal afData() As Single) As Single()
      Dim sProcName As String = String.Empty

      Try
         Dim lStart As Integer = 0
         Dim lEnd As Integer = afData.Length - 1
         Dim adblOutData() As Single

         ' Same pattern as MidPoint. Whether negative inputs make the call fail or are handled by
         ' CleanData is left to the library.
         If moIndicators.indSquareRoot(lStart, lEnd, afData, adblOutData) Then
            If Not VTIndi80.CIndicatorLib.CleanData(adblOutData) Then
               _SetVBAFailure(True)
            End If
         Else
            _SetVBAFailure(True)
            ReDim adblOutData(afData.Length - 1)
         End If

         SquareRoot = adblOutData

      Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sProcName)
         modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcName, False)
      End Try
   End Function

   ''' <summary>
   ''' Returns the sum of data over a specified period.
   ''' </summary>
   ''' <param name="nPeriods">numeric constant for period</param>
   ''' <returns>Array of numeric data (floating pt.)</returns>
   <COTLanguageFunctions(), CProperty("SUM", "", "Math", "", "", "", CProperty.enuLongsShorts.rSuffix)> _
  Function Summation(ByVal nPeriods As Integer) As Single()
      Dim sProcName As String = String.Empty

      Try
         ' Uses the closing prices of the current symbol for the running sum.
         Return Summation(SymbolData.ArrClose, nPeriods)

      Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sProcName)
         modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcName, False)
      End Try
   End Function

   ''' <summary>
   ''' Returns the sum of data over a specified period.
   ''' </summary>
   ''' <param name="afData">Array of numeric data (floating pt.)</param>
   ''' <param name="nPeriods">numeric constant for period</param>
   ''' <returns>Array of numeric data(floating pt.)</returns>
   <COTLanguageFunctions(), CProperty("SUM", "", "Math", "", "", "", CProperty.enuLongsShorts.rSuffix)> _
  Function Summation(ByVal afData() As Single, ByVal nPeriods As Integer) As Single()
      Dim sProcName As String = String.Empty

      Try
         Dim lStart As Integer = 0
         Dim lEnd As Integer = afData.Length - 1
         Dim adblOutData() As Single

         ' nPeriods goes to the library unchanged. No range is checked here, so a zero or negative
         ' period is left to the library to accept or fail.
         If moIndicators.indSummation(lStart, lEnd, nPeriods, afData, adblOutData) Then
            If Not VTIndi80.CIndicatorLib.CleanData(adblOutData) Then
               _SetVBAFailure(True)
            End If
         Else
            _SetVBAFailure(True)
            ReDim adblOutData(afData.Length - 1)
         End If

         Summation = adblOutData

      Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sProcName)
         modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcName, False)
      End Try
   End Function

   ''' <summary>
   ''' Produces a new indicator array which contains the tangent values for each element in an inputted array
   ''' </summary>
   ''' <param name="afData">An array of numeric data</param>
   ''' <returns>A new tangent indicator array based on the inputted array</returns>
   <COTLanguageFunctions(), CProperty("TAN", "", "Math", "", "", "", CProperty.enuLongsShorts.rSuffix)> _
  Function [Tangent](ByVal afData() As Single) As Single()
      Dim sProcName As String = String.Empty

      Try
         Dim lStart As Integer = 0
         Dim lEnd As Integer = afData.Length - 1
         Dim adblOutData() As Single

         ' Same pattern as MidPoint. Any non-finite results are left for CleanData to handle.
         If moIndicators.indTan(lStart, lEnd, afData, adblOutData) Then
            If Not VTIndi80.CIndicatorLib.CleanData(adblOutData) Then
               _SetVBAFailure(True)
            End If
         Else
            _SetVBAFailure(True)
            ReDim adblOutData(afData.Length - 1)
         End If

         [Tangent] = adblOutData

      Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sProcName)
         modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcName, False)
      End Try
   End Function

   ''' <summary>
   ''' Produces a new indicator array which contains the tangenth values for each element in an inputted array
   ''' </summary>
   ''' <param name="afData">An array of numeric data</param>
   ''' <returns>A new tangenth indicator array based on the inputted array</returns>
   <COTLanguageFunctions(), CProperty("TANH", "", "Math", "", "", "", CProperty.enuLongsShorts.rSuffix)> _
  Function [Tangenth](ByVal afData() As Single) As Single()
      Dim sProcName As String = String.Empty

      Try
         Dim lStart As Integer = 0
         Dim lEnd As Integer = afData.Length - 1
         Dim adblOutData() As Single

         ' Same pattern as MidPoint; only the library routine differs.
         If moIndicators.indTanH(lStart, lEnd, afData, adblOutData) Then
            If Not VTIndi80.CIndicatorLib.CleanData(adblOutData) Then
               _SetVBAFailure(True)
            End If
         Else
            _SetVBAFailure(True)
            ReDim adblOutData(afData.Length - 1)
         End If

         [Tangenth] = adblOutData

      Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sProcName)
         modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcName, False)
      End Try
   End Function

   ''' <summary>
   ''' Trend Break Indicator for Updates/Upgrades and Corrections/Reversals
   ''' </summary>
   ''' <param name="nPeriod">Period</param>
   ''' <returns>Array of numeric data (floating pt.)</returns>
   <COTLanguageFunctions(), CProperty("TB", "VTTrendBreak80.CTBIndicator", "Plugins", "", "", "", CProperty.enuLongsShorts.rSuffix)> _
  Function TrendBreak(ByVal nPeriod As Integer) As Single()
      Dim sProcName As String = String.Empty

      Try
         ' Plugin parameters travel as one Single array in the order given here. Integers convert
         ' to Single exactly only up to 16,777,216, so a larger period would arrive rounded.
         Return PluginData("TB Indicator", True, New Single() {nPeriod})
      Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sProcName)
         modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcName, False)
      End Try
   End Function

   ''' <summary>
   ''' Returns retracement of central "n"-day period
   ''' </summary>
   ''' <param name="nPoint">Point</param>
   ''' <param name="nPriceType">Price Type</param>
   ''' <returns>Array of numeric data (floating pt.)</returns>
   <COTLanguageFunctions(), CProperty("PRT", "TradabilityIndex80.CPriceRetracement", "Plugins", "", "", "", CProperty.enuLongsShorts.rSuffix)> _
   Function PriceRetracement(ByVal nPoint As Integer, _
                             ByVal nPriceType As Integer) As Single()
      Dim sProcName As String = String.Empty

      Try
         ' nPoint goes first and nPriceType second. Swapping them would still compile, because
         ' both become Single.
         Return PluginData("Price Retracement", True, New Single() {nPoint, nPriceType})
      Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sProcName)
         modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcName, False)
      End Try
   End Function

   ''' <summary>
   ''' Returns end of single-term retracement based on Tradability Index
   ''' </summary>
   ''' <param name="nTerm">Term in days(20 or 50)</param>
   ''' <param name="nPoint">Point</param>
   ''' <returns>Array of numeric data (floating pt.)</returns>
   <COTLanguageFunctions(), CProperty("RET", "TradabilityIndex80.CRetracement", "Plugins", "", "", "", CProperty.enuLongsShorts.rSuffix)> _
   Function Retracement(ByVal nTerm As Integer, ByVal nPoint As Integer) As Single()
      Dim sProcName As String = String.Empty

      Try
         ' nTerm goes first and nPoint second. Both are widened to Single, so a wrong order is not
         ' caught at compile time.
         Return PluginData("Retracement", True, New Single() {nTerm, nPoint})
      Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sProcName)
         modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcName, False)
      End Try
   End Function

   ''' <summary>
   ''' Generates and displays Tradability Index indicator
   ''' </summary>
   ''' <param name="nLookbackPeriod">Lookback Period</param>
   ''' <param name="nShortPeriod">Short Period</param>
   ''' <param name="nLongPeriod">Long Period</param>
   ''' <param name="fTILevel">TI Level</param>
   ''' <returns>Array of numeric data (floating pt.)</returns>
   <COTLanguageFunctions(), CProperty("TI", "TradabilityIndex80.CTradabilityIndex", "Plugins", "", "", "", CProperty.enuLongsShorts.rSuffix)> _
   Function TradabilityIndex(ByVal nLookbackPeriod As Integer, _
                             ByVal nShortPeriod As Integer, _
                             ByVal nLongPeriod As Integer, _
                             ByVal fTILevel As Single) As Single()

      Dim sProcName As String = String.Empty

      Try
         ' fTILevel is already Single. The three periods are widened to Single alongside it, and
         ' the order must match the parameter list.
         Return PluginData("Tradability Index Filter", True, New Single() {nLookbackPeriod, nShortPeriod, nLongPeriod, fTILevel})
      Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sProcName)
         modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcName, False)
      End Try
   End Function

   ''' <summary>
   ''' Momentum Oscillator
   ''' </summary>
   ''' <param name="nROCPeriod1">ROCPeriod1</param>
   ''' <param name="nROCPeriod2">ROCPeriod2</param>
   ''' <param name="nROCPeriod3">ROCPeriod3</param>
   ''' <param name="nROCPeriod4">ROCPeriod4</param>
   ''' <param name="nSMAPeriod1">SMAPeriod1</param>
   ''' <param name="nSMAPeriod2">SMAPeriod2</param>
   ''' <returns>Array of numeric data (floating pt.)</returns>
   <COTLanguageFunctions(), CProperty("KST", "VTPring80.CIndKnowSureThing", "Plugins", "", "", "", CProperty.enuLongsShorts.rSuffix)> _
  Function KnowSureThing(ByVal nROCPeriod1 As Integer, _
      ByVal nROCPeriod2 As Integer, _
      ByVal nROCPeriod3 As Integer, _
      ByVal nROCPeriod4 As Integer, _
      ByVal nSMAPeriod1 As Integer, _
      ByVal nSMAPeriod2 As Integer) As Single()

      Dim sProcName As String = String.Empty

      Try
         ' Six values in this order: nROCPeriod1 to nROCPeriod4, then nSMAPeriod1 and nSMAPeriod2.
         Return PluginData("Know Sure Thing", True, New Single() {nROCPeriod1, nROCPeriod2, nROCPeriod3, nROCPeriod4, nSMAPeriod1, nSMAPeriod2})
      Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sProcName)
         modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcName, False)
      End Try
   End Function

   ''' <summary>
   ''' Momentum Oscillator and Histogram
   ''' </summary>
   ''' <param name="nROCPeriod1">ROCPeriod1</param>
   ''' <param name="nROCPeriod2">ROCPeriod2</param>
   ''' <param name="nROCPeriod3">ROCPeriod3</param>
   ''' <param name="nROCPeriod4">ROCPeriod4</param>
   ''' <param name="nSMAPeriod1">SMAPeriod1</param>
   ''' <param name="nSMAPeriod2">SMAPeriod2</param>
   ''' <param name="nHistPeriod1">Histogram Period1</param>
   ''' <param name="nHistPeriod2">Histogram Period2</param>
   ''' <returns>Array of numeric data (floating pt.)</returns>
   <COTLanguageFunctions(), CProperty("KSTH", "VTPring80.CIndKnowSureThingHistogram", "Plugins", "", "", "", CProperty.enuLongsShorts.rSuffix)> _
  Function KnowSureThingHistogram(ByVal nROCPeriod1 As Integer, _
      ByVal nROCPeriod2 As Integer, _
      ByVal nROCPeriod3 As Integer, _
      ByVal nROCPeriod4 As Integer, _
      ByVal nSMAPeriod1 As Integer, _
      ByVal nSMAPeriod2 As Integer, _
      ByVal nHistPeriod1 As Integer, _
      ByVal nHistPeriod2 As Integer) As Single()

      Dim sProcName As String = String.Empty

      Try
         ' Eight values: the six in the same order as KnowSureThing, followed by the two histogram
         ' periods.
         Return PluginData("Know Sure Thing Histogram", True, New Single() {nROCPeriod1, nROCPeriod2, nROCPeriod3, nROCPeriod4, nSMAPeriod1, nSMAPeriod2, nHistPeriod1, nHistPeriod2})
      Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sProcName)
         modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcName, False)
      End Try
   End Function

   ''' <summary>
   ''' GMMA Oscillator
   ''' </summary>
   ''' <returns>Array of numeric data (floating pt.)</returns>
   <COTLanguageFunctions(), CProperty("GAMSOsc", "VTGMMA80.CGAMSOInd", "Plugins", "", "", "", CProperty.enuLongsShorts.rSuffix)> _
  Function GAMSOscillator() As Single()
      Dim sProcName As String = String.Empty

      Try
         ' This plugin takes no parameters, so an empty array is passed rather than Nothing.
         Return PluginData("GAMS Oscillator", True, New Single() {})
      Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sProcName)
         modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcName, False)
      End Try
   End Function

   ''' <summary>
   ''' Separation Oscillator
   ''' </summary>
   ''' <param name="nPeriod1">Moving Average1</param>
   ''' <param name="nPeriod2">Moving Average2</param>
   ''' <param name="nPeriod3">Moving Average3</param>
   ''' <returns>Array of numeric data (floating pt.)</returns>
   <COTLanguageFunctions(), CProperty("GASep", "VTGMMA80.CGASepInd", "Plugins", "", "", "", CProperty.enuLongsShorts.rSuffix)> _
  Function GASeparation(ByVal nPeriod1 As Integer, ByVal nPeriod2 As Integer, ByVal nPeriod3 As Integer) As Single()
      Dim sProcName As String = String.Empty

      Try
         ' Three periods in order, each widened from Integer to Single.
         Return PluginData("GA Separation", True, New Single() {nPeriod1, nPeriod2, nPeriod3})
      Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sProcName)
         modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcName, False)
      End Try
   End Function

   ''' <summary>
   ''' GMMA Divergence
   ''' </summary>
   ''' <returns>Array of numeric data (floating pt.)</returns>
   <COTLanguageFunctions(), CProperty("GMMAD_Upper", "VTGMMA80.CGMMADInd", "Plugins", "", "", "", CProperty.enuLongsShorts.rNone)> _
  Function GMMADivergence_Upper() As Single()
      Dim sProcName As String = String.Empty

      Try
         Return PluginData("GMMAD Indicator", True, New Single() {})
      Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sProcName)
         modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcName, False)
      End Try
   End Function

   ''' <summary>
   ''' This reads the same plugin as GMMADivergence_Upper. It is the only call in the module that
   ''' passes False as the second argument, and its language entry uses rPrefix where the upper one
   ''' uses rNone.
   ''' </summary>
   <COTLanguageFunctions(), CProperty("GMMAD_Lower", "VTGMMA80.CGMMADInd", "Plugins", "", "", "", CProperty.enuLongsShorts.rPrefix)> _
  Function GMMADivergence_Lower() As Single()
      Dim sProcName As String = String.Empty

      Try
         Return PluginData("GMMAD Indicator", False, New Single() {})
      Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sProcName)
         modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcName, False)
      End Try
   End Function

End Module
