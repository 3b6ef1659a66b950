Option Explicit On
Imports VTBase80.DataSeries
Imports VTIndi80


Partial Public Module _modIndicators
    '---
    'moIndicators object
    '   Reference to the set of indicators
    '---

#Region "Time Series Forecast (private/public)"
    '----------
    'Time Series Forecast
    '----------
    <Editor.COTLanguageFunctions()> _
    <Editor.CProperty("TSF", "VTIndi80.CTimeSeriesForecast", "Indicator", "", "", "C", Editor.CProperty.enuLongsShorts.Both)> _
    Public Function TimeSeriesForecast(ByVal afData() As Single, ByVal nPeriods As Integer) As Single()

        ' Runs indTimeSeriesForecast over a series the caller supplies. It returns the cleaned
        ' forecast. If the library call reports failure, it returns a zero-filled series of the
        ' same length. Either failure path also sets the script failure flag.
        Dim nStart As Integer
        Dim nEnd As Integer

        Dim afTSF() As Single

        ' The exception filter below fills this so the native stack can be added to the log entry.
        ' It stays empty when no native details are found.
        Dim sNativeStack As String = String.Empty

        Try
            '---
            'Point to start and end bars
            '---
            nStart = 0
            ' Here nEnd is the index of the last bar, not the bar count that the other wrappers in
            ' this module pass. For 100 bars this passes 0..99, while the other wrappers pass
            ' nStart 0 and nEnd 100. If afData is Nothing, this line throws and control goes to
            ' the Catch filter.
            nEnd = afData.Length - 1

            ' moIndicators is dereferenced on every call, so it must be set before any script
            ' function runs. afTSF is filled through the output argument and is only read after a
            ' True return.
            If moIndicators.indTimeSeriesForecast(nStart, nEnd, nPeriods, afData, afTSF) = True Then
                ' CleanData runs only after a successful calculation. If it returns False, the run
                ' is flagged as failed but the series is still returned as CleanData left it.
                If CIndicatorLib.CleanData(afTSF) = False Then _SetVBAFailure(True)
            Else
                ' The failure flag is set even though a series is still returned, so the script
                ' can tell a zero-filled result from a real one.
                _SetVBAFailure(True)
                ' A zero-filled array as long as the input keeps the result aligned bar for bar
                ' with afData. With an empty input, ReDim to -1 gives a zero-length array.
                ReDim afTSF(afData.Length - 1)
            End If

            Return afTSF

        Catch ex As System.Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sNativeStack)

            ' The When filter runs before the stack unwinds, which is why GetExceptionPointers can
            ' still reach the native exception there. Exceptions for which FilterNativeException
            ' returns False are not caught here and go on to the caller. After logging, execution
            ' reaches End Function, so this path returns Nothing, not a series.
            VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)

        End Try

    End Function
