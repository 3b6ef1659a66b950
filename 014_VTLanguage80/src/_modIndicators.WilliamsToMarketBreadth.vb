' Computes indicator arrays for the current symbol by passing its price arrays or the whole
' SymbolData to the shared moIndicators, moSeasonality, moCOTIndex and moNetLongs objects.
' Parameterless overloads read bar arrays from SymbolData and forward them to the array overloads,
' so all the work happens in one place per indicator. Each computation follows the same pattern:
' on success the result goes through CIndicatorLib.CleanData; on failure _SetVBAFailure(True) is
' raised and a zero-filled array with one slot per bar is returned, so callers still get a usable
' array. An exception that passes the FilterNativeException filter is logged, and the function
' then ends without assigning a result, so it returns Nothing.
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices
Imports Editor
Imports VTBase80
Imports VTIndi80

Partial Public Module _modIndicators


#Region " Advanced-GET Member Variables "

#End Region

#Region " Advanced-GET Indicators "

    ''' <summary>
    ''' Returns the Williams Percent R indicator array.
    ''' </summary>
    <CProperty("WILR", "VTIndi80.CWILLR", "Indicator", "", "", "H,L,C", CProperty.enuLongsShorts.BOTH)> _
    <COTLanguageFunctions()> _
    Public Function WilliamsPercentR(ByVal nPeriods As Integer) As Single()

        ' FilterNativeException receives this buffer, and its contents are appended to the log
        ' text under the native stack heading.
        Dim sStack As String = String.Empty

        Try
            ' Uses the symbol's full high, low and close series; the array overload does the range
            ' setup, failure flagging and cleanup.
            WilliamsPercentR = WilliamsPercentR(SymbolData.ArrHigh, SymbolData.ArrLow, SymbolData.ArrClose, nPeriods)
        Catch ex As System.Exception When FilterNativeException(IntPtr.Zero, sStack)
            ' LogError is only reached when the When filter returned True; otherwise the exception
            ' skips this handler and goes on to the caller. After logging, the function returns
            ' its default value, Nothing.
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStack, False)
        End Try

    End Function
 
    ''' <summary>
    ''' Returns the Williams Percent R indicator array.
    ''' </summary>
    <CProperty("WILR", "VTIndi80.CWILLR", "Indicator", "", "", "H,L,C", CProperty.enuLongsShorts.BOTH)> _
    <COTLanguageFunctions()> _
    Public Function WilliamsPercentR(ByVal afHigh() As Single, ByVal afLow() As Single, ByVal afClose() As Single, ByVal nPeriods As Integer) As Single()

        ' The indicator library fills this array; it stays Nothing until indWillR or the failure
        ' branch assigns it.
        Dim afWillR() As Single
        Dim nStart As Integer
        Dim nStop As Integer
        Dim sStack As String = String.Empty

        Try
            ' The range runs from index 0 up to the array length, so every bar is included; the
            ' high array's length sets the range for the low and close arrays too.
            nStart = 0
            nStop = afHigh.Length
            ' indWillR reports success through its Boolean result. Only on True does afWillR hold
            ' the computed series.
            If (moIndicators.indWillR(nStart, nStop, afHigh, afLow, afClose, nPeriods, afWillR)) Then
                ' The cleaned array is returned even when CleanData reports False; only the
                ' failure flag records the problem.
                If Not (VTIndi80.CIndicatorLib.CleanData(afWillR)) Then _SetVBAFailure(True)
            Else
                _SetVBAFailure(True)
                ' A failed computation still yields an array the size of the input. For example,
                ' 100 highs give indices 0 to 99, all zero. An empty high array gives ReDim
                ' afWillR(-1), which is a zero-length array.
                ReDim afWillR(afHigh.Length - 1)
            End If

            ' Returning from inside Try means that only exceptions raised before this point can
            ' lead to the logging path.
            Return afWillR
        Catch ex As System.Exception When FilterNativeException(IntPtr.Zero, sStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStack, False)
        End Try

    End Function

    ''' <summary>
    ''' Returns the MAXIMUM high of all the primary Close to <paramref name="nDaysBack"/> number of closes.
    ''' </summary>
    ''' <remarks>Includes the primary close.</remarks>
    <CProperty("MAX", "", "Indicator", "250", "", "H", CProperty.enuLongsShorts.BOTH)> _
    <COTLanguageFunctions()> _
    Public Function Maximum(ByVal nDaysBack As Integer) As Single()

        Dim sStack As String = String.Empty

        Try
            ' Forwards the close series, not the high series, together with the look-back length.
            Return Maximum(SymbolData.ArrClose, nDaysBack)
        Catch ex As System.Exception When FilterNativeException(IntPtr.Zero, sStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStack, False)
        End Try

    End Function

    ''' <summary>
    ''' Returns the MAXIMUM high of the array of :<paramref name="afData"/> closes to <paramref name="nDaysBack"/> number of closes.
    ''' </summary>
    ''' <remarks>Includes the primary close.</remarks>
    <CProperty("MAX", "", "Indicator", "250", "", "H", CProperty.enuLongsShorts.BOTH)> _
    <COTLanguageFunctions()> _
    Public Function Maximum(ByVal afData() As Single, ByVal nDaysBack As Integer) As Single()

        Dim afMax() As Single
        Dim nStart As Integer
        Dim nStop As Integer
        Dim sStack As String = String.Empty

        Try
            nStart = 0
            nStop = afData.Length
            ' indMovingMaximum returns its array directly, so a Nothing result is how a failure is
            ' detected here.
            afMax = moIndicators.indMovingMaximum(nStart, nStop, nDaysBack, afData)
            If (afMax Is Nothing) Then
                ' Replaces a Nothing result with zeros matched to the input length. For example,
                ' 250 closes give a 250-element zero array, so callers can index it like the
                ' input.
                ReDim afMax(afData.Length - 1)
                _SetVBAFailure(True)
            ElseIf Not (CIndicatorLib.CleanData(afMax)) Then
                _SetVBAFailure(True)
            End If

            Return afMax
        Catch ex As System.Exception When FilterNativeException(IntPtr.Zero, sStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStack, False)
        End Try

    End Function

    ''' <summary>
    ''' Returns the MINIMUM low of all the primary close to <paramref name="nDaysBack"/> number of closes.
    ''' </summary>
    ''' <remarks>Includes the primary close.</remarks>
    <CProperty("MIN", "", "Indicator", "250", "", "L", CProperty.enuLongsShorts.BOTH)> _
    <COTLanguageFunctions()> _
    Public Function Minimum(ByVal nDaysBack As Integer) As Single()

        Dim sStack As String = String.Empty

        Try
            ' Forwards the close series to the array overload, as Maximum does.
            Return Minimum(SymbolData.ArrClose, nDaysBack)
        Catch ex As System.Exception When FilterNativeException(IntPtr.Zero, sStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStack, False)
        End Try

    End Function

    ''' <summary>
    ''' Returns the MINIMUM low of the array of <paramref name="afData"/> closes to <paramref name="nDaysBack"/> number of closes.
    ''' </summary>
    ''' <remarks>Includes the primary close.</remarks>
    <CProperty("MIN", "", "Indicator", "250", "", "L", CProperty.enuLongsShorts.BOTH)> _
    <COTLanguageFunctions()> _
    Public Function Minimum(ByVal afData() As Single, ByVal nDaysBack As Integer) As Single()

        Dim afMin() As Single
        Dim nStart As Integer
        Dim nStop As Integer
        Dim sStack As String = String.Empty

        Try
            nStart = 0
            nStop = afData.Length
            ' Same contract as indMovingMaximum: the array comes back as the return value, and
            ' Nothing means failure.
            afMin = moIndicators.indMovingMinimum(nStart, nStop, nDaysBack, afData)
            ' Raising the failure flag before or after the ReDim gives the same result here,
            ' because ReDim cannot fail for a non-negative length.
            If (afMin Is Nothing) Then
                _SetVBAFailure(True)
                ReDim afMin(afData.Length - 1)
            ElseIf Not (CIndicatorLib.CleanData(afMin)) Then
                _SetVBAFailure(True)
            End If

            Return afMin
        Catch ex As System.Exception When FilterNativeException(IntPtr.Zero, sStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStack, False)
        End Try

    End Function

    ''' <summary>
    ''' Returns the simple moving average close to <paramref name="nDaysBack"/> number of closes.
    ''' </summary>
    ''' <remarks>Includes the primary close.</remarks>
    <CProperty("AVG", "VTIndi80.CSimpleMovAvg", "Indicator", "", "", "C", CProperty.enuLongsShorts.SHORT)> _
    <COTLanguageFunctions()> _
    Public Function Average(ByVal nDaysBack As Integer) As Single()

        Dim sStack As String = String.Empty

        Try
            ' Forwards the close series to the array overload, which hands the work to
            ' MovingAverageSimple.
            Return Average(SymbolData.ArrClose, nDaysBack)
        Catch ex As System.Exception When FilterNativeException(IntPtr.Zero, sStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStack, False)
        End Try

    End Function

    ''' <summary>
    ''' Returns the simple moving average of the array of <paramref name="afData"/> close to <paramref name="nDaysBack"/> number of closes.
    ''' </summary>
    ''' <remarks>Includes the primary close.</remarks>
    <CProperty("AVG", "VTIndi80.CSimpleMovAvg", "Indicator", "", "", "C", CProperty.enuLongsShorts.SHORT)> _
    <COTLanguageFunctions()> _
    Public Function Average(ByVal afData() As Single, ByVal nDaysBack As Integer) As Single()

        Dim sStack As String = String.Empty

        Try
            ' No CleanData call or failure handling here; whatever MovingAverageSimple returns is
            ' passed back unchanged.
            Return MovingAverageSimple(afData, nDaysBack)
        Catch ex As System.Exception When FilterNativeException(IntPtr.Zero, sStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStack, False)
        End Try

    End Function

    ''' <summary>
    ''' Projects and returns a filtered array of values based on the committments of traders seasonality for the day/bar 
    ''' accompanied by the current year's volatility.
    ''' </summary>
    <CProperty("SEAFUT", "VTIndi80.CSeasonalityIndicator", "Indicator", "", "", "", CProperty.enuLongsShorts.BOTH)> _
    <COTLanguageFunctions()> _
    Public Function SeasonalityFutures() As Single()

        Dim afValues() As Single
        Dim afFilter() As Single
        Dim bFiltered As Boolean
        Dim sStack As String = String.Empty

        Try
            ' Seasonality is only computed for futures symbols. Any other symbol type takes the
            ' failure branch without calling moSeasonality.
            If (SymbolData.SymbolType = enuSymbolType.enuSymbolTypeFuture) Then
                ' GetEntryFilterData receives the whole SymbolData and the shared moIndicators; it
                ' hands back values, a filter array and a filtered flag. Only afValues is
                ' returned.
                If (moSeasonality.GetEntryFilterData(SymbolData, moIndicators, afValues, afFilter, bFiltered)) Then
                    ' The Boolean from CleanData is ignored here, unlike in Maximum and Minimum,
                    ' so a failed cleanup does not raise the failure flag.
                    CIndicatorLib.CleanData(afValues)
                Else
                    _SetVBAFailure(True)
                    ' The fallback is sized from the high array. For example, 300 bars give
                    ' indices 0 to 299, all zero.
                    ReDim afValues(SymbolData.ArrHigh.Length - 1)
                End If
            Else
                ' For a non-future symbol the function returns a zero array flagged as a failure
                ' instead of raising an error.
                _SetVBAFailure(True)
                ReDim afValues(SymbolData.ArrHigh.Length - 1)
            End If
            Return afValues
        Catch ex As System.Exception When FilterNativeException(IntPtr.Zero, sStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStack, False)
        End Try

    End Function

    ''' <summary>
    ''' Projects and returns the normalized Commitment of Traders Index of the current symbol.
    ''' </summary>
    <CProperty("COT_INDEX", "VTIndi80.CCOTIndex", "Indicator", "", "", "", CProperty.enuLongsShorts.BOTH)> _
    <COTLanguageFunctions()> _
    Public Function COTIndex(ByVal nPeriods As Integer) As Single()

        Dim afValues() As Single
        Dim afFilter() As Single
        Dim bFiltered As Boolean
        Dim sStack As String = String.Empty

        Try
            ' The period must be stored in the shared moCOTIndex object before GetEntryFilterData
            ' runs, because the call takes no period argument. It is stored even for non-futures,
            ' so the object keeps the last period requested.
            moCOTIndex.ParameterValue(0) = CSng(nPeriods)
            If (SymbolData.SymbolType = enuSymbolType.enuSymbolTypeFuture) Then
                ' Same flow as SeasonalityFutures, but uses the moCOTIndex object configured just
                ' above.
                If (moCOTIndex.GetEntryFilterData(SymbolData, moIndicators, afValues, afFilter, bFiltered)) Then
                    CIndicatorLib.CleanData(afValues)
                Else
                    _SetVBAFailure(True)
                    ReDim afValues(SymbolData.ArrHigh.Length - 1)
                End If
            Else
                _SetVBAFailure(True)
                ReDim afValues(SymbolData.ArrHigh.Length - 1)
            End If

            Return afValues
        Catch ex As System.Exception When FilterNativeException(IntPtr.Zero, sStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStack, False)
        End Try

    End Function

    ''' <summary>
    ''' Projects and returns the normalized Commitment of Traders Net Long contracts value of the current symbol.
    ''' </summary>
    <COTLanguageFunctions()> _
    <CProperty("COT_NET", "VTIndi80.CCOTNetLongs", "Indicator", "", "", "", CProperty.enuLongsShorts.BOTH)> _
    Public Function COTNetLongs() As Single()

        Dim afValues() As Single
        Dim afFilter() As Single
        Dim bFiltered As Boolean
        Dim sStack As String = String.Empty

        Try
            If (SymbolData.SymbolType = enuSymbolType.enuSymbolTypeFuture) Then
                ' Net-long values come from moNetLongs. Unlike COTIndex, this call sets no
                ' parameter first, so it uses whatever configuration moNetLongs already holds.
                If moNetLongs.GetEntryFilterData(SymbolData, moIndicators, afValues, afFilter, bFiltered) Then
                    CIndicatorLib.CleanData(afValues)
                Else
                    _SetVBAFailure(True)
                    ReDim afValues(SymbolData.ArrHigh.Length - 1)
                End If
            Else
                ' Non-future symbols get a flagged, zero-filled array sized to the high array.
                _SetVBAFailure(True)
                ReDim afValues(SymbolData.ArrHigh.Length - 1)
            End If
            Return afValues
        Catch ex As System.Exception When FilterNativeException(IntPtr.Zero, sStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStack, False)
        End Try

    End Function

    ''' <summary>
    ''' Returns the Advance Decline Line Market Breadth Indicator.
    ''' </summary>
    <CProperty("MB_AD", "VTIndi80.CMarketBreadthAD", "Market Breadth", "", "", "", CProperty.enuLongsShorts.BOTH)> _
    <COTLanguageFunctions()> _
    Public Function MB_AdvanceDeclineLine(ByVal nExchange As CIndicatorLibBase.enuMarketBreadthExchange) As Single()

        Dim afADLine() As Single
        Dim nStart As Integer
        Dim nStop As Integer
        Dim sStack As String = String.Empty

        Try
            ' indMarketBreadth takes the indicator kind, the exchange and the whole SymbolData,
            ' and reports success as a Boolean. The breadth array is expected back in afADLine,
            ' and nStop and nStart are passed in that order.
            If moIndicators.indMarketBreadth(CIndicatorLibBase.enuMarketBreadthIndicator.ADLINE, _
                                             nExchange, _
                                             SymbolData, _
                                             afADLine, _
                                             nStop, _
                                             nStart) Then
                ' The cleanup result is ignored; only a failed indMarketBreadth call raises the
                ' failure flag.
                CIndicatorLib.CleanData(afADLine)
                ' A breadth series shorter than the symbol's bar count is padded with zeros at the
                ' end. For example, NumRec 500 and 480 breadth values leave indices 480 to 499 at
                ' zero. A longer series is returned uncut.
                If afADLine.Length < SymbolData.NumRec Then
                    ReDim Preserve afADLine(SymbolData.NumRec - 1)
                End If
            Else
                _SetVBAFailure(True)
                ' Breadth fallbacks are sized to SymbolData.NumRec rather than to a price array's
                ' length.
                ReDim afADLine(SymbolData.NumRec - 1)
            End If

            Return afADLine
        Catch ex As System.Exception When FilterNativeException(IntPtr.Zero, sStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStack, False)
        End Try

    End Function

    ''' <summary>
    ''' Returns the Above 50 DMA Market Breadth Indicator.
    ''' </summary>
    <CProperty("MB_50MA", "VTIndi80.CMarketBreadth50", "Market Breadth", "", "", "", CProperty.enuLongsShorts.BOTH)> _
    <COTLanguageFunctions()> _
    Public Function MB_Above50MA(ByVal nExchange As CIndicatorLibBase.enuMarketBreadthExchange) As Single()

        Dim af50ma() As Single
        Dim nStart As Integer
        Dim nStop As Integer
        Dim sStack As String = String.Empty

        Try
            ' Same breadth call as the advance-decline line, but with the PercentOf50 kind.
            If (moIndicators.indMarketBreadth(CIndicatorLibBase.enuMarketBreadthIndicator.PercentOf50,
                                             nExchange, SymbolData, af50ma, nStop, nStart)) Then
                CIndicatorLib.CleanData(af50ma)
                ' Pads a short result with trailing zeros up to NumRec, so it lines up bar for bar
                ' with the symbol.
                If (af50ma.Length < SymbolData.NumRec) Then ReDim Preserve af50ma(SymbolData.NumRec - 1)
            Else
                _SetVBAFailure(True)
                ReDim af50ma(SymbolData.NumRec - 1)
            End If

            Return af50ma
        Catch ex As System.Exception When FilterNativeException(IntPtr.Zero, sStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStack, False)
        End Try

    End Function

    ''' <summary>
    ''' Returns the Above 150 DMA Market Breadth Indicator.
    ''' </summary>
    <CProperty("MB_150MA", "VTIndi80.CMarketBreadth150", "Market Breadth", "", "", "", CProperty.enuLongsShorts.BOTH)> _
    <COTLanguageFunctions()> _
    Public Function MB_Above150MA(ByVal nExchange As CIndicatorLibBase.enuMarketBreadthExchange) As Single()

        Dim af150ma() As Single
        Dim nStart As Integer
        Dim nStop As Integer
        Dim sStack As String = String.Empty

        Try
            ' PercentOf150 kind; the rest of the flow matches the other breadth functions.
            If (moIndicators.indMarketBreadth(CIndicatorLibBase.enuMarketBreadthIndicator.PercentOf150,
                                             nExchange, SymbolData, af150ma, nStop, nStart)) Then
                CIndicatorLib.CleanData(af150ma)
                If (af150ma.Length < SymbolData.NumRec) Then ReDim Preserve af150ma(SymbolData.NumRec - 1)
            Else
                _SetVBAFailure(True)
                ReDim af150ma(SymbolData.NumRec - 1)
            End If

            Return af150ma
        Catch ex As System.Exception When FilterNativeException(IntPtr.Zero, sStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStack, False)
        End Try

    End Function

    ''' <summary>
    ''' Returns the Above 200 DMA Market Breadth Indicator.
    ''' </summary>
    <CProperty("MB_200MA", "VTIndi80.CMarketBreadth200", "Market Breadth", "", "", "", CProperty.enuLongsShorts.BOTH)> _
    <COTLanguageFunctions()> _
    Public Function MB_Above200MA(ByVal nExchange As CIndicatorLibBase.enuMarketBreadthExchange) As Single()

        Dim af200ma() As Single
        Dim nStart As Integer
        Dim nStop As Integer
        Dim sStack As String = String.Empty

        Try
            ' PercentOf200 kind; a successful result is cleaned and then padded to NumRec as
            ' above.
            If moIndicators.indMarketBreadth(CIndicatorLibBase.enuMarketBreadthIndicator.PercentOf200,
                                             nExchange, SymbolData, af200ma, nStop, nStart) Then
                CIndicatorLib.CleanData(af200ma)
                If af200ma.Length < SymbolData.NumRec Then
                    ReDim Preserve af200ma(SymbolData.NumRec - 1)
                End If
            Else
                _SetVBAFailure(True)
                ReDim af200ma(SymbolData.NumRec - 1)
            End If

            Return af200ma
        Catch ex As System.Exception When FilterNativeException(IntPtr.Zero, sStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStack, False)
        End Try

    End Function

    ''' <summary>
    ''' Returns the Two Week High Low Ratio Market Breadth Indicator.
    ''' </summary>
    <CProperty("MB_HL2WK", "VTIndi80.CMarketBreadth2W", "Market Breadth", "", "", "", CProperty.enuLongsShorts.BOTH)> _
    <COTLanguageFunctions()> _
    Public Function MB_HighLowRatio2Week(ByVal nExchange As CIndicatorLibBase.enuMarketBreadthExchange) As Single()

        Dim af2WkHL() As Single
        Dim nStart As Integer
        Dim nStop As Integer
        Dim sStack As String = String.Empty

        Try
            ' HLRatio2Week kind, with the same success, cleanup and padding flow.
            If moIndicators.indMarketBreadth(CIndicatorLibBase.enuMarketBreadthIndicator.HLRatio2Week,
                                             nExchange, SymbolData, af2WkHL, nStop, nStart) Then
                CIndicatorLib.CleanData(af2WkHL)
                If af2WkHL.Length < SymbolData.NumRec Then
                    ReDim Preserve af2WkHL(SymbolData.NumRec - 1)
                End If
            Else
                _SetVBAFailure(True)
                ReDim af2WkHL(SymbolData.NumRec - 1)
            End If

            Return af2WkHL
        Catch ex As System.Exception When FilterNativeException(IntPtr.Zero, sStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStack, False)
        End Try

    End Function

    ''' <summary>
    ''' Returns the Four Week High Low Ratio Market Breadth Indicator.
    ''' </summary>
    <CProperty("MB_HL4WK", "VTIndi80.CMarketBreadth4W", "Market Breadth", "", "", "", CProperty.enuLongsShorts.BOTH)> _
    <COTLanguageFunctions()> _
    Public Function MB_HighLowRatio4Week(ByVal nExchange As CIndicatorLibBase.enuMarketBreadthExchange) As Single()

        Dim af4WkHL() As Single
        Dim nStart As Integer
        Dim nStop As Integer
        Dim sStack As String = String.Empty

        Try
            ' HLRatio4Week kind; only the indicator kind differs from the two-week version.
            If moIndicators.indMarketBreadth(CIndicatorLibBase.enuMarketBreadthIndicator.HLRatio4Week,
                                             nExchange, SymbolData, af4WkHL, nStop, nStart) Then

                CIndicatorLib.CleanData(af4WkHL)
                If af4WkHL.Length < SymbolData.NumRec Then
                    ReDim Preserve af4WkHL(SymbolData.NumRec - 1)
                End If
            Else
                _SetVBAFailure(True)
                ReDim af4WkHL(SymbolData.NumRec - 1)
            End If

            Return af4WkHL
        Catch ex As System.Exception When FilterNativeException(IntPtr.Zero, sStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStack, False)
        End Try

    End Function

    ''' <summary>
    ''' Returns the Trader's Index Market Breadth Indicator. Also known as Arm's Index Market Breath.
    ''' </summary>
    <CProperty("MB_TRIN", "VTIndi80.CMarketBreadthARMS", "Market Breadth", "", "", "", CProperty.enuLongsShorts.BOTH)> _
    <COTLanguageFunctions()> _
    Public Function MB_TradersIndex(ByVal nExchange As CIndicatorLibBase.enuMarketBreadthExchange, ByVal nPeriods As Integer) As Single()

        Dim afTrin() As Single
        Dim afData() As Single
        Dim nStart As Integer
        Dim nStop As Integer
        Dim sStack As String = String.Empty

        Try
            ' Two steps: raw trader index data from indMarketBreadth, then a simple moving average
            ' over nPeriods into afTrin. AndAlso skips the average if the breadth call fails. Here
            ' nStart is passed before nStop, and whatever values the breadth call leaves in them
            ' set the range of the average.
            If moIndicators.indMarketBreadth(CIndicatorLibBase.enuMarketBreadthIndicator.TraderIndex,
                                             nExchange, SymbolData, afData, nStart, nStop) AndAlso
               moIndicators.indSimpleMovAvg(nStart, nStop, afData, nPeriods, afTrin) Then
                ' Only the smoothed array is cleaned and returned; the raw afData is not returned.
                CIndicatorLib.CleanData(afTrin)
                If afTrin.Length < SymbolData.NumRec Then
                    ReDim Preserve afTrin(SymbolData.NumRec - 1)
                End If
            Else
                _SetVBAFailure(True)
                ' A failure in either step lands here, giving a zero array of NumRec elements.
                ReDim afTrin(SymbolData.NumRec - 1)
            End If

            Return afTrin
        Catch ex As System.Exception When FilterNativeException(IntPtr.Zero, sStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStack, False)
        End Try

    End Function

    ''' <summary>
    ''' Returns the Bullish Percent Index Market Breadth Indicator.
    ''' </summary>
    <CProperty("MB_BPI", "VTIndi80.CMarketBreadthBPI", "Market Breadth", "", "", "", CProperty.enuLongsShorts.BOTH)> _
    <COTLanguageFunctions()> _
    Public Function MB_BullishPercentIndex(ByVal nExchange As CIndicatorLibBase.enuMarketBreadthExchange) As Single()

        Dim afBPI() As Single
        Dim nStart As Integer
        Dim nStop As Integer
        Dim sStack As String = String.Empty

        Try
            ' BPI kind, with the same pattern as the other single-step breadth functions.
            If moIndicators.indMarketBreadth(CIndicatorLibBase.enuMarketBreadthIndicator.BPI,
                                             nExchange, SymbolData, afBPI, nStop, nStart) Then
                CIndicatorLib.CleanData(afBPI)
                If afBPI.Length < SymbolData.NumRec Then
                    ReDim Preserve afBPI(SymbolData.NumRec - 1)
                End If
            Else
                ' A failed BPI call is flagged, and a zero array sized to the symbol's bar count
                ' is returned.
                _SetVBAFailure(True)
                ReDim afBPI(SymbolData.NumRec - 1)
            End If

            Return afBPI
        Catch ex As System.Exception When FilterNativeException(IntPtr.Zero, sStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStack, False)
        End Try

    End Function

#End Region

End Module