#End Region
#Region "Trading Band Lower (private/public)"


    '----------
    'Trading Band Lower
    '   Generates a set of moving averages, parralled by a percentage.
    '   This Trading Band Lower calculation is based on the fact that
    '   market moves are trending and generally range bound, and uses
    '   this model to generate a band.  The band is generated with a series
    '   of moving averages, parallel in rotation.  The bands are meant to
    '   establish the parameters of a trading channel.
    '----------
    <Editor.CProperty("TB_LOWER", "VTIndi80.CPriceEnvelopes", "Indicator", "", "", "H,L", Editor.CProperty.enuLongsShorts.Shorts)> _
    <Editor.COTLanguageFunctions()> _
    Public Function TradingBandLower(ByVal nPeriods As Integer, ByVal fPercent As Integer) As Single()

        ' Overload without series: applies the lower band to the current symbol's high and low.
        ' Its Catch only sees what escapes the overload below, such as an exception raised while
        ' reading SymbolData.
        Dim afTBL() As Single

        Dim sNativeStack As String = String.Empty

        Try
            '---
            'Get tb lower
            '---
            afTBL = TradingBandLower(SymbolData.ArrHigh, SymbolData.ArrLow, nPeriods, fPercent)

            Return afTBL

        Catch ex As System.Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sNativeStack)

            ' After logging, this path also returns Nothing.
            VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)

        End Try

    End Function

    '----------
    'Trading Band Lower
    '   Generates a set of moving averages, parralled by a percentage.
    '   This Trading Band Lower calculation is based on the fact that
    '   market moves are trending and generally range bound, and uses
    '   this model to generate a band.  The band is generated with a series
    '   of moving averages, parallel in rotation.  The bands are meant to
    '   establish the parameters of a trading channel.
    '----------
    <Editor.CProperty("TB_LOWER", "VTIndi80.CPriceEnvelopes", "Indicator", "", "", "H,L", Editor.CProperty.enuLongsShorts.Shorts)> _
    <Editor.COTLanguageFunctions()> _
          Public Function TradingBandLower(ByVal afHigh() As Single, ByVal afLow() As Single, ByVal nPeriods As Integer, ByVal fPercent As Integer) As Single()

        ' Only afHigh sets the range and the fallback size, so afLow must cover at least as many
        ' bars as afHigh.
        Dim nStart As Integer
        Dim nEnd As Integer

        Dim afTBL() As Single
        ' indPriceEnvelopes always computes both bands in one call. The upper band lands here and
        ' is dropped; only the lower band is returned.
        Dim afUpper() As Single

        Dim sNativeStack As String = String.Empty

        Try
            '---
            'Point to start and end bars
            '---
            nStart = 0
            nEnd = afHigh.Length

            ' The output slots are positional: the seventh argument takes the upper band and the
            ' eighth the lower. Swapping them would make this function return the upper band.
            If moIndicators.indPriceEnvelopes(nStart, nEnd, afHigh, afLow, nPeriods, fPercent, afUpper, afTBL) = True Then
                ' Only the returned lower band is cleaned; the unused upper band is not.
                If CIndicatorLib.CleanData(afTBL) = False Then _SetVBAFailure(True)
            Else
                _SetVBAFailure(True)
                ' The fallback length comes from afHigh, matching nEnd.
                ReDim afTBL(afHigh.Length - 1)
            End If

            Return afTBL

        Catch ex As System.Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sNativeStack)

            VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)

        End Try

    End Function
#End Region
#Region "Trading Band Upper (private/public)"
    '----------
    'Trading Band Upper
    '   Generates a set of moving averages, parralled by a percentage.
    '   This Trading Band Upper calculation is based on the fact that
    '   market moves are trending and generally range bound, and uses
    '   this model to generate a band.  The band is generated with a series
    '   of moving averages, parallel in rotation.  The bands are meant to
    '   establish the parameters of a trading channel.
    '----------
    <Editor.COTLanguageFunctions()> _
    <Editor.CProperty("TB_UPPER", "VTIndi80.CPriceEnvelopes", "Indicator", "", "", "H,L", Editor.CProperty.enuLongsShorts.Longs)> _
    Public Function TradingBandUpper(ByVal nPeriods As Integer, ByVal fPercent As Integer) As Single()

        ' Overload without series: applies the upper band to the current symbol's high and low.
        ' fPercent is passed through unchanged as an Integer.
        Dim afTBU() As Single

        Dim sNativeStack As String = String.Empty

        Try
            '---
            'Get tb upper
            '---
            afTBU = TradingBandUpper(SymbolData.ArrHigh, SymbolData.ArrLow, nPeriods, fPercent)

            Return afTBU

        Catch ex As System.Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sNativeStack)

            ' After logging, this path returns Nothing.
            VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)

        End Try

    End Function

    '----------
    'Trading Band Upper
    '   Generates a set of moving averages, parralled by a percentage.
    '   This Trading Band Upper calculation is based on the fact that
    '   market moves are trending and generally range bound, and uses
    '   this model to generate a band.  The band is generated with a series
    '   of moving averages, parallel in rotation.  The bands are meant to
    '   establish the parameters of a trading channel.
    '----------
    <Editor.COTLanguageFunctions()> _
    <Editor.CProperty("TB_UPPER", "VTIndi80.CPriceEnvelopes", "Indicator", "", "", "H,L", Editor.CProperty.enuLongsShorts.Longs)> _
         Public Function TradingBandUpper(ByVal afHigh() As Single, ByVal afLow() As Single, ByVal nPeriods As Integer, ByVal fPercent As Integer) As Single()

        ' Same call as TradingBandLower, but the band kept is the other one. Both functions must
        ' pass identical inputs so the two bands stay paired on a chart.
        Dim nStart As Integer
        Dim nEnd As Integer

        Dim afTBU() As Single
        ' Receives the lower band, which is discarded.
        Dim afLower() As Single

        Dim sNativeStack As String = String.Empty

        Try
            '---
            'Point to start and end bars
            '---
            nStart = 0
            nEnd = afHigh.Length

            ' afTBU is in the seventh slot, the upper band. The eighth slot, the lower band, goes
            ' to afLower and is dropped.
            If moIndicators.indPriceEnvelopes(nStart, nEnd, afHigh, afLow, nPeriods, fPercent, afTBU, afLower) = True Then
                If CIndicatorLib.CleanData(afTBU) = False Then _SetVBAFailure(True)
            Else
                _SetVBAFailure(True)
                ' Zero-filled fallback, one entry per bar of afHigh.
                ReDim afTBU(afHigh.Length - 1)
            End If

            Return afTBU

        Catch ex As System.Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sNativeStack)

            VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)

        End Try

    End Function
#End Region
#Region "Trading Channel Index (private/public)"
    '----------
    'Trading Channel Index
    '   Indicator that calculates the difference in the average of
    '   the high, low and close prices (Typical Price) from their
    '   simple moving average, considering the mean deviation of the
    '   typical price from the simple moving average.  The resulting
    '   indicator curve oscillates around the 0 line, and is represented
    '   as buy or sell signals depending on where the curve is in relation
    '   to the 0 line.
    '----------
    <Editor.COTLanguageFunctions()> _
    <Editor.CProperty("TRCI", "VTIndi80.CTradingChannelIndex", "Indicator", "", "", "H,L,C", Editor.CProperty.enuLongsShorts.Both)> _
    Public Function TradingChannelIndex(ByVal nPeriods1 As Integer, ByVal nPeriods2 As Integer) As Single()

        ' Overload without series: passes the current symbol's high, low and close, with both
        ' period counts in the same order.
        Dim afTCI() As Single

        Dim sNativeStack As String = String.Empty

        Try
            '---
            'Get trading channel index
            '---
            afTCI = TradingChannelIndex(SymbolData.ArrHigh, SymbolData.ArrLow, SymbolData.ArrClose, nPeriods1, nPeriods2)

            Return afTCI

        Catch ex As System.Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sNativeStack)

            VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)

        End Try

    End Function

    '----------
    'Trading Channel Index
    '   Indicator that calculates the difference in the average of
    '   the high, low and close prices (Typical Price) from their
    '   simple moving average, considering the mean deviation of the
    '   typical price from the simple moving average.  The resulting
    '   indicator curve oscillates around the 0 line, and is represented
    '   as buy or sell signals depending on where the curve is in relation
    '   to the 0 line.
    '----------
    <Editor.CProperty("TRCI", "VTIndi80.CTradingChannelIndex", "Indicator", "", "", "H,L,C", Editor.CProperty.enuLongsShorts.Both)> _
    <Editor.COTLanguageFunctions()> _
    Public Function TradingChannelIndex(ByVal afHigh() As Single, ByVal afLow() As Single, ByVal afClose() As Single, ByVal nPeriods1 As Integer, ByVal nPeriods2 As Integer) As Single()

        ' afHigh alone sets nEnd and the fallback size, so afLow and afClose must cover at least
        ' as many bars.
        Dim nStart As Integer
        Dim nEnd As Integer

        Dim afTCI() As Single

        Dim sNativeStack As String = String.Empty

        Try
            '---
            'Point to start and end bars
            '---
            nStart = 0
            nEnd = afHigh.Length

            ' nPeriods1 and nPeriods2 are passed in the order received; swapping them at the call
            ' site changes the result without raising an error.
            If moIndicators.indTradingChannelIndex(nStart, nEnd, afHigh, afLow, afClose, nPeriods1, nPeriods2, afTCI) = True Then
                If CIndicatorLib.CleanData(afTCI) = False Then _SetVBAFailure(True)
            Else
                _SetVBAFailure(True)
                ' On library failure the script gets one zero per bar and the failure flag set.
                ReDim afTCI(afHigh.Length - 1)
            End If

            Return afTCI

        Catch ex As System.Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sNativeStack)

            VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)

        End Try

    End Function
#End Region
#Region "Trading Range (public/private)"
    '----------
    'Trading Range
    '----------
    <Editor.COTLanguageFunctions()> _
    <Editor.CProperty("TRA", "VTIndi80.CTradingRange", "Indicator", "", "", "H,L", Editor.CProperty.enuLongsShorts.Both)> _
    Public Function TradingRange() As Single()

        ' Overload without series: uses the current symbol's high and low and takes no period
        ' argument.
        Dim afTR() As Single

        Dim sNativeStack As String = String.Empty

        Try
            '---
            'Get trading rang
            '---
            afTR = TradingRange(SymbolData.ArrHigh, SymbolData.ArrLow)

            Return afTR

        Catch ex As System.Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sNativeStack)

            VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)

        End Try

    End Function

    '----------
    'Trading Range
    '----------
    <Editor.COTLanguageFunctions()> _
    <Editor.CProperty("TRA", "VTIndi80.CTradingRange", "Indicator", "", "", "H,L", Editor.CProperty.enuLongsShorts.Both)> _
    Public Function TradingRange(ByVal afHigh() As Single, ByVal afLow() As Single) As Single()

        Dim nStart As Integer
        Dim nEnd As Integer

        Dim afTR() As Single

        Dim sNativeStack As String = String.Empty

        Try
            '---
            'Point to start and end bars
            '---
            nStart = 0
            ' The bar count is taken from afHigh, so afLow must cover at least as many bars.
            nEnd = afHigh.Length

            If moIndicators.indTradingRange(nStart, nEnd, afHigh, afLow, afTR) = True Then
                ' Cleaning only happens after a successful calculation; a False result flags the
                ' run but still returns the array.
                If CIndicatorLib.CleanData(afTR) = False Then _SetVBAFailure(True)
            Else
                _SetVBAFailure(True)
                ReDim afTR(afHigh.Length - 1)
            End If

            Return afTR

        Catch ex As System.Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sNativeStack)

            VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)

        End Try

    End Function
#End Region
#Region "Trading Range To Close (private/public)"
    '----------
    'Trading Range To Close
    '----------
    <Editor.COTLanguageFunctions()> _
    <Editor.CProperty("TRC", "VTIndi80.CTradingRangeToClose", "Indicator", "", "", "H,L,C", Editor.CProperty.enuLongsShorts.Both)> _
    Public Function TradingRangeToClose() As Single()

        ' Overload without series: uses the current symbol's high, low and close.
        Dim afTRC() As Single

        Dim sNativeStack As String = String.Empty

        Try
            '---
            'Get trading rang to close
            '---
            afTRC = TradingRangeToClose(SymbolData.ArrHigh, SymbolData.ArrLow, SymbolData.ArrClose)

            Return afTRC

        Catch ex As System.Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sNativeStack)

            VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)

        End Try

    End Function

    '----------
    'Trading Range To Close
    '----------
    <Editor.COTLanguageFunctions()> _
    <Editor.CProperty("TRC", "VTIndi80.CTradingRangeToClose", "Indicator", "", "", "H,L,C", Editor.CProperty.enuLongsShorts.Both)> _
        Public Function TradingRangeToClose(ByVal afHigh() As Single, ByVal afLow() As Single, ByVal afClose() As Single) As Single()

        Dim nStart As Integer
        Dim nEnd As Integer

        Dim afTRC() As Single

        Dim sNativeStack As String = String.Empty

        Try
            '---
            'Point to start and end bars
            '---
            nStart = 0
            ' Range is 0 to the afHigh bar count; afLow and afClose must cover at least as many
            ' bars.
            nEnd = afHigh.Length

            If moIndicators.indTradingRangeToClose(nStart, nEnd, afHigh, afLow, afClose, afTRC) = True Then
                If CIndicatorLib.CleanData(afTRC) = False Then _SetVBAFailure(True)
            Else
                _SetVBAFailure(True)
                ' The fallback is sized from afHigh, so the result still lines up with the input
                ' bars.
                ReDim afTRC(afHigh.Length - 1)
            End If

            Return afTRC

        Catch ex As System.Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sNativeStack)

            VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)

        End Try

    End Function
#End Region
#Region "Trend Intensity Index (private/public)"
    '----------
    'Trend Intensity Index
    '   This indicator measures the summation of the deviations
    '   from a moving average, and uses this summation to calculate
    '   trend intensity as a percentage.  This indicator assumes that
    '   a strong trend exists when the ratio of positive deviations
    '   above a moving average to negative deviations below a moving
    '   average (or vice versa) is 2 to 1.  The positive trend umbers
    '   will have the greatest amount of momentum when the index is
    '   greater that 80 or less than 20.
    '----------
    <Editor.COTLanguageFunctions()> _
    <Editor.CProperty("TRII", "VTIndi80.CTrendIntensityIndex", "Indicator", "", "", "C", Editor.CProperty.enuLongsShorts.Both)> _
          Public Function TrendIntensityIndex(ByVal nPeriods1 As Integer, ByVal nPeriods2 As Integer) As Single()

        ' Overload without series: applies the indicator to the current symbol's close, with both
        ' period counts passed through unchanged.
        Dim afTII() As Single

        Dim sNativeStack As String = String.Empty

        Try
            '---
            'Get trend intensity index
            '---
            afTII = TrendIntensityIndex(SymbolData.ArrClose, nPeriods1, nPeriods2)

            Return afTII

        Catch ex As System.Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sNativeStack)

            VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)

        End Try

    End Function

    '----------
    'Trend Intensity Index
    '   This indicator measures the summation of the deviations
    '   from a moving average, and uses this summation to calculate
    '   trend intensity as a percentage.  This indicator assumes that
    '   a strong trend exists when the ratio of positive deviations
    '   above a moving average to negative deviations below a moving
    '   average (or vice versa) is 2 to 1.  The positive trend umbers
    '   will have the greatest amount of momentum when the index is
    '   greater that 80 or less than 20.
    '----------
    <Editor.CProperty("TRII", "VTIndi80.CTrendIntensityIndex", "Indicator", "", "", "C", Editor.CProperty.enuLongsShorts.Both)> _
          <Editor.COTLanguageFunctions()> _
    Public Function TrendIntensityIndex(ByVal afData() As Single, ByVal nPeriods1 As Integer, ByVal nPeriods2 As Integer) As Single()

        Dim nStart As Integer
        Dim nEnd As Integer

        Dim afTII() As Single

        Dim sNativeStack As String = String.Empty

        Try
            '---
            'Point to start and end bars
            '---
            nStart = 0
            ' nEnd is the bar count of afData. A Nothing array throws here and is handled by the
            ' Catch filter.
            nEnd = afData.Length

            ' nPeriods1 and nPeriods2 are positional; the library receives them in the order the
            ' script gave them.
            If moIndicators.indTrendIntensityIndex(nStart, nEnd, afData, nPeriods1, nPeriods2, afTII) = True Then
                If CIndicatorLib.CleanData(afTII) = False Then _SetVBAFailure(True)
            Else
                _SetVBAFailure(True)
                ' The zero-filled fallback keeps the same length as afData.
                ReDim afTII(afData.Length - 1)
            End If

            Return afTII

        Catch ex As System.Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sNativeStack)

            VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)

        End Try

    End Function
#End Region

#Region "Triple Exponential Average (private/public)"
    '----------
    'Triple Exponential Average
    ' Can be used to smooth price data over a specified number of periods
    ' filtering out short-term price fluctuations.  The moving average
    ' also can be used to produce a stable trend line.
    '----------
    <Editor.CProperty("TRIX", "VTIndi80.CTrix", "Indicator", "", "", "C", Editor.CProperty.enuLongsShorts.Both)> _
    <Editor.COTLanguageFunctions()> _
    Public Function TripleExponentialAverage(ByVal nPeriods As Integer) As Single()

        Dim afTRIX() As Single

        Dim sNativeStack As String = String.Empty

        Try

            ' Runs on the current symbol's close. Any exception escaping the series overload is
            ' logged here, and this path then returns Nothing.
            afTRIX = TripleExponentialAverage(SymbolData.ArrClose, nPeriods)

            Return afTRIX

        Catch ex As System.Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sNativeStack)

            VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)

        End Try

    End Function

    '----------
    'Triple Exponential Average
    ' Can be used to smooth price data over a specified number of periods
    ' filtering out short-term price fluctuations.  The moving average
    ' also can be used to produce a stable trend line.
    '----------
    <Editor.CProperty("TRIX", "VTIndi80.CTrix", "Indicator", "", "", "C", Editor.CProperty.enuLongsShorts.Both)> _
     <Editor.COTLanguageFunctions()> _
     Public Function TripleExponentialAverage(ByVal afData() As Single, ByVal nPeriods As Integer) As Single()

        ' Series overload for the triple exponential average. A single period count is passed
        ' straight to indTrix.
        Dim nStart As Integer
        Dim nEnd As Integer

        Dim afTRIX() As Single

        Dim sNativeStack As String = String.Empty

        Try
            '---
            'Point to start and end bars
            '---
            nStart = 0
            ' nEnd is the bar count of afData, as in every other wrapper except
            ' TimeSeriesForecast.
            nEnd = afData.Length

            ' afTRIX is only read after a True return or after the ReDim in the failure branch.
            If moIndicators.indTrix(nStart, nEnd, afData, nPeriods, afTRIX) = True Then
                If CIndicatorLib.CleanData(afTRIX) = False Then _SetVBAFailure(True)
            Else
                _SetVBAFailure(True)
                ' On failure the series is all zeros, one per bar of afData.
                ReDim afTRIX(afData.Length - 1)
            End If

            Return afTRIX

        Catch ex As System.Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sNativeStack)

            VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)

        End Try

    End Function
#End Region
#Region "Trix Momentum (private/public)"
    '----------
    'Trix Momentum
    '   Indicates the rate of change in a triple exponentially smoothed moving
    '   average of the price data.  This calculation is used to spot oversold
    '   or overbought conditions.  The amount that the Trix line rises or falls
    '   is dependant upon the amount of smoothing followed and the look back
    '   period used to calculate the rate of change.
    '----------
    <Editor.CProperty("TRIX_MOM", "VTIndi80.CTrixMomentum", "Indicator", "", "", "C", Editor.CProperty.enuLongsShorts.Both)> _
    <Editor.COTLanguageFunctions()> _
    Public Function TrixMomentum(ByVal nPeriods As Integer) As Single()

        ' Overload without series: applies Trix momentum to the current symbol's close.
        Dim afTM() As Single

        Dim sNativeStack As String = String.Empty

        Try
            '---
            'Get trix momentum
            '---
            afTM = TrixMomentum(SymbolData.ArrClose, nPeriods)

            Return afTM

        Catch ex As System.Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sNativeStack)

            VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)

        End Try

    End Function

    '----------
    'Trix Momentum
    '   Indicates the rate of change in a triple exponentially smoothed moving
    '   average of the price data.  This calculation is used to spot oversold
    '   or overbought conditions.  The amount that the Trix line rises or falls
    '   is dependant upon the amount of smoothing followed and the look back
    '   period used to calculate the rate of change.
    '----------
    <Editor.CProperty("TRIX_MOM", "VTIndi80.CTrixMomentum", "Indicator", "", "", "C", Editor.CProperty.enuLongsShorts.Both)> _
     <Editor.COTLanguageFunctions()> _
     Public Function TrixMomentum(ByVal afData() As Single, ByVal nPeriods As Integer) As Single()

        ' Series overload. It follows the same pattern: compute, clean on success, flag and
        ' zero-fill on failure.
        Dim nStart As Integer
        Dim nEnd As Integer

        Dim afTM() As Single

        Dim sNativeStack As String = String.Empty

        Try
            '---
            'Point to start and end bars
            '---
            nStart = 0
            nEnd = afData.Length

            ' nPeriods is passed unchanged; the shown code does no range checking before the
            ' library call.
            If moIndicators.indTrixMomentum(nStart, nEnd, afData, nPeriods, afTM) = True Then
                If CIndicatorLib.CleanData(afTM) = False Then _SetVBAFailure(True)
            Else
                _SetVBAFailure(True)
                ' The zero-filled fallback has the same length as afData.
                ReDim afTM(afData.Length - 1)
            End If

            Return afTM

        Catch ex As System.Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sNativeStack)

            VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)

        End Try

    End Function
#End Region
#Region "Typical Price (private/public)"
    '----------
    'Typical Price
    '----------
    <Editor.COTLanguageFunctions()> _
    <Editor.CProperty("TYPICAL", "VTIndi80.CTypicalPrice", "Indicator", "", "", "H,L,C", Editor.CProperty.enuLongsShorts.Both)> _
    Public Function TypicalPrice() As Single()

        ' Overload without series: takes no period argument and uses the current symbol's high,
        ' low and close.
        Dim afTypPrice() As Single

        Dim sNativeStack As String = String.Empty

        Try
            '---
            'Get typical price
            '---
            afTypPrice = TypicalPrice(SymbolData.ArrHigh, SymbolData.ArrLow, SymbolData.ArrClose)

            Return afTypPrice

        Catch ex As System.Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sNativeStack)

            VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)

        End Try

    End Function

    '----------
    'Typical Price
    '----------
    <Editor.CProperty("TYPICAL", "VTIndi80.CTypicalPrice", "Indicator", "", "", "H,L,C", Editor.CProperty.enuLongsShorts.Both)> _
     <Editor.COTLanguageFunctions()> _
     Public Function TypicalPrice(ByVal afHigh() As Single, ByVal afLow() As Single, ByVal afClose() As Single) As Single()

        Dim nStart As Integer
        Dim nEnd As Integer

        Dim afTypPrice() As Single

        Dim sNativeStack As String = String.Empty

        Try
            '---
            'Point to start and end bars
            '---
            nStart = 0
            ' afHigh's length sets the range; afLow and afClose must cover at least as many bars.
            nEnd = afHigh.Length

            If moIndicators.indTypicalPrice(nStart, nEnd, afHigh, afLow, afClose, afTypPrice) = True Then
                If CIndicatorLib.CleanData(afTypPrice) = False Then _SetVBAFailure(True)
            Else
                _SetVBAFailure(True)
                ' If the library call fails, the script sees one zero per bar and the failure
                ' flag.
                ReDim afTypPrice(afHigh.Length - 1)
            End If

            Return afTypPrice

        Catch ex As System.Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sNativeStack)

            VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)

        End Try

    End Function
#End Region
#Region "Ultimate Oscillator (private/public)"
    '----------
    'Ultimate Oscillator
    '   Wave analysis using stochastic indicator componenets
    '   in three cycles.
    '----------
    <Editor.COTLanguageFunctions()> _
    <Editor.CProperty("ULT", "VTIndi80.CUltimateOscillator", "Indicator", "", "", "H,L,C", Editor.CProperty.enuLongsShorts.Both)> _
    Public Function UltimateOscillator(ByVal nPeriods1 As Integer, ByVal nPeriods2 As Integer, ByVal nPeriods3 As Integer) As Single()

        ' Overload without series: the three period counts reach the library in the same order the
        ' script passed them.
        Dim afUO() As Single

        Dim sNativeStack As String = String.Empty

        Try
            '---
            'Get ultimate oscillator
            '---
            afUO = UltimateOscillator(SymbolData.ArrHigh, SymbolData.ArrLow, SymbolData.ArrClose, nPeriods1, nPeriods2, nPeriods3)

            Return afUO

        Catch ex As System.Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sNativeStack)

            VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)

        End Try

    End Function

    '----------
    'Ultimate Oscillator
    '   Wave analysis using stochastic indicator componenets
    '   in three cycles.
    '----------
    <Editor.COTLanguageFunctions()> _
    <Editor.CProperty("ULT", "VTIndi80.CUltimateOscillator", "Indicator", "", "", "H,L,C", Editor.CProperty.enuLongsShorts.Both)> _
     Public Function UltimateOscillator(ByVal afHigh() As Single, ByVal afLow() As Single, ByVal afClose() As Single, ByVal nPeriods1 As Integer, ByVal nPeriods2 As Integer, ByVal nPeriods3 As Integer) As Single()

        ' afHigh alone sets nEnd and the fallback size, so afLow and afClose must cover at least
        ' as many bars.
        Dim nStart As Integer
        Dim nEnd As Integer

        Dim afUO() As Single

        Dim sNativeStack As String = String.Empty

        Try
            '---
            'Point to start and end bars
            '---
            nStart = 0
            nEnd = afHigh.Length

            ' The three period counts are positional; reordering them here changes the result
            ' without raising an error.
            If moIndicators.indUltimateOscillator(nStart, nEnd, afHigh, afLow, afClose, nPeriods1, nPeriods2, nPeriods3, afUO) = True Then
                If CIndicatorLib.CleanData(afUO) = False Then _SetVBAFailure(True)
            Else
                _SetVBAFailure(True)
                ' The zero-filled fallback is sized from afHigh.
                ReDim afUO(afHigh.Length - 1)
            End If

            Return afUO

        Catch ex As System.Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sNativeStack)

            VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)

        End Try

    End Function
#End Region
#Region "Vertical Horizontal Filter (private/public)"
    '----------
    'Vertical Horizontal Filter
    ' Measures whether a trend exists in the market.  Also called
    ' the trending indicator, this calculation measures whether
    ' price changes are due to a trending or a congestive market situation.
    ' The market is considered to be trending if there has been a major
    ' directional change in price in the lookback period.
    '----------
    <Editor.CProperty("VHF", "VTIndi80.CVerticalHorizontalFilter", "Indicator", "", "", "C", Editor.CProperty.enuLongsShorts.Both)> _
    <Editor.COTLanguageFunctions()> _
    Public Function VerticalHorizontalFilter(ByVal nPeriods As Integer) As Single()

        ' Overload without series: applies the filter to the current symbol's close through the
        ' series overload. Any exception escaping that call is logged here, and this path then
        ' returns Nothing.
        Dim afVHF() As Single

        Dim sNativeStack As String = String.Empty

        Try
            '---
            'Get vertical-horizontal filter
            '---
            afVHF = VerticalHorizontalFilter(SymbolData.ArrClose, nPeriods)

            Return afVHF

        Catch ex As System.Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sNativeStack)

            VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)

        End Try

    End Function

#End Region

End Module
